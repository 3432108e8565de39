' Looks up client data in the BBDB database through DAL: the client name behind an account, and
' the list of client groups. Each function opens its own DAL connection, reads rows with
' Reader_Execute and Reader_ReadRecord, and closes every connection on both the success path and
' the error path. Errors are rethrown with the function name in front of the message. Option
' Compare Text makes the module's "=" string comparisons case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports valdeNia.DAL
Imports Microsoft.Identity.Client
Imports DGVPrinterHelper

Partial Module bb_utils
    ''' <summary>
    ''' Joins Account to Client on Company_ID and Client_ID and returns "ClientNo Name". For
    ''' example, ClientNo "104" and Name "Berg" give "104 Berg". With bOnlyName the leading space
    ''' stays, giving " Berg". If no row matches, the result is "".
    ''' </summary>
    Public Function FindClientName(ByVal sI_Account As String, Optional ByVal bOnlyName As Boolean = False) As String

        Dim oMyDal As DAL = Nothing
        Dim sSQL As String = ""
        Dim sReturn As String = ""

        Try

            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If


            ' Doubling single quotes keeps the account inside the SQL literal, so O'Hara is sent
            ' as O''Hara.
            sSQL = "Select C.ClientNo, C.Name FROM Client C INNER JOIN Account A ON C.Company_ID = A.Company_ID AND C.Client_ID = A.Client_ID WHERE A.Account = '" & Replace(sI_Account, "'", "''") & "'"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute Then

                ' Each row overwrites sReturn, so when several rows match, the last one read is
                ' returned.
                Do While oMyDal.Reader_ReadRecord
                    If bOnlyName Then
                        sReturn = ""
                    Else
                        sReturn = oMyDal.Reader_GetString("ClientNo", True)
                    End If
                    sReturn = sReturn & " " & oMyDal.Reader_GetString("Name", True)
                Loop
            Else
                Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
            End If


        Catch ex As Exception

            ' The connection is closed before the wrapped exception is thrown, so a failed lookup
            ' does not leave it open.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: FindClientName" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        FindClientName = sReturn

    End Function
    ''' <summary>
    ''' Returns the non-empty ClientGroup values for Company_ID 1. The group USEACCOUNTNUMBER is
    ''' replaced by the account numbers of its clients. bFoundAtLeastOne is True only if something
    ''' was added. Otherwise the array is Nothing, so callers should check the flag first.
    ''' </summary>
    Public Function FindClientGroupName(ByRef bFoundAtLeastOne As Boolean) As String()

        Dim oMyDal As DAL = Nothing
        Dim oMyDal2 As DAL = Nothing
        Dim sSQL As String = ""
        Dim lCounter As Integer
        Dim aArray() As String = Nothing

        Try

            bFoundAtLeastOne = False

            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' Start with a standard Client-table-search
            sSQL = "Select ClientGroup FROM Client WHERE Company_ID = 1 GROUP BY ClientGroup"

            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute Then

                ' lCounter holds the last used index, so starting at -1 makes the first ReDim
                ' Preserve create a one-element array.
                lCounter = -1

                Do While oMyDal.Reader_ReadRecord

                    If Len(oMyDal.Reader_GetString("ClientGroup", True)) > 0 Then

                        If oMyDal.Reader_GetString("ClientGroup", True).ToUpper = "USEACCOUNTNUMBER" Then

                            ' oMyDal2 is a second connection because oMyDal's reader is still
                            ' being iterated. It is created once and reused.
                            If oMyDal2 Is Nothing Then
                                oMyDal2 = New DAL()
                                oMyDal2.TypeOfDB = DAL.DatabaseType.BBDB
                                If oMyDal2.ConnectToDB() = False Then
                                    Throw New Exception(oMyDal2.ErrorMessage)
                                End If
                            End If

                            ' The USEACCOUNTNUMBER group name is never added itself. Only its
                            ' non-empty account numbers are added.
                            sSQL = "SELECT A.ACCOUNT AS KONTO FROM Account A, Client C WHERE C.ClientGroup = 'USEACCOUNTNUMBER' AND C.Company_ID = 1 AND C.Company_ID = A.Company_ID AND C.Client_ID = A.Client_ID"

                            oMyDal2.SQL = sSQL

                            If oMyDal2.Reader_Execute Then

                                Do While oMyDal2.Reader_ReadRecord

                                    If Len(oMyDal2.Reader_GetString("KONTO", True)) > 0 Then

                                        lCounter = lCounter + 1
                                        bFoundAtLeastOne = True
                                        ReDim Preserve aArray(lCounter)
                                        aArray(lCounter) = oMyDal2.Reader_GetString("KONTO", True)


                                    End If

                                Loop

                            Else
                                Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal2.ErrorMessage)

                            End If

                        Else

                            ' For example, groups "A", "USEACCOUNTNUMBER" (accounts "1001" and
                            ' "1002") and "B" read in that order give {"A","1001","1002","B"}.
                            lCounter = lCounter + 1
                            bFoundAtLeastOne = True
                            ReDim Preserve aArray(lCounter)
                            aArray(lCounter) = oMyDal.Reader_GetString("ClientGroup", True)

                        End If
                    End If
                Loop

            Else
                Throw New Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)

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

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        ' The second connection is closed here and in the Catch, so no call leaves it open.
        If Not oMyDal2 Is Nothing Then
            oMyDal2.Close()
            oMyDal2 = Nothing
        End If

        ' This is Nothing when no group or account was added.
        FindClientGroupName = aArray

    End Function


End Module
