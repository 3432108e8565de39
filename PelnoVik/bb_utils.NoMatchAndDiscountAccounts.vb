' Reads per-company and per-client difference-account settings from the Match_DiffAccounts and
' SwapFiles tables of the BB database, and asks the ERP database whether a payment's invoice is
' still open. Each lookup opens its own valdeNia.DAL connection, builds a SELECT by concatenating
' the IDs into the SQL text, reads every returned row, and closes the connection on both the
' normal and the error path, so no connection outlives a call. The NOMATCH lookups throw when zero
' or several rows match, while the CASHDISCOUNT and name lookups catch their errors and return an
' empty string or zero instead. RemoveCharacters is a standalone string helper.
Option Strict Off
Option Explicit On

Partial Module bb_utils

    Private oCertificate As System.Security.Cryptography.X509Certificates.X509Certificate2

    ''' <summary>
    ''' Returns the trimmed Pattern of the single NOMATCH row for the company and client, and hands
    ''' its ten dimension values back through the ByRef arguments. Zero or several matching rows
    ''' make it throw, so callers must catch; when several rows exist, the dimension arguments
    ''' already hold the last row's values at the time of the throw.
    ''' </summary>
    Function GetNoMatchAccount(ByRef iCompanyNo As Integer, ByRef iClient_ID As Integer, Optional ByRef sDim1 As String = "", Optional ByRef sDim2 As String = "", Optional ByRef sDim3 As String = "", Optional ByRef sDim4 As String = "", Optional ByRef sDim5 As String = "", Optional ByRef sDim6 As String = "", Optional ByRef sDim7 As String = "", Optional ByRef sDim8 As String = "", Optional ByRef sDim9 As String = "", Optional ByRef sDim10 As String = "") As String
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim iCounter As Int16 = 0
        Dim sReturnValue As String = ""

        Try

            'Open connection to the database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' The IDs are typed Integer, so concatenating their ToString output cannot add quotes
            ' or other text to the SQL.
            sMySQL = "SELECT Pattern, Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10 FROM Match_DiffAccounts" & _
                    " WHERE Company_ID = "

            sMySQL = sMySQL & iCompanyNo.ToString & " AND Client_ID = "

            sMySQL = sMySQL & iClient_ID.ToString & " AND [Function] = 'NOMATCH'"

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute() Then

                ' Every row overwrites the return values, so the count check after the loop, not
                ' the loop itself, decides whether the result is usable.
                Do While oMyDal.Reader_ReadRecord

                    iCounter = iCounter + 1

                    'ok, return values;
                    sReturnValue = Trim(oMyDal.Reader_GetString("Pattern"))
                    sDim1 = oMyDal.Reader_GetString("Dim1")
                    sDim2 = oMyDal.Reader_GetString("Dim2")
                    sDim3 = oMyDal.Reader_GetString("Dim3")
                    sDim4 = oMyDal.Reader_GetString("Dim4")
                    sDim5 = oMyDal.Reader_GetString("Dim5")
                    sDim6 = oMyDal.Reader_GetString("Dim6")
                    sDim7 = oMyDal.Reader_GetString("Dim7")
                    sDim8 = oMyDal.Reader_GetString("Dim8")
                    sDim9 = oMyDal.Reader_GetString("Dim9")
                    sDim10 = oMyDal.Reader_GetString("Dim10")

                Loop

                ' Exactly one row is the only case that falls through to the return; for example,
                ' two NOMATCH rows for client 7 end in the 15705 message.
                If iCounter = 0 Then
                    'No NoMatch account is registred
                    Throw New Exception(LRSCommon(45002) & vbCrLf & LRS(15704))
                ElseIf iCounter = 1 Then
                    ' Only one NoMatch account, we return this one
                    ' ------------------------------------------------------
                Else
                    Throw New Exception(LRSCommon(45002) & vbCrLf & LRS(15705))
                End If
            Else
                ' Reader_Execute returned False, so the DAL's own error text is passed on with the
                ' common prefix message.
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            ' The connection is closed before rethrowing, and the new exception carries only the
            ' function name and the original message text.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: GetNoMatchAccount" & vbNewLine & ex.Message)

        End Try

        ' The normal path also closes here, so every successful call leaves no open connection.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        Return sReturnValue

    End Function
    ''' <summary>
    ''' Runs the same NOMATCH selection as GetNoMatchAccount but reads the Type column, with the
    ''' same rule that exactly one row must exist or the call throws.
    ''' </summary>
    Function GetNoMatchAccountType(ByRef iCompanyNo As Integer, ByRef iClient_ID As Integer) As Integer
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim iCounter As Int16 = 0
        Dim sReturnValue As String = ""

        Try

            'Open connection to the database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT Type FROM Match_DiffAccounts" & _
                    " WHERE Company_ID = "

            sMySQL = sMySQL & iCompanyNo.ToString & " AND Client_ID = "

            sMySQL = sMySQL & iClient_ID.ToString & " AND [Function] = 'NOMATCH'"

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute() Then

                Do While oMyDal.Reader_ReadRecord

                    iCounter = iCounter + 1

                    'ok, return values;
                    sReturnValue = oMyDal.Reader_GetString("Type")

                Loop

                If iCounter = 0 Then
                    'No NoMatch account is registred
                    Throw New Exception(LRSCommon(45002) & vbCrLf & LRS(15704))
                ElseIf iCounter = 1 Then
                    ' Only one NoMatch account, we return this one
                    ' ------------------------------------------------------
                Else
                    Throw New Exception(LRSCommon(45002) & vbCrLf & LRS(15705))
                End If
            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: GetNoMatchAccount" & vbNewLine & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        ' CInt runs outside the Try, so a Type value that is not numeric raises a cast error that
        ' reaches the caller without the function-name prefix.
        Return CInt(sReturnValue)

    End Function

    ''' <summary>
    ''' Returns the Pattern of the CASHDISCOUNT row for the company and client, or an empty string
    ''' when there is no row, when a second row is found, or when the database call fails; callers
    ''' cannot tell these cases apart.
    ''' </summary>
    Function GetDiscountAccount(ByRef lCompanyNo As Integer, ByRef lClient_ID As Integer) As String


        Dim oMyDAL As valdeNia.DAL
        Dim sMySQL As String = ""
        Dim sCashDiscountAccount As String = ""
        Dim lCounter As Integer = 0

        Try

            'Open connection to the database
            oMyDAL = New valdeNia.DAL
            oMyDAL.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not oMyDAL.ConnectToDB() Then
                Throw New Exception(oMyDAL.ErrorMessage)
            End If

            ' 23.03.2017 - added Client_No
            sMySQL = "SELECT Pattern FROM Match_DiffAccounts" & _
                    " WHERE Company_ID = "

            ' Str puts a leading space before non-negative numbers, so Trim is needed; Str(12)
            ' gives " 12" and the SQL gets "12".
            sMySQL = sMySQL & Trim(Str(lCompanyNo)) & " AND Client_ID = "

            sMySQL = sMySQL & Trim(Str(lClient_ID)) & " AND [Function] = 'CASHDISCOUNT'"

            oMyDAL.SQL = sMySQL

            ' A False result from Reader_Execute is not treated as an error here; the function
            ' simply returns the empty initial value.
            If oMyDAL.Reader_Execute() Then
                Do While oMyDAL.Reader_ReadRecord

                    sCashDiscountAccount = oMyDAL.Reader_GetString("Pattern")

                    lCounter = lCounter + 1

                    ' The second row throws inside the Try, so the catch below turns it into an
                    ' empty return rather than an exception.
                    If lCounter > 1 Then
                        ' only 1 cashdiscount account can be registrered
                        Throw New Exception(LRSCommon(20050))
                    End If

                Loop

            End If

        Catch ex As Exception

            If Not oMyDAL Is Nothing Then
                oMyDAL.Close()
                oMyDAL = Nothing
            End If

            ' Every failure, including the duplicate-row case, ends here with an empty account.
            GetDiscountAccount = ""
            Exit Function

        End Try

        If Not oMyDAL Is Nothing Then
            oMyDAL.Close()
            oMyDAL = Nothing
        End If

        GetDiscountAccount = sCashDiscountAccount

    End Function
    ''' <summary>
    ''' Returns the numeric Type of the CASHDISCOUNT row, or 0 when there is no row or any step
    ''' fails; with several rows the last one read wins, since no count is checked here.
    ''' </summary>
    Function GetDiscountAccountType(ByRef lCompanyNo As Integer, ByRef lClient_ID As Integer) As Integer

        Dim oMyDAL As valdeNia.DAL
        Dim iDiffAccountType As Integer = 0

        Try

            'Open connection to the database
            oMyDAL = New valdeNia.DAL
            oMyDAL.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not oMyDAL.ConnectToDB() Then
                Throw New Exception(oMyDAL.ErrorMessage)
            End If

            ' 23.03.2017 - added Client_No
            Dim sMySQL As String
            sMySQL = "SELECT Type FROM Match_DiffAccounts" & _
                    " WHERE Company_ID = "

            sMySQL = sMySQL & Trim(Str(lCompanyNo)) & " AND Client_ID = "

            sMySQL = sMySQL & Trim(Str(lClient_ID)) & " AND [Function] = 'CASHDISCOUNT'"

            oMyDAL.SQL = sMySQL

            If oMyDAL.Reader_Execute() Then
                Do While oMyDAL.Reader_ReadRecord

                    ' Val reads only the leading numeric part and yields 0 for empty text, so "2"
                    ' gives 2, "2x" gives 2 and "" gives 0 without throwing.
                    iDiffAccountType = CInt(Val(oMyDAL.Reader_GetString("Type")))

                Loop

            End If

        Catch ex As Exception

            If Not oMyDAL Is Nothing Then
                oMyDAL.Close()
                oMyDAL = Nothing
            End If

            ' A zero result therefore means either no discount type or an error.
            GetDiscountAccountType = 0
            Exit Function

        End Try

        If Not oMyDAL Is Nothing Then
            oMyDAL.Close()
            oMyDAL = Nothing
        End If

        GetDiscountAccountType = iDiffAccountType

    End Function

    ''' <summary>
    ''' Returns the Txt of the CASHDISCOUNT row, or an empty string on no row or any failure; with
    ''' several rows the last one read wins.
    ''' </summary>
    Function GetDiscountAccountText(ByRef lCompanyNo As Integer, ByRef lClient_ID As Integer) As String

        Dim oMyDAL As valdeNia.DAL
        Dim sMySQL As String = ""
        Dim sCashDiscountText As String = ""

        Try

            'Open connection to the database
            oMyDAL = New valdeNia.DAL
            oMyDAL.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not oMyDAL.ConnectToDB() Then
                Throw New Exception(oMyDAL.ErrorMessage)
            End If

            sMySQL = "SELECT Txt FROM Match_DiffAccounts" & _
                    " WHERE Company_ID = "

            sMySQL = sMySQL & Trim(Str(lCompanyNo)) & " AND Client_ID = "

            sMySQL = sMySQL & Trim(Str(lClient_ID)) & " AND [Function] = 'CASHDISCOUNT'"

            oMyDAL.SQL = sMySQL

            If oMyDAL.Reader_Execute() Then
                Do While (oMyDAL.Reader_ReadRecord)

                    sCashDiscountText = oMyDAL.Reader_GetString("Txt")

                Loop

            End If

        Catch ex As Exception

            If Not oMyDAL Is Nothing Then
                oMyDAL.Close()
                oMyDAL = Nothing
            End If

            ' The catch does not exit, so execution continues to the common close and returns the
            ' empty text.
            sCashDiscountText = ""

        End Try

        If Not oMyDAL Is Nothing Then
            oMyDAL.Close()
            oMyDAL = Nothing
        End If

        GetDiscountAccountText = sCashDiscountText

    End Function

    ''' <summary>
    ''' Looks up a difference account by name for the company and client, returning its Pattern and
    ''' filling the ten ByRef dimension values from the first matching row; no row, a second row or
    ''' a failure all yield an empty string.
    ''' </summary>
    Function GetAccountFromName(ByVal lCompanyNo As Long, ByVal lClient_ID As Long, ByVal sAccountName As String, Optional ByRef sDim1 As String = "", Optional ByRef sDim2 As String = "", Optional ByRef sDim3 As String = "", Optional ByRef sDim4 As String = "", Optional ByRef sDim5 As String = "", Optional ByRef sDim6 As String = "", Optional ByRef sDim7 As String = "", Optional ByRef sDim8 As String = "", Optional ByRef sDim9 As String = "", Optional ByRef sDim10 As String = "") As String
        'Returns accounts for difference account given its name.
        Dim oMyDal As valdeNia.DAL
        Dim sMySQL As String = ""
        Dim sReturnAccount As String = ""
        Dim iCounter As Int16 = 0

        Try

            'Open connection to the database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT Pattern, Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10 FROM Match_DiffAccounts" & _
                    " WHERE Company_ID = "

            sMySQL = sMySQL & Trim(Str(lCompanyNo)) & " AND Client_ID = "

            ' Only the column side is uppercased, and the argument is used as passed; doubling
            ' single quotes keeps a name such as O'Neil inside the literal as 'O''Neil'.
            sMySQL = sMySQL & Trim(Str(lClient_ID)) & " AND ucase(Name) = '" & Replace(sAccountName, "'", "''") & "'"

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute() Then

                ' HasRows is checked first so that the no-row case can be raised as an error
                ' rather than returning silently from an empty loop.
                If oMyDal.Reader_HasRows Then

                    Do While oMyDal.Reader_ReadRecord

                        iCounter = iCounter + 1

                        ' The first row fills the outputs; the second row raises, so the dimension
                        ' arguments keep the first row's values even though the return is empty.
                        If iCounter = 1 Then
                            'ok, return values;
                            sReturnAccount = oMyDal.Reader_GetString("Pattern")
                            sDim1 = oMyDal.Reader_GetString("Dim1")
                            sDim2 = oMyDal.Reader_GetString("Dim2")
                            sDim3 = oMyDal.Reader_GetString("Dim3")
                            sDim4 = oMyDal.Reader_GetString("Dim4")
                            sDim5 = oMyDal.Reader_GetString("Dim5")
                            sDim6 = oMyDal.Reader_GetString("Dim6")
                            sDim7 = oMyDal.Reader_GetString("Dim7")
                            sDim8 = oMyDal.Reader_GetString("Dim8")
                            sDim9 = oMyDal.Reader_GetString("Dim9")
                            sDim10 = oMyDal.Reader_GetString("Dim10")

                        Else
                            Err.Raise(15705, "GetAccountFromName", LRS(15705))

                        End If
                    Loop
                Else
                    ' Err.Raise inside the Try becomes an exception caught below, so this leads to
                    ' an empty return, not an error for the caller.
                    Err.Raise(15704, "GetAccountFromName", LRS(15706))
                End If

            End If


        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            ' Any failure, including those raised just above, ends with an empty account string.
            sReturnAccount = ""

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        Return sReturnAccount

    End Function
    ''' <summary>
    ''' Looks up the DiffAccount of a SwapFiles row by company and name only, without a client
    ''' filter; no row, a second row or a failure gives an empty string.
    ''' </summary>
    Function GetSwapDiffAccountFromName(ByVal lCompanyNo As Long, ByVal sAccountName As String) As String
        Dim oMyDal As valdeNia.DAL
        Dim sMySQL As String = ""
        Dim sReturnAccount As String = ""
        Dim iCounter As Int16 = 0

        Try

            'Open connection to the database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT *  FROM SwapFiles" & _
                    " WHERE Company_ID = " & Trim(Str(lCompanyNo))

            ' The name is quoted with single quotes doubled, the same way as in
            ' GetAccountFromName.
            sMySQL = sMySQL & " AND UCASE(Name) = '" & Replace(sAccountName, "'", "''") & "'"

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute() Then

                If oMyDal.Reader_HasRows Then

                    Do While oMyDal.Reader_ReadRecord

                        iCounter = iCounter + 1

                        If iCounter = 1 Then
                            'ok, return values;
                            sReturnAccount = oMyDal.Reader_GetString("DiffAccount")
                        Else
                            ' Raising on the second row sends control to the catch, which clears
                            ' the value already taken from the first row.
                            Err.Raise(15705, "GetSwapDiffAccountFromName", LRS(15705))

                        End If
                    Loop
                Else
                    sReturnAccount = ""
                End If

            End If


        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            sReturnAccount = ""

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        Return sReturnAccount

    End Function

    ''' <summary>
    ''' Returns True when the ERP check is switched off, False when there is no ERP ID, and
    ''' otherwise runs the caller's SQL template against the ERP database and returns True only if
    ''' exactly one row comes back and none of its optional return columns marks the item as closed
    ''' or of a different amount.
    ''' </summary>
    Function CheckIfPaymentIsOpenInERP(ByVal oPayment As valdeNia.Payment, ByVal oClient As valdeNia.Client, ByVal sCheckERPSQL As String, ByVal bCheckIfPaymentIsOpenInERP As Boolean, Optional ByVal bCalledFromFormMatch_Manual As Boolean = True, Optional ByVal sUnique_ERPID As String = Nothing, Optional ByVal nMON_InvoiceAmount As Double = 0) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim iCounter As Integer
        Dim bIsOpen As Boolean
        Dim bUseVismaNET As Boolean
        Dim sReturn As String
        Dim lNo As Integer
        Dim bOnErrorReturnFalse As Boolean
        Dim sMatchID As String = ""

        ' The flag stays False until the connection is open, so errors before that point leave
        ' bIsOpen at its default False and fall through to the normal return.
        bOnErrorReturnFalse = False

        Try
            'Local function which will be executed the first time we match, if options on DB-profile are set to
            '   always check with backoffice if number is open.
            'If this function returns True, we will write the payment to backoffice

            If sUnique_ERPID = Nothing Then
                ' In VB an empty string equals Nothing, so an empty sUnique_ERPID also takes the
                ' ID and invoice amount from oPayment, replacing any amount the caller passed.
                sUnique_ERPID = Trim(oPayment.Unique_ERPID)
                nMON_InvoiceAmount = oPayment.MON_InvoiceAmount
            End If

            If bCheckIfPaymentIsOpenInERP = True Then
                If Not EmptyString(sUnique_ERPID) Then

                    oMyDal = New valdeNia.DAL
                    ' The ERP connection is always made with company 1 and profile 1, whatever the
                    ' payment's client.
                    oMyDal.Company_ID = 1
                    oMyDal.DBProfile_ID = 1
                    oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB

                    If Not oMyDal.ConnectToDB() Then
                        Throw New System.Exception(oMyDal.ErrorMessage)
                    End If

                    bOnErrorReturnFalse = True
                    ' Starts as open; each later check can only turn it to False.
                    bIsOpen = True

                    ' Start 1 and count -1 replace every occurrence, case-insensitively; with ERP
                    ' ID 10'5 a template part 'BB_ERPID' becomes '10''5'.
                    sReturn = Replace(sCheckERPSQL, "BB_ERPID", Replace(sUnique_ERPID, "'", "''"), 1, -1, CompareMethod.Text)
                    sReturn = Replace(sReturn, "BB_ClientNo", Replace(oClient.ClientNo, "'", "''"), 1, -1, CompareMethod.Text)
                    sReturn = Replace(sReturn, "BB_ClientName", Replace(Trim(oClient.Name), "'", "''"), 1, -1, CompareMethod.Text)
                    oMyDal.SQL = sReturn


                    If oMyDal.Reader_Execute() Then
                        Do While oMyDal.Reader_ReadRecord
                            iCounter = iCounter + 1

                            ' A return column is read only when its name appears in the template
                            ' text, so templates without BBRET_Open or BBRET_Amount skip those
                            ' checks.
                            If InStr(1, sCheckERPSQL, "BBRET_Open", CompareMethod.Text) > 0 Then
                                If oMyDal.Reader_GetString("BBRET_Open").ToUpper = "FALSE" Then
                                    bIsOpen = False
                                End If
                            End If
                            If InStr(1, sCheckERPSQL, "BBRET_Amount", CompareMethod.Text) > 0 Then
                                ' The ERP amount is parsed with Val and compared through
                                ' IsEqualAmount against the invoice amount chosen above.
                                If IsEqualAmount(Val(oMyDal.Reader_GetString("BBRET_Amount")), nMON_InvoiceAmount) = False Then
                                    bIsOpen = False
                                End If
                            End If
                            If InStr(1, sCheckERPSQL, "BBRET_MATCHID", CompareMethod.Text) > 0 Then
                                sMatchID = oMyDal.Reader_GetString("BBRET_MatchID")
                            End If
                        Loop
                        ' Zero rows or several rows both mean the item cannot be confirmed as
                        ' open.
                        If iCounter <> 1 Then
                            bIsOpen = False
                        End If

                        ' 05.04.2016
                        ' Set MatchID to the checked AI/candidateposting, so that we can select to find the right InvoiceData.
                        If bIsOpen Then
                            ' InStr returns a position, and any non-zero position counts as True
                            ' here.
                            If InStr(1, sCheckERPSQL, "BBRET_MATCHID", CompareMethod.Text) Then
                                If Not oPayment Is Nothing Then
                                    oPayment.MATCH_MatchingIDAgainstObservationAccount = sMatchID
                                End If

                            End If
                        End If

                    Else
                        bIsOpen = False
                    End If
                    ' Reset so that errors after the ERP query are not forced to False by the
                    ' catch.
                    bOnErrorReturnFalse = False

                Else
                    bIsOpen = False
                End If

            Else
                'Don't check if payment is open in Visma
                bIsOpen = True

            End If

        Catch ex As Exception
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            ' Only errors raised while the ERP query was running are turned into a False result
            ' here; other errors continue to the normal return with the current bIsOpen.
            If bOnErrorReturnFalse Then
                bIsOpen = False
                CheckIfPaymentIsOpenInERP = False
                Exit Function
            End If

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        Return bIsOpen

    End Function

    ''' <summary>
    ''' Removes every character listed in sCharactersToRemove from sString, ignoring case, and
    ''' returns the result; sString itself is not changed.
    ''' </summary>
    Function RemoveCharacters(ByRef sString As String, ByRef sCharactersToRemove As String, Optional ByVal bAllCharacters As Boolean = False) As String
        Dim iMaxCharactersLength As Integer
        Dim iCharactersCounter As Integer
        Dim sReturnString As String

        If bAllCharacters Then
            ' This overwrites the caller's variable, since the parameter is ByRef, and because the
            ' comparison ignores case it removes lower-case letters as well.
            sCharactersToRemove = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"
        End If
        sReturnString = sString

        iMaxCharactersLength = Len(sCharactersToRemove)
        ' Each listed character is removed in turn; for example "ab-12" with "A-" first loses "a"
        ' to give "b-12", then "-" to give "b12".
        For iCharactersCounter = 1 To iMaxCharactersLength
            ' The empty Start and Count arguments keep their defaults, so every occurrence from
            ' the first character on is replaced.
            sReturnString = Replace(sReturnString, Mid(sCharactersToRemove, iCharactersCounter, 1), "", , , CompareMethod.Text)
        Next iCharactersCounter
        RemoveCharacters = sReturnString

    End Function

End Module
