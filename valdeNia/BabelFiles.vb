Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports vb = Microsoft.VisualBasic
Imports System.Text
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
''' <summary>
''' Exposed to COM under the ProgId shown. Option Compare Text at the top makes every string = and
''' Select Case in this class case-insensitive, so FilterType values such as mine or valuta-eur
''' still reach the MINE and VALUTA- branches.
''' </summary>
<System.Runtime.InteropServices.ProgId("BabelFiles_NET.BabelFiles")> Public Class BabelFiles
    Implements System.Collections.IEnumerable
    ''' <summary>
    ''' Supplies Company_ID to every query and is pushed down into files, batches, payments and
    ''' invoices; many methods create one with Load(1) when it is still Nothing, while
    ''' MATCH_SaveData does so only when bUseProfile is True.
    ''' </summary>
    Private oProfile As Profile
    ''' <summary>
    ''' The BabelFile objects, keyed by the count-based strings that Add and VB_AddWithObject build.
    ''' Retrieve and navigation methods replace it with a new Collection instead of clearing it, so
    ''' references a caller took earlier keep pointing at the old files.
    ''' </summary>
    Private mCol As Collection
    ''' <summary>
    ''' Shared by the MATCH_ and Remove methods: each checks for Nothing or a state other than Open
    ''' and then calls ConnectToBBDatabse, and the connection stays open until CloseConnection.
    ''' ISO20022_SaveData and the two count properties open connections of their own instead.
    ''' </summary>
    Private myBBDB_AccessConnection As OleDbConnection
    Private bMATCH_MatchOCR As Boolean
    ''' <summary>
    ''' Set to True at construction and not changed anywhere in this class; its only use is being
    ''' handed to every BabelFile.SaveData call.
    ''' </summary>
    Private bUseCommitAgainstBBDB As Boolean
    ''' <summary>
    ''' Cache of the last open-item count; -1 means MATCH_NoOfOpenItems has not run yet, and a
    ''' failed query throws and leaves the previous value in place.
    ''' </summary>
    Private lMATCH_NoOfOpenItems As Integer
    Private lMATCH_NoOfOpenItemsPriorToActivePayment As Integer
    ''' <summary>
    ''' Last error message of the MATCH_ and Remove methods. Nothing clears it at the start of a
    ''' call, so after a True result it may still hold an older message, and
    ''' RemoveEmptyCollectionsInDB leaves a step label in it even on success.
    ''' </summary>
    Private sMATCH_ErrorText As String
    Private sMATCH_LastValidBookDate As String
    ''' <summary>
    ''' Navigation filter read by MATCH_FirstPayment, MATCH_LastPayment, MATCH_NextPayment and
    ''' MATCH_PreviousPayment: ALL, ANONYMOUS (the default), MINE, PROPOSED, or VALUTA- followed by
    ''' a three-letter currency; any other text adds no condition.
    ''' </summary>
    Private sFilter As String
    ''' <summary>
    ''' Either an account number or a client group name; the ClientGroupFilter setter decides which
    ''' and records the answer in bClientGroupFilterIsAccount.
    ''' </summary>
    Private sClientGroupFilter As String
    ''' <summary>
    ''' User id of the single loaded payment: the UserIDInPayment setter writes it to the database,
    ''' and MATCH_RetrieveData copies it from the payment when a specific file id is requested.
    ''' </summary>
    Private sUserIDInPayment As String
    ''' <summary>
    ''' The caller's own user id, compared with Payment.UserID when FilterType is MINE.
    ''' </summary>
    Private sMyUserID As String
    Private sSpecialID As String
    Private bUseCommitRollback As Boolean
    ''' <summary>
    ''' True switches the navigation queries to I_Account = filter; False with a non-empty filter
    ''' joins the Client table and compares ClientGroup.
    ''' </summary>
    Private bClientGroupFilterIsAccount As Boolean
    ''' <summary>
    ''' Set by ConnectToBBDatabse and ISO20022_SaveData through BB_UseSQLServer; until one of them
    ''' runs it stays False, so queries use the Access forms (True/False literals and
    ''' len(trim(...))).
    ''' </summary>
    Private bSQLServer As Boolean = False

    ''' <summary>
    ''' Creates an empty BabelFile and stores it under a key built from the new count. sKey is
    ''' ByRef, so the caller's variable receives that key; a value passed in is replaced before it
    ''' is used.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As BabelFile
        'create a new object
        Dim objNewMember As BabelFile
        objNewMember = New BabelFile


        'set the properties passed into the method
        sKey = Str(mCol.Count + 1)
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            ' Key example: with two files already stored, Str(3) yields " 3" (Str reserves a
            ' leading blank for the sign), so the file is stored under " 3" and CDbl turns that
            ' back into 3.
            mCol.Add(objNewMember, sKey)
            ' Index mirrors the key's number, so files get Index 1, 2, 3 in the order they are
            ' added, until MATCH_ReindexCollection renumbers them.
            objNewMember.Index = CDbl(sKey)
        End If

        'return the object created
        Add = objNewMember
        objNewMember = Nothing


    End Function
    ''' <summary>
    ''' Appends a BabelFile that already exists instead of creating one, giving it the same
    ''' count-based key and Index as Add would; the object passed in is the one stored.
    ''' </summary>
    Public Function VB_AddWithObject(ByRef oExistingBabelFile As BabelFile) As BabelFile
        'added 22.04.2019 due to reorganizing BabelFiles in autocorrect

        'set the properties passed into the method
        Dim sKey As String
        sKey = Str(mCol.Count + 1)
        mCol.Add(oExistingBabelFile, sKey)
        oExistingBabelFile.Index = CDbl(sKey)

        'return the object created
        VB_AddWithObject = oExistingBabelFile

    End Function
    ''' <summary>
    ''' Default property: a number is a 1-based position in the collection, a string is looked up
    ''' among the keys Add stored (such as " 3"); a position outside 1..Count or an unknown key
    ''' makes Collection raise an error.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As BabelFile
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    ''' <summary>
    ''' For Each over this object walks the underlying Collection in insertion order, which is also
    ''' the order in which MATCH_SaveData and ISO20022_SaveData number and save the files.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator

    End Function
    ''' <summary>
    ''' Profile used for Company_ID in the queries and handed down by
    ''' SetProfileInUndelyingCollections; the setter calls RaiseInvalidObject for a value that is
    ''' not of a reference type.
    ''' </summary>
    Property VB_Profile() As Object
        Set(ByVal Value As Object)
            If Not IsReference(Value) Then RaiseInvalidObject()
            oProfile = Value
        End Set
        Get
            VB_Profile = oProfile
        End Get
    End Property
    ''' <summary>
    ''' Returns the text assembled by the last failing MATCH_ or Remove call; see sMATCH_ErrorText
    ''' for when that text is stale.
    ''' </summary>
    Public ReadOnly Property MATCH_ErrorText() As Object
        Get
            MATCH_ErrorText = sMATCH_ErrorText
        End Get
    End Property
    ''' <summary>
    ''' When True, MATCH_SaveData and ISO20022_SaveData save every file that has batches without
    ''' looking at pay codes, and the flag is also passed on to each BabelFile.SaveData call.
    ''' </summary>
    Public Property MATCH_MatchOCR() As Boolean
        Get
            MATCH_MatchOCR = bMATCH_MatchOCR
        End Get
        Set(value As Boolean)
            bMATCH_MatchOCR = value
        End Set
    End Property
    ''' <summary>
    ''' Counts in the database, not in the collection, the company's payments that are not fully
    ''' matched, not omitted (StatusCode -1), not hidden by DoNotShow and not stored as report-only.
    ''' Runs through a DAL object of its own, caches the count in lMATCH_NoOfOpenItems and needs
    ''' oProfile to be set first.
    ''' </summary>
    Public ReadOnly Property MATCH_NoOfOpenItems() As Integer
        Get
            Dim oDal As DAL = Nothing
            Dim sSQL As String = ""
            Dim oPayment As Payment

            ' Any failure, including a failed connect, is rethrown below with the property name in
            ' front of the message.
            Try
                oDal = New DAL()
                oDal.TypeOfDB = DAL.DatabaseType.BBDB
                If Not oDal.ConnectToDB() Then
                    Throw New Exception(oDal.ErrorMessage)
                End If

                ' MATCH_Matched < 3 keeps NotMatched, ProposedMatched and PartlyMatched from the
                ' MatchStatus enum and drops Matched (3).
                sSQL = "SELECT Count(*) AS Occurance FROM Payment WHERE MATCH_Matched < 3 "
                sSQL = sSQL & "AND StatusCode <> '-1' AND "
                sSQL = sSQL & "DoNotShow = False "
                ' Babelfile_ID below 11000000 leaves out files that MATCH_SaveData stored with
                ' bOnlyReporting, since those are numbered 11000000 plus the running number.
                sSQL = sSQL & "AND Company_ID = " & oProfile.Company_ID.ToString & " AND Babelfile_ID < 11000000"
                oDal.SQL = sSQL
                If oDal.Reader_Execute() Then
                    Do While oDal.Reader_ReadRecord
                        ' Count(*) returns one row, so the loop runs once and stores that value
                        ' through Reader_GetString and CInt.
                        lMATCH_NoOfOpenItems = CInt(oDal.Reader_GetString("Occurance"))
                    Loop


                Else
                    Throw New Exception(LRSCommon(45002) & oDal.ErrorMessage)
                End If
            Catch ex As Exception
                ' The DAL is closed here on the failure path and again below on the success path,
                ' so neither way out of the Try leaves it open.
                If Not oDal Is Nothing Then
                    oDal.Close()
                    oDal = Nothing
                End If

                Throw New Exception("Function: MATCH_NoOfOpenItems" & vbCrLf & ex.Message)
            End Try

            If Not oDal Is Nothing Then
                oDal.Close()
                oDal = Nothing
            End If

            MATCH_NoOfOpenItems = lMATCH_NoOfOpenItems

        End Get
    End Property
    ''' <summary>
    ''' Gives the 1-based position of the loaded payment (first file, first batch, first payment)
    ''' among the company's payments ordered by PaymentCounter, or 0 when it is not in the list.
    ''' Example: rows with counters 10, 14 and 20 where the loaded payment has counter 14 give 2.
    ''' With an empty collection Item(1) fails and the error is rethrown with the property name in
    ''' front.
    ''' </summary>
    Public ReadOnly Property MATCH_NoAmongItems(ByVal bOpenItemsOnly As Boolean) As Integer
        Get
            Dim oDal As DAL = Nothing
            Dim sSQL As String = ""
            Dim iNoOfOpenItems As Integer
            Dim iReturnNo As Integer = 0
            Dim bFound As Boolean

            Try
                oDal = New DAL()
                oDal.TypeOfDB = DAL.DatabaseType.BBDB
                If Not oDal.ConnectToDB() Then
                    Throw New Exception(oDal.ErrorMessage)
                End If

                ' Only the three id columns and the counter are read; the ORDER BY PaymentCounter
                ' below is what defines the position.
                sSQL = "SELECT Babelfile_ID, Batch_ID, Payment_ID, PaymentCounter FROM Payment WHERE "
                ' Without bOpenItemsOnly fully matched payments are counted too, which can move
                ' the loaded payment further down the list.
                If bOpenItemsOnly Then
                    sSQL = sSQL & "MATCH_Matched < 3 AND "
                Else
                End If
                sSQL = sSQL & "StatusCode <> '-1' AND "
                sSQL = sSQL & "DoNotShow = False AND "
                sSQL = sSQL & "Company_ID = " & Trim(Str(oProfile.Company_ID)) & " AND Babelfile_ID < 11000000"
                sSQL = sSQL & " ORDER BY PaymentCounter ASC"
                oDal.SQL = sSQL
                If oDal.Reader_Execute() Then
                    Do While oDal.Reader_ReadRecord
                        ' The counter is raised before the comparison, so the matching row's own
                        ' place is included in the result.
                        iNoOfOpenItems = iNoOfOpenItems + 1
                        ' A row matches when the file's VB_DBBabelFileIndex, the first batch's
                        ' Index and the first payment's Index equal the row's Babelfile_ID,
                        ' Batch_ID and Payment_ID; the scan stops at the first match.
                        If mCol.Item(1).VB_DBBabelFileIndex = CDbl(oDal.Reader_GetString("Babelfile_ID")) Then
                            If mCol.Item(1).Batches.Item(1).Index = CDbl(oDal.Reader_GetString("Batch_ID")) Then
                                If mCol.Item(1).Batches.Item(1).Payments.Item(1).Index = CDbl(oDal.Reader_GetString("Payment_ID")) Then
                                    iReturnNo = iNoOfOpenItems
                                    Exit Do
                                End If
                            End If
                        End If


                    Loop

                Else
                    Throw New Exception(LRSCommon(45002) & oDal.ErrorMessage)
                End If
            Catch ex As Exception
                If Not oDal Is Nothing Then
                    oDal.Close()
                    oDal = Nothing
                End If

                Throw New Exception("Function: MATCH_NoAmongItems" & vbCrLf & ex.Message)
            End Try

            If Not oDal Is Nothing Then
                oDal.Close()
                oDal = Nothing
            End If

            ' Still 0 when the scan ended without finding the loaded payment.
            MATCH_NoAmongItems = iReturnNo

        End Get
    End Property
    ''' <summary>
    ''' Stores the navigation filter; it takes effect on the next First, Last, Next or Previous call
    ''' and does not change the payment already loaded.
    ''' </summary>
    Public Property FilterType() As String
        Get
            FilterType = sFilter
        End Get
        Set(ByVal Value As String)
            sFilter = Value
        End Set
    End Property
    ''' <summary>
    ''' A value that vbIsNumeric accepts against the digits 0 to 9 is treated as an account number;
    ''' any other non-empty value is treated as a client group name.
    ''' </summary>
    Public Property ClientGroupFilter() As String
        Get
            ClientGroupFilter = sClientGroupFilter
        End Get
        Set(ByVal Value As String)
            sClientGroupFilter = Value
            ' An empty value clears both the filter and the account flag, so no client condition
            ' is added to the queries.
            If sClientGroupFilter <> String.Empty Then
                If vbIsNumeric(sClientGroupFilter, "0123456789") Then
                    bClientGroupFilterIsAccount = True
                Else
                    bClientGroupFilterIsAccount = False
                End If
            Else
                bClientGroupFilterIsAccount = False
            End If

        End Set
    End Property
    ''' <summary>
    ''' A non-empty value makes MATCH_RemoveAll delete only payments with DATE_Payment on or before
    ''' this text instead of emptying every table; the comparison is done by the database on the
    ''' text as given.
    ''' </summary>
    Public Property MATCH_LastValidBookDate() As String
        Get
            MATCH_LastValidBookDate = sMATCH_LastValidBookDate
        End Get
        Set(ByVal Value As String)
            sMATCH_LastValidBookDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Reading returns the stored id. Setting also writes it to the database when exactly one file
    ''' with one batch and one payment is loaded, matching that payment by PaymentCounter; with any
    ''' other shape of collection only the field changes.
    ''' </summary>
    Public Property UserIDInPayment() As String
        Get
            UserIDInPayment = sUserIDInPayment

        End Get
        Set(ByVal Value As String)
            'if collection is empty, call MATCH_Retrievedata and read payments where no userid is given
            sUserIDInPayment = Value
            Dim sMySQL As String = ""
            Dim sErrorString As String
            Dim iNoRowsAffected As Integer
            Dim oMyCommand As OleDbCommand = Nothing
            Dim oTransaction As OleDbTransaction = Nothing

            ' Reconnects when the shared connection is missing or not open, the same guard every
            ' database method in this class starts with.
            If myBBDB_AccessConnection Is Nothing Then
                ConnectToBBDatabse()
            Else
                If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                    ConnectToBBDatabse()
                End If
            End If

            ' The nested checks go file, batch, payment; only the exact one-one-one shape leads to
            ' the UPDATE.
            If mCol.Count = 1 Then
                If mCol.Item(1).Batches.Count = 1 Then
                    If mCol.Item(1).Batches.Item(1).Payments.Count = 1 Then
                        ' SQLQuote doubles quotes in the trimmed id, so A'B is written into the
                        ' statement as A''B.
                        sMySQL = "UPDATE Payment SET UserID = '" + SQLQuote(Trim(sUserIDInPayment))
                        sMySQL = sMySQL & "' WHERE PaymentCounter = "
                        sMySQL = sMySQL & Trim(Str(mCol.Item(1).Batches.Item(1).Payments.Item(1).PaymentCounter))

                        ' lag connection til HovedDB
                        oMyCommand = myBBDB_AccessConnection.CreateCommand
                        oMyCommand.Connection = myBBDB_AccessConnection
                        oMyCommand.CommandType = CommandType.Text
                        ' A one-statement transaction that is committed only when the UPDATE
                        ' touched exactly one row.
                        oTransaction = myBBDB_AccessConnection.BeginTransaction
                        oMyCommand.Transaction = oTransaction
                        oMyCommand.CommandText = sMySQL
                        iNoRowsAffected = oMyCommand.ExecuteNonQuery
                        ' Zero rows (no payment with that counter) or several rows raise error
                        ' 4823; the transaction is disposed without Commit, which rolls the UPDATE
                        ' back, and the error goes to the caller.
                        If iNoRowsAffected <> 1 Then
                            oMyCommand.Dispose()
                            oMyCommand = Nothing
                            oTransaction.Dispose()
                            oTransaction = Nothing
                            Err.Raise(4823, "Set UserIDInPayment", "An error occured during saving of last used babelFile_ID." & vbCrLf & vbCrLf & sErrorString)

                        End If
                        oTransaction.Commit()

                    End If
                End If
            End If

            ' Cleanup for the paths that did not raise; on the raising path the command and
            ' transaction were already disposed and set to Nothing above.
            If oMyCommand IsNot Nothing Then
                oMyCommand.Dispose()
                oMyCommand = Nothing
            End If
            If oTransaction IsNot Nothing Then
                oTransaction.Dispose()
                oTransaction = Nothing
            End If

        End Set

    End Property
    Public Property MyUserID() As String
        Get
            MyUserID = sMyUserID
        End Get
        Set(ByVal Value As String)
            sMyUserID = Value
        End Set
    End Property
    Public Property SpecialID() As String
        Get
            SpecialID = sSpecialID
        End Get
        Set(ByVal value As String)
            sSpecialID = value
        End Set
    End Property
    ''' <summary>
    ''' Removes by 1-based position; the remaining files keep their Index values until
    ''' MATCH_ReindexCollection runs with bReIndex True.
    ''' </summary>
    Public Sub Remove(ByRef vntIndexKey As Integer)
        mCol.Remove(vntIndexKey)
    End Sub
    ''' <summary>
    ''' Sets the starting state: an empty collection, no profile, the ANONYMOUS filter, empty user
    ''' and client-group values, and commit against the database enabled.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        'creates the collection when this class is created
        mCol = New Collection
        oProfile = Nothing
        ' -1 marks both open-item counts as not yet computed.
        lMATCH_NoOfOpenItems = -1
        lMATCH_NoOfOpenItemsPriorToActivePayment = -1
        ' With ANONYMOUS as the default, navigation shows only payments with no UserID until
        ' FilterType is changed.
        sFilter = "ANONYMOUS"
        sClientGroupFilter = ""
        bClientGroupFilterIsAccount = False
        sUserIDInPayment = ""
        sMyUserID = ""
        sMATCH_LastValidBookDate = ""
        sSpecialID = ""
        ' This is the value every BabelFile.SaveData call receives; nothing in this class sets it
        ' to False.
        bUseCommitAgainstBBDB = True

    End Sub
    ''' <summary>
    ''' Runs Class_Initialize_Renamed so that mCol exists before any Add, Count or For Each; without
    ''' it those calls would meet Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Calls CheckAccountNo with a fixed literal account, an empty second argument and the current
    ''' profile, then drops the collection and the profile.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        Dim sOldAccountNo As String
        Dim iCompanyNo As Integer
        Dim iReturnValue As Short
        'destroys collection when this class is terminated
        sOldAccountNo = "@XYZ"

        iReturnValue = CheckAccountNo(sOldAccountNo, "", oProfile, False)
        mCol = Nothing
        oProfile = Nothing


    End Sub

    ''' <summary>
    ''' Closes and disposes the shared connection and sets it to Nothing, so the next database
    ''' method opens a fresh one through ConnectToBBDatabse; a second call finds Nothing and does
    ''' nothing.
    ''' </summary>
    Public Sub CloseConnection()
        ' XNET 07.03.2012
        ' Close the OLEconnection at end of use of Batch class for now
        If myBBDB_AccessConnection IsNot Nothing Then
            If myBBDB_AccessConnection.State <> ConnectionState.Closed Then
                myBBDB_AccessConnection.Close()
            End If
            myBBDB_AccessConnection.Dispose()
            myBBDB_AccessConnection = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Assigns oProfile to every BabelFile, Batch, Payment and Invoice in the collection, four
    ''' levels deep; a Nothing profile is assigned down the tree as Nothing.
    ''' </summary>
    Public Function SetProfileInUndelyingCollections() As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim IsOK As Boolean

        ' Fix 08.04.2020 for differences between spesific Readers and MatchCollection, it should really be the same 
        For Each oBabelFile In mCol
            oBabelFile.VB_Profile = oProfile

            For Each oBatch In oBabelFile.Batches
                oBatch.VB_Profile = oProfile

                For Each oPayment In oBatch.Payments
                    oPayment.VB_Profile = oProfile

                    For Each oInvoice In oPayment.Invoices
                        oInvoice.VB_Profile = oProfile
                    Next oInvoice
                Next oPayment
            Next oBatch
        Next oBabelFile
    End Function
    ''' <summary>
    ''' Copies each file's Cargo down the tree, every level taking it from its parent, so batches,
    ''' payments and invoices all end up with the file's Cargo. Files whose Cargo is Nothing are
    ''' skipped, and their children keep whatever Cargo they had.
    ''' </summary>
    Public Function SetCargoInUndelyingCollections() As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim IsOK As Boolean

        ' 31.03.2020 NEED TO HANDLE WHEN BATCHNIVAU DON'T SENDS CARGO
        ' Added same way for MATCH_RETRIEVEDATA
        For Each oBabelFile In mCol
            If Not oBabelFile.Cargo Is Nothing Then

                For Each oBatch In oBabelFile.Batches
                    oBatch.Cargo = oBabelFile.Cargo

                    For Each oPayment In oBatch.Payments
                        oPayment.Cargo = oBatch.Cargo

                        For Each oInvoice In oPayment.Invoices
                            oInvoice.Cargo = oPayment.Cargo
                        Next oInvoice
                    Next oPayment
                Next oBatch
            End If
        Next oBabelFile
    End Function

    ''' <summary>
    ''' Opens a new shared connection from FindBBConnectionString(True) and records through
    ''' BB_UseSQLServer whether the SQL Server dialect applies; every query built afterwards depends
    ''' on that flag.
    ''' </summary>
    Private Sub ConnectToBBDatabse()
        Dim sSQL As String = ""
        Dim sConnectionString As String = ""

        ' A failure to open throws into the calling method, which handles it through its own error
        ' handling.
        sConnectionString = FindBBConnectionString(True)
        myBBDB_AccessConnection = New System.Data.OleDb.OleDbConnection(sConnectionString)

        myBBDB_AccessConnection.Open()
        bSQLServer = BB_UseSQLServer() 'XNET 24.02.2014

    End Sub
    ''' <summary>
    ''' Replaces the collection with a new empty one; the database is not touched.
    ''' </summary>
    Public Function MATCH_EmptyCollections()
        mCol = Nothing
        mCol = New Collection

    End Function

    ''' <summary>
    ''' Writes the collection to the database in one transaction on the shared connection, calling
    ''' BabelFile.SaveData for each file with the shared command, the database file number to use
    ''' and the flags. With bAddToExistingPayments numbering continues after the company's highest
    ''' BabelFile_ID, otherwise it starts at 1. Because each saving call overwrites bBabelOK, the
    ''' result is that of the last file saved, or True when none was. Errors end in MATCH_ErrorText
    ''' and a False result, with the transaction rolled back.
    ''' </summary>
    Public Function MATCH_SaveData(ByRef bMatchedItemsOnly As Boolean, ByRef bSaveOnlyThisPayment As Boolean, ByRef bAddToExistingPayments As Boolean _
    , Optional ByRef bSaveOnlyNameAndAddress As Boolean = False, Optional ByRef sSpecial As String = "" _
    , Optional ByRef bUseProfile As Boolean = False, Optional ByVal bOnlyReporting As Boolean = False) As Boolean
        Dim oBatch As Batch
        Dim i As Integer
        Dim iMaxBabelFile_ID As Integer
        Dim sDebugText As String
        Dim sSQL As String
        Dim iBabelFileIndex As Integer
        Dim bBabelOK As Boolean
        Dim oBabelFile As BabelFile
        Dim bAccountOK As Boolean
        Dim bOCR As Boolean
        Dim bAutogiro As Boolean
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oReader As OleDbDataReader = Nothing
        Dim oTransaction As OleDbTransaction = Nothing
        Dim iReturnValue As Boolean

        ' Any run-time error from here on jumps to ErrorSaveData, including one raised inside
        ' BabelFile.SaveData.
        On Error GoTo ErrorSaveData

        ' XNET 02.11.2018 - Quickfix for Ã¥ feilsÃ¸ke smÃ¥ ting
        If Format(Now(), "yyyyMMdd") = "20191030" Then
            If bMatchedItemsOnly Then
                sDebugText = sDebugText & "bMatchedItemsOnly = True" & vbCrLf
            Else
                sDebugText = sDebugText & "bMatchedItemsOnly = Flase" & vbCrLf
            End If
            If bSaveOnlyThisPayment Then
                sDebugText = sDebugText & "bSaveOnlyThisPayment = True" & vbCrLf
            Else
                sDebugText = sDebugText & "bSaveOnlyThisPayment = Flase" & vbCrLf
            End If
            If bAddToExistingPayments Then
                sDebugText = sDebugText & "bAddToExistingPayments = True" & vbCrLf
            Else
                sDebugText = sDebugText & "bAddToExistingPayments = Flase" & vbCrLf
            End If

            ' Shows the three flags and the stack trace, but only on the single calendar day fixed
            ' in the enclosing date test; on any other day the block has no effect.
            MsgBox("Kommet til rutinen MATCH_SaveData" & vbCrLf & sDebugText & Environment.StackTrace)
        End If

        ' Without a profile, the bAddToExistingPayments query below cannot read Company_ID and the
        ' call ends in the error handler.
        If bUseProfile And oProfile Is Nothing Then
            ' when called from autoMatch, profile is not set
            oProfile = New Profile
            iReturnValue = oProfile.Load(1)
        End If

        'retrieve all data
        If myBBDB_AccessConnection Is Nothing Then
            ConnectToBBDatabse()
        Else
            If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                ConnectToBBDatabse()
            End If
        End If

        ' Get a BabelFiles_ID for this paymentRecord
        ' Find largest BabelFile_ID
        If bAddToExistingPayments Then
            ' The descending order puts the company's highest BabelFile_ID first, and only that
            ' first row is read.
            sSQL = "SELECT BabelFile_ID FROM BabelFile Where Company_ID = " & Trim(Str(oProfile.Company_ID))
            sSQL = sSQL & " ORDER BY BabelFile_ID DESC"
            oMyCommand = myBBDB_AccessConnection.CreateCommand
            oMyCommand.CommandType = CommandType.Text
            oMyCommand.Connection = myBBDB_AccessConnection
            oMyCommand.CommandText = sSQL
            oReader = oMyCommand.ExecuteReader

            ' With no rows for the company numbering starts from 0. Example: a highest id of 57
            ' makes the next saved file 58 and the one after it 59.
            If oReader.HasRows Then
                oReader.Read()
                iMaxBabelFile_ID = oReader.GetInt32(0)
            Else
                iMaxBabelFile_ID = 0
            End If
            oReader.Close()
            ' Use existing BF_ID already in use
            iBabelFileIndex = iMaxBabelFile_ID
            ' bAccountOK is False when appending and True for a fresh save, and is passed
            ' unchanged to each BabelFile.SaveData call.
            bAccountOK = False
        Else
            ' A fresh save starts from 0, so the first saved file gets number 1.
            iBabelFileIndex = 0
            bAccountOK = True
        End If


        ' Starts as True so that a collection in which no file is saved returns True.
        bBabelOK = True
        oMyCommand = myBBDB_AccessConnection.CreateCommand
        oMyCommand.Connection = myBBDB_AccessConnection
        oMyCommand.CommandType = CommandType.Text
        ' One transaction covers every file: nothing is committed until after the loop, and an
        ' error anywhere rolls back all of them.
        oTransaction = myBBDB_AccessConnection.BeginTransaction
        oMyCommand.Transaction = oTransaction


        ' For each file, bOCR decides whether it is saved at all: True means save.
        For Each oBabelFile In mCol
            If oBabelFile.Batches.Count > 0 Then
                ' saving should be done when a formatted export exists
                If bMATCH_MatchOCR Then
                    bOCR = True
                Else
                    bOCR = False
                    ' Without bMATCH_MatchOCR, a file is saved once any batch's first payment has
                    ' a pay code that is not OCR, not 180 and not autogiro; only the first payment
                    ' of each batch is inspected. Example: batches whose first pay codes are OCR
                    ' and autogiro leave bOCR False and the file unsaved, while an OCR batch
                    ' followed by a batch starting with another pay code sets it True.
                    For Each oBatch In oBabelFile.Batches
                        ' 11.04.2019 added test for autogiro
                        If oBatch.Payments.Count > 0 Then
                            ' XNET 12.10.2023 Aded because of FDK-BBS payments
                            If vb_Utils.IsOCR(oBatch.Payments.Item(1).PayCode) Or oBatch.Payments.Item(1).PayCode = "180" Or vb_Utils.IsAutogiro(oBatch.Payments.Item(1).PayCode) Then
                                bOCR = False
                            Else
                                bOCR = True
                                ' Exit For keeps the True from being overwritten by a later OCR or
                                ' empty batch.
                                Exit For
                            End If
                        Else
                            ' An empty batch sets False, but a later batch can still set True.
                            bOCR = False
                        End If
                    Next
                End If
            Else
                ' Do not save if bAddtoexisting payments, and no payments
                bOCR = False
            End If

            If Not oBatch Is Nothing Then
                oBatch = Nothing
            End If


            If oBabelFile.Index > iMaxBabelFile_ID Then
                iMaxBabelFile_ID = CInt(oBabelFile.Index)
            End If


            If bOCR Then
                ' The running number grows only for files that are saved, so skipped files leave
                ' no gap in the numbering.
                iBabelFileIndex = iBabelFileIndex + 1
                ' The special code in this branch uses the running number just like the default
                ' path below.
                If sSpecial = "NFR" Then
                    bBabelOK = oBabelFile.SaveData(bSQLServer, myBBDB_AccessConnection, oMyCommand, bMatchedItemsOnly, iBabelFileIndex, bSaveOnlyThisPayment, bMATCH_MatchOCR, bAccountOK, bSaveOnlyNameAndAddress, bUseCommitAgainstBBDB, bOnlyReporting)
                ElseIf sSpecial = "GARTEVO" Or sSpecial = "ODIN" Then
                    bBabelOK = oBabelFile.SaveData(bSQLServer, myBBDB_AccessConnection, oMyCommand, bMatchedItemsOnly, CInt(oBabelFile.Index), bSaveOnlyThisPayment, bMATCH_MatchOCR, bAccountOK, bSaveOnlyNameAndAddress, bUseCommitAgainstBBDB, bOnlyReporting)

                Else
                    If bOnlyReporting Then
                        ' Report-only saves add 11000000 to the running number, so 3 becomes
                        ' 11000003; that places them outside every Babelfile_ID < 11000000
                        ' condition in the retrieve, count and navigation queries.
                        bBabelOK = oBabelFile.SaveData(bSQLServer, myBBDB_AccessConnection, oMyCommand, bMatchedItemsOnly, iBabelFileIndex + 11000000, bSaveOnlyThisPayment, bMATCH_MatchOCR, bAccountOK, bSaveOnlyNameAndAddress, bUseCommitAgainstBBDB, bOnlyReporting)
                    Else
                        bBabelOK = oBabelFile.SaveData(bSQLServer, myBBDB_AccessConnection, oMyCommand, bMatchedItemsOnly, iBabelFileIndex, bSaveOnlyThisPayment, bMATCH_MatchOCR, bAccountOK, bSaveOnlyNameAndAddress, bUseCommitAgainstBBDB, bOnlyReporting)
                    End If
                End If
            End If
            ' For files carrying the Special value tested here, a failed save is turned into
            ' success when the first batch has no payments, so an empty file of that kind does not
            ' make the result False.
            If oBabelFile.Special = "EVRITOR_KLARNA" Then
                If Not bBabelOK Then
                    If oBabelFile.Batches(1).Payments.Count = 0 Then
                        bBabelOK = True
                    End If
                End If
            End If
        Next 'oBabelFile
        ' Commits all files at once; the cleanup below then closes the reader and disposes the
        ' command and transaction.
        oTransaction.Commit()

        If oReader IsNot Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If
        If oMyCommand IsNot Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If oTransaction IsNot Nothing Then
            oTransaction.Dispose()
            oTransaction = Nothing
        End If

        ' Returns before the error label; execution would otherwise run on into ErrorSaveData.
        Return bBabelOK
' Builds text 14001 around 14009, then the location (Err.Source for error 999, otherwise
' BabelFiles), then the description. The transaction is disposed without Commit, so everything
' this call wrote is rolled back.
ErrorSaveData:
        sMATCH_ErrorText = LRS(14001, LRS(14009)) & vbCrLf & vbCrLf
        If Err.Number = 999 Then
            sMATCH_ErrorText = sMATCH_ErrorText & LRS(14002) & " " & Err.Source & vbCrLf
        Else
            sMATCH_ErrorText = sMATCH_ErrorText & LRS(14002) & " BabelFiles" & vbCrLf
        End If
        sMATCH_ErrorText = sMATCH_ErrorText & LRS(14003) & " " & Err.Description

        If oReader IsNot Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If
        If oMyCommand IsNot Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If oTransaction IsNot Nothing Then
            oTransaction.Dispose()
            oTransaction = Nothing
        End If
        MATCH_SaveData = False

    End Function
    ''' <summary>
    ''' Rebuilds the collection from the database for one company. With iBabelFile_ID 0 every file
    ''' below 11000000 is read (optionally only non-exported ones) and BabelFile.RetrieveData fills
    ''' each file with the open-only or matched-only filters; with a file id, batch and payment ids
    ''' are passed on to narrow what RetrieveData loads, which is how the navigation methods use it.
    ''' The result is that of the last file read, and any exception is rethrown wrapped in localized
    ''' text with its inner exception kept.
    ''' </summary>
    Public Function MATCH_RetrieveData(ByRef bOpenItemsOnly As Boolean, ByRef iCompanyNo As Short, ByRef bMatchedItemsOnly As Boolean _
        , ByRef bJustNonExportedPayments As Boolean, Optional ByRef bUseProfile As Boolean = False, Optional ByRef iBabelFile_ID As Integer = Nothing _
        , Optional ByRef iBatch_ID As Integer = Nothing, Optional ByRef iPayment_ID As Integer = Nothing) As Boolean
        Dim iNoOfArrayMembers As Short
        Dim sCONaccountNo As String
        Dim i As Short
        Dim oBabelFile As BabelFile
        Dim sSQL As String
        Dim bBabelOK As Boolean
        Dim sSpecial As String
        Dim bShowMatchFields As Boolean
        Dim iReturnValue As Short
        Dim bDummy As Boolean
        Dim oReader As OleDbDataReader = Nothing
        Dim oMyCommand As OleDbCommand = Nothing
        Dim lCount As Long
        ' XNET 15.01..2011 added next
        Dim sOldCONaccountNo As String, sAccount As String
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oClient As Client

        Dim sTmp As String
        Try

            'retrieve all data
            If myBBDB_AccessConnection Is Nothing Then
                ConnectToBBDatabse()
            Else
                If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                    ConnectToBBDatabse()
                End If
            End If


            ' The old collection is dropped before reading, so a failed retrieve leaves an empty
            ' or partly filled collection rather than the previous contents.
            mCol = Nothing
            mCol = New Collection

            sSQL = "SELECT BabelFile_ID, FilenameIn, File_id, IDENT_Sender, IDENT_Receiver, MON_TransferredAmount, MON_InvoiceAmount, "
            sSQL = sSQL & "AmountSetTransferred, AmountSetInvoice, No_Of_Transactions, No_Of_Records, DATE_Production, ImportFormat, "
            sSQL = sSQL & "RejectsExists, FilenameInNo, FileFromBank, Version, EDI_Format, EDI_MessageNo, FileSetup_ID, XLanguage, "
            sSQL = sSQL & "ERPSystem, Bank, StatusCode, Special"

            ' The query uses the column list from GetSelectPartInBabelfile; the company condition
            ' is always added and the file condition only for a positive id.
            sTmp = GetSelectPartInBabelfile() & " FROM Babelfile WHERE Company_ID = " & iCompanyNo.ToString
            If iBabelFile_ID > 0 Then
                sTmp = sTmp & " AND Babelfile_ID = " & iBabelFile_ID.ToString
            End If
            If bJustNonExportedPayments Then
                sTmp = sTmp & " AND Exported = False"
            End If
            ' Files numbered from 11000000 up are the report-only saves of MATCH_SaveData and are
            ' never loaded here.
            sTmp = sTmp & " AND Babelfile_ID < 11000000"
            ' For SQL Server the Access boolean literals become 0 and 1; this statement holds only
            ' fixed words and numbers, so no data value is altered by the replacement.
            If bSQLServer Then
                ' XNET 23.02.2012
                ' SQL-Server:
                sTmp = sTmp.Replace("False", "0")
                sTmp = sTmp.Replace("false", "0")
                sTmp = sTmp.Replace("True", "1")
                sTmp = sTmp.Replace("true", "1")
            End If

            oMyCommand = myBBDB_AccessConnection.CreateCommand
            oMyCommand.CommandType = CommandType.Text
            oMyCommand.CommandTimeout = 120
            oMyCommand.Connection = myBBDB_AccessConnection
            oMyCommand.CommandText = sTmp

            oReader = oMyCommand.ExecuteReader
            bBabelOK = True

            ' With no rows the collection stays empty and the method returns True.
            If oReader.HasRows Then

                Do While oReader.Read
                    ' Each header row becomes a new file through Add, so files get Index 1, 2, 3
                    ' in read order.
                    oBabelFile = Add()

                    ' Without bUseProfile the new file gets no profile from here.
                    If bUseProfile Then
                        oBabelFile.VB_Profile = oProfile
                    End If

                    ' The reader sits on this file's header row and is handed over with the shared
                    ' connection, filters and ids. A False result sets text 14004 but the loop
                    ' goes on, and a later success sets bBabelOK back to True.
                    If oBabelFile.RetrieveData(bSQLServer, oReader, myBBDB_AccessConnection, bOpenItemsOnly, bMatchedItemsOnly, iCompanyNo, iBabelFile_ID, iBatch_ID, iPayment_ID, bUseProfile, False) Then
                        bBabelOK = True
                    Else
                        bBabelOK = False
                        sMATCH_ErrorText = LRS(14004)

                    End If

                Loop
            End If
            ' Zero means every file was read, the case that gets cleanup and client linking; a
            ' specific id is the single-payment load.
            If iBabelFile_ID = 0 Then
                ' XNET 22.04.2019
                ' When idBabelFile = 0, then we are in AutoMatch and must reindex the Collection
                If bOpenItemsOnly Or bMatchedItemsOnly Then
                    ' With bReIndex False this only removes batches and files left empty by the
                    ' filters, keeping the Index values the reader gave them.
                    MATCH_ReindexCollection(False)
                End If

                ' XNET 12.08.2010
                ' UserID is only on payment level. No need to read UserID
                ' XNET 15.01.2011
                ' This will be done on batch level (67 in ImportExportmodule) but not on lower level
                ' Add XNET 15.01.2011
                ' Add no in endring mot over codenumber 15.01.2011
                ' XNET 22.04.2019, added test due to autoMatch - never two or more customers
                For Each oBabelFile In mCol
                    ' Looks up the Client only when I_Account differs from the previous payment's,
                    ' so a run of payments on one account shares one FindExistingClient call; a
                    ' Nothing result leaves those payments' VB_Client unchanged.
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If sOldCONaccountNo <> Trim(oPayment.I_Account) Then
                                sOldCONaccountNo = Trim(oPayment.I_Account)

                                ' Add no to Over code 15.01.2011
                                oClient = FindExistingClient(oProfile, oBabelFile.VB_FileSetupID, sOldCONaccountNo)
                            End If
                            If Not oClient Is Nothing Then
                                oPayment.VB_Client = oClient
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            Else
                ' should only be 1
                If mCol.Count > 0 Then
                    ' The single-payment load copies the payment's UserID into sUserIDInPayment,
                    ' so the property reads back the loaded payment's user without a query. A file
                    ' with no batch or payment raises here, and the error is rethrown.
                    sUserIDInPayment = mCol.Item(1).Batches.Item(1).Payments.Item(1).UserID
                End If

            End If
        Catch ex As Exception
            ' The new exception puts texts 14001/14010 and 14003 before the message, appends the
            ' inner exception's text, and keeps it as InnerException.
            Throw New Exception(LRS(14001, LRS(14010)) & vbCrLf & vbCrLf & LRS(14003) & vbCrLf & ex.Message & vbCrLf & If(ex.InnerException Is Nothing, "", ex.InnerException.ToString), ex.InnerException)
        Finally
            'Overholdes alltid begge, selvom retrieve feiler
            If oReader IsNot Nothing Then
                If Not oReader.IsClosed Then
                    oReader.Close()
                End If
                oReader = Nothing
            End If
            If oMyCommand IsNot Nothing Then
                oMyCommand.Dispose()
                oMyCommand = Nothing
            End If
        End Try
        Return bBabelOK
    End Function
    ''' <summary>
    ''' Loads every payment of the company with StatusCode -1, the status that the navigation and
    ''' count queries exclude. Payments are grouped into files by BabelFile_ID, a second reader
    ''' holds each file's header row, and BabelFile.RetrieveData runs once for each new Batch_ID.
    ''' Loads profile 1 when none is set, links payments to clients like MATCH_RetrieveData, and
    ''' reports errors through MATCH_ErrorText with a False result.
    ''' </summary>
    Public Function MATCH_RetrieveOmittedData(ByRef iCompanyNo As Short) As Boolean
        Dim iNoOfArrayMembers As Short
        Dim lOldPayment_ID As Integer
        Dim lOldBabelFile_ID As Integer
        Dim sCONaccountNo As String
        Dim i As Short
        Dim oBabelFile As BabelFile
        Dim oMyBabelFile As BabelFile
        Dim sSQL As String
        Dim bBabelOK As Boolean
        Dim bSheetOK As Boolean
        Dim bEmpty As Boolean
        Dim sRecordType As String
        Dim sFileName As String
        Dim bShowMatchFields As Boolean
        Dim iReturnValue As Boolean
        Dim sSpecial As String
        Dim oReader As OleDbDataReader = Nothing
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oReader2 As OleDbDataReader = Nothing
        Dim oMyCommand2 As OleDbCommand = Nothing
        Dim bDummy As Boolean
        ' XNET 15.01.2011
        ' add next
        Dim sOldCONaccountNo As String, sAccount As String
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oClient As Client

        On Error GoTo ErrorretrieveData

        'retrieve all data
        If myBBDB_AccessConnection Is Nothing Then
            ConnectToBBDatabse()
        Else
            If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                ConnectToBBDatabse()
            End If
        End If

        'retrieve all data
        If oProfile Is Nothing Then
            oProfile = New Profile
            iReturnValue = oProfile.Load(1)
        End If

        ' The collection is rebuilt from scratch, dropping whatever was loaded before.
        mCol = Nothing
        mCol = New Collection

        ' create collections like Payment, Appendix objects
        sSQL = "Select BabelFile_ID, Batch_ID, Payment_ID from Payment WHERE Company_ID = " & Trim(Str(iCompanyNo)) & _
            " AND StatusCode = '-1' AND Babelfile_ID < 11000000"
        oMyCommand = myBBDB_AccessConnection.CreateCommand
        oMyCommand.CommandType = CommandType.Text
        oMyCommand.Connection = myBBDB_AccessConnection
        oMyCommand.CommandText = sSQL

        oReader = oMyCommand.ExecuteReader

        ' Starting both trackers at -1 makes the first row count as a new file and a new batch, as
        ' long as no id is -1.
        lOldBabelFile_ID = -1
        lOldPayment_ID = -1

        If oReader.HasRows Then
            Do While oReader.Read
                ' Grouping compares each row only with the previous one and the query has no ORDER
                ' BY, so rows of one file and one batch must arrive next to each other; every
                ' change of BabelFile_ID adds a new file object.
                If lOldBabelFile_ID <> oReader.GetInt32(0) Then
                    ' first payment in a babelfile
                    If oReader2 IsNot Nothing AndAlso Not oReader2.IsClosed Then
                        ' The previous file's header reader is closed before the next one is
                        ' opened on the same connection.
                        oReader2.Close()
                    End If
                    ' The id string passed as key is replaced inside Add by the count-based key,
                    ' so this file is keyed by its position like any other.
                    oBabelFile = Add(oReader.GetInt32(0).ToString)
                    lOldBabelFile_ID = oReader.GetInt32(0)
                    ' Resetting the batch tracker makes the first row of a new file also start a
                    ' new batch, even when its Batch_ID equals the last batch of the previous
                    ' file.
                    lOldPayment_ID = -1
                    oBabelFile.VB_Profile = oProfile

                    ' Header query for just this file, built on the shared column list.
                    sSQL = GetSelectPartInBabelfile() _
                    & " from Babelfile WHERE Company_ID = " & iCompanyNo.ToString _
                    & " AND BabelFile_ID = " & oReader.GetInt32(0).ToString

                    oMyCommand2 = myBBDB_AccessConnection.CreateCommand
                    oMyCommand2.CommandType = CommandType.Text
                    oMyCommand2.Connection = myBBDB_AccessConnection
                    oMyCommand2.CommandText = sSQL
                    oReader2 = oMyCommand2.ExecuteReader
                End If
                ' Column 1 of the row is Batch_ID, so this branch runs once for each new batch
                ' within the current file.
                If lOldPayment_ID <> oReader.GetInt32(1) Then
                    ' first payment in that batch
                    lOldPayment_ID = oReader.GetInt32(1)

                    ' Each batch is read through the file's header reader with the file and batch
                    ' ids, payment id 0 and both trailing flags True; bBabelOK keeps the result of
                    ' the last batch read.
                    If oBabelFile.RetrieveData(bSQLServer, oReader2, myBBDB_AccessConnection, False, False, iCompanyNo, oReader.GetInt32(0), oReader.GetInt32(1), 0, True, True) Then
                        bBabelOK = True
                    Else
                        bBabelOK = False

                    End If

                End If
            Loop

        Else
            ' No omitted payments: text 14013 is set, and the method returns False because
            ' bBabelOK was never set True.
            sMATCH_ErrorText = LRS(14013)

        End If

        ' XNET 15.01.2011
        ' Add no in endring mot over codenumber 15.01.2011
        For Each oBabelFile In mCol
            ' Client linking as in MATCH_RetrieveData: one FindExistingClient call for each run of
            ' payments with the same I_Account.
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If sOldCONaccountNo <> Trim(oPayment.I_Account) Then
                        sOldCONaccountNo = Trim(oPayment.I_Account)

                        ' Add no to Over code 15.01.2011
                        oClient = FindExistingClient(oProfile, oBabelFile.VB_FileSetupID, sOldCONaccountNo)
                    End If
                    If Not oClient Is Nothing Then
                        oPayment.VB_Client = oClient
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        If Not oReader Is Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If
        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If Not oReader2 Is Nothing Then
            If Not oReader2.IsClosed Then
                oReader2.Close()
            End If
            oReader2 = Nothing
        End If
        If Not oMyCommand2 Is Nothing Then
            oMyCommand2.Dispose()
            oMyCommand2 = Nothing
        End If
        Return bBabelOK

' Closes both readers and commands, then builds text 14001/14010 with the location (Err.Source for
' error 999) and the description; the function value stays at its default False.
ErrorretrieveData:
        If Not oReader Is Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If
        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If Not oReader2 Is Nothing Then
            If Not oReader2.IsClosed Then
                oReader2.Close()
            End If
            oReader2 = Nothing
        End If
        If Not oMyCommand2 Is Nothing Then
            oMyCommand2.Dispose()
            oMyCommand2 = Nothing
        End If

        sMATCH_ErrorText = LRS(14001, LRS(14010)) & vbCrLf & vbCrLf
        If Err.Number = 999 Then
            sMATCH_ErrorText = sMATCH_ErrorText & LRS(14002) & Err.Source & vbCrLf
        Else
            sMATCH_ErrorText = sMATCH_ErrorText & LRS(14002) & "BabelFiles" & vbCrLf
        End If
        sMATCH_ErrorText = sMATCH_ErrorText & LRS(14003) & Err.Description
    End Function

    Public Function MATCH_DeleteOmittedData(ByRef iCompanyNo As Short) As Boolean
    End Function
    Public Function FI_RetrieveData(ByRef iCompanyNo As Short) As Boolean

        MsgBox("The function FI_RetrieveData is not yet converted to vb.net" & vbCrLf & vbCrLf & _
               "Please contact ZenlaFen AS", MsgBoxStyle.Critical, "Function not available")
        Exit Function
    End Function
    Public Function FI_FastRetrieve(ByRef iCompanyNo As Short, ByRef sAccountNo As String, ByRef lFromAmount As Integer, ByRef lToAmount As Integer, ByRef sFromDate As String, ByRef sToDate As String, ByRef sFromPayDate As String, ByRef sToPayDate As String, ByRef sPayCode As String) As Boolean

        MsgBox("The function FI_FastRetrieve is not yet converted to vb.net" & vbCrLf & vbCrLf & _
               "Please contact ZenlaFen AS", MsgBoxStyle.Critical, "Function not available")
        Exit Function

    End Function
    ''' <summary>
    ''' Removes batches with no payments, then files with no batches, so a file whose every batch
    ''' was empty goes too. With bReIndex True it then renumbers the Index of files, batches and
    ''' payments as 1, 2, 3 in collection order. Returns True, or False with MATCH_ErrorText set
    ''' when an error occurs.
    ''' </summary>
    Public Function MATCH_ReindexCollection(Optional ByVal bReIndex As Boolean = True) As Boolean
        Dim iBatchCounter As Integer
        Dim iBabelfileCounter As Integer
        Dim iCurrentBatchIndex As Integer
        Dim iCurrentPaymentIndex As Integer
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment


        ' first delete batches/payments with no payments
        ' then empty BabelFiles
        ' may happen when all payments in a batch have been deleted, but the batch object is still there
        On Error GoTo ErrorReindexCollection

        ' Both loops run from the end towards 1 so that a removal does not shift the positions
        ' still to be visited. Example: with batches 1, 2 and 3 where batch 2 is empty, the loop
        ' visits 3, removes 2, then visits 1, which is still at position 1.
        For iBabelfileCounter = mCol.Count To 1 Step -1
            oBabelFile = mCol.Item(iBabelfileCounter)
            For iBatchCounter = oBabelFile.Batches.Count To 1 Step -1
                oBatch = oBabelFile.Batches.Item(iBatchCounter)
                If oBatch.Payments.Count = 0 Then
                    oBabelFile.Batches.Remove(iBatchCounter)
                End If
            Next iBatchCounter
            If oBabelFile.Batches.Count = 0 Then
                ' A file is checked only after its empty batches are gone, which is what lets a
                ' file whose every batch was empty be removed here.
                mCol.Remove(iBabelfileCounter)
            End If
        Next iBabelfileCounter
        ' Renumbering example: the files left at positions 1 and 2 get Index 1 and 2; inside each,
        ' batches restart at 1, and inside each batch payments restart at 1, whatever Index values
        ' they had before.
        If bReIndex Then
            iBabelfileCounter = 0
            For Each oBabelFile In mCol
                iBabelfileCounter = iBabelfileCounter + 1
                iBatchCounter = 0
                oBabelFile.Index = iBabelfileCounter
                For Each oBatch In oBabelFile.Batches
                    iBatchCounter = iBatchCounter + 1
                    iCurrentPaymentIndex = 0
                    oBatch.Index = iBatchCounter
                    For Each oPayment In oBatch.Payments
                        iCurrentPaymentIndex = iCurrentPaymentIndex + 1
                        oPayment.Index = iCurrentPaymentIndex
                    Next oPayment
                Next oBatch
            Next oBabelFile
        End If
        Return True
ErrorReindexCollection:

        ' Error path: False with texts 14001/14010 and 14003 plus the description; items removed
        ' before the error stay removed.
        MATCH_ReindexCollection = False

        sMATCH_ErrorText = LRS(14001, LRS(14010)) & vbCrLf & vbCrLf
        sMATCH_ErrorText = sMATCH_ErrorText & LRS(14003) & Err.Description
    End Function
    ''' <summary>
    ''' Loads the first payment to show for matching: builds a query from the open-item, FilterType,
    ''' marked-payment, company and client-group conditions, takes its first row and reloads the
    ''' collection through MATCH_RetrieveData for that file, batch and payment. With bFromLastImport
    ''' rows are ordered by the files' ExportDate newest first and then by PaymentCounter, otherwise
    ''' by PaymentCounter alone. Returns False with text 14005 when nothing qualifies.
    ''' </summary>
    Public Function MATCH_FirstPayment(ByRef bFromLastImport As Boolean, Optional ByRef bOpenItemsOnly As Boolean = True, Optional ByRef bShowMarkedPayments As Boolean = True) As Boolean

        '06.08.2012 lagt til bShowMarkedPayments og bFromLastImport som parametre
        Dim sSQL As String
        Dim bReturnValue As Boolean, bDummy As Boolean
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oReader As OleDbDataReader = Nothing
        Dim iReturnValue As Boolean

        MATCH_FirstPayment = False

        On Error GoTo ErrorMATCH_FirstPayment

        ' Company_ID is needed by every query below, hence profile 1 is loaded when none is set.
        If oProfile Is Nothing Then
            'retrieve all data
            oProfile = New Profile
            iReturnValue = oProfile.Load(1)
        End If

        If myBBDB_AccessConnection Is Nothing Then
            ConnectToBBDatabse()
        Else
            If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                ConnectToBBDatabse()
            End If
        End If

        ' Emptied before the query, so a False result leaves no payment loaded; MATCH_NextPayment
        ' and MATCH_PreviousPayment then report text 14007.
        mCol = Nothing
        mCol = New Collection

        If bFromLastImport Then
            ' ExportDate lives in the BabelFile table, which is why this branch joins BabelFile to
            ' Payment.
            sSQL = "SELECT P.Babelfile_ID, P.Batch_ID, P.Payment_ID, P.PaymentCounter, B.ExportDate FROM BabelFile B, Payment P"
            ' A client-group filter that is not an account number needs the Client table in the
            ' FROM list; an account filter is a plain column test and needs no join.
            If Not EmptyString(sClientGroupFilter) Then
                If Not bClientGroupFilterIsAccount Then
                    sSQL = sSQL & ", Client C "
                End If
            End If
            sSQL = sSQL & " WHERE "
            ' Open items only means MATCH_Matched below 3, that is every state except Matched.
            If bOpenItemsOnly Then
                sSQL = sSQL & "MATCH_Matched < 3 AND "
            Else
            End If
            ' Under Option Compare Text these cases match whatever the case of sFilter; an unknown
            ' or empty filter goes to SpecialFilter, which adds a condition only for the VALUTA-
            ' form.
            Select Case sFilter

                ' 25.04.2016 while I use Galdavo for development, I need to show all payments. Therefore -
                ' only for visma, no filtering!
                Case "ALL"

                ' ANONYMOUS keeps payments whose UserID is NULL or has length 0; on Access the
                ' value is trimmed first, on SQL Server len is applied to it directly.
                Case "ANONYMOUS"
                    If bSQLServer Then
                        sSQL = sSQL & "(len(P.UserID) = 0 OR P.UserID IS NULL) AND "
                    Else
                        sSQL = sSQL & "(len(trim(P.UserID)) = 0 OR P.UserID IS NULL) AND "
                    End If
                ' MINE keeps payments whose UserID equals MyUserID, quoted through SQLQuote.
                Case "MINE"
                    sSQL = sSQL & "P.UserID = '" & SQLQuote(sMyUserID) & "' AND "
                ' PROPOSED keeps payments with MATCH_Matched 1, which is ProposedMatched in
                ' MatchStatus.
                Case "PROPOSED"
                    sSQL = sSQL & "Match_Matched = 1 AND "

                Case Else
                    ' Will return BBNET or VALUTA according to filter set in PelnoVik

                    sSQL = SpecialFilter(sSQL)

            End Select
            ' Every navigation query excludes StatusCode -1, the omitted payments that only
            ' MATCH_RetrieveOmittedData reads.
            sSQL = sSQL & "P.StatusCode <> '-1' AND "
            ' Marked payments (DoNotShow set) are left out only when bShowMarkedPayments is False.
            If Not bShowMarkedPayments Then
                If bSQLServer Then
                    sSQL = sSQL & "DoNotShow = 0 AND "
                Else
                    sSQL = sSQL & "DoNotShow = False AND "
                End If

            End If
            ' BabelFile and Payment rows are paired on company and file id, and only files below
            ' 11000000 are kept.
            sSQL = sSQL & "B.Company_ID = " & Trim(Str(oProfile.Company_ID)) & " AND B.Company_ID = P.Company_ID AND B.Babelfile_ID = P.Babelfile_ID AND B.Babelfile_ID < 11000000"
            ' Account filters compare I_Account; group filters pair the payment's VB_ClientNo with
            ' Client.ClientNo in the same company and compare ClientGroup.
            If Not EmptyString(sClientGroupFilter) Then
                If bClientGroupFilterIsAccount Then
                    sSQL = sSQL & " AND I_Account = '" & SQLQuote(sClientGroupFilter) & "'"
                Else
                    sSQL = sSQL & " AND P.Company_ID = C.Company_ID AND P.VB_ClientNo = C.ClientNo "
                    sSQL = sSQL & "AND ClientGroup = '" & SQLQuote(sClientGroupFilter) & "'"
                End If
            End If
            ' Example: payments of the file with the latest ExportDate come before those of older
            ' files, and within that file the lowest PaymentCounter comes first.
            sSQL = sSQL & "  ORDER BY B.ExportDate DESC, PaymentCounter ASC"
        Else

            ' 04.08.2012-begin -----------------------------------------------------------------------------------------
            sSQL = "SELECT Babelfile_ID, Batch_ID, Payment_ID, PaymentCounter FROM Payment P"
            If Not EmptyString(sClientGroupFilter) Then
                If Not bClientGroupFilterIsAccount Then
                    sSQL = sSQL & ", Client C "
                End If
            End If
            sSQL = sSQL & " WHERE "
            If bOpenItemsOnly Then
                sSQL = sSQL & "MATCH_Matched < 3 AND "
            Else
            End If

            Select Case sFilter

                ' 25.04.2016 while I use Galdavo for development, I need to show all payments. Therefore -
                ' only for visma, no filtering!
                Case "ALL"

                Case "ANONYMOUS"
                    If bSQLServer Then
                        sSQL = sSQL & "(len(UserID) = 0 OR UserID IS NULL) AND "
                    Else
                        sSQL = sSQL & "(len(trim(UserID)) = 0 OR UserID IS NULL) AND "
                    End If
                Case "MINE"
                    sSQL = sSQL & "UserID = '" & SQLQuote(sMyUserID) & "' AND "
                Case "PROPOSED"
                    sSQL = sSQL & "Match_Matched = 1 AND "

                Case Else
                    ' Will return BBNET or VALUTA according to filter set in PelnoVik

                    sSQL = SpecialFilter(sSQL)

            End Select
            sSQL = sSQL & "StatusCode <> '-1' AND "
            If Not bShowMarkedPayments Then
                If bSQLServer Then
                    sSQL = sSQL & "DoNotShow = 0 AND "
                Else
                    sSQL = sSQL & "DoNotShow = False AND "
                End If
            End If
            sSQL = sSQL & "P.Company_ID = " & Trim(Str(oProfile.Company_ID)) & " AND Babelfile_ID < 11000000"
            If Not EmptyString(sClientGroupFilter) Then
                If bClientGroupFilterIsAccount Then
                    sSQL = sSQL & " AND I_Account = '" & SQLQuote(sClientGroupFilter) & "'"
                Else
                    sSQL = sSQL & " AND P.Company_ID = C.Company_ID AND P.VB_ClientNo = C.ClientNo "
                    sSQL = sSQL & "AND ClientGroup = '" & SQLQuote(sClientGroupFilter) & "'"
                End If
            End If
            ' Without bFromLastImport the first row is simply the lowest PaymentCounter that
            ' passes the filters.
            sSQL = sSQL & "  ORDER BY PaymentCounter ASC"
            '   04.08.2012-end -----------------------------------------------------------------------------------------
        End If

        oMyCommand = myBBDB_AccessConnection.CreateCommand
        oMyCommand.CommandType = CommandType.Text
        oMyCommand.Connection = myBBDB_AccessConnection

        ' The boolean literals become 0 and 1 for SQL Server; the replacements act on the whole
        ' statement text, including the quoted filter values appended above.
        If bSQLServer Then
            ' XTend 23.02.2012
            ' SQL-Server:
            sSQL = sSQL.Replace("False", "0")
            sSQL = sSQL.Replace("false", "0")
            sSQL = sSQL.Replace("True", "1")
            sSQL = sSQL.Replace("true", "1")
        End If
        oMyCommand.CommandText = sSQL

        ' ExecuteReader only opens the cursor; nothing is loaded into the collection until
        ' MATCH_RetrieveData below.
        oReader = oMyCommand.ExecuteReader

        ' Only the first row is used; the rest of the result is discarded when the reader closes.
        If oReader.HasRows Then
            oReader.Read()

            ' The reload passes open-items-only True, bUseProfile True and a specific file id, so
            ' MATCH_RetrieveData takes its single-payment path and also fills UserIDInPayment.
            bDummy = MATCH_RetrieveData(True, oProfile.Company_ID, False, False, True, oReader.GetInt32(0), oReader.GetInt32(1), oReader.GetInt32(2))

            If bDummy Then
                bReturnValue = True
            Else
                bReturnValue = False

            End If
        Else
            sMATCH_ErrorText = LRS(14005)

            bReturnValue = False

            MATCH_FirstPayment = False
        End If

        If Not oReader Is Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If
        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        MATCH_FirstPayment = bReturnValue
        Exit Function

' Any run-time error stores just Err.Description in MATCH_ErrorText, closes the reader and command
' and returns False.
ErrorMATCH_FirstPayment:
        sMATCH_ErrorText = Err.Description

        If Not oReader Is Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If
        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If

        MATCH_FirstPayment = False

    End Function
    ''' <summary>
    ''' Appends a currency condition when sFilter starts with VALUTA-, using its last three
    ''' characters: VALUTA-EUR adds MON_InvoiceCurrency = 'EUR' AND. sMySQL is ByRef, so the
    ''' caller's string is extended in place as well as returned; other filter values come back
    ''' unchanged.
    ''' </summary>
    Private Function SpecialFilter(ByRef sMySQL As String) As String

        If Left(sFilter, 7) = "VALUTA-" Then
            sMySQL = sMySQL & "MON_InvoiceCurrency = '" & SQLQuote(Right(sFilter, 3)) & "' AND "
        End If

        SpecialFilter = sMySQL

    End Function
    Private Function SQLQuote(ByVal sValue As String) As String
        ' Doubles single quotes so that a value can be placed inside a SQL string literal
        If sValue Is Nothing Then
            Return ""
        End If
        ' Example: A'B becomes A''B, which the database reads back as A'B inside the quotes; a
        ' Nothing input gives an empty string above.
        Return sValue.Replace("'", "''")
    End Function
    ''' <summary>
    ''' Loads the payment with the highest PaymentCounter that passes the same filters as
    ''' MATCH_FirstPayment (there is no last-import ordering here) and reloads the collection
    ''' through MATCH_RetrieveData; False with text 14005 when none qualifies.
    ''' </summary>
    Public Function MATCH_LastPayment(Optional ByRef bOpenItemsOnly As Boolean = True, Optional ByRef bShowMarkedPayments As Boolean = True) As Boolean
        Dim sSQL As String
        Dim bDummy As Boolean
        Dim bMATCH_LastPayment As Boolean
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oReader As OleDbDataReader = Nothing
        Dim iReturnValue As Boolean

        bMATCH_LastPayment = False

        On Error GoTo ErrorMATCH_LastPayment

        If oProfile Is Nothing Then
            'retrieve all data
            oProfile = New Profile
            iReturnValue = oProfile.Load(1)
        End If

        If myBBDB_AccessConnection Is Nothing Then
            ConnectToBBDatabse()
        Else
            If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                ConnectToBBDatabse()
            End If
        End If

        ' Cleared before the query, so a False result leaves nothing loaded.
        mCol = Nothing
        mCol = New Collection

        sSQL = "SELECT Babelfile_ID, Batch_ID, Payment_ID, PaymentCounter FROM Payment P"
        If Not EmptyString(sClientGroupFilter) Then
            If Not bClientGroupFilterIsAccount Then
                sSQL = sSQL & ", Client C "
            End If
        End If

        sSQL = sSQL & " WHERE "
        If bOpenItemsOnly Then
            sSQL = sSQL & "MATCH_Matched < 3 AND "
        Else
        End If
        Select Case sFilter

            ' 25.04.2016 while I use Galdavo for development, I need to show all payments. Therefore -
            ' only for visma, no filtering!
            Case "ALL"

            Case "ANONYMOUS"
                If bSQLServer Then
                    sSQL = sSQL & "(len(UserID) = 0 OR UserID IS NULL) AND "
                Else
                    sSQL = sSQL & "(len(trim(UserID)) = 0 OR UserID IS NULL) AND "
                End If
            Case "MINE"
                sSQL = sSQL & "UserID = '" & SQLQuote(sMyUserID) & "' AND "
            Case "PROPOSED"
                sSQL = sSQL & "Match_Matched = 1 AND "


            Case Else
                ' Will return BBNET or VALUTA according to filter set in PelnoVik

                sSQL = SpecialFilter(sSQL)

        End Select
        sSQL = sSQL & "StatusCode <> '-1' AND "
        If Not bShowMarkedPayments Then
            If bSQLServer Then
                sSQL = sSQL & "DoNotShow = 0 AND "
            Else
                sSQL = sSQL & "DoNotShow = False AND "
            End If
        End If
        ' No True/False rewrite follows this query: its only boolean test, DoNotShow, is already
        ' written per dialect above.
        sSQL = sSQL & "P.Company_ID=" & Trim(Str(oProfile.Company_ID)) & " AND Babelfile_ID < 11000000"
        If Not EmptyString(sClientGroupFilter) Then
            If bClientGroupFilterIsAccount Then
                sSQL = sSQL & " AND I_Account = '" & SQLQuote(sClientGroupFilter) & "'"
            Else
                sSQL = sSQL & " AND P.Company_ID = C.Company_ID AND P.VB_ClientNo = C.ClientNo "
                sSQL = sSQL & "AND ClientGroup = '" & SQLQuote(sClientGroupFilter) & "'"
            End If
        End If
        ' Descending order puts the highest counter first. Example: qualifying counters 5, 9 and
        ' 12 load the payment with 12.
        sSQL = sSQL & "  ORDER BY PaymentCounter DESC"

        oMyCommand = myBBDB_AccessConnection.CreateCommand
        oMyCommand.CommandType = CommandType.Text
        oMyCommand.Connection = myBBDB_AccessConnection
        oMyCommand.CommandText = sSQL

        oReader = oMyCommand.ExecuteReader

        If oReader.HasRows Then
            oReader.Read()
            ' Same reload as MATCH_FirstPayment: a specific file, batch and payment id with open
            ' items only and the profile.
            bDummy = MATCH_RetrieveData(True, oProfile.Company_ID, False, False, True, oReader.GetInt32(0), oReader.GetInt32(1), oReader.GetInt32(2))
            If bDummy Then
                bMATCH_LastPayment = True
            Else
                bMATCH_LastPayment = False
            End If
        Else
            sMATCH_ErrorText = LRS(14005)
            bMATCH_LastPayment = False

        End If
        MATCH_LastPayment = bMATCH_LastPayment

        If Not oReader Is Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If
        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        Exit Function

ErrorMATCH_LastPayment:
        If Not oReader Is Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If
        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If

        sMATCH_ErrorText = Err.Description
        MATCH_LastPayment = False

    End Function
    ''' <summary>
    ''' Moves to the payment after the loaded one: needs exactly one file, batch and payment in the
    ''' collection, takes that payment's PaymentCounter and loads the lowest counter above it that
    ''' passes the filters. Text 14006 reports a collection of the wrong shape, text 14007 an empty
    ''' collection or no later payment. The collection is replaced only when a next payment exists,
    ''' so at the end of the list the current payment stays loaded.
    ''' </summary>
    Public Function MATCH_NextPayment(Optional ByRef bOpenItemsOnly As Boolean = True, Optional ByRef bShowMarkedPayments As Boolean = True, Optional ByRef sSpecial As String = "") As Boolean
        Dim sSQL As String
        Dim bDummy As Boolean, bMATCH_NextPayment As Boolean
        Dim iOldPayment_ID As Double, lOldPayment_ID As Double
        Dim iOldBabelFile_ID As Double
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oReader As OleDbDataReader = Nothing
        Dim iReturnValue As Boolean

        bMATCH_NextPayment = False

        On Error GoTo ErrorMATCH_NextPayment

        If oProfile Is Nothing Then
            'retrieve all data
            oProfile = New Profile
            iReturnValue = oProfile.Load(1)
        End If

        If myBBDB_AccessConnection Is Nothing Then
            ConnectToBBDatabse()
        Else
            If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                ConnectToBBDatabse()
            End If
        End If

        ' Exactly one file with one batch and one payment is the state that First, Last, Next and
        ' Previous leave behind; any other shape is refused before a query runs.
        If mCol.Count = 1 Then
            ' XNET - 03.10.2011
            If mCol.Item(1).Batches.Count = 1 Then
                If mCol.Item(1).Batches.Item(1).Payments.Count = 1 Then
                    ' The loaded payment's PaymentCounter is the cursor for the query below.
                    lOldPayment_ID = CDbl(mCol.Item(1).Batches.Item(1).Payments.Item(1).PaymentCounter)

                    iOldPayment_ID = mCol.Item(1).VB_DBBabelFileIndex
                    bMATCH_NextPayment = True
                Else
                    sMATCH_ErrorText = LRS(14006, "MATCH_NextPayment")
                    bMATCH_NextPayment = False
                End If
            Else
                ' XNET 20.12.2010
                ' Catch error when multi batches
                ' Error occured when user finished without selecting account,
                ' so that a account then are shown at start of list
                sMATCH_ErrorText = LRS(14006, "MATCH_NextPayment")
                bMATCH_NextPayment = False
            End If
        Else
            ' XNET 07.02.2011
            If mCol.Count = 0 Then
                ' Error should be about whole list missing, not next one
                bMATCH_NextPayment = False
                ' An empty collection gets the no-more-payments text rather than the wrong-shape
                ' text.
                sMATCH_ErrorText = LRS(14007, LRS(14011))
            Else
                bMATCH_NextPayment = False
                sMATCH_ErrorText = LRS(14006, "MATCH_NextPayment")
            End If
            ' XNET 07.02.2011
        End If
        ' The query runs only after the shape check passed; otherwise the method skips straight to
        ' returning False.
        If bMATCH_NextPayment Then
            sSQL = "SELECT Babelfile_ID, Batch_ID, Payment_ID, PaymentCounter, VB_ClientNo FROM Payment P"
            If Not EmptyString(sClientGroupFilter) Then
                If Not bClientGroupFilterIsAccount Then
                    sSQL = sSQL & ", Client C "
                End If
            End If
            sSQL = sSQL & " WHERE "
            If bOpenItemsOnly Then
                sSQL = sSQL & "MATCH_Matched < 3 AND "
            Else
            End If
            Select Case sFilter

                ' 25.04.2016 while I use Galdavo for development, I need to show all payments. Therefore -
                ' only for visma, no filtering!
                Case "ALL"

                Case "ANONYMOUS"
                    If bSQLServer Then
                        sSQL = sSQL & "(len(UserID) = 0 OR UserID IS NULL) AND "
                    Else
                        sSQL = sSQL & "(len(trim(UserID)) = 0 OR UserID IS NULL) AND "
                    End If
                Case "MINE"
                    sSQL = sSQL & "UserID = '" & SQLQuote(sMyUserID) & "' AND "
                Case "PROPOSED"
                    sSQL = sSQL & "Match_Matched = 1 AND "


                Case Else
                    sSQL = SpecialFilter(sSQL)
            End Select
            sSQL = sSQL & "StatusCode <> '-1' AND "
            If Not bShowMarkedPayments Then
                If bSQLServer Then
                    sSQL = sSQL & "DoNotShow = 0 AND "
                Else
                    sSQL = sSQL & "DoNotShow = False AND "
                End If
            End If
            ' Example: loaded counter 120 and qualifying counters 118, 125 and 131: the condition
            ' keeps 125 and 131, and the ascending order makes 125 the next payment.
            sSQL = sSQL & "PaymentCounter > " & lOldPayment_ID.ToString & " AND P.Company_ID = " & oProfile.Company_ID.ToString & " AND Babelfile_ID < 11000000"
            If Not EmptyString(sClientGroupFilter) Then
                If bClientGroupFilterIsAccount Then
                    sSQL = sSQL & " AND I_Account = '" & SQLQuote(sClientGroupFilter) & "'"
                Else
                    sSQL = sSQL & " AND P.Company_ID = C.Company_ID AND P.VB_ClientNo = C.ClientNo "
                    sSQL = sSQL & "AND ClientGroup = '" & SQLQuote(sClientGroupFilter) & "'"
                End If
            End If
            sSQL = sSQL & "  ORDER BY PaymentCounter ASC"

            oMyCommand = myBBDB_AccessConnection.CreateCommand
            oMyCommand.CommandType = CommandType.Text
            oMyCommand.Connection = myBBDB_AccessConnection
            oMyCommand.CommandText = sSQL
            oReader = oMyCommand.ExecuteReader
            ' The current payment is dropped only now, once a next row is known to exist.
            If oReader.HasRows Then
                ' 04.02.2009
                mCol = Nothing
                mCol = New Collection

                oReader.Read()

                bDummy = MATCH_RetrieveData(True, oProfile.Company_ID, False, False, True, oReader.GetInt32(0), oReader.GetInt32(1), oReader.GetInt32(2))
                If bDummy Then
                    bMATCH_NextPayment = True
                Else
                    bMATCH_NextPayment = False

                End If
            Else
                ' No later payment: text 14007 and False, with the current payment still loaded.
                sMATCH_ErrorText = LRS(14007, LRS(14011))
                bMATCH_NextPayment = False
            End If
        End If
        MATCH_NextPayment = bMATCH_NextPayment

        If Not oReader Is Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If
        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        Exit Function

ErrorMATCH_NextPayment:
        If Not oReader Is Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If

        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If

        sMATCH_ErrorText = Err.Description
        MATCH_NextPayment = False

    End Function
    ''' <summary>
    ''' Mirror of MATCH_NextPayment: takes the loaded payment's PaymentCounter and loads the highest
    ''' counter below it that passes the filters, leaving the current payment loaded when there is
    ''' none. Its no-more-payments messages use text 14012 where MATCH_NextPayment uses 14011.
    ''' </summary>
    Public Function MATCH_PreviousPayment(Optional ByRef bOpenItemsOnly As Boolean = True, Optional ByRef bShowMarkedPayments As Boolean = True) As Boolean
        Dim sSQL As String
        Dim bDummy As Boolean, bMATCH_PreviousPayment As Boolean
        Dim lOldPayment_ID As Double
        Dim lOldBabelFile_ID As Integer
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oReader As OleDbDataReader = Nothing

        Dim iReturnValue As Boolean

        bMATCH_PreviousPayment = False

        On Error GoTo ErrorMATCH_PreviousPayment

        If oProfile Is Nothing Then
            'retrieve all data
            oProfile = New Profile
            iReturnValue = oProfile.Load(1)
        End If

        If myBBDB_AccessConnection Is Nothing Then
            ConnectToBBDatabse()
        Else
            If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                ConnectToBBDatabse()
            End If
        End If

        ' Same shape check as MATCH_NextPayment: exactly one file, batch and payment, whose
        ' PaymentCounter becomes the cursor.
        If mCol.Count = 1 Then
            If mCol.Item(1).Batches.Count = 1 Then
                If mCol.Item(1).Batches.Item(1).Payments.Count = 1 Then
                    lOldPayment_ID = CDbl(mCol.Item(1).Batches.Item(1).Payments.Item(1).PaymentCounter)
                    lOldBabelFile_ID = mCol.Item(1).VB_DBBabelFileIndex
                    bMATCH_PreviousPayment = True
                Else
                    bMATCH_PreviousPayment = False
                    sMATCH_ErrorText = LRS(14006, "MATCH_PreviousPayment") '!! M "No Payments were found in MATCH_PreviousPayment"
                End If
            Else
                bMATCH_PreviousPayment = False
                sMATCH_ErrorText = LRS(14006, "MATCH_PreviousPayment") ' "No batches were found in MATCH_PreviousPayment"
            End If
        Else
            ' XNET 07.02.2011
            If mCol.Count = 0 Then
                bMATCH_PreviousPayment = False
                sMATCH_ErrorText = LRS(14007, LRS(14012))
            Else
                bMATCH_PreviousPayment = False
                sMATCH_ErrorText = LRS(14006, "MATCH_PreviousPayment")
            End If
            ' XNET 07.02.2011
        End If

        If bMATCH_PreviousPayment Then
            sSQL = "SELECT Babelfile_ID, Batch_ID, Payment_ID, PaymentCounter FROM Payment P"
            If Not EmptyString(sClientGroupFilter) Then
                If Not bClientGroupFilterIsAccount Then
                    sSQL = sSQL & ", Client C "
                End If
            End If

            sSQL = sSQL & " WHERE "
            If bOpenItemsOnly Then
                sSQL = sSQL & "MATCH_Matched < 3 AND "
            Else
            End If
            Select Case sFilter

                ' 25.04.2016 while I use Galdavo for development, I need to show all payments. Therefore -
                ' only for visma, no filtering!
                Case "ALL"

                Case "ANONYMOUS"
                    If bSQLServer Then
                        sSQL = sSQL & "(len(UserID) = 0 OR UserID IS NULL) AND "
                    Else
                        sSQL = sSQL & "(len(trim(UserID)) = 0 OR UserID IS NULL) AND "
                    End If
                Case "MINE"
                    sSQL = sSQL & "UserID = '" & SQLQuote(sMyUserID) & "' AND "
                Case "PROPOSED"
                    sSQL = sSQL & "Match_Matched = 1 AND "


                Case Else
                    ' Will return BBNET or VALUTA according to filter set in PelnoVik

                    sSQL = SpecialFilter(sSQL)
            End Select
            sSQL = sSQL & "StatusCode <> '-1' AND "
            If Not bShowMarkedPayments Then
                If bSQLServer Then
                    sSQL = sSQL & "DoNotShow = 0 AND "
                Else
                    sSQL = sSQL & "DoNotShow = False AND "
                End If
            End If
            ' Example: loaded counter 120 and qualifying counters 104, 117 and 125: the condition
            ' keeps 104 and 117, and the descending order below makes 117 the previous payment.
            sSQL = sSQL & "PaymentCounter < " & lOldPayment_ID.ToString & " AND P.Company_ID = " & oProfile.Company_ID.ToString & " AND Babelfile_ID < 11000000"
            If Not EmptyString(sClientGroupFilter) Then
                If bClientGroupFilterIsAccount Then
                    sSQL = sSQL & " AND I_Account = '" & SQLQuote(sClientGroupFilter) & "'"
                Else
                    sSQL = sSQL & " AND P.Company_ID = C.Company_ID AND P.VB_ClientNo = C.ClientNo "
                    sSQL = sSQL & "AND ClientGroup = '" & SQLQuote(sClientGroupFilter) & "'"
                End If
            End If
            sSQL = sSQL & "  ORDER BY PaymentCounter DESC"

            oMyCommand = myBBDB_AccessConnection.CreateCommand
            oMyCommand.CommandType = CommandType.Text
            oMyCommand.Connection = myBBDB_AccessConnection
            oMyCommand.CommandText = sSQL
            oReader = oMyCommand.ExecuteReader

            ' As in MATCH_NextPayment, the current payment is dropped only once an earlier one is
            ' known to exist.
            If oReader.HasRows Then
                ' 04.02.2009
                mCol = Nothing
                mCol = New Collection

                oReader.Read()
                bDummy = MATCH_RetrieveData(True, oProfile.Company_ID, False, False, True, oReader.GetInt32(0), oReader.GetInt32(1), oReader.GetInt32(2))

                If bDummy Then
                    bMATCH_PreviousPayment = True
                Else
                    bMATCH_PreviousPayment = False

                End If
            Else
                sMATCH_ErrorText = LRS(14007, LRS(14012))
                bMATCH_PreviousPayment = False
            End If
            MATCH_PreviousPayment = bMATCH_PreviousPayment
        End If

        If Not oReader Is Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If
        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        ' Returns the flag also when the shape check failed, in which case no query ran and the
        ' reader and command are still Nothing.
        Return bMATCH_PreviousPayment
ErrorMATCH_PreviousPayment:

        If Not oReader Is Nothing Then
            If Not oReader.IsClosed Then
                oReader.Close()
            End If
            oReader = Nothing
        End If

        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If

        sMATCH_ErrorText = Err.Description

        MATCH_PreviousPayment = False
    End Function
    ''' <summary>
    ''' Calls MATCH_SaveData with bSaveOnlyThisPayment True, all items rather than matched ones
    ''' only, no appending (so numbering starts at 1) and bUseProfile False, so no profile is loaded
    ''' here if none is set.
    ''' </summary>
    Public Function MATCH_SavePayment() As Boolean
        Dim bSavePayment As Boolean
        MATCH_SavePayment = MATCH_SaveData(False, True, False, False, "", False)

    End Function
    ''' <summary>
    ''' Same call as MATCH_SavePayment except that bSaveOnlyNameAndAddress is True, which
    ''' BabelFile.SaveData receives.
    ''' </summary>
    Public Function MATCH_SaveNameAndAddress() As Boolean
        Dim bSavePayment As Boolean
        MATCH_SaveNameAndAddress = MATCH_SaveData(False, True, False, True, "", False)

    End Function

    ''' <summary>
    ''' Deletes the company's payments whose MATCH_Matched equals Matched (3), or with
    ''' bJustNonExportedPayments only those whose file is not yet exported, then removes the batches
    ''' and files left empty through RemoveEmptyCollectionsInDB. The collection in memory is not
    ''' touched.
    ''' </summary>
    Public Function MATCH_RemoveMatchedPayments(ByRef bJustNonExportedPayments As Boolean) As Boolean
        Dim iNoOfDeletedRecords As Integer
        Dim bMATCH_RemoveMatchedPayments As Boolean
        Dim bIsProfileSet As Boolean
        Dim bIsConnectionSet As Boolean

        Dim oBabelFile As BabelFile
        ' deletes all matched transactions, i.e. payment.matched = 3
        Dim iReturnValue As Boolean
        Dim sSQL As String
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oTransaction As OleDbTransaction = Nothing

        If Format(Now(), "yyyyMMdd") = "20200414" Then
            ' Diagnostic message box reached only on one fixed calendar day; on every other day it
            ' is skipped.
            MsgBox("Kommet til rutinen MATCH_RemoveMatchedPayments" & Environment.StackTrace)
        End If

        ' 15.05.2019 added missing next three
        iNoOfDeletedRecords = 0
        bIsProfileSet = False
        bIsConnectionSet = False
        bMATCH_RemoveMatchedPayments = True

        If oProfile Is Nothing Then
            'retrieve all data
            oProfile = New Profile
            iReturnValue = oProfile.Load(1)
            bIsProfileSet = True
        End If

        If myBBDB_AccessConnection Is Nothing Then
            ConnectToBBDatabse()
            bIsConnectionSet = True
        Else
            If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                ConnectToBBDatabse()
                bIsConnectionSet = True
            End If
        End If

        ' The handler is armed only after the profile and connection are set up, so failures there
        ' reach the caller as exceptions instead of a False result.
        On Error GoTo ErrorDeleteMatchedItems

        If bMATCH_RemoveMatchedPayments Then
            oMyCommand = myBBDB_AccessConnection.CreateCommand
            oMyCommand.Connection = myBBDB_AccessConnection
            oMyCommand.CommandType = CommandType.Text
            oTransaction = myBBDB_AccessConnection.BeginTransaction

            oMyCommand.Transaction = oTransaction
            ' Without bJustNonExportedPayments every fully matched payment of the company is
            ' deleted, exported or not.
            If bJustNonExportedPayments Then
                ' 20.05.2013 - added handling of cancelling export after autoMatch. Must removes changed records in Payment-table
                sSQL = "DELETE FROM Payment WHERE EXISTS (SELECT * FROM BabelFile B WHERE Payment.BabelFile_ID = B.BabelFile_ID"
                ' The EXISTS subquery pairs payment and file by BabelFile_ID alone; the company is
                ' restricted on the Payment side.
                If bSQLServer Then
                    sSQL = sSQL & " AND B.Exported = 0) AND Payment.MATCH_Matched = "
                Else
                    sSQL = sSQL & " AND B.Exported = False) AND Payment.MATCH_Matched = "
                End If
                ' Str(3) gives " 3" and Trim drops the blank, so the statement compares
                ' MATCH_Matched with 3.
                sSQL = sSQL & Trim(Str(BabelFiles.MatchStatus.Matched)) & " AND Payment.Company_ID = "
                sSQL = sSQL & Trim(Str(oProfile.Company_ID))

            Else
                ' XokNET 11.05.2011
                ' changed condition to MATCH_Matched and not StatusCode between -2 and -4
                sSQL = "DELETE FROM Payment WHERE MATCH_Matched = " & Trim(Str(BabelFiles.MatchStatus.Matched))
                sSQL = sSQL & " AND Company_ID = "
                sSQL = sSQL & Trim(Str(oProfile.Company_ID))
            End If
            oMyCommand.CommandText = sSQL
            iNoOfDeletedRecords = oMyCommand.ExecuteNonQuery
            ' Committed before the empty-collection cleanup, which runs in a transaction of its
            ' own.
            oTransaction.Commit()

        End If
        ' 12.04.2019 - Moved next ?
        If bMATCH_RemoveMatchedPayments Then
            ' Runs only while no error has occurred, and its result becomes this method's result.
            bMATCH_RemoveMatchedPayments = RemoveEmptyCollectionsInDB()
        End If


        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If Not oTransaction Is Nothing Then
            oTransaction.Dispose()
            oTransaction = Nothing
        End If

        MATCH_RemoveMatchedPayments = bMATCH_RemoveMatchedPayments


        Exit Function

' After cleanup the flag is set False and Resume Next continues after the failing statement.
' Example: if the DELETE fails, execution resumes at Commit on a transaction that is now Nothing,
' fails again, comes back here, resumes past it, skips RemoveEmptyCollectionsInDB because the flag
' is False, and returns False.
ErrorDeleteMatchedItems:

        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If Not oTransaction Is Nothing Then
            oTransaction.Dispose()
            oTransaction = Nothing
        End If

        ' Not possible to print to logfile or to paint status field;
        bIsProfileSet = True ' Just to avoid jump to end

        bMATCH_RemoveMatchedPayments = False

        Resume Next


    End Function

    ''' <summary>
    ''' Deletes payments dated before today minus iDelDays for the company. On SQL Server one DELETE
    ''' on Payment does it; on Access the matching Freetext and Invoice rows go first and the
    ''' payments last, each in its own transaction. Afterwards RemoveEmptyCollectionsInDB removes
    ''' the batches and files left empty.
    ''' </summary>
    Public Function MATCH_RemoveOldPayments(ByRef iDelDays As Short) As Boolean
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oTransaction As OleDbTransaction = Nothing
        Dim bRemoveOldPayments As Boolean, sSQL As String, dToday As DateTime, sToday As String
        Dim iReturnValue As Boolean

        On Error GoTo ErrorRemoveOldPayments

        bRemoveOldPayments = True

        If oProfile Is Nothing Then
            'retrieve all data
            oProfile = New Profile
            iReturnValue = oProfile.Load(1)
        End If

        If myBBDB_AccessConnection Is Nothing Then
            ConnectToBBDatabse()
        Else
            If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                ConnectToBBDatabse()
            End If
        End If

        If bRemoveOldPayments Then
            ' Today is formatted as YYYYMMDD, read back by StringToDate, turned into an OLE
            ' Automation day number and reduced by iDelDays whole days. Example: iDelDays 30 gives
            ' the date 30 days back; 0 gives today, and the < comparison then removes only earlier
            ' payments.
            dToday = System.DateTime.FromOADate(StringToDate(VB6.Format(Now, "YYYYMMDD")).ToOADate - iDelDays)

            sToday = DateToString(dToday)
            If bSQLServer Then
                ' On SQL Server this method deletes only Payment rows.
                sSQL = "DELETE FROM Payment WHERE Date_Payment < '" & sToday & "'"
                sSQL = sSQL & " AND Company_ID = " & oProfile.Company_ID.ToString
                oMyCommand = myBBDB_AccessConnection.CreateCommand
                oMyCommand.Connection = myBBDB_AccessConnection
                oMyCommand.CommandType = CommandType.Text
                oTransaction = myBBDB_AccessConnection.BeginTransaction

                oMyCommand.Transaction = oTransaction
                oMyCommand.CommandText = sSQL

                oMyCommand.ExecuteNonQuery()
                oTransaction.Commit()

            Else
                ' 02.12.2015
                ' JOIN med Payment for Ã¥ finne rette records.
                sSQL = "DELETE F.* FROM FREETEXT F LEFT JOIN Payment P ON F.Company_ID = P.Company_ID AND F.BabelFile_ID = P.BabelFile_ID AND F.Batch_ID = P.Batch_ID AND F.Payment_ID = P.Payment_ID WHERE P.DATE_Payment < '" & sToday & "'"
                ' Freetext rows are found through a join with the old payments on company, file,
                ' batch and payment id, so they must go before the payments: once the Payment rows
                ' are gone the join finds nothing to delete.
                sSQL = sSQL & " AND F.Company_ID = " & oProfile.Company_ID.ToString
                oMyCommand = myBBDB_AccessConnection.CreateCommand
                oMyCommand.Connection = myBBDB_AccessConnection
                oMyCommand.CommandType = CommandType.Text
                oTransaction = myBBDB_AccessConnection.BeginTransaction

                oMyCommand.Transaction = oTransaction
                oMyCommand.CommandText = sSQL

                oMyCommand.ExecuteNonQuery()
                oTransaction.Commit()

                ' The shared connection is closed and replaced by a new one between the deletes,
                ' so each step runs on a fresh connection with its own transaction.
                myBBDB_AccessConnection.Close()
                myBBDB_AccessConnection = Nothing
                ConnectToBBDatabse()

                ' Invoice rows are removed through the same join, still before the payments.
                sSQL = "DELETE I.* FROM INVOICE I LEFT JOIN Payment P ON I.Company_ID = P.Company_ID AND I.BabelFile_ID = P.BabelFile_ID AND I.Batch_ID = P.Batch_ID AND I.Payment_ID = P.Payment_ID WHERE P.DATE_Payment < '" & sToday & "'"
                sSQL = sSQL & " AND I.Company_ID = " & oProfile.Company_ID.ToString
                oMyCommand = myBBDB_AccessConnection.CreateCommand
                oMyCommand.Connection = myBBDB_AccessConnection
                oMyCommand.CommandType = CommandType.Text
                oTransaction = myBBDB_AccessConnection.BeginTransaction

                oMyCommand.Transaction = oTransaction
                oMyCommand.CommandText = sSQL

                oMyCommand.ExecuteNonQuery()
                oTransaction.Commit()

                myBBDB_AccessConnection.Close()
                myBBDB_AccessConnection = Nothing
                ConnectToBBDatabse()

                ' Payments are deleted last, after their Freetext and Invoice rows were found
                ' through them.
                sSQL = "DELETE P.* FROM Payment P WHERE P.Date_Payment < '" & sToday & "'"
                sSQL = sSQL & " AND P.Company_ID = " & oProfile.Company_ID.ToString
                oMyCommand = myBBDB_AccessConnection.CreateCommand
                oMyCommand.Connection = myBBDB_AccessConnection
                oMyCommand.CommandType = CommandType.Text
                oTransaction = myBBDB_AccessConnection.BeginTransaction

                oMyCommand.Transaction = oTransaction
                oMyCommand.CommandText = sSQL

                oMyCommand.ExecuteNonQuery()
                oTransaction.Commit()

            End If

        End If


        If bRemoveOldPayments Then
            ' Runs even when the deletes removed nothing; the method returns its result.
            bRemoveOldPayments = RemoveEmptyCollectionsInDB()
        End If

        ' 22.06.2010
        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If Not oTransaction Is Nothing Then
            oTransaction.Dispose()
            oTransaction = Nothing
        End If

        MATCH_RemoveOldPayments = bRemoveOldPayments
        Exit Function

ErrorRemoveOldPayments:

        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If Not oTransaction Is Nothing Then
            oTransaction.Dispose()
            oTransaction = Nothing
        End If
        ' The error text names the Payment step and this method whichever of the deletes failed.
        sMATCH_ErrorText = LRS(14008, "Payment (MATCH_RemoveOldPayments)") & vbCrLf & Err.Description

        MATCH_RemoveOldPayments = False


    End Function
    ''' <summary>
    ''' Deletes, in one transaction, the company's batches that have no payment and then the files
    ''' that have no batch. The order matters: a file whose last batch is removed by the first
    ''' statement has no batch left, so the second statement removes it in the same call. Loads
    ''' profile 1 and connects when needed.
    ''' </summary>
    Public Function RemoveEmptyCollectionsInDB() As Boolean
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oTransaction As OleDbTransaction = Nothing
        Dim bRemoveEmptyCollections As Boolean, sSQL As String
        Dim iReturnValue As Boolean
        Dim sTableName As String = ""
        Dim sErrorString As String = ""

        On Error GoTo ErrorRemoveEmptyCollections

        bRemoveEmptyCollections = True

        If oProfile Is Nothing Then
            'retrieve all data
            oProfile = New Profile
            iReturnValue = oProfile.Load(1)
        End If

        If myBBDB_AccessConnection Is Nothing Then
            ConnectToBBDatabse()
        Else
            If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                ConnectToBBDatabse()
            End If
        End If

        sSQL = "DELETE FROM Batch WHERE NOT EXISTS (SELECT * FROM Payment P "
        sSQL = sSQL & "WHERE Batch.Batch_ID = P.Batch_ID AND Batch.BabelFile_ID = P.BabelFile_ID "
        sSQL = sSQL & "AND Batch.Company_ID = P.Company_ID) AND Batch.Company_ID = "
        sSQL = sSQL & Trim(Str(oProfile.Company_ID))

        oMyCommand = myBBDB_AccessConnection.CreateCommand
        oMyCommand.Connection = myBBDB_AccessConnection
        oMyCommand.CommandType = CommandType.Text
        oTransaction = myBBDB_AccessConnection.BeginTransaction
        oMyCommand.Transaction = oTransaction
        oMyCommand.CommandText = sSQL
        ' A step label is stored before each statement, so on failure the handler's text names the
        ' table being cleaned; after success the last label remains in MATCH_ErrorText.
        sMATCH_ErrorText = LRS(14008, "Batch")

        oMyCommand.ExecuteNonQuery()

        ' Runs after the batch delete in the same transaction, so the batches just removed no
        ' longer count.
        sSQL = "DELETE FROM Babelfile WHERE NOT EXISTS (SELECT * FROM Batch B "
        sSQL = sSQL & "WHERE Babelfile.BabelFile_ID = B.BabelFile_ID AND Babelfile.Company_ID = B.Company_ID) "
        sSQL = sSQL & "AND Babelfile.Company_ID = "
        sSQL = sSQL & Trim(Str(oProfile.Company_ID))

        oMyCommand.CommandText = sSQL
        sMATCH_ErrorText = LRS(14008, "BabelFile")
        oMyCommand.ExecuteNonQuery()


        ' Both deletes commit together; a failure in the second leaves the transaction
        ' uncommitted, and it is rolled back when the handler disposes it.
        oTransaction.Commit()

        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If Not oTransaction Is Nothing Then
            oTransaction.Dispose()
            oTransaction = Nothing
        End If
        RemoveEmptyCollectionsInDB = bRemoveEmptyCollections
        Exit Function

ErrorRemoveEmptyCollections:
        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If Not oTransaction Is Nothing Then
            oTransaction.Dispose()
            oTransaction = Nothing
        End If
        ' The description is appended to the label of the failing step; the transaction is
        ' disposed uncommitted, so neither delete takes effect.
        sMATCH_ErrorText = sMATCH_ErrorText & vbCrLf & Err.Description

        RemoveEmptyCollectionsInDB = False


    End Function
    ''' <summary>
    ''' Empties the company's data. When a loaded file carries the Special value tested below, all
    ''' five tables are cleared without a transaction; otherwise, with no MATCH_LastValidBookDate,
    ''' the same five tables are cleared in one transaction, and with a date only payments dated on
    ''' or before it are deleted and the empty batches and files removed afterwards. Errors are
    ''' caught, appended to MATCH_ErrorText and returned as False.
    ''' </summary>
    Public Function MATCH_RemoveAll() As Boolean
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oTransaction As OleDbTransaction = Nothing
        Dim bRemoveAll As Boolean, sSQL As String
        Dim iReturnValue As Boolean
        'XNET DALLELIN KRAFT
        Dim bIsThereDallelinKraft As Boolean = False
        Dim oBabelFile As BabelFile


        Try
            If Format(Now(), "yyyyMMdd") = "20191030" Then
                ' Diagnostic message box limited to one fixed calendar day.
                MsgBox("Kommet til rutinen MATCH_RemoveAll" & vbCrLf & Environment.StackTrace)
            End If

            bRemoveAll = True

            If oProfile Is Nothing Then
                'retrieve all data
                oProfile = New Profile
                iReturnValue = oProfile.Load(1)
            End If

            If myBBDB_AccessConnection Is Nothing Then
                ConnectToBBDatabse()
            Else
                If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                    ConnectToBBDatabse()
                End If
            End If

            'XNET DALLELIN KRAFT
            bIsThereDallelinKraft = False
            ' The files currently in memory, not the database, decide which path runs.
            If Not mCol Is Nothing Then
                If mCol.Count > 0 Then
                    For Each oBabelFile In mCol
                        ' One loaded file with this Special value is enough to take the
                        ' unconditional path.
                        If oBabelFile.Special = "DALLELIN KRAFT" Then
                            bIsThereDallelinKraft = True
                        End If
                    Next

                End If
            End If

            ' Starting with grouping of Dallelin Kraft
            ' 23.03.2022 ended in proc. Removing old data will be handeled outside BB
            If bIsThereDallelinKraft Then

                ' Another message box limited to one fixed month; the deletes below run whether it
                ' shows or not.
                If Format(Now(), "yyyyMM") = "202203" Then
                    MsgBox("Kommet til ny spesialrutine for Dallelin Kraft.")
                End If
                'Changed sequence from Freetext, Payments, Batches and BabelFile (opposite of earlier batches, payments, freetext)
                'The last three was only done according to LastValidDate (first copy to special table ???)

                oMyCommand = myBBDB_AccessConnection.CreateCommand
                oMyCommand.Connection = myBBDB_AccessConnection
                oMyCommand.CommandType = CommandType.Text
                ' oTransaction is still Nothing on this path, so each DELETE takes effect on its
                ' own and a failure part way leaves the earlier tables already emptied.
                oMyCommand.Transaction = oTransaction
                ' Tables are emptied from the dependent ones up: Freetext, Invoice, Payment,
                ' Batch, then Babelfile.
                sSQL = "DELETE FROM [Freetext] WHERE Company_ID = " & oProfile.Company_ID.ToString
                oMyCommand.CommandText = sSQL
                sMATCH_ErrorText = LRS(14008, "Freetext")
                oMyCommand.ExecuteNonQuery()

                sSQL = "DELETE FROM Invoice WHERE Company_ID = " & oProfile.Company_ID.ToString
                oMyCommand.CommandText = sSQL
                sMATCH_ErrorText = LRS(14008, "Invoice")
                oMyCommand.ExecuteNonQuery()

                sSQL = "DELETE FROM Payment WHERE Company_ID = " & oProfile.Company_ID.ToString
                oMyCommand.CommandText = sSQL
                sMATCH_ErrorText = LRS(14008, "Payment")
                oMyCommand.ExecuteNonQuery()

                sSQL = "DELETE FROM Batch WHERE Company_ID = " & oProfile.Company_ID.ToString
                oMyCommand.CommandText = sSQL
                sMATCH_ErrorText = LRS(14008, "Batch")
                oMyCommand.ExecuteNonQuery()

                sSQL = "DELETE FROM Babelfile WHERE Company_ID = " & oProfile.Company_ID.ToString
                oMyCommand.CommandText = sSQL
                sMATCH_ErrorText = LRS(14008, "Babelfile")
                oMyCommand.ExecuteNonQuery()

            Else
                ' An empty cut-off date means everything the company has is deleted.
                If EmptyString(sMATCH_LastValidBookDate) Then
                    ' 15.03.2011
                    oMyCommand = myBBDB_AccessConnection.CreateCommand
                    oMyCommand.Connection = myBBDB_AccessConnection
                    oMyCommand.CommandType = CommandType.Text
                    oTransaction = myBBDB_AccessConnection.BeginTransaction
                    oMyCommand.Transaction = oTransaction
                    sSQL = "DELETE FROM [Freetext] WHERE Company_ID = " & oProfile.Company_ID.ToString
                    oMyCommand.CommandText = sSQL
                    sMATCH_ErrorText = LRS(14008, "Freetext")
                    oMyCommand.ExecuteNonQuery()

                    sSQL = "DELETE FROM Invoice WHERE Company_ID = " & oProfile.Company_ID.ToString
                    oMyCommand.CommandText = sSQL
                    sMATCH_ErrorText = LRS(14008, "Invoice")
                    oMyCommand.ExecuteNonQuery()

                    sSQL = "DELETE FROM Payment WHERE Company_ID = " & oProfile.Company_ID.ToString
                    oMyCommand.CommandText = sSQL
                    sMATCH_ErrorText = LRS(14008, "Payment")
                    oMyCommand.ExecuteNonQuery()

                    sSQL = "DELETE FROM Batch WHERE Company_ID = " & oProfile.Company_ID.ToString
                    oMyCommand.CommandText = sSQL
                    sMATCH_ErrorText = LRS(14008, "Batch")
                    oMyCommand.ExecuteNonQuery()

                    sSQL = "DELETE FROM Babelfile WHERE Company_ID = " & oProfile.Company_ID.ToString
                    oMyCommand.CommandText = sSQL
                    sMATCH_ErrorText = LRS(14008, "Babelfile")
                    oMyCommand.ExecuteNonQuery()
                    ' All five deletes commit together; an error before this point leaves them
                    ' uncommitted, and they are rolled back when the Finally block disposes the
                    ' transaction.
                    oTransaction.Commit()
                Else
                    oMyCommand = myBBDB_AccessConnection.CreateCommand
                    oMyCommand.Connection = myBBDB_AccessConnection
                    oMyCommand.CommandType = CommandType.Text
                    oTransaction = myBBDB_AccessConnection.BeginTransaction

                    oMyCommand.Transaction = oTransaction
                    ' Only Payment rows are deleted directly here; because of <=, payments dated
                    ' on the cut-off itself are removed too.
                    sSQL = "DELETE FROM Payment WHERE DATE_Payment <= '" & SQLQuote(sMATCH_LastValidBookDate)
                    sSQL = sSQL & "' AND Company_ID = " & oProfile.Company_ID.ToString
                    oMyCommand.CommandText = sSQL
                    sMATCH_ErrorText = LRS(14008, "Payment, Invoice or freetext")
                    oMyCommand.ExecuteNonQuery()

                    oTransaction.Commit()
                    ' The empty-collection cleanup runs after this commit in its own transaction,
                    ' and its result is what the method returns.
                    bRemoveAll = RemoveEmptyCollectionsInDB()

                End If
            End If

        Catch ex As Exception
            ' The step label already in MATCH_ErrorText gets the exception message appended, so
            ' the text shows which table failed.
            sMATCH_ErrorText = sMATCH_ErrorText & vbCrLf & ex.Message
            bRemoveAll = False
        Finally

            If Not oMyCommand Is Nothing Then
                oMyCommand.Dispose()
                oMyCommand = Nothing
            End If
            If Not oTransaction Is Nothing Then
                ' Disposing a transaction that was never committed rolls back the deletes of the
                ' failed path.
                oTransaction.Dispose()
                oTransaction = Nothing
            End If
        End Try
        Return bRemoveAll
    End Function
    ''' <summary>
    ''' Deletes the company's Babelfile rows flagged as Reporting in one transaction and returns
    ''' True. There is no error handling here, so a failure reaches the caller as an exception; the
    ''' collection in memory is not changed.
    ''' </summary>
    Public Function RemoveReportData() As Boolean
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oTransaction As OleDbTransaction = Nothing
        Dim bRemoveAll As Boolean, sSQL As String
        Dim iReturnValue As Boolean
        Dim iNoOfDeletedRecords As Integer

        bRemoveAll = True

        If oProfile Is Nothing Then
            'retrieve all data
            oProfile = New Profile
            iReturnValue = oProfile.Load(1)
        End If

        If myBBDB_AccessConnection Is Nothing Then
            ConnectToBBDatabse()
        Else
            If myBBDB_AccessConnection.State <> ConnectionState.Open Then
                ConnectToBBDatabse()
            End If
        End If

        sSQL = "DELETE FROM Babelfile WHERE Company_ID = "
        ' The SQL Server form treats any non-zero Reporting value as set; the Access form compares
        ' with True.
        If bSQLServer Then
            sSQL = sSQL & oProfile.Company_ID.ToString & " AND Reporting <> 0"
        Else
            sSQL = sSQL & oProfile.Company_ID.ToString & " AND Reporting = True"
        End If

        oMyCommand = myBBDB_AccessConnection.CreateCommand
        oMyCommand.Connection = myBBDB_AccessConnection
        oMyCommand.CommandType = CommandType.Text
        oTransaction = myBBDB_AccessConnection.BeginTransaction

        oMyCommand.Transaction = oTransaction
        oMyCommand.CommandText = sSQL
        iNoOfDeletedRecords = oMyCommand.ExecuteNonQuery()

        RemoveReportData = bRemoveAll

        'Overholdes alltid begge, selvom retrieve feiler
        oTransaction.Commit()

        If Not oMyCommand Is Nothing Then
            oMyCommand.Dispose()
            oMyCommand = Nothing
        End If
        If Not oTransaction Is Nothing Then
            oTransaction.Dispose()
            oTransaction = Nothing
        End If
    End Function
    ''' <summary>
    ''' Column list shared by MATCH_RetrieveData and MATCH_RetrieveOmittedData for their Babelfile
    ''' header queries, so BabelFile.RetrieveData receives the same columns in the same order from
    ''' either caller; a change here affects both.
    ''' </summary>
    Private Function GetSelectPartInBabelfile() As String
        Dim sTmp As String = ""

        sTmp = "SELECT BabelFile_ID, FilenameIn, File_id, IDENT_Sender, IDENT_Receiver, MON_TransferredAmount, MON_InvoiceAmount, "
        sTmp = sTmp & "AmountSetTransferred, AmountSetInvoice, No_Of_Transactions, No_Of_Records, DATE_Production, ImportFormat, "
        sTmp = sTmp & "RejectsExists, FilenameInNo, FileFromBank, Version, EDI_Format, EDI_MessageNo, FileSetup_ID, XLanguage, "
        sTmp = sTmp & "ERPSystem, Bank, StatusCode, Special"

        GetSelectPartInBabelfile = sTmp
    End Function
    ''' <summary>
    ''' Stores the licence file path under BabelLicense through SetEnvironment and returns True; the
    ''' file itself is not checked here.
    ''' </summary>
    Public Function InitiateLicense(ByVal sLicPathFilename As String) As Boolean
        SetEnvironment("BabelLicense", sLicPathFilename)

        Return True

    End Function
    ''' <summary>
    ''' Saves the collection on a connection of its own, in one transaction, and can give each
    ''' payment a generated own reference of the form file-batch-payment. With bSaveToDatabase False
    ''' no file is saved, but references are still generated, numbered on from company 1's
    ''' ISOSequenceCounter, and the new counter is written back. A successful
    ''' MergePaymentsForISO20022 leads to reference rewrites for exported marked payments. The
    ''' attribute turns off JIT optimization and inlining for this method.
    ''' </summary>
    <Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoOptimization Or System.Runtime.CompilerServices.MethodImplOptions.NoInlining)> _
    Public Function ISO20022_SaveData(ByRef bMatchedItemsOnly As Boolean, ByRef bSaveOnlyThisPayment As Boolean, ByRef bAddToExistingPayments As Boolean _
    , Optional ByRef bSaveOnlyNameAndAddress As Boolean = False, Optional ByRef bCreateUniqueOwnRef As Boolean = True _
    , Optional ByVal bSaveToDatabase As Boolean = True) As Boolean

        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oRefPayment As Payment
        Dim bOCR As Boolean
        Dim bRemoveOCR As Boolean
        Dim oBabelFile As BabelFile
        Dim bAccountOK As Boolean
        Dim iBabelFileIndex As Integer
        Dim sDebugText As String
        Dim sSQL As String
        Dim iMaxBabelFile_ID As Integer
        Dim iReturnValue As Short
        Dim bSaveData As Boolean
        Dim sErrorString As String
        Dim oMyCommand As OleDbCommand = Nothing
        Dim oReader As OleDbDataReader = Nothing
        Dim oTransaction As OleDbTransaction = Nothing

        Dim iNoRowsAffected As Integer
        Dim oConnection As System.Data.OleDb.OleDbConnection

        Dim sConnectionstring As String = ""
        Dim sCommitString As String = ""
        Dim sOwnRef As String = ""

        Dim sOwnRefBase As String
        Dim sAddenda As String
        Dim sBBOwnRefBase As String

        Try
            ' 18.11.2020 added next 3
            ' New global parameters to change connection to SQL (if connection is "aimed" at SQL
            sConnectionstring = FindBBConnectionString(True)
            ' The SQL Server flag is refreshed here too and stays set for later calls on the
            ' shared connection.
            bSQLServer = BB_UseSQLServer()
            ' Opened here and closed in the Finally block on every path; the shared connection is
            ' not used by this method.
            oConnection = New System.Data.OleDb.OleDbConnection(sConnectionstring)
            oConnection.Open()

            ' 04.12.2020 added next
            If Not bSaveToDatabase And bCreateUniqueOwnRef Then
                ' Read last used BB-running no for ISO20022-payments.
                ' Used when creating export only
                sSQL = "SELECT ISOSequenceCounter FROM Company WHERE Company_ID = 1"
                ' Export-only with generated references: numbering continues from the stored
                ' sequence counter of company 1 rather than from BabelFile ids.
                oMyCommand = oConnection.CreateCommand
                oMyCommand.CommandType = CommandType.Text
                oMyCommand.Connection = oConnection
                oMyCommand.CommandText = sSQL
                oReader = oMyCommand.ExecuteReader

                If oReader.HasRows Then
                    oReader.Read()
                    ' The counter is read as a double and narrowed to Integer by the assignment.
                    iMaxBabelFile_ID = oReader.GetDouble(0)
                Else
                    iMaxBabelFile_ID = 0
                End If
                oMyCommand = Nothing
                oReader.Close()
                ' Use existing BF_ID already in use
                iBabelFileIndex = iMaxBabelFile_ID
                bAccountOK = True
            ElseIf bAddToExistingPayments Then
                ' Get a BabelFiles_ID for this paymentRecord
                ' Find largest BabelFile_ID
                sSQL = "SELECT BabelFile_ID FROM BabelFile Where Company_ID = 1"
                ' Appending: numbering continues after the highest BabelFile_ID of company 1, a
                ' fixed company id where MATCH_SaveData uses the profile's.
                sSQL = sSQL & " ORDER BY BabelFile_ID DESC"
                oMyCommand = oConnection.CreateCommand
                oMyCommand.CommandType = CommandType.Text
                oMyCommand.Connection = oConnection
                oMyCommand.CommandText = sSQL
                oReader = oMyCommand.ExecuteReader

                If oReader.HasRows Then
                    oReader.Read()
                    iMaxBabelFile_ID = oReader.GetInt32(0)
                Else
                    iMaxBabelFile_ID = 0
                End If
                oMyCommand = Nothing
                oReader.Close()
                ' Use existing BF_ID already in use
                iBabelFileIndex = iMaxBabelFile_ID
                ' bAccountOK is False when appending and True on the other two paths, and goes
                ' unchanged to BabelFile.SaveData.
                bAccountOK = False
            Else
                ' Fresh save: numbering starts at 0, so the first file's reference begins with 1.
                iBabelFileIndex = 0
                bAccountOK = True
            End If

            bSaveData = True

            ' One transaction on this method's connection covers every file save, the reference
            ' rewrites and the counter update.
            oMyCommand = oConnection.CreateCommand
            oMyCommand.Connection = oConnection
            oMyCommand.CommandType = CommandType.Text
            oTransaction = oConnection.BeginTransaction
            oMyCommand.Transaction = oTransaction

            ' NOTES;
            ' A collection "mCol" holds one or more BabelFiles
            ' a BabelFile holds Batches. 
            ' In ISO20022, one innvbetalingsfil can hold several different payments, 
            ' and there is only ONE batch inside a ISO20022innbetalingsfil
            ' But the file must be divided into several pain002-files, one for each customer

            For Each oBabelFile In mCol
                ' Same save decision as MATCH_SaveData: with MATCH_MatchOCR every file with
                ' batches is saved, otherwise a file is saved once a batch's first payment has a
                ' pay code that is not OCR, 180 or autogiro.
                If oBabelFile.Batches.Count > 0 Then
                    If bMATCH_MatchOCR Then
                        bOCR = True
                    Else
                        bOCR = False
                        For Each oBatch In oBabelFile.Batches
                            If oBatch.Payments.Count > 0 Then
                                ' 10.04.2019/22.09.2021 due to FDK-BBS, where both autogiro (pain.008) and OCR (pain.002) can be within same batch
                                If vb_Utils.IsOCR(oBatch.Payments.Item(1).PayCode) Or oBatch.Payments.Item(1).PayCode = "180" Or vb_Utils.IsAutogiro(oBatch.Payments.Item(1).PayCode) Then
                                    ' OCR, 180 and autogiro first payments keep the file unsaved
                                    ' unless a later batch starts with another pay code.
                                    bOCR = False
                                Else
                                    bOCR = True
                                    Exit For
                                End If
                            Else
                                bOCR = False
                            End If
                        Next
                    End If
                Else
                    bOCR = False
                End If

                ' Export-only calls never save a file, whatever the pay codes say.
                If Not bSaveToDatabase Then
                    bOCR = False
                End If

                If Not oBatch Is Nothing Then
                    oBatch = Nothing
                End If

                If oBabelFile.Index > iMaxBabelFile_ID Then
                    iMaxBabelFile_ID = CInt(oBabelFile.Index)
                End If
                ' Unlike MATCH_SaveData, the running number grows for every file, saved or not,
                ' because the generated references use it. Example: a stored counter of 41 gives
                ' the files 42, 43 and 44.
                iBabelFileIndex = iBabelFileIndex + 1

                ' With bCreateUniqueOwnRef False no reference is generated, and the running number
                ' still advances.
                If bCreateUniqueOwnRef Then

                    For Each oBatch In oBabelFile.Batches
                        For Each oRefPayment In oBatch.Payments
                            ' Example: file number 42, batch Index 1 and payment Index 3 give
                            ' 42-1-3; the batch and payment parts are the in-memory Index values.
                            sOwnRef = iBabelFileIndex.ToString & "-" & oBatch.Index.ToString & "-" & oRefPayment.Index.ToString

                            ' For the Special value tested here the payment's own trimmed
                            ' reference is appended, so 42-1-3 becomes 42-1-3-ABC for a reference
                            ' ABC.
                            If oBabelFile.Special = "RENLABEX_UTBET" Then
                                ' Try to take a little from orgOwnRef
                                sOwnRef = sOwnRef & "-" & oRefPayment.REF_Own.Trim
                            End If
                            ' 26.02.2021 cut ownref to max 35 character due to FDK
                            ' Needs to be validated and repaired, without failing the whole datafile
                            If sOwnRef.Length > 35 Then
                                ' References are cut to their first 35 characters, so the
                                ' file-batch-payment prefix survives and only the appended part is
                                ' shortened.
                                sOwnRef = sOwnRef.Substring(0, 35)
                            End If
                            ' The trimmed result goes into the payment's generated own-reference
                            ' property, which the UPDATE after merging matches on.
                            oRefPayment.Ref_Own_PelnoVikGenerated = sOwnRef.Trim
                        Next
                    Next
                End If

                ' bOCR True saves the file with the shared command and the running number;
                ' report-only is always False on this path.
                If bOCR Then
                    bSaveData = oBabelFile.SaveData(bSQLServer, oConnection, oMyCommand, bMatchedItemsOnly, iBabelFileIndex, bSaveOnlyThisPayment, bMATCH_MatchOCR, bAccountOK, bSaveOnlyNameAndAddress, bUseCommitAgainstBBDB, False)
                End If

            Next 'oBabelFile


            ' The merge step receives this whole object; only when it returns True are exported
            ' marked payments rewritten and RemoveMergedPaymentsForISO20022 called.
            If MergePaymentsForISO20022(Me) Then
                For Each oBabelFile In mCol
                    ' XNET - 25.11.2010
                    For Each oBatch In oBabelFile.Batches

                        For Each oPayment In oBatch.Payments
                            If oPayment.SpecialMark Then
                                If oPayment.Exported = True Then
                                    ' For each payment that is both marked and exported, the
                                    ' database row carrying its generated reference gets REF_Own
                                    ' as its generated reference instead; both values go through
                                    ' SQLQuote.
                                    sCommitString = "UPDATE Payment Set Ref_Own_PelnoVikGenerated = '"
                                    sCommitString = sCommitString & SQLQuote(oPayment.REF_Own) & "' WHERE Ref_Own_PelnoVikGenerated = '"
                                    sCommitString = sCommitString & SQLQuote(oPayment.Ref_Own_PelnoVikGenerated) & "'"
                                    oMyCommand.CommandText = sCommitString

                                    iNoRowsAffected = oMyCommand.ExecuteNonQuery()
                                    ' Anything but one affected row throws with text 30029 and the
                                    ' SQL, which lands in the general Catch and rolls everything
                                    ' back.
                                    If iNoRowsAffected <> 1 Then
                                        Throw New Exception(LRSCommon(30029, iNoRowsAffected) & vbCrLf & vbCrLf & "SQL: " & sCommitString)
                                    End If
                                End If
                            End If
                        Next oPayment
                    Next oBatch

                Next oBabelFile

                If RemoveMergedPaymentsForISO20022(Me) Then
                End If
            End If

            ' Only export-only calls with generated references move the stored counter; saving
            ' calls leave it alone.
            If Not bSaveToDatabase Then
                If bCreateUniqueOwnRef Then
                    ' Stores the last number used as the new counter. Example: counter 41 and
                    ' three files leave 44, so the next export-only run starts its first file at
                    ' 45.
                    sSQL = "UPDATE Company SET ISOSequenceCounter = " & iBabelFileIndex.ToString & " WHERE Company_ID = 1"
                    oMyCommand.CommandText = sSQL

                    ' If company 1 has no row to update, error 14000 is raised and the whole
                    ' transaction is rolled back.
                    If oMyCommand.ExecuteNonQuery() <> 1 Then
                        Err.Raise(14000, "Babelfile", sErrorString & vbCrLf & vbCrLf & "SQL: " & sSQL)
                    End If

                End If
            End If

            ' A single Commit for every save and update made on this method's connection.
            oTransaction.Commit()
        Catch ex As Payment.PaymentException
            ' skip BabelFile , to retain oBabelFile, oBatch and oPayment
            Throw New Payment.PaymentException(ex.Message, ex.InnerException, Nothing, ex.LastLineRead, ex.FilenameImported)
        Catch ex As System.Exception
            ' Any other failure releases the collection (mCol becomes Nothing), so Count, Item and
            ' For Each fail until MATCH_EmptyCollections or a retrieve creates a new one. The
            ' error is then described in MATCH_ErrorText and rethrown as a PaymentException
            ' carrying oPayment, which only the merge loop sets.
            If Not mCol Is Nothing Then
                mCol = Nothing
            End If
            sMATCH_ErrorText = LRS(14001, LRS(14009)) & vbCrLf & vbCrLf
            ' The location is Err.Source for error 999 and BabelFiles otherwise, as in
            ' MATCH_SaveData.
            If Err.Number = 999 Then
                sMATCH_ErrorText = sMATCH_ErrorText & LRS(14002) & Err.Source & vbCrLf
            Else
                sMATCH_ErrorText = sMATCH_ErrorText & LRS(14002) & "BabelFiles" & vbCrLf
            End If

            sMATCH_ErrorText = sMATCH_ErrorText & LRS(14003) & ex.Message
            Throw New Payment.PaymentException("Method: BabelFiles.ISO20022_SaveData" & vbCrLf & ex.Message, ex, oPayment, "", "")

        Finally
            'Overholdes alltid begge, selvom retrieve feiler
            If oReader IsNot Nothing Then
                If Not oReader.IsClosed Then
                    oReader.Close()
                End If
                oReader = Nothing
            End If
            If oMyCommand IsNot Nothing Then
                oMyCommand.Dispose()
                oMyCommand = Nothing
            End If
            If oTransaction IsNot Nothing Then
                oTransaction.Dispose()
                oTransaction = Nothing
            End If

            ' Closes this method's connection on every path; the transaction disposed just before
            ' has rolled back anything not committed.
            If oConnection.State <> ConnectionState.Closed Then
                oConnection.Close()
            End If
            oConnection.Dispose()
            oConnection = Nothing
        End Try
        Return bSaveData
    End Function

    ''' <summary>
    ''' Account kinds: 4601 to 4603 are the Swedish bankgiro, bank account and plusgiro kinds and
    ''' 4701 the Norwegian one; 4604 and 4605 are separate kinds listed after the aliases.
    ''' </summary>
    Public Enum AccountType
        NoAccountType = 0
        SE_Bankgiro = 4601
        SE_Bankaccount = 4602
        SE_PlusGiro = 4603
        NO_Nets = 4701
        ' Names the customer treatments use for the kinds above, and the foreign transfer to a
        ' Swedish giro number.
        NotSpecified = NoAccountType
        ''' <summary>
        ''' The aliases share the values of the kinds above, so converting a stored number back to a
        ''' name yields only one of the names that hold it.
        ''' </summary>
        SE_None = NoAccountType
        Bankgiro = SE_Bankgiro
        BankgiroSE = SE_Bankgiro
        SE_BG = SE_Bankgiro
        BG = SE_Bankgiro
        Plusgiro = SE_PlusGiro
        PostgiroSE = SE_PlusGiro
        SE_Postgiro = SE_PlusGiro
        SE_PG = SE_PlusGiro
        PG = SE_PlusGiro
        SwedishClearingAccount = SE_Bankaccount
        BBAN = SE_Bankaccount
        SE_PGNumber_BGNumber = 4604
        IBAN = 4605
    End Enum

    ''' <summary>
    ''' Backup moments are numbered 1, 3, 5, 10 and 11 rather than consecutively.
    ''' </summary>
    Public Enum BackupType
        Unknown = 0
        BeforeImport = 1
        BeforeExport = 3
        AfterExport = 5
        FromSetup = 10
        Manual = 11 ' a copy the user asks for (File menu, copy the database)
    End Enum

    ''' <summary>
    ''' Some names share a number, for example ZENMETRO_GB and HSBC_UK are both 44001. A stored or
    ''' converted value cannot tell them apart.
    ''' </summary>
    Public Enum Bank
        ''' <summary>
        ''' Catch-all members end in 000 (31000, 36000, 42000, 44000, 45000, 46000, 47000, 49000),
        ''' and specific members count up from 001 under them.
        ''' </summary>
        No_Bank_Specified = 0
        Miderel_eGateway = 1
        Miderel_CorporateAccess = 2
        CitiDirect = 1001
        Standard_Chartered = 1003
        A_Dutch_bank = 31000
        ABN_Amro_NL = 31101
        Ing_Bank_NL = 31102
        Rabobank_NL = 31103
        A_Finnish_bank = 36000
        CommerzBank_PT = 35102
        BankOfCyprus = 35701
        Miderel_FI = 35801
        ZENMETRO_FI = 35802
        Danske_Bank_SF = 35803
        SEB_Finland = 35804
        ''' <summary>
        ''' Shares 36000 with A_Finnish_bank, so a stored 36000 converts back to only one of the two
        ''' names.
        ''' </summary>
        A_Hungarian_bank = 36000
        Citibank_H = 36001
        A_Czech_bank = 42000
        Citibank_CZ = 42001
        A_British_bank = 44000
        HSBC_UK = 44001
        Danske_Bank_UK = 44002
        A_Danish_bank = 45000
        Danske_Bank_dk = 45001
        Miderel_DK = 45002
        BG_Bank = 45003
        Sydbank = 45004
        JyskeBank = 45005
        ''' <summary>
        ''' Listed among the 45xxx members but valued 1002, in the low block next to the members
        ''' numbered 1001 and 1003.
        ''' </summary>
        Citibank = 1002
        A_Swedish_bank = 46000
        Svenska_Valvoro = 46001
        Miderel_SE = 46002
        SEB_SE = 46003
        Foreningssparebanken = 46004
        DnBNOR_SE = 46005
        DanskeBank_SE = 46006
        A_Norwegian_bank = 47000
        ZenmeTro = 47001
        Miderel_NO = 47002
        Valrobex_NOR = 47003
        Valvoro = 47004
        Fokus_Bank = 47005
        SEB_NO = 47006
        Danske_Bank_NO = 47007
        Sparebank1 = 47008
        Sparebanken_Midt_Norge = 47009
        BBS = 47010
        Fellesdata = 47011
        DnBNOR_INPS = 47012
        Swedbank = 47013
        BITS_NorwegianStandard = 47100
        ZENMETRO_GB = 44001
        ''' <summary>
        ''' Reuses 45001, already held by an earlier member, so the two cannot be told apart once
        ''' stored.
        ''' </summary>
        ZENMETRO_DK = 45001
        ''' <summary>
        ''' Likewise reuses 45005 from an earlier member.
        ''' </summary>
        SEB_DK = 45005
        A_German_bank = 49000
        DnBNOR_D = 49001
        CommerzBank_DE = 49002
        ZENMETRO_US = 10001
        SEB_PL = 48005
        HSBC_SG = 65001
        UBS_Bank_Switzerland = 41001
        SocieteGenerale_France = 33001
        ' Names the code uses: those that name a member above stand for it, the others have values
        ' of their own.
        Andre_NO = Sparebanken_Midt_Norge
        ''' <summary>
        ''' Names with values of their own start at 90002, above every base member, so none collides
        ''' with a base value; the remaining names here are aliases of base members.
        ''' </summary>
        BBS_000_Original = 90002
        BBS_FD = 90003
        BG_Norway = BG_Bank
        CBK_NOKLayer2 = 90005
        Citi_Bank_Hungary = 90006
        Citibank_CSOB = 90007
        Citibank_HU = 90008
        Danske_Bank_Denmark = 90009
        DnV_NO = A_Norwegian_bank
        Evry_AS = 90011
        HSBC_Finans_UK = 90012
        Miderel = Miderel_CorporateAccess
        Miderel_DK_BANKGIRO_GIROARBETSFORMIDLING_GENERAL_DK = 90014
        MiderelNO = 90015
        No_Mapping = 90016
        No_Nets_Avtalegiro = 90017
        No_Nets_Copy = 90018
        No_Telepay_Unik = 90019
        NOR_Bank = 90020
        SE_BBS = 90021
        SEB = 90022
        SEB_DE = 90023
        SG_Finans_NO = 90024
        SpareBank_NO = Sparebank1
        Storebrand = 90026
        Unknown = 90027
        Unknown_Norway = BITS_NorwegianStandard
        ZenmeTro_BGMAX = 90029
    End Enum

    ''' <summary>
    ''' Branch code kinds 0 to 11; the names after the comment either alias one of these or take
    ''' values from 13 up, with 17 to 19 and 22 unused.
    ''' </summary>
    Public Enum BankBranchType
        NoBranchType = 0
        SWIFT = 1
        Fedwire = 2
        SortCode = 3
        Bankleitzahl = 4
        Chips = 5
        US_ABA = 6
        Bankleitzahl_Austria = 7
        MEPS = 8
        BSB = 9
        CC = 10
        ZASortCode = 11
        ' Names the code uses: those that name a member above stand for it, the others have values
        ' of their own.
        Aba_No = Bankleitzahl_Austria
        ABACLEARING = 13
        CHATS = 14
        CREST = 15
        Domestic = 16
        EQUENS_Austria = Bankleitzahl_Austria
        EQUENS_Germany = Bankleitzahl
        FasterPayments = SortCode
        FEDABA = 20
        FinnishDomestic = 21
        FPID = SortCode
        FromBanksDatFile = 23
        IBAN = 24
        NationalBANK = 25
        NO = 26
        NoBIC = 27
        SGCode = 28
        SPKopen = 29
    End Enum

    ''' <summary>
    ''' Break levels 0 to 5, with no aliases.
    ''' </summary>
    Public Enum BreakLevel
        NoBreak = 0
        BreakOnAccountDay = 1
        BreakOnBatch = 2
        BreakOnPayment = 3
        BreakOnAccount = 4
        BreakOnClient = 5
    End Enum

    Public Enum ChequeType
        noCheque = 0
        SendToPayer = 1
        SendToReceiver = 2
        BuiltInCheque = 3
    End Enum

    Public Enum ControlLevel
        NoControl = 0
        NormalControl = 2
        TightControl = 4
    End Enum

    ''' <summary>
    ''' Single countries use 1 to 17, the groupings Scandinavia, Nordic and Baltic use 1001 to 1003,
    ''' and the countries outside Europe use 105, 110, 211, 212 and 301; the grouping members are
    ''' listed between the countries, not after them.
    ''' </summary>
    Public Enum CountryName
        Unknown = 0
        Norway = 1
        Sweden = 2
        Denmark = 3
        Scandinavia = 1001
        Finland = 4
        Iceland = 5
        Nordic = 1002
        Estonia = 6
        Latvia = 7
        Lithuania = 8
        Baltic = 1003
        Great_Britain = 9
        Ireland = 10
        Germany = 11
        Netherlands = 12
        Belgium = 13
        Luxemburg = 14
        France = 15
        Poland = 16
        Russia = 17
        Hong_Kong = 105
        Singapore = 110
        Canada = 211
        USA = 212
        Australia = 301
        ' Names the country lookups use for the countries above.
        GreatBritain = Great_Britain
        Luxembourg = Luxemburg
        HongKong = Hong_Kong
    End Enum

    ''' <summary>
    ''' Encodings 0 to 3; the two UTF-8 members differ in their names only by the byte order mark.
    ''' </summary>
    Public Enum Encoding
        No_Specific_Encoding = 0
        ASCII = 1
        UTF_8WithoutBOM = 2
        UTF_8WithBOM = 3
    End Enum

    ''' <summary>
    ''' Error numbers raised on the files' contents: an account that fits no pattern (its message is
    ''' text 60152).
    ''' </summary>
    Public Enum FileErrors
        InvalidAccount = 60152
    End Enum

    ''' <summary>
    ''' Base formats fall in blocks: 0 to 155, 501 to 508, 901 to 909, 987 to 999, 1001 to 1218,
    ''' 1501 to 1512 and 1801 to 1849, with a few unused numbers inside the blocks.
    ''' </summary>
    Public Enum FileType
        Unknown = 0
        OCR = 1
        AutoGiro = 2
        Dirrem = 3
        Telepay = 4
        coda = 5
        PostbOCROld = 6
        AutogiroEngangs = 7
        TelepayTBIO = 8
        ErhvervsGiro_Udbetaling = 9
        Leverantorsbetalningar = 10
        Valvoro_DK_Domestic = 11
        OCR_Simulated = 12
        HDP_Citibank = 13
        MiderelUnitel = 14
        TBIXML = 15
        OCR_Bankgirot = 16
        OCR_Postgirot = 17
        Czech_payments_Citibank = 18
        ZenmeTro_TBIW_Standard = 19
        DTAUS = 20
        ShipNet = 21
        CitiDirect_US_Flat_File = 22
        DanskeBankTeleService = 23
        BACS_For_TBI = 24
        First_Union_ACH = 25
        ZenmeTroNattsafe = 26
        SecuritasNattsafe = 27
        Navision_for_SI_Data = 28
        MT940 = 29
        DanskeBankLokaleDanske = 30
        DnBTBUKIncoming = 31
        PelnoVik_Innbetaling = 32
        Telepay2 = 33
        DnBNOR_TBIW_Denmark = 34
        LM_Domestic_Finland = 35
        LUM_International_Finland = 36
        PBS = 37
        bec = 38
        Excel = 39
        Sydbank = 40
        SEK2 = 41
        DnBTBWK = 42
        Bellin_TRDB_RAXCM = 43
        MiderelDK_EDI = 44
        Excel_XLS = 45
        Bankdata_DK = 46
        SEBScreen_International = 47
        SEBScreen_Denmark = 48
        SEBScreen_Germany = 49
        Bankdata_DK_4_45 = 50
        Avprickning = 51
        OCR_Bankgirot_Simulated = 52
        Miderel_Innbet_Ktoinf_utl = 53
        Bankdata_DK_45 = 54
        TellerXML = 55
        BOLS = 56
        Nacha = 57
        PTG = 58
        Periodiska_Betalningar = 59
        SEB_Screen = 60
        HB_GlobalOnline_MT101 = 61
        BankOfAmerica_UK = 62
        HSBC_iFile = 63
        BAILockBox = 64
        MT940E_Handelbanken = 65
        PelnoVik_Mapped_Out = 66
        KLINK_ExcelUtbetaling = 67
        DnBNOR_UK_Standard = 68
        PayEx_CSV = 69
        Erhvervsformat_BEC_DK = 70
        TelepayPlus = 71
        Autogiro_Bankgirot = 72
        MT940E_Handelbanken_DEBANDCRED = 73
        BgMax = 74
        StandardSeparatedExport = 75
        AgressoGL = 76
        MT101 = 77
        ABNAmro_BTL91 = 78
        Valvoro_Bankavstemming = 79
        ABA_Australia = 80
        Australia_Excel_XLS = 81
        SAP_PAYEXT_PEXR2002 = 82
        GiroDirekt_Plusgiro = 83
        DTAZV = 84
        ISABEL_APS130_Foreign = 85
        SebScreen_Finland = 86
        Excel_Export = 87
        Pain001 = 88
        Bacstel = 89
        Pain002 = 90
        Pain002_Rejected = 91
        MT100 = 92
        Camt054_Outgoing = 93
        Camt054_Incoming = 94
        Camt054 = 95
        Camt053 = 96
        GenericXML = 97
        SEB_CI_Incoming = 98
        GenericText = 99
        DanskeBankCollection = 100
        DanskeBankColDebitor = 101
        Avtalegiro = 102
        SEBScreen_UK = 103
        Miderel_SE_Plusgirot_FakturabetalningService = 104
        Total_IN = 105
        Nets_Export = 106
        SEB_Sisu = 107
        MT940_DebitsOnly = 108
        Camt053_Outgoing = 109
        Camt053_Incoming = 110
        MiderelCorporateFilePayments = 111
        ''' <summary>
        ''' Holds 115 although listed before the member with 112; the place in the list says nothing
        ''' about the value.
        ''' </summary>
        KAR_kontovask_Nets_AccountOwner = 115
        KAR_kontovask_Nets_AccountPayment = 112
        PelnoVik_Innbetaling_ver2 = 113
        SPISU = 114
        BankAxess_DebitCard_XLS = 116
        Swedbank_CardReconciliation = 117
        DanskeBankFinland = 118
        Commerzbank_CSV_Incoming = 119
        BGAutogiro = 120
        JPMorgan_Norway = 121
        Vipps_XML = 122
        Telepay_Split_TBMITBRI = 123
        SG_CSV_Incoming = 125
        Bambora_XML = 126
        ZENMETROSingapore_Standard = 127
        Corporate_Banking_Interbancario = 128
        Sage_Salaries = 129
        Klarna_XML = 130
        HSBC_SG_ACH = 131
        HSBC_SG_INT = 132
        HSBC_GB_ACH = 133
        HSBC_GB_INT = 134
        Payex_XML = 135
        Vipps_Excel = 136
        Evdarel_Innbetaling = 137
        Excel_Incoming_DIV = 138
        DanskeBankSweden = 139
        Evdarel_Gebyr = 140
        Adyen_XML = 141
        RENLENEX_SG = 142
        TellerCardXML = 143
        eFaktura_e2b = 144
        KTL = 145
        TITO = 146
        PowerOfficeGo = 147
        Betalingsservice_0602 = 148
        MiderelSecureEnvelope = 149
        NavigaIncoming = 150
        SI_XML = 151
        Camt054_Merged = 152
        Auth001 = 153
        Bambora_CSV = 154
        Swedbank_SUS = 155
        ''' <summary>
        ''' The 501 to 508 block; several names in the alias section below map onto these members.
        ''' </summary>
        CREMUL = 501
        PAYMUL = 502
        BANSTA = 503
        DEBMUL = 504
        CONTRL = 505
        PAYMULAutack = 506
        COACSU = 507
        BANSTA_Negative = 508
        SGClientCSVOCROnly = 901
        RTV2 = 902
        EvleVel_OCR = 903
        OCR_Bankgirot_As_Message = 904
        BAILockBoxACH = 905
        BAILockBoxMT940 = 906
        SybeVel_Registrert = 907
        TellerXMLNew = 908
        RTVAltInn = 909
        BB_AutoDetect_Outgoing_ISO20022 = 987
        PelnoVik_BackPayment = 988
        Visma_Database = 989
        BB_AutoDetect_Outgoing = 990
        EmptyFileFormat = 991
        Database_Innbetaling = 992
        SG_SaldoFil_Aq_CSV = 993
        SG_SaldoFil_Aq_Fixed = 994
        OCR_Bankgirot_Simulated_KID = 995
        OCR_Simulated_KID = 996
        OneTimeFormat = 997
        Database = 998
        ReportOnly = 999
        CapsyAG = 1001
        MitavioMediaExcel = 1002
        NortalixExcel = 1003
        CREMULIntern = 1004
        Telepay_BETFOR0099 = 1005
        ISS_SDV = 1006
        LHLEkstern = 1007
        ISS_LonnsTrekk = 1008
        SRI_Access = 1009
        SRI_AccessReturn = 1010
        eCommerce_Logistics = 1011
        Caltetia = 1012
        WelteRix = 1013
        BriraRix = 1014
        TelepayUNIX = 1015
        VB_Internal = 1016
        Velvera = 1017
        GarrofenAutogiro = 1018
        ISS_Paleggstrekk = 1019
        MMM_Reiseregning = 1020
        DravobexInnbetaling = 1021
        OCR_For_BKK = 1022
        Navision_SIData_Reskontro = 1023
        BACS_for_Agresso = 1024
        CyraTorExcel = 1025
        ZenmeTroStockholmExcel = 1026
        QXLOCR = 1027
        IxvaLio = 1028
        Tormefen_Singapore_Salary = 1029
        File_to_DnBNOR_Hamburg = 1030
        Visma_Global = 1031
        pgs = 1032
        Eldatix_Tamrock = 1033
        NCL = 1034
        Albelio_XML = 1035
        RTV = 1036
        PINK_LAAN = 1037
        Agresso_Evdarel = 1038
        Elravia_Scotland = 1039
        GarvoNex_Incoming = 1040
        Quatetro_Norge = 1041
        LansaliaSingapore = 1042
        PGSUK_Salary = 1043
        CydazoSG_Salary = 1044
        Velsavo = 1045
        Jalvemex_ACH = 1046
        Visma_Business = 1047
        Sage_UK_Bacs = 1048
        MELVENIX_Germany = 1049
        Axapta_TelreNor = 1050
        FentaNor = 1051
        Navision_DradeVio = 1052
        NSA = 1053
        VelrizaOutgoing = 1054
        VelraRa = 1055
        Garnoto_K90 = 1056
        QUANERIABOLS = 1057
        VelrizaIncoming = 1058
        VelrizaIncomingOCR = 1059
        SG_ClientReporting = 1060
        SGClientCSVNotOCR = 1061
        SI_SIRI = 1062
        Politiets_CSV = 1063
        QuaneRia_Faktura = 1064
        AIG_Account = 1065
        CyroroInnbet = 1066
        ZalneNiaFactoring = 1067
        OPrivolorSingapore = 1068
        ZalneniaCustomerFile = 1069
        QuaneRia_Kunde = 1070
        WritePolitietsFellesForbund_Visma_Global = 1071
        Zalvozo_fondene = 1072
        QuaneRiaInvoicefileCopying = 1073
        EXCEL_Innbetaling = 1074
        SG_0000778_TalviRa = 1075
        SG_0000127_MelnoVexFactoring = 1076
        SG_0000127_MelnoVexCustomer = 1077
        DnBNORUS_ACH_Incoming = 1078
        Velvirel = 1079
        SG_0001327_PelleVexFactoring = 1080
        SG_DirekteBetalingsbrev = 1081
        PGS_Sweden = 1082
        Zenrevel_Retur = 1083
        Silver_XML = 1084
        Valrobex_S2000_PAYMUL = 1085
        EvleVel = 1086
        Valrobex_S2000_BANSTA = 1087
        Valrobex_S2000_DEBMUL = 1088
        SG_SaldoFil_Aq = 1089
        SG_SaldoFil_Kunde = 1090
        SG_FakturaHistorikFil_Aq = 1091
        SG_FakturaHistorikkFil_Kunde = 1092
        DorrorelSingapore = 1093
        SG_0004889_ValmevelFactoring = 1095
        SG_0004193_PeldeRoFactoring = 1096
        SG_0001471_DalrorelFactoring = 1097
        SG_0001471_DalrorelCustomer = 1098
        SG_ZenvaLia_Factoring = 1099
        Valrobex_S2000_CREMUL = 1100
        SG_0001217_ZennonoFactoring = 1101
        Valrobex_S2000_CONTRL = 1102
        SG_0000032_TalviRaSYD = 1103
        SybeVel_bankavst = 1104
        Base64Importfile = 1105
        Base64Exportfile = 1106
        Renberex_UK = 1107
        Axapta_Hands = 1108
        CyroraExcel_XLS = 1109
        DnBNOR_US_Penta = 1110
        RalnoFen_CREMUL = 1111
        Alliance_Apotek = 1112
        RECSingapore = 1113
        MelveNix_UK_Sage = 1114
        Formula_B9000 = 1115
        OCR_Santander = 1116
        Ralvador_Wages = 1117
        VelreTec_BACS = 1118
        Alnetro_Remittering = 1119
        Valrobex_Utbytte = 1120
        EvdarelInkasso_TNT = 1121
        DnBNORUS_ACH_Matching = 1122
        Lanvitix_Salary_FI = 1123
        INS2000 = 1124
        SolrotixCanadaSalary = 1125
        OdinFakeExport = 1126
        OCR_Gardavex_AF = 1127
        XML_Gardavex = 1128
        DnBNOR_Connect_Test = 1129
        AccountControl = 1130
        Gardavex_Ralvinex = 1131
        VelviMex = 1132
        Garnenix_XLS = 1133
        GC_Galtarel_UK = 1134
        FenbeZa_UK = 1135
        MT942_Odin = 1136
        MelveNix_UK_BACS = 1137
        Zaldenia_UK_Bacs = 1138
        Givertelefon = 1139
        ZalraVio_UK = 1140
        DRADERA_Ax = 1141
        CremulSplitted = 1142
        Almevio_UK = 1143
        Teldafen_UK = 1144
        Wachovia_820_Receivables = 1145
        eGlobal = 1146
        DnBNOR_US_ACH_820 = 1147
        Velrera_UK = 1148
        Syronex = 1149
        Tordenor_utbetaling = 1150
        eFaktura_b2b_Splitted = 1151
        Comarch_Incoming = 1152
        Alnetro_netting = 1153
        Connect_WCF = 1154
        Connect_WCF_Remit = 1155
        Valrobex_S2000_FINSTA = 1157
        Dorbevio_Salary_UK = 1156
        TGS_UK = 1158
        Spike_UK = 1159
        Pelvenor_UK = 1160
        Faroe = 1161
        ZenvaDex = 1162
        ObvoNex_UK = 1163
        SageReport = 1164
        Elavon_Specification = 1165
        Rapp_Zenreria_Bacs = 1166
        DaldeTra_UK = 1167
        Valletec_IFS = 1168
        Infotjenester = 1169
        Visma_Collectors_innbetaling = 1170
        Pelvenor_Scotland = 1171
        LansaliaSingaporeG3 = 1172
        ObvoNex_Evriren = 1173
        Zennolor_Oil = 1174
        Agresso_Evdemex = 1175
        Ins2000_Instech_InPayment = 1176
        Valrobex_kontovask = 1177
        Archer_US_CSV = 1178
        Evdemex_Order = 1179
        Axapta_Pelnerix = 1180
        VelreraBACS = 1181
        MellaRio = 1182
        Pain001_SplitFIDKSE_AndOthers = 1183
        TelepayDOIN = 1184
        NHC_Philippines = 1185
        Dravobex_CSV_Import = 1186
        DOF_Supplier = 1187
        DOF_Salary = 1188
        NetSuite = 1189
        MySoftCRM = 1190
        XLedger = 1191
        Elavon_2017 = 1192
        FlyWire = 1193
        LanroVik_BACS = 1194
        Fabriken_SGFEQ = 1195
        PayPal_EvriTor = 1196
        Telepay_Split_TBMITBRI_AND_DOIN = 1197
        ApticIPCXML = 1198
        Garlavia_BACS = 1199
        Confide_Excel = 1200
        Quatavia = 1201
        CyveNia_XML_Nets = 1202
        Belbefen_BACS = 1203
        Vipps_Nets = 1204
        Camt054_Alretix = 1205
        Maconomy = 1206
        Sanitetsforeningen = 1207
        Utleiemegleren = 1208
        TridentSalary = 1209
        RennoRen_Matched = 1210
        RennoRen_UnMatched = 1211
        Ralraren_Internal = 1212
        Auth002_Melvario = 1214
        Garnoto_K90_Utland = 1215
        Garnoto_migrering = 1216
        Evdemex_NetsEasy = 1217
        Garnoto_TestMigrering = 1218
        ''' <summary>
        ''' 1501 to 1512 form a block of their own after the 1001 to 1218 block.
        ''' </summary>
        TBI_General = 1501
        TBI_FI = 1502
        TBI_ACH = 1503
        TBI_Salary = 1504
        TBI_Reference = 1505
        tbi_local = 1506
        SG_FakturaFil_Aq_CSV = 1510
        Auth002_Melvario_Rejected = 1511
        Garnoto_K90GL = 1512
        ''' <summary>
        ''' 1801 to 1849 is the block of formats sharing one name prefix; many aliases below point
        ''' into it.
        ''' </summary>
        ValrobexJDE_Basware = 1801
        ValrobexJDE_FileNet = 1802
        ValrobexJDE_HB01 = 1803
        ValrobexJDE_A1 = 1804
        ValrobexF2100_SE_DK = 1806
        ValrobexJDE_P2000 = 1807
        ValrobexJDE_CSV_S12 = 1808
        ValrobexJDE_P2000_NY = 1809
        ValrobexJDE_Basware_XML = 1810
        ValrobexJDE_Accounts_XML = 1811
        ValrobexJDE_Costcenters_XML = 1812
        ValrobexJDE_Suppliers_XML = 1813
        ValrobexJDE_UAccounts_XML = 1814
        ValrobexJDE_UnderRegnskap_XML = 1815
        ValrobexJDE_Users_XML = 1816
        ValrobexJDE_AdvancedPermissions_XML = 1817
        ValrobexJDE_HB01_H1 = 1818
        ValrobexJDE_GL02b = 1819
        ValrobexJDE_GL02_SYS = 1820
        ValrobexJDE_XLedger_Accounts_XML = 1821
        ValrobexJDE_XLedger_Costcenters_XML = 1822
        ValrobexJDE_XLedger_Underregnskap_XML = 1823
        ValrobexJDE_XLedger_Suppliers_XML = 1824
        ValrobexJDE_Basware_GL02_XML = 1825
        ValrobexJDE_FileNet_XLedger = 1826
        ValrobexJDE_GL02_SYSandAP02 = 1827
        ValrobexJDE_F2100_SE_DK_GL02b = 1828
        ValrobexJDE_Aditro = 1829
        ValrobexJDE_AdvancedPermissionsXLedger_XML = 1830
        ValrobexJDE_IDIT = 1831
        ValrobexJDE_P2000_XLedger = 1832
        ValrobexJDE_INPAS = 1833
        ValrobexJDE_NICE = 1834
        ValrobexJDE_TIA = 1835
        ValrobexJDE_GL02b_Input = 1836
        ValrobexJDE_PenSam = 1837
        ValrobexJDE_GoudaFaktura_DK = 1838
        ValrobexJDE_GoudaNets_DK = 1839
        ValrobexJDE_GoudaFaktura_FI = 1840
        ValrobexJDE_GoudaFaktura_NL = 1841
        ValrobexJDE_GoudaFaktura_NO = 1842
        ValrobexJDE_GoudaFaktura_NO_A = 1843
        ValrobexJDE_GoudaFaktura_SE = 1844
        ValrobexJDE_GoudaFaktura_SE_A = 1845
        ValrobexJDE_GoudaNets_NO = 1846
        ValrobexJDE_GoudaNets_SE = 1847
        ValrobexJDE_GoudaFIKC5 = 1848
        ValrobexJDE_GoudaOCRBBS = 1849
        ' Names the code uses for formats: those that name a member above stand for it (README),
        ' the other formats have values of their own.
        A03 = PAYMUL
        ''' <summary>
        ''' From here on each name either equals a member above and shares its number, or takes a
        ''' number of its own from 5009 upward, above every base value (the highest is 1849).
        ''' Example: A03 holds 502 like PAYMUL, while Backup_Andre holds 5018 and matches no base
        ''' member.
        ''' </summary>
        ABNAMRO = VelrizaIncoming
        ABNAMRO_GEAC = ABNAmro_BTL91
        ABNAMROACKXLS = Excel
        AdeccoNorsk = Total_IN
        Altinn_RKBF = RTVAltInn
        AUSTRALIA_EXCEL_XLSX = Excel_XLS
        AUTHnative = Auth001
        Autogiro_AvtaleGiro = 5009
        AutogiroTelepay = AutoGiro
        AutogiroTelepay2 = AutogiroEngangs
        Avtalegiro_Eksternt = Avtalegiro
        AvtaleGiroTelepay = DnBTBUKIncoming
        AvtaleGiroTelepayECG = Telepay
        AvtaleGiroTelepayTK = TelepayPlus
        AvtalegiroWin = Valvoro_DK_Domestic
        BabelImportOut = Leverantorsbetalningar
        Backup_Andre = 5018
        Bacs = 5019
        BAHAMAS = MT940
        Bambora_Online_Klarna = Bambora_CSV
        Bank_DK_BankReport = 5022
        Bank_of_syvde_NO = 5023
        BankAxess_TeleService = 5024
        BankAxessEforsikringDebitCardXLS = BankAxess_DebitCard_XLS
        Bankdata = CitiDirect_US_Flat_File
        Bankgirosystemet_bet_utfall = PTG
        Bankgirot = 5028
        Bankgirot_CMBO = DanskeBankLokaleDanske
        Banqsoft_FileService = BOLS
        BBS = 5031
        Beldevel_UK = Faroe
        BELNEZA_UK = TGS_UK
        BelraRenUK = DaldeTra_UK
        BgMax_Avvist = 5035
        BgMax_Feil_i_Mapping = 5036
        BgMax_KID_Avvist = 5037
        BgMaxStandard = 5038
        BhgTicket = Evdarel_Gebyr
        BlackeRockHoldCoUK = ZalneNiaFactoring
        BOLS_med_avstemningscode = BOLS
        CalnoTix = NCL
        CalviNo_SWIFT_LB_ITLApply = 5043
        CalvoRa_UK = Rapp_Zenreria_Bacs
        Camt054_Bama = Camt054_Alretix
        Camt054WPG = Leverantorsbetalningar
        CatoCSV = Ralraren_Internal
        CitiDirectUSCCD = CitiDirect_US_Flat_File
        CitiDirectUSCTX = 5049
        Comfort = SEB_CI_Incoming
        Complete_Basware = Avprickning
        ControlConsultExcel = 5052
        CREMUL_OCR_IN = 5053
        CREMUL_OLD_EXCEL = 5054
        CREMUL_TBIO = 5055
        CSV_ITConnection = TITO
        CSV_Vipps = Vipps_Excel
        CustomerCreditReport = CREMUL
        CustomerReport = DEBMUL
        CustomerStatusreport = CONTRL
        Danske_Bank_Telecash = DanskeBankTeleService
        Danske_Girobetalinger_PRO_02 = 5062
        DanskeBank_Finland_GS274 = 5063
        DIIF_Excel_xls = Excel_XLS
        DirekteRemittering = Dirrem
        DirremTelepay = Dirrem
        DnBNOR = 5067
        DnBNOR_BankLavkost = 5068
        DnBNOR_Innbetalingsservice_Telepay2 = Camt054_Outgoing
        DnBNOR_TBU_Sweden = DnBTBUKIncoming
        DnBNORTWBK_Sweden = DnBTBWK
        DnBNORUS_ACH_Return = DnBNORUS_ACH_Matching
        DnBNORUS_CCD_AR = DnBNOR_US_Penta
        DnBNORUS_CCD_AR_EUR = 5074
        DnBNORUS_CCD_AR_Multi = 5075
        DrataLio = MT942_Odin
        Easycash = Alnetro_netting
        Elavon = Elavon_Specification
        Elavon_Report = Elavon_Specification
        EldatixZaldavo = Eldatix_Tamrock
        ElraLor = RTV
        EmptyFile = EmptyFileFormat
        Energikonto_Utbetaling = 5083
        Euroline = Bambora_XML
        Excel2015 = Garnoto_K90_Utland
        Excel_CoDelivery_DnBNOR = 5086
        Excel_EvriLia = Jalvemex_ACH
        Excel_Incoming = Excel_Incoming_DIV
        Excel_Innbetaling_Garnoto = Garnoto_TestMigrering
        Excel_Innbetaling_Nets = Evdemex_NetsEasy
        Excel_Innbetalingsliste = Ralraren_Internal
        Excel_Innbetalingsliste_Eika_Skogsbruk = Garnoto_TestMigrering
        Excel_Innbetalingsliste_Exact = Evdemex_NetsEasy
        Excel_Innbetalingsliste_Guatemala = EXCEL_Innbetaling
        Excel_NoTrans_NO = 5095
        Excel_PMJ = Eldatix_Tamrock
        Excel_TabSeparated_Innbetalinger = 5097
        Excel_XLSX = BankAxess_DebitCard_XLS
        ExcelIncoming_XLS = Excel_Incoming_DIV
        ExcelInnbetaling_Nets = Evdemex_NetsEasy
        ExcelInnbetaling_Vipps = Garnoto_TestMigrering
        ExcelInnbetaling_XLSX = Ralraren_Internal
        ExcelUtbetaling = Garnoto_K90_Utland
        Fakturabanken_Outgoing = ISABEL_APS130_Foreign
        FellesdatafilIN = 5105
        FileTypeBoth = 5106
        FileTypeIn = 5107
        FileTypeInReturn = 5108
        FileTypeOut = 5109
        FileTypeOutReturn = 5110
        FIN30 = 5111
        Finland = 5112
        Finland813 = 5113
        Finland_OLD = SEK2
        Finland_SE_Direct_Sisu = SEB_Sisu
        Finland_Sepa = Camt053_Outgoing
        FinlandUS = MT940E_Handelbanken
        Finnish_FUK = 5118
        FinnPlan = 5119
        FinnsvisCSV = DTAZV
        FinvoiceIso20022Pain002 = 5121
        FormatUnderDevelopment = Evdemex_NetsEasy
        GARVETRA_Philippines = NHC_Philippines
        GenericAutogiroHeader = Autogiro_Bankgirot
        Hexagon = PGSUK_Salary
        Hiacc_Posten = SecuritasNattsafe
        HomeAllotment = Velsavo
        ICA_Payment_EU = 5128
        IDEA = 5129
        IncomingPayment = 5130
        InfoServiceGiro = PTG
        IrisGiro = QuaneRia_Faktura
        IrisInvoice = Miderel_Innbet_Ktoinf_utl
        Isabel_Outgoing = bec
        ISO20022 = 5135
        ISO20022_BTG = 5136
        ISO20022_Camt029 = 5137
        ISO20022_Camt054_NL_ING = 5138
        ISO20022_Camt055 = 5139
        ISO20022_Camt056 = 5140
        ISO20022_Camt54 = Australia_Excel_XLS
        ISO20022_camt_053_001_02 = Camt053
        ISO20022_camt_053_001_02_ISOStrict = Camt053_Incoming
        ISO20022_camt_053_001_02_NoKID = Camt053_Outgoing
        ISO20022_camt_054_001_02 = Camt054
        ISO20022_camt_054_001_02_ISOStrict = Camt054_Outgoing
        ISO20022_camt_054_001_02_NoKID = Camt054_Incoming
        ISO20022_camt_054_001_02_Sisu = Camt054_Merged
        ISO20022_camt_054_001_08 = 5149
        ISO20022_DB_POBSreimport = 5150
        ISO20022_NDEAcrLevel = 5151
        ISO20022_Pain = Pain001
        ISO20022_pain_001_001_02 = Pain001
        ISO20022_pain_002_001_03 = Pain002
        ISO20022_Telepay = 5155
        ISO20022_Telepay2 = 5156
        ISO8859_1_SE = LUM_International_Finland
        ISO_RTV = 5158
        ISS_Palkka = pgs
        ITConnectionKTL1005 = KTL
        JALMETRO_Salary = DOF_Salary
        JALMETRO_Supplier = DOF_Supplier
        JDE_GoudaFaktura_NO_Innland_Out = ValrobexJDE_GoudaFaktura_NO
        JDE_GoudaNets_DK_Out = ValrobexJDE_GoudaNets_DK
        JDE_GoudaNets_NO_Innland_Out = ValrobexJDE_GoudaNets_NO
        JDE_GoudaNets_SE_Out = ValrobexJDE_GoudaNets_SE
        Klink_Excelutbetaling_Mulitpayments_XLSX = 5167
        KontovaskNets = KAR_kontovask_Nets_AccountOwner
        KontovaskNets_ISOLatin = KAR_kontovask_Nets_AccountPayment
        LanreNo = 5170
        LansaliaSingapore_Salary = LansaliaSingaporeG3
        LevBet = 5172
        Leverantorsbetalningar_TelepayPlus = Leverantorsbetalningar
        LocalDanskeBank_Incoming = DnBNOR_TBIW_Denmark
        LON = 5175
        LormemexAutomotive_BACS_MT103 = VelreTec_BACS
        LUM_Domestic_Finland = LUM_International_Finland
        MedMera = Swedbank_CardReconciliation
        MELREMEX_LonnsTrekk = ISS_LonnsTrekk
        MELREMEX_Paleggstrekk = ISS_Paleggstrekk
        MELREMEX_SDV = ISS_SDV
        MELVENIX_Klink_Excel_utbetlaling = 5182
        Miderel_LsMax = 5183
        Miderel_Paymentfile = 5184
        Miderel_PlusGiro_Avstemming = 5185
        Miderel_Plusgiro_FakturabetalningServiceRedovisning = Miderel_SE_Plusgirot_FakturabetalningService
        Miderel_SEPA = 5187
        MiderelCorporate = 5188
        MiderelStorebrand = DnBTBWK
        MineRen = NSA
        ModulProfiler = Garnoto_migrering
        MT940_DnBNOR_International = MT940_DebitsOnly
        MT940_E_Valvoro = MT940E_Handelbanken
        MT940_E_Valvoro_NorskAvstemming = MT940E_Handelbanken_DEBANDCRED
        MT940_Miderel = MT940
        MT940_Miderel_NoKID = MT940_DebitsOnly
        MT940_Valvoro_Kredittkort = MT940E_Handelbanken
        MT940_Valvoro_Norway_MT940E = MT940E_Handelbanken_DEBANDCRED
        MT942 = MT101
        Navision_NorvoVia_Reskontro = Navision_SIData_Reskontro
        Navision_SyvozaJalnevo = 5201
        NavisionNorvoViaReskontro = Navision_SIData_Reskontro
        Nets_AvtaleGiro = Telepay2
        NetsNotification = 5204
        No2DigitTBWKOutgoing = KTL
        NoImport = 5206
        NoMatch = 5207
        NoRecords = 5208
        Norwegian = coda
        NORWEGIAN_AG_UK = DnBNORUS_ACH_Matching
        NorwegianAutogiroReturn = 5211
        NorwegianGiro = 5212
        OBSADEX_Excel = KLINK_ExcelUtbetaling
        OBSADEX_ExcelUtbetaling = KLINK_ExcelUtbetaling
        OBSADEX_ExcelUtbetaling_C = SybeVel_Registrert
        ObvoNex_Moorbrook_UK = ObvoNex_Evriren
        OCBCSGStraightDebit = RENLENEX_SG
        OCR_Bankgirot_Avvist = OCR_Bankgirot_As_Message
        OCR_Bankgirot_Testing = OCR_Bankgirot_As_Message
        OCR_CMM = DanskeBankTeleService
        OCR_SaveAsHugin = 5221
        OCR_Telepay = OCR
        OCR_Telepay2 = 5223
        OCR_ZENMETRO_CSV = 5224
        OCRK_DnBNOR_csv = 5225
        OCRPayments = 5226
        Omustad_Singapore_Salary = OPrivolorSingapore
        OnePayCamt053 = SebScreen_Finland
        Output_Bergen_Sparebank_Avstemming_Coda = 5229
        Pain002_001 = 5230
        Pain008_Miderel_Norway = 5231
        Pain008nb = 5232
        Pain_00200103 = BANSTA
        PaymentSolution = Miderel_SE_Plusgirot_FakturabetalningService
        PelnoVik_BANSTA = BANSTA
        PelnoVik_CREMUL = CREMUL
        PelnoVik_DEBMUL = DEBMUL
        PelnoVik_MO_CSV = 5238
        PelnoVik_PAYMUL = PAYMUL
        PelnoVikDatabase = 5240
        Peppol_Eformidling_Outgoing = SI_XML
        Pridelix = Givertelefon
        Pronto = ZenmeTroNattsafe
        Pronto_OLD_BS50 = AutogiroEngangs
        QuaneRia_Factoring = QuaneRia_Faktura
        QuaneRia_FakturaHistorikkAq = SG_FakturaHistorikFil_Aq
        QuaneRia_NOR_Factoring = SG_ZenvaLia_Factoring
        QuaneRia_Saldo_Aq = SG_SaldoFil_Aq
        QuaneRia_SaldoAq = SG_SaldoFil_Aq
        QuaneRiaBgMax = 5250
        QuaneRiaFactoring = QuaneRia_Faktura
        RENLENEX = OCR_Bankgirot
        RENLENEX_SG_Giro_Return = RENLENEX_SG
        Rensalia = 5254
        Reskontro_Tall_ZENMETRO_BI = 5255
        RKBF = RTV
        RKBF_Slovenia = RTV2
        SAP_DnBNOR_Stockholm = ZenmeTroStockholmExcel
        SAP_Payext_PEXR2002_Factoring = SAP_PAYEXT_PEXR2002
        SDC = SG_ClientReporting
        SDO = 5261
        SEB_BS3 = SEB_CI_Incoming
        SennComCSV = Garnoto_TestMigrering
        SEPA = 5264
        SG_0000032_CustomerFile = SG_0000032_TalviRaSYD
        SG_0000778_TalviRa_CustomerFile = SG_0000778_TalviRa
        SG_0000778_TalviRaCustomer = SG_0000032_TalviRaSYD
        SG_0000778_TalviRaFactoring = SG_0000778_TalviRa
        SG_0004193_PeldeRoCustomer = SG_0004193_PeldeRoFactoring
        SG_0004193_Peldetia_Ramme_CustomerFile = SG_0004193_PeldeRoFactoring
        SG_0004889_Valmevel_CustomerFile = SG_0004889_ValmevelFactoring
        SG_0004889_ValmevelCustomer = SG_0004889_ValmevelFactoring
        SG_Finans_Camt053 = 5273
        SGClick = QuaneRia_Kunde
        SGFinans_equation = Excel_Incoming_DIV
        SGFinans_equation_T00 = TITO
        SGFinans_INN = KLINK_ExcelUtbetaling
        SGFinans_Outgoing = GiroDirekt_Plusgiro
        Shipnet_Stocksund = 5279
        SISMO = 5280
        SISMO_Excel = 5281
        Sisu = QUANERIABOLS
        SpecialCodata = Nacha
        Standard_Domestic_NACIB4 = EvleVel_OCR
        STORA = 5285
        Storebrand_csv = ControlConsultExcel
        StorebrandG = Valrobex_S2000_PAYMUL
        Strex = Elavon_2017
        SWIFT = 5289
        Swift_MT101_No = MiderelCorporateFilePayments
        Sydbank_SWIFT = Bankdata_DK_4_45
        SydbankLB = Bankdata_DK_4_45
        TBIO = 5293
        TBIO_AvtaleGiro = 5294
        TBIO_Danske = DnBNOR_TBIW_Denmark
        Telepay2_AvtaleGiro = AutoGiro
        Telepay2_Div = TelepayPlus
        Telepay2_OCR = ErhvervsGiro_Udbetaling
        Telepay2_With_Plus = TelepayPlus
        Telepay2AccountsReceivable = 5300
        Telepay2PlussGarnoto = 5301
        Telepay_DnBNOR_Valroza = 5302
        Telepay_DnBNOR_YtelserT04 = 5303
        Telepay_EDI_BankStatement = BANSTA
        Telepay_EDI_Contrl = CONTRL
        Telepay_EDI_CreditTransfer = CREMUL
        Telepay_EDI_DirectDebit = DEBMUL
        Telepay_EDI_IncomingPayment = PAYMUL
        Telepay_EDI_Informasjon = COACSU
        Telepay_OLD = Dirrem
        Telepay_TBIO_26529868 = TBIXML
        Telepay_TBIO_Pain001 = Tordenor_utbetaling
        Telepay_WinScp_DnBNOR_Valroza = TelepayTBIO
        Teltara_UK_Sisu = 5314
        TemenosCSV = Sydbank
        TEXT_Leverandorbetalinger = 5316
        TIA_HR_AutoPay_VIZMA_CSV = 5317
        TicketMaster = 5318
        TKF_Pilot = MiderelUnitel
        TollcanCSV = Quatetro_Norge
        Tormefen_Singapore_Salary_Belgium_Denmark_NorgeSkan_Hong_Kong = Tormefen_Singapore_Salary
        Torsatia_Pliktarbeider = 5322
        TOTAL_ReceivablesDetail = Total_IN
        UN_Generic = 5324
        UTF8_SE = LM_Domestic_Finland
        VALMELOR = pgs
        VALMELOR_Quabeto = PGS_Sweden
        VALMELOR_Sweden = PGS_Sweden
        Valrobex_GoudaFaktura_achterstallig = ValrobexJDE_GoudaFaktura_FI
        Valrobex_GoudaFaktura_C5_MultiPay_BBS = ValrobexJDE_GoudaOCRBBS
        Valrobex_GoudaFaktura_koppelingsbericht = ValrobexJDE_GoudaFaktura_NL
        Valrobex_GoudaFaktura_kopschade = ValrobexJDE_GoudaFaktura_SE_A
        Valrobex_GoudaFaktura_kopstorting = ValrobexJDE_GoudaFIKC5
        Valrobex_GoudaFaktura_kopvergoeding = ValrobexJDE_GoudaFaktura_SE
        Valrobex_GoudaFaktura_rollback_kopschade = ValrobexJDE_GoudaNets_SE
        Valrobex_GoudaFaktura_rollback_kopstorting = ValrobexJDE_GoudaNets_NO
        Valrobex_GoudaFaktura_rollback_kopvergoeding = ValrobexJDE_GoudaFaktura_NO
        Valrobex_GoudaFaktura_vervangbericht = ValrobexJDE_GoudaFaktura_NO_A
        Valrobex_NO = 5339
        Valrobex_S2000_PAYMULFile = Valrobex_S2000_PAYMUL
        Valrobex_Utbytte_Europris = Valrobex_Utbytte
        ValrobexJDE_ElneNex = 5342
        ValrobexJDE_EvtetroFaktura = ValrobexJDE_GoudaFaktura_NO
        ValrobexJDE_EvtetroFaktura_DK_Kredit = ValrobexJDE_GoudaFaktura_NL
        ValrobexJDE_EvtetroFaktura_NO_Kredit = ValrobexJDE_GoudaFaktura_NO_A
        ValrobexJDE_EvtetroFaktura_SE_Kredit = ValrobexJDE_GoudaFaktura_SE_A
        ValrobexJDE_EvtetroNets = ValrobexJDE_GoudaNets_NO
        ValrobexJDE_GoudaFaktura = ValrobexJDE_GoudaFaktura_DK
        ValrobexJDE_GoudaNets = ValrobexJDE_GoudaNets_DK
        ValrobexJDE_INPAS_CreditNote = ValrobexJDE_NICE
        ValrobexJDE_INPAS_Invoice = ValrobexJDE_INPAS
        ValrobexJDE_INPAS_Kilometer = ValrobexJDE_NICE
        ValrobexJDE_INPAS_LKP1_4 = ValrobexJDE_TIA
        ValrobexJDE_INPAS_MA02 = ValrobexJDE_PenSam
        ValrobexJDE_INPAS_MIX_DK = 5355
        ValrobexJDE_INPAS_OK = 5356
        ValrobexJDE_INPAS_Storeclick = ValrobexJDE_PenSam
        ValrobexJDE_INPAS_TORROVIK_DK = 5358
        ValrobexJDE_INPAS_Transactions = ValrobexJDE_TIA
        ValrobexJDE_LANLARA_VIZMA_CSV = 5360
        Valvoro_ChartOfAccount_DK = Erhvervsformat_BEC_DK
        Valvoro_DK_Domestic_MergeBatches = Erhvervsformat_BEC_DK
        Valvoro_DK_Incoming = Valvoro_DK_Domestic
        Valvoro_DK_Nets = Erhvervsformat_BEC_DK
        VellaRo = RECSingapore
        Vipps = Klarna_XML
        VippsBO = Bambora_CSV
        VippsReport = Vipps_XML
        VIPS_granada = VelrizaOutgoing
        Visma = 5370
        VismaPayment = 5371
        VOLTAfixedNet = 5372
        Welrorix_Bilberging = ZenvaDex
        WhinnyThePooh = DTAUS
        XLedger_Accounts_XML = ValrobexJDE_XLedger_Accounts_XML
        XLedger_Costcenters_XML = ValrobexJDE_XLedger_Costcenters_XML
        XLedger_Suppliers_XML = ValrobexJDE_XLedger_Suppliers_XML
        XLedger_Underregnskap_Cashh_XML = ValrobexJDE_XLedger_Underregnskap_XML
        XMLSAPPAYEXT = SAP_PAYEXT_PEXR2002
        XMLTeller_Norway = TellerXML
        YouCom_Outgoing = Givertelefon
        YSden = 5382
        Zalnenia_Factoring_CustomerFile = ZalneNiaFactoring
        ZalneniaFactoringCustomer = ZalneNiaFactoring
        ZalroMexSingaporeSalary = OPrivolorSingapore
        ZENMETRO_CASH_REGISTER = Camt054_Incoming
        Zenmetro_Globale_Payments_Format_German_and_International = ZenmeTro_TBIW_Standard
        ZenmeTro_NOR_Connect = DnBNOR_Connect_Test
        ZenmeTro_NORUS_ACH = DnBNORUS_ACH_Incoming
        ZenmeTro_NORUS_ACH_820 = DnBNOR_US_ACH_820
        ZenmeTro_NORUS_Optic24_ACH = DnBNORUS_ACH_Matching
        Zenmetro_SG_Finance = IxvaLio
        ZenmeTro_TBI_UK = DnBNOR_UK_Standard
        ZenmeTro_TBIW_Telepay = 5394
        ZenmeTro_TBU_KID_Multicredit = DnBTBUKIncoming
        ZenmeTro_TBW = DnBTBWK
        ZenmeTro_TBWK = DnBTBWK
        ZENMETRO_XML_D54 = Camt054_Outgoing
        ZenmeTroAvtaleGiro = DTAUS
        ZenmeTroContract = 5400
        Zennolor_Oil_Incoming = Sage_Salaries
        Zennolor_Oil_Singapore = Sage_Salaries
    End Enum

    ''' <summary>
    ''' Invoice kinds 0, 3 and 4; the numbers 1 and 2 have no name here.
    ''' </summary>
    Public Enum InvoiceQualifier
        Ordinary = 0
        NotToBeExported = 3
        Temporary = 4
    End Enum

    Public Enum LineType
        UnknownLine = 0
        Batch = 1
        Header = 2
        Data = 3
    End Enum

    ''' <summary>
    ''' The queries in this class rely on this order: MATCH_Matched &lt; 3 selects NotMatched,
    ''' ProposedMatched and PartlyMatched, = 1 is the PROPOSED filter, and = 3 (Matched) is what
    ''' MATCH_RemoveMatchedPayments deletes.
    ''' </summary>
    Public Enum MatchStatus
        NotMatched = 0
        ProposedMatched = 1
        PartlyMatched = 2
        Matched = 3
        ' Names the matching rules use for the states above: the proposals and the part match.
        Unmatched = NotMatched
        ''' <summary>
        ''' Every proposal-style name here equals 1, so a proposed match of any kind shows under the
        ''' PROPOSED filter and still counts as an open item.
        ''' </summary>
        Suggested = ProposedMatched
        MatchedOnAmount = ProposedMatched
        AddressMatched = ProposedMatched
        ManyDistributed = ProposedMatched
        Proposed = ProposedMatched
        Part_Matched = PartlyMatched
        ' Left to manual matching: counted with the partly matched items.
        Manual = PartlyMatched
        ''' <summary>
        ''' The manual names and the user's part match all equal 2 like PartlyMatched, which stays
        ''' below 3, so such payments remain open items.
        ''' </summary>
        Manually = PartlyMatched
        PartlyMatchedByUser = PartlyMatched
    End Enum

    ''' <summary>
    ''' -1 marks an invoice still open, 0 to 3 are the basic match kinds, and 4 to 22 are kinds with
    ''' numbers of their own after the aliases.
    ''' </summary>
    Public Enum MatchType
        OpenInvoice = -1
        MatchedOnInvoice = 0
        MatchedOnCustomer = 1
        MatchedOnGL = 2
        MatchedOnSupplier = 3
        ' Names the rules use for the kinds above (None is an open invoice, Matched the invoice
        ' match, the account names the posting on the customer's account); the special rules'
        ' own kinds have numbers of their own.
        None = OpenInvoice
        Matched = MatchedOnInvoice
        MatchedOnInvoiceNo = MatchedOnInvoice
        MatchedOnA_Account = MatchedOnCustomer
        MatchedOnAccount = MatchedOnCustomer
        MatchedOnGLAccount = MatchedOnGL
        MatchedOnKID = 4
        ExactOCR = 5
        ByEmptySpecialMatch = 6
        MatchedOnLevel2AndKID = 7
        MatchedOnCredit = 8
        Matched_on_Amount = 9
        MatchedExact = 10
        MatchedNotMatched = 11
        MatchedOnClient = 12
        MatchedOnCustomerAndInvoiceNo = 13
        MatchedOnCustomerIDAndInvoiceNo = 14
        MatchedOnOCR = 15
        MatchedOnPelnoVikID = 16
        MatchedOnProprietary = 17
        MatchedOnUnique_Id = 18
        MultiReference = 19
        [Partial] = 20
        PartlyMatchedOnClientAndInvoice = 21
        ByVirtualInvoiceNo = 22
    End Enum

    Public Enum NotificationParty
        I_Debitor = 4
    End Enum

    Public Enum PayCode
        FasterPayment_GB = 178
    End Enum

    ''' <summary>
    ''' Velriza's incoming pay codes, one member each (Payment.PAYMULAndVelrizaIncoming.vb).
    ''' </summary>
    Public Enum PayType
        ''' <summary>
        ''' The three pay types are 5001, 5004 and 5005; 5002 and 5003 have no name.
        ''' </summary>
        bbIncomingPayTypeVelrizaGiro = 5001
        bbIncomingPayTypeVelrizaOCR = 5004
        bbIncomingPayTypeVelrizaWiregiro = 5005
    End Enum

    ''' <summary>
    ''' -1 means no method given; the methods themselves are numbered 1 to 8.
    ''' </summary>
    Public Enum PaymentMethod
        Not_Specified = -1
        ACH_Credit = 1
        ACH_Debit = 2
        ACH_PreFormat = 3
        Book_Transfer = 4
        Drawdown_Chargewire = 5
        Drawdown_Chargewire_PreFormat = 6
        Funds_Transfer = 7
        Book_and_Funds_Transfer_PreFormat = 8
    End Enum

    ''' <summary>
    ''' 0 to 3 choose the level printed, 11 rejects, and the 501 to 507, 601 to 602 and 1001 to 1005
    ''' blocks name specific reports, with 1004 unused; NoPrinting and No are both 0.
    ''' </summary>
    Public Enum PrintType
        NoPrint = 0
        PrintBatches = 1
        PrintPayments = 2
        PrintInvoices = 3
        Rejects = 11
        CREMUL_Total = 501
        CREMUL_Payment = 502
        CREMUL_PaymentUnmatched = 503
        CREMUL_PaymentMatched = 504
        CREMUL_Control = 505
        CREMUL_PaymentUnmatchedWithOCR = 506
        CREMUL_PaymentMatchedWithOCR = 507
        NattsafeTotal = 601
        NattsafeDifferanse = 602
        CREMUL_NotarUnmatched = 1001
        CREMUL_NotarMatched = 1002
        StatKartSamlet = 1003
        RalnoFen_CREMUL = 1005
        ' Names the customer treatments use for no report.
        NoPrinting = NoPrint
        No = NoPrint
    End Enum

    ''' <summary>
    ''' Run points numbered from 1000 to 5000 in steps of their own, with 9999 for customer-specific
    ''' timing.
    ''' </summary>
    Public Enum ReportTime
        After_Import = 1000
        Inside_SpecialRoutines = 1100
        After_SpecialRoutine = 1200
        After_OCR_Export = 2000
        After_Autogiro_Export = 2100
        Before_Export = 4000
        After_Export = 4010
        Before_End = 5000
        Customer_Specific = 9999
        ' Names the customer treatments use for the times above.
        ReportAfterProcessing = After_SpecialRoutine
        ''' <summary>
        ''' NoMerge and ProfileSetup both equal 1100, the value of Inside_SpecialRoutines.
        ''' </summary>
        NoMerge = Inside_SpecialRoutines
        ProfileSetup = Inside_SpecialRoutines
        ExportTime = After_Export
        Print_after_export = After_Export
        ShortDate = 0 ' a report shown on its own, at no time of a run
    End Enum

    Public Enum SeqnoType
        FromImportfile = 0
        PerFilesetup = 1
        PerClient = 2
    End Enum

    ''' <summary>
    ''' -1 marks unstructured information and 0 a structure of unknown type; 1 to 6 are the invoice
    ''' and reference kinds, and 7 and 8 follow after the comment.
    ''' </summary>
    Public Enum TypeOfStructuredInfo
        NotStructured = -1
        StructureTypeUnknown = 0
        StructureTypeInvoice = 1
        StructureTypeInvoiceRetrievedFromMessage = 2
        StructureTypeInvoiceRetrievedFromKID = 3
        StructureTypeKID = 4
        StructureTypeWrongKID = 5
        StructureTypeWrongKIDValidatedByPelnoVik = 6
        ' Structured references of the incoming payments: the creditor reference and a code
        ' reference to lists.
        SCORId = 7
        CodeReferenceToLists = 8
    End Enum

    Public Enum TypeOfTransaction
        TransactionType_Unknown = 0
        TransactionType_Outgoing = 1
        TransactionType_Incoming = 2
        TransactionType_DirectDebit = 3
        TransactionType_eInvoice = 4
        TransactionType_OutgoingAndIncoming = 5
        ''' <summary>
        ''' Inbetal is an alias of Incoming (2); Kreditnota takes 6, just after OutgoingAndIncoming
        ''' (5).
        ''' </summary>
        Inbetal = TransactionType_Incoming
        Kreditnota = 6 ' a credit note
    End Enum

    Public Enum TypeofRecords
        AllRecords = 0
        OCRonly = 1
        NotOcr = 2
        BankTotals = 10
        ' Names the export and the treatments use for the KID (OCR) records only.
        JustKIDTransactions = OCRonly
        ''' <summary>
        ''' JustKIDTransactions and Kid both equal 1, the value of OCRonly, so the three names
        ''' select the same records.
        ''' </summary>
        Kid = OCRonly
    End Enum

End Class
