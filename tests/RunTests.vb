' Running a profile and converting a file, through the main program's own code (Start.ImportExport
' and Start.ImportBabel) on a database made from the program's schema. The licence stays in force
' and no key is made, so every export stops at it: the runs are followed up to that point.
Imports Xunit
Imports <xmlns:p="urn:iso:std:iso:20022:tech:xsd:pain.001.001.03">

Public Class RunTests

    Private Shared sFolder As String

    ' A database from Profile.sql with a send pair (Telepay from the accounting system, pain.001 to
    ' DNB, a bank of the Bank table) and a return pair (OCR from the bank, a Maconomy journal to the
    ' accounting system), as the setup screens number them; the client Nordlys holds the account
    ' 12345678903 in each input setup.
    Private Shared Function NewProfile(ByVal sSendFile As String, ByVal sReturnFile As String, Optional ByVal sLogFile As String = "") As valdeNia.Profile
        sFolder = IO.Path.Combine(IO.Path.GetTempPath(), "run" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sFolder)
        Dim sDatabase As String = IO.Path.Combine(sFolder, "Profile.mdb")
        Using c As Data.Common.DbConnection = Data.Common.DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection
            c.ConnectionString = "Data Source=" & sDatabase
            c.Open()
            Using k As Data.Common.DbCommand = c.CreateCommand
                k.CommandText = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Profile.sql")) &
                    "INSERT INTO Bank (Bank_ID, Name, Country, Enum_ID) VALUES (1, 'DNB', 1, " & CInt(valdeNia.BabelFiles.Bank.DnBNOR_INPS) & "); INSERT INTO Company (Company_ID, Name) VALUES (1, 'Nordlys');"
                k.ExecuteNonQuery()
            End Using
        End Using
        Environment.SetEnvironmentVariable("BabelBase", sDatabase)

        Dim oProfile As New valdeNia.Profile
        oProfile.Status = valdeNia.Profile.CollectionStatus.ChangeUnder
        For Each sName As String In {"Utbetaling", "Retur"}
            Dim bSend As Boolean = (sName = "Utbetaling")
            Dim oIn As valdeNia.FileSetup = oProfile.FileSetups.Add()
            oIn.FileSetup_ID = oProfile.FileSetups.Count
            oIn.FileSetupOut = oIn.FileSetup_ID + 1
            oIn.ShortName = sName
            oIn.FromAccountingSystem = bSend
            oIn.Enum_ID = If(bSend, valdeNia.BabelFiles.FileType.Telepay, valdeNia.BabelFiles.FileType.OCR)
            oIn.FileNameIn1 = If(bSend, sSendFile, sReturnFile)
            oIn.Log = sLogFile <> ""
            oIn.LogFilename = sLogFile
            oIn.Status = valdeNia.Profile.CollectionStatus.NewCol
            Dim oClient As valdeNia.Client = oIn.Clients.Add()
            oClient.Client_ID = oIn.FileSetup_ID
            oClient.ClientFormat_ID = oIn.FileSetup_ID
            oClient.FormatIn = oIn.FileSetup_ID
            oClient.FormatOut = oIn.FileSetupOut
            oClient.ClientNo = "1001"
            oClient.Name = "Nordlys"
            oClient.CompNo = "987654321"
            oClient.Division = "NORDLYS"
            oClient.Status = valdeNia.Profile.CollectionStatus.NewCol
            Dim oAccount As valdeNia.Account = oClient.Accounts.Add()
            oAccount.Client_ID = oClient.Client_ID
            oAccount.Account_ID = oIn.FileSetup_ID
            oAccount.Account = "12345678903"
            oAccount.SWIFTAddress = "DNBANOKK"
            oAccount.CurrencyCode = "NOK"
            oAccount.AccountCountryCode = "NO"
            oAccount.GLAccount = "1920"
            oAccount.Status = valdeNia.Profile.CollectionStatus.NewCol
            Dim oOut As valdeNia.FileSetup = oProfile.FileSetups.Add()
            oOut.FileSetup_ID = oProfile.FileSetups.Count
            oOut.FileSetupOut = oIn.FileSetup_ID
            oOut.ShortName = sName & " ut"
            oOut.Enum_ID = If(bSend, valdeNia.BabelFiles.FileType.Pain001, valdeNia.BabelFiles.FileType.Maconomy)
            oOut.Bank_ID = If(bSend, 1, 0)
            oOut.SeqnoType = valdeNia.BabelFiles.SeqnoType.PerFilesetup
            oOut.FileNameOut1 = IO.Path.Combine(sFolder, sName & ".out")
            oOut.Status = valdeNia.Profile.CollectionStatus.NewCol
        Next
        oProfile.Save(1)
        oProfile = New valdeNia.Profile
        oProfile.Load(1)
        Return oProfile
    End Function

    ' A Telepay file (BETFOR00, a BETFOR21 and BETFOR23 per payment, BETFOR99) from the account
    ' 12345678903 to Ola Hansen (125,00) and Kari Berg (300,00).
    Private Shared Function NewTelepayFile() As String
        Dim aLines As New List(Of String)
        Dim iSeq As Integer = 1
        Dim AddRecord = Sub(sBody As String)
                            Dim sRecord As String = ("AH200TBII0515" & iSeq.ToString("000000") & Space(19) & "04" & sBody).PadRight(320)
                            For i As Integer = 0 To 3
                                aLines.Add(sRecord.Substring(i * 80, 80))
                            Next
                            iSeq += 1
                        End Sub
        Dim sHead As String = "00987654321" & "12345678903"
        AddRecord("BETFOR00" & "00987654321" & Space(11) & "0001" & Space(6) & "0515")
        Dim n As Integer = 2
        For Each p In {({"Ola Hansen", "99991111111", "12500", "Faktura 1001"}), ({"Kari Berg", "99992222222", "30000", "Faktura 1002"})}
            AddRecord("BETFOR21" & sHead & n.ToString("0000") & Space(6) & "240520" & "R" & n.ToString().PadRight(29) & " " & p(1) & p(0).PadRight(30) & "Storgata 1".PadRight(60) & "0150" & "OSLO".PadRight(26) & New String("0"c, 15) & "602F " & p(2).PadLeft(15, "0"c))
            AddRecord("BETFOR23" & sHead & (n + 1).ToString("0000") & Space(6) & p(3).PadRight(147) & Space(30) & p(2).PadLeft(15, "0"c) & "D")
            n += 2
        Next
        AddRecord("BETFOR99" & "00987654321" & Space(11) & n.ToString("0000") & Space(6) & "0515" & Space(9) & "00002")
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "tp" & Guid.NewGuid.ToString("N") & ".txt")
        IO.File.WriteAllLines(sFile, aLines)
        Return sFile
    End Function

    ' An OCR giro file from the bank: one assignment to the account 12345678903 with two KID
    ' payments paid 20.05.2024, 125,00 (KID 1004711000010010: customer 004711, invoice 00001001)
    ' and 300,50 (KID 1000815000010028: customer 000815, invoice 00001002), from 99998888777.
    Private Shared Function NewOcrFile() As String
        Dim aLines As New List(Of String)
        Dim Add = Sub(sRecord As String) aLines.Add(sRecord.PadRight(80, "0"c))
        Add("NY000010" & "00008080" & "0000017" & "00012345")
        Add("NY090020" & "000000001" & "0000001" & "12345678903")
        Dim n As Integer = 1
        For Each p In {({"12500", "1004711000010010"}), ({"30050", "1000815000010028"})}
            Add("NY091030" & n.ToString("0000000") & "200524" & "0100100001" & "0" & p(0).PadLeft(17, "0"c) & p(1).PadLeft(25))
            Add("NY091031" & n.ToString("0000000") & "0000000000" & "000000001" & "0000000" & "200524" & "99998888777")
            n += 1
        Next
        Add("NY090088" & "00000002" & "00000006" & "00000000000042550" & "200524" & "200524" & "200524")
        Add("NY000089" & "00000002" & "00000008" & "00000000000042550" & "200524")
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "ocr" & Guid.NewGuid.ToString("N") & ".txt")
        IO.File.WriteAllLines(sFile, aLines)
        Return sFile
    End Function

    ' The files of a setup read as ImportExport reads them: the import array of UpdateImportArray,
    ' then ImportBabel.
    Private Shared Function ImportAsTheRunDoes(ByVal oProfile As valdeNia.Profile, ByVal oIn As valdeNia.FileSetup) As valdeNia.BabelFiles
        Dim oOut As valdeNia.FileSetup = oProfile.FileSetups(oIn.FileSetupOut)
        Dim aImport(,) As String = PelnoVik.Start.UpdateImportArray(True, oIn.Enum_ID, oIn.FileNameIn1, oIn.FileSetup_ID, valdeNia.BabelFiles.PrintType.NoPrint, valdeNia.BabelFiles.PrintType.NoPrint, 1, "", oIn.Version, oIn.TreatSpecial, oOut.AutoMatch, oOut.MatchOCR, oIn.EnumBank_ID, "", oIn.ValidateFormatAtImport)
        Return PelnoVik.Start.ImportBabel(aImport, oProfile, True, False, Nothing, False)
    End Function

    ' One column per file, as PickAFile fills it for Convert and View.
    Private Shared Function PickedFile(ByVal sFile As String) As String(,)
        Dim aFiles(12, 0) As String
        aFiles(0, 0) = Trim(Str(PelnoVik.bb_utils.DetectFileFormat(sFile, True, "")))
        aFiles(1, 0) = sFile
        aFiles(2, 0) = ""
        aFiles(3, 0) = "0"
        aFiles(4, 0) = "1"
        aFiles(5, 0) = "0"
        Return aFiles
    End Function

    Private Shared Function Run(ByVal sSetup As String, ByVal oProfile As valdeNia.Profile, ByVal oLog As vbLog.vbLogging) As Boolean
        Return PelnoVik.Start.ImportExport({sSetup}, oProfile, 1, True, True, oLog, False, False, False, Nothing, "", True, True, False)
    End Function

    Private Shared Function NewLog() As vbLog.vbLogging
        Dim oLog As New vbLog.vbLogging
        oLog.LogPath = IO.Path.Combine(sFolder, "log.txt")
        Return oLog
    End Function

    <Fact>
    Public Sub SendAndReturnProfilesReadTheirFilesAndStopAtTheLicenceBeforeWriting()
        Dim sIn As String = NewTelepayFile()
        Dim sOcr As String = NewOcrFile()
        Dim oProfile As valdeNia.Profile = NewProfile(sIn, sOcr)
        Dim oLog As vbLog.vbLogging = NewLog()

        Assert.False(PelnoVik.Start.ImportExport({"Utbetaling", "Retur"}, oProfile, 2, True, True, oLog, False, False, False, Nothing, "", True, True, False))

        ' For each profile the log names the file read, then the licence's refusal (10056: no
        ' licence file) when the export is prepared; nothing is written and the input stays.
        Dim sLog As String = IO.File.ReadAllText(oLog.LogPath)
        Assert.Matches("Utbetaling(.|\n)*" & sIn & "(.|\n)*10056(.|\n)*Retur(.|\n)*" & sOcr & "(.|\n)*10056", sLog)
        Assert.False(IO.File.Exists(IO.Path.Combine(sFolder, "Utbetaling.out")))
        Assert.False(IO.File.Exists(IO.Path.Combine(sFolder, "Retur.out")))
        Assert.True(IO.File.Exists(sIn))
        Assert.True(IO.File.Exists(sOcr))
    End Sub

    ' Behind the licence: the send profile's files read as the run reads them, then written by the
    ' writer that BabelExport.Export picks for the output setup's format, called as Export calls it
    ' with the values PrepareExport plans (the output setup's ID, file and bank, the client's number
    ' and organisation number).
    <Fact>
    Public Sub SendProfileConvertsTheTelepayFileToPain001()
        Dim oProfile As valdeNia.Profile = NewProfile(NewTelepayFile(), NewOcrFile())
        Dim oOut As valdeNia.FileSetup = oProfile.FileSetups(2)
        Dim oFiles As valdeNia.BabelFiles = ImportAsTheRunDoes(oProfile, oProfile.FileSetups(1))

        Assert.True(valdeNia.WriteISO20022.WriteISO_20022(oFiles, False, oOut.FileNameOut1, oOut.FileSetup_ID, "", "", "987654321", "", "1001", "", oOut.EnumBank_ID, oOut.Enum_ID))

        Dim oDoc As XDocument = XDocument.Load(oOut.FileNameOut1)
        Assert.Equal("425.00", oDoc...<p:PmtInf>.<p:CtrlSum>.Value)
        Assert.Equal("12345678903", oDoc...<p:DbtrAcct>...<p:Othr>.<p:Id>.Value)
        Assert.Equal("DNBANOKK", oDoc...<p:DbtrAgt>.Value)
        Assert.Equal({"R2|Ola Hansen|99991111111|NOK|125.00|Faktura 1001", "R4|Kari Berg|99992222222|NOK|300.00|Faktura 1002"},
                     oDoc...<p:CdtTrfTxInf>.Select(Function(t) String.Join("|", t...<p:InstrId>.Value, t.<p:Cdtr>.<p:Nm>.Value, t.<p:CdtrAcct>...<p:Othr>.<p:Id>.Value, t...<p:InstdAmt>.@Ccy, t...<p:InstdAmt>.Value, t.<p:RmtInf>.Value)))
    End Sub

    ' Behind the licence: the return profile's OCR file, read as the run reads it, written by the
    ' ERP writer Export picks for the output setup (a Maconomy general journal), as Export calls it.
    <Fact>
    Public Sub ReturnProfileWritesTheOcrPaymentsAsAJournalForTheAccountingSystem()
        Dim oProfile As valdeNia.Profile = NewProfile(NewTelepayFile(), NewOcrFile())
        Dim oOut As valdeNia.FileSetup = oProfile.FileSetups(4)
        Dim oFiles As valdeNia.BabelFiles = ImportAsTheRunDoes(oProfile, oProfile.FileSetups(3))

        Assert.True(valdeNia.WriteSpecificERP.WriteMaconomy(oFiles, False, oOut.FileNameOut1, oOut.FileSetup_ID, "", "1001", 1, "", valdeNia.BabelFiles.TypeofRecords.AllRecords))

        ' After three heading lines, from the entry date on: the bank's line on the account's ledger
        ' account with the batch's total, then a customer line a KID payment, its customer and invoice
        ' read from the KID and its amount credited.
        Assert.Equal({"20.05.2024||G|1920||NOK|425,5",
                      "20.05.2024|Kunde: 004711 Faktura: 00001001 KID: 1004711000010010|R|4711||NOK|-125",
                      "20.05.2024|Kunde: 000815 Faktura: 00001002 KID: 1000815000010028|R|815||NOK|-300,5"},
                     IO.File.ReadAllLines(oOut.FileNameOut1).Skip(3).Select(Function(l) String.Join("|", l.Split(vbTab(0)).Skip(3).Take(7))))
    End Sub

    ' Behind the licence: the send profile's file, read as the run reads it, through the customer
    ' treatment PGSCANADA as the run calls it, the first payment being to a Canadian bank in CAD. It
    ' stays in the file's batch as domestic; the other leaves it for a new batch of international
    ' payments.
    <Fact>
    Public Sub CanadaSalaryTreatmentMovesThePaymentsThatAreNotDomesticToANewBatch()
        Dim oProfile As valdeNia.Profile = NewProfile(NewTelepayFile(), NewOcrFile())
        Dim oFiles As valdeNia.BabelFiles = ImportAsTheRunDoes(oProfile, oProfile.FileSetups(1))
        oFiles(1).Batches(1).Payments(1).BANK_CountryCode = "CA"
        oFiles(1).Batches(1).Payments(1).MON_InvoiceCurrency = "CAD"

        Assert.True(PelnoVik.TreatSpecial.TreatVALMELOR_CanadaSalary(oFiles))

        Assert.Equal({"Ola Hansen|D", "Kari Berg|I"}, oFiles(1).Batches.Cast(Of valdeNia.Batch).Select(Function(b) String.Join(",", b.Payments.Cast(Of valdeNia.Payment).Select(Function(o) o.E_Name & "|" & o.PayType))))
    End Sub

    ' Behind the licence: the treatment VALROBEX_GAUDA as the run calls it, on the send profile's
    ' file read as the run reads it, with the account's contract ID set. The first payment's only
    ' invoice holds our reference, which becomes its KID; the second payment has two invoices, so
    ' no KID is built for it and it is held back.
    <Fact>
    Public Sub ValrobexGaudaBuildsTheKidOnlyFromThePaymentsOwnReference()
        Dim oProfile As valdeNia.Profile = NewProfile(NewTelepayFile(), NewOcrFile())
        oProfile.FileSetups(1).Clients(1).Accounts(1).ContractNo = "7001"
        Dim oFiles As valdeNia.BabelFiles = ImportAsTheRunDoes(oProfile, oProfile.FileSetups(1))
        Dim oFirst As valdeNia.Payment = oFiles(1).Batches(1).Payments(1)
        Dim oSecond As valdeNia.Payment = oFiles(1).Batches(1).Payments(2)
        oFirst.Invoices(1).Freetexts(1).Text = "VÅR REF: KUNDE 4711 FAKTURA 000000001001"
        oSecond.Invoices.Add().MON_InvoiceAmount = 10000

        Assert.True(PelnoVik.TreatDorvatra.Treat_ValrobexGauda(oFiles, oProfile))

        Assert.Equal("510|000000000010017", oFirst.PayCode & "|" & oFirst.Invoices(1).Unique_Id)
        Assert.Equal("601|True", oSecond.PayCode & "|" & oSecond.Exported)
        Assert.NotEqual(oFirst.Invoices(1).Unique_Id, oSecond.Invoices(1).Unique_Id)
    End Sub

    ' A step for a message box (Mono's own form): its text kept, and closed.
    Private Shared Function MessageBox(ByVal aTexts As List(Of String)) As Func(Of Windows.Forms.Form, Boolean)
        Return Function(f As Windows.Forms.Form) As Boolean
                   If f.GetType.Name <> "MessageBoxForm" OrElse Not f.Enabled Then Return False
                   aTexts.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(f)))
                   f.BeginInvoke(New Action(AddressOf f.Close))
                   Return True
               End Function
    End Function

    ' Convert one file, as its menu item runs it on a new install's database: the file picked, the
    ' output formats offered from the Format table, one chosen and the file read; the export stops
    ' at the licence (10056) and nothing is written.
    <Fact>
    Public Sub ConvertOffersTheFormatsWrittenAndStopsAtTheLicenceBeforeWriting()
        NewProfile(NewTelepayFile(), NewOcrFile())
        Dim sIn As String = NewTelepayFile()
        Dim sOut As String = IO.Path.Combine(sFolder, "convert.xml")
        Dim aFormats As New List(Of String), aMessages As New List(Of String)

        Assert.True(UiScript.Run(Sub() PelnoVik.frmStart.Instance.Convert_Click(Nothing, Nothing),
            Function(f As Windows.Forms.Form) As Boolean
                ' The file dialog (Mono's own form): the file's name typed, and Open.
                If f.GetType.Name <> "DialogForm" Then Return False
                UiScript.All(Of Windows.Forms.ComboBox)(f).Single(Function(c) c.DropDownStyle = Windows.Forms.ComboBoxStyle.DropDown).Text = sIn
                Dim oOpen As Windows.Forms.Button = UiScript.All(Of Windows.Forms.Button)(f).Single(Function(b) b.Text = "Open")
                f.BeginInvoke(New Action(AddressOf oOpen.PerformClick))
                Return True
            End Function,
            UiScript.On("frmExportInfo", Sub(f)
                                             Dim oList As Windows.Forms.ListBox = UiScript.Ctl(f, "lstFormats")
                                             aFormats = oList.Items.Cast(Of String).ToList
                                             oList.SelectedItem = "Pain.001 (ISO 20022)"
                                             UiScript.Ctl(f, "txtFilename").Text = sOut
                                             UiScript.Click(f, "cmdOK")
                                         End Sub),
            MessageBox(aMessages), MessageBox(aMessages)))

        ' The bank's formats of outgoing payments, none of the accounting system's; the licence's refusal, then the
        ' offer of a support mail (declined).
        Assert.Contains("Telepay", aFormats)
        Assert.DoesNotContain("DTAUS", aFormats)
        Assert.Contains("10056", aMessages(0))
        Assert.Equal(2, aMessages.Count)
        Assert.False(IO.File.Exists(sOut))
    End Sub

    <Fact>
    Public Sub ViewShowsThePickedFileInTheViewer()
        Dim sFile As String = NewTelepayFile()
        Dim oViewer As New valdeNia.bbViewer
        oViewer.BabelFiles = PelnoVik.Start.ImportBabel(PickedFile(sFile), New valdeNia.Profile, True, False, Nothing, False)
        Dim aRows As List(Of String)

        ' The viewer's batch list (modal) read and closed, as a user looks and leaves.
        Assert.True(UiScript.Run(AddressOf oViewer.Show, UiScript.On("frmViewBatch", Sub(f)
                                                                                  aRows = UiScript.Rows(f, "gridBatch")
                                                                                  UiScript.Click(f, "OK_Button")
                                                                              End Sub)))

        ' One batch of the file: its 2 payments and their total.
        Assert.Equal(1, aRows.Count)
        Assert.Contains("|2|425.00|" & sFile & "|", aRows(0))
    End Sub

    <Fact>
    Public Sub RunByProfileNameIsSilentAndWritesTheSetupsOwnLog()
        Dim sIn As String = NewTelepayFile()
        Dim sLogFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "runlog" & Guid.NewGuid.ToString("N") & ".txt")
        Dim oProfile As valdeNia.Profile = NewProfile(sIn, NewOcrFile(), sLogFile)

        ' The name as the desktop shortcut gives it, no log handed in: the setup's own log is used.
        PelnoVik.Start.ImportExport({"utbetaling"}, oProfile, 1, True, True, Nothing, False, False, False, Nothing, "", True, True, False)

        Assert.Contains("Utbetaling", IO.File.ReadAllText(sLogFile))
    End Sub

    <Fact>
    Public Sub InputFileThatDoesNotExistIsReportedAndNothingRuns()
        Dim oProfile As valdeNia.Profile = NewProfile(IO.Path.Combine(IO.Path.GetTempPath(), "missing" & Guid.NewGuid.ToString("N") & ".txt"), NewOcrFile())
        Dim oLog As vbLog.vbLogging = NewLog()

        Assert.False(Run("Utbetaling", oProfile, oLog))
        Assert.Contains("15707", IO.File.ReadAllText(oLog.LogPath))
    End Sub

    ' A customer treatment of the send profile (TBI): a payment from a US debit account whose
    ' account is the cheque keyword is a cheque (PayCode 160), sent under category GEN, even
    ' with a nine-digit routing number that would make it ACH.
    <Fact>
    Public Sub TBIPaymentTypeSendsACheckAsGenNotAsAch()
        Dim oPayment As New valdeNia.Payment
        oPayment.PayType = "D"
        oPayment.E_Account = "CHEQUE"
        oPayment.BANK_BranchNo = "021000021"
        oPayment.BANK_CountryCode = "US"

        Assert.Equal("GEN", PelnoVik.TreatSpecial.DetectTBIPaymentType("DNBAUS33XXX", oPayment, New valdeNia.Profile, ""))
        Assert.Equal("160", oPayment.PayCode)
    End Sub

    ' The TBI notification recipients of the database: a country row (DnBNOR UK) before an
    ' ordinary one, each in a slot of its own from 1 on.
    <Fact>
    Public Sub TBINotificationsKeepAnOrdinaryRowAfterACountryRow()
        NewProfile(NewTelepayFile(), NewOcrFile())
        MatchingData.Execute(IO.Path.Combine(sFolder, "Profile.mdb"), "INSERT INTO Notification (Company_ID, Notification_ID, EMail_Adress, DnBNORTBI, Name) VALUES (1, 1, 'uk@example.com', 1, 'DnBNOR UK'), (1, 2, 'ola@example.com', 1, 'Ola Hansen')")

        Dim a(,) As String = CType(GetType(PelnoVik.TreatSpecial).GetMethod("dbSelectTBINotifications", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, Nothing), String(,))

        Assert.Equal({"DnBNOR UK", "Ola Hansen"}, Enumerable.Range(1, a.GetUpperBound(1)).Select(Function(i) a(1, i)))
    End Sub

    ' A customer treatment of the send profile (EVTAFENTBI): a Danish domestic payment whose free
    ' text is a star and a valid FIK string (type 71) is given the structured pay code.
    <Fact>
    Public Sub EvtafenTBIMakesAStarredDanishFikReferenceStructured()
        Dim oFiles As valdeNia.BabelFiles = NewFiles(New valdeNia.Profile)
        Dim oPayment As valdeNia.Payment = oFiles(1).Batches(1).Payments.Add()
        oPayment.E_Account = "INDLAND DANMARK12345678"
        oPayment.Invoices.Add().Freetexts.Add().Text = "*7100000000000000077777776"

        Assert.True(PelnoVik.TreatSpecial.TreatEvtafenTBI(oFiles))

        Assert.Equal("301", oPayment.PayCode)
    End Sub

    ' A customer treatment of the send profile (Telriro BAX): the payer number that the setup's
    ' spreadsheet gives for characters 20-22 of a line goes into positions 151-156 of that line,
    ' the file's last line too, which has no line break after it.
    <Fact>
    Public Sub TelriroBAXWritesThePayerNumberIntoEveryLineUpToTheLast()
        Dim sSheet As String = IO.Path.Combine(IO.Path.GetTempPath(), "bax" & Guid.NewGuid.ToString("N") & ".xls")
        Dim oExcel As New Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook = oExcel.Workbooks.Add()
        oBook.Worksheets(1).Cells(2, 1).Value = "4711"
        oBook.Worksheets(1).Cells(2, 2).Value = "ABC"
        oBook.SaveAs(sSheet)
        oExcel.Quit()
        Dim oFiles As New valdeNia.BabelFiles
        oFiles.VB_Profile = New valdeNia.Profile
        oFiles.VB_Profile.Custom1Value = sSheet
        Dim sLine As String = New String("1"c, 19) & "ABC" & New String("2"c, 178)
        oFiles.Add().GenericText = sLine & vbCrLf & sLine

        Assert.True(PelnoVik.TreatZaldeVia.TreatTelriroBAX(oFiles))

        Dim sPaid As String = sLine.Substring(0, 150) & "4711  " & sLine.Substring(156)
        Assert.Equal(sPaid & vbCrLf & sPaid, oFiles(1).GenericText)
    End Sub

    ' The anonymised copy (RalnoVo Helse) of a statement without SWIFT02 blocks is the file itself,
    ' its last record too, which has no line break after it.
    <Fact>
    Public Sub RalnoVoHelseCopiesAStatementWithoutPaymentsUpToItsLastRecord()
        Dim sDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "swi" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(sDir)
        Dim sText As String = "940SWI01".PadRight(80, "1"c) & vbCrLf & "940SWI09".PadRight(80, "9"c)
        IO.File.WriteAllText(IO.Path.Combine(sDir, "stmt.txt"), sText)
        Dim oProfile As New valdeNia.Profile
        oProfile.Custom1Value = sDir & "\*.txt"

        Assert.True(PelnoVik.TreatZaldeVia.TreatRalnoVoHelse(New valdeNia.BabelFiles, oProfile))

        Assert.Equal(sText, IO.File.ReadAllText(IO.Path.Combine(sDir, "stmt.Anonym")))
    End Sub

    ' The return profile's treatment for Dranonex: a payment to the client's account gets the
    ' account's converted account; one to an account not in the setup keeps its own, and the next
    ' payment to the client's account is converted again.
    <Fact>
    Public Sub DranonexReturnConvertsEveryPaymentToTheClientsAccount()
        Dim oProfile As New valdeNia.Profile
        Dim oAccount As valdeNia.Account = oProfile.FileSetups.Add().Clients.Add().Accounts.Add()
        oAccount.Account = "12345678903"
        oAccount.ConvertedAccount = "1920"
        Dim oFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oBatch As valdeNia.Batch = oFiles(1).Batches(1)
        For Each sAccount As String In {"12345678903", "99998888777", "12345678903"}
            oBatch.Payments.Add().I_Account = sAccount
        Next

        Assert.True(PelnoVik.TreatZaldeVia.Treat_Dranonex_Return(oFiles, 1))

        Assert.Equal({"1920", "99998888777", "1920"}, oBatch.Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.I_Account))
    End Sub

    ' The return profile's treatment for MelveNix's Cremul: a payment exported before is left out;
    ' the one not exported stays, in a batch of its own.
    <Fact>
    Public Sub MelveNixCremulLeavesOutPaymentsExportedBefore()
        Dim oFiles As valdeNia.BabelFiles = NewFiles(New valdeNia.Profile)
        For Each p In {({"Ola Hansen", "12500", "1001"}), ({"Kari Berg", "30000", "1002"})}
            Dim oPayment As valdeNia.Payment = oFiles(1).Batches(1).Payments.Add()
            oPayment.E_Name = p(0)
            oPayment.MON_InvoiceAmount = CDbl(p(1))
            oPayment.MON_TransferredAmount = CDbl(p(1))
            oPayment.Exported = (p(0) = "Ola Hansen")
            Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
            oInvoice.InvoiceNo = p(2)
            oInvoice.MON_InvoiceAmount = CDbl(p(1))
            oInvoice.MATCH_Original = True
        Next

        Assert.True(PelnoVik.TreatZaldeVia.TreatMelveNix_US_Cremul(oFiles))

        Assert.Equal({30000.0}, oFiles(1).Batches.Cast(Of valdeNia.Batch).SelectMany(Function(b) b.Payments.Cast(Of valdeNia.Payment)).Select(Function(p) p.MON_InvoiceAmount))
    End Sub

    ' The send profile's treatment for Jalrarex: the first freetext of an invoice becomes its KID
    ' ("*" first) or invoice number; an invoice with no freetext is left as it is, and the others
    ' are still treated.
    <Fact>
    Public Sub JalrarexTakesReferencesFromFreetextsAndPassesInvoicesWithout()
        Dim oFiles As valdeNia.BabelFiles = NewFiles(New valdeNia.Profile)
        Dim oPayment As valdeNia.Payment = oFiles(1).Batches(1).Payments.Add()
        oPayment.MON_InvoiceCurrency = "NOK"
        oPayment.Invoices.Add()
        oPayment.Invoices.Add().Freetexts.Add().Text = "*1004711000010010 "

        Assert.True(PelnoVik.TreatZaldeVia.Treat_Jalrarex(oFiles, oFiles.VB_Profile))

        Assert.Equal("1004711000010010", oPayment.Invoices(2).Unique_Id)
        Assert.Equal("", oPayment.Invoices(2).Freetexts(1).Text)
    End Sub

    ' The treatment CAPPELENDAMM: a file's payments become one payment per currency, each in a
    ' batch of its own, and the files handed in are the consolidated ones.
    <Fact>
    Public Sub ZallaNixConsolidatesThePaymentsOfTheFilesHandedIn()
        Dim oFiles As valdeNia.BabelFiles = NewFiles(New valdeNia.Profile)
        oFiles(1).ImportFormat = valdeNia.BabelFiles.FileType.Telepay
        For Each p In {({"NOK", "12500"}), ({"EUR", "5000"}), ({"NOK", "30000"})}
            Dim oPayment As valdeNia.Payment = oFiles(1).Batches(1).Payments.Add()
            oPayment.MON_InvoiceCurrency = p(0)
            oPayment.MON_InvoiceAmount = CDbl(p(1))
        Next

        Assert.True(PelnoVik.TreatZaldeVia.TreatZallaNix(oFiles))

        Assert.Equal({"NOK|42500", "EUR|5000"}, oFiles(1).Batches.Cast(Of valdeNia.Batch).Select(Function(b) String.Join(",", b.Payments.Cast(Of valdeNia.Payment).Select(Function(o) o.MON_InvoiceCurrency & "|" & o.MON_InvoiceAmount))))
    End Sub

    <Fact>
    Public Sub PeriodFilterRemovesPaymentsBookedAfterTheDateAndWhatIsLeftEmpty()
        ' Both payments of the file are to be paid 20.05.2024.
        Dim oFiles As valdeNia.BabelFiles = PelnoVik.Start.ImportBabel(PickedFile(NewTelepayFile()), New valdeNia.Profile, True, False, Nothing, False)

        Assert.True(PelnoVik.Start.TreatFilter(oFiles, 1, False, "DATE_BOOK>", "20240520", Nothing))
        Assert.Equal(2, oFiles(1).Batches(1).Payments.Count)

        Assert.True(PelnoVik.Start.TreatFilter(oFiles, 1, False, "DATE_BOOK>", "20240519", Nothing))
        Assert.Equal(0, oFiles.Count)
    End Sub

    ' A file of two batches as read, each with one payment of every given currency to an IBAN of its
    ' country, on a client account whose bank is DNBANOKK (Norway). Payee names tell batch and
    ' currency, as "1 NOK".
    Private Shared Function NewBatchesFile(ParamArray aPayments()() As String) As valdeNia.BabelFiles
        Dim oFiles As New valdeNia.BabelFiles
        oFiles.VB_Profile = New valdeNia.Profile
        Dim oAccount As valdeNia.Account = oFiles.VB_Profile.FileSetups.Add().Clients.Add().Accounts.Add()
        oFiles.VB_Profile.FileSetups(1).FileSetup_ID = 1
        oAccount.Account = "12345678903"
        oAccount.SWIFTAddress = "DNBANOKK"
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_Profile = oFiles.VB_Profile
        oFile.CreateBatches()
        For iBatch As Integer = 1 To 2
            Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
            For Each p In aPayments
                Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
                oPayment.StatusCode = "00"
                oPayment.VB_FilenameOut_ID = 1
                oPayment.I_Account = "12345678903"
                oPayment.E_Name = iBatch & " " & p(1)
                oPayment.E_Account = p(0)
                oPayment.MON_InvoiceCurrency = p(1)
                oPayment.Invoices.Add()
            Next
        Next
        Return oFiles
    End Function

    ' The payee names of each batch of the file, a batch's names joined by ",".
    Private Shared Function BatchesOf(ByVal oFiles As valdeNia.BabelFiles) As String()
        Return oFiles(1).Batches.Cast(Of valdeNia.Batch).Select(Function(b) String.Join(",", b.Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.E_Name))).ToArray()
    End Function

    <Fact>
    Public Sub UKSalaryTreatmentSplitsEveryBatchInUKSalariesAndPaymentsAbroad()
        Dim oFiles As valdeNia.BabelFiles = NewBatchesFile({"GB29NWBK60161331926819", "GBP"}, {"DE89370400440532013000", "EUR"})

        Assert.True(PelnoVik.TreatSpecial.TreatPGSNO_UK_Salary(oFiles))

        ' The batches as read keep their UK salaries, and a copy of each takes its payment abroad.
        Assert.Equal({"1 GBP", "2 GBP", "1 EUR", "2 EUR"}, BatchesOf(oFiles))
    End Sub

    <Fact>
    Public Sub SwedishToNorwegianTreatmentKeepsEveryPaymentOfAFileOfTwoBatchesOnce()
        Dim oFiles As valdeNia.BabelFiles = NewBatchesFile({"NO9386011117947", "NOK"}, {"SE4550000000058398257466", "SEK"})

        Assert.True(PelnoVik.TreatSpecial.TreatValdalor_SE_NO(oFiles, oFiles.VB_Profile))

        ' The first batch is split in its NOK payment and a copy of it with its SEK payment; no
        ' payment is lost or doubled.
        Assert.Equal({"1 NOK", "1 SEK", "2 NOK", "2 SEK"}, String.Join(",", BatchesOf(oFiles)).Split(","c).OrderBy(Function(n) n).ToArray())
        Assert.Equal("1 SEK", BatchesOf(oFiles).Last())
    End Sub

    ' HÅG merges a domestic payment's two invoices without invoice numbers (100,00 and 200,00) into
    ' one, with their freetexts joined; no freetext limit is set for HÅG, so no text is cut.
    <Fact>
    Public Sub HagMergeKeepsTheJoinedFreetextsOfTheInvoices()
        Dim oFiles As valdeNia.BabelFiles = NewBatchesFile({"99991111111", "NOK"})
        Dim oPayment As valdeNia.Payment = oFiles(1).Batches(1).Payments(1)
        oPayment.VB_Profile = oFiles.VB_Profile
        oPayment.PayType = "D"
        oPayment.PayCode = "150"
        oPayment.MON_InvoiceAmount = 30000
        oPayment.MON_TransferredAmount = 30000
        oPayment.Invoices.Add()
        For i As Integer = 1 To 2
            oPayment.Invoices(i).MON_InvoiceAmount = i * 10000
            oPayment.Invoices(i).MON_TransferredAmount = i * 10000
            oPayment.Invoices(i).Freetexts.Add().Text = "Faktura 100" & i
        Next
        Dim aCut As New List(Of String)

        ' A dialog to cut the text, if one is shown, is closed with what it keeps.
        UiScript.Run(Sub() Assert.True(PelnoVik.TreatSpecial.MergeAndTrimFreetext(oFiles, "HÅG", 1)),
                     UiScript.On("frmDiminishFreetext", Sub(f)
                                                           aCut.Add(UiScript.Ctl(f, "txtTextOutsideLimit").Text)
                                                           UiScript.Click(f, "cmdOK")
                                                       End Sub))

        Assert.Empty(aCut)
        Assert.Equal("Faktura 1001 Faktura 1002", oPayment.Invoices(1).Freetexts(1).Text)
    End Sub

    ' Behind the licence: the return profile's OCR file as a journal of client 1001 alone, the
    ' second payment (300,50) belonging to another client: the bank's line carries only the 125,00
    ' of the payment that the journal credits, so the journal balances.
    <Fact>
    Public Sub MaconomyJournalOfOneClientBanksOnlyThatClientsPayments()
        Dim oProfile As valdeNia.Profile = NewProfile(NewTelepayFile(), NewOcrFile())
        Dim oOut As valdeNia.FileSetup = oProfile.FileSetups(4)
        Dim oFiles As valdeNia.BabelFiles = ImportAsTheRunDoes(oProfile, oProfile.FileSetups(3))
        oFiles(1).Batches(1).Payments(2).VB_ClientNo = "2002"

        Assert.True(valdeNia.WriteSpecificERP.WriteMaconomy(oFiles, True, oOut.FileNameOut1, oOut.FileSetup_ID, "", "1001", 1, "", valdeNia.BabelFiles.TypeofRecords.AllRecords))

        Assert.Equal({"20.05.2024||G|1920||NOK|125",
                      "20.05.2024|Kunde: 004711 Faktura: 00001001 KID: 1004711000010010|R|4711||NOK|-125"},
                     IO.File.ReadAllLines(oOut.FileNameOut1).Skip(3).Select(Function(l) String.Join("|", l.Split(vbTab(0)).Skip(3).Take(7))))
    End Sub

    ' Garnoto's KID conversion (KID_CONVERT, a query of the ERP query setup) looks up an OCR
    ' payment's KID in K90's table; the stand-in app server gives case 0, for which the table holds
    ' only K90's no-hit row ("Ingen treff"). No customer is found, so the invoice keeps its KID.
    <Fact>
    Public Sub GarnotoKidConversionKeepsTheKidWhenK90AnswersNoHit()
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup("INSERT INTO Customer (CustomerNo, Name) VALUES ('0', 'Ingen treff');",
            MatchingData.Query(1, "5", 1, "", "KID", "SELECT Name AS BBRET_Name, CustomerNo AS BBRET_MatchID FROM Customer WHERE CustomerNo = 'BB_MyText'") &
            "UPDATE ERPQuery SET SpecialMatch = 'KID_CONVERT' WHERE ERPQuery_ID = 1;")
        Dim oFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oPayment As valdeNia.Payment = oFiles(1).Batches(1).Payments.Add()
        oPayment.VB_Profile = oProfile
        oPayment.PayCode = "510"
        Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
        oInvoice.Unique_Id = "1004711000010010"
        oInvoice.MATCH_ID = "1004711000010010"

        Assert.True(PelnoVik.TreatDorvatra.PrepareKIDConversionGARNOTONew(oFiles))

        Assert.Equal("1004711000010010|1004711000010010", oInvoice.Unique_Id & "|" & oInvoice.MATCH_ID)
    End Sub

    ' Albelio's OCR treatment looks up the case number of each 15-character KID (characters 3 to 14)
    ' in the ERP with the first query of the ERP query setup. The two KIDs name cases of clients 5
    ' and 7, so each payment gets the account of its own client in client 99, and each KID is
    ' rebuilt from its own case. The export that follows stops at the licence.
    <Fact>
    Public Sub AlbelioOcrTakesEachKidsOwnCaseFromTheERP()
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup("CREATE TABLE DebtCase (CaseNo TEXT, crappdebtcase_id TEXT, crapp_agresso_id TEXT); INSERT INTO DebtCase VALUES ('000000001234', '1234', '5'), ('000000005678', '5678', '7');",
            "UPDATE Client SET ClientNo = '99'; UPDATE Account SET GLResultsAccount = '5'; INSERT INTO Account (Company_ID, Account_ID, Client_ID, Account, GLResultsAccount) VALUES (1, 2, 1, '22220000002', '7');",
            "", "Saker", "SELECT crappdebtcase_id, crapp_agresso_id FROM DebtCase WHERE CaseNo = 'BB_InvoiceIdentifier'")
        Dim oFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        For Each sKID As String In {"010000000012349", "010000000056787"}
            Dim oPayment As valdeNia.Payment = oFiles(1).Batches(1).Payments.Add()
            oPayment.PayCode = "510"
            oPayment.Invoices.Add().Unique_Id = sKID
        Next

        Assert.False(PelnoVik.TreatSpecial.TreatAlbelio_OCRTP(oFiles))

        Assert.Equal({MatchingData.ClientAccount & "|05999900001234", "22220000002|07999900005678"}, oFiles(1).Batches(1).Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.E_Account & "|" & Left(p.Invoices(1).Unique_Id, 14)))
    End Sub

    ' TORNEVEL's treatment of a payment from an account that starts with "0000": both invoices'
    ' free texts are references, and the four zeros are taken off the account once.
    <Fact>
    Public Sub TornevelCutsTheFourZerosOffTheAccountOnce()
        Dim oFiles As valdeNia.BabelFiles = NewFiles(New valdeNia.Profile)
        Dim oPayment As valdeNia.Payment = oFiles(1).Batches(1).Payments.Add()
        oPayment.E_Account = "000012345678903"
        oPayment.Invoices.Add().Freetexts.Add().Text = "B1234567"
        oPayment.Invoices.Add().Freetexts.Add().Text = "1004711000010010"

        Assert.True(PelnoVik.TreatSpecial.TreatTORNEVEL(oFiles))

        Assert.Equal("12345678903|041234567|041004711000010010", oPayment.E_Account & "|" & oPayment.Invoices(1).Unique_Id & "|" & oPayment.Invoices(2).Unique_Id)
    End Sub

    ' Treatments of the return profile that take voucher numbers or merge the bank's detail files.

    ' The GL treatment NORLALIX_AGRESSO on the return profile's OCR file, whose batch is on the
    ' account of client 1001 (voucher number 100, in the return pair); the send pair holds another
    ' client, 2002 (voucher number 500), with an account that the file does not touch. Only 1001
    ' takes a new number, in each setup that holds it; 2002 keeps its own.
    <Fact>
    Public Sub NorlalixAgressoGLFileStoresTheNewVoucherNumberOnlyOnTheClientThatTookIt()
        Dim oProfile As valdeNia.Profile = NewProfile(NewTelepayFile(), NewOcrFile())
        MatchingData.Execute(IO.Path.Combine(sFolder, "Profile.mdb"), "INSERT INTO Match_DiffAccounts (Company_ID, Client_ID, Pattern, [Function]) VALUES ('1', 3, '1599', 'NOMATCH')")
        oProfile.BackupPath = sFolder
        For i As Integer = 1 To 4
            Dim oClient As valdeNia.Client = oProfile.FileSetups(i).Clients(1)
            If i <= 2 Then
                oClient.ClientNo = "2002"
                oClient.VoucherNo = "500"
                oClient.Accounts(1).Account = "99998888777"
            Else
                oClient.VoucherNo = "100"
            End If
        Next
        Dim oFiles As valdeNia.BabelFiles = ImportAsTheRunDoes(oProfile, oProfile.FileSetups(3))

        Assert.True(PelnoVik.TreatDorvatra.TreatNORLALIX_Agresso_GLFile(oFiles, sFolder & "\gl.txt", 4, oProfile.FileSetups(4)))

        Assert.Equal({"2002|500", "2002|500", "1001|101", "1001|101"}, oProfile.FileSetups.Cast(Of valdeNia.FileSetup).Select(Function(f) f.Clients(1).ClientNo & "|" & f.Clients(1).VoucherNo))
    End Sub

    ' The RTV swap of the return profile (EVDAREL): the only bank detail file has the payment's
    ' amount, 125,00, but is dated 20.05.2024, twelve days before the payment. It is not the
    ' payment's file: nothing is merged into the payment and the swap reports no file found.
    <Fact>
    Public Sub EvdarelRtvFileTenOrMoreDaysFromThePaymentIsNotMerged()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "rtv" & Guid.NewGuid.ToString("N") & ".txt")
        IO.File.WriteAllLines(sFile, {"0 20240520".PadRight(80),
                                      ("10301      200524   " & "OSLO KOMMUNE".PadRight(40)).PadRight(80),
                                      ("2        01017012345" & "OLA HANSEN".PadRight(30) & "000012500").PadRight(80),
                                      "3000001" & "0000012500".PadRight(73),
                                      ("9" & Space(19) & "0000004").PadRight(80)})
        Dim aFiles(0, 0) As String
        aFiles(0, 0) = sFile
        Dim oPayment As New valdeNia.Payment
        oPayment.DATE_Payment = "20240601"
        oPayment.MON_InvoiceAmount = 12500
        oPayment.Invoices.Add().MON_InvoiceAmount = 12500
        Dim t As Integer

        Assert.False(PelnoVik.TreatSpecial.EvdarelChangeInvoiceInfo(aFiles, oPayment, t, False))

        Assert.Equal(1, oPayment.Invoices.Count)
    End Sub

    ' A file that starts with the FMS01 line of the bank's transmission (NOKRE101) is told by
    ' the line after it, here a fixed-length record of 94 characters starting 101 (Codata), longer
    ' than the FMS01 line.
    <Fact>
    Public Sub DetectFileFormatReadsTheWholeLineAfterAnFms01Header()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "fms" & Guid.NewGuid.ToString("N") & ".txt")
        IO.File.WriteAllLines(sFile, {"FMS01" & Space(12) & "NOKRE101" & "20240520", ("101" & "12345678903").PadRight(94, "0"c), ("101" & "12345678904").PadRight(94, "0"c)})

        Assert.Equal(valdeNia.BabelFiles.FileType.SpecialCodata, PelnoVik.bb_utils.DetectFileFormat(sFile, False, ""))
    End Sub

End Class
