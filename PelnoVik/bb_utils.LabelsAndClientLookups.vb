' Stores and reads per-company field labels in the Labels table, and looks up client and account
' data either in an in-memory profile or through the valdeNia DAL. UpdateLabels writes 27 rows
' keyed by Label_LRSId, and RetrieveLabels reads them back and routes each one to a ByRef output
' by that same id, so the id lists in the two Select Case blocks must stay in step.
' FindDebitAccountInSetup searches the profile's file setups for a single own account and can fall
' back to asking the user. FindClientName and FindClientGroupName each open their own BBDB
' connection and close it on both the success and the failure path. Failures are rethrown as new
' exceptions that carry only the original message.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports Scripting

Partial Module bb_utils

    ''' <summary>
    ''' Issues only INSERT statements, one per label, and never deletes or updates existing rows for
    ''' the company. Whatever happens to rows that already exist depends on the Labels table itself.
    ''' </summary>
    Public Function UpdateLabels(ByRef oMyDal As valdeNia.DAL, ByVal sCompany_ID As String) As Boolean
        Dim lLabelCounter As Integer
        Dim sSQL As String
        Dim sLabelLRSID As String = ""
        Dim sLabel As String = ""

        Dim bReturnValue As Boolean = False

        Try

            'First insert all values in vbLabels
            For lLabelCounter = 1 To 27

                ' Counters 1–14 pair an id with the LRSCommon text of the same number, and 15–27
                ' pair short ids "15".."27" with fixed default names. The cases are not in id
                ' order, so only the id-to-text pairing matters. For example, counter 4 gives id
                ' "41008" with LRSCommon(41008).
                Select Case lLabelCounter
                    Case 1
                        sLabelLRSID = "41001"
                        sLabel = LRSCommon(41001)
                    Case 2
                        sLabelLRSID = "41002"
                        sLabel = LRSCommon(41002)
                    Case 3
                        sLabelLRSID = "41011"
                        sLabel = LRSCommon(41011)
                    Case 4
                        sLabelLRSID = "41008"
                        sLabel = LRSCommon(41008)
                    Case 5
                        sLabelLRSID = "41005"
                        sLabel = LRSCommon(41005)
                    Case 6
                        sLabelLRSID = "41006"
                        sLabel = LRSCommon(41006)
                    Case 7
                        sLabelLRSID = "41007"
                        sLabel = LRSCommon(41007)
                    Case 8
                        sLabelLRSID = "41009"
                        sLabel = LRSCommon(41009)
                    Case 9
                        sLabelLRSID = "41012"
                        sLabel = LRSCommon(41012)
                    Case 10
                        sLabelLRSID = "41010"
                        sLabel = LRSCommon(41010)
                    Case 11
                        sLabelLRSID = "41023"
                        sLabel = LRSCommon(41023)
                    Case 12
                        sLabelLRSID = "41024"
                        sLabel = LRSCommon(41024)
                    Case 13
                        sLabelLRSID = "41020"
                        sLabel = LRSCommon(41020)
                    Case 14
                        sLabelLRSID = "41025"
                        sLabel = LRSCommon(41025)
                    Case 15
                        sLabelLRSID = "15"
                        sLabel = "MyField"
                    Case 16
                        sLabelLRSID = "16"
                        sLabel = "MyField2"
                    Case 17
                        sLabelLRSID = "17"
                        sLabel = "MyField3"
                    Case 18
                        sLabelLRSID = "18"
                        sLabel = "Dim1"
                    Case 19
                        sLabelLRSID = "19"
                        sLabel = "Dim2"
                    Case 20
                        sLabelLRSID = "20"
                        sLabel = "Dim3"
                    Case 21
                        sLabelLRSID = "21"
                        sLabel = "Dim4"
                    Case 22
                        sLabelLRSID = "22"
                        sLabel = "Dim5"
                    Case 23
                        sLabelLRSID = "23"
                        sLabel = "Dim6"
                    Case 24
                        sLabelLRSID = "24"
                        sLabel = "Dim7"
                    Case 25
                        sLabelLRSID = "25"
                        sLabel = "Dim8"
                    Case 26
                        sLabelLRSID = "26"
                        sLabel = "Dim9"
                    Case 27
                        sLabelLRSID = "27"
                        sLabel = "Dim10"
                End Select

                sSQL = String.Empty
                sSQL = "INSERT INTO Labels(Company_ID, Label_LRSId, Label) " & "VALUES("
                ' sCompany_ID and the id are placed unquoted, so both must be numeric text, while
                ' single quotes in the label are doubled. For company "1" and counter 15 this
                ' builds INSERT INTO Labels(Company_ID, Label_LRSId, Label) VALUES(1, 15,
                ' 'MyField'), and a label ab'c becomes 'ab''c'.
                sSQL = sSQL & sCompany_ID & ", " & sLabelLRSID & ", '" & Replace(sLabel, "'", "''") & "')"

                oMyDal.SQL = sSQL

                ' Each row is sent as its own statement. If one fails, the loop stops and the rows
                ' already inserted are not removed here.
                oMyDal.ExecuteNonQuery()

            Next lLabelCounter

            bReturnValue = True

        Catch ex As Exception

            bReturnValue = False

            ' Failure reaches the caller as a new Exception holding only the message, so the
            ' original exception type and stack trace are not kept, and any value that is returned
            ' is True.
            Throw New Exception(ex.Message)

        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Each ByRef output is assigned only when a row with its id is read, so outputs with no stored
    ''' row keep whatever the caller passed in. If oMyDal is Nothing, a BBDB connection is opened
    ''' here and closed again before returning, leaving the caller's variable Nothing. A DAL passed
    ''' in is used as is and left open.
    ''' </summary>
    Public Function RetrieveLabels(ByRef oMyDal As valdeNia.DAL, ByVal sCompany_ID As String, ByRef sCustomerNo As String, ByRef sInvoiceNo As String, ByRef sExternalClientNumber As String, ByRef sVendroNo As String, ByRef sCurrency As String, ByRef sExchangeRate As String, ByRef sGeneralLedger As String, ByRef sVoucherNo As String, ByRef sName As String, ByRef sFreetext As String, ByRef sCurrencyAmount As String, ByRef sCurrency2 As String, ByRef sDiscount As String, ByRef sBackPayment As String, ByRef sMyField As String, ByRef sMyField2 As String, ByRef sMyField3 As String, ByRef sDim1 As String, ByRef sDim2 As String, ByRef sDim3 As String, ByRef sDim4 As String, ByRef sDim5 As String, ByRef sDim6 As String, ByRef sDim7 As String, ByRef sDim8 As String, ByRef sDim9 As String, ByRef sDim10 As String) As Boolean
        Dim sSQL As String
        Dim bReturnValue As Boolean = False
        Dim bWeCreatedTheDatabaseObject As Boolean = False

        Try

            If oMyDal Is Nothing Then
                oMyDal = New DAL
                bWeCreatedTheDatabaseObject = True
                oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
                If Not oMyDal.ConnectToDB() Then
                    Throw New System.Exception(oMyDal.ErrorMessage)
                End If
            End If

            ' Company_ID is concatenated unquoted, so sCompany_ID must be numeric text, as in
            ' UpdateLabels.
            sSQL = "SELECT Label_LRSId, Label FROM Labels WHERE Company_ID = " & sCompany_ID

            oMyDal.SQL = sSQL

            oMyDal.Reader_Execute()
            If oMyDal.Reader_HasRows Then
                Do While oMyDal.Reader_ReadRecord
                    ' Ids are matched as strings exactly as UpdateLabels wrote them, and rows with
                    ' any other id are ignored. If several rows share an id, the last one read
                    ' wins.
                    Select Case oMyDal.Reader_GetString("Label_LRSId")
                        Case "41001"
                            sCustomerNo = oMyDal.Reader_GetString("Label")
                        Case "41002"
                            sInvoiceNo = oMyDal.Reader_GetString("Label")
                        Case "41011"
                            sExternalClientNumber = oMyDal.Reader_GetString("Label")
                        Case "41008"
                            sVendroNo = oMyDal.Reader_GetString("Label")
                        Case "41005"
                            sCurrency = oMyDal.Reader_GetString("Label")
                        Case "41006"
                            sExchangeRate = oMyDal.Reader_GetString("Label")
                        Case "41007"
                            sGeneralLedger = oMyDal.Reader_GetString("Label")
                        Case "41009"
                            sVoucherNo = oMyDal.Reader_GetString("Label")
                        Case "41012"
                            sName = oMyDal.Reader_GetString("Label")
                        Case "41010"
                            sFreetext = oMyDal.Reader_GetString("Label")
                        Case "41023"
                            sCurrencyAmount = oMyDal.Reader_GetString("Label")
                        Case "41024"
                            sCurrency2 = oMyDal.Reader_GetString("Label")
                        Case "41020"
                            sDiscount = oMyDal.Reader_GetString("Label")
                        Case "41025"
                            sBackPayment = oMyDal.Reader_GetString("Label")
                        Case "15"
                            sMyField = oMyDal.Reader_GetString("Label")
                        Case "16"
                            sMyField2 = oMyDal.Reader_GetString("Label")
                        Case "17"
                            sMyField3 = oMyDal.Reader_GetString("Label")
                        Case "18"
                            sDim1 = oMyDal.Reader_GetString("Label")
                            ' Only Dim1 falls back to its default name when the stored label is
                            ' empty. Every other output is returned as stored, even when empty.
                            If sDim1 = "" Then sDim1 = "Dim1"

                        Case "19"
                            sDim2 = oMyDal.Reader_GetString("Label")
                        Case "20"
                            sDim3 = oMyDal.Reader_GetString("Label")
                        Case "21"
                            sDim4 = oMyDal.Reader_GetString("Label")
                        Case "22"
                            sDim5 = oMyDal.Reader_GetString("Label")
                        Case "23"
                            sDim6 = oMyDal.Reader_GetString("Label")
                        Case "24"
                            sDim7 = oMyDal.Reader_GetString("Label")
                        Case "25"
                            sDim8 = oMyDal.Reader_GetString("Label")
                        Case "26"
                            sDim9 = oMyDal.Reader_GetString("Label")
                        Case "27"
                            sDim10 = oMyDal.Reader_GetString("Label")
                    End Select
                Loop

            End If

            ' Closes only a connection this function opened, never one supplied by the caller.
            If bWeCreatedTheDatabaseObject Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            bReturnValue = True

        Catch ex As Exception

            bReturnValue = False

            ' The same cleanup as the success path runs before rethrowing, so a connection opened
            ' here is not left open when a query fails.
            If bWeCreatedTheDatabaseObject AndAlso Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception(ex.Message)

        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Looks for the file setup whose FileSetup_ID matches and requires it to have exactly one
    ''' client, raising 11012 for none and 11013 for more. With one client that has exactly one
    ''' account, it returns that account trimmed. With several accounts it returns "" unless
    ''' bAskForAccount is set, in which case it prompts, as it also does for zero accounts. If no
    ''' file setup matches, it returns "".
    ''' </summary>
    Public Function FindDebitAccountInSetup(ByRef oProfile As Profile, ByRef iFileSetup_ID As Short, ByRef sFormat As String, Optional ByVal bAskForAccount As Boolean = False) As String
        Dim oFilesetup As valdeNia.FileSetup = Nothing
        Dim oClient As valdeNia.Client = Nothing
        Dim oAccount As valdeNia.Account = Nothing
        Dim sOwnAccount As String = ""

        ' Every Err.Raise below, including those tagged with sFormat as their source, jumps to the
        ' handler. The handler re-raises with the same number and description but with
        ' "FindDebitAccountInSetup" as the source.
        On Error GoTo ERR_FindDebitAccountInSetup

        sOwnAccount = ""

        For Each oFilesetup In oProfile.FileSetups
            If oFilesetup.FileSetup_ID = iFileSetup_ID Then
                If oFilesetup.Clients.Count = 0 Then
                    Err.Raise(11012, sFormat, LRS(11011) & LRS(11012))
                ElseIf oFilesetup.Clients.Count > 1 Then
                    Err.Raise(11013, sFormat, LRS(11011) & LRS(11013))
                Else

                    For Each oClient In oFilesetup.Clients
                        If bAskForAccount And (oClient.Accounts.Count = 0 Or oClient.Accounts.Count > 1) Then
                            'If none or more than one, ask the user
                            If bAskForAccount Then
                                ' Input longer than 3 characters is accepted, and an empty reply,
                                ' which is also what a cancelled InputBox yields, ends the
                                ' function with "". Replies of 1–3 characters prompt again, so
                                ' "123" repeats the question and "1234" is returned.
                                Do
                                    sOwnAccount = InputBox(LRSCommon(64051), LRSCommon(64052), "")
                                    If Len(sOwnAccount) > 3 Then
                                        Exit Do
                                    ElseIf Len(sOwnAccount) = 0 Then
                                        Return ""
                                    End If
                                Loop
                            End If
                        Else
                            'debitaccount is to be picked from Setup
                            If oClient.Accounts.Count = 0 Then
                                Err.Raise(11011, sFormat, LRS(11011) & LRS(11014))
                            ElseIf oClient.Accounts.Count > 1 Then
                                ' The function-name assignment does not decide the result, because
                                ' the function ends with Return sOwnAccount. Since sOwnAccount is
                                ' still empty here, scanning continues with the remaining file
                                ' setups and the result is "" unless a later setup yields an
                                ' account.
                                FindDebitAccountInSetup = ""
                                Exit For
                            Else
                                ' The count is known to be 1 here, so the loop only reads that
                                ' single account.
                                For Each oAccount In oClient.Accounts
                                    sOwnAccount = Trim(oAccount.Account)
                                    Exit For
                                Next oAccount
                            End If
                            If Not EmptyString(sOwnAccount) Then
                                Exit For
                            End If
                        End If
                    Next oClient
                End If
            End If
            ' Stops scanning file setups as soon as one produced a non-empty account.
            If Not EmptyString(sOwnAccount) Then
                Exit For
            End If
        Next oFilesetup

        If Not oAccount Is Nothing Then
            oAccount = Nothing
        End If
        If Not oClient Is Nothing Then
            oClient = Nothing
        End If
        If Not oFilesetup Is Nothing Then
            oFilesetup = Nothing
        End If

        ' The normal path returns here, so the handler below runs only after an error.
        Return sOwnAccount

ERR_FindDebitAccountInSetup:
        If Not oAccount Is Nothing Then
            oAccount = Nothing
        End If
        If Not oClient Is Nothing Then
            oClient = Nothing
        End If
        If Not oFilesetup Is Nothing Then
            oFilesetup = Nothing
        End If
        ' Cleanup clears the local references before re-raising to the caller.
        Err.Raise(Err.Number, "FindDebitAccountInSetup", Err.Description)

    End Function

    ''' <summary>
    ''' Joins Client to Account on Company_ID and Client_ID and matches the account text exactly,
    ''' with quotes doubled. Each matching row overwrites the result, so the last row wins, and no
    ''' match returns "". A ClientNo "100" with Name "X" gives "100 X", while bOnlyName gives " X"
    ''' with a leading space, because the separator is always added.
    ''' </summary>
    Public Function FindClientName(ByVal sI_Account As String, Optional ByVal bOnlyName As Boolean = False) As String
        Dim oMyDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim sClientName As String = ""

        Try

            '19.08.2019
            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "Select C.ClientNo, C.Name FROM Client C INNER JOIN Account A ON C.Company_ID = A.Company_ID AND C.Client_ID = A.Client_ID WHERE A.Account = '" & Replace(sI_Account, "'", "''") & "'"

            oMyDal.SQL = sMySQL


            ' A failed Reader_Execute becomes an exception combining LRSCommon(45002) with the DAL
            ' error text, which the Catch then wraps.
            If oMyDal.Reader_Execute() Then

                'Loop thru each record found
                While oMyDal.Reader_ReadRecord

                    If bOnlyName Then
                        sClientName = ""
                    Else
                        sClientName = oMyDal.Reader_GetString("ClientNo")
                    End If

                    sClientName = sClientName & " " & oMyDal.Reader_GetString("Name")

                End While

            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            ' The caller sees the message prefixed with the function name and a line break.
            Throw New Exception("Function: FindClientName" & vbCrLf & ex.Message)

        End Try

        ' Closes the connection on the success path; the Catch closes it on failure.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        Return sClientName

    End Function

    ''' <summary>
    ''' Returns the distinct non-empty ClientGroup values for company 1. A group named
    ''' USEACCOUNTNUMBER in any letter case is not added itself; the account numbers of that group's
    ''' clients are added in its place. When nothing is added, the result is Nothing and
    ''' bFoundAtLeastOne stays False, so callers should test the flag before using the array.
    ''' </summary>
    Public Function FindClientGroupName(ByRef bFoundAtLeastOne As Boolean) As String()
        Dim oMyDal As DAL = Nothing
        Dim oMyDal2 As DAL = Nothing
        Dim sMySQL As String = ""
        Dim sClientGroupNameArray() As String = Nothing

        Try

            bFoundAtLeastOne = False

            '19.08.2019
            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            ' Company_ID is fixed at 1 here, and GROUP BY yields one row per distinct ClientGroup.
            sMySQL = "Select ClientGroup FROM Client WHERE Company_ID = 1 GROUP BY ClientGroup"

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute() Then

                'Loop thru each record found
                Dim QueryResultCount As Integer = -1
                ' QueryResultCount starts at -1, so the first added item lands at index 0, and
                ' each ReDim Preserve grows the array by one. Two groups "A" and "B" end at
                ' indexes 0 and 1.
                While oMyDal.Reader_ReadRecord()


                    ' Rows whose group name is empty are skipped entirely.
                    If Len(oMyDal.Reader_GetString("ClientGroup")) > 0 Then

                        If oMyDal.Reader_GetString("ClientGroup").ToUpper = "USEACCOUNTNUMBER" Then
                            'Added 19.08.2019
                            If oMyDal2 Is Nothing Then
                                ' A second DAL is used because the first one's reader is still
                                ' being read when the account query runs. It is created only on
                                ' the first USEACCOUNTNUMBER row and then reused.
                                oMyDal2 = New DAL()
                                oMyDal2.TypeOfDB = DAL.DatabaseType.BBDB
                                If Not oMyDal2.ConnectToDB() Then
                                    Throw New System.Exception(oMyDal2.ErrorMessage)
                                End If
                            End If

                            ' The SQL compares ClientGroup to the upper-case literal, so whether
                            ' lower-case stored names match depends on the database's comparison
                            ' rules, unlike the ToUpper test above.
                            sMySQL = "SELECT A.ACCOUNT AS KONTO FROM Account A, Client C WHERE C.ClientGroup = 'USEACCOUNTNUMBER' AND C.Company_ID = 1 AND C.Company_ID = A.Company_ID AND C.Client_ID = A.Client_ID"

                            oMyDal2.SQL = sMySQL


                            If oMyDal2.Reader_Execute() Then
                                'Loop thru each record found
                                While oMyDal2.Reader_ReadRecord()

                                    ' Empty account numbers are skipped, so a USEACCOUNTNUMBER
                                    ' group whose accounts are all empty contributes nothing.
                                    If Len(oMyDal2.Reader_GetString("KONTO")) > 0 Then
                                        QueryResultCount += 1
                                        bFoundAtLeastOne = True
                                        ReDim Preserve sClientGroupNameArray(QueryResultCount)
                                        sClientGroupNameArray(QueryResultCount) = oMyDal2.Reader_GetString("KONTO")
                                    End If

                                End While
                            Else
                                Throw New Exception(LRSCommon(45002) & oMyDal2.ErrorMessage)
                            End If

                            'END Added 19.08.2019

                        Else
                            QueryResultCount += 1
                            bFoundAtLeastOne = True
                            ReDim Preserve sClientGroupNameArray(QueryResultCount)
                            sClientGroupNameArray(QueryResultCount) = oMyDal.Reader_GetString("ClientGroup")
                        End If


                    End If

                End While


            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            If Not oMyDal2 Is Nothing Then
                oMyDal2.Close()
                oMyDal2 = Nothing
            End If

            Throw New Exception("Function: FindClientGroupName" & vbCrLf & ex.Message)

        End Try

        ' Both connections are closed on the success path, with the second one closed only if it
        ' was ever created.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        If Not oMyDal2 Is Nothing Then
            oMyDal2.Close()
            oMyDal2 = Nothing
        End If

        Return sClientGroupNameArray

    End Function

End Module
