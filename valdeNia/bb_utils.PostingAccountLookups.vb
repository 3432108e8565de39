' Helpers for payment posting. One decides whether a payment counts as an EU/EEA payment. Others
' read posting accounts (quick-posting list, no-match account and type, cash-discount pattern,
' type and text, account by name) from the MATCH_DiffAccounts table in the BBDB database, and a
' swap difference account from the SwapFiles table. One checks through a caller-supplied SQL
' template whether a payment is still open in the ERP database. Two rewrite strings. Each lookup
' opens its own DAL connection, runs one query, reads rows with
' Reader_ReadRecord/Reader_GetString, and closes the connection on both the normal and the error
' path. Some lookups rethrow wrapped errors while others swallow them and return "" or 0.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports valdeNia.Payment
Imports valdeNia.BabelFiles
Imports valdeNia.BabelFile
Imports valdeNia.Invoice
Imports valdeNia.Profile
Imports System.Linq
Partial Module bb_utils
    ''' <summary>
    ''' Returns True only when three things hold: PayType is "I", both the debit account's SWIFT
    ''' country and the creditor IBAN country pass IsSEPACountry, and (if bCheckCharges)
    ''' MON_ChargeMeDomestic is True while MON_ChargeMeAbroad is False. The payment object is
    ''' changed as a side effect, because BANK_SWIFTCode is trimmed in place.
    ''' </summary>
    Friend Function IsEU_EEAPayment(ByVal oPayment As valdeNia.Payment, Optional ByVal sSWIFTAdressDebitAccount As String = "", Optional ByVal bCheckCharges As Boolean = True) As Boolean

        'Purpose : To check if a payment is EU/EEA payment
        '         Par1: Payment object
        '         PAr 2: Swiftaddress to use when checking account
        Dim bReturnValue As Boolean
        Dim sCountrycode As String
        ' Starts empty, so a creditor account that is not an IBAN leaves it "". That case has
        ' already cleared the flag before IsSEPACountry sees it.
        Dim sCountrycodeCred As String = ""
        Dim bStatus As Boolean
        ' Starts True, and each failed country check clears it. Nothing sets it back to True.
        Dim bIsEUEEACurrency As Boolean = True

        ' The debit SWIFT address is looked up only when the caller passed none and the payment
        ' has a profile. The result is read back from sSWIFTAdressDebitAccount.
        If EmptyString(sSWIFTAdressDebitAccount) Then
            If oPayment.VB_Profile IsNot Nothing Then
                bStatus = FindAccSWIFTAddr(oPayment.I_Account, oPayment.VB_Profile, oPayment.VB_FilenameOut_ID, sSWIFTAdressDebitAccount, False, "", "")
            End If
        End If
        ' Characters 5-6 of a BIC are the ISO country code, so "ABCDNOKK" gives "NO". An empty or
        ' short address gives "", which then goes to IsSEPACountry.
        sCountrycode = Mid(sSWIFTAdressDebitAccount, 5, 2)

        oPayment.BANK_SWIFTCode = Trim(oPayment.BANK_SWIFTCode)

        'IF SEPA credit transfers then return True
        If oPayment.PayType = "I" Then
            ' A debit-side country outside SEPA clears the flag, but the creditor checks still
            ' run. Only the combined result is returned.
            If Not IsSEPACountry(sCountrycode) Then
                bIsEUEEACurrency = False
            End If
            If IsIBANNumber(oPayment.E_Account) Then
                ' The first two characters of an IBAN are its country code, so an account starting
                ' "NO93" gives "NO".
                sCountrycodeCred = oPayment.E_Account.Substring(0, 2)
            Else
                bIsEUEEACurrency = False
            End If
            If Not IsSEPACountry(sCountrycodeCred) Then
                bIsEUEEACurrency = False
            End If

            bReturnValue = bIsEUEEACurrency

        Else
            ' Payment types other than "I" are never EU/EEA. The charge check below can only clear
            ' the result, so it stays False.
            bReturnValue = False
        End If

        ' Charge check. If both ChargeMeDomestic and ChargeMeAbroad are True the result is False,
        ' and if ChargeMeDomestic is False the result is False. So only the domestic=True,
        ' abroad=False combination keeps a True result.
        If bCheckCharges Then
            If oPayment.MON_ChargeMeDomestic Then
                If oPayment.MON_ChargeMeAbroad Then
                    bReturnValue = False
                End If
            Else
                bReturnValue = False
            End If
        End If

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Returns a 16-by-n array: the first index is the field (0..15, with Dim1..Dim10 at 6..15) and
    ''' the second is the record. Rows come in SortOrder, Name order. If no row qualifies, the
    ''' result is Nothing rather than an empty array. Any failure is rethrown with the function name
    ''' prefixed.
    ''' </summary>
    Friend Function GetQuickPostingAccounts(ByRef iCompanyID As Short, ByRef iClientID As Short, Optional ByRef bOnlyObservationAccount As Boolean = False) As String(,)
        'Arr(0,n) = Accountname;
        'Arr(1,n) = Pattern
        'Arr(2,n) = Type
        'Arr(3,n) = Txt
        'Arr(4,n) = Function
        'Arr(5,n) = VATCode
        Dim oERPDB As DAL = Nothing
        Dim sSQL As String = ""
        Dim sAccountArr(,) As String = Nothing
        ' Starts at -1 so the first accepted row is stored at index 0.
        Dim nCounter As Integer = -1
        Dim bOK As Boolean

        Try
            ' 22.05.08
            ' E-CONNECT
            oERPDB = New DAL
            ' All MATCH_DiffAccounts lookups in this module use the BBDB database.
            oERPDB.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oERPDB.ConnectToDB() Then
                Throw New Exception(oERPDB.ErrorMessage)
            End If

            ' Company and client IDs are numeric Shorts and are concatenated straight into the SQL
            ' text.
            sSQL = "SELECT * FROM MATCH_DiffAccounts WHERE Company_ID = " & iCompanyID.ToString & " And Client_ID = " & iClientID.ToString & " ORDER BY SortOrder, Name"
            oERPDB.SQL = sSQL

            If oERPDB.Reader_Execute Then
                Do While oERPDB.Reader_ReadRecord
                    'New: 26.11.09
                    '*********************************************************
                    'This part of the Function is made in two versions.
                    'bOnlyObservationAccount = True:
                    '   Only return observationaccount
                    'bOnlyObservationAccount = False:
                    '   Only return ordinaryaccounts (no vatfunctions)

                    If bOnlyObservationAccount Then
                        ' Under Option Compare Text this comparison ignores case, so "nomatch"
                        ' also qualifies as the observation account.
                        If oERPDB.Reader_GetString("Function") = "NOMATCH" Then
                            bOK = True
                        Else
                            bOK = False
                        End If
                    Else
                        bOK = True
                        ' Val reads the leading number of the Type text, so "5" or "5 " is
                        ' excluded, and a non-numeric Type gives 0 and is kept.
                        If Val(oERPDB.Reader_GetString("Type")) = 5 Then 'vatfunctions
                            bOK = False
                        End If
                    End If

                    If bOK Then
                        nCounter = nCounter + 1
                        ' ReDim Preserve can only grow the last dimension, which is why the record
                        ' index is second and the field index first. Each accepted row copies the
                        ' whole array once.
                        ReDim Preserve sAccountArr(15, nCounter)
                        sAccountArr(0, nCounter) = oERPDB.Reader_GetString("Name")
                        sAccountArr(1, nCounter) = oERPDB.Reader_GetString("Pattern")
                        sAccountArr(2, nCounter) = oERPDB.Reader_GetString("Type")
                        sAccountArr(3, nCounter) = oERPDB.Reader_GetString("Txt")
                        sAccountArr(4, nCounter) = oERPDB.Reader_GetString("Function")
                        sAccountArr(5, nCounter) = oERPDB.Reader_GetString("VATCode")
                        'dim 1-10
                        sAccountArr(6, nCounter) = oERPDB.Reader_GetString("Dim1")
                        sAccountArr(7, nCounter) = oERPDB.Reader_GetString("Dim2")
                        sAccountArr(8, nCounter) = oERPDB.Reader_GetString("Dim3")
                        sAccountArr(9, nCounter) = oERPDB.Reader_GetString("Dim4")
                        sAccountArr(10, nCounter) = oERPDB.Reader_GetString("Dim5")
                        sAccountArr(11, nCounter) = oERPDB.Reader_GetString("Dim6")
                        sAccountArr(12, nCounter) = oERPDB.Reader_GetString("Dim7")
                        sAccountArr(13, nCounter) = oERPDB.Reader_GetString("Dim8")
                        sAccountArr(14, nCounter) = oERPDB.Reader_GetString("Dim9")
                        sAccountArr(15, nCounter) = oERPDB.Reader_GetString("Dim10")

                    End If
                Loop
            Else
                ' A query that fails to execute becomes an exception. The Catch below closes the
                ' connection and wraps the message.
                Throw New Exception(LRSCommon(45002) & oERPDB.ErrorMessage)
            End If

        Catch ex As Exception

            ' The connection is closed here on the error path and again after the Try on the
            ' normal path. Setting it to Nothing stops the second close from running after an
            ' error.
            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

            Throw New Exception("Function: GetQuickPostingsAccounts" & vbCrLf & ex.Message)

        Finally

        End Try

        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If

        ' Returns Nothing when no row was accepted, so callers must test for that before using
        ' UBound.
        GetQuickPostingAccounts = sAccountArr

    End Function

    ''' <summary>
    ''' Replaces the placeholders BB_NAME, BB_BATCHREFERENCE, BB_REFERENCE and BB_DATE, matched
    ''' without regard to case, with values from the payment and batch. Because sString is ByRef,
    ''' the caller's variable is rewritten too, not only the return value. Any error is raised again
    ''' with the same number and this function's name as its source.
    ''' </summary>
    Friend Function ReplaceTextString(ByRef sString As String, ByRef oBatch As Batch, ByRef oPayment As Payment) As String
        'Purpose: To replace some special characters when using FormatAfterImport_ERP
        'Check for createinvfromBabel

        Const PROCNAME As String = "ReplaceTextString"

        On Error GoTo ERR_ReplaceTextString

        If InStr(1, sString, "BB_NAME", CompareMethod.Text) > 0 Then
            ' Example: "Paid by BB_NAME" with E_Name "  Acme " becomes "Paid by Acme".
            sString = Replace(sString, "BB_NAME", Trim(oPayment.E_Name), , , CompareMethod.Text)
        End If

        If InStr(1, sString, "BB_BATCHREFERENCE", CompareMethod.Text) > 0 Then
            ' 15.07.2019 changed some part of next code line
            ' we sat on the field pos 55 BUT if not filled, we used field pos 60 - instead of using
            ' all 15 chars in pos 55-60
            If EmptyString(oPayment.REF_Bank1) Then
                sString = Replace(sString, "BB_BATCHREFERENCE", Trim(oPayment.REF_Bank2), , , CompareMethod.Text)
            Else
                sString = Replace(sString, "BB_BATCHREFERENCE", Trim(oPayment.REF_Bank1), , , CompareMethod.Text)
            End If
        End If
        If InStr(1, sString, "BB_REFERENCE", CompareMethod.Text) > 0 Then
            ' BB_REFERENCE takes the batch's bank reference, not the payment's.
            sString = Replace(sString, "BB_REFERENCE", Trim(oBatch.REF_Bank), , , CompareMethod.Text)
        End If
        If InStr(1, sString, "BB_DATE", CompareMethod.Text) > 0 Then
            ' The value date is formatted by DateToString.
            sString = Replace(sString, "BB_DATE", DateToString(oPayment.DATE_Value), , , CompareMethod.Text)
        End If
        ReplaceTextString = sString
        On Error GoTo 0
        Exit Function

ERR_ReplaceTextString:

        ' Keeps the original error number and description but replaces the source with the
        ' function name.
        Err.Raise(Err.Number, "ReplaceTextString", Err.Description)
        Exit Function

    End Function

    ''' <summary>
    ''' Returns the trimmed Pattern of the client's single NOMATCH row and fills Dim1..Dim10 through
    ''' the ByRef parameters. Dim values are not trimmed. Zero matching rows, or more than one,
    ''' raise an exception with the function name prefixed.
    ''' </summary>
    Friend Function GetNoMatchAccount(ByRef iCompanyNo As Integer, ByRef iClient_ID As Integer, Optional ByRef sDim1 As String = "", Optional ByRef sDim2 As String = "", Optional ByRef sDim3 As String = "", Optional ByRef sDim4 As String = "", Optional ByRef sDim5 As String = "", Optional ByRef sDim6 As String = "", Optional ByRef sDim7 As String = "", Optional ByRef sDim8 As String = "", Optional ByRef sDim9 As String = "", Optional ByRef sDim10 As String = "") As String

        Dim oERPDB As DAL = Nothing
        Dim sSQL As String = ""
        Dim iCounter As Short = 0
        Dim sReturnString As String = ""

        Try
            ' 22.05.08
            ' E-CONNECT
            oERPDB = New DAL
            oERPDB.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oERPDB.ConnectToDB() Then
                Throw New Exception(oERPDB.ErrorMessage)
            End If

            sSQL = "SELECT Pattern, Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10 FROM Match_DiffAccounts WHERE Company_ID = "
            sSQL = sSQL & iCompanyNo.ToString & " AND Client_ID = "
            sSQL = sSQL & iClient_ID.ToString & " AND [Function] = 'NOMATCH'"
            oERPDB.SQL = sSQL

            If oERPDB.Reader_Execute Then
                Do While oERPDB.Reader_ReadRecord
                    ' Counts every row. With duplicates the Dim parameters end up holding the last
                    ' row's values, even though an exception follows.
                    iCounter += 1
                    sReturnString = Trim(oERPDB.Reader_GetString("Pattern"))
                    sDim1 = oERPDB.Reader_GetString("Dim1")
                    sDim2 = oERPDB.Reader_GetString("Dim2")
                    sDim3 = oERPDB.Reader_GetString("Dim3")
                    sDim4 = oERPDB.Reader_GetString("Dim4")
                    sDim5 = oERPDB.Reader_GetString("Dim5")
                    sDim6 = oERPDB.Reader_GetString("Dim6")
                    sDim7 = oERPDB.Reader_GetString("Dim7")
                    sDim8 = oERPDB.Reader_GetString("Dim8")
                    sDim9 = oERPDB.Reader_GetString("Dim9")
                    sDim10 = oERPDB.Reader_GetString("Dim10")
                Loop

                ' The count check runs only after all rows are read. A missing or duplicated
                ' NOMATCH row is an error rather than a choice between rows.
                If iCounter = 0 Then
                    Throw New Exception(LRSCommon(45002) & vbCrLf & LRS(15704))
                ElseIf iCounter > 1 Then
                    Throw New Exception(LRSCommon(45002) & vbCrLf & LRS(15705)) '...two or more times
                End If

            Else
                ' Covers a query that could not be executed, as opposed to one that returned no
                ' rows.
                Throw New Exception(LRSCommon(45002) & vbCrLf & oERPDB.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

            Throw New Exception("Function: GetNoMatchAccount" & vbCrLf & ex.Message)

        Finally

        End Try

        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If

        GetNoMatchAccount = sReturnString

    End Function

    ''' <summary>
    ''' Same query rules as GetNoMatchAccount, but reads the Type column. It requires exactly one
    ''' NOMATCH row and returns that row's Type as an Integer.
    ''' </summary>
    Friend Function GetNoMatchAccountType(ByRef iCompanyNo As Integer, ByRef iClient_ID As Integer) As Integer

        Dim oERPDB As DAL = Nothing
        Dim sSQL As String = ""
        Dim iCounter As Short = 0
        Dim sReturnString As String = ""


        Try
            ' 22.05.08
            ' E-CONNECT
            oERPDB = New DAL
            oERPDB.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oERPDB.ConnectToDB() Then
                Throw New Exception(oERPDB.ErrorMessage)
            End If

            sSQL = "SELECT Type FROM Match_DiffAccounts WHERE Company_ID = "
            sSQL = sSQL & iCompanyNo.ToString & " AND Client_ID = "
            sSQL = sSQL & iClient_ID.ToString & " AND [Function] = 'NOMATCH'"
            oERPDB.SQL = sSQL

            If oERPDB.Reader_Execute Then
                Do While oERPDB.Reader_ReadRecord
                    iCounter += 1
                    ' Type is kept as text here and converted only after the connection is closed.
                    sReturnString = oERPDB.Reader_GetString("Type")
                Loop

                If iCounter = 0 Then
                    Throw New Exception(LRSCommon(45002) & vbCrLf & LRS(15704))
                ElseIf iCounter > 1 Then
                    Throw New Exception(LRSCommon(45002) & vbCrLf & LRS(15705)) '...two or more times
                End If

            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oERPDB.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

            Throw New Exception("Function: GetNoMatchAccount" & vbCrLf & ex.Message)

        Finally

        End Try

        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If

        ' CInt runs outside the Try, so a Type value that cannot be converted raises a conversion
        ' error straight to the caller without the function-name prefix.
        GetNoMatchAccountType = CInt(sReturnString)

    End Function


    ''' <summary>
    ''' Returns the Pattern of the client's CASHDISCOUNT row. No row, a second row, or any database
    ''' failure all return "", because the Catch turns every exception into an empty result.
    ''' </summary>
    Friend Function GetDiscountAccount(ByRef lCompanyNo As Integer, ByRef lClient_ID As Integer) As String


        'Returns the cash discount account
        Dim oERPDB As DAL
        Dim sSQL As String = ""
        Dim sAccount As String = ""
        Dim lCounter As Integer = 0

        Try

            oERPDB = New DAL
            oERPDB.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oERPDB.ConnectToDB() Then
                Throw New Exception(oERPDB.ErrorMessage)
            End If

            sSQL = "SELECT Pattern FROM Match_DiffAccounts WHERE Company_ID = "
            ' Str puts a leading space before a non-negative number, so Trim$ is needed: Str(5) is
            ' " 5" and the SQL gets "5".
            sSQL = sSQL & Trim$(Str(lCompanyNo)) & " AND Client_ID = "
            sSQL = sSQL & Trim$(Str(lClient_ID)) & " AND [Function] = 'CASHDISCOUNT'"
            oERPDB.SQL = sSQL

            If oERPDB.Reader_Execute Then
                Do While oERPDB.Reader_ReadRecord
                    sAccount = oERPDB.Reader_GetString("Pattern")
                    lCounter = lCounter + 1
                    ' The duplicate check is inside the loop, so the second row throws at once and
                    ' the Catch returns "".
                    If lCounter > 1 Then
                        Throw New Exception(LRSCommon(20050)) 'More than one %1 in table %2.
                    End If
                Loop

            End If

        Catch ex As Exception

            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

            Return ""

        End Try


        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If

        Return sAccount

    End Function

    ''' <summary>
    ''' Returns the Type of the client's CASHDISCOUNT row as a number. Zero is returned for no row,
    ''' for a non-numeric Type, and for any failure. There is no duplicate check, so with several
    ''' rows the last one read wins.
    ''' </summary>
    Friend Function GetDiscountAccountType(ByRef lCompanyNo As Integer, ByRef lClient_ID As Integer) As Integer

        'Returns the type of the cash discount account
        Dim oERPDB As DAL
        Dim sSQL As String
        Dim lReturnvalue As Integer = 0

        Try

            oERPDB = New DAL
            oERPDB.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oERPDB.ConnectToDB() Then
                Throw New Exception(oERPDB.ErrorMessage)
            End If

            sSQL = "SELECT Type FROM Match_DiffAccounts WHERE Company_ID = "
            sSQL = sSQL & Trim$(Str(lCompanyNo)) & " AND Client_ID = "
            sSQL = sSQL & Trim$(Str(lClient_ID)) & " AND [Function] = 'CASHDISCOUNT'"
            oERPDB.SQL = sSQL

            If oERPDB.Reader_Execute Then
                Do While oERPDB.Reader_ReadRecord
                    ' Bugfix 24.10.06 Translate string to value
                    lReturnvalue = Val(oERPDB.Reader_GetString("Type"))
                Loop

            End If

        Catch ex As Exception

            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

            Return 0

        End Try

        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If

        Return lReturnvalue

    End Function

    ''' <summary>
    ''' Returns the Txt of the client's CASHDISCOUNT row. "" is returned when there is no row or on
    ''' any failure. With several rows the last one read wins.
    ''' </summary>
    Friend Function GetDiscountAccountText(ByRef lCompanyNo As Integer, ByRef lClient_ID As Integer) As String


        'Returns the text of the cash discount account
        Dim oERPDB As DAL
        Dim sSQL As String = ""
        Dim sText As String = ""

        Try

            oERPDB = New DAL
            oERPDB.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oERPDB.ConnectToDB() Then
                Throw New Exception(oERPDB.ErrorMessage)
            End If

            sSQL = "SELECT Txt FROM Match_DiffAccounts WHERE Company_ID = "
            sSQL = sSQL & Trim$(Str(lCompanyNo)) & " AND Client_ID = "
            sSQL = sSQL & Trim$(Str(lClient_ID)) & " AND [Function] = 'CASHDISCOUNT'"
            oERPDB.SQL = sSQL

            If oERPDB.Reader_Execute Then
                Do While oERPDB.Reader_ReadRecord
                    sText = oERPDB.Reader_GetString("Txt")
                Loop

            End If

        Catch ex As Exception

            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

            ' The error is swallowed. Execution carries on past the Try, closes nothing further
            ' because oERPDB is already Nothing, and returns "".
            sText = ""

        Finally


        End Try


        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If

        GetDiscountAccountText = sText

    End Function

    ''' <summary>
    ''' Looks up a MATCH_DiffAccounts row by name for the company and client. It returns its Pattern
    ''' and fills Dim1..Dim10 through the ByRef parameters. Both "not found" and "found twice" are
    ''' raised with Err.Raise inside the Try, so the Catch turns them into an empty return value.
    ''' </summary>
    Friend Function GetAccountFromName(ByVal lCompanyNo As Long, ByVal lClient_ID As Long, ByVal sAccountName As String, Optional ByRef sDim1 As String = "", Optional ByRef sDim2 As String = "", Optional ByRef sDim3 As String = "", Optional ByRef sDim4 As String = "", Optional ByRef sDim5 As String = "", Optional ByRef sDim6 As String = "", Optional ByRef sDim7 As String = "", Optional ByRef sDim8 As String = "", Optional ByRef sDim9 As String = "", Optional ByRef sDim10 As String = "") As String
        'Returns the account based on the name of the account sAccountName
        'Only meaningful for the NO-MATCH account, as the name is not unique
        'for this account and the Pattern
        Dim oERPDB As DAL
        Dim sSQL As String = ""
        Dim sAccount As String = ""
        Dim lCounter As Integer = 0

        Try

            oERPDB = New DAL
            oERPDB.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oERPDB.ConnectToDB() Then
                Throw New Exception(oERPDB.ErrorMessage)
            End If

            sSQL = "SELECT Pattern, Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10 " & _
            "FROM Match_DiffAccounts WHERE Company_ID = "
            sSQL = sSQL & Trim$(Str(lCompanyNo)) & " AND Client_ID = "
            ' Single quotes in the name are doubled for the SQL literal, so "O'Neil" is sent as
            ' 'O''Neil'.
            sSQL = sSQL & Trim$(Str(lClient_ID)) & " AND ucase(Name) = '" & Replace(sAccountName, "'", "''") & "'"

            oERPDB.SQL = sSQL

            If oERPDB.Reader_Execute Then
                ' HasRows separates "no such name" from a name that exists, but both cases end in
                ' the Catch.
                If oERPDB.Reader_HasRows Then

                    Do While oERPDB.Reader_ReadRecord
                        lCounter = lCounter + 1
                        ' Only the first row fills the outputs. On a second row the Dim parameters
                        ' keep the first row's values even though the function returns "".
                        If lCounter = 1 Then
                            sAccount = oERPDB.Reader_GetString("Pattern")
                            sDim1 = oERPDB.Reader_GetString("Dim1")
                            sDim2 = oERPDB.Reader_GetString("Dim2")
                            sDim3 = oERPDB.Reader_GetString("Dim3")
                            sDim4 = oERPDB.Reader_GetString("Dim4")
                            sDim5 = oERPDB.Reader_GetString("Dim5")
                            sDim6 = oERPDB.Reader_GetString("Dim6")
                            sDim7 = oERPDB.Reader_GetString("Dim7")
                            sDim8 = oERPDB.Reader_GetString("Dim8")
                            sDim9 = oERPDB.Reader_GetString("Dim9")
                            sDim10 = oERPDB.Reader_GetString("Dim10")
                        Else
                            Err.Raise(15705, "GetAccountFromName", LRS(15705)) '...two or more times
                        End If
                    Loop
                Else
                    'Return blank if the name of the account is not found
                    Err.Raise(15704, "GetAccountFromName", LRS(15706))
                End If
            End If

        Catch ex As Exception

            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

            ' The Dim parameters are not reset here, so after a duplicate-name error they may
            ' still hold values while the function returns "".
            sAccount = ""

        End Try

        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If

        GetAccountFromName = sAccount

    End Function

    ''' <summary>
    ''' Returns the DiffAccount column of the SwapFiles row whose upper-cased Name matches
    ''' sAccountName for the company. Unlike the MATCH_DiffAccounts lookups, there is no client
    ''' filter. A missing name, a duplicate name and any failure all return "".
    ''' </summary>
    Friend Function GetSwapDiffAccountFromName(ByVal lCompanyNo As Long, ByVal sAccountName As String) As String
        'Returns the difference account for swapping from Factoring account to the client account for customerpayments
        Dim oERPDB As DAL
        Dim sSQL As String = ""
        Dim sDiffAccount As String = ""
        Dim lCounter As Integer = 0

        Const PROCNAME As String = "GetSwapDiffAccountFromName"

        Try

            oERPDB = New DAL
            oERPDB.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oERPDB.ConnectToDB() Then
                Throw New Exception(oERPDB.ErrorMessage)
            End If

            sSQL = "SELECT *  FROM SwapFiles WHERE Company_ID = " & Trim$(Str(lCompanyNo))
            ' The name is quote-doubled the same way as in GetAccountFromName.
            sSQL = sSQL & " AND UCASE(Name) = '" & Replace(sAccountName, "'", "''") & "'"

            oERPDB.SQL = sSQL

            If oERPDB.Reader_Execute Then
                If oERPDB.Reader_HasRows Then

                    Do While oERPDB.Reader_ReadRecord
                        lCounter = lCounter + 1
                        If lCounter = 1 Then
                            sDiffAccount = oERPDB.Reader_GetString("DiffAccount")
                        Else
                            ' Err.Raise throws inside the Try, so a duplicate name ends in the
                            ' Catch and the function returns "".
                            Err.Raise(15705, "GetSwapDiffAccountFromName", LRS(15705)) '...two or more times
                        End If
                    Loop
                Else
                    'Return blank if diffaccount is not found
                    sDiffAccount = ""
                End If
            End If

        Catch ex As Exception

            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

            sDiffAccount = ""

        End Try

        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If

        GetSwapDiffAccountFromName = sDiffAccount

    End Function

    ''' <summary>
    ''' Runs a caller-supplied SQL template against the ERP database to decide whether the payment's
    ''' invoice is still open. The template can use the placeholders BB_ERPID, BB_ClientNo and
    ''' BB_ClientName. Any BBRET_Open, BBRET_Amount or BBRET_MatchID columns are read only if the
    ''' template text names them. The result is True only when exactly one row comes back and no
    ''' named check fails. When the check is switched off, the result is True without querying.
    ''' </summary>
    Friend Function CheckIfPaymentIsOpenInERP(ByVal oPayment As Payment, ByVal oClient As Client, ByVal sCheckERPSQL As String, ByVal bCheckIfPaymentIsOpenInERP As Boolean, Optional ByVal bCalledFromFormMatch_Manual As Boolean = True, Optional ByVal sUnique_ERPID As String = Nothing, Optional ByVal nMON_InvoiceAmount As Double = 0) As Boolean

        Dim oERPDB As DAL
        Dim sMySQL As String = ""
        Dim lCounter As Integer
        Dim bReturnValue As Boolean
        Dim bCheckFailed As Boolean = False
        Dim sMatchID As String = ""

        Const PROCNAME As String = "CheckIfPaymentIsOpenInERP"

        Try

            ' For strings, "= Nothing" is also True for "", so an empty ID falls back to the
            ' payment too. In that case the payment's invoice amount replaces any amount passed
            ' in. oPayment must therefore not be Nothing unless a non-empty ID is given.
            If sUnique_ERPID = Nothing Then
                sUnique_ERPID = Trim$(oPayment.Unique_ERPID)
                nMON_InvoiceAmount = oPayment.MON_InvoiceAmount
            End If

            If bCheckIfPaymentIsOpenInERP Then
                ' An empty ERP ID cannot be checked and gives False.
                If Not EmptyString(sUnique_ERPID) Then

                    oERPDB = New DAL
                    ' The ERP connection is always opened with company 1 and DB profile 1,
                    ' whatever the payment's own company.
                    oERPDB.Company_ID = 1
                    oERPDB.DBProfile_ID = 1
                    oERPDB.TypeOfDB = DAL.DatabaseType.ERPDB
                    If Not oERPDB.ConnectToDB() Then
                        Throw New Exception(oERPDB.ErrorMessage)
                    Else
                        bCheckFailed = True

                        ' From here the answer defaults to True; a query that fails to execute
                        ' answers False.
                        bReturnValue = True

                        'Since unique_erpid functions are not decided, only one alternative at the moment, but may be changed later
                        sMySQL = Replace(sCheckERPSQL, "BB_ERPID", Replace(sUnique_ERPID, "'", "''"), , , CompareMethod.Text)

                        ' Client number and name are quote-doubled the same way as the ERP ID
                        ' before substitution. Placeholders are matched without regard to case.
                        sMySQL = Replace(sMySQL, "BB_ClientNo", Replace(oClient.ClientNo, "'", "''"), , , CompareMethod.Text)
                        sMySQL = Replace(sMySQL, "BB_ClientName", Replace(Trim(oClient.Name), "'", "''"), , , CompareMethod.Text)

                        oERPDB.SQL = sMySQL
                        If oERPDB.Reader_Execute() Then
                            Do While oERPDB.Reader_ReadRecord()
                                lCounter = lCounter + 1
                                ' Column checks depend on the template text, not on the columns
                                ' returned. Each read row is checked, so any row with Open "FALSE"
                                ' or a differing amount gives False.
                                If InStr(1, sCheckERPSQL, "BBRET_Open", CompareMethod.Text) > 0 Then
                                    ' Sjekk BBRET_Open i SQL streng
                                    If oERPDB.Reader_GetString("BBRET_Open").ToUpper = "FALSE" Then
                                        bReturnValue = False
                                    End If
                                End If
                                If InStr(1, sCheckERPSQL, "BBRET_Amount", CompareMethod.Text) > 0 Then
                                    ' Val reads the amount with "." as the decimal mark, so
                                    ' "1250.50" gives 1250.5. IsEqualAmount then compares it with
                                    ' the invoice amount.
                                    If Not IsEqualAmount(Val(oERPDB.Reader_GetString("BBRET_Amount")), nMON_InvoiceAmount) Then
                                        bReturnValue = False
                                    End If
                                End If
                                If InStr(1, sCheckERPSQL, "BBRET_MATCHID", CompareMethod.Text) > 0 Then
                                    'Values used if bCalledFromFormMatch_Manual = True
                                    sMatchID = oERPDB.Reader_GetString("BBRET_MatchID")
                                End If
                            Loop

                            ' Zero rows or several rows both give False, so the template has to
                            ' select the one invoice.
                            If Not (lCounter = 1) Then
                                bReturnValue = False
                            End If

                            ' The match ID is stored on the payment only when the check passed. It
                            ' is the value from the last row read, which is the only row once the
                            ' count is 1.
                            If bReturnValue Then
                                If InStr(1, sCheckERPSQL, "BBRET_MATCHID", CompareMethod.Text) <> 0 Then
                                    If Not oPayment Is Nothing Then
                                        'Store MatchID
                                        oPayment.MATCH_MatchingIDAgainstObservationAccount = sMatchID
                                    End If
                                End If
                            End If
                        Else
                            ' A template that fails to execute answers False instead of raising.
                            bReturnValue = False
                        End If
                        bCheckFailed = False
                    End If

                Else
                    bReturnValue = False
                End If

            Else
                ' With the check switched off, every payment counts as open.
                bReturnValue = True
            End If

        Catch ex As Exception

            If Not oERPDB Is Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

            ' bCheckFailed is True only between connecting and finishing the check, so an
            ' exception there gives False. Any other exception is swallowed, and the result is
            ' whatever bReturnValue held.
            If bCheckFailed Then
                bReturnValue = False
                CheckIfPaymentIsOpenInERP = False
                Exit Function
            End If

        End Try

        If Not oERPDB Is Nothing Then
            oERPDB.Close()
            oERPDB = Nothing
        End If

        CheckIfPaymentIsOpenInERP = bReturnValue

    End Function
    ''' <summary>
    ''' Removes every character listed in sCharactersToRemove from a copy of sString, ignoring case.
    ''' Example: ("Ab-1a", "a-") gives "b1". An empty list returns the string unchanged.
    ''' </summary>
    Friend Function RemoveCharacters(ByRef sString As String, ByRef sCharactersToRemove As String, Optional ByVal bAllCharacters As Boolean = False) As String
        Dim i As Integer
        Dim sMyString As String

        If bAllCharacters Then
            ' Because sCharactersToRemove is ByRef, asking for all characters also overwrites the
            ' caller's variable with the A-Z list. Only the 26 listed letters are removed, in
            ' either case, so "NO93 86" gives "93 86".
            sCharactersToRemove = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        End If
        sMyString = sString

        For i = 1 To Len(sCharactersToRemove)

            sMyString = Replace(sMyString, Mid(sCharactersToRemove, i, 1), "", , , CompareMethod.Text)

        Next i

        RemoveCharacters = sMyString

    End Function



End Module
