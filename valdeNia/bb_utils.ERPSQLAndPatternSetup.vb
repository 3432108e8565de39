' Reads matching setup from the application database (DAL.DatabaseType.BBDB) and turns it into
' arrays or strings for callers: ERP connection profiles with their ordered match queries, a
' single named query, the type 8 check query, pattern groups, per-client patterns, archive
' settings and adjustment rules, and whether any active autobook row exists. It also writes
' archive settings back and fills placeholder tokens in a query with payment values. Each function
' opens its own DAL, closes it on both the normal and the error path, and rethrows errors with its
' function name prepended. Stored query text is rebuilt from ordered ERPQueryLine rows, "@?@" is
' turned back into a quote, and the result is passed through BBDecrypt.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.DAL
Imports Microsoft.VisualBasic.Compatibility
Partial Module bb_utils
    ''' <summary>
    ''' Result layout is (profile, field, slot). Slot 0 holds the profile's connection data in
    ''' fields 0 to 10. Slots 1 and up hold one query each, in Qorder order: SQL text, Type,
    ''' SpecialMatch, DescGroup, Name, ERPQuery_ID, Roundings, IncludeOCR, KIDStartCustomerNo,
    ''' KIDLengthCustomerNo, UseAdjustment, ProposeMatch, IncludeOCR again, UseAdjustmentFinal and
    ''' CustomerNoSearch. For example, one profile with two queries gives bounds (0, 14, 2).
    ''' </summary>
    Public Function GetERPDBInfo(ByRef lCompanyNo As Integer, ByRef iMatchType As Short, Optional ByVal iDBProfile_ID As Integer = -1) As String(,,)
        Dim oMyERPDal As DAL = Nothing
        Dim oMyDal2 As DAL = Nothing
        Dim oMyDal3 As DAL = Nothing
        Dim sMySQL As String
        Dim sMySQL2 As String
        Dim sMySQL3 As String
        Dim aERPQueryInfo(,,) As String = Nothing
        Dim aTmpArray(,,) As String = Nothing
        Dim iCounter As Integer
        Dim iCounterF As Short
        Dim sTmpQueryLines As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim sMySQLName As String
        Dim bAccessQueryFound As Boolean
        Dim iRecordsAffected As Integer
        Dim sTempLine As String
        Dim iTypeNo As Short
        Dim bFirstType As Boolean
        Dim bFirstLength As Boolean
        Dim bFirstRounding As Boolean
        Dim bFirstMatchCompareOCR As Boolean
        Dim bFirstcmbListCompareOCR As Boolean
        Dim bFirstMatchSearch As Boolean
        Dim bFirstCustomerNoSearchMethod As Boolean
        Dim bFirstUseAdjustmentFinal As Boolean

        Try

            oMyERPDal = New DAL()
            oMyERPDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyERPDal.ConnectToDB() = False Then
                Throw New Exception(oMyERPDal.ErrorMessage)
            End If

            ' Str puts a leading space before a non-negative number, so Trim is needed to keep the
            ' SQL tidy. For example, Str(5) gives " 5", which becomes "5".
            sMySQL = "Select Constring1, Constring2, UID, PWD, DBProfile_ID, Name, RetrieveRSWithOpen, CursorType, LockType, CursorLocation, ProviderType, DatabaseType FROM DB_Profile WHERE Company_ID = " & Trim(Str(lCompanyNo))

            oMyERPDal.SQL = sMySQL

            If oMyERPDal.Reader_Execute Then

                ' Starting at -1 makes the first profile row land at index 0. Once the loop ends,
                ' iCounter holds the upper bound of the profile dimension.
                iCounter = -1
                If oMyERPDal.Reader_HasRows = True Then

                    Do While oMyERPDal.Reader_ReadRecord

                        iCounter = iCounter + 1
                        If iCounter = 0 Then
                            ' The first profile creates the array with bounds (0, 14, 0). The
                            ' query loop below then widens only the last dimension.
                            ReDim Preserve aERPQueryInfo(iCounter, 14, 0)
                        Else
                            If Not aTmpArray Is Nothing Then
                                aTmpArray = Nothing
                                ReDim aTmpArray(aERPQueryInfo.GetUpperBound(0), aERPQueryInfo.GetUpperBound(1), aERPQueryInfo.GetUpperBound(2))
                            End If
                            ' ReDim Preserve can only resize the last dimension, so a new profile
                            ' is added by copying every element into a fresh array whose first
                            ' bound is one higher. For example, bounds (0, 14, 3) become (1, 14,
                            ' 3), and slots that the new profile doesn't fill stay Nothing.
                            aTmpArray = aERPQueryInfo
                            aERPQueryInfo = Nothing
                            ReDim aERPQueryInfo(aTmpArray.GetUpperBound(0) + 1, aTmpArray.GetUpperBound(1), aTmpArray.GetUpperBound(2))
                            For i = 0 To aTmpArray.GetUpperBound(0)
                                For j = 0 To aTmpArray.GetUpperBound(1)
                                    For k = 0 To aTmpArray.GetUpperBound(2)
                                        aERPQueryInfo(i, j, k) = aTmpArray(i, j, k)
                                    Next
                                Next
                            Next
                        End If
                        ' iCounterF counts the query slots of the current profile. Slot 0 is taken
                        ' by the connection data, so the first query goes into slot 1.
                        iCounterF = 0
                        aERPQueryInfo(iCounter, 0, 0) = oMyERPDal.Reader_GetString("Constring1", True) & oMyERPDal.Reader_GetString("Constring2", True) 'ConString
                        aERPQueryInfo(iCounter, 1, 0) = oMyERPDal.Reader_GetString("UID", True) 'UID
                        ' The password is stored encrypted and is handed back in plain form for
                        ' use with the connection string.
                        aERPQueryInfo(iCounter, 2, 0) = BBDecrypt(oMyERPDal.Reader_GetString("PWD", True), 3, False) 'PWD
                        aERPQueryInfo(iCounter, 3, 0) = oMyERPDal.Reader_GetString("DBProfile_ID", True) 'DBProfile_ID
                        aERPQueryInfo(iCounter, 4, 0) = oMyERPDal.Reader_GetString("Name", True) 'Name
                        aERPQueryInfo(iCounter, 5, 0) = oMyERPDal.Reader_GetString("RetrieveRSWithOpen", True) 'RetrieveRSWithOpen
                        aERPQueryInfo(iCounter, 6, 0) = oMyERPDal.Reader_GetString("CursorType", True) 'CursorType
                        aERPQueryInfo(iCounter, 7, 0) = oMyERPDal.Reader_GetString("LockType", True) 'LockType
                        aERPQueryInfo(iCounter, 8, 0) = oMyERPDal.Reader_GetString("CursorLocation", True) 'CursorLocation
                        aERPQueryInfo(iCounter, 9, 0) = oMyERPDal.Reader_GetString("ProviderType", True) 'ProviderType
                        aERPQueryInfo(iCounter, 10, 0) = oMyERPDal.Reader_GetString("DatabaseType", True) 'DatabaseType

                        ' A separate connection reads the queries, so oMyERPDal's reader stays on
                        ' the current profile row. That row's DBProfile_ID is read again while the
                        ' query and line statements are built.
                        oMyDal2 = New DAL()
                        oMyDal2.TypeOfDB = DAL.DatabaseType.BBDB
                        If oMyDal2.ConnectToDB() = False Then
                            Err.Raise(Err.Number, "GetERPDBInfo", oMyERPDal.ErrorMessage)
                        End If

                        iCounterF = 0
                        bAccessQueryFound = False

                        sMySQL2 = "SELECT Type, SpecialMatch, DescGroup, Name, ERPQuery_ID, "
                        sMySQL2 = sMySQL2 & "Roundings, IncludeOCR, KIDStartCustomerNo, KIDLengthCustomerNo, UseAdjustment, ProposeMatch, UseAdjustmentFinal, CustomerNoSearch " '16.10.2018
                        sMySQL2 = sMySQL2 & "FROM ERPQuery WHERE Company_ID = " & Trim(Str(lCompanyNo)) & " AND DBProfile_ID = " & oMyERPDal.Reader_GetString("DBProfile_ID", True)
                        sMySQL2 = sMySQL2 & " AND MatchType = " & Trim(Str(iMatchType))
                        ' Only queries with Qorder above zero are returned. Their slot order
                        ' follows Qorder, not ERPQuery_ID.
                        sMySQL2 = sMySQL2 & " AND Qorder > 0 ORDER BY Qorder"

                        oMyDal2.SQL = sMySQL2

                        If oMyDal2.Reader_Execute Then
                            If oMyDal2.Reader_HasRows = True Then

                                ' oMyDal3 is recreated for each profile that has queries, and the
                                ' one from the previous profile is closed first. The last one
                                ' stays open until the cleanup after the Try block.
                                If Not oMyDal3 Is Nothing Then
                                    oMyDal3.Close()
                                End If
                                oMyDal3 = New DAL()
                                oMyDal3.TypeOfDB = DAL.DatabaseType.BBDB
                                If oMyDal3.ConnectToDB() = False Then
                                    Err.Raise(Err.Number, "GetERPDBInfo", oMyERPDal.ErrorMessage)
                                End If

                                Do While oMyDal2.Reader_ReadRecord

                                    iCounterF = iCounterF + 1

                                    ' Only the first profile widens the slot dimension. For a
                                    ' later profile, the slot count is fixed by the earlier ones:
                                    ' if profile 0 had 2 queries and profile 1 has 3, the third
                                    ' query raises error 20052.
                                    If iCounter > 0 Then
                                        If iCounterF > aERPQueryInfo.GetUpperBound(2) Then
                                            Err.Raise(20052, "GetERPDBInfo", LRSCommon(20052))
                                        Else
                                        End If
                                    Else
                                        ' Preserve keeps slot 0's connection data while adding one
                                        ' slot per query. For example, after three queries the
                                        ' bounds are (0, 14, 3).
                                        ReDim Preserve aERPQueryInfo(iCounter, 14, iCounterF)
                                    End If
                                    sMySQLName = "SELECT QueryLine "
                                    ' One query can be stored across several ERPQueryLine rows.
                                    ' They are joined in ERPQueryLine_ID order to rebuild the full
                                    ' text.
                                    sMySQLName = sMySQLName & "FROM ERPQueryLine WHERE Company_ID = " & lCompanyNo.ToString & " AND DBProfile_ID = " & oMyERPDal.Reader_GetString("DBProfile_ID", True)
                                    sMySQLName = sMySQLName & " AND ERPQuery_ID = " & oMyDal2.Reader_GetString("ERPQuery_ID", True)
                                    sMySQLName = sMySQLName & " ORDER BY ERPQueryLine_ID"

                                    sTmpQueryLines = String.Empty
                                    oMyDal3.SQL = sMySQLName
                                    If oMyDal3.Reader_Execute Then
                                        If oMyDal3.Reader_HasRows = True Then
                                            sTmpQueryLines = String.Empty
                                            Do While oMyDal3.Reader_ReadRecord
                                                sTmpQueryLines = sTmpQueryLines & oMyDal3.Reader_GetString("QueryLine", False)
                                            Loop
                                            ' 15.08.2017
                                            ' Use  @?@ instead of ' when we do an update to support ' in SQL-statements
                                            sTmpQueryLines = Replace(sTmpQueryLines, "@?@", "'")
                                            ' Quotes are restored before decrypting, which
                                            ' reverses PrepareSQL: that method encrypts first and
                                            ' then swaps quotes for "@?@".
                                            sTmpQueryLines = BBDecrypt(sTmpQueryLines, 3, False)
                                        End If
                                    End If

                                    ' A query with no lines gets an empty string as its SQL text,
                                    ' but its other fields are still filled.
                                    aERPQueryInfo(iCounter, 0, iCounterF) = sTmpQueryLines
                                    aERPQueryInfo(iCounter, 1, iCounterF) = oMyDal2.Reader_GetString("Type", True)
                                    aERPQueryInfo(iCounter, 2, iCounterF) = oMyDal2.Reader_GetString("SpecialMatch", True)
                                    aERPQueryInfo(iCounter, 3, iCounterF) = oMyDal2.Reader_GetString("DescGroup", True) 'Groups og¨subgroups to presenters in order to control double entriest
                                    aERPQueryInfo(iCounter, 4, iCounterF) = oMyDal2.Reader_GetString("Name", True)
                                    aERPQueryInfo(iCounter, 5, iCounterF) = oMyDal2.Reader_GetString("ERPQuery_ID", True)
                                    aERPQueryInfo(iCounter, 6, iCounterF) = oMyDal2.Reader_GetString("Roundings", True) 'XNET 25.06.2012
                                    aERPQueryInfo(iCounter, 7, iCounterF) = oMyDal2.Reader_GetString("IncludeOCR", True)
                                    ' IncludeOCR is stored in two fields, 7 and 12, so code that
                                    ' reads either index gets the same value.
                                    aERPQueryInfo(iCounter, 12, iCounterF) = oMyDal2.Reader_GetString("IncludeOCR", True)
                                    aERPQueryInfo(iCounter, 8, iCounterF) = oMyDal2.Reader_GetString("KIDStartCustomerNo", True)
                                    aERPQueryInfo(iCounter, 9, iCounterF) = oMyDal2.Reader_GetString("KIDLengthCustomerNo", True)
                                    aERPQueryInfo(iCounter, 10, iCounterF) = oMyDal2.Reader_GetString("UseAdjustment", True)
                                    aERPQueryInfo(iCounter, 11, iCounterF) = oMyDal2.Reader_GetString("ProposeMatch", True)
                                    aERPQueryInfo(iCounter, 13, iCounterF) = oMyDal2.Reader_GetString("UseAdjustmentFinal", True)
                                    aERPQueryInfo(iCounter, 14, iCounterF) = oMyDal2.Reader_GetString("CustomerNoSearch", True)

                                Loop
                            End If
                        End If
                        ' oMyDal2 is closed after each profile's queries are read, and a new one
                        ' is opened for the next profile row.
                        If Not oMyDal2 Is Nothing Then
                            oMyDal2.Close()
                            oMyDal2 = Nothing
                        End If
                    Loop
                Else

                End If
            Else
                ' Failing to run the profile query is reported as an error. A company with no
                ' profiles simply returns Nothing.
                Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
            End If

        Catch ex As Exception


            ' All three connections are closed before rethrowing. The new message keeps the inner
            ' message under a "Function: <GetERPDBInfo>" header.
            If Not oMyERPDal Is Nothing Then
                oMyERPDal.Close()
                oMyERPDal = Nothing
            End If

            If Not oMyDal2 Is Nothing Then
                oMyDal2.Close()
                oMyDal2 = Nothing
            End If

            If Not oMyDal3 Is Nothing Then
                oMyDal3.Close()
                oMyDal3 = Nothing
            End If

            Throw New Exception("Function: <GetERPDBInfo>" & vbCrLf & ex.Message)

        End Try

        If Not oMyERPDal Is Nothing Then
            oMyERPDal.Close()
            oMyERPDal = Nothing
        End If

        If Not oMyDal2 Is Nothing Then
            oMyDal2.Close()
            oMyDal2 = Nothing
        End If

        If Not oMyDal3 Is Nothing Then
            oMyDal3.Close()
            oMyDal3 = Nothing
        End If

        ' The array is Nothing when the company has no DB_Profile rows. Callers must check for
        ' that before reading bounds.
        GetERPDBInfo = (aERPQueryInfo)


    End Function

    ''' <summary>
    ''' Returns the joined, decrypted QueryLine text of the ERPQuery row that matches company,
    ''' profile, match type and name. It returns an empty string when no line is found.
    ''' </summary>
    Public Function GetSQLFromName(ByVal lCompanyNo As Long, ByRef sSQLName As String, ByRef iDBProfile_ID As Integer, ByRef iMatchType As Integer) As String

        ' XokNET 01.17.2013
        ' Added iMatchType in WHERE-clause

        Dim oMyDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim sReturnSQL As String = ""
        Dim bAccessQueryFound As Boolean
        Dim iRecordsAffected As Integer
        Dim sTmpQueryLines As String

        Try

            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            bAccessQueryFound = False

            sMySQL = "SELECT QueryLine FROM ERPQuery E, ERPQueryLine EL " &
                " WHERE E.Company_ID = " & lCompanyNo.ToString & " AND E.DBProfile_ID = " & iDBProfile_ID.ToString
            sMySQL = sMySQL & " AND E.MatchType = " & Trim(Str(iMatchType))


            ' Single quotes in the name are doubled so that it stays inside the SQL string
            ' literal.
            sMySQL = sMySQL & " AND E.Name = '" & Replace(sSQLName, "'", "''") & " '"
            sMySQL = sMySQL & " AND E.Company_ID = EL.Company_ID AND E.DBProfile_ID = EL.DBProfile_ID AND E.ERPQuery_ID = EL.ERPQuery_ID"

            sReturnSQL = ""
            oMyDal.SQL = sMySQL
            ' Every joined line is appended, so a query split over several rows comes back as one
            ' string.
            If oMyDal.Reader_Execute Then
                If oMyDal.Reader_HasRows = True Then

                    Do While oMyDal.Reader_ReadRecord
                        sReturnSQL = sReturnSQL & oMyDal.Reader_GetString("QueryLine", True)
                    Loop
                End If
            Else

                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

            ' Quote restoration and decryption run only when EmptyString says text was found.
            ' Otherwise the empty string is returned unchanged.
            If Not EmptyString(sReturnSQL) Then
                ' 15.08.2017
                ' Use  @?@ instead of ' when we do an update to support ' in SQL-statements
                sTmpQueryLines = Replace(sReturnSQL, "@?@", "'")
                sReturnSQL = BBDecrypt(sTmpQueryLines, 3, False)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: <GetSQLFromName>" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetSQLFromName = sReturnSQL

    End Function

    ''' <summary>
    ''' Swaps each BB_ token in the query template for a value from the payment or the optional
    ''' arguments, then encrypts the first BB_ENCRYPT(...) argument. The database is not touched.
    ''' Values go in without quotes, so the template itself must supply the quotes around text
    ''' tokens. For example, "WHERE Inv = 'BB_InvoiceIdentifier'" with invoice number "A'1" becomes
    ''' "WHERE Inv = 'A''1'".
    ''' </summary>
    Public Function PrepareSQL(ByRef sMySQL As String, ByRef oPayment As Payment, ByRef sClientNo As String, Optional ByRef sAmount As String = "", Optional ByRef sCustomerNo As String = "", Optional ByRef sClientName As String = "") As String

        Dim sReturnSQL As String = ""

        ' Amount tokens take the trimmed sAmount. For example, " 1250.00 " becomes 1250.00, and
        ' BB_OriginalAmount receives the same value.
        sReturnSQL = Replace(sMySQL, "BB_Amount", SQLLiteralText(Trim(sAmount)))
        sReturnSQL = Replace(sReturnSQL, "BB_OriginalAmount", SQLLiteralText(Trim(sAmount)))
        sReturnSQL = Replace(sReturnSQL, "BB_ClientNo", SQLLiteralText(sClientNo))
        sReturnSQL = Replace(sReturnSQL, "BB_Currency", SQLLiteralText(Trim(oPayment.MON_InvoiceCurrency)))
        sReturnSQL = Replace(sReturnSQL, "BB_InvoiceIdentifier", SQLLiteralText(Trim(oPayment.MATCH_InvoiceNumber)))
        ' BB_CustomerIdentifier is filled from MATCH_InvoiceNumber, just like
        ' BB_InvoiceIdentifier.
        sReturnSQL = Replace(sReturnSQL, "BB_CustomerIdentifier", SQLLiteralText(Trim(oPayment.MATCH_InvoiceNumber)))
        sReturnSQL = Replace(sReturnSQL, "BB_AccountNo", SQLLiteralText(oPayment.E_Account))
        sReturnSQL = Replace(sReturnSQL, "BB_MyAccountNo", SQLLiteralText(oPayment.I_Account))
        ' In BB_Name, apostrophes are removed rather than doubled. For example, "O'Brien" becomes
        ' "OBrien".
        sReturnSQL = Replace(sReturnSQL, "BB_Name", Replace(oPayment.E_Name, "'", ""))
        sReturnSQL = Replace(sReturnSQL, "BB_CustomerNo", SQLLiteralText(sCustomerNo))
        sReturnSQL = Replace(sReturnSQL, "BB_Zip", SQLLiteralText(oPayment.E_Zip))
        sReturnSQL = Replace(sReturnSQL, "BB_Adr1", SQLLiteralText(oPayment.E_Adr1))
        sReturnSQL = Replace(sReturnSQL, "BB_Adr2", SQLLiteralText(oPayment.E_Adr2))
        sReturnSQL = Replace(sReturnSQL, "BB_ValueDate", SQLLiteralText(oPayment.DATE_Value))
        sReturnSQL = Replace(sReturnSQL, "BB_ClientName", SQLLiteralText(Trim(sClientName)))
        sReturnSQL = Replace(sReturnSQL, "BB_ExtraD1", SQLLiteralText(Trim(oPayment.ExtraD1)))
        'XNET 18.02.2011 test REF1 from OCR
        If Not oPayment.REF_Bank1 Is Nothing Then
            ' When REF_Bank1 is Nothing, the BB_REFBank token is left in the SQL as it is.
            sReturnSQL = Replace(sReturnSQL, "BB_REFBank", SQLLiteralText(oPayment.REF_Bank1.Trim))
        End If

        ' Replace from Microsoft.VisualBasic returns Nothing for an empty template, so the Nothing
        ' check guards the calls that follow.
        If Not sReturnSQL Is Nothing Then
            ' ToUpper is used because String.Contains and IndexOf here match case exactly. Only
            ' the first BB_ENCRYPT( is handled, and its argument runs to the first ")" after it.
            If sReturnSQL.ToUpper.Contains("BB_ENCRYPT(") Then
                ' We have requested encrypted data in a SQL. Should not be frequently used, mainly because password is
                ' encrypted, but copied into a visible field !!
                Dim startPosEncrypt As Integer = sReturnSQL.ToUpper.IndexOf("BB_ENCRYPT(")
                Dim endPosEncrypt As Integer = sReturnSQL.ToUpper.IndexOf(")", startPosEncrypt)
                Dim sEncryptTemp As String = sReturnSQL.Substring(startPosEncrypt, endPosEncrypt - startPosEncrypt + 1)
                ' The argument is taken from the upper-cased copy, so it is encrypted in capitals.
                ' For example, "bb_encrypt(Secret)" encrypts "SECRET". The replacement still finds
                ' sEncryptTemp, because that was cut from the original text.
                Dim TextToEncrypt As String = sEncryptTemp.ToUpper.Replace("BB_ENCRYPT(", "")
                TextToEncrypt = TextToEncrypt.Replace(")", "")
                TextToEncrypt = BBEncrypt(TextToEncrypt, 95, False)
                ' 15.08.2017 - Use  @?@ instead of ' when we do an update to support ' in SQL-statements
                TextToEncrypt = TextToEncrypt.Replace("'", "@?@")
                sReturnSQL = sReturnSQL.Replace(sEncryptTemp, TextToEncrypt)
            End If

        End If

        Return sReturnSQL

    End Function

    ''' <summary>
    ''' Doubles every single quote so the value can sit inside a SQL string literal. For example,
    ''' "O'Neil" becomes "O''Neil". Nothing is returned as Nothing.
    ''' </summary>
    Private Function SQLLiteralText(ByVal sValue As String) As String
        If sValue Is Nothing Then
            Return sValue
        End If
        Return sValue.Replace("'", "''")
    End Function

    Public Function GetCheckAgainstERPSQL(ByRef lCompanyNo As Integer, ByRef iDBProfile_ID As Short) As String

        Dim oMyDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim sReturnSQL As String = ""
        Dim bAccessQueryFound As Boolean
        Dim iRecordsAffected As Integer
        Dim sTmpQueryLines As String

        Try

            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            bAccessQueryFound = False

            sMySQL = "SELECT * FROM ERPQuery WHERE Company_ID = " & Trim(Str(lCompanyNo)) & " AND DBProfile_ID = " & Trim(Str(iDBProfile_ID))
            sMySQL = sMySQL & " AND Type = " & Trim(Str(8))
            sMySQL = sMySQL & " AND Qorder > 0 ORDER BY Qorder"
            '01.04.2008 NBNBNB Type 8 is really NOT Assigned
            sMySQL = "SELECT QueryLine FROM ERPQuery E, ERPQueryLine EL " & _
                " WHERE E.Company_ID = " & lCompanyNo.ToString & " AND E.DBProfile_ID = " & iDBProfile_ID.ToString
            ' Selects the lines of every type 8 query for the company and profile that has Qorder
            ' above zero, ordered by Qorder. All of them are joined into one string.
            sMySQL = sMySQL & " AND E.Type = 8 AND Qorder > 0 " & _
             " AND E.Company_ID = EL.Company_ID AND E.DBProfile_ID = EL.DBProfile_ID AND E.ERPQuery_ID = EL.ERPQuery_ID ORDER BY Qorder"


            sReturnSQL = ""
            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute Then
                If oMyDal.Reader_HasRows = True Then

                    Do While oMyDal.Reader_ReadRecord
                        sReturnSQL = sReturnSQL & oMyDal.Reader_GetString("QueryLine", True)
                    Loop

                End If
            Else

                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

            ' 15.08.2017
            ' Use  @?@ instead of ' when we do an update to support ' in SQL-statements
            sTmpQueryLines = Replace(sReturnSQL, "@?@", "'")
            ' Unlike GetSQLFromName, decryption runs here even when no line was found.
            sReturnSQL = BBDecrypt(sTmpQueryLines, 3, False)

        Catch ex As Exception


            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: GetCheckAgainstERPSQL" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If


        GetCheckAgainstERPSQL = sReturnSQL

    End Function

    ' XokNE 25.11.2010
    Public Function GetPattern(ByRef lCompanyNo As Integer, ByRef iDBProfile_ID As Integer) As String(,)

        Dim oMyDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim aTmpPatternArray(,) As String = Nothing
        Dim iCounterF As Integer


        Try

            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT PatternGroup_ID, Name FROM PatternGroup WHERE Company_ID = " & Trim(Str(lCompanyNo)) & " AND DBProfile_ID = " & iDBProfile_ID.ToString

            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute Then
                iCounterF = 0
                Do While oMyDal.Reader_ReadRecord
                    ' ReDim Preserve may grow the last dimension, so each row adds one column. The
                    ' result stays Nothing when the query returns no rows.
                    ReDim Preserve aTmpPatternArray(1, iCounterF)
                    aTmpPatternArray(0, iCounterF) = oMyDal.Reader_GetString("PatternGroup_ID", True)
                    aTmpPatternArray(1, iCounterF) = oMyDal.Reader_GetString("Name", True)
                    iCounterF = iCounterF + 1
                Loop

            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception


            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: GetPattern" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If


        GetPattern = aTmpPatternArray


    End Function

    ''' <summary>
    ''' Returns the Description of every Pattern row for the company and client, one element per
    ''' row. The result is Nothing when there are none.
    ''' </summary>
    Public Function GetPatternPrClient(ByRef lCompanyNo As Integer, ByRef iClient_ID As Short) As String()

        Dim oMyDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim aTmpPatternArray() As String = Nothing
        Dim iCounterF As Integer

        Try

            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT Description FROM Pattern WHERE Company_ID = " & Trim(Str(lCompanyNo)) & " AND Client_ID = " & iClient_ID.ToString

            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute Then
                iCounterF = 0
                Do While oMyDal.Reader_ReadRecord
                    ReDim Preserve aTmpPatternArray(iCounterF)
                    aTmpPatternArray(iCounterF) = oMyDal.Reader_GetString("Description", True)
                    iCounterF = iCounterF + 1
                Loop

            Else

                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception


            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: GetPatternPrClient" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If


        GetPatternPrClient = aTmpPatternArray

    End Function

    ''' <summary>
    ''' Returns five elements: connection string, database type, IncludeOCR, UseArchive and
    ''' provider, in that order. The result is Nothing when the company row is missing.
    ''' </summary>
    Public Function GetArchiveInfo(ByRef lCompanyNo As Integer) As String()

        Dim oMyDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim aTmpPatternArray() As String = Nothing

        Try

            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT ArchiveConnString, ArchiveDatabasetype, ArchiveIncludeOCR, ArchiveUseArchive, ArchiveProvider FROM Company WHERE Company_ID = " & lCompanyNo.ToString

            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute Then

                Do While oMyDal.Reader_ReadRecord
                    ' Each row overwrites the same five elements, so if several rows match, the
                    ' last one read wins.
                    ReDim Preserve aTmpPatternArray(4)
                    aTmpPatternArray(0) = oMyDal.Reader_GetString("ArchiveConnString", True)
                    aTmpPatternArray(1) = oMyDal.Reader_GetString("ArchiveDatabasetype", True)
                    aTmpPatternArray(2) = oMyDal.Reader_GetString("ArchiveIncludeOCR", True)
                    aTmpPatternArray(3) = oMyDal.Reader_GetString("ArchiveUseArchive", True)
                    aTmpPatternArray(4) = oMyDal.Reader_GetString("ArchiveProvider", True)
                Loop

            Else

                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: GetArchiveInfo" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetArchiveInfo = aTmpPatternArray

    End Function

    ''' <summary>
    ''' Saves the archive settings to the Company row. It returns False, after showing a message
    ''' box, when the update fails or doesn't touch exactly one row, and it throws on other errors.
    ''' Because of the message box, it belongs in interactive use only.
    ''' </summary>
    Public Function SaveArchiveInfo(ByRef lCompanyNo As Integer, ByRef sArchiveConnString As String, ByRef sArchiveDatabasetype As String, _
    ByRef bArchiveIncludeOCR As Boolean, ByRef bArchiveUseArchive As Boolean) As Boolean

        Dim oMyDal As DAL
        Dim sMySQL As String = ""
        Dim iArchiveDatabasetype As Short = 0
        Dim iTmp As Integer = 0
        Dim bRetValue As Boolean = True

        Try

            ' Maps the display name to the stored numeric code from 0 to 3. A name that matches no
            ' case is saved as 0.
            Select Case UCase(sArchiveDatabasetype)

                Case "MICROSOFT ACCESS"
                    iArchiveDatabasetype = "0"
                Case "ORACLE VER. ??"
                    iArchiveDatabasetype = "1"
                Case "SQL SERVER"
                    iArchiveDatabasetype = "2"
                Case "ORACLE FOR ODIN"
                    iArchiveDatabasetype = "3"

            End Select

            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' Quotes in the connection string are doubled so it stays one SQL literal.
            ' ArchiveProvider is not changed here, although GetArchiveInfo reads it.
            sMySQL = "UPDATE Company SET ArchiveConnString = '" & Replace(sArchiveConnString, "'", "''") & "', ArchiveDatabasetype = " & iArchiveDatabasetype
            sMySQL = sMySQL & ", ArchiveIncludeOCR = " & Str(bArchiveIncludeOCR) & ", ArchiveUseArchive = " & Str(bArchiveUseArchive) & " WHERE Company_ID = " & Trim(Str(lCompanyNo))

            oMyDal.SQL = sMySQL

            If oMyDal.ExecuteNonQuery Then

                iTmp = oMyDal.RecordsAffected
                ' Success needs exactly one affected row. Zero rows, such as an unknown
                ' Company_ID, counts as a failure.
                If iTmp = 1 Then
                    bRetValue = True
                Else
                    MsgBox(LRS(48013) & vbCrLf & LRS(48015), MsgBoxStyle.Critical, LRS(48016))
                    bRetValue = False
                End If
            Else
                ' UPDATE not executed  20081218
                MsgBox(LRS(48013) & vbCrLf & oMyDal.ErrorMessage, MsgBoxStyle.Critical, LRS(48016))
                bRetValue = False
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: SaveArchiveInfo" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        SaveArchiveInfo = bRetValue

    End Function

    ''' <summary>
    ''' Returns one column per adjustment row, ordered by currency, exactness and amount. The array
    ''' is Nothing when the client has none.
    ''' </summary>
    Public Function GetAdjustments(ByRef lCompanyNo As Integer, ByRef sClientID As String) As String(,)

        Dim oMyDal As DAL
        Dim sMySQL As String
        Dim aAdjustments(,) As String
        Dim iCounterF As Integer

        ' Starting at -1 lets the first row grow the array to index 0.
        iCounterF = -1

        Try

            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' New fields added for AM 5.20 20110228
            sMySQL = "Select M.Amount, M.Currency, M.Exact, A.Pattern, A.Dim1, A.Dim2, A.Dim3, A.Dim4, A.Dim5, A.Dim6, A.Dim7, A.Dim8, A.Dim9, A.Dim10, A.Type, A.Txt, A.VATCode, M.AdjustPerInvoice, A.Name FROM " & _
                " MATCH_DiffAccounts A, MATCH_Diff M WHERE A.Company_ID = " & Trim(Str(lCompanyNo)) & " AND A.Client_ID = " & Trim(sClientID) & _
                " AND A.DiffAccount_ID = M.MATCH_DiffAccountID ORDER BY M.Currency, M.Exact, M.Amount"

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute Then
                Do While oMyDal.Reader_ReadRecord
                    iCounterF = iCounterF + 1
                    ' Each row adds a column with 19 fields. Because ReDim Preserve only grows the
                    ' last dimension, the field index comes first.
                    ReDim Preserve aAdjustments(18, iCounterF)

                    ' The array order differs from the SELECT: fields 0 to 8 hold Amount,
                    ' Currency, Exact, Pattern, Type, Txt, VATCode, AdjustPerInvoice and Name, and
                    ' fields 9 to 18 hold Dim1 to Dim10.
                    aAdjustments(0, iCounterF) = oMyDal.Reader_GetString("Amount", True) ' Amount
                    aAdjustments(1, iCounterF) = oMyDal.Reader_GetString("Currency", True) ' Currency
                    aAdjustments(2, iCounterF) = oMyDal.Reader_GetString("Exact", True) ' Exact
                    aAdjustments(3, iCounterF) = oMyDal.Reader_GetString("Pattern", True) ' Pattern/to account
                    aAdjustments(4, iCounterF) = oMyDal.Reader_GetString("Type", True) ' Type
                    aAdjustments(5, iCounterF) = oMyDal.Reader_GetString("Txt", True) ' Txt
                    aAdjustments(6, iCounterF) = oMyDal.Reader_GetString("VATCode", True) ' VATCode
                    aAdjustments(7, iCounterF) = oMyDal.Reader_GetString("AdjustPerInvoice", True) ' AdjustPerInvoice
                    aAdjustments(8, iCounterF) = oMyDal.Reader_GetString("Name", True) ' New field. Added to be possible to use Name as key instead of number
                    aAdjustments(9, iCounterF) = oMyDal.Reader_GetString("Dim1", True) ' Newfield
                    aAdjustments(10, iCounterF) = oMyDal.Reader_GetString("Dim2", True) ' Newfield
                    aAdjustments(11, iCounterF) = oMyDal.Reader_GetString("Dim3", True) ' Newfield
                    aAdjustments(12, iCounterF) = oMyDal.Reader_GetString("Dim4", True) ' Newfield
                    aAdjustments(13, iCounterF) = oMyDal.Reader_GetString("Dim5", True) ' Newfield
                    aAdjustments(14, iCounterF) = oMyDal.Reader_GetString("Dim6", True) ' Newfield
                    aAdjustments(15, iCounterF) = oMyDal.Reader_GetString("Dim7", True) ' Newfield
                    aAdjustments(16, iCounterF) = oMyDal.Reader_GetString("Dim8", True) ' Newfield
                    aAdjustments(17, iCounterF) = oMyDal.Reader_GetString("Dim9", True) ' Newfield
                    aAdjustments(18, iCounterF) = oMyDal.Reader_GetString("Dim10", True) ' Newfield

                Loop

            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: GetAdjustments" & vbCrLf & ex.Message)
        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetAdjustments = aAdjustments

    End Function
    ''' <summary>
    ''' Returns True when the company has at least one Autobook row with Active set, and False when
    ''' it has none. Throws when the query can't be run.
    ''' </summary>
    Public Function AutobookingExist(ByRef lCompanyNo As Integer) As Boolean

        Dim oMyDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim bExist As Boolean = False

        Try

            oMyDal = New DAL()
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If oMyDal.ConnectToDB() = False Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "Select * FROM Autobook WHERE Company_ID = " & lCompanyNo.ToString & " AND Active = True"

            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute Then
                If oMyDal.Reader_HasRows = True Then
                    bExist = True
                Else
                    bExist = False
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            Throw New Exception("Function: AutobookingExist" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        AutobookingExist = bExist

    End Function

End Module
