' Matching against the stand-in ERP database (ERP.sql), on a new program database made from
' Profile.sql: the jobs as the main window's menus run them (its Load, which reads the licence
' first, left out), then the rules automatic matching rests on.
Imports System.Windows.Forms
Imports Xunit

''' <summary>
''' Each test builds its own program and ERP databases through MatchingData and then drives them in
''' one of two ways. Some tests call the main window's menu handlers, as a user would, and check the
''' Payment rows stored in the program database. The others call AutoMatch.AutoMatching directly on
''' payments built in memory and check those payment objects.
''' </summary>
Public Class MatchingTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test and calls Dispose after it. That lets the timers
    ''' that AnswerMessages and WhenShown registered for this test be stopped before the next test
    ''' opens its own forms.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timers are stopped before the list is cleared, because clearing the list alone would
        ' leave them ticking.
        MatchingData.Timers.ForEach(Sub(t) t.Stop())
        MatchingData.Timers.Clear()
        UiScript.Release()
    End Sub

    ' ERP open items: invoice 10001 of customer 501 (1 250,00), invoice 20002 of customer 502, whose
    ' bank account is 98765432103 (800,00), two items of customer 503 (300,00 and 450,00), and
    ' invoice 40004 of customer 501 in SEK (99,00).
    Private Const ERPItems As String = "INSERT INTO Customer VALUES ('501', 'Kari Nordmann', '', '0150', '12345678903'); " &
        "INSERT INTO Customer VALUES ('502', 'Ola Hansen', '', '5003', '98765432103'); " &
        "INSERT INTO Customer VALUES ('503', 'Per Olsen', '', '7010', '11112222333'); " &
        "INSERT INTO OpenItem VALUES ('1001', '501', '10001', 1250, 'NOK', '2024-03-01', 'M10001'); " &
        "INSERT INTO OpenItem VALUES ('1001', '502', '20002', 800, 'NOK', '2024-03-01', 'M20002'); " &
        "INSERT INTO OpenItem VALUES ('1001', '503', '30003', 300, 'NOK', '2024-03-01', 'M30003'); " &
        "INSERT INTO OpenItem VALUES ('1001', '503', '30004', 450, 'NOK', '2024-03-01', 'M30004'); " &
        "INSERT INTO OpenItem VALUES ('1001', '501', '40004', 99, 'SEK', '2024-03-01', 'M40004')"

    ''' <summary>
    ''' Multiplying by 100 puts the ERP amount in the same hundredths as the payments. Invoice 10001
    ''' at 1250 becomes 125000, the amount Kari Nordmann pays in the bank file. The invoice number
    ''' the payment's text gives is put in place of BB_InvoiceIdentifier.
    ''' </summary>
    Private Const OnInvoice As String = "SELECT O.ClientNo AS BBRET_ClientNo, O.CustomerNo AS BBRET_CustomerNo, O.InvoiceNo AS BBRET_InvoiceNo, O.Amount*100 AS BBRET_Amount, O.Currency AS BBRET_Currency, O.MatchID AS BBRET_MatchID, C.Name AS BBRET_Name FROM OpenItem O, Customer C WHERE O.CustomerNo = C.CustomerNo AND O.InvoiceNo = 'BB_InvoiceIdentifier'"
    ''' <summary>
    ''' Finds the open items of the customer whose bank account is the payer's account. For example,
    ''' 98765432103 gives customer 502's invoice 20002, whose amount becomes 80000.
    ''' </summary>
    Private Const OnCustomer As String = "SELECT O.ClientNo AS BBRET_ClientNo, O.CustomerNo AS BBRET_CustomerNo, O.InvoiceNo AS BBRET_InvoiceNo, O.Amount*100 AS BBRET_Amount, O.Currency AS BBRET_Currency, O.MatchID AS BBRET_MatchID, C.Name AS BBRET_Name FROM OpenItem O, Customer C WHERE O.CustomerNo = C.CustomerNo AND C.BankAccount = 'BB_AccountNo'"

    ''' <summary>
    ''' Builds an in-memory payment in the batch with a single invoice flagged both original and
    ''' final. The invoice carries sText as a freetext with qualifier 1. The payment and the invoice
    ''' get the same amount in hundredths, and the transferred amount equals the invoice amount.
    ''' I_Account is the client account that NewSetup stores for client 1, and the currency is NOK
    ''' unless one is given.
    ''' </summary>
    Private Shared Function Payment(ByVal oBatch As valdeNia.Batch, ByVal sName As String, ByVal sAccount As String, ByVal nAmount As Double, ByVal sText As String, Optional ByVal sCurrency As String = "NOK") As valdeNia.Payment
        Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
        oPayment.VB_Profile = oBatch.VB_Profile
        oPayment.E_Name = sName
        oPayment.E_Account = sAccount
        oPayment.I_Account = MatchingData.ClientAccount
        oPayment.PayCode = "601"
        oPayment.MON_InvoiceAmount = nAmount
        oPayment.MON_TransferredAmount = nAmount
        oPayment.MON_InvoiceCurrency = sCurrency
        oPayment.MON_TransferCurrency = sCurrency
        ' The invoice amount mirrors the payment's, so an automatic rule sees one invoice covering
        ' the whole payment.
        Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
        oInvoice.MON_InvoiceAmount = nAmount
        oInvoice.MATCH_Original = True
        oInvoice.MATCH_Final = True
        Dim oFreetext As valdeNia.Freetext = oInvoice.Freetexts.Add()
        oFreetext.Qualifier = 1
        oFreetext.Text = sText
        Return oPayment
    End Function

    ' The manual window's searches: amount (BB_Amount in hundredths), customer, invoice and two free.
    Private Const Manual As String = "SELECT O.ClientNo AS BBRET_ClientNo, O.CustomerNo AS BBRET_CustomerNo, O.InvoiceNo AS BBRET_InvoiceNo, O.Amount AS BBRET_Amount, O.Currency AS BBRET_Currency, O.MatchID AS BBRET_MatchID, C.Name AS BBRET_Name FROM OpenItem O, Customer C WHERE O.CustomerNo = C.CustomerNo AND "

    ''' <summary>
    ''' This field is set by ImportAndMatch, which is shared. The reset test reads it afterwards to
    ''' count the archive's payments.
    ''' </summary>
    Private Shared sArchive As String

    ' Payments from a bank file to the client's account: on an invoice number, from customer 502's
    ' account, and two the ERP can't tell (Per Olsen pays customer 503's 300,00).
    Private Shared Function ImportAndMatch(Optional ByVal sRows As String = "") As PelnoVik.frmStart
        ' Every call gets a new folder, because BankFile always writes bank.txt into Folder and
        ' the run log also goes there.
        MatchingData.Folder = IO.Path.Combine(IO.Path.GetTempPath(), "match" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(MatchingData.Folder)
        ' Amounts are in hundredths, so 125000 is 1 250,00. Kari's text names invoice 10001, and
        ' Ola's account is customer 502's. Per Olsen's and Lise Berg's accounts belong to no
        ' customer, and their texts name no invoice number.
        Dim sBank As String = MatchingData.BankFile({"Kari Nordmann", "12345678901", "125000", "Faktura 10001"}, {"Ola Hansen", "98765432103", "80000", "Husleie mars"},
                                                    {"Per Olsen", "55556666777", "30000", "Gave"}, {"Lise Berg", "44445555666", "9900", "Diverse"})
        ' The archive is made from the same Profile.sql schema, so the payments copied into it
        ' land in a Payment table of the same shape.
        sArchive = MatchingData.NewFile("Archive", "Profile.sql")
        ' Switches archiving on and points the company's archive connection at the new archive
        ' file. The first test later reads that file back through a DAL of type ArchiveDB.
        Dim s As String = "UPDATE Company SET ExportOnlyMatchedPayments = 'True', ArchiveUseArchive = 1, ArchiveConnString = 'Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & sArchive & "';"
        ' File setup 1 reads the bank file as Telepay and sends its output to setup 2. Its own
        ' AutoMatch is turned off, and its log goes to run.log in the test folder, which the
        ' export test searches.
        s = s & "UPDATE FileSetup SET EnumID = " & CInt(valdeNia.BabelFiles.FileType.Telepay) & ", FileNameIn1 = '" & sBank & "', FileSetupOut = 2, AutoMatch = 0, Log = 1, LogFilename = '" & IO.Path.Combine(MatchingData.Folder, "run.log") & "';"
        ' Adds the second file setup, coda with AutoMatch on, that setup 1 exports to. The
        ' client's FormatOut is pointed at it.
        s = s & "INSERT INTO FileSetup (Company_ID, FileSetup_ID, Shortname, EnumID, FileSetupOut, AutoMatch) VALUES (1, 2, 'Til regnskap', " & CInt(valdeNia.BabelFiles.FileType.coda) & ", 1, 1); INSERT INTO FileSetup2 (Company_ID, FileSetup_ID2) VALUES (1, 2); UPDATE ClientFormat SET FormatOut = 2;"
        ' The manual window's settings row for company 1. Its column flag strings are kept exactly
        ' as given.
        s = s & "INSERT INTO Match_Manual (Company_ID, JumpToNext, MatchedColumns, ColumnsToEnterData, DeductMatched) VALUES (1, 0, '011111111100100000000000000000000000', '011111111100100000000000000000000000', 1);"
        ' Adds the manual window's five searches, each MatchType 2, in slots 1 to 5. The amount
        ' search compares O.Amount*100 with BB_Amount. For Per Olsen's 30000 that finds only item
        ' 30003 (300 × 100).
        s = s & MatchingData.Query(3, "2", 1, "1", "Amount", Manual & "O.Amount*100 = BB_Amount") & MatchingData.Query(4, "2", 2, "1", "Customer", Manual & "O.CustomerNo = 'BB_CustomerNo'") &
            MatchingData.Query(5, "2", 3, "1", "Invoice", Manual & "O.InvoiceNo = 'BB_InvoiceNo'") & MatchingData.Query(6, "2", 4, "1", "Name", Manual & "C.Name = 'BB_Name'") & MatchingData.Query(7, "2", 5, "1", "Item", Manual & "O.MatchID = 'BB_MyText'")
        ' The rows in sRows are appended after the setup's own inserts, so a test's UPDATE
        ' statements act on rows that already exist. The two automatic rules are tried in order:
        ' on invoice first, then on customer.
        Dim frm As PelnoVik.frmStart = MatchingData.MainWindow(MatchingData.NewSetup(ERPItems, s & sRows, "1", "On invoice", OnInvoice, "2", "On customer", OnCustomer))
        ' The answering timer starts before any menu runs, so a message box that a job raises gets
        ' Yes instead of waiting.
        MatchingData.AnswerMessages()
        ' The import has to come before automatic matching, because matching only works on
        ' payments the import has stored.
        frm.mnuImportFiles_Click(Nothing, Nothing)
        frm.AutomaticMatching_Click(Nothing, Nothing)
        Return frm
    End Function

    ''' <summary>
    ''' Gives one line for each payment in Payment_ID order, as name|MATCH_Matched|match id of a
    ''' final invoice. The LEFT JOIN keeps a payment with no final invoice as a line with an empty
    ''' id. A payment with two final invoices gives two lines.
    ''' </summary>
    Private Shared Function Payments() As String
        Return MatchingData.Rows(MatchingData.ProgramDB, "SELECT P.E_Name, P.MATCH_Matched, I.MATCH_ID FROM Payment P LEFT JOIN Invoice I ON I.Payment_ID = P.Payment_ID AND I.MATCH_Final <> 0 ORDER BY P.Payment_ID")
    End Function

    <Fact>
    Public Sub ImportedPaymentsAreMatchedAutomaticallyAndCopiedToTheArchive()
        ' Only the helper's import and automatic matching run here; nothing manual.
        ImportAndMatch()

        ' Kari is matched on the invoice number in her text and Ola on his account, both stored
        ' with MATCH_Matched 3. Per Olsen and Lise Berg stay at 0.
        Assert.Equal("Kari Nordmann|3|M10001" & vbLf & "Ola Hansen|3|M20002" & vbLf & "Per Olsen|0|" & vbLf & "Lise Berg|0|" & vbLf, Payments())
        ' The archive copy, read back through the archive connection of the company.
        Dim oArchive As New valdeNia.DAL
        ' The ArchiveDB type together with Company_ID 1 makes the DAL use the archive connection
        ' string that ImportAndMatch stored for the company.
        oArchive.TypeOfDB = valdeNia.DAL.DatabaseType.ArchiveDB
        oArchive.Company_ID = 1
        Assert.True(oArchive.ConnectToDB())
        oArchive.SQL = "SELECT E_Name, MATCH_Matched FROM Payment ORDER BY Payment_ID"
        Assert.True(oArchive.Reader_Execute())
        Dim s As String = ""
        Do While oArchive.Reader_ReadRecord
            s = s & oArchive.Reader_GetString("E_Name") & " " & oArchive.Reader_GetString("MATCH_Matched") & ";"
        Loop
        oArchive.Close()
        ' The archive holds all four payments with the same statuses as the program database, so
        ' unmatched payments are copied as well.
        Assert.Equal("Kari Nordmann 3;Ola Hansen 3;Per Olsen 0;Lise Berg 0;", s)
    End Sub

    <Fact>
    Public Sub AnOpenPaymentIsMatchedByHand()
        Dim frm As PelnoVik.frmStart = ImportAndMatch()
        Dim sSeen As String = ""
        ' Reads the form's private oPayment field, which is the payment the manual window
        ' currently shows.
        Dim Shown = Function(w As Form) CType(MatchingData.Member(w, "oPayment"), valdeNia.Payment)
        ' Calls the window's private toolbar handler with the toolbar item named sButton, the same
        ' path as clicking that item.
        Dim Click = Sub(w As Form, sButton As String) MatchingData.Member(w, "ToolbarMatchManual_ItemClicked", Nothing, New ToolStripItemClickedEventArgs(DirectCast(w, PelnoVik.frmMATCH_Manual).ToolbarMatchManual.Items(sButton)))
        ' Runs the amount search for the shown payment, then clicks the first ERP row to take it
        ' onto the matched lines. For Per Olsen's 30000, that row is item 30003.
        Dim Take = Sub(w As Form)
                       Click(w, "SeekAmount")
                       MatchingData.Member(w, "gridERP_CellClick", Nothing, New DataGridViewCellEventArgs(0, 0))
                   End Sub
        ' StepError is a module field that outlives a test, so it is reset here. A failure from an
        ' earlier test would otherwise show up in this one.
        MatchingData.StepError = Nothing
        ' WhenShown runs one step per tick while no message box is open. The window first shows
        ' Per Olsen, so Next leads to Lise Berg and Previous returns to Per Olsen.
        MatchingData.WhenShown("frmMATCH_Manual",
            Sub(w) DirectCast(w, PelnoVik.frmMATCH_Manual).mnuNext.PerformClick(),
            Sub(w)
                sSeen = Shown(w).E_Name
                DirectCast(w, PelnoVik.frmMATCH_Manual).mnuPrevious.PerformClick()
                sSeen = sSeen & ", " & Shown(w).E_Name
                Take(w)
            End Sub,
            Sub(w)
                ' The ERP item is on the matched lines; its text is typed over.
                Dim oGrid As DataGridView = DirectCast(w, PelnoVik.frmMATCH_Manual).gridMatched
                ' Row 1, column 13 of the matched grid is the cell whose text the test types over.
                oGrid.CurrentCell = oGrid.Rows(1).Cells(13)
                oGrid.BeginEdit(True)
                oGrid.EditingControl.Text = "Gave fra Per"
                oGrid.EndEdit()
                Click(w, "Match")
            End Sub,
            Sub(w)
                ' The second half of the test reopens the payment just matched (status 3),
                ' nullifies it (status 0), and matches it again the same way.
                Click(w, "GoToLastMatched")
                sSeen = sSeen & ", " & Shown(w).E_Name & " " & Shown(w).MATCH_Matched
                DirectCast(w, PelnoVik.frmMATCH_Manual).mnuNullifyMatching.PerformClick()
                sSeen = sSeen & ", " & Shown(w).MATCH_Matched
                Take(w)
                Click(w, "Match")
            End Sub,
            Sub(w) Click(w, "Exit"))
        ' The steps run on their timer while this call is in progress. The final step's Exit
        ' closes the window, and the assertions below depend on all steps having run by then.
        frm.ManualMatching_Click(Nothing, Nothing)

        ' WhenShown catches exceptions from the steps and keeps only the first one here. Without
        ' this check, a failed step would go unnoticed.
        Assert.Null(MatchingData.StepError)
        ' Records, in order: Lise Berg after Next, Per Olsen after Previous, Per Olsen with 3
        ' after jumping to the last matched payment, and then 0 once its matching is nullified.
        Assert.Equal("Lise Berg, Per Olsen, Per Olsen 3, 0", sSeen)
        ' After the re-match, Per Olsen's final invoice is M30003, and Lise Berg is the only
        ' payment still open.
        Assert.Equal("Kari Nordmann|3|M10001" & vbLf & "Ola Hansen|3|M20002" & vbLf & "Per Olsen|3|M30003" & vbLf & "Lise Berg|0|" & vbLf, Payments())
    End Sub

    ' A line typed with customer and invoice, under a client whose match pattern (all F's) makes the
    ' invoice the identification, is matched on the invoice also when it was saved before.
    <Fact>
    Public Sub ATypedInvoiceLineSavedBeforeItIsMatchedIsMatchedOnTheInvoice()
        ' The MatchPattern update runs after the client row is inserted, so it applies to client
        ' 1001.
        Dim frm As PelnoVik.frmStart = ImportAndMatch("UPDATE Client SET MatchPattern = 'FFFFF';")
        Dim Click = Sub(w As Form, sButton As String) MatchingData.Member(w, "ToolbarMatchManual_ItemClicked", Nothing, New ToolStripItemClickedEventArgs(DirectCast(w, PelnoVik.frmMATCH_Manual).ToolbarMatchManual.Items(sButton)))
        MatchingData.StepError = Nothing
        MatchingData.WhenShown("frmMATCH_Manual",
            Sub(w)
                Dim oGrid As DataGridView = DirectCast(w, PelnoVik.frmMATCH_Manual).gridMatched
                ' Each pair gives a column of matched row 1 and the text to type into it: customer
                ' 503 in column 2, invoice 30003 in column 3, and amount 300 in column 5.
                For Each a() As String In {New String() {"2", "503"}, New String() {"3", "30003"}, New String() {"5", "300"}}
                    oGrid.CurrentCell = oGrid.Rows(1).Cells(CInt(a(0)))
                    oGrid.BeginEdit(True)
                    oGrid.EditingControl.Text = a(1)
                    oGrid.EndEdit()
                Next
                ' Saving before matching is the case under test: the line is stored first and
                ' matched in a later step.
                Click(w, "Save")
            End Sub,
            Sub(w) Click(w, "Match"),
            Sub(w) Click(w, "Exit"))
        frm.ManualMatching_Click(Nothing, Nothing)

        Assert.Null(MatchingData.StepError)
        ' The final invoice's match id is the invoice number 30003, not the item's M30003, and its
        ' type is MatchedOnInvoice, compared as an integer.
        Assert.Equal("30003|" & CInt(valdeNia.BabelFiles.MatchType.MatchedOnInvoice) & vbLf, MatchingData.Rows(MatchingData.ProgramDB, "SELECT I.MATCH_ID, I.MATCH_Type FROM Invoice I JOIN Payment P ON I.Payment_ID = P.Payment_ID WHERE P.E_Name = 'Per Olsen' AND I.MATCH_Final <> 0"))
    End Sub

    <Fact>
    Public Sub MatchedPaymentsGoToTheExportWhichStopsAtTheLicence()
        ' The export runs on the payments that were just imported and matched.
        ImportAndMatch().ExportPayments_Click(Nothing, Nothing)

        ' The export of the setup's payments is logged, and the licence refuses it (10056).
        Assert.Matches("Innbetalinger(.|\n)*10056", IO.File.ReadAllText(IO.Path.Combine(MatchingData.Folder, "run.log")))
    End Sub

    ' Statistics (report 952) after automatic matching: the totals, and under the automatic ones
    ' (rp_Sub_952_AutoMatch) a line by type and client of what the run stored once the export was
    ' written (past the licence: the row as Statistics_StoreArray stores it, in the fixed period,
    ' 1 January to 1 July 2010, that the report reads).
    <Fact>
    Public Sub StatisticsShowsTheAutomaticFiguresByTypeAndClient()
        Dim frm As PelnoVik.frmStart = ImportAndMatch()
        ' Date 20100301 falls inside the period the report reads. The Type and ClientNo give the
        ' line the assertion expects: On invoice and client 1001.
        MatchingData.Execute(MatchingData.ProgramDB, "INSERT INTO [Statistics] (Date_Run, Type, InfoType, NoOfPayments, NoOfInvoices, Amount, Proposed, Finally, ClientNo) VALUES ('20100301', 'On invoice', 'Auto', 1, 1, 125000, '0', '1', '1001')")
        Dim sPage As String = Nothing

        Assert.True(UiScript.Run(Sub() frm.MatchStatistics_Click(Nothing, Nothing),
            UiScript.On("arBBView", Sub(f)
                                        ' The viewer is expected to hold exactly one TextBox.
                                        ' Single() throws if it holds none or more than one.
                                        sPage = UiScript.All(Of TextBox)(f).Single().Text
                                        UiScript.Tool(f, 107)
                                    End Sub)))
        ' The report line joins the statistics type and the client number with " - ".
        Assert.Contains("On invoice - 1001", sPage)
    End Sub

    <Fact>
    Public Sub APaymentLockedInManualMatchingStopsAutomaticMatchingUntilUnlocked()
        Dim frm As PelnoVik.frmStart = ImportAndMatch()
        ' Resets every payment to unmatched and locks the fourth payment of batch 1 of file 1.
        ' That is Lise Berg, the fourth payment in the bank file.
        MatchingData.Execute(MatchingData.ProgramDB, "UPDATE Payment SET MATCH_Matched = 0; INSERT INTO LockedPayments (BBUserID, Company_ID, BabelFileIndex, BatchIndex, PaymentIndex, InDate, InTime) VALUES ('kari', 1, 1, 1, 4, '20240520', '101500')")
        frm.AutomaticMatching_Click(Nothing, Nothing)
        ' While the lock exists, automatic matching stores no matched payment, not even Kari's or
        ' Ola's.
        Assert.Equal("", MatchingData.Rows(MatchingData.ProgramDB, "SELECT E_Name FROM Payment WHERE MATCH_Matched = 3"))

        Dim sListed As String = ""
        MatchingData.WhenShown("frmUnlock",
            Sub(w)
                ' The first step reads the lock as the list shows it, user then InDate-InTime, and
                ' unlocks it with OK. The second step cancels the window when it comes back.
                sListed = DirectCast(w, PelnoVik.frmUnlock).lstUsers.Items(0).ToString
                DirectCast(w, PelnoVik.frmUnlock).cmdOK.PerformClick()
            End Sub,
            Sub(w) DirectCast(w, PelnoVik.frmUnlock).cmdCancel.PerformClick())
        frm.MatchUnlock_Click(Nothing, Nothing)
        ' With the lock removed, the same matching run matches the two payments the ERP can
        ' identify.
        frm.AutomaticMatching_Click(Nothing, Nothing)

        Assert.Equal("kari 20240520-101500", sListed)
        ' Unlocking removed the lock row from LockedPayments.
        Assert.Equal("", MatchingData.Rows(MatchingData.ProgramDB, "SELECT * FROM LockedPayments"))
        Assert.Equal("Kari Nordmann" & vbLf & "Ola Hansen" & vbLf, MatchingData.Rows(MatchingData.ProgramDB, "SELECT E_Name FROM Payment WHERE MATCH_Matched = 3"))
    End Sub

    <Fact>
    Public Sub ResetMatchingDataEmptiesTheImportedPaymentsButNotTheArchive_NotWhileMatchingFromTheERP()
        Dim frm As PelnoVik.frmStart = ImportAndMatch()
        ' With ManMatchFromERP set, the cleanup must leave all four imported payments in place.
        MatchingData.Execute(MatchingData.ProgramDB, "UPDATE Company SET ManMatchFromERP = 1")
        frm.CleanUpDatabase_Click(Nothing, Nothing)
        Assert.Equal("4" & vbLf, MatchingData.Rows(MatchingData.ProgramDB, "SELECT COUNT(*) FROM Payment"))

        MatchingData.Execute(MatchingData.ProgramDB, "UPDATE Company SET ManMatchFromERP = 0")
        frm.CleanUpDatabase_Click(Nothing, Nothing)

        ' With the flag off, the cleanup empties batches, payments, invoices and freetexts.
        Assert.Equal("0|0|0|0" & vbLf, MatchingData.Rows(MatchingData.ProgramDB, "SELECT (SELECT COUNT(*) FROM Batch), (SELECT COUNT(*) FROM Payment), (SELECT COUNT(*) FROM Invoice), (SELECT COUNT(*) FROM Freetext)"))
        ' The archive copy is a separate file and still holds the four payments.
        Assert.Equal("4" & vbLf, MatchingData.Rows(sArchive, "SELECT COUNT(*) FROM Payment"))
    End Sub

    <Fact>
    Public Sub MatchOnInvoiceID_PostsADifferenceWithinTheAdjustmentOnItsAccount_AndLeavesAnotherCurrencyOpen()
        ' The Match_Diff row allows a NOK difference up to '500', not exact, and posts it on diff
        ' account 8160.
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "INSERT INTO Match_DiffAccounts (DiffAccount_ID, Company_ID, Client_ID, Name, Pattern, Type, Txt) VALUES (1, '1', 1, 'Øreavrunding', '8160', '2', 'Avrunding'); INSERT INTO Match_Diff (Company_ID, MatchDiff_ID, Amount, Currency, Exact, MATCH_DiffAccountID) VALUES (1, 1, '500', 'NOK', 0, 1)", "1", "On invoice", OnInvoice)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oBatch As valdeNia.Batch = oBabelFiles(1).Batches(1)
        ' The payment is 124800 against item 10001's 1250 × 100 = 125000, so it is 2,00 short.
        Dim oShort As valdeNia.Payment = Payment(oBatch, "Kari Nordmann", "", 124800, "Faktura 10001")
        ' The currency is left at the default NOK, while item 40004 is in SEK.
        Dim oSEK As valdeNia.Payment = Payment(oBatch, "Kari Nordmann", "", 9900, "Faktura 40004")
        Dim sError As String = ""

        ' AutoMatching returns 1 on success and -1 when the ERP cannot be reached, filling sError
        ' in that case. The other arguments are passed as the test uses them.
        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oShort.MATCH_Matched)
        Dim oDifference As valdeNia.Invoice = Nothing
        For Each oInvoice As valdeNia.Invoice In oShort.Invoices
            If oInvoice.MATCH_Final And oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then oDifference = oInvoice
        Next
        Assert.Equal("8160", oDifference.MATCH_ID)
        ' The difference line is 124800 − 125000 = −200 hundredths, posted as a G/L match on 8160.
        Assert.Equal(-200.0, oDifference.MON_InvoiceAmount)
        ' The currency differs, so the SEK item is left open.
        Assert.Equal(valdeNia.BabelFiles.MatchStatus.NotMatched, oSEK.MATCH_Matched)
    End Sub

    <Fact>
    Public Sub MatchOnCustomer_MatchesTheOpenItemsThatAddUpToThePayment()
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "", "2", "On customer", OnCustomer)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        ' The account is customer 503's. Items 300 and 450 add up to 750, and 750 × 100 = 75000,
        ' the payment's amount.
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Per Olsen", "11112222333", 75000, "Husleie")
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oPayment.MATCH_Matched)
        ' Both items become final invoices, listed in the order matching adds them.
        Assert.Equal("M30003 M30004 ", MatchingData.FinalIDs(oPayment))
    End Sub

    ' A special rule that does not apply to the payment (GARDAVEXKID takes OCR payments only)
    ' leaves it to the next rule.
    <Fact>
    Public Sub RunSpecialMatch_ARuleThatDoesNotApplyLeavesThePaymentToTheNextRule()
        ' Rule 1, the special rule, is tried first. Rule 2, the plain on-invoice query, then
        ' matches the payment.
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "UPDATE ERPQuery SET SpecialMatch = 'GARDAVEXKID' WHERE ERPQuery_ID = 1", "3", "Gardavex KID", OnInvoice, "1", "On invoice", OnInvoice)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Kari Nordmann", "", 125000, "Faktura 10001")
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oPayment.MATCH_Matched)
        Assert.Equal("M10001", MatchingData.FinalInvoice(oPayment).MATCH_ID)
    End Sub

    ' Galrator's rules other than the loan number one post an invoice whose ERP amount is the
    ' payment's.
    <Fact>
    Public Sub SpecialMatch_Galrator_PostsTheInvoiceWithThePaymentsAmount()
        ' The diff account and the Match_Diff row are the same as in the adjustment test. The
        ' payment's 80000 equals invoice 20002's 800 × 100.
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "UPDATE ERPQuery SET SpecialMatch = 'GALRATOR_KIDSAK' WHERE ERPQuery_ID = 1; INSERT INTO Match_DiffAccounts (DiffAccount_ID, Company_ID, Client_ID, Name, Pattern, Type, Txt) VALUES (1, '1', 1, 'Øreavrunding', '8160', '2', 'Avrunding'); INSERT INTO Match_Diff (Company_ID, MatchDiff_ID, Amount, Currency, Exact, MATCH_DiffAccountID) VALUES (1, 1, '500', 'NOK', 0, 1)", "3", "Galrator", OnInvoice)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Ola Hansen", "", 80000, "Faktura 20002")
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oPayment.MATCH_Matched)
        Assert.Equal("M20002", MatchingData.FinalInvoice(oPayment).MATCH_ID)
    End Sub

    ' The giver rule of TalveNo proposes the one open item of the invoice number in the text whose
    ' amount is the payment's.
    <Fact>
    Public Sub SpecialMatch_TalveNo_TheGiverRuleProposesOnInvoiceNumberAndAmount()
        ' The search is the manual one, which returns O.Amount without multiplying by 100.
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "UPDATE ERPQuery SET SpecialMatch = 'KN_GIVER' WHERE ERPQuery_ID = 1", "3", "Giver", Manual & "O.InvoiceNo = 'BB_InvoiceIdentifier'")
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Kari Nordmann", "", 125000, "Faktura 10001")
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        ' This rule leaves a proposed match rather than a final one.
        Assert.Equal(valdeNia.BabelFiles.MatchStatus.ProposedMatched, oPayment.MATCH_Matched)
        Assert.Equal("M10001", MatchingData.FinalInvoice(oPayment).MATCH_ID)
    End Sub

    <Fact>
    Public Sub AutoMatching_ReturnsTheERPConnectionsErrorWhenTheERPDatabaseIsMissing()
        ' Points the ERP connection at a file in a folder that does not exist, so connecting
        ' fails.
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "UPDATE DB_Profile SET Constring1 = 'Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & IO.Path.Combine(IO.Path.GetTempPath(), "no such folder", "ERP.mdb") & "'", "1", "On invoice", OnInvoice)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Kari Nordmann", "", 125000, "Faktura 10001")
        Dim sError As String = ""

        Assert.Equal(-1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Contains("ERP.mdb", sError)
        ' The failed run leaves the payment untouched.
        Assert.Equal(valdeNia.BabelFiles.MatchStatus.NotMatched, oPayment.MATCH_Matched)
    End Sub

    ' A KID layout without an invoice part (LengthInvoice 0, kept as -1) leaves the whole KID as the
    ' number that the collection rule GARDAVEX_KID looks up.
    <Fact>
    Public Sub GardavexKID_LooksUpTheWholeKIDWhenItsLayoutHasNoInvoicePart()
        ' Adds item 10009 of 50,00, whose number is the whole five-digit KID in the payment's
        ' text.
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems & "; INSERT INTO OpenItem VALUES ('1001', '501', '10009', 50, 'NOK', '2024-03-01', 'M10009')",
            "UPDATE ERPQuery SET SpecialMatch = 'GARDAVEX_KID' WHERE ERPQuery_ID = 1; INSERT INTO KIDDescription (Company_ID, Client_ID, Account_ID, KIDDescription_ID, KIDLength, StartPosInvoice, LengthInvoice, CDVControl) VALUES (1, 1, 1, 1, 5, 0, 0, 10)",
            "3", "Gardavex KID", OnInvoice)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        ' The amount 5000 equals 50 × 100 for item 10009.
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Kari Nordmann", "", 5000, "KID 10009")
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oPayment.MATCH_Matched)
        Assert.Equal("M10009", MatchingData.FinalInvoice(oPayment).MATCH_ID)
    End Sub

    ' The invoice-issuer rule OBTAFEN_FAKTURAUTSTEDER looks up each number of the payment's text,
    ' and adds the specification (the OBTAFEN_SPECIFICATION query) of each back-office row found.
    <Fact>
    Public Sub InvoiceIssuerRule_AddsTheSpecificationOfEachNumberInTheText()
        ' The specification query is a MatchType 5 query, named as the rule looks it up. It finds
        ' each row by the MatchID that the main query returns as Id.
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems,
            "UPDATE ERPQuery SET SpecialMatch = 'OBTAFEN_FAKTURAUTSTEDER' WHERE ERPQuery_ID = 1;" &
            MatchingData.Query(2, "5", 1, "1", "OBTAFEN_SPECIFICATION", "SELECT O.Amount*100 AS BBRET_Amount, O.CustomerNo AS BBRET_CustomerNo, O.InvoiceNo AS BBRET_InvoiceNo, O.MatchID AS BBRET_MatchID FROM OpenItem O WHERE O.MatchID = 'BB_ID'"),
            "3", "Fakturautsteder", "SELECT O.InvoiceNo AS Saksnr, O.MatchID AS Id, O.Amount*100 AS BBRET_Amount, O.CustomerNo AS BBRET_MyField FROM OpenItem O WHERE O.InvoiceNo = 'BB_InvoiceIdentifier'")
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        ' The amount 205000 is 125000 + 80000, the sum of invoices 10001 and 20002.
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Kari Nordmann", "", 205000, "Faktura 10001 og 20002")
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oPayment.MATCH_Matched)
        Assert.Equal("M10001 M20002 ", MatchingData.FinalIDs(oPayment))
    End Sub

    ' The case rule AKTIV_SAK_NY looks up each number of each invoice's text: the first invoice's
    ' case (10001, its other number 77777 unknown) is matched, the second's (99999) is not known and
    ' stays open.
    <Fact>
    Public Sub CaseRule_MatchesEachInvoiceOnTheNumbersOfItsOwnText()
        ' AKTIV_TILLEGG is set on the second query, which is MatchType 5 and looks up the amount
        ' of an invoice number.
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems,
            MatchingData.Query(2, "5", 1, "1", "Avdrag", "SELECT O.Amount*100 AS BBRET_Amount FROM OpenItem O WHERE O.InvoiceNo = 'BB_InvoiceIdentifier'") &
            "UPDATE ERPQuery SET SpecialMatch = 'AKTIV_SAK_NY' WHERE ERPQuery_ID = 1; UPDATE ERPQuery SET SpecialMatch = 'AKTIV_TILLEGG' WHERE ERPQuery_ID = 2",
            "3", "Sak", "SELECT O.InvoiceNo AS BBRET_InvoiceNo, O.CustomerNo AS BBRET_CustomerNo, '0' AS BBRET_String1 FROM OpenItem O WHERE O.InvoiceNo = 'BB_InvoiceIdentifier'")
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Kari Nordmann", "", 125000, "Sak 10001 ref 77777")
        ' The second invoice has text but no amount of its own.
        Dim oSecond As valdeNia.Invoice = oPayment.Invoices.Add()
        oSecond.MATCH_Original = True
        oSecond.MATCH_Final = True
        oSecond.Freetexts.Add().Text = "Sak 99999"
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.PartlyMatched, oPayment.MATCH_Matched)
        ' The id is the invoice number itself, since the case query returns no MatchID.
        Assert.Equal("10001", oPayment.Invoices(1).MATCH_ID)
        Assert.False(oSecond.MATCH_Matched)
    End Sub

    ' A forward contract (SYVADEX_TERMIN) to a EUR account of the client: the amount after the
    ' currency code in the text, at the ERP's rate, is booked on the account's G/L account.
    <Fact>
    Public Sub ForwardContractRule_BooksTheAmountAfterTheCurrencyCodeAtTheERPRate()
        ' Adds the client's EUR account with G/L account 1570. The query simply returns a rate of
        ' 10.
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems,
            "UPDATE ERPQuery SET SpecialMatch = 'SYVADEX_TERMIN' WHERE ERPQuery_ID = 1; INSERT INTO Account (Company_ID, Account_ID, Client_ID, Account, GLAccount, CurrencyCode) VALUES (1, 2, 1, '70581234567', '1570', 'EUR');",
            "3", "Terminhandel", "SELECT 10 AS BBRET_CurrencyRate")
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        ' The text gives EUR 100. At a rate of 10 that is 1000,00, which is 100000 hundredths, the
        ' payment's amount.
        Dim oPayment As valdeNia.Payment = Payment(oBabelFiles(1).Batches(1), "Zenmetro Markets", "70581234567", 100000, "Avtale 77 Motverdi: EUR 100 VALUTATERMINKONTRAKT KONTO 70581234567")
        Dim sError As String = ""

        Assert.Equal(1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        Assert.Equal(valdeNia.BabelFiles.MatchStatus.Matched, oPayment.MATCH_Matched)
        Dim oCurrency As valdeNia.Invoice = MatchingData.FinalInvoice(oPayment)
        Assert.Equal("1570", oCurrency.MATCH_ID)
        ' The currency amount is the 100 EUR kept in hundredths: 10000.
        Assert.Equal(10000.0, CDbl(oCurrency.MON_CurrencyAmount))
        Assert.Equal(100000.0, oCurrency.MON_InvoiceAmount)
    End Sub

    ' The ERP connection's error names the connection string with its password masked, also where
    ' the user name is the same text.
    <Fact>
    Public Sub AutoMatching_MasksThePasswordInTheERPConnectionsError()
        ' The user name and the password are the same word.
        Dim oProfile As valdeNia.Profile = MatchingData.NewSetup(ERPItems, "UPDATE DB_Profile SET Constring1 = 'Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & IO.Path.Combine(IO.Path.GetTempPath(), "no such folder", "ERP.mdb") & ";User Id=manager;PWD=manager;'", "1", "On invoice", OnInvoice)
        Dim oBabelFiles As valdeNia.BabelFiles = NewFiles(oProfile)
        Payment(oBabelFiles(1).Batches(1), "Kari Nordmann", "", 125000, "Faktura 10001")
        Dim sError As String = ""

        Assert.Equal(-1S, PelnoVik.AutoMatch.AutoMatching(oBabelFiles, 1, 1, False, 10, 1, sError, "", True, False))

        ' Only the value after PWD= is masked; the identical user name is left as written.
        Assert.Contains("ERP.mdb;User Id=manager;PWD=XXXXX;", sError)
    End Sub

    ' Print omitted payments stops when another user has an omitted payment open; payments can
    ' then be omitted again, as its in-progress flag is cleared.
    <Fact>
    Public Sub PrintOmittedPayments_StoppedByAPaymentInUse_ClearsItsInProgressFlag()
        Dim frm As PelnoVik.frmStart = ImportAndMatch()
        ' Gives Lise Berg the omitted status code and locks her, the fourth payment, as another
        ' user's open payment.
        MatchingData.Execute(MatchingData.ProgramDB, "UPDATE Payment SET StatusCode = '-1' WHERE E_Name = 'Lise Berg'; INSERT INTO LockedPayments (BBUserID, Company_ID, BabelFileIndex, BatchIndex, PaymentIndex, InDate, InTime) VALUES ('kari', 1, 1, 1, 4, '20240520', '101500')")

        frm.PrintOmittedPayments_Click(Nothing, Nothing)

        ' Once the print stops, the in-progress flag for company 1 is cleared, so payments can be
        ' omitted again.
        Assert.False(PelnoVik.bb_utils.IsFunctionPrintOmittedInProgress(1))
    End Sub

End Class
