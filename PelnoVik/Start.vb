' Supports the import run. A control sum over stored Payment rows lets an import be undone only
' when the data older than the import's start is unchanged. When it is, every BabelFile imported
' from the start time on is deleted together with its child rows. Other helpers read notification
' e-mail addresses, list and check a profile's file setups, split a file holding several XML
' documents into numbered .Dat files after backing it up, and filter the two-dimensional import
' array. UpdateImportArray builds that array one column per file in module state, and the two
' Prepare functions read and trim it by fixed row numbers. The database helpers each open their
' own DAL connection to the BBDB database.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Collections.Generic
Imports System.IO
Imports valdeNia

Partial Module Start


    '02.12.2010 - Handle split of Camt054
    '--- Start -----------------------------------------------------------------
    'UPGRADE_NOTE: String() array was upgraded to sImportArray(,). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEDAF088CC7"'
    Private sImportArray(,) As String
    ''' <summary>
    ''' Next free column in sImportArray. UpdateImportArray resets it to 0 on a first call and
    ''' raises it by one after each column it fills, so together with sImportArray it keeps the
    ''' array between calls.
    ''' </summary>
    Private iArrayCounter As Short

    ''' <summary>
    ''' Computes a checksum over one company's Payment rows by adding the sums of BabelFile_ID,
    ''' Batch_ID, Payment_ID, MON_InvoiceAmount and MATCH_Matched. With a start date after the
    ''' cut-off in the code, only payments whose file was imported before that moment count, so
    ''' adding, removing or editing earlier rows in those columns normally changes the value.
    ''' Returns 0 when the reader yields no row. Errors are rethrown after the connection is closed.
    ''' </summary>
    Public Function RetrieveControlSumDatabase(ByVal dImportStartDate As Date, ByVal sCompanyID As String) As Double
        Dim oDb As valdeNia.DAL = Nothing
        Dim sSQL As String = ""

        Try

            oDb = New valdeNia.DAL
            oDb.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oDb.ConnectToDB() Then
                Throw New Exception(oDb.ErrorMessage)
            End If

            ' SQL Server casts each column to BIGINT before summing, so the total is computed in a
            ' wide integer type; the Access branch sums the columns as stored.
            If oDb.SQLServer Then
                sSQL = "SELECT SUM(CAST(P.BabelFile_ID AS BIGINT)) + SUM(CAST(P.Batch_ID AS BIGINT)) + SUM(CAST(P.Payment_ID AS BIGINT)) + " & _
                    "SUM(CAST(P.MON_InvoiceAmount AS BIGINT)) + SUM(CAST(P.MATCH_Matched AS BIGINT)) AS ControlSum FROM Payment P "
            Else
                'Access
                sSQL = "SELECT SUM(P.BabelFile_ID) + SUM(P.Batch_ID) + SUM(P.Payment_ID) + " & _
                    "SUM(P.MON_InvoiceAmount) + SUM(P.MATCH_Matched) AS ControlSum FROM Payment P "
            End If

            ' For a start of 14:30:05 on the start date, a file counts if its ImportDate text
            ' sorts before that date, or equals it with ImportTime before '143005'. The comparison
            ' is on text, so it depends on DateToString and HHmmss giving fixed-width strings. The
            ' trailing AND joins the Company_ID filter added below.
            If dImportStartDate > StringToDate("19910101") Then
                sSQL = sSQL & ", BabelFile B WHERE P.Company_ID = B.Company_ID AND P.BabelFile_ID = B.BabelFile_ID AND " & _
                    "(B.ImportDate < '" & DateToString(dImportStartDate) & "' OR (B.ImportDate = '" & DateToString(dImportStartDate) & "' AND B.ImportTime < '" & Format(dImportStartDate, "HHmmss") & "')) AND "
            Else
                ' Dates at or before the cut-off skip the join and the date filter, so the sum
                ' covers all of the company's payments.
                sSQL = sSQL & "WHERE "
            End If
            ' sCompanyID is placed unquoted, so it must be numeric text; it completes the WHERE
            ' clause of both branches.
            sSQL = sSQL & "P.Company_ID = " & sCompanyID
            oDb.SQL = sSQL

            If oDb.Reader_Execute() Then
                If oDb.Reader_HasRows() Then
                    'Read value from DB
                    oDb.Reader_ReadRecord()
                    ' The sum comes back as text through Reader_GetString and is converted to
                    ' Double implicitly under Option Strict Off.
                    RetrieveControlSumDatabase = oDb.Reader_GetString("ControlSum")
                End If
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception(ex.Message)
        End Try
        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

    End Function
    ''' <summary>
    ''' Undoes an import. If the control sum of data older than dImportStartDate still equals
    ''' nControlSum, every BabelFile of the company imported from the start moment on is deleted,
    ''' together with its Freetext, Invoice, Payment and Batch rows. Returns True when the sums
    ''' match, including when no file qualifies. Returns False when they differ or an error is
    ''' caught.
    ''' </summary>
    Public Function RemoveImportedDataFromDatabase(ByVal dImportStartDate As Date, ByVal nControlSum As Double, ByVal sReturnErrorText As String, ByVal sCompanyID As String) As Boolean
        Dim oDb As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim lBabelFile_ID() As Long
        Dim lCounter As Integer = -1
        Dim i As Integer

        Try

            oDb = New valdeNia.DAL
            oDb.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oDb.ConnectToDB() Then
                Throw New Exception(oDb.ErrorMessage)
            End If

            'Check if the control sum for this import are still the same
            ' If so add the file(s) to the list
            If RetrieveControlSumDatabase(dImportStartDate, sCompanyID) = nControlSum Then

                ' Later dates are taken whole; on the start date only times from the start time on.
                sSQL = "SELECT BabelFile_ID FROM Babelfile WHERE Company_ID = " & sCompanyID & " AND (ImportDate > '"
                sSQL = sSQL & DateToString(dImportStartDate) & "' OR (ImportDate = '" & DateToString(dImportStartDate) & "' AND ImportTime >= '" & Format(dImportStartDate, "HHmmss") & "'))"

                oDb.SQL = sSQL

                If oDb.Reader_Execute() Then
                    If oDb.Reader_HasRows Then
                        Do While oDb.Reader_ReadRecord()
                            ' lCounter starts at -1, so after the loop it is the upper bound of
                            ' lBabelFile_ID. It stays -1 when no file matched, which skips all
                            ' deletes.
                            lCounter = lCounter + 1
                            ReDim Preserve lBabelFile_ID(lCounter)
                            ' The ID arrives as text and is stored in the Long array through
                            ' implicit conversion.
                            lBabelFile_ID(lCounter) = oDb.Reader_GetString("BabelFile_ID")
                        Loop
                    End If
                End If

                If lCounter > -1 Then
                    ' The first connection, which served the reader above, is closed and a fresh
                    ' one is opened before the deletes are run.
                    oDb.Close()
                    oDb = Nothing
                    oDb = New valdeNia.DAL
                    oDb.TypeOfDB = DAL.DatabaseType.BBDB
                    If Not oDb.ConnectToDB() Then
                        Throw New Exception(oDb.ErrorMessage)
                    End If

                    ' delete FREETEXT
                    For i = 0 To lBabelFile_ID.GetUpperBound(0)
                        ' Tables are emptied child-first (Freetext, Invoice, Payment, Batch and
                        ' finally BabelFile), so no dependent row is left pointing at a removed
                        ' file. Each delete filters on BabelFile_ID alone.
                        sSQL = "DELETE FROM Freetext WHERE BabelFile_ID = " & lBabelFile_ID(i)
                        oDb.SQL = sSQL
                        oDb.ExecuteNonQuery()
                    Next i

                    ' delete INVOICE
                    For i = 0 To lBabelFile_ID.GetUpperBound(0)
                        sSQL = "DELETE FROM Invoice WHERE BabelFile_ID = " & lBabelFile_ID(i)
                        oDb.SQL = sSQL
                        oDb.ExecuteNonQuery()
                    Next i

                    ' delete PAYMENT
                    For i = 0 To lBabelFile_ID.GetUpperBound(0)
                        sSQL = "DELETE FROM Payment WHERE BabelFile_ID = " & lBabelFile_ID(i)
                        oDb.SQL = sSQL
                        oDb.ExecuteNonQuery()
                    Next i

                    ' delete BATCH
                    For i = 0 To lBabelFile_ID.GetUpperBound(0)
                        sSQL = "DELETE FROM Batch WHERE BabelFile_ID = " & lBabelFile_ID(i)
                        oDb.SQL = sSQL
                        oDb.ExecuteNonQuery()
                    Next i

                    ' delete Babelfile
                    For i = 0 To lBabelFile_ID.GetUpperBound(0)
                        sSQL = "DELETE FROM BabelFile WHERE BabelFile_ID = " & lBabelFile_ID(i)
                        oDb.SQL = sSQL
                        oDb.ExecuteNonQuery()
                    Next i

                End If
                RemoveImportedDataFromDatabase = True
            Else
                RemoveImportedDataFromDatabase = False
                '"Det er oppstått endringer i filer som er benyttet i denne importen."
                ' ""
                ' "Av den grunn er det ikke mulig å utføre en automatisk tilbakeføring."
                ' ""
                ' "Ta kontakt med leverandøren av det aktuelle edbsystemet for å"
                ' "få en korrekt utskrift av hvilke filer som er benyttet i denne importen."
                ' ""
                ' "Disse importene kan ikke tilbakeføres automatisk i PelnoVik!"
                ' "Disse må deretter og tilbakeføres manuelt!"
                ' ""
                ' "Ta opp igjen original-filene som er benyttet i den aktuelle importen"
                ' "og bokfør disse en og en."
                sReturnErrorText = LRS(15517)
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            sReturnErrorText = ex.Message
            RemoveImportedDataFromDatabase = False
        End Try
        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

    End Function
    ''' <summary>
    ''' Returns the e-mail addresses notified for a client, with Company 1 fixed. The
    ''' ClientNotifications rows for iClient_ID are read first. If there are none, the addresses
    ''' whose Notification_ID equals notification1, notification2 or notification3 of the client row
    ''' with number sClientNo are read instead. A negative iClient_ID skips the database. When the
    ''' lookup finds no address, the result is Nothing rather than an empty array.
    ''' </summary>
    Public Function dbFillEmails(ByRef sClientNo As String, Optional ByRef iClient_ID As Short = 0) As String()
        Dim oDb As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim sCompany_ID As String = ""
        Dim aEmailArray() As String = Nothing
        Dim lCounter As Integer = -1

        Try
            ' Starts as a one-element array, so the single-element check below can tell an
            ' unfilled array from one holding an address.
            ReDim aEmailArray(0)

            sCompany_ID = "1"


            If iClient_ID > -1 Then
                oDb = New valdeNia.DAL
                oDb.TypeOfDB = DAL.DatabaseType.BBDB
                If Not oDb.ConnectToDB() Then
                    Throw New Exception(oDb.ErrorMessage)
                End If
                sSQL = "SELECT EMail_Adress, Client_ID FROM Notification N, ClientNotifications C "
                sSQL = sSQL & "WHERE N.Company_ID=C.Company_ID AND N.Notification_ID=C.Notification_ID "
                sSQL = sSQL & "AND C.Company_ID = " & sCompany_ID
                ' iClient_ID is placed unquoted as its number text.
                sSQL = sSQL & " AND C.Client_ID = " & iClient_ID.ToString

                oDb.SQL = sSQL
                If oDb.Reader_Execute() Then
                    If Not oDb.Reader_HasRows Then
                        ' no emails added for specified client_id;
                        ' find general email
                        sSQL = "SELECT EMail_Adress FROM Notification " & "WHERE Company_ID = " & sCompany_ID
                        sSQL = sSQL & " AND notification_Id = (SELECT notification1"
                        ' Single quotes in sClientNo are doubled, so the client number stays
                        ' inside its SQL string literal.
                        sSQL = sSQL & " FROM client WHERE clientno='" & Replace(sClientNo, "'", "''") & "') OR notification_Id = "
                        sSQL = sSQL & "(SELECT notification2 FROM client WHERE clientno='" & Replace(sClientNo, "'", "''") & "') OR "
                        sSQL = sSQL & "notification_Id = (SELECT notification3 FROM client WHERE clientno='"
                        sSQL = sSQL & Replace(sClientNo, "'", "''") & "')"
                        oDb.SQL = sSQL
                        ' This second Reader_Execute replaces the first reader, so in this case
                        ' the loop below reads the fallback rows.
                        If oDb.Reader_Execute() Then
                            ' do nothing

                        Else
                            Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
                        End If
                    End If
                    ' Each row adds one element. Because lCounter starts at -1, the first address
                    ' lands in index 0 and overwrites the placeholder.
                    Do While oDb.Reader_ReadRecord
                        lCounter = lCounter + 1
                        ReDim Preserve aEmailArray(lCounter)
                        aEmailArray(lCounter) = oDb.Reader_GetString("EMail_Adress")
                    Loop
                Else
                    Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
                End If
                ' A single element that is still empty means no row was read, so Nothing is
                ' returned; one real address keeps its one-element array.
                If aEmailArray.GetUpperBound(0) = 0 Then
                    ' 08.02.2008 - may get empty string if only one element in array
                    ' first element is empty if there is no email in db
                    If EmptyString(aEmailArray(0)) Then
                        aEmailArray = Nothing
                    End If
                End If
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            ' Errors are rethrown, prefixed with the function name, after the connection is
            ' closed.
            Throw New Exception("Function: dbFillEmails" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If
        Return aEmailArray
    End Function

    ''' <summary>
    ''' Returns the ShortName of each file setup in oProfile that has at least one of FileNameIn1 to
    ''' FileNameIn3 filled in. 'SEND' keeps only setups with FromAccountingSystem set, 'RETURN'
    ''' keeps only those without it, and 'ALL' takes both. Any other sType, or no qualifying setup,
    ''' leaves aProfileArray as Nothing before it is passed to VB6.CopyArray.
    ''' </summary>
    Public Function ProfileFill(ByRef sType As String, ByRef oProfile As Profile) As String()
        ' -------------------------------------------------------------------------------------------
        ' Function:     ProfileFill
        ' Description:  Fills an array of profiles either for all, for besdn og for retur
        ' Parametere:   sType -       'ALL, 'SEND' eller 'RETURN'
        '               oProfile -    Profil som inneholder oppsettene
        '
        ' Example:      sArray = ProfileFill("ALL", oProfile)
        ' Updates       23.12.2002 - Første versjon
        '
        ' -------------------------------------------------------------------------------------------

        Dim oFilesetup As FileSetup = Nothing
        Dim i As Short
        Dim aProfileArray() As String = Nothing

        i = 0

        If oProfile.FileSetups.Count = 0 Then
            ' An empty profile only shows a message; the function carries on and returns with no
            ' names.
            MsgBox(LRS(60054), , LRS(60055))
        End If

        Select Case sType
            Case "ALL"

                'Add all FileSetups for that profile into the array.
                '**** Endret til å ikke vise profiler hvor det ikke er lagt inn filnavn

                For Each oFilesetup In oProfile.FileSetups
                    '**** Endret til å ikke vise profiler hvor det ikke er lagt inn filnavn
                    If (Len(oFilesetup.FileNameIn1) > 0 Or Len(oFilesetup.FileNameIn2) > 0 Or Len(oFilesetup.FileNameIn3) > 0) Then
                        ' ReDim Preserve grows the array by one slot per accepted setup, with i as
                        ' the next index.
                        ReDim Preserve aProfileArray(i)
                        aProfileArray(i) = oFilesetup.ShortName
                        i = i + 1
                    End If
                Next oFilesetup

            Case "SEND"

                'Add all Sendfilesetups for that profile into the array.

                For Each oFilesetup In oProfile.FileSetups
                    '****  ENDRET  ****
                    If oFilesetup.FromAccountingSystem Then '<-- Leverte bare filnavn nå

                        '**** Endret til å ikke vise profiler hvor det ikke er lagt inn filnavn
                        If (Len(oFilesetup.FileNameIn1) > 0 Or Len(oFilesetup.FileNameIn2) > 0 Or Len(oFilesetup.FileNameIn3) > 0) Then
                            ReDim Preserve aProfileArray(i)
                            aProfileArray(i) = oFilesetup.ShortName
                            i = i + 1
                        End If

                    End If
                Next oFilesetup

            Case "RETURN"

                'Add all Returnsetups for that profile into the array
                For Each oFilesetup In oProfile.FileSetups
                    If Not oFilesetup.FromAccountingSystem Then ' <-- Ledet bare etter filnavn

                        '**** Endret til å ikke vise profiler hvor det ikke er lagt inn filnavn
                        If (Len(oFilesetup.FileNameIn1) > 0 Or Len(oFilesetup.FileNameIn2) > 0 Or Len(oFilesetup.FileNameIn3) > 0) Then
                            ReDim Preserve aProfileArray(i)
                            aProfileArray(i) = oFilesetup.ShortName
                            i = i + 1
                        End If

                    End If
                Next oFilesetup

        End Select

        ProfileFill = VB6.CopyArray(aProfileArray)

    End Function
    ''' <summary>
    ''' Checks whether sTest names a file setup in oProfile, ignoring case. On a match, sTest
    ''' (passed ByRef) is rewritten with the setup's stored spelling; if several setups match, the
    ''' last one in the collection wins. Without a match, a critical message naming sTest is shown
    ''' and False is returned.
    ''' </summary>
    Public Function ProfileValidate(ByRef sTest As String, ByRef oProfile As Profile) As Boolean
        Dim oFilesetup As valdeNia.FileSetup
        Dim bReturnValue As Boolean = False

        ' ---------------------------------------------------------------------------
        ' Kommentar skrevet 11.03.2005
        ' Lag en funksjon for å testa om et oppsett i BB.dat finnes i profile.dat
        ' ---------------------------------------------------------------------------

        'Loop through each profile to see if it contains a earlier defined filesetup.
        For Each oFilesetup In oProfile.FileSetups
            If UCase(oFilesetup.ShortName) = UCase(sTest) Then
                ' Rett opp bruk av små/stor bokstaver;
                sTest = oFilesetup.ShortName
                bReturnValue = True
            End If
        Next oFilesetup

        If Not bReturnValue Then
            'Show the offending setup to the user.
            Dim sNewText As String
            sNewText = LRS(15005) & " " & sTest & vbCrLf & vbCrLf & LRS(15006)
            MsgBox(sNewText, MsgBoxStyle.Critical)
        End If
        Return bReturnValue
    End Function
    '------------------------------------------------------------------------------
    '02.12.2010 - Oppdatert for å håndtere CAMT.054-filer.
    '------------------------------------------------------------------------------
    Public Function SplitCamt054(ByVal sFilename As String, ByRef oProfile As Profile) As Boolean
        Dim fs As Scripting.FileSystemObject = New Scripting.FileSystemObjectClass
        Dim tsIn As Scripting.TextStream
        Dim tsOut As Scripting.TextStream
        Dim sErrorString As String = ""
        Dim nFileNumber As Long = 0
        Dim stotdata As String = ""
        Dim stemp As String = ""
        Dim outpath As String = ""
        Dim i As Integer = 0
        Dim sPath As String = Path.GetDirectoryName(sFilename)
        Dim sOrigFilename As String = Path.GetFileName(sFilename)
        Dim sFilesInError(,) As String = Nothing
        Dim sTmp As String = ""

        Try
            sErrorString = "Start"
            outpath = sPath & "/" & Left(sFilename, 3) & "_*.Dat"

            sErrorString = "Before removing old splitted files"
            ' Old pieces are found with the pattern XXX_*.Dat built from the original name. They
            ' are deleted when their full path contains an underscore followed by a digit 1 to 9,
            ' as in ABC_3.Dat or ABC_12.Dat.
            Dim aOldFiles As String() = Directory.GetFiles(sPath, Left(sOrigFilename, 3) & "_*.Dat")
            For Each sTmp In aOldFiles

                If InStr(sTmp, "_1") > 0 Or InStr(sTmp, "_2") > 0 Or InStr(sTmp, "_3") > 0 Or InStr(sTmp, "_4") > 0 Or InStr(sTmp, "_5") > 0 Or _
                    InStr(sTmp, "_6") > 0 Or InStr(sTmp, "_7") > 0 Or InStr(sTmp, "_8") > 0 Or InStr(sTmp, "_9") > 0 Then
                    File.Delete(sTmp)
                End If

            Next sTmp

            sErrorString = "After removing old splitted files"


            fs = New Scripting.FileSystemObjectClass

            ' Dir with the full name returns just the file name, or an empty string when nothing
            ' matches. The loop reopens the file under sPath and then asks Dir() for the next
            ' match.
            sTmp = Dir(sFilename, vbNormal)


            sErrorString = "After Dir()"
            Do Until sTmp = vbNullString

                sErrorString = "Before open file " & sTmp
                tsIn = fs.OpenTextFile(sPath & "/" & sTmp, Scripting.IOMode.ForReading)
                sErrorString = "After open file " & sTmp
                stotdata = tsIn.ReadAll
                sErrorString = "After ReadAll -  " & sTmp
                tsIn.Close()
                tsIn = Nothing
                'If we cant find the <?xml tag, there is only one file to deliver.
                If Len(stotdata) <= 10 OrElse stotdata.Substring(10).IndexOf("<?xml version=") = -1 Then
                    sErrorString = "One file only discovered"
                    Return True
                Else
                    'Okay, we have more than one file.

                    ' 11.06.2013
                    SplitBackup(sPath & "\" & sTmp, oProfile)

                    'Take the entire message, but add a startpoint to the first character.
                    Do Until stotdata.Substring(10).IndexOf("<?xml version=") = -1

                        i = i + 1
                        'Okay, we have more than one debit data file
                        sErrorString = "Splitting content, i = " & i.ToString

                        ' Worked example: if the second declaration starts at index 120 of
                        ' stotdata, Substring(10).IndexOf gives 110, and adding 10 gives 120.
                        ' stemp is then the first 120 characters, exactly the text before that
                        ' declaration, and the next line cuts stotdata so it starts at the
                        ' declaration.
                        stemp = VB.Left$(stotdata, stotdata.Substring(10).IndexOf("<?xml version=") + 10)

                        stotdata = stotdata.Substring(Len(stemp))

                        'Trim any other signs.
                        stemp = VB.Left(stemp, Len(stemp) - 1)
                        ' Pieces are numbered by i in order, so the first document becomes _1.Dat.
                        outpath = sPath & "\" & Left(Path.GetFileName(sFilename), 3) & "_" & i.ToString & ".Dat"
                        sErrorString = "Before creating file " & outpath

                        ' OpenTextFile ForWriting with create set to True creates the file or
                        ' overwrites an existing one.
                        tsOut = fs.OpenTextFile(outpath, Scripting.IOMode.ForWriting, True)
                        tsOut.Write(stemp)
                        tsOut.Close()
                        tsOut = Nothing
                        sErrorString = "Completed writing to file " & outpath
                    Loop

                    'Write the last remains into a file
                    If Len(stotdata) > 10 Then
                        ' The text after the last declaration is written as the final piece only
                        ' when it is longer than 10 characters; like the others, it loses its last
                        ' character.
                        i = i + 1
                        outpath = sPath & "\" & Left(Path.GetFileName(sFilename), 3) & "_" & i.ToString & ".Dat"
                        sErrorString = "Before creating last file " & outpath
                        tsOut = fs.OpenTextFile(outpath, Scripting.IOMode.ForWriting, True)
                        stemp = VB.Left$(stotdata, Len(stotdata) - 1)
                        tsOut.Write(stemp)
                        tsOut.Close()
                        tsOut = Nothing
                        sErrorString = "Completed writing to last file " & outpath
                    End If

                End If

                ' Dir() without arguments continues the earlier match list and returns an empty
                ' string when no match is left, which ends the loop.
                sTmp = Dir()
            Loop


        Catch e As Exception
            Throw New Exception("Function: SplitCamt054" & vbCrLf & "Status: " & sErrorString & vbCrLf & e.Message)
        End Try

        'UPGRADE_NOTE: Object fs may not be destroyed until it is garbage collected. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6E35BFF6-CD74-4B09-9689-3E1A43DF8969"'
        If Not fs Is Nothing Then fs = Nothing

        Return True  'All is well...

    End Function

    ''' <summary>
    ''' Configures BabelFileHandling to back up sFilename into the profile's BackupPath. It uses
    ''' FilesetupID 1, FilenameNo 1, InOut 'I' and BankAccounting 'B', with the original name added
    ''' and DeleteOriginalFile set. Returns CreateBackup's result.
    ''' </summary>
    Private Function SplitBackup(ByVal sFilename As String, ByRef oProfile As Profile) As Boolean

        Dim oBackup As BabelFileHandling
        Dim bReturnValue As Boolean

        oBackup = New BabelFileHandling
        bReturnValue = True

        oBackup.BackupPath = oProfile.BackupPath
        oBackup.SourceFile = sFilename
        oBackup.DeleteOriginalFile = True
        oBackup.FilesetupID = 1
        oBackup.InOut = "I"
        oBackup.FilenameNo = 1
        oBackup.BankAccounting = "B"
        oBackup.AddOrigToFileName = True

        bReturnValue = oBackup.CreateBackup()

        oBackup = Nothing

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Filters the import array for a setup that lists accepted files in SpecifyImportFiles, using
    ''' the setup ID of the first column for the whole array. Each column whose bank passes
    ''' IsMiderel, and whose format passes IsISO20022ReturnFile or is 94, 110 or 996, is opened.
    ''' FileType and ServiceId are read from its first 2000 characters. A file is marked REMOVE only
    ''' when both values were read and their pair is absent from the table; files that cannot be
    ''' parsed are kept. Marked columns are then squeezed out. Always returns True.
    ''' </summary>
    Public Function PrepareImportMiderelFiles(ByRef aImportFilenames(,) As String) As Boolean

        Dim aMiderelReturnFormats(,) As String, i As Integer, lCounter As Integer
        Dim lStart As Integer
        Dim bReturnValue As Boolean = False
        Dim bRemovedFiles As Boolean = False
        Dim bOKToRemove As Boolean
        Dim objFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sDataToParse As String
        Dim sFiletype As String
        Dim sServiceID As String
        Dim bOK As Boolean
        Dim iPosStart As Integer
        Dim iPosStop As Integer
        Dim oDb As valdeNia.DAL = Nothing
        Dim sSQL As String = ""

        If oDb Is Nothing Then
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oDb.ConnectToDB() Then
                Throw New Exception(oDb.ErrorMessage)
            End If
        End If

        ' new 2020.03.02
        ' Sjekk om vi har registrerte filer i databasen
        sSQL = "SELECT Count(*) AS Occurance FROM SpecifyImportFiles WHERE Company_ID = 1 AND FileSetup_ID = " & aImportFilenames(2, 0)
        oDb.SQL = sSQL
        bReturnValue = False

        If oDb.Reader_Execute() Then
            If oDb.Reader_HasRows Then
                'Just one record
                Do While oDb.Reader_ReadRecord()
                    If CInt(oDb.Reader_GetString("Occurance")) > 0 Then
                        bReturnValue = True
                    Else
                        bReturnValue = False
                    End If
                    Exit Do
                Loop
            End If
        Else
            Dim sErrorMessage As String = LRSCommon(45002) & oDb.ErrorMessage
            oDb.Close()
            Throw New Exception(sErrorMessage)
        End If

        If bReturnValue Then
            ' Vi har satt opp registrerte filer, finn dem
            sSQL = "SELECT SIF_ID, FileType, ServiceID FROM SpecifyImportFiles WHERE Company_ID = 1 AND FileSetup_ID = " & aImportFilenames(2, 0) & " ORDER BY SIF_Id"
            oDb.SQL = sSQL
            If oDb.Reader_Execute() Then
                If oDb.Reader_HasRows Then
                    bReturnValue = True
                    i = -1
                    Do While oDb.Reader_ReadRecord()
                        If Not EmptyString(oDb.Reader_GetString("FileType")) Then
                            i = i + 1
                            ' Row 0 holds the FileType and row 1 the ServiceID of each accepted
                            ' entry. Rows with an empty FileType are skipped, so i can stay -1
                            ' even when rows exist, which turns filtering off below.
                            ReDim Preserve aMiderelReturnFormats(1, i)
                            aMiderelReturnFormats(0, i) = oDb.Reader_GetString("FileType")
                            aMiderelReturnFormats(1, i) = oDb.Reader_GetString("ServiceID")
                        End If
                    Loop
                Else
                    bReturnValue = False
                End If
            Else
                Dim sErrorMessage As String = LRSCommon(45002) & oDb.ErrorMessage
                oDb.Close()
                Throw New Exception(sErrorMessage)
            End If
            If i = -1 Then bReturnValue = False
        End If

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        If bReturnValue Then
            objFs = New Scripting.FileSystemObjectClass
            bRemovedFiles = False
            For i = 0 To aImportFilenames.GetUpperBound(1)

                If IsMiderel(aImportFilenames(9, i)) Then
                    ' aImportFilenames(0, i) is text and is compared with numbers through implicit
                    ' conversion under Option Strict Off.
                    If IsISO20022ReturnFile(aImportFilenames(0, i)) Or aImportFilenames(0, i) = 94 Or aImportFilenames(0, i) = 110 Or aImportFilenames(0, i) = 996 Then
                        ' we have a returnfile that could be removed; 04.03.2016 -110 added Eksport Betaling
                        bOKToRemove = True

                        sFiletype = ""
                        sServiceID = ""
                        iPosStart = -1
                        iPosStop = -1
                        oFile = objFs.OpenTextFile(aImportFilenames(1, i), Scripting.IOMode.ForReading)
                        sDataToParse = ""
                        ' Only read in the first 2000 characters
                        If Not oFile.AtEndOfStream Then
                            ' A file already at end of stream gives no data and is kept.
                            sDataToParse = oFile.Read(2000)
                        Else
                            bOKToRemove = False
                        End If
                        If sDataToParse.IndexOf("ApplicationResponse") > -1 Or sDataToParse.IndexOf("UploadFile") > -1 Then
                            ' Check if the currentfile is represented in the Direct upload TABLE of Specify import files
                            ' pick up Filetype from filecontent
                            If sDataToParse.IndexOf("FileType") > -1 Then
                                ' The +9 skips "FileType" and the closing ">", and the -1 drops
                                ' the "<" before "/FileType>". For example,
                                ' "<FileType>XYZ</FileType>" gives start 10, stop 14 and length 3,
                                ' so the value is "XYZ". If the closing tag lies beyond the first
                                ' 2000 characters, iPosStop is -1 and the file is kept.
                                iPosStart = sDataToParse.IndexOf("FileType") + 9
                                iPosStop = sDataToParse.IndexOf("/FileType>")
                                If iPosStop > iPosStart Then
                                    sFiletype = sDataToParse.Substring(iPosStart, iPosStop - iPosStart - 1)
                                Else
                                    bOKToRemove = False
                                End If
                            Else
                                bOKToRemove = False
                            End If

                            ' Pick up serviceID from filecontent
                            iPosStart = -1
                            iPosStop = -1
                            If sDataToParse.IndexOf("ServiceId") > -1 Then
                                ' The +10 skips 'ServiceId' and its '>', and the -1 drops the '<',
                                ' in the same way as the FileType extraction above.
                                iPosStart = sDataToParse.IndexOf("ServiceId") + 10
                                iPosStop = sDataToParse.IndexOf("/ServiceId>")
                                sServiceID = sDataToParse.Substring(iPosStart, iPosStop - iPosStart - 1)
                            Else
                                bOKToRemove = False
                            End If
                        Else
                            bOKToRemove = False
                        End If
                        oFile.Close()

                        bOK = False
                        If bOKToRemove Then
                            'Loop through to see if this file exists in the Table of Return-files from Miderel.
                            bOK = True
                            ' bOK starts True and turns False when any table entry matches both
                            ' FileType and ServiceID, so only unlisted pairs get the REMOVE mark.
                            For lCounter = 0 To aMiderelReturnFormats.GetUpperBound(1)
                                If aMiderelReturnFormats(0, lCounter) = sFiletype Then
                                    If aMiderelReturnFormats(1, lCounter) = sServiceID Then
                                        bOK = False
                                    End If
                                End If
                            Next lCounter
                        End If
                        If bOK = True Then
                            ' Row 0, the format, is overwritten with REMOVE as the marker for the
                            ' compaction step below.
                            aImportFilenames(0, i) = "REMOVE"
                            bRemovedFiles = True
                        End If
                    End If
                End If
            Next i
            oFile = Nothing
            objFs = Nothing

        End If

        If bRemovedFiles Then
            ' Need to redim the array
            lCounter = 0
            ' Compaction copies each kept column down to index lCounter; while no column has been
            ' dropped, i equals lCounter and nothing is copied. Example: columns A, REMOVE, B
            ' leave A at 0, move B to 1 and end with lCounter 2.
            For i = 0 To aImportFilenames.GetUpperBound(1)
                If aImportFilenames(0, i) = "REMOVE" Then
                    ' Do not add
                Else
                    If i = lCounter Then
                        lCounter = lCounter + 1
                    Else
                        For lStart = 0 To aImportFilenames.GetUpperBound(0)
                            aImportFilenames(lStart, lCounter) = aImportFilenames(lStart, i)
                        Next lStart
                        lCounter = lCounter + 1
                    End If
                End If
            Next
            ' If every column was removed, a single empty 14-row column remains with row 11 set to
            ' 'False'. Otherwise the array is cut to the kept columns, keeping 14 rows.
            If lCounter = 0 Then
                ReDim aImportFilenames(13, 0)
                aImportFilenames(11, 0) = "False"
            Else
                ReDim Preserve aImportFilenames(13, lCounter - 1)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns a new array holding only the import columns whose setup ID (row 2) matches a
    ''' FileSetup of oProfile and whose client number (row 6) matches a ClientNo among that setup's
    ''' Clients. Each input column is copied at most once, in input order, and aImportFilenames
    ''' itself is not changed. When no column matches, the result is Nothing.
    ''' </summary>
    Public Function PrepareImportGarnoto_FS_UTBET(ByRef aImportFilenames(,) As String, ByVal oProfile As Profile) As String(,)
        Dim lCounter As Integer
        Dim i As Integer
        Dim bReturnValue As Boolean = False
        Dim bRemovedFiles As Boolean = False
        Dim iCounter As Integer
        Dim aNewImportArray(,) As String
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim bFoundAccount As Boolean
        Dim lNumberOfImports As Integer

        iCounter = -1
        lNumberOfImports = aImportFilenames.GetUpperBound(1)
        For i = 0 To lNumberOfImports
            bFoundAccount = False
            For Each oFileSetup In oProfile.FileSetups
                ' Files set up with auto-import comes from what source
                If oFileSetup.FileSetup_ID = aImportFilenames(2, i) Then
                    For Each oClient In oFileSetup.Clients
                        If aImportFilenames(6, i) = oClient.ClientNo Then
                            iCounter = iCounter + 1
                            ' The first match creates the 14-row array; each later match grows it
                            ' by one column with ReDim Preserve.
                            If iCounter = 0 Then
                                ReDim aNewImportArray(13, 0)
                            Else
                                ReDim Preserve aNewImportArray(13, iCounter)
                            End If
                            For lCounter = 0 To aImportFilenames.GetUpperBound(0)
                                aNewImportArray(lCounter, iCounter) = aImportFilenames(lCounter, i)
                            Next
                            bFoundAccount = True
                            Exit For
                        End If
                    Next oClient
                Else
                    'Do not use this one since this fileset is not set up for direct importation
                End If
                ' bFoundAccount stops the setup loop once the column is copied, so a column
                ' matching under several setups is copied only once.
                If bFoundAccount Then Exit For
            Next oFileSetup
        Next i

        PrepareImportGarnoto_FS_UTBET = aNewImportArray

    End Function

    ''' <summary>
    ''' Appends one column describing an import file to the module-level sImportArray and returns
    ''' the whole array. bFirstTime resets the array to a single empty column and the counter to 0;
    ''' each later call adds one column, so a sequence must start with bFirstTime True. Row order: 0
    ''' format, 1 filename, 2 setup ID, 3 and 4 report types, 5 filename number, 6 client number, 7
    ''' version, 8 special treatment, 9 bank, 10 auto-match, 11 match-OCR, 12 CONTRL filename, 13
    ''' validate flag.
    ''' </summary>
    Public Function UpdateImportArray(ByRef bFirstTime As Boolean, ByRef iFormatType As Short, ByRef sFilename As String, ByRef iFileSetup_ID As Short, ByRef eReportToPrint As valdeNia.BabelFiles.PrintType, ByRef eReportToScreen As valdeNia.BabelFiles.PrintType, ByRef iFilenameNo As Short, ByRef sClientNo As String, ByRef sVersion As String, ByRef sTreatSpecial As String, ByRef bAutoMatch As Boolean, ByRef bMatchOCR As Boolean, ByRef lBank As Integer, ByRef sFilenameCONTRLMessage As String, ByRef bValidateFile As Boolean) As String(,)

        If bFirstTime Then
            iArrayCounter = 0
            ReDim sImportArray(13, 0)
        End If

        ReDim Preserve sImportArray(13, iArrayCounter)

        ' For formats 996 and 990, the format is found by DetectFileFormat from the file itself,
        ' and a detected 16 is stored as Telepay2 instead.
        If iFormatType = 996 Or iFormatType = 990 Then
            sImportArray(0, iArrayCounter) = Trim(Str(DetectFileFormat(sFilename, True, sTreatSpecial)))
            If Val(sImportArray(0, iArrayCounter)) = 16 Then
                sImportArray(0, iArrayCounter) = Trim(Str(valdeNia.BabelFiles.FileType.Telepay2))
            End If
        Else
            ' Str puts a leading space before non-negative numbers. Trim removes it here and in
            ' rows 2 and 9, while row 5 keeps the space.
            sImportArray(0, iArrayCounter) = Trim(Str(iFormatType))
        End If
        sImportArray(1, iArrayCounter) = sFilename
        sImportArray(2, iArrayCounter) = Trim(Str(iFileSetup_ID))
        sImportArray(3, iArrayCounter) = CStr(eReportToPrint)
        sImportArray(4, iArrayCounter) = CStr(eReportToScreen)
        sImportArray(5, iArrayCounter) = Str(iFilenameNo)
        sImportArray(6, iArrayCounter) = sClientNo
        sImportArray(7, iArrayCounter) = sVersion
        sImportArray(8, iArrayCounter) = sTreatSpecial
        sImportArray(9, iArrayCounter) = Trim(Str(lBank))
        ' Boolean flags are stored as CStr text, 'True' or 'False'.
        sImportArray(10, iArrayCounter) = CStr(bAutoMatch)
        sImportArray(11, iArrayCounter) = CStr(bMatchOCR)
        sImportArray(12, iArrayCounter) = sFilenameCONTRLMessage
        sImportArray(13, iArrayCounter) = CStr(bValidateFile)

        iArrayCounter = iArrayCounter + 1

        ' The result holds every column added since the last first-time call.
        UpdateImportArray = VB6.CopyArray(sImportArray)

    End Function


End Module
