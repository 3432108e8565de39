' Helpers for payment export work: turning numeric pay codes into display text, building one
' fixed-width Agresso GL line, checking a folder path and offering to create it, unpacking
' packed-decimal text into a number, finding an ERP client ID for an account, and running posting
' validation over every payment. The functions share no state; each works from its arguments plus
' module helpers such as LRS, PadRight, xDelim and EmptyString. Failures reach the caller through
' Err.Raise or a wrapping Exception that names the failing function. Option Compare Text makes the
' string Select Case and "=" comparisons case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module bb_utils
    ''' <summary>
    ''' Any code not listed returns an empty string, because sPayCodeString starts as "" and no Case
    ''' Else exists. The ByRef argument is only read, never changed.
    ''' </summary>
    Function bbGetPayCodeString(ByRef sInCode As String) As String
        Dim sPayCodeString As String

        sPayCodeString = ""

        Select Case sInCode
            Case "101"
                sPayCodeString = LRS(64006)
            Case "102"
                sPayCodeString = LRS(64007)
            Case "103"
                sPayCodeString = LRS(64008)
            Case "104"
                sPayCodeString = LRS(64009)
            Case "105"
                sPayCodeString = LRS(64010)
            Case "106"
                sPayCodeString = LRS(64011)
            Case "150"
                sPayCodeString = LRS(64012)
            Case "160"
                sPayCodeString = LRS(64013)
            Case "170"
                sPayCodeString = LRS(64014)
            Case "175"
                sPayCodeString = LRS(64039)
            Case "177"
                sPayCodeString = LRS(64040)
            Case "201"
                sPayCodeString = LRS(64015)
            Case "202"
                sPayCodeString = LRS(64016)
            Case "203"
                sPayCodeString = LRS(64017)
            Case "204"
                sPayCodeString = LRS(64018)
            Case "205"
                sPayCodeString = LRS(64019)
            Case "250"
                sPayCodeString = LRS(64020)
            Case "270"
                sPayCodeString = LRS(64021)
            Case "301"
                sPayCodeString = LRS(64022)
            Case "302"
                sPayCodeString = LRS(64023)
            Case "303"
                sPayCodeString = LRS(64024)
            Case "401"
                sPayCodeString = LRS(64025)
            Case "510"
                sPayCodeString = LRS(64026)
            Case "511"
                sPayCodeString = LRS(64027)
            Case "512"
                sPayCodeString = LRS(64028)
            Case "513"
                sPayCodeString = LRS(64029)
            Case "514"
                sPayCodeString = LRS(64030)
            Case "515"
                sPayCodeString = LRS(64031)
            Case "516"
                sPayCodeString = LRS(64032)
            Case "517"
                sPayCodeString = LRS(64033)
            Case "518"
                sPayCodeString = LRS(64034)
            Case "530"
                sPayCodeString = LRS(64042)
            Case "531"
                sPayCodeString = LRS(64043)
            Case "532"
                sPayCodeString = LRS(64044)
            Case "601"
                sPayCodeString = LRS(64035)
            Case "602"
                sPayCodeString = LRS(64036)
            Case "603"
                sPayCodeString = LRS(64037)
            Case "611"
                sPayCodeString = LRS(64038)
            Case "612"
                sPayCodeString = LRS(64041)
            ' Codes 660 to 663 return fixed literal text rather than LRS resource strings, so they
            ' are not translated.
            Case "660"
                sPayCodeString = "Lockbox"
            Case "661"
                sPayCodeString = "CTX"
            Case "662"
                sPayCodeString = "CCD"
            Case "663"
                sPayCodeString = "PPD"
        End Select

        bbGetPayCodeString = sPayCodeString

    End Function
    ''' <summary>
    ''' Builds the line by appending fields in a fixed order, mostly padded with PadRight to 25
    ''' characters. Counting the fixed pieces, sPeriod starts at character 777 when every padded
    ''' value fits its width. sPeriod itself is appended unpadded, so its length changes the total
    ''' record length.
    ''' </summary>
    Public Function WriteAgresso_NORLALIXAgresso_GL(ByVal sBuntNummer As String, ByVal sPreSystem As String, ByVal sVoucherType As String, ByVal sCompanyCode As String, ByVal sGLAccount As String, ByVal sFreeTextVariable As String, ByVal sPeriod As String, ByVal sCurrency As String, ByVal nAmount As Double, ByVal sDate As String, ByVal bPostAgainstObservationAccount As Boolean, ByVal sDim1 As String, ByVal sDim2 As String, ByVal sDim3 As String, ByVal sDim4 As String, ByVal sDim5 As String, ByVal sDim6 As String, ByVal sDim7 As String) As String
        Dim sOldString As String

        On Error GoTo ERR_WriteAgresso_NORLALIXAgresso_GL

        sOldString = PadRight(sBuntNummer, 25, " ")

        sOldString = sOldString & PadRight(sPreSystem, 25, " ")

        sOldString = sOldString & PadRight(sVoucherType, 25, " ")
        ' The two-character literal "GL" sits between the voucher type and company code columns.
        sOldString = sOldString & "GL"

        sOldString = sOldString & PadRight(sCompanyCode, 25, " ")
        ' When the account holds a dash, the seven account and dimension columns come from parts 1
        ' to 7 of the dashed value through xDelim, and sDim1 to sDim6 are ignored.
        If sGLAccount.Contains("-") Then
            sOldString = sOldString & PadRight(xDelim(sGLAccount, "-", 1), 25, " ")
            sOldString = sOldString & PadRight(xDelim(sGLAccount, "-", 2), 25, " ")
            sOldString = sOldString & PadRight(xDelim(sGLAccount, "-", 3), 25, " ")
            sOldString = sOldString & PadRight(xDelim(sGLAccount, "-", 4), 25, " ")
            sOldString = sOldString & PadRight(xDelim(sGLAccount, "-", 5), 25, " ")
            sOldString = sOldString & PadRight(xDelim(sGLAccount, "-", 6), 25, " ")
            sOldString = sOldString & PadRight(xDelim(sGLAccount, "-", 7), 25, " ")
        Else
            sOldString = sOldString & PadRight(sGLAccount, 25, " ") 'Account
            sOldString = sOldString & PadRight(sDim1, 25, " ")
            sOldString = sOldString & PadRight(sDim2, 25, " ")
            sOldString = sOldString & PadRight(sDim3, 25, " ")
            sOldString = sOldString & PadRight(sDim4, 25, " ")
            sOldString = sOldString & PadRight(sDim5, 25, " ")
            sOldString = sOldString & PadRight(sDim6, 25, " ")
        End If

        ' This blank column, like the ones at 146 and 163, only keeps later columns at their
        ' positions.
        sOldString = sOldString & Space(25)

        ' The activity column prefers part 8 of the account, a check made even when the account
        ' has no dash; otherwise sDim7 is used, and "0" when both are empty.
        If Not EmptyString(xDelim(sGLAccount, "-", 8)) Then
            sOldString = sOldString & PadRight(xDelim(sGLAccount, "-", 8), 25, " ")
        Else
            If Not EmptyString(sDim7) Then
                sOldString = sOldString & PadRight(sDim7, 25, " ") 'Activity
            Else
                sOldString = sOldString & PadRight("0", 25, " ") 'Empty activity
            End If
        End If
        sOldString = sOldString & Space(25)

        ' The currency is kept only when it is exactly three characters after trimming; anything
        ' else, blank included, becomes NOK.
        If Len(Trim(sCurrency)) = 3 Then
            sOldString = sOldString & PadRight(Trim(sCurrency), 25, " ") 'Currency
        Else
            sOldString = sOldString & PadRight("NOK", 25, " ") 'Currency
        End If
        ' Amounts above -0.0000001 count as non-negative, so zero and tiny rounding negatives get
        ' " 1" and a plus sign. Str puts a leading space on non-negative numbers, hence Trim.
        ' Example: -12.5 writes "-1", then "-12.5" right-aligned in each of two 20-character
        ' columns.
        If nAmount > -0.0000001 Then
            sOldString = sOldString & " 1"
            sOldString = sOldString & PadLeft("+" & Trim(Str(Math.Abs(nAmount))), 20, " ")
            sOldString = sOldString & PadLeft("+" & Trim(Str(Math.Abs(nAmount))), 20, " ")
        Else
            sOldString = sOldString & "-1"
            sOldString = sOldString & PadLeft("-" & Trim(Str(Math.Abs(nAmount))), 20, " ")
            sOldString = sOldString & PadLeft("-" & Trim(Str(Math.Abs(nAmount))), 20, " ")
        End If

        sOldString = sOldString & Space(71)

        ' The free text is prefixed with the batch number, as "B - text", and padded to 255
        ' characters.
        sOldString = sOldString & PadRight(sBuntNummer & " - " & RTrim(sFreeTextVariable), 255, " ")

        ' The last eight characters of sDate fill two consecutive date columns; a shorter value is
        ' written whole and shifts every later column.
        sOldString = sOldString & Right(sDate, 8)
        sOldString = sOldString & Right(sDate, 8)

        sOldString = sOldString & Space(15)

        sOldString = sOldString & sPeriod

        ' resten er blanke
        sOldString = sOldString & Space(1278)

        WriteAgresso_NORLALIXAgresso_GL = sOldString


        Exit Function

ERR_WriteAgresso_NORLALIXAgresso_GL:
        ' The re-raise keeps the original error number and description but reports this function
        ' as the source.
        Err.Raise(Err.Number, "WriteAgresso_NORLALIXAgresso_GL", Err.Description)

    End Function
    ''' <summary>
    ''' Returns True when the path is usable or the user has it created. bFilenameIncluded is only
    ''' read, and bMustBeStated decides whether an empty path is an error.
    ''' </summary>
    Public Function CheckPath(ByVal sPath As String, ByRef bFilenameIncluded As Boolean, Optional ByRef bMustBeStated As Boolean = True) As Boolean
        Dim oFs As BabelFileHandling
        Dim bPathOK As Boolean
        Dim iAnswer As Short

        CheckPath = True

        If Not EmptyString(sPath) Then
            bPathOK = False
            ' Strip filename if attached
            If bFilenameIncluded Then
                ' Keeps everything up to and including the last backslash, so "C:\data\file.txt"
                ' becomes "C:\data\". With no backslash the folder cannot be split off, so the
                ' user is warned and False is returned.
                If InStrRev(sPath, "\") > 0 Then
                    sPath = Left(sPath, InStrRev(sPath, "\"))
                    bPathOK = True
                Else
                    MsgBox(LRSCommon(64080), MsgBoxStyle.Exclamation, LRSCommon(64081))
                    bPathOK = False
                    CheckPath = False
                End If
            Else
                bPathOK = True
            End If
            ' A folder that already exists leaves CheckPath at its initial True without any
            ' prompt.
            If bPathOK Then
                oFs = New BabelFileHandling
                oFs.BackupPath = Trim(sPath)
                If Not oFs.BackupPathExists Then
                    'Create path ?
                    iAnswer = MsgBox(oFs.Message, MsgBoxStyle.Question + MsgBoxStyle.YesNo, LRS(60010))
                    If iAnswer = MsgBoxResult.Yes Then
                        ' A nonzero result from CreateFolderOK is treated as failure and shown
                        ' with the path; zero counts as success.
                        If oFs.CreateFolderOK() > 0 Then
                            MsgBox(oFs.Message & vbNewLine & LRSCommon(64082) & " " & sPath, MsgBoxStyle.Exclamation, LRSCommon(64081))
                            CheckPath = False
                        Else
                            CheckPath = True
                        End If
                    Else
                        CheckPath = False
                    End If
                End If
            End If
        Else
            ' An empty path is accepted silently only when bMustBeStated is False.
            If bMustBeStated Then
                MsgBox(LRSCommon(64083), MsgBoxStyle.Exclamation, LRSCommon(64081))
                CheckPath = False
            Else
                CheckPath = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Each character's code is split into a high and low nibble, and both are appended as digits.
    ''' For the last character the high nibble only sets the sign: 13 makes the result negative.
    ''' Example: codes &amp;H12, &amp;H34, &amp;HD5 give "12", "34", then "-" in front and "5", so
    ''' "-12345"; with pScale 2 the result is -123.45.
    ''' </summary>
    Private Function TranslatePackedDecimal(ByVal pd As String, ByVal pScale As Integer) As Double
        ' Purpose: Translate a IBM packed decimal number to the equivalent VB value
        ' Parameters: pd Byte data holding packed decimal
        '             pScale Amount to divide after conversion
        ' Calls: Nothing
        ' Notes: 1) Original VB packed decimal could hold two digits per byte
        '          Positive numbers end with +, negative with -
        '        2) Examples:
        '           1234.56 - 123456+
        '           -299479.20 - 2994792-
        '        IBM-format:
        '           x'03 45 67 28' + = +3456728
        '           x'03 45 67 28' - = -3456728
        Dim nNumDecs, nLoop As Integer
        Dim nByte As Byte
        Dim sResult As String
        Dim vByte

        sResult = ""
        nNumDecs = Len(pd)
        For nLoop = 1 To nNumDecs
            ' a) Get next digit from pd as byte
            nByte = Asc(Mid(pd, nLoop, 1))
            vByte = Mid(pd, nLoop, 1)

            If nLoop = Len(pd) Then
                ' b2) Get sign value
                If (nByte And &HF0) / 16 = 13 Then
                    sResult = "-" & sResult
                End If
            Else
                ' b1) Get 1st digit from high nibble
                sResult = sResult & CStr(CInt((nByte And &HF0) / 16))
            End If
            ' c) Get 2nd digit from low nibble
            sResult = sResult & CStr((nByte And &HF))
        Next
        ' The digit string goes through CDbl, so leading zeros have no effect.
        TranslatePackedDecimal = CDbl(sResult)
        ' Any nonzero pScale counts as true here, and the value is divided by 10 to that power.
        If pScale Then
            TranslatePackedDecimal = TranslatePackedDecimal / 10 ^ pScale
        End If
    End Function

    ''' <summary>
    ''' Runs the RETRIEVE_CLIENTS query for the account and falls back to RETRIEVE_CLIENTS2 when the
    ''' first returns no rows. The Client column of the result is returned, or an error is raised.
    ''' </summary>
    Public Function GALBEMEX_CollectorsRetriveClients(ByVal oERPDal As DAL, ByVal oClient As Client, ByVal sAccount As String, ByVal sCompanyID As String) As String

        Dim sClientID As String = String.Empty
        Dim sRETRIEVE_Clients As String
        Dim sRETRIEVE_Clients2 As String
        Dim aERPArray As String(,,)
        Dim bOK As Boolean
        Dim lCounter As Long

        ' Entries run along the third dimension; (0, 4, i) holds the query name and (0, 0, i) its
        ' SQL text.
        aERPArray = GetERPDBInfo(sCompanyID, 5)

        sRETRIEVE_Clients = ""
        sRETRIEVE_Clients2 = ""

        For lCounter = 0 To UBound(aERPArray, 3)
            If UCase(aERPArray(0, 4, lCounter)) = "RETRIEVE_CLIENTS" Then
                sRETRIEVE_Clients = aERPArray(0, 0, lCounter)
            End If
            If UCase(aERPArray(0, 4, lCounter)) = "RETRIEVE_CLIENTS2" Then
                sRETRIEVE_Clients2 = aERPArray(0, 0, lCounter)
            End If
        Next lCounter

        ' Both queries must be configured; if either is missing, error 19508 is raised before any
        ' SQL runs.
        bOK = True
        If EmptyString(sRETRIEVE_Clients) Then bOK = False
        If EmptyString(sRETRIEVE_Clients2) Then bOK = False

        If Not bOK Then
            Err.Raise(19508, "LoadSQLs", LRS(19508, oClient.Client_ID.ToString))
        Else

            ' The BB_AccountNo placeholder is replaced with the account, with single quotes
            ' doubled so the value stays inside the SQL string literal.
            sRETRIEVE_Clients = Replace(sRETRIEVE_Clients, "BB_AccountNo", Replace(sAccount, "'", "''"))

            oERPDal.SQL = sRETRIEVE_Clients
            If oERPDal.Reader_Execute() Then
                If oERPDal.Reader_HasRows Then
                    ' When several rows match, the loop keeps the Client of the last row read.
                    Do While oERPDal.Reader_ReadRecord
                        sClientID = oERPDal.Reader_GetString("Client")
                    Loop
                Else
                    ' Try to find in RetriveClients2
                    sRETRIEVE_Clients2 = Replace(sRETRIEVE_Clients2, "BB_AccountNo", Replace(sAccount, "'", "''"))

                    oERPDal.SQL = sRETRIEVE_Clients2
                    If oERPDal.Reader_Execute() Then
                        If oERPDal.Reader_HasRows Then
                            Do While oERPDal.Reader_ReadRecord

                                sClientID = oERPDal.Reader_GetString("Client")

                            Loop
                        Else
                            ' Avoid pure testdata to stop with error, can't possible know what client to post to in this situation
                            If Not RunTime() Then
                                sClientID = "280"
                            Else
                                Err.Raise(15708, "GALBEMEX_CollectorsRetrieveClients", LRS(15708, sAccount))
                            End If

                        End If
                    Else
                        ' Only a failed execute of the second query raises 45002 here; a failed
                        ' first execute falls through with an empty ID to the check below.
                        Err.Raise(45002, , oERPDal.ErrorMessage)
                    End If
                End If
            End If
        End If
        ' Any path that ends with an empty ID, including an empty Client column, raises 15708 with
        ' the account.
        If EmptyString(sClientID) Then
            Err.Raise(15708, "GALBEMEX_CollectorsRetrieveClients", LRS(15708, sAccount))
        End If

        GALBEMEX_CollectorsRetriveClients = sClientID

    End Function
    ''' <summary>
    ''' Validates every payment of every batch of every file in turn. The first exception stops the
    ''' walk and is rethrown as a new Exception whose message starts with this function's name; the
    ''' original exception is not attached as InnerException.
    ''' </summary>
    Public Sub Validate_GalbemexCollectorsPostingBabelFiles(ByVal oBabelFiles As BabelFiles, ByVal bShowErrormessage As Boolean, Optional bCalledFromExport As Boolean = False)
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        Validate_GalbemexCollectorsPostingPayment(oPayment, bShowErrormessage, bCalledFromExport)
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            Throw New Exception("Function: Validate_GalbemexCollectorsPostingBabelFiles" & vbNewLine & ex.Message)

        End Try

    End Sub
End Module
