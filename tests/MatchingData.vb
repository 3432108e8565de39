' The databases the matching tests run on: a new program database from Profile.sql with one
' company, file setup, client and account, and a new stand-in ERP database from ERP.sql that the
' company's DB profile 1 points at, with the ERP queries stored as the ERP query setup stores them.
Friend Module MatchingData

    Friend Const ClientAccount As String = "15030012345"
    Friend ProgramDB As String
    Friend Folder As String
    Friend StepError As Exception
    ' The timers a test started; the test stops them when it ends, so they answer no other test's forms.
    Friend Timers As New List(Of Windows.Forms.Timer)

    Friend Sub Execute(ByVal sFile As String, ByVal sSQL As String)
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & sFile & ";Journal Mode=WAL"
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = sSQL
                k.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' The rows sSQL selects, a line each, their values joined by "|".
    Friend Function Rows(ByVal sFile As String, ByVal sSQL As String) As String
        Dim s As String = ""
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & sFile & ";Journal Mode=WAL"
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = sSQL
                Using r As Data.Common.DbDataReader = k.ExecuteReader
                    Do While r.Read
                        For i As Integer = 0 To r.FieldCount - 1
                            s = s & If(i > 0, "|", "") & r.GetValue(i).ToString
                        Next
                        s = s & vbLf
                    Loop
                End Using
            End Using
        End Using
        Return s
    End Function

    Friend Function NewFile(ByVal sName As String, ByVal sSchema As String) As String
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), sName & Guid.NewGuid.ToString("N") & ".mdb")
        Execute(sFile, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, sSchema)))
        Return sFile
    End Function

    ' aRules holds type, name and SQL of each automatic query, in the order they are tried.
    Friend Function NewSetup(ByVal sERPRows As String, ByVal sProgramRows As String, ByVal ParamArray aRules() As String) As valdeNia.Profile
        Dim sProgram As String = NewFile("Profile", "Profile.sql")
        ProgramDB = sProgram
        Dim sERP As String = NewFile("ERP", "ERP.sql")
        Dim i As Integer
        Dim s As String

        ' The company, file setup, client and account as the setup stores them (a new company is
        ' saved through the licence, clients and accounts by the client setup's own SQL).
        s = "INSERT INTO Company (Company_ID, Name) VALUES (1, 'Nordlys');"
        s = s & "INSERT INTO FileSetup (Company_ID, FileSetup_ID, Shortname, AutoMatch) VALUES (1, 1, 'Innbetalinger', 1); INSERT INTO FileSetup2 (Company_ID, FileSetup_ID2) VALUES (1, 1);"
        s = s & "INSERT INTO Client (Company_ID, Client_ID, ClientNo, Name, DBProfile_ID) VALUES (1, 1, '1001', 'Nordlys', 1);"
        s = s & "INSERT INTO ClientFormat (Company_ID, ClientFormat_ID, Client_ID, FormatIn) VALUES (1, 1, 1, 1);"
        s = s & "INSERT INTO Account (Company_ID, Account_ID, Client_ID, Account) VALUES (1, 1, 1, '" & ClientAccount & "');"
        s = s & "INSERT INTO DB_Profile (Constring1, Constring2, UID, PWD, DBProfile_ID, Name, ProviderType, DatabaseType, Company_ID) VALUES ('Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sERP & "', '', '', '', 1, 'ERP', " & CInt(valdeNia.DAL.ProviderType.OleDb) & ", 0, 1);"
        s = s & "INSERT INTO PatternGroup (Company_ID, PatternGroup_ID, DBProfile_ID, Name) VALUES ('1', 1, 1, 'Fakturanr');"
        s = s & "INSERT INTO Pattern (Company_ID, PatternGroup_ID, Description, Client_ID, Pattern_ID, DBProfile_ID, KID) VALUES (1, 1, '@#####@', 1, 1, 1, 'False');"
        s = s & "INSERT INTO Match_DiffAccounts (DiffAccount_ID, Company_ID, Client_ID, Name, Pattern, Type, Txt, [Function]) VALUES (9, '1', 1, 'Observasjon', '2999', '2', 'Observasjon', 'NOMATCH');"
        For i = 0 To UBound(aRules) Step 3
            s = s & Query(i \ 3 + 1, "1", i \ 3 + 1, aRules(i), aRules(i + 1), aRules(i + 2))
        Next i
        Execute(sProgram, s & sProgramRows)
        Execute(sERP, sERPRows)
        valdeNia.vb_Utils.SetEnvironment("BabelBase", sProgram)

        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Return oProfile
    End Function

    ' An ERP query of the ERP query setup: automatic ones (MatchType 1) are tried in Qorder, the
    ' manual window's searches (MatchType 2) sit in the slot Qorder names.
    Friend Function Query(ByVal iID As Integer, ByVal sMatchType As String, ByVal iQorder As Integer, ByVal sType As String, ByVal sName As String, ByVal sSQL As String) As String
        Return "INSERT INTO ERPQuery (Company_ID, DBProfile_ID, ERPQuery_ID, Name, MatchType, DescGroup, Qorder, Type, SpecialMatch, UseAdjustment, ProposeMatch, UseAdjustmentFinal, CustomerNoSearch, IncludeOCR, Roundings) VALUES (1, 1, " & iID & ", '" & sName & "', '" & sMatchType & "', '1', " & iQorder & ", '" & sType & "', '', 'True', 'False', 'False', 'False', 'False', '0');" &
            "INSERT INTO ERPQueryLine (Company_ID, DBProfile_ID, ERPQuery_ID, ERPQueryLine_ID, QueryLine) VALUES (1, 1, " & iID & ", 1, '" & valdeNia.vb_Utils.BBEncrypt(sSQL, 3).Replace("'", "''") & "');"
    End Function

    ' One file with one batch of the profile, as a run reads it, for matching and customer treatments.
    Friend Function NewFiles(ByVal oProfile As valdeNia.Profile) As valdeNia.BabelFiles
        Dim oBabelFiles As New valdeNia.BabelFiles
        oBabelFiles.VB_Profile = oProfile
        Dim oBabelFile As valdeNia.BabelFile = oBabelFiles.Add()
        oBabelFile.VB_Profile = oProfile
        oBabelFile.VB_FileSetupID = 1
        oBabelFile.CreateBatches()
        oBabelFile.Batches.Add().VB_Profile = oProfile
        Return oBabelFiles
    End Function

    Friend Function FinalInvoice(ByVal oPayment As valdeNia.Payment) As valdeNia.Invoice
        For Each oInvoice As valdeNia.Invoice In oPayment.Invoices
            If oInvoice.MATCH_Final And oInvoice.MATCH_Matched Then Return oInvoice
        Next
        Return Nothing
    End Function

    ' The match ids of the payment's final invoices, each followed by a blank.
    Friend Function FinalIDs(ByVal oPayment As valdeNia.Payment) As String
        Dim sIDs As String = ""
        For Each oInvoice As valdeNia.Invoice In oPayment.Invoices
            If oInvoice.MATCH_Final Then sIDs = sIDs & oInvoice.MATCH_ID & " "
        Next
        Return sIDs
    End Function

    ' A bank file in Telepay (BETFOR00, a BETFOR21 and BETFOR23 a payment, BETFOR99) to the client's
    ' account, of the payments given as name, account, amount in hundredths and text.
    Friend Function BankFile(ByVal ParamArray aPayments()() As String) As String
        Dim aLines As New List(Of String)
        Dim iSeq As Integer = 1
        Dim sHead As String = "00987654321" & ClientAccount
        Dim AddRecord = Sub(sBody As String)
                            Dim sRecord As String = ("AH200TBII0515" & iSeq.ToString("000000") & Space(19) & "04" & sBody).PadRight(320)
                            For i As Integer = 0 To 3
                                aLines.Add(sRecord.Substring(i * 80, 80))
                            Next
                            iSeq += 1
                        End Sub
        AddRecord("BETFOR00" & "00987654321" & Space(11) & "0001" & Space(6) & "0515")
        Dim n As Integer = 2
        For Each p() As String In aPayments
            AddRecord("BETFOR21" & sHead & n.ToString("0000") & Space(6) & "240520" & "R" & n.ToString().PadRight(29) & " " & p(1) & p(0).PadRight(30) & "Storgata 1".PadRight(60) & "0150" & "OSLO".PadRight(26) & New String("0"c, 15) & "602F " & p(2).PadLeft(15, "0"c))
            AddRecord("BETFOR23" & sHead & (n + 1).ToString("0000") & Space(6) & p(3).PadRight(147) & Space(30) & p(2).PadLeft(15, "0"c) & "D")
            n += 2
        Next
        AddRecord("BETFOR99" & "00987654321" & Space(11) & n.ToString("0000") & Space(6) & "0515" & Space(9) & aPayments.Length.ToString("00000"))
        Dim sFile As String = IO.Path.Combine(Folder, "bank.txt")
        IO.File.WriteAllLines(sFile, aLines)
        Return sFile
    End Function

    ' The main window as Sub Main would show it once the licence is read: its Load (which reads
    ' the licence first) is left out and the profile it would load is handed in.
    Friend Function MainWindow(ByVal oProfile As valdeNia.Profile) As PelnoVik.frmStart
        Dim frm As PelnoVik.frmStart = PelnoVik.frmStart.Instance
        GetType(PelnoVik.frmStart).GetField("oProfile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, oProfile)
        ' As a new start: no files left by a job of an earlier test that stopped half way.
        GetType(PelnoVik.frmStart).GetField("oBabelFiles", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(frm, Nothing)
        Return frm
    End Function

    ' A private field of the form, or calls its private method sName with aArgs.
    Friend Function Member(ByVal o As Object, ByVal sName As String, ByVal ParamArray aArgs() As Object) As Object
        Dim oMethod As Reflection.MethodInfo = o.GetType.GetMethod(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If oMethod Is Nothing Then Return o.GetType.GetField(sName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(o)
        Return oMethod.Invoke(o, aArgs)
    End Function

    ' Answers every message box, Yes where it asks.
    Friend Sub AnswerMessages()
        Dim oTimer As New Windows.Forms.Timer With {.Interval = 200}
        Timers.Add(oTimer)
        AddHandler oTimer.Tick, Sub()
                                    For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray
                                        UiScript.Seen(f)
                                        If f.Modal And f.GetType.Name.Contains("MessageBox") Then f.DialogResult = Windows.Forms.DialogResult.Yes
                                    Next
                                End Sub
        oTimer.Start()
    End Sub

    ' Does aSteps on the shown window of type sForm, one a tick, as a user would, while no message
    ' box waits; the last step closes it.
    Friend Sub WhenShown(ByVal sForm As String, ByVal ParamArray aSteps() As Action(Of Windows.Forms.Form))
        Dim i As Integer = 0
        Dim oTimer As New Windows.Forms.Timer With {.Interval = 300}
        Timers.Add(oTimer)
        AddHandler oTimer.Tick, Sub()
                                    Dim aForms() As Windows.Forms.Form = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToArray
                                    If aForms.Any(Function(f) f.GetType.Name.Contains("MessageBox")) Then Exit Sub
                                    For Each f As Windows.Forms.Form In aForms
                                        UiScript.Seen(f)
                                        If f.GetType.Name = sForm And f.Visible Then
                                            i = i + 1
                                            If i = aSteps.Length Then oTimer.Stop()
                                            Try
                                                aSteps(i - 1)(f)
                                            Catch ex As Exception
                                                If StepError Is Nothing Then StepError = ex
                                            End Try
                                            Exit Sub
                                        End If
                                    Next
                                End Sub
        oTimer.Start()
    End Sub

End Module
