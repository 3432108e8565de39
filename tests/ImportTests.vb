Imports Xunit

''' <summary>
''' Import of a bank file as the program does it (Start.ImportBabel): a BabelFile of the format the
''' file setup names, read by its file, batch and payment readers.
''' </summary>
Public Class ImportTests

    ' An OCR giro file from the bank: one assignment to account 12345678903 with two KID payments,
    ' 125,00 (KID 1001) and 300,50 (KID 20029) paid 20.05.2024.
    Private Shared Function NewOcrFile() As String
        Dim aLines As New List(Of String)
        Dim Add = Sub(sRecord As String) aLines.Add(sRecord.PadRight(80, "0"c))
        Add("NY000010" & "00008080" & "0000017" & "00012345")
        Add("NY090020" & "000000001" & "0000001" & "12345678903")
        Dim n As Integer = 1
        For Each p In {({"12500", "1001"}), ({"30050", "20029"})}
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

    <Fact>
    Public Sub OcrFileIsReadAsOcrDownToItsPayments()
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_Profile = New valdeNia.Profile
        oFile.ImportFormat = valdeNia.BabelFiles.FileType.OCR
        oFile.FilenameIn = NewOcrFile()
        oFile.VB_FileSetupID = -1
        oFile.VB_ProfileInUse = False
        oFile.Import()

        Dim oBatch As valdeNia.Batch = oFile.Batches(1)
        Assert.Equal("12345678903", oBatch.Payments(1).I_Account)
        Assert.Equal({12500.0, 30050.0}, oBatch.Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.MON_InvoiceAmount))
        Assert.Equal({"1001", "20029"}, oBatch.Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.Invoices(1).Unique_Id))
        Assert.Equal(valdeNia.BabelFiles.FileType.OCR, oBatch.Payments(2).ImportFormat)
    End Sub

    ' A pain.002 status report from the bank: the payment instruction PMT1 is accepted (PmtInfSts
    ' ACCP) and its one payment E2E1 carries no status of its own, so it takes the accepted one.
    <Fact>
    Public Sub Pain002PaymentWithoutOwnStatusTakesItsAcceptedBatchStatus()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.Pain002, "<?xml version=""1.0"" encoding=""UTF-8""?>" &
            "<Document xmlns=""urn:iso:std:iso:20022:tech:xsd:pain.002.001.03""><CstmrPmtStsRpt>" &
            "<GrpHdr><MsgId>STS1</MsgId><CreDtTm>2024-05-20T10:00:00</CreDtTm></GrpHdr>" &
            "<OrgnlGrpInfAndSts><OrgnlMsgId>PAY1</OrgnlMsgId><OrgnlMsgNmId>pain.001.001.03</OrgnlMsgNmId></OrgnlGrpInfAndSts>" &
            "<OrgnlPmtInfAndSts><OrgnlPmtInfId>PMT1</OrgnlPmtInfId><PmtInfSts>ACCP</PmtInfSts>" &
            "<TxInfAndSts><OrgnlEndToEndId>E2E1</OrgnlEndToEndId></TxInfAndSts></OrgnlPmtInfAndSts>" &
            "</CstmrPmtStsRpt></Document>")

        Dim oPayment As valdeNia.Payment = oFile.Batches(1).Payments(1)
        Assert.Equal("E2E1", oPayment.REF_EndToEnd)
        Assert.Equal("01", oPayment.StatusCode)
    End Sub

    ' Imports the lines as a file of the format, without a profile, and fails if the import hangs.
    Private Shared Function ImportLines(ByVal iFormat As valdeNia.BabelFiles.FileType, ByVal ParamArray aLines() As String) As valdeNia.BabelFile
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "in" & Guid.NewGuid.ToString("N") & ".txt")
        IO.File.WriteAllLines(sFile, aLines)
        Dim oFile As valdeNia.BabelFile = New valdeNia.BabelFiles().Add()
        oFile.VB_Profile = New valdeNia.Profile
        oFile.ImportFormat = iFormat
        oFile.FilenameIn = sFile
        oFile.VB_FileSetupID = -1
        oFile.VB_ProfileInUse = False
        Assert.True(Threading.Tasks.Task.Run(Sub() oFile.Import()).Wait(TimeSpan.FromSeconds(30)), "The import did not finish")
        Return oFile
    End Function

    ' A Girodirekt file of two orders (MH00, a PI00 payment, MT00), the first from account
    ' 5555555555 paying 125,50, the second from 6666666666 paying 300,00.
    <Fact>
    Public Sub GirodirektFileWithTwoOrdersReadsBoth()
        Dim aLines As New List(Of String)
        For Each p In {({"5555555555", "0000000012550"}), ({"6666666666", "0000000030000"})}
            aLines.Add(("MH00" & Space(8) & "1234567890" & Space(12) & p(0) & "SEK").PadRight(80))
            aLines.Add(("PI0001" & "123456789012345678" & "20240520" & p(1)).PadRight(80))
            aLines.Add(("MT00" & Space(25) & "0000001" & "00" & p(1) & "00000001" & "000001").PadRight(80))
        Next
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.GiroDirekt_Plusgiro, aLines.ToArray())

        Assert.Equal({12550.0, 30000.0}, oFile.Batches.Cast(Of valdeNia.Batch).Select(Function(b) b.MON_InvoiceAmount))
        Assert.Equal("6666666666", oFile.Batches(2).Payments(1).I_Account)
    End Sub

    ' An ISABEL (APS130) file of two batches, each a header (0), one payment (1, its records 01 and
    ' 07) and the batch's trailer (9): 125,00 and 300,00.
    <Fact>
    Public Sub IsabelFileReadsEveryBatchAndAddsUpTheirTrailers()
        Dim aLines As New List(Of String)
        For Each p In {({"KID1", "000000000012500"}), ({"KID2", "000000000030000"})}
            aLines.Add(("0" & Space(44) & "SENDER12345").PadRight(125))
            aLines.Add(("1    01" & "200524" & p(0).PadRight(16) & "EUR" & "  " & p(1) & Space(10) & "BE1234567890").PadRight(125))
            aLines.Add("1    07".PadRight(125))
            aLines.Add(("9" & "000003" & "000001" & p(1)).PadRight(125))
        Next
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.ISABEL_APS130_Foreign, aLines.ToArray())

        Assert.Equal({12500.0, 30000.0}, oFile.Batches.Cast(Of valdeNia.Batch).Select(Function(b) b.MON_InvoiceAmount))
        Assert.Equal(42500.0, oFile.MON_InvoiceAmount)
        Assert.Equal(2.0, oFile.No_Of_Transactions)
    End Sub

    ' A reconciliation file (Avprickning) of two sections, each an 11 record for its account, one
    ' payment (26 and 01) of 125,00 and 300,00, and the section's closing 29 record.
    <Fact>
    Public Sub AvprickningFileWithTwoSectionsReadsBoth()
        Dim aLines As New List(Of String)
        For Each p In {({"0012345678", "000000012500"}), ({"0087654321", "000000030000"})}
            aLines.Add(("11" & p(0) & "240520" & "LEVER").PadRight(59) & "SEK")
            aLines.Add("26" & "0000099999" & "Ola Hansen")
            aLines.Add("01" & p(0) & "0000099999" & "240520" & "Faktura".PadRight(25) & p(1))
            aLines.Add("29" & p(0) & "00000001" & p(1))
        Next
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.Avprickning, aLines.ToArray())

        Assert.Equal({"12345678", "87654321"}, oFile.Batches.Cast(Of valdeNia.Batch).Select(Function(b) b.Payments(1).I_Account))
        Assert.Equal({12500.0, 30000.0}, oFile.Batches.Cast(Of valdeNia.Batch).Select(Function(b) b.Payments(1).MON_InvoiceAmount))
    End Sub

    ' A camt.054 of debits whose notification names no account of its own ("Debitoppdrag"): the
    ' account is the debtor account of its entry, given as an IBAN.
    <Fact>
    Public Sub Camt054WithoutAccountTakesTheDebtorsIban()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.Camt054, "<?xml version=""1.0"" encoding=""UTF-8""?>" &
            "<Document xmlns=""urn:iso:std:iso:20022:tech:xsd:camt.054.001.02""><BkToCstmrDbtCdtNtfctn>" &
            "<GrpHdr><MsgId>NTF1</MsgId><CreDtTm>2024-05-20T10:00:00</CreDtTm></GrpHdr>" &
            "<Ntfctn><Id>N1</Id><CreDtTm>2024-05-20T10:00:00</CreDtTm><Ntry><Amt Ccy=""NOK"">125.00</Amt><CdtDbtInd>DBIT</CdtDbtInd>" &
            "<NtryDtls><TxDtls><Amt Ccy=""NOK"">125.00</Amt><CdtDbtInd>DBIT</CdtDbtInd>" &
            "<RltdPties><DbtrAcct><Id><IBAN>NO9386011117947</IBAN></Id></DbtrAcct></RltdPties></TxDtls></NtryDtls></Ntry></Ntfctn>" &
            "</BkToCstmrDbtCdtNtfctn></Document>")

        Assert.Equal("NO9386011117947", oFile.Batches(1).Payments(1).I_Account)
    End Sub

    ' An RTV file whose payment ends with both end records, 3 and then 8 (the double entry of
    ' RTV), followed by the file's 9 record: one payment of 125,00 to 12345678901.
    <Fact>
    Public Sub RtvPaymentWithBothEndRecordsIsRead()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.RTV,
            "0 20240520",
            "10301      150524   " & "Kommune".PadRight(40),
            "2        12345678901" & "Ola Nordmann".PadRight(30) & "000012500",
            "3000001" & "0000012500",
            "8" & New String(" "c, 19) & "0000001",
            "9" & New String(" "c, 19) & "0000004")

        Dim oPayment As valdeNia.Payment = oFile.Batches(1).Payments(1)
        Assert.Equal(12500.0, oPayment.MON_InvoiceAmount)
        Assert.Equal("12345678901", oPayment.Invoices(1).Unique_Id)
    End Sub

    ' A bank's incoming-payment file (account record 21, balance 23, payments 25 with their text
    ' 26) whose last line is a payment of 300,00 with no closing record after it.
    <Fact>
    Public Sub MiderelFileEndingWithAPaymentKeepsThatPayment()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.Miderel_Innbet_Ktoinf_utl,
            "21" & "12345678903".PadRight(35) & "NOK",
            "23" & "240520" & "1234567890" & "00000000000000000",
            "25" & "240520" & "240520" & "0100" & "00000000000012500" & "REF1".PadRight(16),
            "26" & "  " & "Faktura 1001".PadRight(65),
            "25" & "240520" & "240520" & "0100" & "00000000000030000" & "REF2".PadRight(16))

        Assert.Equal({12500.0, 30000.0}, oFile.Batches(1).Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.MON_InvoiceAmount))
    End Sub

    ' A Total-IN file from the bank: one payment of 125,00 whose reference is followed by a message
    ' record (40) and the payment amounts record (70). The import reads past the 70 record to the
    ' end of the file.
    <Fact>
    Public Sub TotalInAmountsRecordAfterAMessageIsReadPast()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.Total_IN, {"00" & "RECEIVER0001" & "20240520" & "00000000000001",
            "10" & "50501055".PadRight(36) & "SEK" & "20240520",
            "20" & "INV4711".PadRight(35) & "000000000012500",
            "40" & "Thanks for the delivery",
            "70" & "000000000000001".PadRight(36) & "000000000012500" & "SEK" & "000000010000",
            "90" & "00000001", "99"})

        Dim oPayment As valdeNia.Payment = oFile.Batches(1).Payments(1)
        Assert.Equal(12500.0, oPayment.MON_InvoiceAmount)
        Assert.Equal("Thanks for the delivery", oPayment.Invoices(1).Freetexts(1).Text)
    End Sub

    ' A First Union ACH file: one batch with one credit of 123,45 whose addenda record follows it.
    <Fact>
    Public Sub AchEntryWithAddendaIsReadAsOnePaymentWithOneInvoice()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.First_Union_ACH, {"101 12345678912345678902405201200A094", "5200PELNOVIK TEST" & Space(23) & "1234567890PPDPAYMENTS  240520240520   1123456780000001",
            "62212345678098765432101      0000012345CUST0001       JOHN DOE" & Space(16) & "1123456780000001", "705" & Space(80) & "00010000001",
            "820000000200123456780000000000000000000123451234567890" & Space(25) & "123456780000001", "9000001000001000000020012345678000000000000000000012345"}.Select(Function(s) s.PadRight(94)).ToArray())

        Dim oPayment As valdeNia.Payment = oFile.Batches(1).Payments(1)
        Assert.Equal(1, oPayment.Invoices.Count)
        Assert.Equal(12345.0, oPayment.MON_InvoiceAmount)
    End Sub

    ' A Sage bulk Bacs file of a salary (S) line and a deposit (B) line, both quoted: the deposit of
    ' 250.00 goes to account 33334444 at sort code 65-43-21.
    <Fact>
    Public Sub SageQuotedDepositLineIsReadWithItsQuotedColumns()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.Sage_UK_Bacs,
            """S"",""Ola Salary"",""12-34-56"",""11112222"",""100.00"",""Salary May"",""99998888"","""",""20240520""",
            """B"",""Deposit Ltd"",""65-43-21"",""33334444"",""250.00"",""Inv 17""")

        Dim oPayment As valdeNia.Payment = oFile.Batches(1).Payments(2)
        Assert.Equal("33334444", oPayment.E_Account)
        Assert.Equal("654321", oPayment.BANK_BranchNo)
        Assert.Equal(25000.0, oPayment.MON_InvoiceAmount)
    End Sub

    ' An MT940 statement with one credit of 125,00 whose structured :86: (subfields 00, 10, 20, 30,
    ' 31 and 32) runs over several lines, so the subfield codes follow the "#" that joins them.
    <Fact>
    Public Sub Mt940StructuredTextOverSeveralLinesIsRead()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.MT940_E_Valvoro,
            "{1:F01TESTNOKKAXXX0000000000}{2:O9401200240520TESTNOKKAXXX00000000002405201200N}{4:",
            ":20:STMT1", ":25:12345678903", ":28C:1/1", ":60F:C240520NOK1000,00",
            ":61:2405200520C125,00NTRFREF1//BANKREF1",
            ":86:166 00GUTSCHRIFT", "10999", "20Invoice 4711", "30DNBANOKK", "3112345678901", "32Hans Meier",
            ":62F:C240520NOK1125,00", "-}")

        Dim oPayment As valdeNia.Payment = oFile.Batches(1).Payments(1)
        Assert.Equal(12500.0, oPayment.MON_InvoiceAmount)
        Assert.Equal("Hans Meier", oPayment.E_Name)
    End Sub

    ' A Bank of America UK file: one payment of 1250.50 GBP whose remittance is two P70 lines. The
    ' payment has one invoice of the payment's amount, which carries both lines.
    <Fact>
    Public Sub BankOfAmericaUkPaymentWithTwoFreetextLinesHasOneInvoice()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.BankOfAmerica_UK,
            "SIGNON".PadRight(9) & "SENDER0001" & "20240520" & Space(6) & "FILE0001",
            "CRF".PadRight(19) & "12345678",
            "P20".PadRight(39) & "20240520" & "000000000001250.50" & "GBP",
            "P70" & Space(3) & "Invoice 4711", "P70" & Space(3) & "Invoice 4712", "P80")

        Dim oPayment As valdeNia.Payment = oFile.Batches(1).Payments(1)
        Assert.Equal({125050.0}, oPayment.Invoices.Cast(Of valdeNia.Invoice).Select(Function(i) i.MON_InvoiceAmount))
        Assert.Equal(2, oPayment.Invoices(1).Freetexts.Count)
    End Sub

    ' A SWIFT MT100 message: 125,50 GBP from Ola Nordmann (:50: and its three address lines), a free
    ' text (:70:) followed by the beneficiary's bank (:57A:) and the beneficiary (:59:) John Smith.
    <Fact>
    Public Sub Mt100FreeTextFollowedByTheBankTagIsReadPast()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.MT100,
            ":20:REF1", ":32A:240520GBP125,50",
            ":50:Ola Nordmann", "Storgata 1", "0150 Oslo", "Norway",
            ":70:Invoice 1001",
            ":57A:NWBKGB2L",
            ":59:/12345678", "John Smith")

        Dim oPayment As valdeNia.Payment = oFile.Batches(1).Payments(1)
        Assert.Equal(12550.0, oPayment.MON_InvoiceAmount)
        Assert.Equal("NWBKGB2L", oPayment.BANK_BranchNo)
        Assert.Equal("12345678", oPayment.E_Account)
    End Sub

    ' An OCR giro file for the ERP (no mapping workbook in the mapping folder): two payments, each
    ' its amount item 1 (NY091330) and item 2 (NY091331) records, of 125,00 (invoice 1001) and
    ' 300,50 (invoice 20029), booked with their sign turned.
    <Fact>
    Public Sub OcrBbsFileWithoutMappingWorkbookReadsEveryPayment()
        Dim aLines As New List(Of String)
        Dim Add = Sub(sRecord As String) aLines.Add(sRecord.PadRight(80, "0"c))
        Add("NY000010" & "00008080" & "0000017" & "00012345")
        Add("NY090020" & "000000001" & "0000001" & "12345678903")
        Dim n As Integer = 1
        For Each p In {({"12500", "00001001"}), ({"30050", "00020029"})}
            Add("NY091330" & n.ToString("0000000") & "200524" & "0100100001" & "0" & p(0).PadLeft(17, "0"c) & "0000000000" & "12345" & p(1))
            Add("NY091331" & n.ToString("0000000") & "0000000000" & "000000001" & "0000000" & "200524" & "99998888777")
            n += 1
        Next
        Add("NY090088" & "00000002" & "00000006" & "00000000000042550" & "200524" & "200524" & "200524")
        Add("NY000089" & "00000002" & "00000008" & "00000000000042550" & "200524")
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.ValrobexJDE_GoudaOCRBBS, aLines.ToArray())

        Dim oPayments = oFile.Batches(1).Payments.Cast(Of valdeNia.Payment).Take(2)
        Assert.Equal({-12500.0, -30050.0}, oPayments.Select(Function(p) p.MON_InvoiceAmount))
        Assert.Equal({"1001", "20029"}, oPayments.Select(Function(p) p.Invoices(1).InvoiceNo))
    End Sub

    ' A migration file (Garnoto Migrering): its header and two payments (P lines) with no invoice
    ' lines between them, to Ola Hansen and to Kari Nordmann.
    <Fact>
    Public Sub GarnotoMigreringPaymentFollowedByTheNextPaymentKeepsBoth()
        Dim PLine = Function(sId As String, sName As String)
                        Dim aFields(93) As String
                        For i As Integer = 0 To 93
                            aFields(i) = ""
                        Next
                        For Each i As Integer In {5, 7, 44, 46, 48, 50, 51, 52, 54, 55, 59, 61, 65}
                            aFields(i - 1) = "0"
                        Next
                        aFields(0) = "P"
                        aFields(1) = sId
                        aFields(3) = "20240520"
                        aFields(14) = sName
                        aFields(21) = "20240520"
                        Return String.Join(";", aFields)
                    End Function
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.Garnoto_Migrering,
            "H;Garnoto", PLine("1", "Ola Hansen"), PLine("2", "Kari Nordmann"))

        Assert.Equal({"Ola Hansen", "Kari Nordmann"}, oFile.Batches(1).Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.E_Name))
    End Sub

    ' A SEB Sisu customer file (D header, one payment of 125,00 under its 1 record, the 6 clearing
    ' sum) that ends with an empty line: the clearing sum is counted once. No licence file is
    ' where BabelLicense points, as the payment reader asks it for the integrator service.
    <Fact>
    Public Sub SebSisuFileEndingWithAnEmptyLineCountsItsClearingSumOnce()
        Environment.SetEnvironmentVariable("BabelLicense", IO.Path.Combine(IO.Path.GetTempPath(), "licence_" & Guid.NewGuid().ToString("N")))
        Try
            Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.SEB_Sisu,
                (("D" & "00012345678").PadRight(18) & "SESISUVERSION2").PadRight(80),
                ("1".PadRight(12) & "PAYER".PadRight(60) & "240520").PadRight(80),
                ("2".PadRight(8) & "SENDER").PadRight(80),
                (("5".PadRight(8) & "REF1").PadRight(54) & "SEK".PadRight(11) & "0000000012500").PadRight(80),
                (("6".PadRight(32) & "000000000001").PadRight(63) & "000000000012500").PadRight(80),
                "")

            Assert.Equal(12500.0, oFile.MON_InvoiceAmount)
            Assert.Equal(12500.0, oFile.Batches(1).Payments(1).MON_InvoiceAmount)
        Finally
            Environment.SetEnvironmentVariable("BabelLicense", Nothing)
        End Try
    End Sub

    ' An MT940 statement whose structured :86: on one line ends in a short subfield 31 (account
    ' 12345), the name in 32 and the closing 34: account and name are read, as after a longer 31.
    <Fact>
    Public Sub Mt940ShortSubfield31IsReadAsTheAccount()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.MT940_E_Valvoro,
            "{1:F01TESTNOKKAXXX0000000000}{2:O9401200240520TESTNOKKAXXX00000000002405201200N}{4:",
            ":20:STMT1", ":25:12345678903", ":28C:1/1", ":60F:C240520NOK1000,00",
            ":61:2405200520C125,00NTRFREF1//BANKREF1",
            ":86:166 00GUTSCHRIFT 10999 20Invoice 4711 30DNBANOKK 3112345 32Ann 34",
            ":62F:C240520NOK1125,00", "-}")

        Assert.Equal("12345", oFile.Batches(1).Payments(1).E_Account)
        Assert.Equal("Ann", oFile.Batches(1).Payments(1).E_Name)
    End Sub

    ' A Sage bulk Bacs file whose deposit amount 250.00 carries a trailing plus sign, as some files
    ' write a credit: the amount is read as positive.
    <Fact>
    Public Sub SageDepositWithTrailingPlusIsReadAsPositive()
        Dim oFile As valdeNia.BabelFile = ImportLines(valdeNia.BabelFiles.FileType.Sage_UK_Bacs,
            """S"",""Ola Salary"",""12-34-56"",""11112222"",""100.00"",""Salary May"",""99998888"","""",""20240520""",
            """B"",""Deposit Ltd"",""65-43-21"",""33334444"",""250.00+"",""Inv 17""")

        Assert.Equal(25000.0, oFile.Batches(1).Payments(2).MON_InvoiceAmount)
    End Sub

End Class
