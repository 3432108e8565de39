Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' The setup jobs (002) as the main window starts them: the setup class gets the company's
''' profile and shows its screens, which ScreenUser fills in and confirms.
''' </summary>
Public Class SetupTests

    ' A new database from Profile.sql (the program's BabelBase, with its formats and the bank a file
    ' setup points at until one is chosen) with the company and the SQL of sExtra.
    Private Shared Sub NewDatabase(Optional ByVal sExtra As String = "")
        ' Each call makes its own database file in the temp folder, named with a fresh GUID in "N"
        ' form (32 hex digits, no hyphens), so no test reads rows another test wrote.
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "Profile" & Guid.NewGuid.ToString("N") & ".mdb")
        ' The provider is looked up by its invariant name, so the SQLite factory must be
        ' registered with DbProviderFactories when the tests run, or GetFactory throws before any
        ' file is made.
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & sFile
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                ' Profile.sql is read from the test binaries' base directory, so it must be copied
                ' beside them. The company row with ID 1 comes before sExtra, so the extra rows
                ' can use Company_ID 1. The script, the insert and sExtra all run as one command
                ' text, so every statement needs its closing semicolon.
                k.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Profile.sql")) &
                    "INSERT INTO Company (Company_ID, Name) VALUES (1, 'Nordlys');" & sExtra
                k.ExecuteNonQuery()
            End Using
        End Using
        ' The path goes into a process-wide variable, and the last call wins. Scalar, the
        ' MatchingData helpers and the connection strings typed into the ERP screens all read it
        ' back from here, so NewDatabase must run first in any test that uses them.
        Environment.SetEnvironmentVariable("BabelBase", sFile)
    End Sub

    ''' <summary>
    ''' Opens a new connection for each query and returns the first column of the first row, or
    ''' Nothing when there is no row. SQLite hands back integers as Int64, which is why the asserts
    ''' compare with values such as 1L.
    ''' </summary>
    Private Shared Function Scalar(ByVal sSQL As String) As Object
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            ' Reads whichever database NewDatabase last pointed BabelBase at; Journal Mode=WAL is
            ' set on this connection only through its connection string.
            c.ConnectionString = "Data Source=" & Environment.GetEnvironmentVariable("BabelBase") & ";Journal Mode=WAL"
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = sSQL
                Return k.ExecuteScalar()
            End Using
        End Using
    End Function

    ' A send profile PAY (from the accounting system) whose return PAY2 goes to the bank, with a
    ' client of it, as the setup screens leave them.
    Private Shared Function NewProfile() As valdeNia.Profile
        ' The profile is built in memory only, with no Load, so the tests that use it need no
        ' database. The send setup and the return setup name each other through FileSetupOut (1
        ' points to 2, and 2 points to 1), and the one client hangs under the send setup.
        Dim oProfile As New valdeNia.Profile
        ' The tests later index FileSetups from 1 in the order the setups were added:
        ' FileSetups(1) is this send setup and FileSetups(2) is the return.
        Dim oSend As valdeNia.FileSetup = oProfile.FileSetups.Add()
        oSend.FileSetup_ID = 1 : oSend.FileSetupOut = 2 : oSend.ShortName = "PAY"
        oSend.FromAccountingSystem = True : oSend.Enum_ID = valdeNia.BabelFiles.FileType.Telepay
        Dim oReturn As valdeNia.FileSetup = oProfile.FileSetups.Add()
        oReturn.FileSetup_ID = 2 : oReturn.FileSetupOut = 1 : oReturn.ShortName = "PAY2"
        oReturn.Enum_ID = valdeNia.BabelFiles.FileType.PAYMUL : oReturn.FileNameOut1 = "C:\out\bank.edi"
        ' The sequence test expects this to change to PerFilesetup once its screen is saved, so it
        ' starts on a different value.
        oReturn.SeqnoType = valdeNia.BabelFiles.SeqnoType.FromImportfile
        Dim oClient As valdeNia.Client = oSend.Clients.Add()
        ' KIDStart starts at -1 so the split test can show its own value of 3 replacing it.
        oClient.ClientNo = "1001" : oClient.Name = "Acme" : oClient.KIDStart = -1
        Return oProfile
    End Function

    ' Selects the format the list shows under that name (the page puts 100 spaces after it).
    Private Shared Sub SelectFormat(ByVal f As Form, ByVal sName As String)
        ' The list is found by control name, so a renamed lstFormats makes Find fail here rather
        ' than silently select nothing.
        Dim oList As ListBox = ScreenUser.Find(Of ListBox)(f, "lstFormats")
        For i As Integer = 0 To oList.Items.Count - 1
            ' The match needs the name followed by exactly 100 spaces, so "Telepay" does not hit
            ' an item that merely begins with those letters, such as one starting "Telepay2". If
            ' no item matches, nothing is selected and the page acts as in the test for a page
            ' with no format.
            If oList.GetItemText(oList.Items(i)).StartsWith(sName & Space(100)) Then oList.SetSelected(i, True)
        Next
    End Sub

    ''' <summary>
    ''' Walks the whole new-profile wizard by pressing Next on each page in the order shown. It
    ''' checks what each page wrote into the profile, even though Finish ends in the licence error.
    ''' </summary>
    <Fact>
    Public Sub NewProfileWizard_KeepsEveryPageInTheProfile_AndReadsTheLicenceToFinish()
        NewDatabase()
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Dim oSetup As New BabelSetup.vbBabelSetup
        oSetup.Profile = oProfile
        ' With -1 the wizard starts at the which-profile page. The change-profile test, which
        ' passes 1, instead starts at the format page.
        oSetup.Filesetup_ID = -1
        Dim sSecurity As String = ""
        Using oUser As New ScreenUser
            ' Each At call scripts one appearance of the named form. Where a form name is scripted
            ' twice, the handlers are used in the order they were registered.
            oUser.At("frmWiz2_WhichProfile", Sub(f) ScreenUser.Press(f, "CmdNext"))
            oUser.At("frmWiz3_FormatFromAccount", Sub(f)
                                                       SelectFormat(f, "Telepay")
                                                       ScreenUser.Press(f, "CmdNext")
                                                   End Sub)
            oUser.At("frmWiz4_FilenameAccount", Sub(f)
                                                     ScreenUser.Find(Of TextBox)(f, "txtFromInternal").Text = "C:\in\pay.txt"
                                                     ScreenUser.Press(f, "CmdNext")
                                                 End Sub)
            oUser.At("frmWiz5_FormatToBank", Sub(f)
                                                  SelectFormat(f, "Pain.001 (ISO 20022)")
                                                  ScreenUser.Press(f, "CmdNext")
                                              End Sub)
            oUser.At("frmWiz6_FilenameToBank", Sub(f)
                                                    ' The caption is captured while the page is open and
                                                    ' checked only after the Using block, once the
                                                    ' wizard has ended.
                                                    sSecurity = ScreenUser.Find(Of Button)(f, "cmdSecurity").Text
                                                    ScreenUser.Find(Of TextBox)(f, "txtToBank").Text = "C:\out\bank.edi"
                                                    ' The typed bank name is not in the database yet,
                                                    ' which is what makes the wizard create a bank with
                                                    ' number 1000.
                                                    ScreenUser.Find(Of ComboBox)(f, "cmbBankname").Text = "Testbank"
                                                    ScreenUser.Press(f, "CmdNext")
                                                End Sub)
            oUser.At("frmWiz_Report", Sub(f) ScreenUser.Press(f, "CmdNext"))
            oUser.At("frmWiz8_Name", Sub(f)
                                          ScreenUser.Find(Of TextBox)(f, "txtProfilename").Text = "PAY"
                                          ScreenUser.Press(f, "CmdNext")
                                      End Sub)
            ' Finish is pressed here instead of choosing to go on to the return profile, so the
            ' run ends in the licence check.
            oUser.At("frmWiz9_Continue", Sub(f) ScreenUser.Press(f, "CmdFinish"))

            ' Finishing counts the profile's formats against the licence, which stays in force:
            ' there is no licence file here.
            Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() oSetup.Setup())
            Assert.Contains("LicRead", ex.Message)
            ' Zero steps left means every scripted page was actually shown. No reported errors
            ' means the only failure was the licence exception caught above.
            Assert.Equal(0, oUser.StepsLeft)
            Assert.Empty(oUser.Errors)
        End Using

        ' The profile is read after the wizard threw, so these values are the ones the pages wrote
        ' before Finish, not the result of a save.
        Dim oSend As valdeNia.FileSetup = oProfile.FileSetups(1)
        Dim oReturn As valdeNia.FileSetup = oProfile.FileSetups(2)
        Assert.Equal("PAY", oSend.ShortName)
        ' Telepay from the accounting system, pain.001 to the bank: the formats the run reads and writes.
        Assert.Equal(CShort(valdeNia.BabelFiles.FileType.Telepay2), oSend.Enum_ID)
        ' The file name typed on the accounting-file page lands in FileNameIn1 of the send setup.
        Assert.Equal("C:\in\pay.txt", oSend.FileNameIn1)
        ' The page's captions are the setup's own texts (55050).
        Assert.Equal("Security", sSecurity)
        ' The return setup is named from the name typed on the name page plus "2": "PAY" gives
        ' "PAY2".
        Assert.Equal("PAY2", oReturn.ShortName)
        Assert.Equal(CShort(valdeNia.BabelFiles.FileType.Pain001), oReturn.Enum_ID)
        Assert.Equal("C:\out\bank.edi", oReturn.FileNameOut1)
        ' A bank not known before is numbered from 1000 and stored at once.
        Assert.Equal(1000, oReturn.Bank_ID)
        ' Scalar reads straight from the file, so the new bank row was written to the database
        ' even though finishing threw and nothing was saved.
        Assert.Equal("Testbank", Scalar("SELECT Name FROM Bank WHERE Bank_ID = 1000"))
        ' NewCol marks the send setup as not yet stored, since the refused Finish saved nothing.
        Assert.Equal(valdeNia.Profile.CollectionStatus.NewCol, oSend.Status)
    End Sub

    ''' <summary>
    ''' Goes on from the send profile into the return profile. It checks that the bank typed earlier
    ''' is offered again and is not stored a second time.
    ''' </summary>
    <Fact>
    Public Sub BankMadeInTheWizard_OfferedOnTheReturnPage_AndStoredOnce()
        NewDatabase()
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Dim oSetup As New BabelSetup.vbBabelSetup
        oSetup.Profile = oProfile
        oSetup.Filesetup_ID = -1
        Dim aOffered() As Object = Nothing
        Using oUser As New ScreenUser
            oUser.At("frmWiz2_WhichProfile", Sub(f) ScreenUser.Press(f, "CmdNext"))
            oUser.At("frmWiz3_FormatFromAccount", Sub(f)
                                                       SelectFormat(f, "Telepay")
                                                       ScreenUser.Press(f, "CmdNext")
                                                   End Sub)
            oUser.At("frmWiz4_FilenameAccount", Sub(f)
                                                     ScreenUser.Find(Of TextBox)(f, "txtFromInternal").Text = "C:\in\pay.txt"
                                                     ScreenUser.Press(f, "CmdNext")
                                                 End Sub)
            oUser.At("frmWiz5_FormatToBank", Sub(f)
                                                  SelectFormat(f, "Pain.001 (ISO 20022)")
                                                  ScreenUser.Press(f, "CmdNext")
                                              End Sub)
            oUser.At("frmWiz6_FilenameToBank", Sub(f)
                                                    ScreenUser.Find(Of TextBox)(f, "txtToBank").Text = "C:\out\bank.edi"
                                                    ScreenUser.Find(Of ComboBox)(f, "cmbBankname").Text = "Testbank"
                                                    ScreenUser.Press(f, "CmdNext")
                                                End Sub)
            oUser.At("frmWiz_Report", Sub(f) ScreenUser.Press(f, "CmdNext"))
            oUser.At("frmWiz8_Name", Sub(f)
                                          ScreenUser.Find(Of TextBox)(f, "txtProfilename").Text = "PAY"
                                          ScreenUser.Press(f, "CmdNext")
                                      End Sub)
            oUser.At("frmWiz9_Continue", Sub(f)
                                              ' Choosing to continue with the return profile makes
                                              ' Next lead to the return pages instead of ending
                                              ' the wizard.
                                              ScreenUser.Find(Of RadioButton)(f, "optContinueReturnProfile").Checked = True
                                              ScreenUser.Press(f, "CmdNext")
                                          End Sub)
            oUser.At("frmWiz11_FilenameFromBank", Sub(f)
                                                       Dim oBanks As ComboBox = ScreenUser.Find(Of ComboBox)(f, "cmbBankname")
                                                       ' The combo's items are copied at the moment the
                                                       ' page shows, before the handler types into the
                                                       ' combo, so the check sees what was offered rather
                                                       ' than what was typed.
                                                       aOffered = oBanks.Items.Cast(Of Object).ToArray
                                                       oBanks.Text = "Testbank"
                                                       ScreenUser.Press(f, "CmdNext")
                                                   End Sub)
            ' Cancelling on the next page ends the wizard, and Setup then returns False.
            oUser.At("frmWiz13_FilenameToAccount", Sub(f) ScreenUser.Press(f, "CmdCancel"))
            Assert.False(oSetup.Setup())
            Assert.Equal(0, oUser.StepsLeft)
            Assert.Empty(oUser.Errors)
        End Using
        ' Exactly one item is offered, the bank made on the send page a few pages earlier.
        Assert.Equal({"Testbank"}, aOffered)
        ' Choosing the same name again on the return page leaves one bank row with that name, not
        ' two.
        Assert.Equal(1L, Scalar("SELECT COUNT(*) FROM Bank WHERE Name = 'Testbank'"))
        ' The return setup keeps bank number 1000 from the first creation.
        Assert.Equal(1000, oProfile.FileSetups(2).Bank_ID)
    End Sub

    ''' <summary>
    ''' Deletes a stored send profile from the main window's button. The save that follows stops at
    ''' the licence, and the test checks that the database is left unchanged and open for writing.
    ''' </summary>
    <Fact>
    Public Sub DeleteProfile_FromTheMainWindow_ReachesTheLicence_AndLeavesTheDatabaseFree()
        ' The two stored setups point at each other through FilesetupOut (1 to 2 and 2 to 1), like
        ' the pair the wizard writes, and each has a matching FileSetup2 row.
        NewDatabase("INSERT INTO FileSetup (Company_ID, Filesetup_ID, Shortname, FromAccountingSys, FilenameIn1, FilesetupOut) VALUES (1, 1, 'PAY', 1, 'C:\in\pay.txt', 2);" &
                    "INSERT INTO FileSetup (Company_ID, Filesetup_ID, Shortname, FromAccountingSys, FilenameIn1, FilesetupOut) VALUES (1, 2, 'PAY2', 0, 'C:\in\ret.txt', 1);" &
                    "INSERT INTO FileSetup2 (Company_ID, FileSetup_ID2) VALUES (1, 1); INSERT INTO FileSetup2 (Company_ID, FileSetup_ID2) VALUES (1, 2);")
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Dim frm As PelnoVik.frmStart = MatchingData.MainWindow(oProfile)
        frm.FillListboxes()
        ' Index 0 selects the first send profile in the filled list, the one the delete button
        ' acts on.
        frm.lstSendProfiles.SelectedIndex = 0
        MatchingData.AnswerMessages()
        ' The click handler is private, so it is reached by name with Nothing as sender and event
        ' arguments. Record.Exception keeps the failure for the asserts instead of failing the
        ' test. The cause is read from InnerException, so the recorded exception wraps the licence
        ' error.
        Dim ex As Exception = Record.Exception(Sub() MatchingData.Member(frm, "cmdDeleteProfile_Click", Nothing, Nothing))
        ' The main window's timers are stopped so nothing of that window runs on after the test.
        MatchingData.Timers.ForEach(Sub(t) t.Stop())
        UiScript.Release()
        ' Save asks the licence, which stays in force, once the company's setups are deleted.
        Assert.Contains("LicRead", ex.InnerException.Message)
        ' The refused save is rolled back and its transaction ended: the database takes a write.
        MatchingData.Execute(Environment.GetEnvironmentVariable("BabelBase"), "UPDATE Company SET City = 'Tromsø'")
        ' The cross join counts FileSetup rows for each company name. One company and both setups
        ' still stored give the name, a bar, and 2, so the delete was undone. Rows comes back as
        ' values joined by "|", with a line feed after each row.
        Assert.Equal("Nordlys|2" & vbLf, MatchingData.Rows(Environment.GetEnvironmentVariable("BabelBase"), "SELECT C.Name, COUNT(*) FROM Company C, FileSetup F GROUP BY C.Name"))
    End Sub

    ''' <summary>
    ''' Starts the dialog for this send profile and checks its format list after the dialog's option
    ''' code has thrown on the licence.
    ''' </summary>
    <Fact>
    Public Sub FISendProfile_ListsTheTBIFormats_AndReadsTheLicence()
        NewDatabase()
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Dim oSetup As New BabelSetup.vbBabelSetup
        oSetup.Profile = oProfile
        oSetup.Filesetup_ID = -1
        ' The dialog's options read the licence (IsThisDNBXMLIntegrator) once its format list is filled.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Function() oSetup.Start_ZenmeTro_TBIW_SendProfile())
        Assert.Contains("LicRead", ex.Message)
        ' The form lives in a private static field of the Setup type, read by reflection with
        ' GetValue(Nothing). If the field or type is renamed, GetType or GetField returns Nothing
        ' and this line throws instead of asserting.
        Dim frm As Form = CType(GetType(BabelSetup.vbBabelSetup).Assembly.GetType("BabelSetup.Setup").GetField("frmZenmeTro_TBIW_Send", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Form)
        ' The check passes when at least one combo item starts with the mapping prefix; the other
        ' items are not checked.
        Assert.Contains(ScreenUser.Find(Of ComboBox)(frm, "cmbFormat").Items.Cast(Of String), Function(s) s.StartsWith("PelnoVik Mapping "))
    End Sub

    ''' <summary>
    ''' Pressing Next with no format selected must show the page's own message and keep the same
    ''' page open.
    ''' </summary>
    <Fact>
    Public Sub WizardPageWithoutAFormat_ShowsItsOwnMessage_AndStays()
        NewDatabase()
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Dim oSetup As New BabelSetup.vbBabelSetup
        oSetup.Profile = oProfile
        oSetup.Filesetup_ID = -1
        Using oUser As New ScreenUser
            oUser.At("frmWiz2_WhichProfile", Sub(f) ScreenUser.Press(f, "CmdNext"))
            oUser.At("frmWiz3_FormatFromAccount", Sub(f)
                                                       ' Clearing the selection makes sure no format is
                                                       ' chosen, whatever the list selects when it is
                                                       ' filled.
                                                       ScreenUser.Find(Of ListBox)(f, "lstFormats").ClearSelected()
                                                       ScreenUser.Press(f, "CmdNext")
                                                   End Sub)
            ' The second handler for the same form name shows the page came back after the refused
            ' Next. Cancel then ends the wizard.
            oUser.At("frmWiz3_FormatFromAccount", Sub(f) ScreenUser.Press(f, "CmdCancel"))
            Assert.False(oSetup.Setup())
            ' Exactly one message is expected, so the page must not add a second one on Cancel.
            Assert.Equal({"Please select a format"}, oUser.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' Fills the company page and visits its custom-text and e-mail dialogs, sending the test mail
    ''' through a local SMTP server. The profile is new and never loaded, so everything asserted
    ''' comes from the screens.
    ''' </summary>
    <Fact>
    Public Sub CompanyInfo_CustomTextsAndMailSetup_KeptInTheProfile_AndTheTestMailSent()
        NewDatabase()
        Dim oServer As New Servers.SmtpServer
        ' The server is started before the screens run, so the test mail sent from the e-mail
        ' dialog has somewhere to go.
        oServer.Start()
        Dim oProfile As New valdeNia.Profile
        Dim oCompany As New BabelSetup.Company
        oCompany.Profile = oProfile
        Using oUser As New ScreenUser
            oUser.At("frmWiz1_Company", Sub(f)
                                             ScreenUser.Find(Of TextBox)(f, "txtCompany").Text = "Nordlys AS"
                                             ScreenUser.Find(Of TextBox)(f, "txtCity").Text = "Tromsø"
                                             ScreenUser.Press(f, "cmdCustom")
                                         End Sub)
            oUser.At("frmCustomized", Sub(f)
                                           ScreenUser.Find(Of TextBox)(f, "txtCustom1").Text = "Project"
                                           ScreenUser.Press(f, "cmdOK")
                                       End Sub)
            ' The company page shows again after each dialog closes, which is why it is scripted
            ' three times in all.
            oUser.At("frmWiz1_Company", Sub(f) ScreenUser.Press(f, "cmdEMail"))
            oUser.At("frmEmail", Sub(f)
                                      ScreenUser.Find(Of RadioButton)(f, "optSMTP").Checked = True
                                      ScreenUser.Find(Of TextBox)(f, "txtSender").Text = "post@nordlys.example"
                                      ScreenUser.Find(Of TextBox)(f, "txtSupport").Text = "support@nordlys.example"
                                      ' Test is pressed before OK, so the mail is sent with the
                                      ' values just typed.
                                      ScreenUser.Press(f, "cmdTest")
                                      ScreenUser.Press(f, "cmdOK")
                                  End Sub)
            ' Next on the company page ends the job, and Start then returns True.
            oUser.At("frmWiz1_Company", Sub(f) ScreenUser.Press(f, "CmdNext"))
            Assert.True(oCompany.Start())
            Assert.Empty(oUser.Errors)
        End Using
        oServer.Stop()
        ' Single fails if no mail arrived or if more than one did.
        Dim oMail As Servers.SmtpServer.Message = oServer.Messages().Single()
        ' The mail goes only to the support address typed, not to the sender address.
        Assert.Equal({"support@nordlys.example"}, oMail.Recipients)
        Assert.Contains("Subject: PelnoVik Testmail", oMail.Data)
        Assert.Equal("Nordlys AS", oProfile.CompanyName)
        Assert.Equal("Tromsø", oProfile.CompanyCity)
        Assert.Equal("Project", oProfile.Custom1Text)
        Assert.Equal("post@nordlys.example", oProfile.EmailSender)
        ' Changed marks the profile so that a later save writes the company fields.
        Assert.Equal(valdeNia.Profile.CollectionStatus.Changed, oProfile.Status)
    End Sub

    ''' <summary>
    ''' With backup switched off again, an emptied days field must not block Next or raise an error.
    ''' </summary>
    <Fact>
    Public Sub CompanyInfo_BackupOffWithTheDaysEmptied_KeptInTheProfile()
        NewDatabase()
        Dim oProfile As New valdeNia.Profile
        Dim oCompany As New BabelSetup.Company
        oCompany.Profile = oProfile
        Using oUser As New ScreenUser
            oUser.At("frmWiz1_Company", Sub(f)
                                             ScreenUser.Find(Of TextBox)(f, "txtCompany").Text = "Nordlys AS"
                                             ScreenUser.Find(Of CheckBox)(f, "chkBackup").Checked = True
                                             ' The days field is emptied while backup is on, then
                                             ' backup is switched off, so the page is left holding
                                             ' an empty number it no longer needs.
                                             ScreenUser.Find(Of TextBox)(f, "txtDelDays").Text = ""
                                             ScreenUser.Find(Of CheckBox)(f, "chkBackup").Checked = False
                                             ScreenUser.Press(f, "CmdNext")
                                         End Sub)
            Assert.True(oCompany.Start())
            Assert.Empty(oUser.Errors)
        End Using
        Assert.Equal("Nordlys AS", oProfile.CompanyName)
        Assert.Equal(valdeNia.Profile.CollectionStatus.Changed, oProfile.Status)
    End Sub

    <Fact>
    Public Sub ClientSetup_AccountAndProfileForAClient_StoredInTheDatabase()
        ' A new install's first client, with an account, a profile and a difference account: each
        ' numbered from the highest number stored, of which there is none yet.
        NewDatabase("INSERT INTO FileSetup (Company_ID, Filesetup_ID, Shortname, FromAccountingSys, FilenameIn1, FilesetupOut) VALUES (1, 1, 'PAY', 1, 'C:\in\pay.txt', 2);" &
                    "INSERT INTO FileSetup (Company_ID, Filesetup_ID, Shortname, FromAccountingSys, FilenameIn1, FilesetupOut) VALUES (1, 3, 'OCR', 1, 'C:\in\ocr.txt', 4);")
        ' StartNew opens the client screen for a new client, and every number the client gets
        ' comes from the database.
        Dim oSetup As New BabelSetup.ClientSetup
        Using oUser As New ScreenUser
            oUser.Answer = "Yes" ' save the client
            oUser.At("frmClientSettings", Sub(f)
                                               ScreenUser.Find(Of TextBox)(f, "txtClientNo").Text = "1001"
                                               ScreenUser.Find(Of TextBox)(f, "txtClientName").Text = "Acme"
                                               ' The client is added before the account and the
                                               ' difference account that hang under it.
                                               ScreenUser.Press(f, "cmdAddEasyClient")
                                               ScreenUser.Find(Of TextBox)(f, "txtDiffAccountName").Text = "Rounding"
                                               ScreenUser.Find(Of TextBox)(f, "txtDiffPattern").Text = "8160"
                                               ScreenUser.Press(f, "cmdAddEasyDiffAccount")
                                               ScreenUser.Find(Of TextBox)(f, "txtAccountNo").Text = "12345678903"
                                               ScreenUser.Press(f, "cmdAddEasyAccount")
                                               ' The profile list opens from the client screen. The
                                               ' client screen is scripted again afterwards because
                                               ' it reappears when this dialog closes.
                                               ScreenUser.Press(f, "cmdSelectProfiles")
                                           End Sub)
            oUser.At("frmClientProfiles", Sub(f)
                                               ' The first item in the possible list is the profile
                                               ' that ends up as format 3, the setup inserted
                                               ' second.
                                               ScreenUser.Find(Of ListBox)(f, "lstPossible").SelectedIndex = 0
                                               ScreenUser.Press(f, "cmdSelectOne")
                                               ScreenUser.Press(f, "cmdOK")
                                           End Sub)
            oUser.At("frmClientSettings", Sub(f) ScreenUser.Press(f, "cmdOK"))
            ' True means the client was saved through OK after the scripted Yes answer.
            Assert.True(oSetup.StartNew())
            Assert.Empty(oUser.Errors)
        End Using
        ' Client_ID is 1 because no client was stored before: the highest stored number, none,
        ' plus one.
        Assert.Equal(1L, Scalar("SELECT Client_ID FROM Client WHERE ClientNo = '1001' AND Name = 'Acme'"))
        Assert.Equal(1L, Scalar("SELECT Account_ID FROM Account WHERE Client_ID = 1 AND Account = '12345678903'"))
        ' FormatIn 3 is the Filesetup_ID of the profile picked at index 0. ClientFormat_ID 1 is
        ' again the first number for this client.
        Assert.Equal(3L, Scalar("SELECT FormatIn FROM ClientFormat WHERE Client_ID = 1 AND ClientFormat_ID = 1"))
        Assert.Equal(1L, Scalar("SELECT DiffAccount_ID FROM MATCH_DiffAccounts WHERE Client_ID = 1 AND Pattern = '8160'"))
    End Sub

    <Fact>
    Public Sub ClientWithoutAProfile_ShowsItsOwnMessage_AndIsNotStored()
        ' The stored client already has one account, which gives the count that the final assert
        ' expects to stay unchanged.
        NewDatabase("INSERT INTO Client (Company_ID, Client_ID, ClientNo, Name) VALUES (1, 1, '1001', 'Acme');" &
                    "INSERT INTO Account (Company_ID, Client_ID, Account_ID, Account) VALUES (1, 1, 1, '11111111111');")
        Dim oSetup As New BabelSetup.ClientSetup
        Using oUser As New ScreenUser
            oUser.At("frmClientSettings", Sub(f)
                                               ScreenUser.Find(Of TextBox)(f, "txtAccountNo").Text = "12345678903"
                                               ScreenUser.Press(f, "cmdAddEasyAccount")
                                               ' OK with no profile chosen is refused with a
                                               ' message, and the same screen shows again, as the
                                               ' second handler expects.
                                               ScreenUser.Press(f, "cmdOK")
                                           End Sub)
            oUser.At("frmClientSettings", Sub(f) ScreenUser.Press(f, "CmdCancel"))
            Assert.False(oSetup.StartNew())
            ' Exactly one message appears, the one for the missing profile.
            Assert.Equal({"Please select a profile for this client"}, oUser.Messages)
        End Using
        ' Still one account for the client: the account typed before the refused OK was not
        ' written.
        Assert.Equal(1L, Scalar("SELECT COUNT(*) FROM Account WHERE Client_ID = 1"))
    End Sub

    ''' <summary>
    ''' Works on the in-memory profile only. Grid row 0 is the one client under the send setup, and
    ''' cells 2, 3 and 4 hold the split's start, length and value.
    ''' </summary>
    <Fact>
    Public Sub ClientSplit_KidStartLengthAndValue_KeptOnTheClient()
        Dim oProfile As valdeNia.Profile = NewProfile()
        Dim oSplit As New BabelSetup.ClientSplit
        oSplit.Profile = oProfile
        Using oUser As New ScreenUser
            oUser.At("frmClientOCRsplit", Sub(f)
                                               Dim oGrid As DataGridView = ScreenUser.Find(Of DataGridView)(f, "gridClients")
                                               oGrid.Rows(0).Cells(2).Value = "3"
                                               oGrid.Rows(0).Cells(3).Value = "4"
                                               oGrid.Rows(0).Cells(4).Value = "=1001"
                                               ScreenUser.Press(f, "cmdSave")
                                           End Sub)
            Assert.True(oSplit.Start())
        End Using
        Dim oClient As valdeNia.Client = oProfile.FileSetups(1).Clients(1)
        ' The text "3" typed into the grid is kept as a Short, replacing the -1 that NewProfile
        ' set.
        Assert.Equal(3S, oClient.KIDStart)
        Assert.Equal(4S, oClient.KIDLength)
        Assert.Equal("=1001", oClient.KIDValue)
        ' Changed marks the client so that a later save writes the new split.
        Assert.Equal(valdeNia.Profile.CollectionStatus.Changed, oClient.Status)
    End Sub

    ''' <summary>
    ''' Saves a sequence number chosen per file and checks where the profile keeps it.
    ''' </summary>
    <Fact>
    Public Sub SequenceNumber_KeptOnTheFileToTheBank()
        Dim oProfile As valdeNia.Profile = NewProfile()
        Dim oSequence As New BabelSetup.Sequence
        oSequence.Profile = oProfile
        Using oUser As New ScreenUser
            ' Yes answers the question the OK on this screen asks before it keeps the number.
            oUser.Answer = "Yes"
            oUser.At("frmSequence", Sub(f)
                                         ScreenUser.Find(Of RadioButton)(f, "optSequencePrFile").Checked = True
                                         ScreenUser.Find(Of TextBox)(f, "txtSequenceNumber").Text = "42"
                                         ScreenUser.Press(f, "cmdOK")
                                     End Sub)
            Assert.True(oSequence.Start())
        End Using
        ' The list names the profile by its send setup; the number belongs to the file to the bank.
        Assert.Equal(42.0, oProfile.FileSetups(2).SeqNoTotal)
        ' Choosing per file replaces the FromImportfile type that NewProfile set.
        Assert.Equal(valdeNia.BabelFiles.SeqnoType.PerFilesetup, oProfile.FileSetups(2).SeqnoType)
    End Sub

    ''' <summary>
    ''' Creates a new ERP connection and one manual matching rule. It then checks the connection
    ''' row, the rule's type and its stored SQL.
    ''' </summary>
    <Fact>
    Public Sub ErpQuerySetup_NewConnectionAndMatchingRule_StoredWithTheRuleSql()
        NewDatabase()
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Dim oQuery As New BabelSetup.Query
        oQuery.Profile = oProfile
        Const sSQL As String = "SELECT InvoiceNo FROM OpenItem WHERE InvoiceNo = 'BB_InvoiceIdentifier'"
        Using oUser As New ScreenUser
            oUser.At("frmDatabase", Sub(f)
                                         ScreenUser.Press(f, "cmdNew")
                                         ScreenUser.Find(Of TextBox)(f, "txtNewDatabase").Text = "ERP"
                                         ' The connection string names the test database file that
                                         ' BabelBase points at.
                                         ScreenUser.Find(Of TextBox)(f, "txtConnectionString").Text = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Environment.GetEnvironmentVariable("BabelBase")
                                         ScreenUser.Press(f, "cmdOK")
                                     End Sub)
            oUser.At("frmSQLStatements", Sub(f)
                                              ' Manual is chosen before the new rule, and the rule
                                              ' is stored with MatchType 2.
                                              ScreenUser.Find(Of RadioButton)(f, "optManual").Checked = True
                                              ScreenUser.Press(f, "cmdNewRule")
                                              ScreenUser.Find(Of TextBox)(f, "txtRuleName").Text = "Invoice"
                                              ' The order typed, 7, becomes the rule's
                                              ' ERPQuery_ID, following the six rules the new
                                              ' connection gets.
                                              ScreenUser.Find(Of TextBox)(f, "txtRuleOrder").Text = "7"
                                              ScreenUser.Find(Of RichTextBox)(f, "txtWriSQL").Text = sSQL
                                              ScreenUser.Press(f, "cmdWriSave")
                                              ScreenUser.Press(f, "cmdEnd")
                                          End Sub)
            ' The result is kept and asserted last, so a failing Start first shows the error or
            ' message that caused it.
            Dim bStarted As Boolean = oQuery.Start()
            Assert.Empty(oUser.Errors)
            Assert.Empty(oUser.Messages)
            Assert.True(bStarted)
        End Using
        ' The new connection gets six empty rules; the new one is the seventh, its SQL kept encrypted.
        Assert.Equal("ERP", Scalar("SELECT Name FROM DB_Profile WHERE DBProfile_ID = 1"))
        ' MatchType 2 is the value stored for the rule made with the manual option, under ID 7 and
        ' the typed name.
        Assert.Equal(2L, Scalar("SELECT MatchType FROM ERPQuery WHERE ERPQuery_ID = 7 AND Name = 'Invoice'"))
        Dim sLine As String = CStr(Scalar("SELECT QueryLine FROM ERPQueryLine WHERE ERPQuery_ID = 7"))
        ' The stored line has each apostrophe replaced by "@?@", so the marker is turned back
        ' before BBDecrypt with key 3. The result must equal the SQL typed.
        Assert.Equal(sSQL, valdeNia.vb_Utils.BBDecrypt(Replace(sLine, "@?@", "'"), 3))
    End Sub

    ''' <summary>
    ''' A connection string that is too long is refused with a message, and the stored string of the
    ''' connection stays as it was.
    ''' </summary>
    <Fact>
    Public Sub ErpConnectionStringTooLong_NotSaved_TheStoredOneStays()
        NewDatabase("INSERT INTO DB_Profile (Company_ID, DBProfile_ID, Name, Constring1, Constring2) VALUES (1, 1, 'ERP', 'Data Source=erp.db', '');")
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Dim oQuery As New BabelSetup.Query
        oQuery.Profile = oProfile
        Using oUser As New ScreenUser
            oUser.At("frmDatabase", Sub(f)
                                         ' Index 1 in the combo selects the stored connection
                                         ' inserted by this test.
                                         ScreenUser.Find(Of ComboBox)(f, "cmbDatabase").SelectedIndex = 1
                                         ' "Data Source=" plus 600 characters gives 612
                                         ' characters, which this screen refuses as too long.
                                         ScreenUser.Find(Of TextBox)(f, "txtConnectionString").Text = "Data Source=" & New String("x"c, 600)
                                         ScreenUser.Press(f, "cmdUse")
                                         ScreenUser.Press(f, "cmdCancel")
                                     End Sub)
            ' Cancel after the refused Use ends the job, and Start returns False.
            Assert.False(oQuery.Start())
            Assert.Empty(oUser.Errors)
            Assert.Equal({"The Connectionstring is too long."}, oUser.Messages)
        End Using
        ' The stored connection string is still the one inserted at the start.
        Assert.Equal("Data Source=erp.db", Scalar("SELECT Constring1 FROM DB_Profile WHERE DBProfile_ID = 1"))
    End Sub

    ''' <summary>
    ''' Moving a rule down while the new, unsaved rule is the one shown must not change the order of
    ''' the stored rules.
    ''' </summary>
    <Fact>
    Public Sub ErpRuleMovedDown_WithNoRuleSelected_TheOrderStays()
        NewDatabase()
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Dim oQuery As New BabelSetup.Query
        oQuery.Profile = oProfile
        Using oUser As New ScreenUser
            ' No is the answer given when the screen asks about the unsaved new rule, so that rule
            ' is never written.
            oUser.Answer = "No" ' keep the new rule unsaved
            oUser.At("frmDatabase", Sub(f)
                                         ScreenUser.Press(f, "cmdNew")
                                         ScreenUser.Find(Of TextBox)(f, "txtNewDatabase").Text = "ERP"
                                         ScreenUser.Find(Of TextBox)(f, "txtConnectionString").Text = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Environment.GetEnvironmentVariable("BabelBase")
                                         ScreenUser.Press(f, "cmdOK")
                                     End Sub)
            oUser.At("frmSQLStatements", Sub(f)
                                              ScreenUser.Find(Of RadioButton)(f, "optManual").Checked = True
                                              ScreenUser.Press(f, "cmdNewRule")
                                              ' The arrow is a PictureBox, so its protected
                                              ' OnClick is invoked by reflection, which raises
                                              ' Click just as a mouse click would.
                                              GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(ScreenUser.Find(Of PictureBox)(f, "imgArrowDown"), {EventArgs.Empty})
                                              ScreenUser.Press(f, "cmdEnd")
                                          End Sub)
            Assert.True(oQuery.Start())
            Assert.Empty(oUser.Errors)
            ' One message is expected in all, from the question answered No.
            Assert.Equal(1, oUser.Messages.Count)
        End Using
        ' The first two of the six empty rules still have Qorder equal to their ID: 1|1 and 2|2.
        Assert.Equal("1|1" & vbLf & "2|2" & vbLf, MatchingData.Rows(Environment.GetEnvironmentVariable("BabelBase"), "SELECT ERPQuery_ID, Qorder FROM ERPQuery WHERE ERPQuery_ID < 3 ORDER BY ERPQuery_ID"))
    End Sub

    ''' <summary>
    ''' Saving a rule without a name shows the mandatory-field message and keeps the form open. A
    ''' second save with the name then stores the rule.
    ''' </summary>
    <Fact>
    Public Sub ErpRuleWithoutAName_ShowsItsOwnMessage_AndTheFormGoesOn()
        NewDatabase()
        Dim oProfile As New valdeNia.Profile
        oProfile.Load(1)
        Dim oQuery As New BabelSetup.Query
        oQuery.Profile = oProfile
        Using oUser As New ScreenUser
            oUser.At("frmDatabase", Sub(f)
                                         ScreenUser.Press(f, "cmdNew")
                                         ScreenUser.Find(Of TextBox)(f, "txtNewDatabase").Text = "ERP"
                                         ScreenUser.Find(Of TextBox)(f, "txtConnectionString").Text = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Environment.GetEnvironmentVariable("BabelBase")
                                         ScreenUser.Press(f, "cmdOK")
                                     End Sub)
            oUser.At("frmSQLStatements", Sub(f)
                                              ScreenUser.Find(Of RadioButton)(f, "optManual").Checked = True
                                              ScreenUser.Press(f, "cmdNewRule")
                                              ScreenUser.Find(Of TextBox)(f, "txtRuleOrder").Text = "7"
                                              ' The first save has an order but no name, so it is
                                              ' refused and the form shows again, which the next
                                              ' handler relies on.
                                              ScreenUser.Press(f, "cmdWriSave")
                                          End Sub)
            oUser.At("frmSQLStatements", Sub(f)
                                              ScreenUser.Find(Of TextBox)(f, "txtRuleName").Text = "Invoice"
                                              ' End, clicked while the rule is saved, closes the form from the save's DoEvents.
                                              oUser.Answer = "No"
                                              ' BeginInvoke queues the End press so that it runs
                                              ' while the save that follows is still working.
                                              f.BeginInvoke(New MethodInvoker(Sub() ScreenUser.Press(f, "cmdEnd")))
                                              ScreenUser.Press(f, "cmdWriSave")
                                          End Sub)
            Assert.True(oQuery.Start())
            Assert.Empty(oUser.Errors)
            ' Only the first message is checked, the one from the save without a name. Any later
            ' messages are not checked.
            Assert.Equal("The field 'Name' is mandatory.", oUser.Messages(0))
        End Using
        ' The rule saved on the second try keeps ID 7 from the order typed on the first try.
        Assert.Equal(7L, Scalar("SELECT ERPQuery_ID FROM ERPQuery WHERE Name = 'Invoice'"))
    End Sub

    ''' <summary>
    ''' Opens an existing send profile whose clients go to two different return setups. It checks
    ''' that both returns are marked for the return pages, even though the wizard is cancelled at
    ''' once.
    ''' </summary>
    <Fact>
    Public Sub ChangeProfile_WithClientsOnTwoFilesToTheBank_MarksBothFiles()
        NewDatabase()
        ' A send profile whose clients go to two files to the bank, as the wizard leaves it when
        ' two bank formats are chosen.
        Dim oProfile As valdeNia.Profile = NewProfile()
        Dim oSend As valdeNia.FileSetup = oProfile.FileSetups(1)
        ' With FileSetupOut at -1 the send setup names no single return setup, so the returns can
        ' only be found through the clients' FormatOut.
        oSend.FileSetupOut = -1
        Dim oReturn As valdeNia.FileSetup = oProfile.FileSetups.Add()
        oReturn.FileSetup_ID = 3 : oReturn.FileSetupOut = 1 : oReturn.ShortName = "PAY3"
        oReturn.Enum_ID = valdeNia.BabelFiles.FileType.PAYMUL
        ' The first client goes to setup 3 and the new one to setup 2, so each return setup has a
        ' client.
        oSend.Clients(1).FormatOut = 3
        Dim oClient As valdeNia.Client = oSend.Clients.Add()
        oClient.ClientNo = "1002" : oClient.Name = "Bolt" : oClient.FormatOut = 2
        Dim oSetup As New BabelSetup.vbBabelSetup
        oSetup.Profile = oProfile
        ' Passing 1 opens the existing send profile, and the wizard starts at the format page.
        oSetup.Filesetup_ID = 1
        Using oUser As New ScreenUser
            oUser.At("frmWiz3_FormatFromAccount", Sub(f) ScreenUser.Press(f, "CmdCancel"))
            Assert.False(oSetup.Setup())
            Assert.Equal(0, oUser.StepsLeft)
            Assert.Empty(oUser.Errors)
        End Using
        ' Setup 2 gets both Setup_Return and Setup_InitReturn. For setup 3 the asserts check
        ' Setup_Return and its Changed status.
        Assert.True(oProfile.FileSetups(2).Setup_Return)
        Assert.True(oProfile.FileSetups(2).Setup_InitReturn)
        Assert.True(oProfile.FileSetups(3).Setup_Return)
        Assert.Equal(valdeNia.Profile.CollectionStatus.Changed, oProfile.FileSetups(3).Status)
    End Sub

    ''' <summary>
    ''' Two clients each own a rule with AutoBook_ID 1. Removing the first client's rule must leave
    ''' the other client's rule in place.
    ''' </summary>
    <Fact>
    Public Sub AutoBookRuleRemoved_AnotherClientsRuleOfTheSameNumberStays()
        NewDatabase("INSERT INTO Client (Company_ID, Client_ID, ClientNo, Name) VALUES (1, 1, '1001', 'Acme');" &
                    "INSERT INTO Client (Company_ID, Client_ID, ClientNo, Name) VALUES (1, 2, '1002', 'Birk');" &
                    "INSERT INTO Autobook (Company_ID, Client_ID, AutoBook_ID, Name, ToAccount, Type, Active, ProposeMatch) VALUES (1, 1, 1, 'Rent', '6300', '1', 'True', 'False');" &
                    "INSERT INTO Autobook (Company_ID, Client_ID, AutoBook_ID, Name, ToAccount, Type, Active, ProposeMatch) VALUES (1, 2, 1, 'Fees', '7770', '1', 'True', 'False');")
        Dim oSetup As New BabelSetup.ClientSetup
        Using oUser As New ScreenUser
            oUser.Answer = "Yes" ' remove the rule
            oUser.At("frmClientSettings", Sub(f) ScreenUser.Press(f, "cmdAutoBookings"))
            oUser.At("frmClientAutoBook", Sub(f)
                                               ' Index 0 is the first rule in the list, the one
                                               ' asserted as removed.
                                               ScreenUser.Find(Of ListBox)(f, "lstAutoBooks").SelectedIndex = 0
                                               ScreenUser.Press(f, "cmdRemoveAutoBook")
                                               ScreenUser.Press(f, "cmdOK")
                                           End Sub)
            oUser.At("frmClientSettings", Sub(f) ScreenUser.Press(f, "CmdCancel"))
            ' The result of StartNew is not checked here: the client screen ends with Cancel, and
            ' the removal is checked in the database.
            oSetup.StartNew()
            Assert.Empty(oUser.Errors)
        End Using
        ' Only client 2's rule remains, so the delete was limited to the client as well as the
        ' rule number.
        Assert.Equal("2|Fees" & vbLf, MatchingData.Rows(Environment.GetEnvironmentVariable("BabelBase"), "SELECT Client_ID, Name FROM Autobook"))
    End Sub

    ''' <summary>
    ''' A pattern added to a group that had none and then removed again must be gone from the
    ''' database. The other group's pattern stays.
    ''' </summary>
    <Fact>
    Public Sub PatternRemoved_FromAGroupThatHadNoPatterns_IsDeleted()
        NewDatabase("INSERT INTO DB_Profile (Company_ID, DBProfile_ID, Name) VALUES (1, 1, 'ERP');" &
                    "INSERT INTO Client (Company_ID, Client_ID, ClientNo, Name, DBProfile_ID) VALUES (1, 1, '1001', 'Acme', 1);" &
                    "INSERT INTO PatternGroup (Company_ID, PatternGroup_ID, DBProfile_ID, Name) VALUES ('1', 1, 1, 'Alfa');" &
                    "INSERT INTO PatternGroup (Company_ID, PatternGroup_ID, DBProfile_ID, Name) VALUES ('1', 2, 1, 'Beta');" &
                    "INSERT INTO Pattern (Company_ID, PatternGroup_ID, Description, Client_ID, Pattern_ID, DBProfile_ID, KID) VALUES (1, 1, 'INV', 1, 1, 1, 'False');")
        Dim oSetup As New BabelSetup.ClientSetup
        Using oUser As New ScreenUser
            oUser.Answer = "Yes" ' remove the pattern
            oUser.At("frmClientSettings", Sub(f)
                                               ScreenUser.Find(Of ListBox)(f, "lstPatternGroup").SelectedIndex = 0
                                               ' Selecting index 0 and then index 1 leaves the
                                               ' second group, the one without patterns, selected
                                               ' for the pattern form.
                                               ScreenUser.Find(Of ListBox)(f, "lstPatternGroup").SelectedIndex = 1
                                               ScreenUser.Press(f, "cmdShowPatterns")
                                           End Sub)
            oUser.At("frmPatterns", Sub(f)
                                         ScreenUser.Find(Of TextBox)(f, "txtPattern").Text = "ORD"
                                         ' The new pattern is added to the empty group and kept by
                                         ' OK before the form is opened again.
                                         ScreenUser.Press(f, "cmdAddPattern")
                                         ScreenUser.Press(f, "cmdOK")
                                     End Sub)
            oUser.At("frmClientSettings", Sub(f) ScreenUser.Press(f, "cmdShowPatterns"))
            oUser.At("frmPatterns", Sub(f)
                                         ScreenUser.Find(Of ListBox)(f, "lstPatterns").SelectedIndex = 0
                                         ' Index 0 is the only pattern in that group, the one just
                                         ' added.
                                         ScreenUser.Press(f, "cmdRemovePattern")
                                         ScreenUser.Press(f, "cmdOK")
                                     End Sub)
            oUser.At("frmClientSettings", Sub(f) ScreenUser.Press(f, "CmdCancel"))
            oSetup.StartNew()
            Assert.Empty(oUser.Errors)
        End Using
        ' Only the pattern of the first group is left, so the remove deleted the stored row of the
        ' other group.
        Assert.Equal("1|INV" & vbLf, MatchingData.Rows(Environment.GetEnvironmentVariable("BabelBase"), "SELECT PatternGroup_ID, Description FROM Pattern"))
    End Sub

    ''' <summary>
    ''' Adds one recipient through the notifications dialog of a stored client, then cancels the
    ''' client screen.
    ''' </summary>
    <Fact>
    Public Sub NotificationRecipient_StoredWithTheNameAndAddressTyped()
        NewDatabase("INSERT INTO Client (Company_ID, Client_ID, ClientNo, Name) VALUES (1, 1, '1001', 'Acme');")
        Dim oSetup As New BabelSetup.ClientSetup
        Using oUser As New ScreenUser
            oUser.At("frmClientSettings", Sub(f) ScreenUser.Press(f, "cmdNotifications"))
            oUser.At("frmClientNotifications", Sub(f)
                                                    ScreenUser.Find(Of TextBox)(f, "txtName").Text = "Ann"
                                                    ScreenUser.Find(Of TextBox)(f, "txtMailAddress").Text = "ann@acme.example"
                                                    ScreenUser.Press(f, "cmdAddEasy")
                                                    ScreenUser.Press(f, "cmdOK")
                                                End Sub)
            ' The client screen ends with Cancel, yet the assert finds the recipient, so the
            ' notifications dialog wrote it on its own.
            oUser.At("frmClientSettings", Sub(f) ScreenUser.Press(f, "CmdCancel"))
            oSetup.StartNew()
            Assert.Empty(oUser.Errors)
        End Using
        ' The stored row holds the name and the address exactly as typed, joined by "|", with a
        ' line feed after it.
        Assert.Equal("Ann|ann@acme.example" & vbLf, MatchingData.Rows(Environment.GetEnvironmentVariable("BabelBase"), "SELECT Name, EMail_Adress FROM Notification"))
    End Sub

End Class
