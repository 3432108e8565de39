Imports Xunit

Public Class ExportTests

    ' BabelExport.Export, the export dispatcher, asks the licence before it chooses a writer: with
    ' no licence file where BabelLicense points, the export stops there and the OCR file is not written.
    <Fact>
    Public Sub Export_WithoutLicenceFile_StopsBeforeTheWriter()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "export_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim sLicence As String = IO.Path.Combine(IO.Path.GetTempPath(), "licence_" & Guid.NewGuid().ToString("N"))
        Dim oExport As New valdeNia.BabelExport
        Environment.SetEnvironmentVariable("BabelLicense", sLicence)
        oExport.BabelFiles = New valdeNia.BabelFiles
        oExport.ExportFormat = valdeNia.BabelFiles.FileType.OCR
        oExport.FILE_Name = sFile
        oExport.Silent = True

        Dim oError As Exception = Assert.ThrowsAny(Of Exception)(Function() oExport.Export())

        Assert.Contains(sLicence, oError.Message)
        Assert.False(IO.File.Exists(sFile))
    End Sub

    ' A column that the run leaves out (field 19 "False", as PrepareExport marks a copy that is not
    ' to be written) whose file is there, set to be overwritten without a warning: nothing is
    ' written to that file, so it stays as it was.
    <Fact>
    Public Sub ExportBabel_ColumnLeftOut_KeepsTheFileItWouldOverwrite()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "export_" & Guid.NewGuid().ToString("N") & ".txt")
        IO.File.WriteAllText(sFile, "yesterday's payments")
        Dim oProfile As New valdeNia.Profile
        oProfile.FileSetups.Add()
        Dim oFiles As New valdeNia.BabelFiles
        oFiles.VB_Profile = oProfile
        Dim aExport(19, 0) As String
        aExport(0, 0) = Str(1)
        aExport(1, 0) = Str(valdeNia.BabelFiles.FileType.Telepay)
        aExport(3, 0) = sFile
        aExport(6, 0) = "True"
        aExport(7, 0) = "False"
        aExport(19, 0) = "False"

        Assert.False(PelnoVik.Start.ExportBabel(aExport, oFiles, False, ""))

        Assert.Equal("yesterday's payments", IO.File.ReadAllText(sFile))
    End Sub

    ' ZENNETRAUS: payments to US accounts go out as TBI, all others as Telepay Plus; the export picks
    ' each format's payments by the voucher type set here, the first payment's too.
    <Fact>
    Public Sub ZenneTraUS_GivesTheFirstPaymentItsVoucherTypeToo()
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
        For Each sCountry As String In {"NO", "US", "NO"}
            oBatch.Payments.Add().BANK_AccountCountryCode = sCountry
        Next
        Dim aExport(19, 0) As String
        aExport(3, 0) = "pay.txt"

        PelnoVik.Start.PrepareExportZenneTraUS(Nothing, oFiles, aExport)

        Assert.Equal({"TP+", "TBI", "TP+"}, oBatch.Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.VoucherType))
    End Sub

    ' The header and trailer text of each output setup (PreJCL, PostJCL) around its file: a setup
    ' with a header but no trailer gets no trailer, also after a file whose setup has one.
    <Fact>
    Public Sub CheckJCL_FileWithHeaderOnly_GetsNoTrailerOfTheFileBefore()
        Dim oProfile As New valdeNia.Profile
        Dim aExport(19, 1) As String
        For i As Integer = 0 To 1
            Dim oSetup As valdeNia.FileSetup = oProfile.FileSetups.Add()
            oSetup.PreJCL = "HEAD" & (i + 1)
            oSetup.PostJCL = If(i = 0, "TAIL", "")
            aExport(0, i) = Str(i + 1)
            aExport(1, i) = Str(valdeNia.BabelFiles.FileType.Telepay)
            aExport(3, i) = IO.Path.Combine(IO.Path.GetTempPath(), "jcl_" & Guid.NewGuid().ToString("N") & ".txt")
            IO.File.WriteAllText(aExport(3, i), "PAYMENT" & vbCrLf)
        Next

        PelnoVik.Start.CheckJCL(oProfile, aExport)

        Assert.Equal("HEAD1" & vbCrLf & "PAYMENT" & vbCrLf & "TAIL", IO.File.ReadAllText(aExport(3, 0)))
        Assert.Equal("HEAD2" & vbCrLf & "PAYMENT" & vbCrLf, IO.File.ReadAllText(aExport(3, 1)))
    End Sub

    ' One direct debit payment (pay code 670) of two invoices, KID 1001 and KID 20029: each
    ' invoice's amount record (NY212130) carries its own KID in positions 50-74.
    <Fact>
    Public Sub Avtalegiro_PaymentOfTwoInvoices_WritesEachInvoicesKid()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "avtalegiro_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
        oPayment.PayCode = "670"
        oPayment.VB_FilenameOut_ID = 1
        oPayment.DATE_Payment = "20240520"
        For Each p In {({"1001", "12500"}), ({"20029", "30050"})}
            Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
            oInvoice.Unique_Id = p(0)
            oInvoice.MON_InvoiceAmount = CDbl(p(1))
        Next

        valdeNia.WriteAvtalegiro.WriteAvtalegiroFile(oFiles, False, sFile, 1, "", "", "")

        Dim aKid = IO.File.ReadAllLines(sFile).Where(Function(s) s.StartsWith("NY212130")).Select(Function(s) s.Substring(49, 25).Trim())
        Assert.Equal({"1001", "20029"}, aKid)
    End Sub

    ' Two payments to account 5050-1055 on 20.05 and 21.05.2024 make two deposit groups: the deposit
    ' record (15) that closes the first group carries that group's date, the second one its own.
    <Fact>
    Public Sub BGMax_TwoPaymentDates_EachDepositRecordCarriesItsGroupsDate()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "bgmax_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
        For Each sDate As String In {"20240520", "20240521"}
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.VB_FilenameOut_ID = 1
            oPayment.I_Account = "50501055"
            oPayment.DATE_Payment = sDate
            oPayment.MON_TransferCurrency = "SEK"
            oPayment.MON_InvoiceCurrency = "SEK"
            oPayment.Invoices.Add().MON_InvoiceAmount = 10000
        Next

        valdeNia.WriteBGMax.WriteBGMaxFile(oFiles, False, sFile, 1, "", "", "", "")

        Dim aDates = IO.File.ReadAllLines(sFile).Where(Function(s) s.StartsWith("15")).Select(Function(s) s.Substring(37, 8))
        Assert.Equal({"20240520", "20240521"}, aDates)
    End Sub

    ' A BabelFile (input file 1) with one batch and one payment routed to output 1.
    Private Shared Function OnePaymentFiles(ByRef oPayment As valdeNia.Payment) As valdeNia.BabelFiles
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        oFile.VB_FilenameInNo = 1
        oPayment = oFile.Batches.Add().Payments.Add()
        oPayment.VB_FilenameOut_ID = 1
        oPayment.I_Account = "12345678901"
        oPayment.DATE_Payment = "20260105"
        Return oFiles
    End Function

    ' Dravobex (BETFOR): a returned domestic payment (status above 99) in a file from bank 47001
    ' whose invoice has a freetext gets its BETFOR23 record, as in the other BETFOR writers; the
    ' export ends.
    <Fact>
    Public Sub Dravobex_ReturnedPaymentOfBank47001_WritesItsInvoiceRecord()
        Dim oPayment As valdeNia.Payment = Nothing
        Dim oFiles As valdeNia.BabelFiles = OnePaymentFiles(oPayment)
        oFiles.Item(1).BankByCode = valdeNia.BabelFiles.Bank.ZenmeTro
        oFiles.Item(1).Batches.Item(1).VB_ProfileInUse = False
        oPayment.StatusCode = "101"
        oPayment.E_Account = "98765432109"
        oPayment.MON_InvoiceAmount = 10000
        Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
        oInvoice.MATCH_Final = True
        oInvoice.MON_InvoiceAmount = 10000
        oInvoice.Freetexts.Add().Text = "Invoice 4711"
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "betfor_" & Guid.NewGuid().ToString("N") & ".txt")

        Dim oExport As Task = Task.Run(Sub() valdeNia.WriteDravobex.WriteDravobexFile(oFiles, False, sFile, 1, "", "", 1, "", "", "", False, "", ""))

        Assert.True(oExport.Wait(TimeSpan.FromSeconds(60)), "the export did not end")
        Dim sText As String = IO.File.ReadAllText(sFile)
        Assert.Contains("BETFOR23", sText)
        Assert.Contains("INVOICE 4711", sText)
    End Sub

    ' Danske Bank CMFI: a payment without a receiver account (a cheque) is written with its amount;
    ' the account column stays empty.
    <Fact>
    Public Sub DanskeBankCMFI_PaymentWithoutReceiverAccount_IsWritten()
        Dim oPayment As valdeNia.Payment = Nothing
        Dim oFiles As valdeNia.BabelFiles = OnePaymentFiles(oPayment)
        oPayment.E_Account = ""
        oPayment.MON_InvoiceAmount = 10000
        oPayment.Invoices.Add().MON_InvoiceAmount = 10000
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "cmfi_" & Guid.NewGuid().ToString("N") & ".txt")

        valdeNia.WriteDanskebankLokaleDanske.WriteDanskeBankCMFI(oFiles, False, sFile, 1, "", "")

        Dim sText As String = IO.File.ReadAllText(sFile)
        Assert.StartsWith("""CMFI"",""12345678901"","""",", sText)
        Assert.Contains("""05012026""", sText)
    End Sub

    ' Danske Bank TeleService: the amount of an OCR payment line is the payment's total, not the
    ' first of its invoices.
    <Fact>
    Public Sub DanskeBankTeleService_OcrPaymentWithTwoInvoices_CarriesThePaymentTotal()
        Dim oPayment As valdeNia.Payment = Nothing
        Dim oFiles As valdeNia.BabelFiles = OnePaymentFiles(oPayment)
        oPayment.PayCode = "510"
        oPayment.MON_InvoiceAmount = 30000
        For Each nAmount As Double In {10000, 20000}
            Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
            oInvoice.MON_InvoiceAmount = nAmount
            oInvoice.Unique_Id = "71000000000001234"
        Next
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "teleservice_" & Guid.NewGuid().ToString("N") & ".txt")

        valdeNia.WriteDanskeBankTeleService.WriteDanskeBankFI(oFiles, False, sFile, 1, "", "")

        Assert.Equal("300.00", IO.File.ReadAllText(sFile).Split(","c)(6))
    End Sub

    ' An HSBC ACH file of two batches of a payment each, from accounts 0011223341 and 0011223342:
    ' each batch's header counts and names its own payment, the second's too.
    <Fact>
    Public Sub HsbcAch_SecondBatchGetsItsOwnHeader()
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_Profile = New valdeNia.Profile
        oFile.Batches = New valdeNia.Batches
        For i As Integer = 1 To 2
            Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
            oBatch.VB_Profile = oFile.VB_Profile
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.VB_FilenameOut_ID = 1
            oPayment.I_Account = "001122334" & i
            oPayment.E_Account = "556677889" & i
            oPayment.E_Name = "Payee " & i
            oPayment.DATE_Payment = "20240520"
            oPayment.MON_InvoiceAmount = 10000 * i
            oPayment.Invoices.Add().MON_InvoiceAmount = 10000 * i
        Next
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "hsbc_" & Guid.NewGuid().ToString("N") & ".csv")

        valdeNia.WriteHSBC.WriteHSBC_SG_ACH(oFiles, False, sFile, 1, "", "", "123456789", "001")

        Dim aLines() As String = IO.File.ReadAllLines(sFile)
        Assert.Equal({"IFH", "BATHDR", "SEQPTY", "BATHDR", "SEQPTY"}, aLines.Select(Function(l) l.Split(","c)(0)))
        Assert.Equal({"1 0011223341", "1 0011223342"}, aLines.Where(Function(l) l.StartsWith("BATHDR,")).Select(Function(l) l.Split(","c)(2) & " " & l.Split(","c)(11)))
    End Sub

    ' A factoring invoice file of one payment of two invoices, 100,00 and 25,50: each invoice's line
    ' carries its own amount (11 digits from position 35).
    <Fact>
    Public Sub SGFinansInvoiceFile_EachInvoiceLineCarriesItsOwnAmount()
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_Profile = New valdeNia.Profile
        oFile.VB_Profile.FileSetups.Add()
        oFile.Batches = New valdeNia.Batches
        Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
        oPayment.VB_FilenameOut_ID = 1
        oPayment.PayCode = "701"
        oPayment.VB_ClientNo = "1234"
        oPayment.DATE_Payment = "20240520"
        oPayment.DATE_Value = "20240620"
        oPayment.MON_InvoiceAmount = 12550
        For Each nAmount As Double In {10000.0, 2550.0}
            oPayment.Invoices.Add().MON_InvoiceAmount = nAmount
        Next
        Dim sName As String = IO.Path.Combine(IO.Path.GetTempPath(), "factoring_" & Guid.NewGuid().ToString("N"))

        valdeNia.WriteFactoring.WriteSGFinans_Fakturafil(oFiles, False, sName & ".txt", 1, "", "")

        Assert.Equal({"00000010000", "00000002550"}, IO.File.ReadAllLines(sName & "1.txt").Select(Function(l) l.Substring(34, 11)))
    End Sub

    ' A Girodirekt file of a payment of 100,00 and a credit note of -25,00: the records show both
    ' amounts without sign, and the trailer's control total is their sum, 125,00.
    <Fact>
    Public Sub GiroDirekt_TrailerSumsTheAmountsAsTheRecordsShowThem()
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.StatusCode = "00"
        oFile.Batches = New valdeNia.Batches
        Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
        For Each nAmount As Double In {10000.0, -2500.0}
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.VB_FilenameOut_ID = 1
            oPayment.E_Account = "12345678"
            oPayment.DATE_Payment = "20240520"
            oPayment.MON_InvoiceAmount = nAmount
        Next
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "girodirekt_" & Guid.NewGuid().ToString("N") & ".txt")

        valdeNia.WriteGiroDirekt.WriteGiroDirektFile(oFiles, False, sFile, 1, "", "", "", "")

        Dim aLines() As String = IO.File.ReadAllLines(sFile)
        Assert.Equal({"0000000010000", "0000000002500"}, aLines.Where(Function(l) l.StartsWith("PI00")).Select(Function(l) l.Substring(32, 13)))
        Assert.Equal("0000002" & "000000000012500", aLines.Last().Substring(29, 22))
    End Sub

    ' A pain.001 export to Svenska Valvoro whose files hold no payment for this output: no group
    ' header is written, and the empty file is deleted instead of the export failing.
    <Fact>
    Public Sub Pain001Valvoro_NoPaymentForTheOutput_DeletesTheEmptyFile()
        Dim oFiles As New valdeNia.BabelFiles
        oFiles.Add().Batches = New valdeNia.Batches
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "pain001_" & Guid.NewGuid().ToString("N") & ".xml")

        Assert.True(valdeNia.WriteISO20022.WriteISO_20022(oFiles, False, sFile, 1, "", "", "", "", "", "", valdeNia.BabelFiles.Bank.Svenska_Valvoro, valdeNia.BabelFiles.FileType.Pain001))

        Assert.False(IO.File.Exists(sFile))
    End Sub

    ' JP Morgan in multi-file mode, one call per client as the export makes them: the second
    ' client's file gets its own header, and its trailer counts only its own payment of 125,00.
    <Fact>
    Public Sub JPMorgan_SecondClientsFile_HasItsHeaderAndItsOwnTotals()
        Dim aLines() As String = Nothing
        For Each sClient As String In {"1", "2"}
            Dim oFiles As New valdeNia.BabelFiles
            Dim oFile As valdeNia.BabelFile = oFiles.Add()
            oFile.Batches = New valdeNia.Batches
            oFile.StatusCode = "00"
            Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
            oPayment.VB_FilenameOut_ID = 1
            oPayment.VB_ClientNo = sClient
            oPayment.I_Account = "12345678903"
            oPayment.E_Account = "99991111111"
            oPayment.E_Name = "Ola Hansen"
            oPayment.Invoices.Add().MON_InvoiceAmount = 12500
            Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "jpm_" & Guid.NewGuid().ToString("N") & ".txt")

            Assert.True(valdeNia.WriteJPMorgan.WriteJPMorgan_Norway(oFiles, True, sFile, 1, "COMP", sClient, ""))
            aLines = IO.File.ReadAllLines(sFile)
        Next

        Assert.StartsWith("FH,COMP,", aLines(0))
        Assert.Equal("FT,0000000001,0000000003,0000000000000000000012500", aLines.Last())
    End Sub

    ' Miderel (DK): an invoice with neither an invoice number nor a free text is written with
    ' empty reference fields; the export does not stop at the references it lacks.
    <Fact>
    Public Sub MiderelUnitel_InvoiceWithoutReference_IsWrittenWithEmptyReference()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "miderel_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
        oPayment.VB_FilenameOut_ID = 1
        oPayment.E_Account = "12345678"
        oPayment.Invoices.Add().MON_InvoiceAmount = 12500

        Assert.True(valdeNia.WriteMiderelUnitel(oFiles, False, sFile, 1, "", ""))

        Assert.StartsWith("""0"",""45""", IO.File.ReadAllText(sFile))
    End Sub

    ' Postbanken OCR (old): a second export to the same file takes the old totals record off and
    ' carries its sum (34-45) and count (46-51) on: two payments of 123,45 give 246,90 in 2.
    <Fact>
    Public Sub PostbOCROld_SecondExportToTheFile_CarriesTheOldTotalsOn()
        Dim sFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "postbocr_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(sFolder)
        Dim sFile As String = sFolder & "\ocr.txt"
        For i As Integer = 1 To 2
            Dim oFiles As New valdeNia.BabelFiles
            Dim oFile As valdeNia.BabelFile = oFiles.Add()
            oFile.Batches = New valdeNia.Batches
            Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
            oPayment.VB_FilenameOut_ID = 1
            oPayment.I_Account = "12345678903"
            oPayment.MON_TransferredAmount = 12345
            oPayment.Invoices.Add().Unique_Id = "1001"
            Assert.True(valdeNia.WritePostbOCROldFile(oFiles, False, sFile, 1, "", ""))
        Next

        Assert.Equal("000000024690000002", IO.File.ReadAllLines(IO.Path.Combine(sFolder, "ocr.txt")).Last().Substring(33))
    End Sub

    ' Postbanken OCR (old): a detail line carries the account of its own payment, also when the
    ' first payment of the batch goes to another file.
    <Fact>
    Public Sub PostbOCROld_DetailLine_CarriesTheAccountOfItsPayment()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "postbocr_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
        For Each sAccount As String In {"11111111111", "22222222222"}
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.VB_FilenameOut_ID = If(sAccount = "11111111111", 2, 1)
            oPayment.I_Account = sAccount
            oPayment.MON_TransferredAmount = 12500
            oPayment.Invoices.Add().Unique_Id = "1001"
        Next

        Assert.True(valdeNia.WritePostbOCROldFile(oFiles, False, sFile, 1, "", ""))

        Assert.Equal("22222222222", IO.File.ReadAllLines(sFile)(0).Substring(7, 11))
    End Sub

    ' OCR for SERGELNORGE: a payment with no date at all gets six zeros as the date of its
    ' record 31, and the payer's account follows right after them.
    <Fact>
    Public Sub Ocr_SergelNorgePaymentWithoutDates_KeepsTheAccountInPlace()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "ocr_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
        oPayment.VB_FilenameOut_ID = 1
        oPayment.PayCode = "510"
        oPayment.E_Account = "99998888777"
        oPayment.MON_TransferredAmount = 12500
        oPayment.Invoices.Add().Unique_Id = "1001"

        Assert.True(valdeNia.WriteOCRFile(oFiles, False, sFile, 1, "", "", "", False, False, "SERGELNORGE"))

        Dim sRecord31 As String = IO.File.ReadAllLines(sFile).Single(Function(s) Mid(s, 7, 2) = "31")
        Assert.Equal("000000" & "99998888777", sRecord31.Substring(41, 17))
    End Sub

    ' ShipNet: a Fedwire payment of two invoices to the beneficiary's bank, with no notification to
    ' the beneficiary, gives two lines in the reader's fields: the branch number with its prefix
    ' once (38), the correspondent bank (39), an empty notification (40), the state bank code (41).
    <Fact>
    Public Sub ShipNet_FedwirePaymentOfTwoInvoices_EachLineKeepsTheReadersFields()
        Dim oPayment As valdeNia.Payment = Nothing
        Dim oFiles As valdeNia.BabelFiles = OnePaymentFiles(oPayment)
        oFiles.VB_Profile = New valdeNia.Profile
        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
        oPayment.BANK_BranchNo = "026009593"
        oPayment.BANK_SWIFTCodeCorrBank = "CORRUS33"
        oPayment.Invoices.Add().STATEBANK_Code = "14"
        oPayment.Invoices.Add().STATEBANK_Code = "14"
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "shipnet_" & Guid.NewGuid().ToString("N") & ".txt")

        Assert.True(valdeNia.WriteShipNet.WriteShipNetFile(oFiles, False, sFile, 1, "", ""))

        Dim aLines As String() = IO.File.ReadAllLines(sFile)
        Assert.Equal(2, aLines.Length)
        For Each sLine As String In aLines
            Dim aFields As String() = sLine.Split(";"c)
            Assert.Equal({"FW026009593", "CORRUS33", "", "14"}, {aFields(37), aFields(38), aFields(39), aFields(40)})
        Next
    End Sub

    ' SEB Sisu: a batch holding a payment for this file and one for another output, same account
    ' and date, writes only the first; the other is left unexported for its own file. No licence
    ' file is where BabelLicense points, as the sender record asks it for the integrator service.
    <Fact>
    Public Sub SebSisu_PaymentOfAnotherOutputInTheBatch_IsLeftForItsOwnFile()
        Dim oPayment As valdeNia.Payment = Nothing
        Dim oFiles As valdeNia.BabelFiles = OnePaymentFiles(oPayment)
        oFiles.Item(1).StatusCode = "00"
        oFiles.Item(1).Batches.Item(1).VB_ProfileInUse = False
        oPayment.Invoices.Add().MON_InvoiceAmount = 10000
        Dim oOther As valdeNia.Payment = oFiles.Item(1).Batches.Item(1).Payments.Add()
        oOther.VB_FilenameOut_ID = 2
        oOther.I_Account = "12345678901"
        oOther.DATE_Payment = "20260105"
        oOther.Invoices.Add().MON_InvoiceAmount = 20000
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "sisu_" & Guid.NewGuid().ToString("N") & ".txt")
        Environment.SetEnvironmentVariable("BabelLicense", IO.Path.Combine(IO.Path.GetTempPath(), "licence_" & Guid.NewGuid().ToString("N")))
        Try
            Assert.True(valdeNia.WriteSEBSisu.WriteSEB_Sisu(oFiles, False, sFile, 1, "", "", ""))

            Assert.True(oPayment.Exported)
            Assert.False(oOther.Exported)
        Finally
            Environment.SetEnvironmentVariable("BabelLicense", Nothing)
        End Try
    End Sub

    ' Archer US CSV: a payment with no pay code whose original invoice was matched into another
    ' invoice writes the matched one; the pay code test does not stop the export.
    <Fact>
    Public Sub ArcherUsCsv_PaymentWithoutPayCode_WritesItsMatchedInvoice()
        Dim oPayment As valdeNia.Payment = Nothing
        Dim oFiles As valdeNia.BabelFiles = OnePaymentFiles(oPayment)
        oPayment.PayCode = ""
        oPayment.MON_InvoiceAmount = 10000
        Dim oOriginal As valdeNia.Invoice = oPayment.Invoices.Add()
        oOriginal.MATCH_Original = True
        oOriginal.MON_TransferredAmount = 10000
        Dim oMatched As valdeNia.Invoice = oPayment.Invoices.Add()
        oMatched.MATCH_Original = False
        oMatched.InvoiceNo = "INV-4711"
        oMatched.MON_TransferredAmount = 10000
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "archer_" & Guid.NewGuid().ToString("N") & ".csv")

        Assert.True(valdeNia.WriteSpecial.Write_Archer_US_CSV(oFiles, False, sFile, 1, "", "", ""))

        Dim aLines As String() = IO.File.ReadAllLines(sFile)
        Assert.Equal(2, aLines.Length)
        Assert.Contains(";INV-4711;", aLines(1))
    End Sub

    ' A QXL OCR amount file of two payments without invoices, of 0,05 and of -1,50: each amount
    ' is written with its whole part and two decimals after a dot.
    <Fact>
    Public Sub QxlOcr_SmallAndNegativeAmounts_AreWrittenWithTwoDecimals()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "qxl_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
        For Each nAmount As Double In {5.0, -150.0}
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.VB_FilenameOut_ID = 1
            oPayment.MON_TransferredAmount = nAmount
        Next

        Assert.True(valdeNia.WriteQXLOCR(oFiles, False, sFile, 1, "", ""))

        Assert.Equal({"0000000,0.05", "0000000,-1.50"}, IO.File.ReadAllLines(sFile))
    End Sub

    ' A business ledger run for client F14080 where the files hold only another client's payment:
    ' nothing is written, the empty file is deleted and the run ends without an error.
    <Fact>
    Public Sub VismaBusiness_ClientF14080WithNothingToWrite_DeletesTheEmptyFileOnce()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "visma_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        oFile.Batches.Add().Payments.Add().VB_ClientNo = "F14003"

        Assert.True(valdeNia.WriteVisma_Business(oFiles, True, sFile, 1, "", "F14080", False))

        Assert.False(IO.File.Exists(sFile))
    End Sub

    ' Spreadsheet export, layout SEBOCR: the batch row and the row of its payment are saved to the
    ' output file, so the file is there after the call and carries the payment's KID (column 11).
    <Fact>
    Public Sub ExcelFile_SebOcr_SavesTheRowsToTheOutputFile()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "sebocr_" & Guid.NewGuid().ToString("N") & ".xls")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Special = "SEBOCR"
        oFile.Batches = New valdeNia.Batches
        Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
        oPayment.I_Account = "12345678903"
        oPayment.MON_InvoiceAmount = 12500
        oPayment.Invoices.Add().Unique_Id = "1001"

        Assert.True(valdeNia.Write_ExcelFile(oFiles, False, sFile, 1, "", ""))

        Assert.True(IO.File.Exists(sFile))
        Dim oExcel As New Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook = oExcel.Workbooks.Open(sFile)
        Assert.Equal("1001", CStr(oBook.Sheets(1).Cells(3, 11).Value))
        oExcel.Quit()
    End Sub

    ' VelraRa: a payment to account 50810790102 whose text holds two five-digit numbers, of which
    ' only 12344 has a valid modulus-10 check digit, gets 12344 as its invoice number (field 17).
    <Fact>
    Public Sub VelraRa_TwoNumbersInTheText_TakesTheOneWithAValidCheckDigit()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "velrara_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
        oPayment.I_Account = "50810790102"
        oPayment.MON_InvoiceAmount = 12500
        oPayment.Invoices.Add().Freetexts.Add().Text = "Faktura 12344 og 55555"

        Assert.True(valdeNia.WriteVelraRa(oFiles, False, sFile, 1, "", ""))

        Assert.Equal("12344", IO.File.ReadAllLines(sFile)(0).Split(";"c)(16))
    End Sub

    ' Garnenix spreadsheet: the control row of the batch and the row of its KID payment are saved
    ' to the output file, so the file is there after the call and carries the KID (column 5).
    <Fact>
    Public Sub GarnenixXLS_KidPayment_SavesTheRowsToTheOutputFile()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "garnenix_" & Guid.NewGuid().ToString("N") & ".xls")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.Batches = New valdeNia.Batches
        Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
        oPayment.PayCode = "510"
        oPayment.Invoices.Add().Unique_Id = "1001"

        Assert.True(valdeNia.Write_GarnenixXLSFile(oFiles, False, sFile, 1, "", ""))

        Assert.True(IO.File.Exists(sFile))
        Dim oExcel As New Microsoft.Office.Interop.Excel.Application
        Dim oBook As Microsoft.Office.Interop.Excel.Workbook = oExcel.Workbooks.Open(sFile)
        Assert.Equal("1001", CStr(oBook.Sheets(1).Cells(3, 5).Value))
        oExcel.Quit()
    End Sub

    ' Naviga incoming: a second export to the same file that finds nothing to write (the OCR
    ' payment went out in the first, the KID-only one) leaves the file with the first export's line.
    <Fact>
    Public Sub NavigaIncoming_SecondExportWithNothingToWrite_KeepsTheFirstExportsLines()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "naviga_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim oPayment As valdeNia.Payment = Nothing
        Dim oFiles As valdeNia.BabelFiles = OnePaymentFiles(oPayment)
        oPayment.VB_ProfileInUse = False
        oPayment.PayCode = "510"
        oPayment.MON_InvoiceAmount = 12500
        Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
        oInvoice.MON_InvoiceAmount = 12500
        oInvoice.Unique_Id = "1004711000010010"

        Assert.True(valdeNia.WriteSpecificERP.Write_NavigaIncoming(oFiles, False, sFile, 1, "", "", "", "", True))
        Assert.True(valdeNia.WriteSpecificERP.Write_NavigaIncoming(oFiles, False, sFile, 1, "", "", "", "", False))

        Assert.True(IO.File.Exists(sFile))
        Assert.EndsWith(vbTab & "1004711000010010", IO.File.ReadAllLines(sFile).Single(Function(s) s.StartsWith("NMG")))
    End Sub

    ' Ins2000 incoming payments: a batch of two payments, 100,00 and 50,00, carries one
    ' transactioncount and sum, the batch's totals.
    <Fact>
    Public Sub Ins2000InPayment_BatchOfTwoPayments_CarriesOneTotalPair()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "ins2000_" & Guid.NewGuid().ToString("N") & ".xml")
        Dim oProfile As New valdeNia.Profile
        oProfile.FileSetups.Add()
        Dim oFiles As New valdeNia.BabelFiles
        oFiles.VB_Profile = oProfile
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_Profile = oProfile
        oFile.Batches = New valdeNia.Batches
        Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
        For Each nAmount As Double In {10000, 5000}
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.VB_ProfileInUse = False
            oPayment.I_Account = "12345678903"
            oPayment.PayCode = "510"
            oPayment.MON_InvoiceAmount = nAmount
        Next

        Assert.True(valdeNia.WriteSpecificERP.WriteIns2000_InPayment(oFiles, False, sFile, 1, "", ""))

        Dim oBankBatch As XElement = XDocument.Load(sFile).Root.Element("bankfile").Element("bankbatch")
        Assert.Equal({"2|150.00"}, oBankBatch.Elements("transactioncount").Zip(oBankBatch.Elements("sum"), Function(c, s) c.Value & "|" & s.Value))
    End Sub

    ' Telepay without a profile, two batches of a domestic payment each: each batch is its own
    ' 00-99 frame, and the sequence numbers (71-74) run on through the second batch.
    <Fact>
    Public Sub Telepay_TwoBatchesWithoutProfile_EachGetsItsFrameAndTheNumbersRunOn()
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_FilenameInNo = 1
        oFile.Batches = New valdeNia.Batches
        For i As Integer = 1 To 2
            Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
            oBatch.VB_ProfileInUse = False
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.VB_FilenameOut_ID = 1
            oPayment.I_Account = "12345678903"
            oPayment.E_Account = "9999111111" & i
            oPayment.DATE_Payment = "20240520"
            oPayment.MON_InvoiceAmount = 10000
            oPayment.Invoices.Add().MON_InvoiceAmount = 10000
        Next
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "telepay_" & Guid.NewGuid().ToString("N") & ".txt")

        Assert.True(valdeNia.WriteTelepay.WriteTelepayFile(oFiles, False, sFile, 1, "", "", 1, "", "", "", False, False, False, 0, 0, "", ""))

        Dim aLines() As String = IO.File.ReadAllLines(sFile)
        Dim aRecords = Enumerable.Range(0, aLines.Length \ 4).Select(Function(i) aLines(i * 4))
        Assert.Equal({"BETFOR00", "BETFOR21", "BETFOR23", "BETFOR99", "BETFOR00", "BETFOR21", "BETFOR23", "BETFOR99"}, aRecords.Select(Function(r) r.Substring(40, 8)))
        Assert.Equal({"0001", "0002", "0003", "0004", "0005", "0006", "0007", "0008"}, aRecords.Select(Function(r) r.Substring(70, 4)))
    End Sub

    ' Telepay, a salary transfer of two payments whose own reference carries the suffix "&?2",
    ' written without an own-reference filter: the export ends, with a 22 record per payment.
    <Fact>
    Public Sub Telepay_SalaryWithOwnReferenceSuffix_EndsWithARecordPerPayment()
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_FilenameInNo = 1
        oFile.Batches = New valdeNia.Batches
        Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
        oBatch.VB_ProfileInUse = False
        For i As Integer = 1 To 2
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.VB_FilenameOut_ID = 1
            oPayment.PayType = "S"
            oPayment.Payment_ID = "1"
            oPayment.REF_Own = "Salary&?2"
            oPayment.I_Account = "12345678903"
            oPayment.E_Account = "9999111111" & i
            oPayment.DATE_Payment = "20240520"
            oPayment.MON_InvoiceAmount = 5000
            oPayment.Invoices.Add().MON_InvoiceAmount = 5000
        Next
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "telepay_" & Guid.NewGuid().ToString("N") & ".txt")

        Dim oExport As Task = Task.Run(Sub() valdeNia.WriteTelepay.WriteTelepayFile(oFiles, False, sFile, 1, "12345678903", "", 1, "", "", "", False, False, False, 0, 0, "", ""))

        Assert.True(oExport.Wait(TimeSpan.FromSeconds(60)), "the export did not end")
        Dim aLines() As String = IO.File.ReadAllLines(sFile)
        Assert.Equal(2, Enumerable.Range(0, aLines.Length \ 4).Count(Function(i) aLines(i * 4).Substring(40, 8) = "BETFOR22"))
    End Sub

    ' Telepay 2, a returned salary transfer (status 02) of three payments under one Payment_ID,
    ' the first with two invoices: the BETFOR21 carries the sum of all four invoices, 150,00. The
    ' writer asks the licence only after the records are written, for the integrator service, and
    ' stops there, as no licence file is where BabelLicense points.
    <Fact>
    Public Sub Telepay2_SalaryPaymentWithTwoInvoices_SumsEveryPaymentOfTheTransfer()
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_FilenameInNo = 1
        oFile.StatusCode = "02"
        oFile.Batches = New valdeNia.Batches
        Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
        oBatch.VB_ProfileInUse = False
        For Each aAmounts As Double() In {New Double() {1000, 2000}, New Double() {4000}, New Double() {8000}}
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.VB_FilenameOut_ID = 1
            oPayment.VB_ProfileInUse = False
            oPayment.PayType = "S"
            oPayment.StatusCode = "02"
            oPayment.Payment_ID = "1"
            oPayment.I_Account = "12345678903"
            oPayment.E_Account = "99991111111"
            oPayment.DATE_Payment = "20240520"
            For Each nAmount As Double In aAmounts
                oPayment.Invoices.Add().MON_TransferredAmount = nAmount
            Next
        Next
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "telepay2_" & Guid.NewGuid().ToString("N") & ".txt")

        Environment.SetEnvironmentVariable("BabelLicense", IO.Path.Combine(IO.Path.GetTempPath(), "licence_" & Guid.NewGuid().ToString("N")))
        Try
            Assert.ThrowsAny(Of Exception)(Function() valdeNia.WriteTelepay2.WriteTelepay2File(oFiles, False, sFile, 1, "12345678903", "", 1, "", "", "", False, False, 0, 0, "", "", valdeNia.BabelFiles.Bank.No_Bank_Specified))
        Finally
            Environment.SetEnvironmentVariable("BabelLicense", Nothing)
        End Try

        Dim aLines() As String = IO.File.ReadAllLines(sFile)
        Dim sMass As String = Enumerable.Range(0, aLines.Length \ 4).Select(Function(i) String.Concat(aLines.Skip(i * 4).Take(4))).Single(Function(r) r.Substring(40, 8) = "BETFOR21")
        Assert.Contains("000000000015000", sMass)
    End Sub

    ' MT940 of an account whose opening balance is -123,45 and closing balance -0,42: the balance
    ' lines carry the debit mark D and the amounts without a sign.
    <Fact>
    Public Sub MT940_NegativeBalances_CarryTheMarkAndUnsignedAmounts()
        Dim oProfile As New valdeNia.Profile
        Dim oSetup As valdeNia.FileSetup = oProfile.FileSetups.Add()
        oSetup.FileSetupOut = 1
        Dim oAccount As valdeNia.Account = oSetup.Clients.Add().Accounts.Add()
        oAccount.Account = "12345678903"
        oAccount.CurrencyCode = "NOK"
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_Profile = oProfile
        oFile.Batches = New valdeNia.Batches
        Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
        oBatch.VB_Profile = oProfile
        oBatch.DATE_BalanceIN = "20240520"
        oBatch.DATE_BalanceOUT = "20240520"
        oBatch.MON_BalanceIN = -12345
        oBatch.MON_BalanceOUT = -42
        Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
        oPayment.VB_FilenameOut_ID = 1
        oPayment.I_Account = "12345678903"
        oPayment.DATE_Payment = "20240520"
        oPayment.Invoices.Add().MON_InvoiceAmount = 12303
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "mt940_" & Guid.NewGuid().ToString("N") & ".txt")

        Assert.True(valdeNia.WriteSwift.WriteMT940File(oFiles, False, sFile, 1, "", "", 1, "", "", "", valdeNia.BabelFiles.Bank.No_Bank_Specified, ""))

        Dim aLines() As String = IO.File.ReadAllLines(sFile)
        Assert.Equal({":60F:D240520NOK123,45", ":62F:D240520NOK0,42", ":64:D240520NOK0,42"}, aLines.Where(Function(l) l.StartsWith(":60F:") Or l.StartsWith(":62F:") Or l.StartsWith(":64:")))
    End Sub

    ' Wachovia 820: one payment in a file whose sequence stands at 0. The ISA keeps its fixed layout
    ' (receiver id 15 wide, control number 2 as nine digits, repeated in IEA), and GE counts the one
    ' transaction set.
    <Fact>
    Public Sub Wachovia820_EnvelopeHasItsFixedWidthsAndCounts()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "wachovia_" & Guid.NewGuid().ToString("N") & ".txt")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_Profile = New valdeNia.Profile
        oFile.VB_Profile.FileSetups.Add()
        oFile.VB_Profile.AdditionalNo = "123456789"
        oFile.Batches = New valdeNia.Batches
        Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
        oPayment.VB_FilenameOut_ID = 1
        oPayment.I_Name = "Payee"
        oPayment.E_Name = "Payer"
        oPayment.MON_InvoiceAmount = 12500

        valdeNia.WriteWachovia_820.WriteWachovia_820_Receivables(oFiles, False, sFile, 1, "", "", "", 0, 0)

        Dim aSegments() As String = IO.File.ReadAllText(sFile).Split("~"c)
        Dim aIsa() As String = aSegments(0).Split("|"c)
        Assert.Equal("02600005610".PadRight(15), aIsa(6))
        Assert.Equal("000000002", aIsa(13))
        Assert.Contains("GE|1|1|", aSegments)
        Assert.Contains("IEA|1|000000002|", aSegments)
    End Sub

    ' SI export for client DIV, the semicolon file: a file of two batches of a matched payment
    ' each, customers 1001 and 1002, gives a line for each of them, the first batch's too.
    <Fact>
    Public Sub SIInvoiceForDiv_WritesThePaymentsOfEveryBatch()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "si_" & Guid.NewGuid().ToString("N") & ".xml")
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_Profile = New valdeNia.Profile
        oFile.VB_Profile.FileSetups.Add()
        oFile.Batches = New valdeNia.Batches
        For Each sCustomer As String In {"1001", "1002"}
            Dim oPayment As valdeNia.Payment = oFile.Batches.Add().Payments.Add()
            oPayment.VB_FilenameOut_ID = 1
            oPayment.VB_ClientNo = "DIV"
            Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
            oInvoice.MATCH_Matched = True
            oInvoice.MATCH_Final = True
            oInvoice.CustomerNo = sCustomer
        Next

        valdeNia.WriteXMLFile.WriteSI_Invoice(oFiles, False, 1, sFile, "", "DIV")

        Assert.Equal({"1001", "1002"}, IO.File.ReadAllLines(sFile).Skip(1).Select(Function(l) l.Split(";"c)(1)))
    End Sub

    ' RENLENEX SG GIRO: a salary and a supplier payment from the same account on the same date are
    ' grouped apart by pay type, so each starts its own batch with its own type ("30" salary, "10"
    ' other).
    <Fact>
    Public Sub RenlenexSgGiro_SalaryAndSupplierPayment_EachGetsItsOwnBatch()
        Dim oPayment As valdeNia.Payment = Nothing
        Dim oFiles As valdeNia.BabelFiles = OnePaymentFiles(oPayment)
        Dim oSecond As valdeNia.Payment = oFiles.Item(1).Batches.Item(1).Payments.Add()
        For Each p As valdeNia.Payment In {oPayment, oSecond}
            p.VB_FilenameOut_ID = 1
            p.I_Account = "12345678901"
            p.DATE_Payment = "20260105"
            p.BANK_CountryCode = "SG"
            p.MON_InvoiceAmount = 10000
            p.Invoices.Add().MON_InvoiceAmount = 10000
        Next
        oPayment.PayType = "S"
        oSecond.PayType = "D"
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "renlenex_" & Guid.NewGuid().ToString("N") & ".txt")

        valdeNia.Write_RENLENEX.WriteRENLENEX_SG_Giro(oFiles, False, sFile, 1, "", "", "", "")

        Assert.Equal({"30", "10"}, IO.File.ReadAllLines(sFile).Where(Function(l) l.StartsWith("30") Or l.StartsWith("10")).Select(Function(l) l.Substring(0, 2)))
    End Sub

    ' The receiver's address line that the writers read the postcode and city from, with a country
    ' prefix and a five-digit postcode written right before the city: the postcode keeps its five
    ' digits and the city none of them.
    <Fact>
    Public Sub ZipAndCity_AfterACountryPrefix_KeepTheFifthDigitInTheZip()
        Dim oPayment As New valdeNia.Payment
        oPayment.E_Adr1 = "SE-12345Stockholm"

        Assert.True(valdeNia.bb_utils.RetrieveZipAndCityFromTheAddress(oPayment, False))
        Assert.Equal("12345", oPayment.E_Zip)
        Assert.Equal("Stockholm", oPayment.E_City)
    End Sub

    ' Gardavex XML: a negative posting on account is an invalid posting; the export stops and says so.
    <Fact>
    Public Sub GardavexXML_NegativePostingOnAccount_StopsTheExport()
        Dim oPayment As valdeNia.Payment = Nothing
        Dim oFiles As valdeNia.BabelFiles = OnePaymentFiles(oPayment)
        oPayment.VB_ProfileInUse = False
        oPayment.MON_InvoiceAmount = 10000
        For Each nAmount As Double In {15000, -5000}
            Dim oInvoice As valdeNia.Invoice = oPayment.Invoices.Add()
            oInvoice.MATCH_Final = True
            oInvoice.MATCH_Matched = True
            oInvoice.MATCH_MatchType = If(nAmount < 0, valdeNia.BabelFiles.MatchType.MatchedOnCustomer, valdeNia.BabelFiles.MatchType.MatchedOnInvoice)
            oInvoice.CustomerNo = "1001"
            oInvoice.MON_InvoiceAmount = nAmount
        Next
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "gardavex_" & Guid.NewGuid().ToString("N") & ".xml")

        Assert.Contains("Negativ A-konto", Assert.ThrowsAny(Of Exception)(Function() valdeNia.WriteSpecificERP.WriteXML_Gardavex(oFiles, False, sFile, 1, "", "", "", "")).Message)
    End Sub

End Class
