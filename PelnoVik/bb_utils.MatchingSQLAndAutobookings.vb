' Builds matching SQL from a template and reads and writes matching and autobooking settings in
' the PelnoVik database. PrepareSQL fills BB_ placeholders in a stored query with values from a
' payment. GetCheckAgainstERPSQL rebuilds a stored query from its lines and decrypts it, undoing
' the "@?@" quote token that PrepareSQL writes after encrypting. Each data function opens its own
' valdeNia.DAL connection, runs one query, copies the rows into a string array and closes the
' connection. On any exception the connection is closed and the error is rethrown with the
' function name in front. Row arrays grow with ReDim Preserve along their last dimension.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports valdeNia.Files
Imports valdeNia
Imports System.Security.Cryptography
Imports System.IO.Ports
Imports Scripting
Imports Microsoft.Win32
Imports System.Xml.Serialization
Imports System.ServiceModel


Partial Module bb_utils
    ''' <summary>
    ''' Each Replace works on the whole text produced so far, so a value inserted early is also
    ''' searched for the later tokens. CompareMethod.Text makes the token match ignore case, so
    ''' "bb_amount" is replaced too. Amount and original amount both get the same trimmed sAmount.
    ''' </summary>
    Public Function PrepareSQL(ByRef sMySQL As String, ByRef oPayment As Payment, ByRef sClientNo As String, Optional ByRef sAmount As String = "", Optional ByRef sCustomerNo As String = "", Optional ByRef sClientName As String = "") As String
        Dim sTmp As String = ""

        sTmp = Replace(sMySQL, "BB_Amount", EscapeSqlText(Trim(sAmount)), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_OriginalAmount", EscapeSqlText(Trim(sAmount)), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_ClientNo", EscapeSqlText(sClientNo), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_Currency", EscapeSqlText(Trim(oPayment.MON_InvoiceCurrency)), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_InvoiceIdentifier", EscapeSqlText(Trim(oPayment.MATCH_InvoiceNumber)), , , CompareMethod.Text)
        ' BB_CustomerIdentifier is filled from MATCH_InvoiceNumber, the same value used for
        ' BB_InvoiceIdentifier.
        sTmp = Replace(sTmp, "BB_CustomerIdentifier", EscapeSqlText(Trim(oPayment.MATCH_InvoiceNumber)), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_AccountNo", EscapeSqlText(oPayment.E_Account), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_MyAccountNo", EscapeSqlText(oPayment.I_Account), , , CompareMethod.Text)
        ' In the payer name, apostrophes are removed rather than doubled as EscapeSqlText does, so
        ' "O'Neil" becomes "ONeil".
        sTmp = Replace(sTmp, "BB_Name", Replace(oPayment.E_Name, "'", ""), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_CustomerNo", EscapeSqlText(sCustomerNo), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_Zip", EscapeSqlText(oPayment.E_Zip), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_Adr1", EscapeSqlText(oPayment.E_Adr1), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_Adr2", EscapeSqlText(oPayment.E_Adr2), , , CompareMethod.Text)
        ' The value date goes in as it stands, with no trimming or escaping.
        sTmp = Replace(sTmp, "BB_ValueDate", oPayment.DATE_Value, , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_ClientName", EscapeSqlText(Trim(sClientName)), , , CompareMethod.Text)
        sTmp = Replace(sTmp, "BB_ExtraD1", EscapeSqlText(Trim(oPayment.ExtraD1)), , , CompareMethod.Text)
        ' When REF_Bank1 is Nothing the BB_REFBank token is not replaced and stays in the returned
        ' text.
        If Not oPayment.REF_Bank1 Is Nothing Then
            sTmp = Replace(sTmp, "BB_REFBank", EscapeSqlText(oPayment.REF_Bank1.Trim), , , CompareMethod.Text)
        End If
        If Not sTmp Is Nothing Then
            ' Only the first BB_ENCRYPT( found, in any case, is handled. Its argument runs up to
            ' the first ")" after it. For "x = 'BB_ENCRYPT(abc)'", sPart is "BB_ENCRYPT(abc)" and
            ' sPart2 becomes the encrypted form of "ABC".
            If sTmp.ToUpper.Contains("BB_ENCRYPT(") Then
                Dim iStartPos As Integer
                Dim iEndPos As Integer
                Dim sPart As String
                Dim sPart2 As String
                iStartPos = sTmp.ToUpper.IndexOf("BB_ENCRYPT(")
                ' If no ")" follows the token, iEndPos is -1 and the Substring length is negative,
                ' which raises an ArgumentOutOfRangeException.
                iEndPos = sTmp.ToUpper.IndexOf(")", iStartPos)
                sPart = sTmp.Substring(iStartPos, (iEndPos - iStartPos) + 1)
                ' The whole span is uppercased before the wrapper is removed, so the argument is
                ' always encrypted in upper case: "abc" and "ABC" give the same result.
                sPart2 = sPart.ToUpper
                sPart2 = sPart2.Replace("BB_ENCRYPT(", "")
                sPart2 = sPart2.Replace(")", "")
                sPart2 = BBEncrypt(sPart2, 95, False)
                ' Apostrophes in the cipher text become "@?@" so the result can sit inside a
                ' quoted SQL literal. GetCheckAgainstERPSQL turns "@?@" back into "'" before
                ' decrypting.
                sPart2 = sPart2.Replace("'", "@?@")
                ' String.Replace matches case exactly and replaces every copy of the same span. A
                ' second BB_ENCRYPT( call with a different argument is left unchanged.
                sTmp = sTmp.Replace(sPart, sPart2)
            End If
        End If
        PrepareSQL = sTmp

    End Function

    ''' <summary>
    ''' Doubles apostrophes so a value can sit inside a quoted SQL literal: "O'Neil" becomes
    ''' "O''Neil". Nothing is returned unchanged.
    ''' </summary>
    Private Function EscapeSqlText(ByVal sValue As String) As String
        If sValue Is Nothing Then
            Return sValue
        End If
        Return sValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Rebuilds the stored type 8 ERP query for a company and DB profile by joining its query
    ''' lines, then decrypts it. If no lines are found, the empty string is decrypted.
    ''' </summary>
    Public Function GetCheckAgainstERPSQL(ByRef lCompanyNo As Integer, ByRef iDBProfile_ID As Short) As String
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim sTmp As String = ""
        Dim lCounter As Integer = 0

        Try

            'Connect to the PelnoVik database
            oMyDal = New valdeNia.DAL
            ' BBDB selects the PelnoVik settings database, not the customer's ERP database.
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT * FROM ERPQuery WHERE Company_ID = " & Trim(Str(lCompanyNo)) & " AND DBProfile_ID = " & Trim(Str(iDBProfile_ID))
            sMySQL = sMySQL & " AND Type = " & Trim(Str(8))
            sMySQL = sMySQL & " AND Qorder > 0 ORDER BY Qorder"

            '*** DENNE QUERY'eN VIRKER UTEN MYSTISK FEILMELDING 
            sMySQL = "SELECT QueryLine FROM ERPQuery E, ERPQueryLine EL  " & _
                      "WHERE E.Company_ID = " & lCompanyNo.ToString & " AND E.DBProfile_ID = " & _
                      iDBProfile_ID.ToString
            ' Only queries with a positive Qorder are used. The join on company, profile and query
            ' ID ties each QueryLine to its header. The ORDER BY makes the fragments join in
            ' stored order, which the decryption depends on.
            sMySQL = sMySQL & " AND E.Type = 8 " & "AND Qorder > 0 "

            sMySQL = sMySQL & " AND E.Company_ID = EL.Company_ID AND E.DBProfile_ID = EL.DBProfile_ID AND E.ERPQuery_ID = EL.ERPQuery_ID ORDER BY Qorder"
            sTmp = ""
            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute Then
                If oMyDal.Reader_HasRows Then
                    Do While oMyDal.Reader_ReadRecord

                        ' QueryLine fragments are joined with no separator, so the lines must be
                        ' stored split at arbitrary points of one encrypted string.
                        sTmp = sTmp & oMyDal.Reader_GetString("QueryLine")

                    Loop
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

            ' "@?@" is turned back into an apostrophe before decrypting, reversing the
            ' substitution PrepareSQL makes after BBEncrypt.
            sTmp = BBDecrypt(Replace(sTmp, "@?@", "'"), 3, False)

        Catch exCa As System.Exception

            ' The connection is closed here because the rethrow skips the cleanup after the Try
            ' block. The new message puts the function name before the original text.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: GetCheckAgainstERPSQL" & vbCrLf & exCa.Message)

        End Try

        ' This cleanup runs only on success. The catch branch has already closed the connection
        ' before rethrowing.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetCheckAgainstERPSQL = sTmp

    End Function
    ''' <summary>
    ''' Returns the pattern groups as a 2×n array: row 0 holds PatternGroup_ID and row 1 holds Name,
    ''' with one column per record. The result is Nothing when no group exists.
    ''' </summary>
    Public Function GetPattern(ByRef lCompanyNo As Integer, ByRef iDBProfile_ID As Integer) As String(,)
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim aReturnValue(,) As String = Nothing
        Dim lCounter As Integer

        Try

            'Connect to the PelnoVik database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT PatternGroup_ID, Name FROM " & _
                     "PatternGroup WHERE Company_ID = " & Trim(Str(lCompanyNo)) & " AND DBProfile_ID = " & iDBProfile_ID.ToString

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute Then
                lCounter = 0
                Do While oMyDal.Reader_ReadRecord
                    ' ReDim Preserve can only grow the last dimension, so records are counted in
                    ' the second index. After the first read, lCounter 0 gives a 2×1 array.
                    ReDim Preserve aReturnValue(1, lCounter)
                    aReturnValue(0, lCounter) = oMyDal.Reader_GetString("PatternGroup_ID")
                    aReturnValue(1, lCounter) = oMyDal.Reader_GetString("Name")
                    lCounter = lCounter + 1
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch exCa As System.Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: GetPattern" & vbCrLf & exCa.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetPattern = aReturnValue

    End Function

    ''' <summary>
    ''' Returns the Description of every pattern for the client as a one-dimensional array, or
    ''' Nothing when the client has none.
    ''' </summary>
    Public Function GetPatternPrClient(ByRef lCompanyNo As Integer, ByRef iClient_ID As Short) As String()
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim aReturnValue() As String = Nothing
        Dim lCounter As Integer

        Try

            'Connect to the PelnoVik database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT Description FROM Pattern WHERE Company_ID = " & Trim(Str(lCompanyNo)) & " AND Client_ID = " & iClient_ID.ToString

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute Then
                lCounter = 0
                Do While oMyDal.Reader_ReadRecord
                    ReDim Preserve aReturnValue(lCounter)
                    aReturnValue(lCounter) = oMyDal.Reader_GetString("Description")
                    lCounter = lCounter + 1
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch exCa As System.Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: GetPatternPrClient" & vbCrLf & exCa.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetPatternPrClient = aReturnValue

    End Function

    ''' <summary>
    ''' Returns five archive settings in query order: connection string, database type, include OCR,
    ''' use archive and provider. The result is Nothing when the company row is missing. If several
    ''' rows matched, the last one would win.
    ''' </summary>
    Public Function GetArchiveInfo(ByRef lCompanyNo As Integer) As String()
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim aReturnValue() As String = Nothing

        Try

            'Connect to the PelnoVik database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "SELECT ArchiveConnString, ArchiveDatabasetype, ArchiveIncludeOCR, ArchiveUseArchive, ArchiveProvider FROM Company WHERE Company_ID = " & lCompanyNo.ToString

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute Then
                Do While oMyDal.Reader_ReadRecord
                    ReDim Preserve aReturnValue(4)
                    aReturnValue(0) = oMyDal.Reader_GetString("ArchiveConnString")
                    aReturnValue(1) = oMyDal.Reader_GetString("ArchiveDatabasetype")
                    aReturnValue(2) = oMyDal.Reader_GetString("ArchiveIncludeOCR")
                    aReturnValue(3) = oMyDal.Reader_GetString("ArchiveUseArchive")
                    aReturnValue(4) = oMyDal.Reader_GetString("ArchiveProvider")
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch exCa As System.Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: GetArchiveInfo" & vbCrLf & exCa.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetArchiveInfo = aReturnValue

    End Function
    ''' <summary>
    ''' Stores the archive settings for a company and returns True only when exactly one Company row
    ''' was updated. Update failures are shown in a message box and return False. Other exceptions
    ''' are rethrown.
    ''' </summary>
    Public Function SaveArchiveInfo(ByRef lCompanyNo As Integer, ByRef sArchiveConnString As String, ByRef sArchiveDatabasetype As String, ByRef bArchiveIncludeOCR As Boolean, ByRef bArchiveUseArchive As Boolean) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim iArchiveDatabasetype As Short = 0
        Dim lCounter As Integer = 0
        Dim bReturnValue As Boolean = True

        Try
            ' The name comparison ignores case. A name not listed here leaves the code at 0, the
            ' same code as "MICROSOFT ACCESS". The string literals are converted to Short
            ' implicitly because Option Strict is Off.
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

            'Connect to the PelnoVik database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            ' Apostrophes in the connection string are doubled so it stays one SQL literal. The
            ' type code and the two flags are inserted unquoted.
            sMySQL = "UPDATE Company SET ArchiveConnString = '" & Replace(sArchiveConnString, "'", "''") & "', ArchiveDatabasetype = " & iArchiveDatabasetype
            sMySQL = sMySQL & ", ArchiveIncludeOCR = " & Str(bArchiveIncludeOCR) & ", ArchiveUseArchive = " & Str(bArchiveUseArchive) & " WHERE Company_ID = " & Trim(Str(lCompanyNo))
            oMyDal.SQL = sMySQL
            If oMyDal.ExecuteNonQuery Then

                ' Zero rows (no such company) or more than one row both count as failure, show the
                ' message and return False.
                If oMyDal.RecordsAffected = 1 Then
                    bReturnValue = True
                Else
                    MsgBox(LRS(48013) & vbCrLf & LRS(48015), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(48016))
                    bReturnValue = False
                End If
            Else
                MsgBox(LRS(48013) & vbCrLf & oMyDal.ErrorMessage, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, LRS(48016))
                bReturnValue = False
            End If

        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: SaveArchiveInfo" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        SaveArchiveInfo = bReturnValue


    End Function

    ''' <summary>
    ''' Returns the difference-account adjustments for a client as a 19×n array, sorted by currency,
    ''' exactness and amount. The result is Nothing when there are none because the array is never
    ''' sized up front.
    ''' </summary>
    Public Function GetAdjustments(ByRef lCompanyNo As Integer, ByRef sClientID As String) As String(,)
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String
        Dim aReturnValue(,) As String
        Dim lCounter As Integer = -1

        Try

            'Connect to the PelnoVik database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            ' sClientID is trimmed and inserted unquoted, so it must hold a numeric Client_ID.
            sMySQL = "Select M.Amount, M.Currency, M.Exact, A.Pattern, A.Dim1, A.Dim2, A.Dim3, A.Dim4, A.Dim5, A.Dim6, A.Dim7, A.Dim8, A.Dim9, A.Dim10, A.Type, A.Txt, A.VATCode, M.AdjustPerInvoice, A.Name FROM " & _
                " MATCH_DiffAccounts A, MATCH_Diff M " & _
                "WHERE A.Company_ID = " & Trim(Str(lCompanyNo)) & " AND A.Client_ID = " & Trim(sClientID) & _
                " AND A.DiffAccount_ID = M.MATCH_DiffAccountID ORDER BY M.Currency, M.Exact, M.Amount"

            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute Then
                Do While oMyDal.Reader_ReadRecord
                    lCounter += 1
                    ' Array rows differ from the SELECT order: 0 Amount, 1 Currency, 2 Exact, 3
                    ' Pattern, 4 Type, 5 Txt, 6 VATCode, 7 AdjustPerInvoice, 8 Name, then 9 to 18
                    ' for Dim1 to Dim10. lCounter starts at -1, so the first record goes to column
                    ' 0.
                    ReDim Preserve aReturnValue(18, lCounter)
                    aReturnValue(0, lCounter) = oMyDal.Reader_GetString("Amount")
                    aReturnValue(1, lCounter) = oMyDal.Reader_GetString("Currency")
                    aReturnValue(2, lCounter) = oMyDal.Reader_GetString("Exact")
                    aReturnValue(3, lCounter) = oMyDal.Reader_GetString("Pattern")
                    aReturnValue(4, lCounter) = oMyDal.Reader_GetString("Type")
                    aReturnValue(5, lCounter) = oMyDal.Reader_GetString("Txt")
                    aReturnValue(6, lCounter) = oMyDal.Reader_GetString("VATCode")
                    aReturnValue(7, lCounter) = oMyDal.Reader_GetString("AdjustPerInvoice")
                    aReturnValue(8, lCounter) = oMyDal.Reader_GetString("Name")
                    aReturnValue(9, lCounter) = oMyDal.Reader_GetString("Dim1")
                    aReturnValue(10, lCounter) = oMyDal.Reader_GetString("Dim2")
                    aReturnValue(11, lCounter) = oMyDal.Reader_GetString("Dim3")
                    aReturnValue(12, lCounter) = oMyDal.Reader_GetString("Dim4")
                    aReturnValue(13, lCounter) = oMyDal.Reader_GetString("Dim5")
                    aReturnValue(14, lCounter) = oMyDal.Reader_GetString("Dim6")
                    aReturnValue(15, lCounter) = oMyDal.Reader_GetString("Dim7")
                    aReturnValue(16, lCounter) = oMyDal.Reader_GetString("Dim8")
                    aReturnValue(17, lCounter) = oMyDal.Reader_GetString("Dim9")
                    aReturnValue(18, lCounter) = oMyDal.Reader_GetString("Dim10")
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


        Catch exCa As System.Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: GetAdjustments" & vbCrLf & exCa.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetAdjustments = aReturnValue

    End Function
    ''' <summary>
    ''' Returns True when the company has at least one active Autobook row, whatever the client.
    ''' Only Reader_HasRows is checked; no row is read.
    ''' </summary>
    Public Function AutobookingExist(ByRef lCompanyNo As Integer) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = False

        Try

            'Connect to the PelnoVik database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "Select * FROM Autobook WHERE Company_ID = " & lCompanyNo.ToString & _
                " AND Active = True"

            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute Then

                If oMyDal.Reader_HasRows Then
                    bReturnValue = True
                Else
                    bReturnValue = False
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch exCa As System.Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: AutobookingExist" & vbCrLf & exCa.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        AutobookingExist = bReturnValue

    End Function

    ' Exists currently only to collect all autobookings defined for a client
    ' understand that it would be relatively simple to add more criterias
    Public Function GetAutobookingsArray(ByRef lCompanyNo As Integer, ByRef sClientNo As String, ByRef bAutoBookingExists As Boolean) As String(,)
        ' The array is sized to 21×1 before the query, so the caller always gets an array. When
        ' nothing matches, column 0 stays empty and only bAutoBookingExists tells that there are
        ' no autobookings.
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim aAutobookings(,) As String
        Dim lCounter As Integer = -1

        Try

            'Connect to the PelnoVik database
            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            ReDim aAutobookings(20, 0)

            sMySQL = "Select C.ClientNo, D.SelectOnField, D.ValueInField, A.ToAccount, A.BookText, A.Type, A.ProposeMatch, A.Name, A.VATCode, D.AutoBook_ID, D.AutoBookDetail_ID, A.Dim1, A.Dim2, A.Dim3, A.Dim4, A.Dim5, A.Dim6, A.Dim7, A.Dim8, A.Dim9, A.Dim10 "
            ' The client is found by its ClientNo text, with apostrophes doubled. Joining through
            ' Client gives one row per AutoBookDetail of each active Autobook, sorted by
            ' autobooking name.
            sMySQL = sMySQL & "FROM Autobook A, AutoBookDetail D, Client C WHERE C.Company_ID = " & Trim(Str(lCompanyNo)) & " AND C.ClientNo = '" & Replace(sClientNo, "'", "''") & "'" & _
                " AND A.Client_ID = C.Client_ID AND A.Company_ID = C.Company_ID AND A.Client_ID = D.Client_ID AND A.AutoBook_ID = D.AutoBook_ID AND A.Active = True ORDER BY A.Name"

            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute Then

                If oMyDal.Reader_HasRows Then
                    bAutoBookingExists = True
                    Do While oMyDal.Reader_ReadRecord
                        lCounter += 1
                        ' Array rows: 0 ClientNo, 1 SelectOnField, 2 ValueInField, 3 ToAccount, 4
                        ' BookText, 5 Type, 6 ProposeMatch, 7 Name, 8 AutoBook_ID, 9
                        ' AutoBookDetail_ID, 10 VATCode, then 11 to 20 for Dim1 to Dim10.
                        ' GetAutobookingsArrayTelnoFen fills the same layout.
                        ReDim Preserve aAutobookings(20, lCounter)
                        aAutobookings(0, lCounter) = oMyDal.Reader_GetString("ClientNo")
                        aAutobookings(1, lCounter) = oMyDal.Reader_GetString("SelectOnField")
                        aAutobookings(2, lCounter) = oMyDal.Reader_GetString("ValueInField")
                        aAutobookings(3, lCounter) = oMyDal.Reader_GetString("ToAccount")
                        aAutobookings(4, lCounter) = oMyDal.Reader_GetString("BookText")
                        aAutobookings(5, lCounter) = oMyDal.Reader_GetString("Type")
                        aAutobookings(6, lCounter) = oMyDal.Reader_GetString("ProposeMatch")
                        aAutobookings(7, lCounter) = oMyDal.Reader_GetString("Name")
                        aAutobookings(8, lCounter) = oMyDal.Reader_GetString("AutoBook_ID")
                        aAutobookings(9, lCounter) = oMyDal.Reader_GetString("AutoBookDetail_ID")
                        aAutobookings(10, lCounter) = oMyDal.Reader_GetString("VATCode")
                        aAutobookings(11, lCounter) = oMyDal.Reader_GetString("Dim1")
                        aAutobookings(12, lCounter) = oMyDal.Reader_GetString("Dim2")
                        aAutobookings(13, lCounter) = oMyDal.Reader_GetString("Dim3")
                        aAutobookings(14, lCounter) = oMyDal.Reader_GetString("Dim4")
                        aAutobookings(15, lCounter) = oMyDal.Reader_GetString("Dim5")
                        aAutobookings(16, lCounter) = oMyDal.Reader_GetString("Dim6")
                        aAutobookings(17, lCounter) = oMyDal.Reader_GetString("Dim7")
                        aAutobookings(18, lCounter) = oMyDal.Reader_GetString("Dim8")
                        aAutobookings(19, lCounter) = oMyDal.Reader_GetString("Dim9")
                        aAutobookings(20, lCounter) = oMyDal.Reader_GetString("Dim10")
                    Loop
                Else
                    bAutoBookingExists = False
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


        Catch exCa As System.Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: GetAutobookingsArray" & vbCrLf & exCa.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetAutobookingsArray = aAutobookings

    End Function

    ' Constructed specially for one customer, to create proper autobookings from result data
    Public Function GetAutobookingsArrayTelnoFen(ByVal lCompanyNo As Long, ByVal sClientNo As String, ByRef bAutoBookingExists As Boolean, ByVal iImportFormat As Integer, ByVal sI_Account As String, ByVal oClient As Client) As String(,)
        ' Builds autobookings in the layout of GetAutobookingsArray, but from rows returned by a
        ' stored ERP query rather than from the Autobook tables. Rows 11 to 20 (the dimensions)
        ' are left Nothing.
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = String.Empty
        Dim ERPDBInfo(,,) As String
        Dim aAutobookings(,) As String
        Dim lCounter As Long
        Dim bFreetext As Boolean
        Dim bAdded As Boolean
        Dim iCounter As Integer

        Try
            Dim sMaalgruppe As String

            ' Stored query entries are searched from index 1 of the third dimension. Element (0,
            ' 2, i) holds the query name and (0, 0, i) the SQL text. If no entry is named
            ' DRADERA_MALGRUPPE, sMySQL stays empty.
            ERPDBInfo = GetERPDBInfo(lCompanyNo, 5, -1)

            ' Find the correct SQL
            For lCounter = 1 To UBound(ERPDBInfo, 3)
                If ERPDBInfo(0, 2, lCounter) = "DRADERA_MALGRUPPE" Then
                    sMySQL = ERPDBInfo(0, 0, lCounter)
                    Exit For
                End If
            Next

            'Connect to the ERP database
            oMyDal = New valdeNia.DAL
            ' This connection goes to the ERP database of the client's DB profile, not to
            ' PelnoVik.
            oMyDal.TypeOfDB = DAL.DatabaseType.ERPDB
            oMyDal.Company_ID = lCompanyNo
            oMyDal.DBProfile_ID = oClient.DBProfile_ID
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If

            ReDim aAutobookings(20, 0)

            oMyDal.SQL = sMySQL
            If oMyDal.Reader_Execute Then

                If oMyDal.Reader_HasRows Then
                    iCounter = -1
                    lCounter = 0
                    bAutoBookingExists = True
                    ' Each row needs BBRET_MatchID. A non-empty BBRET_MyField makes a free-text
                    ' rule. Otherwise BBRET_Account must be filled, making an I_Account rule. Rows
                    ' that fail are skipped but still counted in lCounter.
                    Do While oMyDal.Reader_ReadRecord
                        bFreetext = False
                        bAdded = True
                        lCounter = lCounter + 1
                        If Not EmptyString(oMyDal.Reader_GetString("BBRET_MyField")) Then
                            bFreetext = True
                        Else
                            If EmptyString(oMyDal.Reader_GetString("BBRET_Account")) Then
                                bAdded = False
                            End If
                        End If
                        If EmptyString(oMyDal.Reader_GetString("BBRET_MatchID")) Then
                            bAdded = False
                        End If
                        If bAdded Then
                            ' iCounter indexes only the added rows, while lCounter numbers every
                            ' row read. If row 1 is skipped and row 2 added, the entry goes to
                            ' column 0 with AutoBook_ID "2".
                            iCounter = iCounter + 1
                            ReDim Preserve aAutobookings(20, iCounter)
                            aAutobookings(0, iCounter) = sClientNo 'ClientNo
                            If bFreetext Then
                                aAutobookings(1, iCounter) = "Freetext" 'SelectOnField
                            Else
                                aAutobookings(1, iCounter) = "I_Account" 'SelectOnField
                            End If
                            If bFreetext Then
                                ' Free-text values are wrapped in "*" on both sides, so the text
                                ' can match anywhere in the field.
                                aAutobookings(2, iCounter) = "*" & oMyDal.Reader_GetString("BBRET_MyField") & "*" 'ValueInField
                            Else
                                aAutobookings(2, iCounter) = oMyDal.Reader_GetString("BBRET_Account") 'ValueInField
                            End If
                            aAutobookings(3, iCounter) = oMyDal.Reader_GetString("BBRET_MatchID") 'ToAccount / MatchingIDFromSQL
                            aAutobookings(4, iCounter) = "" 'BookText
                            aAutobookings(5, iCounter) = "1" 'Type
                            ' False is stored in the string array, so it becomes the text "False".
                            aAutobookings(6, iCounter) = False 'ProposeMatch
                            If bFreetext Then
                                aAutobookings(7, iCounter) = "Fritekst: " & oMyDal.Reader_GetString("BBRET_MyField") ' ,Name
                            Else
                                aAutobookings(7, iCounter) = "Kontonr.: " & oMyDal.Reader_GetString("BBRET_Account") ' ,Name
                            End If
                            aAutobookings(8, iCounter) = CStr(lCounter) 'AutoBook_ID
                            aAutobookings(9, iCounter) = CStr(lCounter) 'AutoBookDetail
                            aAutobookings(10, iCounter) = "" 'VATCode
                        End If
                    Loop
                Else
                    ' bAutoBookingExists is True whenever rows came back, even if all were
                    ' skipped. In that case column 0 of the pre-sized array stays empty.
                    bAutoBookingExists = False
                End If

                ' Only import format 1139 adds a default rule for the whole file, keyed on the
                ' receiving account sI_Account. The rule books to a target group the user enters.
                If iImportFormat = 1139 Then
                    ' Add a default line for DRADERA - INTERNBANKOPPGJØR
                    ' Must first find malgruppe
                    ' Must first find SQL
                    For lCounter = 1 To UBound(ERPDBInfo, 3)
                        If ERPDBInfo(0, 2, lCounter) = "DRADERA_VALIDMAAL" Then
                            sMySQL = ERPDBInfo(0, 0, lCounter)
                            Exit For
                        End If
                    Next lCounter
                    Do
                        ' An empty answer ends the prompt loop without validation, and the default
                        ' rule is still added with an empty ToAccount.
                        sMaalgruppe = Trim(InputBox("Vennligst legg inn målgruppen som skal benyttes på alle posteringer i filen.", "MÅLGRUPPE"))
                        If Len(sMaalgruppe) = 0 Then
                            Exit Do
                        End If
                        ' The answer is checked by running the DRADERA_VALIDMAAL query with BB_MyText
                        ' replaced. This Replace matches case exactly, unlike PrepareSQL. If the
                        ' query returns no rows, the group is rejected and the user is asked
                        ' again.
                        oMyDal.SQL = Replace(sMySQL, "BB_MyText", Replace(sMaalgruppe, "'", "''"))
                        If oMyDal.Reader_Execute Then
                            If oMyDal.Reader_HasRows Then
                                Exit Do
                            Else
                                MsgBox("Den angitte målgruppen er ikke gyldig." & "Forsøk på nytt eller opprett målgruppen.", , "Feil i målgruppe")
                            End If
                        Else
                            ' A failed check query aborts the whole function through the outer
                            ' catch.
                            Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                        End If
                    Loop
                    ' The default rule is appended after all query-based rules, with the fixed
                    ' AutoBook_ID "9999" and detail ID "1".
                    iCounter = iCounter + 1
                    ReDim Preserve aAutobookings(20, iCounter)
                    aAutobookings(0, iCounter) = sClientNo 'ClientNo
                    aAutobookings(1, iCounter) = "I_Account" 'SelectOnField
                    aAutobookings(2, iCounter) = sI_Account 'ValueInField
                    aAutobookings(3, iCounter) = sMaalgruppe 'ToAccount / MatchingIDFromSQL
                    aAutobookings(4, iCounter) = "" 'BookText
                    aAutobookings(5, iCounter) = "1" 'Type
                    aAutobookings(6, iCounter) = False 'ProposeMatch
                    aAutobookings(7, iCounter) = "" ' ,Name
                    aAutobookings(8, iCounter) = "9999" 'AutoBook_ID
                    aAutobookings(9, iCounter) = "1" 'AutoBookDetail
                    aAutobookings(10, iCounter) = "" 'VATCode
                End If

            Else
                Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch exCa As System.Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New System.Exception("Function: GetAutobookingArrayTelnoFen" & vbCrLf & exCa.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        GetAutobookingsArrayTelnoFen = aAutobookings

    End Function

End Module
