' Jobs of the main window's menus (README, "Menu jobs"), run as their menu items run them, on a
' program database with company 1 (Nordlys), its file setup Innbetalinger (1) and its client 1001
' with the account 15030012345 (MatchingData). The main window itself opens only after the
' licence, so each job starts where its menu item's handler starts it.
Imports System.Windows.Forms
Imports Xunit

Public Class MenuTests

    ' A step for a message box (Mono's own form): its text kept, and closed.
    Private Shared Function MessageBox(ByVal aTexts As List(Of String)) As Func(Of Form, Boolean)
        Return Function(f As Form) As Boolean
                   If f.GetType.Name <> "MessageBoxForm" Then Return False
                   aTexts.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)))
                   f.BeginInvoke(New Action(AddressOf f.Close))
                   Return True
               End Function
    End Function

    ' A step for VB's input box (a plain form under Mono): sText typed, and OK; aTyped, if given,
    ' keeps each answer typed.
    Private Shared Function InputBox(ByVal sText As String, Optional ByVal aTyped As List(Of String) = Nothing) As Func(Of Form, Boolean)
        Return Function(f As Form) As Boolean
                   If f.GetType IsNot GetType(Form) Then Return False
                   If aTyped IsNot Nothing Then aTyped.Add(sText)
                   UiScript.All(Of TextBox)(f).Single().Text = sText
                   f.BeginInvoke(New Action(AddressOf UiScript.All(Of Button)(f).Single(Function(b) b.Text = "OK").PerformClick))
                   Return True
               End Function
    End Function

    ' Galrator, find account: the clients whose accounts hold the digits typed.
    <Fact>
    Public Sub AccountSearch_ListsTheClientWhoseAccountHoldsTheDigits()
        MatchingData.NewSetup("SELECT 1", "")
        Dim aFound As List(Of String) = Nothing

        Assert.True(UiScript.Run(Sub()
                                     ' As the menu item: the form's default instance, company 1.
                                     PelnoVik.My.MyProject.Forms.frmGalrator.SetCompanyID(1)
                                     PelnoVik.My.MyProject.Forms.frmGalrator.ShowDialog()
                                 End Sub,
            UiScript.On("frmGalrator", Sub(f)
                                           UiScript.Ctl(f, "txtAccount").Text = "1234 5"
                                           UiScript.Click(f, "cmdSearch")
                                       End Sub),
            UiScript.On("frmGalrator", Sub(f)
                                           aFound = CType(UiScript.Ctl(f, "lstResult"), ListBox).Items.Cast(Of Object).Select(Function(o) o.ToString).ToList
                                           UiScript.Click(f, "cmdClose")
                                       End Sub)))

        Assert.Equal({"15030012345  1001 Nordlys  (Innbetalinger)"}, aFound)
    End Sub

    ' Velvirel, client import: the clients of a client file (number;name;account) are added to the
    ' input file setup named in the dialog, with its observation account and invoice pattern; the
    ' client already there is left as it is.
    <Fact>
    Public Sub ClientImport_AddsTheFilesNewClientsToTheSetup()
        MatchingData.NewSetup("SELECT 1", "")
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "clients" & Guid.NewGuid.ToString("N") & ".txt")
        IO.File.WriteAllLines(sFile, {"1001;Nordlys;15030012345", "2001;Sorlys AS;15030054321", "3001;Vestlys AS;15030067890"})
        Dim aMessages As New List(Of String)

        Assert.True(UiScript.Run(Sub() PelnoVik.frmStart.Instance.Velvirel_ClientImport_Click(Nothing, Nothing),
            UiScript.On("frmClientImport", Sub(f)
                                               UiScript.Ctl(f, "txtFormatIn").Text = "1"
                                               UiScript.Click(f, "cmdOK")
                                           End Sub),
            Function(f As Form) As Boolean
                ' The file dialog (Mono's own form): the file's name typed, and Open.
                If f.GetType.Name <> "DialogForm" Then Return False
                UiScript.All(Of ComboBox)(f).Single(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = sFile
                Dim oOpen As Button = UiScript.All(Of Button)(f).Single(Function(b) b.Text = "Open")
                f.BeginInvoke(New Action(AddressOf oOpen.PerformClick))
                Return True
            End Function,
            MessageBox(aMessages)))

        Assert.Equal({"Oppdatering vellykket!"}, aMessages)
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Dim aClients = oProfile.FileSetups(1).Clients.Cast(Of valdeNia.Client).OrderBy(Function(c) c.ClientNo).ToList
        Assert.Equal({"1001", "2001", "3001"}, aClients.Select(Function(c) c.ClientNo))
        Assert.Equal({1, 2, 3}, aClients.Select(Function(c) c.Client_ID))
        Assert.Equal("Sorlys AS", aClients(1).Name)
        Assert.Equal("15030054321", aClients(1).Accounts(1).Account)
        Assert.Equal("99999", aClients(1).NoMatchAccount)
        Assert.Equal("@2####@", aClients(1).MatchPattern)
        Assert.Equal("15030067890", aClients(2).Accounts(1).Account)
    End Sub

    ' Miderel Finans, KAR check: the banks' account register can't be reached here, so no owner is
    ' ever confirmed; the numbers are checked first.
    <Fact>
    Public Sub AccountOwnerCheck_RefusesAWrongAccountNumber_AndOtherwiseSaysTheRegisterIsNotThere()
        Dim sOwner As String = "", sAddress As String = "", sError As String = "", sErrorExtra As String = ""

        Assert.False(PelnoVik.bb_utils.verifyAccountOwner(sOwner, sAddress, "987654325", "12345678904", sError, sErrorExtra, True))
        Assert.Equal("KAR: invalid account number", sError)

        Assert.False(PelnoVik.bb_utils.verifyAccountOwner(sOwner, sAddress, "987654325", "12345678903", sError, sErrorExtra, True))
        Assert.Equal("KAR: the banks' account register is not available", sError)
        Assert.Equal("987654325 / 12345678903", sErrorExtra)
        Assert.Equal("", sOwner)
    End Sub

    ' Help, support mail: the user's name, phone and comments, with a copy of the database, go by
    ' SMTP to the company's support address (the mail server of the config's mail settings).
    <Fact>
    Public Sub SupportMail_SendsTheUsersTextAndACopyOfTheDatabaseToSupport()
        MatchingData.NewSetup("SELECT 1", "UPDATE Company SET EmailSMTP = 1, eMailSender = 'pelnovik@nordlys.no', EMailSupport = 'support@nordlys.no' WHERE Company_ID = 1;")
        Dim aMessages As New List(Of String)
        Dim oServer As New Servers.SmtpServer
        oServer.Start()
        Try
            Assert.True(UiScript.Run(Sub() PelnoVik.frmStart.Instance.HelpSupportmail_Click(Nothing, Nothing),
                UiScript.On("frmSupportMail_New", Sub(f)
                                                      UiScript.Ctl(f, "txtName").Text = "Kari Nordmann"
                                                      UiScript.Ctl(f, "txtPhone").Text = "22 33 44 55"
                                                      UiScript.Ctl(f, "txtComments").Text = "The return file was not read."
                                                      UiScript.Click(f, "cmdOK")
                                                  End Sub),
                MessageBox(aMessages)))

            Assert.Equal({"62026 languagestring is missing."}, aMessages)
            Dim oMail As Servers.SmtpServer.Message = oServer.Messages().Single()
            Assert.Equal({"support@nordlys.no"}, oMail.Recipients)
            Assert.Contains("The return file was not read.", oMail.Data)
            Assert.Contains("Kari Nordmann", oMail.Data)
            Assert.Contains("22 33 44 55", oMail.Data)
            Assert.Contains("filename=" & IO.Path.GetFileName(Environment.GetEnvironmentVariable("BabelBase")) & "_copy", oMail.Data)
        Finally
            oServer.Stop()
        End Try
    End Sub

    ' Help, About: the program's version (the core's, valdeNia.dll, which the build leaves at
    ' 0.0.0.0) and the database's.
    <Fact>
    Public Sub About_ShowsTheProgramsVersion()
        MatchingData.MainWindow(MatchingData.NewSetup("SELECT 1", "INSERT INTO Version (VersionNo) VALUES ('1.0.0');")).HelpAbout_Click(Nothing, Nothing)
        Dim oAbout As PelnoVik.frmAbout = PelnoVik.My.MyProject.Forms.frmAbout
        Try
            Assert.True(oAbout.Visible)
            Assert.Equal("Programversion 0.0.0" & vbCrLf & "DatabaseVersion 1.0.0", oAbout.lblVersion.Text)
        Finally
            oAbout.Close()
        End Try
    End Sub

    ' Help, support mail on a developer's machine (not RunTime): the form lists the profile's send
    ' and return profiles.
    <Fact>
    Public Sub SupportMailForm_ListsTheSendAndReturnProfiles()
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup("SELECT 1", "UPDATE FileSetup SET FromAccountingSys = 1, FileSetupOut = 2, FileNameIn1 = 'pay.txt';" &
            "INSERT INTO FileSetup (Company_ID, FileSetup_ID, Shortname, FileSetupOut, FileNameIn1) VALUES (1, 2, 'Retur', 1, 'ret.txt'); INSERT INTO FileSetup2 (Company_ID, FileSetup_ID2) VALUES (1, 2);")
        Dim aLists As List(Of String) = Nothing
        Dim oRunTime As Reflection.FieldInfo = GetType(PelnoVik.vb_Utils).GetField("bDebugRuntime", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        PelnoVik.vb_Utils.RunTime()
        oRunTime.SetValue(Nothing, False)
        Try
            Assert.True(UiScript.Run(Sub() MatchingData.MainWindow(oProfile).HelpSupportmail_Click(Nothing, Nothing),
                UiScript.On("frmSupportMail_New", Sub(f)
                                                      aLists = {"lstSendProfiles", "lstReturnProfiles"}.Select(Function(s) String.Join(",", CType(UiScript.Ctl(f, s), ListBox).Items.Cast(Of Object))).ToList
                                                      UiScript.Click(f, "cmdCancel")
                                                  End Sub)))
        Finally
            oRunTime.SetValue(Nothing, True)
        End Try

        Assert.Equal({"Innbetalinger", "Retur"}, aLists)
    End Sub

    ' Change stored folder paths, as frmChangeFilePaths runs it with the paths typed: a from-path
    ' typed with a blank after it still moves the stored folders under it to the new one.
    <Fact>
    Public Sub ChangeFolders_MovesTheStoredPaths_WhenTheFromPathIsTypedWithABlankAfterIt()
        MatchingData.NewSetup("SELECT 1", "UPDATE Company SET BackUpPath = 'C:\Old\Backup' WHERE Company_ID = 1; UPDATE FileSetup SET FileNameIn1 = 'C:\Old\In\bank.txt' WHERE Filesetup_ID = 1;")

        PelnoVik.Start.ChangeAllFoldersInPelnoVik("C:\Old ", "D:\New", False)

        Assert.Equal("D:\New\Backup" & vbLf, MatchingData.Rows(MatchingData.ProgramDB, "SELECT BackUpPath FROM Company"))
        Assert.Equal("D:\New\In\bank.txt" & vbLf, MatchingData.Rows(MatchingData.ProgramDB, "SELECT FileNameIn1 FROM FileSetup"))
    End Sub

    ' Create SQL Server database (File menu), as its handler calls it once its daily code is taken:
    ' the database asked for is made in the server that the OLE DB connection string names (a folder
    ' of the SQL Server stand-in), with the tables and columns of Profile.sql; the same name again
    ' is refused.
    <Fact>
    Public Sub CreateSQLServerDatabase_MakesProfileSqlsTables_AndRefusesANameTaken()
        Dim sServer As String = IO.Path.Combine(IO.Path.GetTempPath(), "sqlserver" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sServer)
        Dim aTexts As New List(Of String)
        Dim bMade, bAgain As Boolean
        Dim sConnection As String = "Provider=sqloledb;Data Source=" & sServer & ";Integrated Security=SSPI"

        Assert.True(UiScript.Run(Sub() bMade = PelnoVik.Start.CreateSQLServerDatabase(), InputBox("PelnoVik2"), InputBox(sConnection)))
        Assert.True(UiScript.Run(Sub() bAgain = PelnoVik.Start.CreateSQLServerDatabase(), InputBox("PelnoVik2"), InputBox(sConnection), MessageBox(aTexts)))

        Dim sColumns As String = "SELECT m.name || '.' || p.name FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type = 'table' ORDER BY m.name, p.cid"
        Assert.True(bMade)
        Assert.Equal(MatchingData.Rows(MatchingData.NewFile("Profile", "Profile.sql"), sColumns), MatchingData.Rows(IO.Path.Combine(sServer, "PelnoVik2.db"), sColumns))
        Assert.False(bAgain)
        Assert.Equal({"48028 languagestring is missing."}, aTexts)
        Assert.Equal({"PelnoVik2.db"}, IO.Directory.GetFiles(sServer).Select(Function(s) IO.Path.GetFileName(s)))
    End Sub

    ' A double-click on the send profiles list while it holds no profile (a company with return
    ' profiles only) runs nothing.
    <Fact>
    Public Sub SendProfilesDoubleClick_OnAnEmptyList_RunsNothing()
        Dim frm As PelnoVik.frmStart = MatchingData.MainWindow(MatchingData.NewSetup("SELECT 1", ""))
        frm.lstSendProfiles.Items.Clear()

        MatchingData.Member(frm, "lstSendProfiles_DoubleClick", Nothing, Nothing)
    End Sub

    ' Create SQL Server database (File menu) as its handler runs it: a code typed far below the
    ' day's code (0) is refused, so the database's name is never asked for.
    <Fact>
    Public Sub CreateSQLServerDatabaseMenu_RefusesACodeFarBelowTheDaysCode()
        ' The code, then (if the code were taken) no name, which ends the job.
        Dim aTyped As New List(Of String)
        UiScript.Run(Sub() MatchingData.Member(PelnoVik.frmStart.Instance, "CreateSQLServerDB_Click", Nothing, Nothing), InputBox("0", aTyped), InputBox("", aTyped))

        Assert.Equal({"0"}, aTyped)
    End Sub

End Class
