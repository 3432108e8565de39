Option Compare Text
Imports System.IO

<System.Runtime.InteropServices.ProgId("License_NET.License")> Public Class License

    ' ********************************************
    ' * Declarations for LicenseService-function *
    ' ********************************************
    'The licensefile is a textfile with one item on each line,
    '  written as Name = Value
    'Description of the items.
    ' - Number
    '   The license number
    ' - Name
    '   The name of the licensee
    ' - UsedRecords
    '   This is the number of transactions that has been run.
    ' - LimitRecords
    '   If this is zero, then there is no limit.
    ' - No of users
    '   How many users that are allowed in a multiuser
    '   installation
    '
    'NOTE: Encrypt all items with the Crypt-function
    ' ************************************************
    ' * Public Properties for the License (String) *
    ' ************************************************
    Public ReadOnly Property LicUsedRecords() As Object
        Get
            LicUsedRecords = nLicUsedRecords
        End Get
    End Property
    Public ReadOnly Property LicLimitRecords() As Double
        Get
            LicLimitRecords = nLicLimitRecords
        End Get
    End Property
    Public ReadOnly Property LicLimitFormats() As Integer
        Get
            LicLimitFormats = nLicLimitFormats
        End Get
    End Property
    Public ReadOnly Property LicServicesAvailable() As String
        Get
            LicServicesAvailable = sLicServicesAvailable
        End Get
    End Property
    Public ReadOnly Property LicDateLastUsed() As String
        Get
            LicDateLastUsed = sLicDateLastUsed
        End Get
    End Property
    Public ReadOnly Property LicLimitDate() As String
        Get
            LicLimitDate = sLicLimitDate
        End Get
    End Property
    Public Property LicNumber() As String
        Get
            LicNumber = sLicNumber
        End Get
        Set(ByVal Value As String)
            sLicNumber = Value
            bAnythingChanged = True
        End Set
    End Property
    Public Property LicName() As String
        Get
            LicName = sLicName
        End Get
        Set(ByVal Value As String)
            sLicName = Value
            bAnythingChanged = True
        End Set
    End Property
    Public ReadOnly Property LicSupport() As String
        Get
            LicSupport = sLicSupport
        End Get
    End Property

    ' *************************************************
    ' * Public Methods/Functions for the License (Integer) 
    ' *
    ' *************************************************

    ' LicCode
    ' Decrypt a code given by the License print out
    ' Written Feb 1996
    Public Function LicCode(ByRef sCode As String) As Boolean

        Dim bResult As Boolean
        Dim sTempString As String

        'Initialise
        bResult = False

        'New format nov 2005 - changed to avoid small window of opportunity from 29.02 t0 01.03
        If UCase(Left(sCode, 1)) = "S" Then
            'S14533 First test the system date, if not change date, return false
            If Mid$(sCode, 3, 2) = "53" Then
                If Int(Mid$(sCode, 5, 1) & Mid$(sCode, 2, 1)) = Day(Now) Then
                    'Give the client 10 days _more_ than expected
                    bResult = True
                    sLicLimitDate = Trim$(Str(Year(System.DateTime.FromOADate(Now.ToOADate + 10))) & Right$("0" & Trim$(Str(Month(System.DateTime.FromOADate(Now.ToOADate + 10)))), 2) & Right$("0" & Trim$(Str(Day(System.DateTime.FromOADate(Now.ToOADate + 10)))), 2))
                    'The Service has to be checked out seperatly
                    nLicLimitRecords = Int(nLicLimitRecords * 1.1)
                End If
            End If
        Else
            If sCode.Length = 21 Then
                ' 13.12.2018 - added this part to cope with 21 digits key for regnskapsprogrammer
                ' Setup of string;
                ' 5 & LicNumber CRYPT -011111222222223333333 & DATE till
                ' decrypt;
                ' pick first 5, crypt, and check that it matches the LicNumber
                ' field 3, all these dates must be after todaysdates
                sTempString = LicDecrypt(Mid(sCode, 1, 5))
                If sTempString <> sLicNumber Then
                    Err.Raise(10055, , LRS(10063))
                    bOK = False
                End If
                sTempString = LicDecrypt(Mid(sCode, 6, 8))
                If Left$(sTempString, 2) <> "20" Or IsNumeric(sTempString) = False Or sTempString.Length <> 8 Then
                    Err.Raise(10064, , LRS(10064))
                    bOK = False
                End If
                If Int(DateDiff(DateInterval.Day, Now, StringToDate(sTempString))) < 0 Then
                    Err.Raise(10055, , LRS(10055))
                    bOK = False
                End If
                sTempString = LicDecrypt(Mid(sCode, 14, 8))
                If Left$(sTempString, 2) <> "20" Or IsNumeric(sTempString) = False Or sTempString.Length <> 8 Then
                    Err.Raise(10064, , LRS(10064))
                    bOK = False
                End If
                sLicLimitDate = sTempString
                bResult = True

            ElseIf sCode.Length = 30 Then
                'New code after April 2007
                nLicLimitRecords = Val(LicDecrypt(Left$(sCode, 3) & Mid$(sCode, 6, 9)))
                nLicLimitFormats = Int(Mid(sCode, 4, 1))
                sLicServicesAvailable = Mid$(sCode, 27)
                sLicLimitDate = LicDecrypt(Mid$(sCode, 15, 12))
                If Mid(sCode, 5, 1) = "0" Then
                    sLicSupport = "None"
                Else
                    sLicSupport = "Support"
                End If
                If Year(Now) > Int(Left(sLicDateLastUsed, 4)) Then
                    'Here we have to change the UsedNumber of Transactions
                    'Fixed payment is no longer usefull
                    ' changed 10.09.2008 for global2005
                    nLicPreviousRecords = nLicUsedRecords
                    nLicUsedRecords = 0
                    LicWrite()
                End If
                bResult = True
            Else
                bResult = False
                Err.Raise(10064, , LRS(10064) & " (Wrong length)")
                bOK = False
            End If
        End If
        If bResult Then
            LicWrite()
        End If
        LicCode = bResult

    End Function


    ' ***********************************************************
    ' * LicOkToContinue - Main entry, and check ok to continue
    ' ***********************************************************
    Public Function LicOkToContinue(Optional ByVal bSilent As Boolean = False, Optional ByVal bLog As Boolean = False, Optional ByVal oBabelLog As vbLog.vbLogging = Nothing) As Boolean
        Dim bReturnValue As Boolean
        bReturnValue = True

        If Not bOK Then
            bReturnValue = False
        End If

        If LicDaysRemaining(bSilent, bLog, oBabelLog) < 0 Then
            Err.Raise(10051, , LRS(10051))
            bReturnValue = False
        End If

        If LicFreeRecords(bSilent, bLog, oBabelLog) < 0 Then
            If bLog Then
                oBabelLog.Heading = "PelnoVik ERROR: "
                oBabelLog.AddLogEvent(LRS(10052), 4)
            End If
            Err.Raise(10052, , LRS(10052))
            bReturnValue = False
        End If

        LicOkToContinue = bReturnValue

    End Function
    Public Sub LicOneTimeUnlock()
        LicRead()
        sLicLimitDate = Trim$(Str(Year(Now)) & Right$("0" & Trim$(Str(Month(Now))), 2) & Right$("0" & Trim$(Str(Day(Now))), 2))
        LicWrite()
    End Sub

    ' **********************************************
    ' * LicDaysRemaining                           *
    ' **********************************************
    Public Function LicDaysRemaining(Optional ByVal bSilent As Boolean = False, Optional ByVal bLog As Boolean = False, Optional ByVal oBabelLog As vbLog.vbLogging = Nothing) As Integer

        ' *************************************************
        ' * Checks if expiredate is passed                *
        ' *                                               *
        ' *************************************************

        'Initialise the result
        If sLicServicesAvailable = "V" Then
            LicDaysRemaining = 9999

        Else
            'Check util LIMITDATE - date and number
            LicDaysRemaining = Int(DateDiff(DateInterval.Day, Now, DateSerial(CInt(Left(sLicLimitDate, 4)), CInt(Mid$(sLicLimitDate, 5, 2)), CInt(Right$(sLicLimitDate, 2)))))
            ' changed 02.05.2018
            If LicDaysRemaining < 0 Then
                If bLog Then
                    oBabelLog.Heading = "PelnoVik Warning: "
                    oBabelLog.AddLogEvent(LRS(10053, Trim$(Str(DateDiff(DateInterval.Day, DateSerial(CInt(Left(sLicLimitDate, 4)), CInt(Mid$(sLicLimitDate, 5, 2)), CInt(Right$(sLicLimitDate, 2))), Now)))), 4)
                End If
                Err.Raise(10053, , LRS(10053, Trim$(Str(DateDiff(DateInterval.Day, DateSerial(CInt(Left(sLicLimitDate, 4)), CInt(Mid$(sLicLimitDate, 5, 2)), CInt(Right$(sLicLimitDate, 2))), Now)))))
            Else
                If LicDaysRemaining < 20 Then
                    If Not bSilent Then
                        MsgBox("Only " & Trim$(Str(DateDiff("d", Now, DateSerial(CInt(Left(sLicLimitDate, 4)), CInt(Mid$(sLicLimitDate, 5, 2)), CInt(Right$(sLicLimitDate, 2)))))) & " days left of licenseperiod!", MsgBoxStyle.Information, "License")
                    End If
                    If bLog Then
                        oBabelLog.Heading = "PelnoVik Warning: "
                        oBabelLog.AddLogEvent("Only " & Trim$(Str(DateDiff("d", Now, DateSerial(CInt(Left(sLicLimitDate, 4)), CInt(Mid$(sLicLimitDate, 5, 2)), CInt(Right$(sLicLimitDate, 2)))))) & " days left of licenseperiod!", 4)
                    End If
                End If
            End If
        End If

    End Function

    ' **********************************************
    ' * LicFreeRecords                             *
    ' **********************************************
    Public Function LicFreeRecords(Optional ByVal bSilent As Boolean = False, Optional ByVal bLog As Boolean = False, Optional ByVal oBabelLog As vbLog.vbLogging = Nothing) As Double
        ' *************************************************
        ' * Checks the use of this limited licence        *
        ' * In short try to stop the use of this          *
        ' * licensenumber,                                *
        ' *************************************************

        'Initialise the result
        If sLicServicesAvailable = "V" Then
            LicFreeRecords = 999999999

        Else
            'Check util LIMITDATE - date and number

            If nLicLimitRecords = 0 Then
                LicFreeRecords = 999999999
            Else
                LicFreeRecords = nLicLimitRecords - nLicUsedRecords

                '10% of total numbers of transactions left
                If (nLicLimitRecords - nLicUsedRecords) / nLicLimitRecords < 0.1 And nLicLimitRecords - nLicUsedRecords > -1 Then
                    If Not bSilent Then
                        MsgBox(LRS(10060, Trim$(Str(nLicLimitRecords - nLicUsedRecords))), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "PelnoVik")
                    Else
                        If bLog Then
                            oBabelLog.Heading = "PelnoVik warning: "
                            oBabelLog.AddLogEvent(LRS(10060, Trim$(Str(nLicLimitRecords - nLicUsedRecords))), 4)
                        End If
                    End If
                End If
            End If
        End If

    End Function

    ' *************************************************
    ' * LicUpdate                                     *
    ' *                                               *
    ' * Sets a new value to nLicUsedNumbers           *
    ' *                                               *
    ' *************************************************

    Public Sub LicUpdate(ByRef nNewRecords As Double)

        nLicPreviousRecords = nLicUsedRecords
        If nNewRecords > 0 Then
            nLicUsedRecords = nLicUsedRecords + nNewRecords
            bAnythingChanged = True
        End If

    End Sub


    ' *************************************************
    ' * LicWarning                                    *
    ' *                                               *
    ' * Checks if numbers or date is nearly reached   *
    ' * and fires of a warning if needed              *
    ' * Will warn when 10% of total numbers or        *
    ' * 40 days from final date is used               *
    ' *************************************************
    Friend Sub LicWarning()

        '10% of total numbers of transactions left
        If (nLicLimitRecords - nLicUsedRecords) / nLicLimitRecords < 0.1 Then
            MsgBox(LRS(10060, Trim$(Str(nLicLimitRecords - nLicUsedRecords))), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, "PelnoVik")
        End If

        'Check util LIMITDATE - date and number
        If DateDiff(DateInterval.Day, Now, DateSerial(Val(Left(sLicLimitDate, 4)), Val(Mid$(sLicLimitDate, 5, 2)), Val(Right$(sLicLimitDate, 2)))) < 0 Then
            Err.Raise(10053, , LRS(10053, Trim$(Str(DateDiff(DateInterval.Day, DateSerial(CInt(Left(sLicLimitDate, 4)), CInt(Mid$(sLicLimitDate, 5, 2)), CInt(Right$(sLicLimitDate, 2))), Now)))))
        ElseIf DateDiff(DateInterval.Day, Now, DateSerial(CInt(Left(sLicLimitDate, 4)), CInt(Mid$(sLicLimitDate, 5, 2)), CInt(Right$(sLicLimitDate, 2)))) < 40 Then
            'Inform the client when only 40 days is left of the
            '  monthly/yearly licenseperiod.
            MsgBox(LRS(10054, Trim$(Str(DateDiff(DateInterval.Day, Now, DateSerial(CInt(Left(sLicLimitDate, 4)), CInt(Mid$(sLicLimitDate, 5, 2)), CInt(Right$(sLicLimitDate, 2))))))), MsgBoxStyle.Exclamation)
        End If

    End Sub

    ' *************************************************
    ' * LicRead
    ' * Reads the license file and splits the items into
    ' * local variables that can be read through the VB-class
    ' *************************************************
    Public Function LicRead() As Boolean

        Dim sInputLine As String
        Dim sTempString As String
        Dim sTempStringItem As String
        Dim nDatapost As Short
        Dim lclic As DAL = Nothing
        Dim sSQL As String = ""
        Dim sConnString As String
        Dim sInfoText As String = ""

        Try
            bOK = True

            If System.IO.File.Exists(sLicFileName) = False Then
                If System.IO.File.Exists(sLicFileName) = False Then
                    Pause(1)
                End If
                If System.IO.File.Exists(sLicFileName) = False Then
                    Pause(1)
                End If
                If System.IO.File.Exists(sLicFileName) = False Then
                    Err.Raise(10056, , LRS(10056) & " " & sLicFileName)
                    bOK = False
                Else
                    bOK = True
                End If

            End If

            If bOK Then
                ' check Readonly
                Dim attr As System.IO.FileAttributes = System.IO.File.GetAttributes(sLicFileName)
                If (attr And System.IO.FileAttributes.ReadOnly) = System.IO.FileAttributes.ReadOnly Then
                    Err.Raise(10061, "LicRead", LRS(10061, sLicFileName) & vbCrLf & vbCrLf & LRS(10017))
                    bOK = False
                Else
                    bOK = True
                End If
            End If

            If bOK Then
                'Get the services available only
                'Open the LicenseFile for input
                Dim aStream As IO.StreamReader = New System.IO.StreamReader(sLicFileName)
                nDatapost = 0

                Do While Not aStream.EndOfStream
                    sInputLine = aStream.ReadLine
                    'Get SERVICESAVAILABLE For check on demoversion
                    sTempStringItem = LicDecrypt(Left$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) - 2))
                    sTempString = Trim(LicDecrypt(Mid$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) + 1)))

                    If sTempStringItem = "SERVICESAVAILABLE" Then
                        sLicServicesAvailable = sTempString
                    End If
                Loop

                'Close/Dispose the reader
                aStream.Close()
                aStream = Nothing

                'Pick up all needed info
                If sLicServicesAvailable <> "V" Then

                    'Open the LicenseFile (coded) for input
                    aStream = New StreamReader(sLicFileName)
                    nDatapost = 0
                    Do While Not aStream.EndOfStream
                        sInputLine = aStream.ReadLine
                        If Len(sInputLine) > 0 Then
                            'Both parts of a line are crypted
                            'Example:  uVZTyciBgYo3hs= 2 (AAAAA -..)

                            sTempStringItem = LicDecrypt(Left$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) - 2))
                            sTempString = Trim(LicDecrypt(Mid$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) + 1)))

                            Select Case sTempStringItem
                                Case "USEDRECORDS"
                                    nLicUsedRecords = sTempString
                                    'Get info from SQLServer not file
                                    If Len(Trim$(Mid$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) + 1))) > 0 Then
                                        nDatapost = nDatapost + 1
                                    End If
                                    'Connect to Database, get Profileline, read field Code, decrypt, and insert into Variable
                                    'Pick up connectionstring
                                    sConnString = BB_DatabasePath(False, False, True)
                                    If Not EmptyString(sConnString) Then
                                        If System.IO.File.Exists(sConnString) Then ' 01.10.2020, replacing BBDB_Eksists
                                            lclic = New DAL()
                                            lclic.TypeOfDB = DAL.DatabaseType.BBDB
                                            sInfoText = "Connectionstring: " & lclic.Connectionstring

                                            If lclic.ConnectToDB = False Then
                                                Throw New Exception(lclic.ErrorMessage)
                                            End If

                                            sSQL = "Select * from Profile"
                                            lclic.SQL = sSQL
                                            sInfoText = "Før Reader_Execute: " & sSQL

                                            If lclic.Reader_Execute Then
                                                Do While lclic.Reader_ReadRecord
                                                    If lclic.Reader_GetString("Code", True) <> "" Then
                                                        If lclic.Reader_GetString("Code", True) = "zzxinit" Then
                                                        Else
                                                            sTempString = LicDecrypt(lclic.Reader_GetString("Code", True))
                                                            If IsNumeric(sTempString) = False Then
                                                                sTempString = nLicUsedRecords
                                                            End If
                                                            nLicUsedRecords = sTempString
                                                        End If
                                                    Else
                                                        Err.Raise(10059, , LRS(10059))
                                                    End If
                                                Loop
                                            Else
                                                Throw New Exception(LRSCommon(45002) & lclic.ErrorMessage)
                                            End If
                                        End If
                                    Else
                                        nLicUsedRecords = 0
                                    End If
                                    sInfoText = "Etter Reader_Execute: " & sSQL
                                Case "PREVIOUSRECORDS"
                                    nLicPreviousRecords = sTempString

                                Case "LIMITRECORDS"
                                    nLicLimitRecords = sTempString
                                    If Len(Trim$(Mid$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) + 1))) > 0 Then
                                        nDatapost = nDatapost + 1
                                    End If

                                Case "LIMITFORMATS"
                                    'Number of formats beyond BBDOS Lev 1
                                    nLicLimitFormats = sTempString
                                    If Len(Trim$(Mid$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) + 1))) > 0 Then
                                        nDatapost = nDatapost + 1
                                    End If

                                Case "NOOFUSERS"
                                    nLicNoOfUsers = sTempString
                                    'Not required at this time

                                Case "NOOFCOMPUTERS"
                                    nLicNoOfComputers = sTempString

                                Case "SERVICESAVAILABLE"
                                    'identifys also the Level 1 BBDOS, Level 2 BBDOS and the Customs version
                                    sLicServicesAvailable = sTempString

                                Case "DATELASTUSED"
                                    'The date the last transaction was handled
                                    'Is this date in a another year the number of used numbers
                                    'this last period should be reset to 0
                                    sLicDateLastUsed = sTempString
                                    If Len(Trim$(Mid$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) + 1))) > 0 Then
                                        nDatapost = nDatapost + 1
                                    End If

                                Case "LIMITDATE"
                                    'What is the last date the license is valid
                                    sLicLimitDate = Trim$(sTempString)
                                    'The date is store in the encrypted file as normally YYYYMMDD, that is eightnumbers
                                    If Len(Trim$(Mid$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) + 1))) > 0 Then
                                        nDatapost = nDatapost + 1
                                    End If

                                Case "NUMBER"
                                    'The license number
                                    sLicNumber = Trim$(sTempString)
                                    'added first 13.01.00

                                Case "NAME"
                                    'The name of the licensee
                                    sLicName = sTempString
                                    If Len(Trim$(Mid$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) + 1))) > 0 Then
                                        nDatapost = nDatapost + 1
                                    End If

                                Case "SUPPORT"
                                    sLicSupport = sTempString
                                    If Len(Trim$(Mid$(sInputLine, InStr(sInputLine, "=", CompareMethod.Text) + 1))) > 0 Then
                                        nDatapost = nDatapost + 1
                                    End If

                                Case "DATERESETS"
                                    'last date a reset was prformed on device dates
                                    nLicDateResets = sTempString
                            End Select
                        End If     'If Len(sInputLine) > 0 Then
                    Loop

                    'Close/Dispose the reader
                    aStream.Close()
                    aStream = Nothing

                    'Set Demoversion - Number zero and name simple demo name
                    If sLicNumber = "0" And sLicName = "MIDLERTIDIG LISENS" And nLicLimitRecords = 99999 Then
                        bOK = True
                        sLicLimitDate = Trim$(Str(Year(System.DateTime.FromOADate(Now.ToOADate + 50))) & Right$("0" & Trim$(Str(Month(System.DateTime.FromOADate(Now.ToOADate + 50)))), 2) & Right$("0" & Trim$(Str(Day(System.DateTime.FromOADate(Now.ToOADate + 50)))), 2))
                        nLicUsedRecords = 0
                        nDatapost = nDatapost + 1
                    End If

                    If nDatapost < 4 Then
                        Err.Raise(10059, , LRS(10059))
                    End If

                    'Check is the year of uselimtdate is less than year of dateLastUsed - 10050
                    If Year(Now) < Int(Left(sLicDateLastUsed, 4)) Then
                        Err.Raise(10058, , LRS(10058))
                        bOK = False
                    End If

                    If Int(DateDiff(DateInterval.Day, Now, DateSerial(CInt(Left(sLicDateLastUsed, 4)), CInt(Mid$(sLicDateLastUsed, 5, 2)), CInt(Right$(sLicDateLastUsed, 2))))) > 0 Then
                        nLicDateResets = nLicDateResets + 1
                        '12.12.05 was 3 days
                        If nLicDateResets > 2 And Int(DateDiff(DateInterval.Day, Now, DateSerial(CInt(Left(sLicLimitDate, 4)), CInt(Mid$(sLicLimitDate, 5, 2)), CInt(Right$(sLicLimitDate, 2))))) < 100 Then
                            ' OK if less than 100 days left
                            Err.Raise(10057, , LRS(10057))
                            bOK = False
                        Else
                            bOK = True
                        End If
                    Else
                        bOK = True
                    End If

                    ' changed to handle beyond yearend
                    ' 28.07.10
                    If Year(Now) > Int(Left(sLicDateLastUsed, 4)) Then
                        'Here we have to change the UsedNumber of Transactions
                        'Fixed payment is no longer usefull
                        ' changed 10.09.2008 for global2005
                        nLicPreviousRecords = nLicUsedRecords
                        nLicUsedRecords = 0
                        LicWrite()
                    End If
                End If
            End If
        Catch ex As Exception
            If Not lclic Is Nothing Then
                lclic.Close()
                lclic = Nothing
            End If
            If Not EmptyString(ex.StackTrace) Then
                Throw New Exception("FunctionX: LicRead" & vbCrLf & sInfoText & ex.Message & vbCrLf & "Stacktrace: " & vbCrLf & ex.StackTrace)
            Else
                Throw New Exception("FunctionX: LicRead" & vbCrLf & sInfoText & ex.Message)
            End If
        Finally

        End Try
        If lclic IsNot Nothing Then
            lclic.Close()
            lclic = Nothing
        End If
        LicRead = bOK

    End Function
    ' *************************************************
    ' * LicWrite
    ' * Must be in Kernel, write changed values to file
    ' * Write to a new document, close the document, delete the original file
    ' * and rename the new document to the original name.
    ' *************************************************
    Public Function LicWrite() As Boolean

        Dim sTempString As String
        Dim sNewFilename As String = ""
        Dim lclic As DAL = Nothing
        Dim bRetval As Boolean

        bRetval = True
        'Set the dates
        sNewFilename = ""

        'rename the files
        If sLicServicesAvailable <> "V" Then

            If System.IO.File.Exists(sLicFileName) Then
                sNewFilename = sLicFileName & "_Copy"
            End If

            If System.IO.File.Exists(sNewFilename) Then System.IO.File.Delete(sNewFilename)

            'Save to the file
            Dim aStream As New StreamWriter(sNewFilename, True)


            ' save as Name = Value, both parts crypted
            ' what to store;
            '   USEDRECORDS
            '   PREVIOUSRECORDS
            '   LIMITRECORDS
            '   LIMITFORMATS
            '   NOOFUSERS
            '   NOOFCOMPUTERS
            '   SERVICESAVAILABLE
            '   DATELASTUSED
            '   LIMITDATE
            '   NUMBER
            '   NAME
            '   SUPPORT
            '   DATERESETS
            aStream.WriteLine(LicCrypt("USEDRECORDS", False) & " = " & LicCrypt(Str(nLicUsedRecords), True))

            ' 17.09.08 - pick up nLicPreviousRecords, because UsedRecords are saved in Profile-table
            aStream.WriteLine(LicCrypt("PREVIOUSRECORDS", False) & " = " & LicCrypt(Str(nLicPreviousRecords), True))

            aStream.WriteLine(LicCrypt("LIMITRECORDS", False) & " = " & LicCrypt(Str(nLicLimitRecords), True))
            aStream.WriteLine(LicCrypt("LIMITFORMATS", False) & " = " & LicCrypt(Str(nLicLimitFormats), True))
            ' 01.02.06, added no of Users and No Computers
            aStream.WriteLine(LicCrypt("NOOFUSERS", False) & " = " & LicCrypt(Str(nLicNoOfUsers), True))
            aStream.WriteLine(LicCrypt("NOOFCOMPUTERS", False) & " = " & LicCrypt(Str(nLicNoOfComputers), True))
            aStream.WriteLine(LicCrypt("SERVICESAVAILABLE", False) & " = " & LicCrypt(sLicServicesAvailable, False))
            'Dateformat is YYYYMMDD

            sLicDateLastUsed = Trim$(Str(Year(Now))) & Right$("0" & Trim$(Str(Month(Now))), 2) & Right$("0" & Trim$(Str(Day(Now))), 2)
            aStream.WriteLine(LicCrypt("DATELASTUSED", False) & " = " & LicCrypt(sLicDateLastUsed, True))
            aStream.WriteLine(LicCrypt("LIMITDATE", False) & " = " & LicCrypt(sLicLimitDate, True))
            aStream.WriteLine(LicCrypt("NUMBER", False) & " = " & LicCrypt(sLicNumber, True))
            aStream.WriteLine(LicCrypt("NAME", False) & " = " & LicCrypt(sLicName, False))
            aStream.WriteLine(LicCrypt("SUPPORT", False) & " = " & LicCrypt(sLicSupport, False))
            aStream.WriteLine(LicCrypt("DATERESETS", False) & " = " & LicCrypt(Str(nLicDateResets), True))
            aStream.Close()
            aStream = Nothing

            If System.IO.File.Exists(sNewFilename) Then
                If System.IO.File.Exists(sLicFileName) Then System.IO.File.Delete(sLicFileName)

                My.Computer.FileSystem.RenameFile(sNewFilename, System.IO.Path.GetFileName(sLicFileName))
            End If
            lclic = New DAL()
            lclic.TypeOfDB = DAL.DatabaseType.BBDB

            If lclic.ConnectToDB = False Then
                Throw New Exception(lclic.ErrorMessage)
            End If
            sTempString = LicCrypt(nLicUsedRecords.ToString, True)
            lclic.SQL = "UPDATE Profile SET Code ='" & sTempString & "'"
            If lclic.ExecuteNonQuery Then

                If lclic.RecordsAffected = 1 Then
                    'OK
                    bRetval = True
                Else
                    bAnythingChanged = False ' reset in case of error loops
                    If Not lclic Is Nothing Then
                        lclic.Close()
                        lclic = Nothing
                    End If
                    Throw New Exception("LicWrite: None or several records affected")
                End If
            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & lclic.ErrorMessage)
            End If
            bAnythingChanged = False
        End If

        If Not lclic Is Nothing Then
            lclic.Close()
            lclic = Nothing
        End If

        LicWrite = bRetval
    End Function

    ' *************************************************
    ' * LicDecrypt                                    *
    ' * INPUT:  Encrypted string                      *
    ' * OUTPUT: Decrypted string                      *
    ' * If sString is numeric, then the decryption    *
    ' * will check the last three digits used as       *
    ' * check sum.
    ' * NOTE: This encryption is the reverse opposite
    ' *       to the Crypt fucntion            *
    ' *************************************************
    Friend Function LicDecrypt(ByRef sString As String) As String

        Dim sTempResult As String
        Dim dDoubleResult As Double
        Dim nCounter, nSumCounter As Short
        Dim bNumeric As Boolean
        Dim sTempString As String
        Dim nCheckSum As Short
        Dim sTempCrypt As String
        Dim dSqrt As Double

        sTempResult = ""

        'A final '-' char is added if string was numeric
        If Right(sString, 1) = "-" Then
            bNumeric = True
            sString = Left(sString, Len(sString) - 1)
        End If

        If EmptyString((sString)) Then
            sTempResult = ""

        Else
            For nCounter = 1 To Len(sString)
                sTempString = Mid$(sString, nCounter, 1)
                Select Case sTempString
                    Case "i"
                        sTempResult = sTempResult & "A"
                    Case "A"
                        sTempResult = sTempResult & "B"
                    Case "Q"
                        sTempResult = sTempResult & "C"
                    Case "Z"
                        sTempResult = sTempResult & "D"
                    Case "y"
                        sTempResult = sTempResult & "E"
                    Case "r"
                        sTempResult = sTempResult & "F"
                    Case "H"
                        sTempResult = sTempResult & "G"
                    Case "E"
                        sTempResult = sTempResult & "H"
                    Case "M"
                        sTempResult = sTempResult & "I"
                    Case "G"
                        sTempResult = sTempResult & "J"
                    Case "N"
                        sTempResult = sTempResult & "K"
                    Case "c"
                        sTempResult = sTempResult & "L"
                    Case "9"
                        sTempResult = sTempResult & "M"
                    Case "F"
                        sTempResult = sTempResult & "N"
                    Case "2"
                        sTempResult = sTempResult & "O"
                    Case "b"
                        sTempResult = sTempResult & "P"
                    Case "5"
                        sTempResult = sTempResult & "Q"
                    Case "o"
                        sTempResult = sTempResult & "R"
                    Case "L"
                        sTempResult = sTempResult & "S"
                    Case "7"
                        sTempResult = sTempResult & "T"
                    Case "4"
                        sTempResult = sTempResult & "U"
                    Case "S"
                        sTempResult = sTempResult & "V"
                    Case "T"
                        sTempResult = sTempResult & "W"
                    Case "8"
                        sTempResult = sTempResult & "X"
                    Case "6"
                        sTempResult = sTempResult & "Y"
                    Case "u"
                        sTempResult = sTempResult & "Z"
                    Case "-"
                        sTempResult = sTempResult & " "
                    Case "X"
                        sTempResult = sTempResult & "0"
                    Case "D"
                        sTempResult = sTempResult & "1"
                    Case "j"
                        sTempResult = sTempResult & "2"
                    Case "P"
                        sTempResult = sTempResult & "3"
                    Case "3"
                        sTempResult = sTempResult & "4"
                    Case "1"
                        sTempResult = sTempResult & "5"
                    Case "0"
                        sTempResult = sTempResult & "6"
                    Case "W"
                        sTempResult = sTempResult & "7"
                    Case "V"
                        sTempResult = sTempResult & "8"
                    Case "K"
                        sTempResult = sTempResult & "9"
                End Select
            Next nCounter
        End If

        'If numeric check checksum, and get rid of last three digits
        If bNumeric Then
            'Get the check sum (last digits)
            nCheckSum = Val(Right(sTempResult, 3))
            'Get the numbers
            sTempCrypt = Left(sTempResult, 8)

            dSqrt = Int(System.Math.Sqrt(Val(sTempCrypt)) * 1000)
            If Val(Right(Str(dSqrt), 3)) <> nCheckSum Then
                Err.Raise(10059, , LRS(10059))
            End If
            'Correct checksum, decrypt the numbers
            sTempString = ""
            nSumCounter = 1
            Do While nSumCounter < 9
                sTempString = sTempString & Right(Str(Val(Mid$(sTempCrypt, nSumCounter, 1)) + nSumCounter + 1), 1)
                nSumCounter = nSumCounter + 1
            Loop

            dDoubleResult = Val(sTempString)

            sTempResult = Str(Int(dDoubleResult))
        End If
        LicDecrypt = sTempResult

    End Function

    ' *************************************************
    ' * LicEncrypt                                    *
    ' * INPUT:  String                                *
    ' * OUTPUT: Crypted string                        *
    ' * NOTE: This encryption is the reverse opposite *
    ' *       to the LicDecrypt function              *
    ' *************************************************
    Friend Function LicCrypt(ByVal sString As String, Optional ByRef bNumeric As Boolean = False) As String

        Dim sTempCrypt, sTempString As String
        Dim nCounter As Short
        Dim dValueSumTest As Double

        sTempCrypt = ""
        sString = Trim(sString)

        'Split the last three digits as a control sum
        If bNumeric Then
            sTempCrypt = Right("00000000" & Trim(sString), 8)
            sTempString = sTempCrypt
            sTempCrypt = ""
            For nCounter = 1 To 8
                sTempCrypt = sTempCrypt & Right(Str(Val(Mid$(sTempString, nCounter, 1) + (9 - nCounter))), 1)
            Next nCounter
            dValueSumTest = System.Math.Sqrt(Val(sTempCrypt))
            dValueSumTest = Int(dValueSumTest * 1000)
            sTempCrypt = sTempCrypt & Right(Str(dValueSumTest), 3)
            sString = sTempCrypt
        End If

        'Initialize the string
        sTempCrypt = ""
        '
        For nCounter = 1 To Len(sString)
            sTempString = UCase(Mid$(sString, nCounter, 1))
            Select Case sTempString
                Case "A"
                    sTempCrypt = sTempCrypt & "i"
                Case "B"
                    sTempCrypt = sTempCrypt & "A"
                Case "C"
                    sTempCrypt = sTempCrypt & "Q"
                Case "D"
                    sTempCrypt = sTempCrypt & "Z"
                Case "E"
                    sTempCrypt = sTempCrypt & "y"
                Case "F"
                    sTempCrypt = sTempCrypt & "r"
                Case "G"
                    sTempCrypt = sTempCrypt & "H"
                Case "H"
                    sTempCrypt = sTempCrypt & "E"
                Case "I"
                    sTempCrypt = sTempCrypt & "M"
                Case "J"
                    sTempCrypt = sTempCrypt & "G"
                Case "K"
                    sTempCrypt = sTempCrypt & "N"
                Case "L"
                    sTempCrypt = sTempCrypt & "c"
                Case "M"
                    sTempCrypt = sTempCrypt & "9"
                Case "N"
                    sTempCrypt = sTempCrypt & "F"
                Case "O"
                    sTempCrypt = sTempCrypt & "2"
                Case "P"
                    sTempCrypt = sTempCrypt & "b"
                Case "Q"
                    sTempCrypt = sTempCrypt & "5"
                Case "R"
                    sTempCrypt = sTempCrypt & "o"
                Case "S"
                    sTempCrypt = sTempCrypt & "L"
                Case "T"
                    sTempCrypt = sTempCrypt & "7"
                Case "U"
                    sTempCrypt = sTempCrypt & "4"
                Case "V"
                    sTempCrypt = sTempCrypt & "S"
                Case "W"
                    sTempCrypt = sTempCrypt & "T"
                Case "X"
                    sTempCrypt = sTempCrypt & "8"
                Case "Y"
                    sTempCrypt = sTempCrypt & "6"
                Case "Z"
                    sTempCrypt = sTempCrypt & "u"
                Case " "
                    sTempCrypt = sTempCrypt & "-"
                Case "0"
                    sTempCrypt = sTempCrypt & "X"
                Case "1"
                    sTempCrypt = sTempCrypt & "D"
                Case "2"
                    sTempCrypt = sTempCrypt & "j"
                Case "3"
                    sTempCrypt = sTempCrypt & "P"
                Case "4"
                    sTempCrypt = sTempCrypt & "3"
                Case "5"
                    sTempCrypt = sTempCrypt & "1"
                Case "6"
                    sTempCrypt = sTempCrypt & "0"
                Case "7"
                    sTempCrypt = sTempCrypt & "W"
                Case "8"
                    sTempCrypt = sTempCrypt & "V"
                Case "9"
                    sTempCrypt = sTempCrypt & "K"
                Case Else
                    MsgBox("Error in LicCrypt - Illegal character " & sTempString)
            End Select
        Next nCounter

        If bNumeric Then
            sTempCrypt = sTempCrypt & "-"
        End If

        LicCrypt = sTempCrypt

    End Function
    ' *********************************************
    ' *                                           *
    ' *          Class_Initialze                  *
    ' *                                           *
    ' *********************************************
    Private Sub Class_Initialize_Renamed()

        bOK = False
        sLicFileName = BB_LicensePath()
        LicRead()

        bAnythingChanged = False

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    '******
    Private Sub Class_Terminate_Renamed()

        'If the class is ceased, then be sure to save the license
        If bAnythingChanged Then
            bAnythingChanged = False
            LicWrite()
        End If

    End Sub

    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

#Region "  973631 UseLimited Declarations"
    ' *************************************************
    ' * These variabes hold information about the license
    ' *  nLicUsedRecords  The number of records used this far
    ' *  nLicLimitRecords The Total numbers that is available before a new
    ' * license must be bought
    ' * This version allows both nLicUsedRecords and LimitDate
    ' *************************************************
    Private nLicUsedRecords As Double ' The license is limited to this # of registr, use double or singles
    Private nLicPreviousRecords As Double ' added 29.09.02 - prev year
    Private nLicLimitRecords As Double ' The license is limited to this # of registr, use double or singles
    Private nLicNoOfUsers As Short
    Private nLicNoOfComputers As Short
    Private sLicServicesAvailable As String ' demo, standard or client version
    Private sLicDateLastUsed As String ' date: yyyymmdd;   Last date the time was checked
    Private sLicLimitDate As String ' Oct 1, 1996 This is the first day after the limit
    Private sLicNumber As String ' Identifying registration number
    Private sLicName As String ' Company name, specific to this one
    Private nLicDateResets As Short
    Private sLicFileName As String
    Private nLicLimitFormats As Integer  ' Beyond BBDOS Level 1  29.09.2000
    Private sLicSupport As String ' Option (not used yet)  29.09.2000
    Private bOK As Boolean
    Private bAnythingChanged As Boolean
#End Region
End Class
