' Keeps a bbImportedFiles table so the same bank file is not processed twice, lists formats from
' bbFormat for the import or export screens, and builds a new SQL Server catalog from two script
' files. Each database routine gets its own connection from ConnectToVismaBusinessDB, builds SQL
' by joining the catalog name sBBDatabase with quote-doubled values, and closes the connection
' before it returns or rethrows; Visma_Formats is the exception and hands its connection back
' through a ByRef parameter. VISMA_CheckForDoubleImport runs in two modes. With bEndOfProfile
' False it registers a file as in progress and reports duplicates. With True it finalises the
' newest row for that identifier and bank. VISMA_SetInProgressFlagToFalse clears every in-progress
' flag in the table.
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports Scripting
Imports valdeNia
Imports System.Text
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module Start

#Region "Visma functions for calling validate and approve"
    ''' <summary>
    ''' Returns False only when the register path finds a row with this Identifier and Bank that is
    ''' marked succeeded or still in progress; in that case sDate receives a DateImported value.
    ''' Every other completed path returns True, including an empty identifier. Database failures
    ''' are rethrown with the routine name prefixed.
    ''' </summary>
    Public Function VISMA_CheckForDoubleImport(ByVal iFilesetup_ID As Integer, ByVal sIdentifier As String, ByVal sBank As String, ByVal iFormat As Integer, ByVal sFilename As String, ByVal bEndOfProfile As Boolean, ByVal bBBEndedSuccessfully As Boolean, ByRef sDate As String, ByVal sBBDatabase As String) As Boolean
        Dim sMySQL As String
        Dim oVismaDAL As valdeNia.DAL = Nothing
        Dim RecordsAffected As Long
        Dim iCounter As Integer
        Dim dMaxPK_IFID As Double
        Dim sDateImported As String
        Dim bOK As Boolean = False
        Dim sPK_IFID As String = String.Empty
        Dim i As Integer
        Dim sSuggestedDBName As String = ""

        Try

            ' The connection is opened before the identifier test, so even the empty-identifier
            ' path connects and then closes. bOK starts as True, so any path that sets nothing
            ' else reports success.
            oVismaDAL = ConnectToVismaBusinessDB(False, sSuggestedDBName, False, "")
            bOK = True

            If Not vb_Utils.EmptyString(sIdentifier) Then

                ' Single quotes are doubled so both values can be placed inside the quoted SQL
                ' literals below.
                sIdentifier = Replace(sIdentifier, "'", "''")
                sBank = Replace(sBank, "'", "''")

                If bEndOfProfile Then
                    ' Newest first, with the higher PK_IFID breaking ties on the same date; only
                    ' the first row read is used. If no row matches, nothing is updated and the
                    ' method still returns True.
                    sMySQL = "SELECT * FROM " & sBBDatabase & ".dbo.bbImportedFiles WHERE Identifier = '" & sIdentifier & "' AND Bank = '" & sBank & "'" & " ORDER BY DateImported DESC, PK_IFID DESC"

                    oVismaDAL.SQL = sMySQL
                    If oVismaDAL.Reader_Execute() Then
                        If oVismaDAL.Reader_HasRows Then


                            Call oVismaDAL.Reader_ReadRecord()
                            ' The key is kept as text and placed unquoted in the UPDATE or DELETE
                            ' below.
                            sPK_IFID = oVismaDAL.Reader_GetString("PK_IFID")

                            oVismaDAL.Reader_Close()

                            ' A successful run marks the row Succeeded = 1. A failed run deletes
                            ' the row, so a later attempt no longer matches the
                            ' Succeeded/InProgress filter of the duplicate check.
                            If bBBEndedSuccessfully Then
                                sMySQL = "UPDATE " & sBBDatabase & ".dbo.bbImportedFiles SET Succeeded = 1 WHERE PK_IFID = " & sPK_IFID & " AND Identifier = '" & sIdentifier & "' AND Bank = '" & sBank & "'"
                            Else
                                sMySQL = "DELETE FROM " & sBBDatabase & ".dbo.bbImportedFiles WHERE PK_IFID = " & sPK_IFID & " AND Identifier = '" & sIdentifier & "' AND Bank = '" & sBank & "'"

                            End If

                            oVismaDAL.SQL = sMySQL
                            If oVismaDAL.ExecuteNonQuery Then
                                ' Exactly one changed row counts as success; any other count
                                ' throws.
                                If oVismaDAL.RecordsAffected = 1 Then
                                    bOK = True
                                Else
                                    Throw New Exception("No records affected" & vbCrLf & oVismaDAL.ErrorMessage)
                                End If
                            Else
                                Throw New Exception(LRSCommon(45002) & vbCrLf & oVismaDAL.ErrorMessage)
                            End If
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & oVismaDAL.ErrorMessage)
                    End If

                    'Check number of rows for this customer
                    sMySQL = "SELECT COUNT(*) AS Occurance FROM " & sBBDatabase & ".dbo.bbImportedFiles WHERE Bank = '" & sBank & "'"
                    ' The count covers every identifier for this Bank, not only the current file.
                    ' A NULL or empty result leaves iCounter at 0, so no pruning happens.
                    oVismaDAL.SQL = sMySQL
                    If oVismaDAL.Reader_Execute() Then
                        If oVismaDAL.Reader_HasRows Then
                            sPK_IFID = "" 'used for temp storage of first Fileid

                            Do While oVismaDAL.Reader_ReadRecord
                                sPK_IFID = oVismaDAL.Reader_GetString("Occurance")
                                If vb_Utils.EmptyString(sPK_IFID) Then
                                    iCounter = 0
                                Else
                                    iCounter = CInt(sPK_IFID)
                                End If

                            Loop
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & oVismaDAL.ErrorMessage)
                    End If
                    oVismaDAL.Reader_Close()

                    ' Housekeeping starts above 500 rows for the bank. For example, with 620 rows
                    ' the date of the 100th oldest row becomes the cut-off.
                    If iCounter > 500 Then
                        'Find date for the 100th record
                        sMySQL = "SELECT DateImported FROM " & sBBDatabase & ".dbo.bbImportedFiles WHERE Bank = '" & sBank & "' ORDER BY DateImported ASC"
                        oVismaDAL.SQL = sMySQL
                        If oVismaDAL.Reader_Execute() Then
                            If oVismaDAL.Reader_HasRows Then
                                ' Rows come in ascending DateImported order, and i counts them
                                ' until the 100th. The count above is over 500, so that row always
                                ' exists.
                                i = 0
                                Do While oVismaDAL.Reader_ReadRecord
                                    i = i + 1
                                    If i = 100 Then
                                        sDateImported = oVismaDAL.Reader_GetString("DateImported")
                                        Exit Do
                                    End If

                                Loop
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & oVismaDAL.ErrorMessage)
                        End If
                        oVismaDAL.Reader_Close()

                        'Delete all records before this date
                        sMySQL = "DELETE FROM  " & sBBDatabase & ".dbo.bbImportedFiles WHERE Bank = '" & sBank & "' AND DateImported < '" & sDateImported & "'"

                        ' DateImported is stored as a yyyyMMdd string, so the string comparison
                        ' also orders by date. Rows that share the cut-off date survive, so at
                        ' most 99 rows are removed on each run.
                        oVismaDAL.SQL = sMySQL
                        If oVismaDAL.ExecuteNonQuery Then
                            ' A delete that removes nothing leaves bOK unchanged, so the result
                            ' stays True.
                            If oVismaDAL.RecordsAffected > 0 Then
                                bOK = True
                            End If
                        Else
                            Throw New Exception(LRSCommon(45002) & vbCrLf & oVismaDAL.ErrorMessage)
                        End If

                    End If
                Else
                    'Find the maximum pk_ifid - added 09.06.2016
                    sMySQL = "SELECT MAX(PK_IFID) AS MaxFileID FROM " & sBBDatabase & ".dbo.bbImportedFiles"

                    ' The new key is computed here as MAX(PK_IFID) + 1 rather than by the
                    ' database. An empty table gives MAX = NULL, which reads as an empty string
                    ' and then 0, so the first row inserted gets key 1.
                    oVismaDAL.SQL = sMySQL
                    If oVismaDAL.Reader_Execute() Then
                        If oVismaDAL.Reader_HasRows Then
                            sPK_IFID = ""
                            Do While oVismaDAL.Reader_ReadRecord
                                sPK_IFID = oVismaDAL.Reader_GetString("MaxFileID")
                                If vb_Utils.EmptyString(sPK_IFID) Then
                                    dMaxPK_IFID = 0
                                Else
                                    dMaxPK_IFID = CInt(sPK_IFID)
                                End If

                            Loop
                        Else
                            dMaxPK_IFID = 0
                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & oVismaDAL.ErrorMessage)
                    End If

                    'Is the file already imported?
                    sMySQL = "SELECT * FROM " & sBBDatabase & ".dbo.bbImportedFiles WHERE Identifier = '" & sIdentifier & "' AND Bank = '" & sBank & "' AND (Succeeded <> 0 OR InProgress <> 0) ORDER BY DateImported DESC"
                    ' Only rows that succeeded or are still in progress count as imported; failed
                    ' runs were deleted in the end-of-profile branch. The loop overwrites sDate on
                    ' every row, and the order is newest first, so sDate ends with the oldest
                    ' matching DateImported.
                    oVismaDAL.SQL = sMySQL
                    If oVismaDAL.Reader_Execute() Then
                        If oVismaDAL.Reader_HasRows Then

                            Do While oVismaDAL.Reader_ReadRecord
                                sDate = oVismaDAL.Reader_GetString("DateImported")
                            Loop

                            oVismaDAL.Reader_Close()

                            sPK_IFID = ""
                            ' The Name column takes at most 128 characters. A 150-character file
                            ' name keeps its first 128, and an empty name is stored as ''.
                            If sFilename <> vbNullString Then
                                If sFilename.Length > 128 Then
                                    ' can't save more than 128 characters
                                    sPK_IFID = sFilename.Substring(0, 128)
                                Else
                                    sPK_IFID = sFilename
                                End If
                            Else
                                sPK_IFID = ""
                            End If

                            ' A duplicate still gets its own tracking row with Succeeded = 0 and
                            ' InProgress = 1, so the later end-of-profile call has a newest row to
                            ' mark or delete. Str adds a leading space for positive numbers, which
                            ' Trim removes: Str(41 + 1) gives " 42", stored as 42.
                            sMySQL = "INSERT INTO " & sBBDatabase & ".dbo.bbImportedFiles (" & _
                                    "PK_IFID, " & _
                                    "Identifier, " & _
                                    "Bank, " & _
                                    "FormatType, " & _
                                    "Name, " & _
                                    "DateImported, " & _
                                    "Succeeded, " & _
                                    "InProgress) VALUES(" & _
                                     Trim(Str(dMaxPK_IFID + 1)) & ", '" & _
                                    sIdentifier & "', '" & _
                                    sBank & "', " & _
                                        Trim(Str(iFormat)) & ", '" & _
                                        Replace(sPK_IFID, "'", "''") & "', '" & _
                                        Format(Now, "yyyyMMdd") & "', " & _
                                        "0" & ", " & _
                                        "1)"

                            RecordsAffected = 0
                            oVismaDAL.SQL = sMySQL
                            If oVismaDAL.ExecuteNonQuery Then
                                iCounter = iCounter + oVismaDAL.RecordsAffected
                            Else
                                Throw New Exception(LRSCommon(45002) & vbCrLf & oVismaDAL.ErrorMessage)
                            End If

                            ' The False result is what tells the caller that the file was imported
                            ' before.
                            bOK = False

                        Else

                            ' Not imported yet: the same tracking row is inserted, and bOK stays
                            ' True so the import can go ahead.
                            oVismaDAL.Reader_Close()

                            sPK_IFID = ""
                            If sFilename <> vbNullString Then
                                If sFilename.Length > 128 Then
                                    ' can't save more than 128 characters
                                    sPK_IFID = sFilename.Substring(0, 128)
                                Else
                                    sPK_IFID = sFilename
                                End If
                            Else
                                sPK_IFID = ""
                            End If

                            sMySQL = "INSERT INTO " & sBBDatabase & ".dbo.bbImportedFiles (" & _
                                    "PK_IFID, " & _
                                    "Identifier, " & _
                                    "Bank, " & _
                                    "FormatType, " & _
                                    "Name, " & _
                                    "DateImported, " & _
                                    "Succeeded, " & _
                                    "InProgress) VALUES(" & _
                                     Trim(Str(dMaxPK_IFID + 1)) & ", '" & _
                                    sIdentifier & "', '" & _
                                    sBank & "', " & _
                                        Trim(Str(iFormat)) & ", '" & _
                                        Replace(sPK_IFID, "'", "''") & "', '" & _
                                        Format(Now, "yyyyMMdd") & "', " & _
                                        "0" & ", " & _
                                        "1)"

                            RecordsAffected = 0
                            oVismaDAL.SQL = sMySQL
                            If oVismaDAL.ExecuteNonQuery Then
                                iCounter = iCounter + oVismaDAL.RecordsAffected
                            Else
                                Throw New Exception(LRSCommon(45002) & vbCrLf & oVismaDAL.ErrorMessage)
                            End If

                        End If
                    Else
                        Throw New Exception(LRSCommon(45002) & oVismaDAL.ErrorMessage)
                    End If

                End If

            Else
                'In case of no Identifier, always return true
                bOK = True
            End If

            ' The connection is closed on the normal path here and again in the Catch block, so no
            ' path leaves it open.
            If Not oVismaDAL Is Nothing Then
                oVismaDAL.Close()
                oVismaDAL = Nothing
            End If

        Catch ex As Exception

            If Not oVismaDAL Is Nothing Then
                oVismaDAL.Close()
                oVismaDAL = Nothing
            End If

            ' Err.Description holds the caught exception's message, so the original cause is kept
            ' under the routine name.
            Throw New Exception("VISMA_CheckForDoubleImport" & vbCrLf & Err.Description)

        End Try

        Return bOK

    End Function

    ''' <summary>
    ''' Sets InProgress = 0 on every row in bbImportedFiles, whatever the bank or identifier, so no
    ''' stale in-progress row keeps blocking a file in the duplicate check. It returns True on
    ''' success; on failure it throws rather than returning False.
    ''' </summary>
    Public Function VISMA_SetInProgressFlagToFalse(ByVal sBBDatabase As String) As Boolean
        Dim oVismaDAL As valdeNia.DAL = Nothing
        Dim sMySQL As String
        Dim bReturnValue As Boolean = False
        Dim sSuggestedDBName As String = ""

        Try

            oVismaDAL = ConnectToVismaBusinessDB(False, sSuggestedDBName, False, "")

            sMySQL = "UPDATE " & sBBDatabase & ".dbo.bbImportedFiles SET InProgress = 0"

            oVismaDAL.SQL = sMySQL
            If oVismaDAL.ExecuteNonQuery Then
            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oVismaDAL.ErrorMessage)
            End If

            If Not oVismaDAL Is Nothing Then
                oVismaDAL.Close()
                oVismaDAL = Nothing
            End If

            bReturnValue = True

        Catch ex As Exception

            If Not oVismaDAL Is Nothing Then
                oVismaDAL.Close()
                oVismaDAL = Nothing
            End If

            bReturnValue = False
            Throw New Exception("VISMA_SetInProgressFlagToFalse" & vbCrLf & Err.Description)

        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Returns a 2 x n array: row 0 holds format names and row 1 format IDs, in FormatName order.
    ''' sType "E" keeps outgoing formats and any other value keeps incoming ones. The connection is
    ''' opened into the ByRef oVismaDAL and is not closed here, so the caller gets it back open.
    ''' </summary>
    Public Function Visma_Formats(ByRef sType As String, ByRef oVismaDAL As valdeNia.DAL, ByVal sBBDatabase As String) As String(,)
        'When calling from AccountsReceivable-screen, sType = "I"
        'When calling from AccountsPayment-screen, sType = "E"

        On Error GoTo ErrorVisma_Formats

        Dim aFormatDefs(,) As String
        Dim sMySQL As String
        Dim iCounter As Short


        ' The array starts as 2 x 1, so a table with no matching formats still returns one column
        ' of empty entries. iCounter starts at -1, so the first match fills column 0.
        ReDim aFormatDefs(1, 0)

        ' sMySQL also marks progress. The error handler raises error 30007 with whatever it holds,
        ' which is either a step label or the SQL text.
        sMySQL = "ConnectToVismaBusinessDB"

        oVismaDAL = ConnectToVismaBusinessDB(False, sMySQL, True, "")

        sMySQL = "Selecting formats"
        sMySQL = "SELECT Outgoing, FormatName, FormatID, Incoming, FormatHasReturnFiles FROM " & sBBDatabase & ".dbo.bbFormat ORDER By FormatName"

        oVismaDAL.SQL = sMySQL
        iCounter = -1
        If oVismaDAL.Reader_Execute Then

            If Not (oVismaDAL.Reader_HasRows) Then
                ' With no format rows at all, the user is told and the one-column array is still
                ' returned.
                Call MsgBox(LRS(35202), MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Visma Payment (PelnoVik)")
            Else

                sMySQL = "Traversing formats"
                Do While oVismaDAL.Reader_ReadRecord
                    ' Export mode keeps only rows whose Outgoing value converts to True, and
                    ' leaves out the fixed set of FormatIDs listed below.
                    If sType = "E" Then
                        'Only export formats
                        If CBool(oVismaDAL.Reader_GetString("Outgoing")) Then
                            'Outgoing - may be export
                            If oVismaDAL.Reader_GetString("FormatID") <> "90" And oVismaDAL.Reader_GetString("FormatID") <> "93" And oVismaDAL.Reader_GetString("FormatID") <> "94" And oVismaDAL.Reader_GetString("FormatID") <> "95" And oVismaDAL.Reader_GetString("FormatID") <> "96" Then
                                iCounter = iCounter + 1
                                ' ReDim Preserve can only grow the last dimension. That is why
                                ' each format is one column, indexed (field, position), rather
                                ' than one row.
                                ReDim Preserve aFormatDefs(1, iCounter)
                                aFormatDefs(0, iCounter) = oVismaDAL.Reader_GetString("FormatName")
                                aFormatDefs(1, iCounter) = oVismaDAL.Reader_GetString("FormatID")
                            End If
                        End If
                    Else
                        'Only import formats
                        'As I understand: Visma is using either "Incoming" or "FormatHasReturnFiles"
                        'I have never seen formats using both
                        If CBool(oVismaDAL.Reader_GetString("Incoming")) Or CBool(oVismaDAL.Reader_GetString("FormatHasReturnfiles")) Then
                            ' VB's Or does not short-circuit, so both Incoming and
                            ' FormatHasReturnFiles are read and converted on every row. Either one
                            ' being true includes the format.
                            iCounter = iCounter + 1
                            ReDim Preserve aFormatDefs(1, iCounter)
                            aFormatDefs(0, iCounter) = oVismaDAL.Reader_GetString("FormatName")
                            aFormatDefs(1, iCounter) = oVismaDAL.Reader_GetString("FormatID")
                        End If

                    End If

                Loop

            End If

        End If

        ' The caller receives a copy of the filled array.
        Visma_Formats = VB6.CopyArray(aFormatDefs)
        Exit Function

ErrorVisma_Formats:

        Err.Raise(30007, "Visma_Formats", sMySQL)

    End Function
#End Region

    ''' <summary>
    ''' Asks for a catalog name and a connection string. An empty answer, which is also what Cancel
    ''' returns, exits with False, and so does a catalog name that already exists. Otherwise it
    ''' creates the database, reconnects into it, and runs the table script and then the foreign-key
    ''' script, returning True only after both finish. Connection or SQL failures throw.
    ''' </summary>
    Public Function CreateSQLServerDatabase() As Boolean

        Dim oSQLFile As Scripting.TextStream
        Dim oFso As New Scripting.FileSystemObject

        Dim oServerDal As valdeNia.DAL = Nothing
        Dim sMySQL As String
        Dim sNewCatalog As String = ""
        Dim sNewServer As String = ""
        Dim sScriptFile As String = ""
        Dim sLineFromFile As String = ""
        Dim iLinecounter As Integer = 0
        Dim bReturnValue As Boolean = False

        sNewCatalog = InputBox(LRS(48030), LRS(48031), "PelnoVik")
        If sNewCatalog.Length = 0 Then
            Exit Function
        End If

        sNewServer = InputBox(LRS(48032), LRS(25004).Replace(":", ""), "Provider=sqloledb;Data Source=dbserver.example\SQLEXPRESS;Integrated Security=SSPI")
        If sNewServer.Length = 0 Then
            Exit Function
        End If

        ' Connect to the SQLServer-catalog
        oServerDal = New valdeNia.DAL
        oServerDal.Provider = valdeNia.DAL.ProviderType.OleDb
        oServerDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        oServerDal.Connectionstring = sNewServer
        If oServerDal.ConnectToDB() = False Then
            Throw New Exception(oServerDal.ErrorMessage)
        End If

        ' Check if we already have the database
        sMySQL = "SELECT name FROM master.sys.databases WHERE name = N'" & sNewCatalog.Replace("'", "''") & "'"

        ' The catalog name goes into an N'' literal with its quotes doubled. Any row found means
        ' the name is taken, and the method stops before creating anything.
        oServerDal.SQL = sMySQL
        If oServerDal.Reader_Execute Then
            If oServerDal.Reader_HasRows Then
                MsgBox(LRS(48028, sNewCatalog), MsgBoxStyle.Critical, LRS(48029))
                Exit Function
            End If
        Else
            Throw New Exception(LRSCommon(45002) & oServerDal.ErrorMessage)
        End If

        ' Create the database
        sMySQL = "CREATE DATABASE [" & sNewCatalog.Replace("]", "]]") & "]"


        ' The name is bracket-quoted with ] doubled. The result of CREATE DATABASE is not checked
        ' here; a failure would show up when the reconnect below fails.
        oServerDal.SQL = sMySQL
        oServerDal.ExecuteNonQuery()

        oServerDal.Close()
        oServerDal = Nothing

        oServerDal = New valdeNia.DAL
        oServerDal.Provider = valdeNia.DAL.ProviderType.OleDb
        oServerDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        ' Appending Initial Catalog makes the new connection open inside the new database, so the
        ' script batches run there.
        sNewServer = sNewServer & ";Initial Catalog=" & sNewCatalog
        oServerDal.Connectionstring = sNewServer
        If oServerDal.ConnectToDB() = False Then
            Throw New Exception(oServerDal.ErrorMessage)
        End If

        ' Create the SQLStatements from the first script file
        If vb_Utils.RunTime() = True Then
            sScriptFile = My.Application.Info.DirectoryPath & "\mapping\script ver3 – Uten fremmednøkler.sql"
        Else
            MsgBox("Per - 'script ver3 – Uten fremmednøkler.sql' må legges et annet sted enn 'L:\Våre dokumenter\PelnoVikPro'")
            sScriptFile = "L:\Våre dokumenter\PelnoVikPro\script ver3 – Uten fremmednøkler.sql"
        End If

        If oFso.FileExists(sScriptFile) Then
            oSQLFile = oFso.OpenTextFile(sScriptFile, IOMode.ForReading, False)

            'Initialize some variables
            sMySQL = ""
            iLinecounter = 0
            sMySQL = ""

            ' Script parsing: the first line read is dropped and replaced by USE [catalog]. Lines
            ' starting with "/" are skipped. A line equal to GO runs the collected batch and
            ' starts a new one. Every other non-empty line is added after a CRLF. Text after the
            ' last GO is never run, so each script must end with GO.
            Do While oSQLFile.AtEndOfStream = False
                sLineFromFile = oSQLFile.ReadLine
                sLineFromFile = sLineFromFile.Trim

                ' For example, a file with the lines "USE x", "CREATE TABLE t (...)" and "GO" runs
                ' one batch: "USE [PelnoVik]" followed by "CREATE TABLE t (...)".
                If iLinecounter = 0 Then
                    sMySQL = "USE [" & sNewCatalog.Replace("]", "]]") & "]"
                    iLinecounter = iLinecounter + 1
                Else
                    If sLineFromFile.Length > 0 Then
                        If sLineFromFile.Substring(0, 1) = "/" Then
                            'Just ignore this line
                        ElseIf sLineFromFile.Trim = "GO" Then
                            ' end of procedure. Update the stored procedure
                            oServerDal.SQL = sMySQL
                            If oServerDal.ExecuteNonQuery Then
                                ' A batch reporting zero affected rows is treated as a failure and
                                ' raises error 15023, which also stops any later batches.
                                If oServerDal.RecordsAffected = 0 Then
                                    Err.Raise(15023, LRS(15023) & vbCrLf & vbCrLf & LRS(15004) & vbCrLf & oServerDal.ErrorMessage, "ImportExport")
                                End If

                            Else
                                Throw New Exception(LRSCommon(45002) & oServerDal.ErrorMessage)
                            End If
                            ' reset
                            sMySQL = ""
                        Else
                            sMySQL = sMySQL & vbCrLf & sLineFromFile

                        End If

                    End If

                End If

            Loop
            ' If the first script is missing, error 48035 is raised before the foreign-key script
            ' is read, so the second script never runs without the first.
            oSQLFile.Close()

        Else
            ' File was not found;
            Err.Raise(48035, , LRS(48035, sScriptFile))

        End If

        ' Create the SQLStatements from the foreign key script file
        If vb_Utils.RunTime() = True Then
            ' This second script is run only after the first one, which creates the tables it
            ' refers to. It is parsed with exactly the same batch rules.
            sScriptFile = My.Application.Info.DirectoryPath & "\mapping\script ver3 – Fremmednøkler.sql"
        Else
            MsgBox("Per - 'script ver3 – Fremmednøkler.sql' må legges et annet sted enn 'L:\Våre dokumenter\PelnoVikPro'")
            sScriptFile = "L:\Våre dokumenter\PelnoVikPro\script ver3 – Fremmednøkler.sql"
        End If

        If oFso.FileExists(sScriptFile) Then
            oSQLFile = oFso.OpenTextFile(sScriptFile, IOMode.ForReading, False)

            sMySQL = ""
            iLinecounter = 0
            sMySQL = ""


            Do While oSQLFile.AtEndOfStream = False
                sLineFromFile = oSQLFile.ReadLine
                sLineFromFile = sLineFromFile.Trim

                If iLinecounter = 0 Then
                    sMySQL = "USE [" & sNewCatalog.Replace("]", "]]") & "]"
                    iLinecounter = iLinecounter + 1
                Else

                    If sLineFromFile.Length > 0 Then
                        If sLineFromFile.Substring(0, 1) = "/" Then
                            'Just ignore this line
                        ElseIf sLineFromFile.Trim = "GO" Then
                            ' end of procedure. Update the stored procedure
                            oServerDal.SQL = sMySQL
                            If oServerDal.ExecuteNonQuery Then
                                If oServerDal.RecordsAffected = 0 Then
                                    Err.Raise(15023, LRS(15023) & vbCrLf & vbCrLf & LRS(15004) & vbCrLf & oServerDal.ErrorMessage, "ImportExport")
                                End If

                            Else
                                Throw New Exception(LRSCommon(45002) & oServerDal.ErrorMessage)
                            End If
                            ' reset
                            sMySQL = ""
                        Else
                            sMySQL = sMySQL & vbCrLf & sLineFromFile

                        End If

                    End If

                End If

            Loop
            oSQLFile.Close()
            oFso = Nothing
            ' True is reached only when both script files existed and every batch in them ran.
            bReturnValue = True
        Else
            ' File was not found;
            Err.Raise(48035, , LRS(48035, sScriptFile))

        End If

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Sends one authenticated GET request and unescapes the response body. The result is shown
    ''' only when the call fails, and the URL only when bDEBUG is set. Only the last value given to
    ''' sURL is requested.
    ''' </summary>
    Private Sub SLETT_EvdeMexTestAPI()

        Dim wc As System.Net.WebClient
        Dim sUsername As String
        Dim sPassword As String
        Dim sResult As String

        Dim sURL As String

        sUsername = "YOUR_USERNAME"
        sPassword = "YOUR_PASSWORD"

        sURL = "https://erp.example/prod_webapi/v1/objects/evvipelnoviks?companyId=P1&select=address%2CpaymentDate%2CorderId%2Ckid%2CextInvRef%2CdueDate%2Ccurrency%2Cclient%2CbetalersNavn%2CbetalersKontonr%2CbankAccount%2Camount%2CaparGrId%2CaparId%2CaparName%2Ctype%2Csoknadsnr%2CrestAmount%2CvoucherNo%2CvoucherType%2Cplace"

        sURL = "https://erp.example/prod_webapi/v1/objects/evvipelnoviks?companyId=P1&select=CextInvRef123456"

        sURL = "https://erp.example/prod_webapi/v1/objects/evvipelnoviks?companyId=P1&select=address%2CpaymentDate%2CorderId%2Ckid%2CextInvRef%2CdueDate%2Ccurrency%2Cclient%2CbetalersNavn%2CbetalersKontonr%2CbankAccount%2Camount%2CaparGrId%2CaparId%2CaparName%2Ctype%2Csoknadsnr%2CrestAmount%2CvoucherNo%2CvoucherType%2Cplace"

        ' This sets the protocol for the whole process, so every later ServicePointManager-based
        ' request from the program uses it as well.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls
        Try

            wc = New System.Net.WebClient()

            ' Basic authentication sends the Base64 of ASCII "user:password"; for example "ab:cd"
            ' becomes "YWI6Y2Q=".
            Dim sCredentials = Convert.ToBase64String(Encoding.ASCII.GetBytes(sUsername & ":" & sPassword))

            wc.Headers.Clear()
            wc.Headers.Add(System.Net.HttpRequestHeader.Authorization, String.Format("Basic {0}", sCredentials))
            sResult = wc.DownloadString(New Uri(sURL))
            sResult = Regex.Unescape(sResult)

            If bDEBUG Then MsgBox("url: " & sURL)

        Catch ex As Exception
            ' The message includes the inner exception, when there is one, because network
            ' failures often carry their actual cause there.
            sResult = "Exception: " & ex.Message & vbCrLf & "InnerException: " & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString)

            MsgBox(sResult)

        End Try


    End Sub
End Module
