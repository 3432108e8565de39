' Validates and converts bank branch identifiers, and reads account, matching and backup settings
' from the BBDB database. ValidateBankID checks a code's length and characters against the chosen
' branch type. The two translate functions map branch types to and from their text names. Each db
' function opens its own DAL connection, runs one or two queries, takes values from the first
' matching row (or, for the Company settings in RestoreManualSetup, the last row read), closes the
' connection and returns values or fills ByRef parameters. Database errors are rethrown with the
' function name prefixed. Option Compare Text makes plain string comparisons in this module
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Imports System.Text.RegularExpressions

Partial Module bb_utils

    ''' <summary>
    ''' Returns True when sCode fits the format of eType. sErrorString is written only on the
    ''' failure paths, so it keeps whatever the caller passed in when the code passes; callers that
    ''' reuse one variable across calls must clear it themselves. Runtime errors jump to the handler
    ''' at the end and return False.
    ''' </summary>
    Function ValidateBankID(ByRef eType As BabelFiles.BankBranchType, ByRef sCode As String, ByRef bIntermediaryBank As Boolean, ByRef sErrorString As String) As Boolean
        On Error GoTo ERR_ValidateBankID
        Dim bReturnValue As Boolean = False
        Dim i As Integer
        Dim sChar As String

        ' Because sCode is ByRef, the uppercased value is written back into the caller's variable.
        sCode = UCase(sCode)
        Select Case eType
            ' A missing branch type is checked with the same BIC/SWIFT rules as SWIFT, so only 8-
            ' or 11-character codes go through the character loop.
            Case BabelFiles.BankBranchType.NoBranchType, BabelFiles.BankBranchType.SWIFT
                bReturnValue = True
                If Len(sCode) = 8 Or Len(sCode) = 11 Then
                    ' 19.06.2019 - Moved pos 2, from number only to alfanumeric 
                    ' do the following checks:
                    ' 1) Pos. 1 - 6 must be Uppercase A - Z;   . You don't have to use the contsants, the only requirement is to match BIC/SWIFT 
                    For i = 1 To Len(sCode)
                        sChar = Mid(sCode, i, 1)
                        ' Each position has its own allowed set: positions 1-6 letters only;
                        ' position 7 letters or digits 2-9 (0 and 1 are left out); position 8
                        ' letters without O, plus all digits; positions 9-11 any letter or digit.
                        ' For example "ABCDEF2X" passes, "ABCDEF1X" stops at position 7 and
                        ' "ABCDEF2O" stops at position 8. The loop exits on the first bad
                        ' character.
                        If i < 7 And InStr(1, "ABCDEFGHIJKLMNOPQRSTUVWXYZ", sChar, CompareMethod.Text) < 1 Then
                            bReturnValue = False
                            Exit For
                        ElseIf i = 7 And InStr(1, "ABCDEFGHIJKLMNOPQRSTUVWXYZ23456789", sChar, CompareMethod.Text) < 1 Then
                            bReturnValue = False
                            Exit For
                        ElseIf i = 8 And InStr(1, "ABCDEFGHIJKLMNPQRSTUVWXYZ0123456789", sChar, CompareMethod.Text) < 1 Then
                            bReturnValue = False
                            Exit For
                        ElseIf i > 8 And InStr(1, "ABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789", sChar, CompareMethod.Text) < 1 Then
                            bReturnValue = False
                            Exit For
                        End If
                    Next i
                    ' XNET begin
                    If Not bReturnValue Then
                        ' The message combines the type prefix, the uppercased code and a
                        ' localized text from LRSCommon.
                        sErrorString = "SWIFT" & "-" & sCode & " " & LRSCommon(20002)
                    End If
                    ' XNET end
                Else
                    ' XNET begin
                    sErrorString = "SWIFT" & "-" & sCode & " " & LRSCommon(20003)
                    ' XNET end
                End If

            ' The numeric types below all follow one pattern: first an exact length check, whose
            ' error passes the required length to LRSCommon, then the digit check, whose error
            ' uses a different message.
            Case BabelFiles.BankBranchType.Fedwire
                If Len(sCode) = 9 Then
                    ' The character check here and in the branches below requires every
                    ' character to be a digit 0-9.
                    If vbIsNumeric(sCode, "0123456789") Then
                        bReturnValue = True
                    Else
                        ' XNET begin
                        sErrorString = "Federal Wire " & sCode & " " & LRSCommon(20004)
                        ' XNET end
                    End If
                Else
                    ' XNET begin
                    sErrorString = "Federal Wire " & sCode & " " & LRSCommon(20005, "9")
                    ' XNET end
                End If

            Case BabelFiles.BankBranchType.SortCode
                If Len(sCode) = 6 Then
                    If vbIsNumeric(sCode, "0123456789") Then
                        bReturnValue = True
                    Else
                        ' XNET begin
                        sErrorString = "Sort " & sCode & " " & LRSCommon(20004)
                        ' XNET end
                    End If
                Else
                    ' XNET begin
                    sErrorString = "Sort " & sCode & " " & LRSCommon(20005, "6")
                    ' XNET end
                End If

            Case BabelFiles.BankBranchType.Bankleitzahl
                If Len(sCode) = 8 Then
                    If vbIsNumeric(sCode, "0123456789") Then
                        bReturnValue = True
                    Else
                        ' XNET begin
                        sErrorString = "Banklietzahl " & sCode & " " & LRSCommon(20004)
                        ' XNET end
                    End If
                Else
                    ' XNET begin
                    sErrorString = "Bankleitzahl " & sCode & " " & LRSCommon(20005, "8")
                    ' XNET end
                End If
            Case BabelFiles.BankBranchType.Chips
                ' For CHIPS the required length depends on bIntermediaryBank: 6 digits for a
                ' normal bank and 4 digits when the code belongs to an intermediary bank.
                If bIntermediaryBank = False Then
                    If Len(sCode) = 6 Then
                        If vbIsNumeric(sCode, "0123456789") Then
                            bReturnValue = True
                        Else
                            ' XNET begin
                            sErrorString = "CHIPS" & "-" & sCode & " " & LRSCommon(20004)
                            ' XNET end
                        End If
                    Else
                        ' XNET begin
                        sErrorString = "CHIPS" & "-" & sCode & " " & LRSCommon(20005, "6")
                        ' XNET end
                    End If
                Else
                    If Len(sCode) = 4 Then
                        If vbIsNumeric(sCode, "0123456789") Then
                            bReturnValue = True
                        Else
                            ' XNET begin
                            sErrorString = "intermediary banks CHIPS" & "-" & sCode & " " & LRSCommon(20004)
                            ' XNET end
                        End If
                    Else
                        ' XNET begin
                        sErrorString = "intermediary banks CHIPS" & "-" & sCode & " " & LRSCommon(20005, "4")
                        ' XNET end
                    End If
                End If

            Case BabelFiles.BankBranchType.MEPS
                If Len(sCode) = 7 Then
                    If vbIsNumeric(sCode, "0123456789") Then
                        bReturnValue = True
                    Else
                        ' XNET begin
                        sErrorString = "MEPS " & sCode & " " & LRSCommon(20004)
                        ' XNET end
                    End If
                Else
                    ' XNET begin
                    sErrorString = "MEPS " & sCode & " " & LRSCommon(20005, "7")
                    ' XNET end
                End If
            Case BabelFiles.BankBranchType.BSB
                If Len(sCode) = 6 Then
                    If vbIsNumeric(sCode, "0123456789") Then
                        bReturnValue = True
                    Else
                        ' XNET begin
                        sErrorString = "BSB " & sCode & " " & LRSCommon(20004)
                        ' XNET end
                    End If
                Else
                    ' XNET begin
                    sErrorString = "BSB " & sCode & " " & LRSCommon(20005, "6")
                    ' XNET end
                End If
            Case BabelFiles.BankBranchType.CC
                If Len(sCode) = 9 Then
                    If vbIsNumeric(sCode, "0123456789") Then
                        bReturnValue = True
                    Else
                        ' XNET begin
                        sErrorString = "CC - Canada Clearing " & sCode & " " & LRSCommon(20004)
                        ' XNET end
                    End If
                Else
                    ' XNET begin
                    sErrorString = "CC - Canada Clearing " & sCode & " " & LRSCommon(20005, "9")
                    ' XNET end
                End If

            ' Any other branch type, such as ZASortCode, US_ABA or Bankleitzahl_Austria, returns
            ' False without setting sErrorString.
            Case Else
                bReturnValue = False

        End Select
        ValidateBankID = bReturnValue

        Exit Function

' Reached from any runtime error inside the function. sErrorString is not touched here.
ERR_ValidateBankID:
        ValidateBankID = False

    End Function

    ''' <summary>
    ''' Maps a numeric branch type to the text name stored or shown elsewhere. Names not listed,
    ''' including US_ABA and Bankleitzahl_Austria, fall to Case Else and give an empty string.
    ''' NoBranchType also gives an empty string, so the result cannot tell those cases apart.
    ''' </summary>
    Function vb_Translate_BranchType(ByRef eBranchType As Short) As String

        Select Case eBranchType

            Case BabelFiles.BankBranchType.NoBranchType
                vb_Translate_BranchType = ""
            Case BabelFiles.BankBranchType.SWIFT
                vb_Translate_BranchType = "SWIFT"
            Case BabelFiles.BankBranchType.Fedwire
                vb_Translate_BranchType = "FedWire"
            Case BabelFiles.BankBranchType.SortCode
                vb_Translate_BranchType = "SortCode"
            Case BabelFiles.BankBranchType.Bankleitzahl
                vb_Translate_BranchType = "Bankleitzahl"
            Case BabelFiles.BankBranchType.Chips
                vb_Translate_BranchType = "CHIPS"
            Case BabelFiles.BankBranchType.MEPS
                ' 02.11.2021
                vb_Translate_BranchType = "MEPS"
            Case BabelFiles.BankBranchType.BSB
                vb_Translate_BranchType = "BSB"
            Case BabelFiles.BankBranchType.CC
                vb_Translate_BranchType = "CC"
            ' ZASortCode is written as "ZA", and vb_Translate_FromBranchType maps "ZA" back to it.
            Case BabelFiles.BankBranchType.ZASortCode
                vb_Translate_BranchType = "ZA" ' 06.09.2022
            Case Else
                vb_Translate_BranchType = ""

        End Select

    End Function

    ''' <summary>
    ''' Reverse of vb_Translate_BranchType. Under Option Compare Text the Select Case matching
    ''' ignores case, so "swift" or "fedwire" match too. Unknown text gives NoBranchType, the same
    ''' as an empty string.
    ''' </summary>
    Function vb_Translate_FromBranchType(ByRef sBranchType As String) As Short

        Select Case sBranchType

            Case ""
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.NoBranchType
            Case "SWIFT"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.SWIFT
            Case "FedWire"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.Fedwire
            Case "SortCode"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.SortCode
            Case "Bankleitzahl"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.Bankleitzahl
            Case "CHIPS"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.Chips
            Case "US_ABA"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.US_ABA
            Case "Bankleitzahl_Austria"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.Bankleitzahl_Austria
            Case "MEPS"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.MEPS
            ' "AU" is accepted as a second name for BSB. vb_Translate_BranchType only ever
            ' produces "BSB".
            Case "BSB", "AU"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.BSB
            Case "CC"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.CC
            Case "ZA"
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.ZASortCode ' 06.09.2022
            Case Else
                vb_Translate_FromBranchType = BabelFiles.BankBranchType.NoBranchType

        End Select

    End Function

    ''' <summary>
    ''' Returns the SWIFTAddr column of the Account row whose Account or ConvertedAccount equals
    ''' sAccountNo, within company 1. Returns an empty string when no row matches. Failures are
    ''' rethrown with the function name prefixed.
    ''' </summary>
    Function dbSelectAccountSWIFT(ByRef sAccountNo As String) As String

        Dim sSQL As String
        Dim oMyDal As DAL = Nothing
        Dim sReturnValue As String = ""
        Dim sCompanyNo As String = ""

        Try

            ' Set to "1" for the Moment
            sCompanyNo = "1"
            ' A new DAL is created and connected on every call, and it is closed before the
            ' function returns, so no connection is kept between calls.
            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            ' Single quotes in the account number are doubled so the value stays inside its SQL
            ' string literal. The company number is put in without quotes, so the Company_ID
            ' comparison is numeric.
            sSQL = "SELECT * FROM Account WHERE " & _
                "Company_ID = " & sCompanyNo & " AND " & _
                "(Account = '" & Replace(sAccountNo, "'", "''") & "' OR ConvertedAccount = '" & Replace(sAccountNo, "'", "''") & "')"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows = True Then
                    ' Exit Do after the first record means only the first matching row is used.
                    ' The query has no ORDER BY, so when several rows match, the database decides
                    ' which one comes first.
                    Do While oMyDal.Reader_ReadRecord
                        sReturnValue = oMyDal.Reader_GetString("SWIFTAddr")
                        Exit Do
                    Loop
                Else
                    sReturnValue = ""
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            ' The connection is closed here before the new exception is thrown, because the
            ' closing code after End Try is skipped on an error.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: dbSelectAccountSWIFT" & vbCrLf & ex.Message)

        End Try

        ' Closing code for the normal path, run after a successful read or an empty result.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        dbSelectAccountSWIFT = sReturnValue

    End Function

    ''' <summary>
    ''' Same query as dbSelectAccountSWIFT, but returns the CurrencyCode column of the first
    ''' matching account row, or an empty string when none matches.
    ''' </summary>
    Function dbSelectAccountCurrency(ByRef sAccountNo As String) As String

        Dim sSQL As String
        Dim oMyDal As DAL = Nothing
        Dim sReturnValue As String = ""
        Dim sCompanyNo As String = ""

        Try

            ' Set to "1" for the Moment
            sCompanyNo = "1"
            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sSQL = "SELECT * FROM Account WHERE " & _
                "Company_ID = " & sCompanyNo & " AND " & _
                "(Account = '" & Replace(sAccountNo, "'", "''") & "' OR ConvertedAccount = '" & Replace(sAccountNo, "'", "''") & "')"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows = True Then
                    Do While oMyDal.Reader_ReadRecord
                        sReturnValue = oMyDal.Reader_GetString("CurrencyCode")
                        Exit Do
                    Loop
                Else
                    sReturnValue = ""
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: dbSelectAccountCurrency" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        dbSelectAccountCurrency = sReturnValue

    End Function

    ''' <summary>
    ''' Returns AvtaleGiroID for the account in company 1. Unlike the SWIFT and currency lookups,
    ''' only the Account column is matched, not ConvertedAccount.
    ''' </summary>
    Function dbSelectAvtaleGiroID(ByRef sAccountNo As String) As String

        Dim sSQL As String
        Dim oMyDal As DAL = Nothing
        Dim sReturnValue As String = ""
        Dim sCompanyNo As String = ""

        Try

            ' Set to "1" for the Moment
            sCompanyNo = "1"
            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sSQL = "SELECT AvtaleGiroID FROM Account WHERE " & _
                "Company_ID = " & sCompanyNo & " AND "
            sSQL = sSQL & "Account = '" & Replace(sAccountNo, "'", "''") & "'"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows = True Then
                    Do While oMyDal.Reader_ReadRecord
                        sReturnValue = oMyDal.Reader_GetString("AvtaleGiroID")
                        Exit Do
                    Loop
                Else
                    sReturnValue = ""
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: dbSelectAvtaleGiroID" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        dbSelectAvtaleGiroID = sReturnValue

    End Function
    ''' <summary>
    ''' Looks up the Konto value in the SOLVETRO_KontiTilVisma table for a title, currency, region
    ''' and client in company 1. Returns an empty string when nothing matches.
    ''' </summary>
    Function db_SOLVETRO_KontoTilVisma(ByVal sTittel As String, ByVal sValuta As String, ByVal sRegion As String, ByVal sClientNo As String) As String

        Dim sSQL As String
        Dim oMyDal As DAL = Nothing
        Dim sReturnValue As String = ""
        Dim sCompanyNo As String = ""

        Try
            sCompanyNo = "1"
            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            ' For this one client number the query filters only on Tittel and ClientNo, so sValuta
            ' and sRegion are ignored.
            If sClientNo = "F14015" Then
                sSQL = "SELECT * FROM SOLVETRO_KontiTilVisma WHERE " & _
                    "Company_ID = " & sCompanyNo & " AND " & _
                    "Tittel = '" & Replace(sTittel, "'", "''") & "'"
                ' No check on Currency;
                ' 05.10.2017 - No check on region also???
                sSQL = sSQL & " AND " & _
                    "ClientNo = '" & Replace(sClientNo, "'", "''") & "'"
            Else
                sSQL = "SELECT * FROM SOLVETRO_KontiTilVisma WHERE " & _
                    "Company_ID = " & sCompanyNo & " AND " & _
                    "Tittel = '" & Replace(sTittel, "'", "''") & "'"
                ' A row whose Valuta is 'All' matches any currency. If both a row for the exact
                ' currency and an 'All' row exist, the first row read wins, and with no ORDER BY
                ' that order comes from the database.
                sSQL = sSQL & " AND (Valuta = '" & Replace(sValuta, "'", "''") & "'  OR Valuta = 'All') AND " & _
                    "Region = '" & Replace(sRegion, "'", "''") & "' AND " & _
                    "ClientNo = '" & Replace(sClientNo, "'", "''") & "'"
            End If

            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows = True Then
                    Do While oMyDal.Reader_ReadRecord
                        sReturnValue = oMyDal.Reader_GetString("Konto")
                        Exit Do
                    Loop
                Else
                    sReturnValue = ""
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: db_SOLVETRO_KontoTilVisma" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        db_SOLVETRO_KontoTilVisma = sReturnValue

    End Function

    ''' <summary>
    ''' Returns the number of rows in DB_Profile, taken from a Count(*) query. The value stays 0 if
    ''' the reader returns no row.
    ''' </summary>
    Public Function dbNoOfConnections() As Integer
        Dim sSQL As String
        Dim oMyDal As DAL = Nothing
        Dim iReturnValue As Integer = 0
        Dim sCompanyNo As String = ""

        Try
            sCompanyNo = "1"
            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If
            sSQL = "SELECT Count(*) AS NoOfConnections FROM DB_Profile"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows = True Then
                    Do While oMyDal.Reader_ReadRecord
                        ' The count is read as a string and converted with CInt. A value that
                        ' cannot be converted throws, and the exception is rethrown with the
                        ' function name prefixed.
                        iReturnValue = CInt(oMyDal.Reader_GetString("NoOfConnections"))
                        Exit Do
                    Loop
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & "dbNoOfConnections" & vbCrLf & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: dbNoOfConnections" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        dbNoOfConnections = iReturnValue

    End Function

    ''' <summary>
    ''' Fills the ByRef parameters with the manual matching setup from the first MATCH_Manual row,
    ''' then with ERP and double-match options from the Company table. Parameters whose columns are
    ''' not read keep the values the caller passed in.
    ''' </summary>
    Public Function RestoreManualSetup(ByRef bJumpToNext As Boolean, ByRef sMatchedColumns As String, ByRef sColumnsToEnterData As String, ByRef bOmitPayments As Boolean, ByRef bDeductMatched As Boolean, ByRef bAllowDifferenceInCurrency As Boolean, Optional ByRef sERPPaymentID As String = "", Optional ByRef bManMatchFromERP As Boolean = False, Optional ByRef bExportOnlyMacthedPayments As Boolean = True, Optional ByRef bActivateStatistics As Boolean = False, Optional ByRef sPWStatistics As String = "", Optional ByRef seMailSubject As String = "", Optional ByRef seMailAddress As String = "", Optional ByRef beMailAttachment As Boolean = False, Optional ByRef bCalledFromSetup As Boolean = False, Optional ByRef bValidateMatching As Boolean = True, Optional ByRef bReportDeviations As Boolean = True, Optional ByRef bUnDoDoubleMatched As Boolean = False, Optional ByRef bUnDoAllDoubleMatched As Boolean = False, Optional ByRef sHistoryDays As String = "")
        Dim sSQL As String
        Dim oMyDal As DAL = Nothing
        Dim sReturnValue As String = ""
        Dim sCompanyNo As String = ""

        Try

            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sSQL = "Select * FROM MATCH_Manual"

            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows = True Then
                    Do While oMyDal.Reader_ReadRecord
                        ' With Option Strict Off the string from Reader_GetString is converted
                        ' implicitly to Boolean. A value that cannot be converted throws, which
                        ' ends up in the Catch block.
                        bJumpToNext = oMyDal.Reader_GetString("JumpToNext")
                        sMatchedColumns = oMyDal.Reader_GetString("MatchedColumns")
                        sColumnsToEnterData = oMyDal.Reader_GetString("ColumnsToEnterData")
                        seMailSubject = oMyDal.Reader_GetString("eMailSubject")
                        ' An empty stored subject is replaced by a localized default from LRS.
                        If seMailSubject = "" Then
                            seMailSubject = LRS(61004)
                        End If
                        seMailAddress = oMyDal.Reader_GetString("eMailAddress")
                        beMailAttachment = oMyDal.Reader_GetString("eMailAttachment")
                        bOmitPayments = oMyDal.Reader_GetString("ActivateOmit")
                        bDeductMatched = oMyDal.Reader_GetString("DeductMatched")
                        bAllowDifferenceInCurrency = oMyDal.Reader_GetString("AllowDifferenceInCurrency")
                        bActivateStatistics = oMyDal.Reader_GetString("ActivateStatistics")
                        bValidateMatching = oMyDal.Reader_GetString("ValidateMatching")
                        bReportDeviations = oMyDal.Reader_GetString("ReportDeviations")
                        ' These length checks run in ascending order, and each step produces
                        ' exactly the next length checked, so a short stored string is carried up
                        ' the whole chain. For example, an 8-character value gets a "0" after
                        ' position 6 (9), another "0" after position 6 (10), "00" (12), "000"
                        ' (15), a leading "0" (16), a "0" after position 10 (17), a "0" after
                        ' position 11 (18), fifteen zeros (33), "00" (35) and "0" (36).
                        If Len(sMatchedColumns) = 8 Then
                            sMatchedColumns = Left(sMatchedColumns, 6) & "0" & Mid(sMatchedColumns, 7)
                        End If
                        If Len(sMatchedColumns) = 9 Then
                            sMatchedColumns = Left(sMatchedColumns, 6) & "0" & Mid(sMatchedColumns, 7)
                        End If
                        If Len(sMatchedColumns) = 10 Then
                            sMatchedColumns = sMatchedColumns & "00"
                        End If
                        ' sColumnsToEnterData is padded only at the 12, 15, 17, 18, 33 and 35
                        ' steps, not at the 8, 9, 10 and 16 steps, so the two strings can end up
                        ' with different lengths.
                        If Len(sMatchedColumns) = 12 Then
                            sMatchedColumns = sMatchedColumns & "000"
                            sColumnsToEnterData = sColumnsToEnterData & "000"
                        End If
                        If Len(sMatchedColumns) = 15 Then
                            sMatchedColumns = "0" & sMatchedColumns
                            sColumnsToEnterData = "0" & sColumnsToEnterData
                        End If
                        If Len(sMatchedColumns) = 16 Then
                            sMatchedColumns = Left(sMatchedColumns, 10) & "0" & Mid(sMatchedColumns, 11)
                        End If
                        If Len(sMatchedColumns) = 17 Then
                            sMatchedColumns = Left(sMatchedColumns, 11) & "0" & Mid(sMatchedColumns, 12)
                            sColumnsToEnterData = Left(sColumnsToEnterData, 11) & "0" & Mid(sColumnsToEnterData, 12)
                        End If
                        ' This read sits in the middle of the padding steps. The order makes no
                        ' difference, because the padding only changes sMatchedColumns and
                        ' sColumnsToEnterData.
                        sPWStatistics = oMyDal.Reader_GetString("PWStatistics")
                        If Len(sMatchedColumns) = 18 Then
                            sMatchedColumns = sMatchedColumns & "000000000000000"
                            sColumnsToEnterData = sColumnsToEnterData & "000000000000000"
                        End If
                        If Len(sMatchedColumns) = 33 Then 'Increased From 31 to 33
                            sMatchedColumns = sMatchedColumns & "00"
                            sColumnsToEnterData = sColumnsToEnterData & "00"
                        End If
                        If Len(sMatchedColumns) = 35 Then
                            sMatchedColumns = sMatchedColumns & "0"
                            sColumnsToEnterData = sColumnsToEnterData & "0"
                        End If
                        'Comment when change strukture in MATCH _Manual, table is not updated
                        sHistoryDays = oMyDal.Reader_GetString("HistoryDays")
                        Exit Do
                    Loop
                Else
                    ' With no MATCH_Manual row, fixed defaults are used. sPWStatistics,
                    ' sHistoryDays, bActivateStatistics, bValidateMatching and bReportDeviations
                    ' are not set here and keep the caller's values.
                    bJumpToNext = True
                    sMatchedColumns = "0111111111001000000000000000000000"
                    sColumnsToEnterData = "0111111111001000000000000000000000"
                    seMailSubject = "PelnoVik"
                    seMailAddress = "@"
                    beMailAttachment = False
                    bOmitPayments = False
                    bDeductMatched = True
                    bAllowDifferenceInCurrency = False
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage & vbCrLf & vbCrLf & "SQL:" & sSQL)
            End If

            ' This runs on the same open connection after the first reader has been read, so DAL
            ' has to allow a second Reader_Execute on one connection.
            sSQL = "Select ERPPaymentID, ManMatchFromERP, ExportOnlyMatchedPayments, UnDoDoubleMatched, UnDoAllDoubleMatched FROM Company"

            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute() Then
                If oMyDal.Reader_HasRows = True Then
                    ' There is no Exit Do here, so every Company row is read and the last one read
                    ' sets the five parameters.
                    Do While oMyDal.Reader_ReadRecord
                        sERPPaymentID = oMyDal.Reader_GetString("ERPPaymentID")
                        bManMatchFromERP = oMyDal.Reader_GetString("ManMatchFromERP")
                        bExportOnlyMacthedPayments = oMyDal.Reader_GetString("ExportOnlyMatchedPayments")
                        bUnDoDoubleMatched = oMyDal.Reader_GetString("UnDoDoubleMatched")
                        bUnDoAllDoubleMatched = oMyDal.Reader_GetString("UnDoAllDoubleMatched")
                    Loop
                End If
            Else
                Throw New System.Exception("Feilmelding" & vbCrLf & LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: RestoreManualSetup" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

    End Function
    ''' <summary>
    ''' Fills the ByRef backup settings from the Company row with Company_ID = 1. If that row does
    ''' not exist, the loop body never runs and every parameter keeps its incoming value.
    ''' </summary>
    Public Function GetBBExportBackupInfo(ByRef bCreateBackup As Boolean, ByRef bBckBeforeImport As Boolean, ByRef bBckBeforeExport As Boolean, ByRef bBckAfterExport As Boolean, ByRef sExportBackuppath As String, ByRef iExportBackupGenerations As Short)
        Dim oMyDal As DAL = Nothing
        Dim sSQL As String = ""

        Try

            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sSQL = "Select CreateBackup, BckBeforeImport, BckBeforeExport, BckAfterExport, ExportBackuppath, ExportBackupGenerations FROM Company WHERE Company_ID = 1"

            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute() Then
                ' There is no Reader_HasRows check. An empty result just skips the loop, and only
                ' a failed Reader_Execute raises an error.
                Do While oMyDal.Reader_ReadRecord
                    bCreateBackup = oMyDal.Reader_GetString("CreateBackup")
                    bBckBeforeImport = oMyDal.Reader_GetString("BckBeforeImport")
                    bBckBeforeExport = oMyDal.Reader_GetString("BckBeforeExport")
                    bBckAfterExport = oMyDal.Reader_GetString("BckAfterExport")
                    sExportBackuppath = oMyDal.Reader_GetString("ExportBackuppath")
                    ' Val returns 0 for an empty or non-numeric string, so a missing generation
                    ' count becomes 0. The result is narrowed to Short on assignment.
                    iExportBackupGenerations = Val(oMyDal.Reader_GetString("ExportBackupGenerations"))
                    Exit Do
                Loop
            Else
                Throw New System.Exception("Feilmelding" & vbCrLf & LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: GetBBExportBackupInfo" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If


    End Function

End Module
