Imports Xunit

''' <summary>
''' EDIFACT out: CEdi2Xml.Export, as the export dispatcher calls it for an EDIFACT format, writes a
''' PAYMUL for the bank through CAppAdmExport.CreateEDIFile; the file is read back segment by segment.
''' EDIFACT in: BabelFile.Import translates a bank's CREMUL, BANSTA or CONTRL through CEdi2Xml with
''' the mapping beside the program that its sender and version name, answers it with a CONTRL when
''' asked, and reads the batches and payments from the translation.
''' </summary>
Public Class EdifactTests

    ' Two payments of one batch from account 12345678903: 1000.00 and 2000.00 NOK.
    Private Shared Function NewPayments() As valdeNia.BabelFiles
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.VB_ProfileInUse = False
        oFile.CreateBatches()
        Dim oBatch As valdeNia.Batch = oFile.Batches.Add()
        For i As Integer = 1 To 2
            Dim oPayment As valdeNia.Payment = oBatch.Payments.Add()
            oPayment.I_Account = "12345678903"
            oPayment.E_Account = "9876543210" & i
            oPayment.E_Name = "Payee " & i
            oPayment.MON_InvoiceAmount = 100000 * i
            oPayment.MON_TransferredAmount = 100000 * i
            oPayment.MON_InvoiceCurrency = "NOK"
            oPayment.DATE_Payment = Format(Date.Today.AddDays(3), "yyyyMMdd")
            oPayment.REF_Own = "OWN" & i
            oPayment.Invoices.Add().MON_InvoiceAmount = 100000 * i
        Next
        Return oFiles
    End Function

    Private Shared Function NewEdi2Xml(ByVal sCompanyNo As String, ByVal sFile As String) As valdeNia.CEdi2Xml
        Dim oEdi2Xml As New valdeNia.CEdi2Xml
        oEdi2Xml.BabelFiles = NewPayments()
        oEdi2Xml.CompanyNo = sCompanyNo
        oEdi2Xml.OutputPath = sFile
        oEdi2Xml.BankByCode = valdeNia.BabelFiles.Bank.ZenmeTro
        oEdi2Xml.Format_Renamed = "PAYMUL"
        oEdi2Xml.EDIVersion = "D96A"
        Return oEdi2Xml
    End Function

    <Fact>
    Public Sub Export_WritesAPaymulThatReadsBackToThePayments_AndNeedsTheSender()
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "paymul_" & Guid.NewGuid.ToString("N") & ".edi")
        Assert.True(NewEdi2Xml("987654321", sFile).Export())

        ' The bank's lines are 80 characters wide; segments end with "'" after the UNA.
        Dim sText As String = IO.File.ReadAllText(sFile).Replace(vbCrLf, "")
        Assert.StartsWith("UNA:+,? '", sText)
        Dim aSegments As List(Of String) = sText.Substring(9).Split("'"c).Where(Function(s) s <> "").ToList()
        Dim aUNB() As String = aSegments(0).Split("+"c)
        Assert.Equal({"UNB", "UNOC:3", "987654321", "00810506482"}, aUNB.Take(4))
        Assert.Equal("UNH+1+PAYMUL:D:96A:UN", aSegments(1))
        Assert.Equal({"MOA+9:1000,00", "MOA+9:2000,00"}, aSegments.Where(Function(s) s.StartsWith("MOA+9:")))
        Assert.Equal({"FII+BF+98765432101", "FII+BF+98765432102"}, aSegments.Where(Function(s) s.StartsWith("FII+BF+")))
        Assert.Contains("CNT+LI:2", aSegments)
        ' UNT counts the message's segments, UNH and UNT included; UNZ closes with UNB's reference.
        Dim iUNT As Integer = aSegments.FindIndex(Function(s) s.StartsWith("UNT+"))
        Assert.Equal("UNT+" & iUNT & "+1", aSegments(iUNT))
        Assert.Equal("UNZ+1+" & aUNB(5), aSegments.Last())

        ' Without the sender's id the interchange can't be addressed: the export stops.
        Dim sNoSender As String = IO.Path.Combine(IO.Path.GetTempPath(), "paymul_" & Guid.NewGuid.ToString("N") & ".edi")
        Assert.Contains("15121", Assert.ThrowsAny(Of Exception)(Function() NewEdi2Xml("", sNoSender).Export()).Message)
        Assert.DoesNotContain("UNH", IO.File.ReadAllText(sNoSender))
    End Sub

    ' A file of the bank's messages, imported as the program imports a file of the given format; the
    ' CONTRL answer's file name is a Windows path, as the setup keeps it.
    Private Shared Function Import(ByVal eFormat As valdeNia.BabelFiles.FileType, ByVal sText As String, Optional ByVal sContrlFile As String = "") As valdeNia.BabelFiles
        Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "edi_" & Guid.NewGuid.ToString("N") & ".edi")
        IO.File.WriteAllText(sFile, sText)
        Dim oFiles As New valdeNia.BabelFiles
        Dim oFile As valdeNia.BabelFile = oFiles.Add()
        oFile.ImportFormat = eFormat
        oFile.FilenameIn = sFile
        If sContrlFile <> "" Then oFile.EDI_FilenameCONTRLMessage = sContrlFile.Replace("/", "\")
        oFile.Import()
        Return oFiles
    End Function

    Private Shared Function Segments(ByVal sFile As String) As List(Of String)
        Return IO.File.ReadAllText(sFile).Substring(9).Replace(vbCrLf, "").Split("'"c).Where(Function(s) s <> "").ToList()
    End Function

    ' A CREMUL of the bank 00810506482 to company 987654321, laid out as the program's CREMUL writer
    ' lays it out: one LIN (KID payments to account 12345678903), two payments, the first with a KID.
    Private Const CREMUL As String = "UNA:+,? '" & vbCrLf &
        "UNB+UNOC:3+00810506482+987654321+240315:1200+CR0001++CREMUL'UNH+1+CREMUL:D:96A:UN'BGM+455+CR0001'DTM+137:20240315:102'" & vbCrLf &
        "LIN+1'DTM+209:20240315:102'BUS++DO++230:25:124'MOA+60:3750,50'RFF+ACK:ARK001'FII+BF+12345678903'" & vbCrLf &
        "SEQ++1'DTM+193:20240314:102'FII+OR+98765432101'RFF+ACK:BANK0001'RFF+ACD:ARC0001'MOA+119:1250,00'" &
        "NAD+PL+++Kari Nordmann+Bakken 2+Oslo++0150+NO'PRC+8'DOC+999+1234567890128'MOA+12:1250,00'GIS+37'" & vbCrLf &
        "SEQ++2'DTM+193:20240314:102'FII+OR+98765432102'RFF+ACK:BANK0002'MOA+119:2500,50'NAD+PL++Ola Hansen:Storgata 1'" &
        "INP+BF+2:SI'FTX+AAG+++Invoice 2024-17'" & vbCrLf &
        "CNT+LI:1'UNT+30+1'UNZ+1+CR0001'"

    <Fact>
    Public Sub Import_ReadsACremulsPaymentsAndAnswersWithAContrl_AndRejectsAWrongSegmentCount()
        Dim sContrl As String = IO.Path.Combine(IO.Path.GetTempPath(), "contrl_" & Guid.NewGuid.ToString("N") & ".edi")
        Dim oFile As valdeNia.BabelFile = Import(valdeNia.BabelFiles.FileType.CREMUL, CREMUL, sContrl)(1)

        Assert.Equal("00810506482", oFile.IDENT_Sender)
        Dim oBatch As valdeNia.Batch = oFile.Batches.Cast(Of valdeNia.Batch).Single()
        Assert.Equal("ARK001", oBatch.REF_Bank)
        Dim aPayments As List(Of valdeNia.Payment) = oBatch.Payments.Cast(Of valdeNia.Payment).ToList()
        Assert.Equal({"12345678903", "12345678903"}, aPayments.Select(Function(p) p.I_Account))
        Assert.Equal({"98765432101", "98765432102"}, aPayments.Select(Function(p) p.E_Account))
        Assert.Equal({"Kari Nordmann", "Ola Hansen"}, aPayments.Select(Function(p) p.E_Name))
        Assert.Equal({"Bakken 2", "Storgata 1"}, aPayments.Select(Function(p) p.E_Adr1))
        Assert.Equal({125000.0, 250050.0}, aPayments.Select(Function(p) p.MON_InvoiceAmount))
        Assert.Equal({"BANK0001", "BANK0002"}, aPayments.Select(Function(p) p.REF_Bank1))
        Assert.Equal("ARC0001", aPayments(0).REF_Bank2)
        Assert.Equal("510", aPayments(0).PayCode)
        Assert.Equal("1234567890128", aPayments(0).Invoices(1).Unique_Id)
        Assert.Equal(125000.0, aPayments(0).Invoices(1).MON_InvoiceAmount)
        Assert.Equal("Invoice 2024-17", aPayments(1).Invoices(1).Freetexts(1).Text)

        ' The CONTRL goes back from the company to the bank and accepts the interchange and its message.
        Dim aContrl As List(Of String) = Segments(sContrl)
        Assert.Equal({"UNB", "UNOC:3", "987654321", "00810506482"}, aContrl(0).Split("+"c).Take(4))
        Assert.Equal({"UCI+CR0001+00810506482+987654321+7", "UCM+1+CREMUL:D:96A:UN+7"}, aContrl.Skip(2).Take(2))

        ' A message whose UNT counts one segment too few is refused, and the CONTRL rejects it.
        Assert.Contains("15044", Assert.ThrowsAny(Of Exception)(Function() Import(valdeNia.BabelFiles.FileType.CREMUL, CREMUL.Replace("UNT+30", "UNT+29"), sContrl)).Message)
        Assert.Equal({"UCI+CR0001+00810506482+987654321+4+18", "UCM+1+CREMUL:D:96A:UN+4"}, Segments(sContrl).Skip(2).Take(2))
    End Sub

    <Fact>
    Public Sub Export_AnswersAnImportedCremulWithABansta()
        Dim oEdi2Xml As New valdeNia.CEdi2Xml
        oEdi2Xml.BabelFiles = Import(valdeNia.BabelFiles.FileType.CREMUL, CREMUL)
        oEdi2Xml.CompanyNo = "987654321"
        oEdi2Xml.OutputPath = IO.Path.Combine(IO.Path.GetTempPath(), "bansta_" & Guid.NewGuid.ToString("N") & ".edi")
        oEdi2Xml.BankByCode = valdeNia.BabelFiles.Bank.ZenmeTro
        oEdi2Xml.Format_Renamed = "BANSTA"
        Assert.True(oEdi2Xml.Export())

        ' The interchange takes the date and reference of the CREMUL's UNB; one LIN per payment.
        Dim aSegments As List(Of String) = Segments(oEdi2Xml.OutputPath)
        Assert.Equal("UNB+UNOC:3+00810506482+987654321+240315:1200+CR0001", aSegments(0))
        Assert.Equal({"RFF+DM:BANK0001", "RFF+DM:BANK0002"}, aSegments.Where(Function(s) s.StartsWith("RFF+DM:")))
        Assert.Equal({"GIS+1", "GIS+1"}, aSegments.Where(Function(s) s.StartsWith("GIS+")))
        Assert.Contains("CNT+LI:2", aSegments)
        Dim iUNT As Integer = aSegments.FindIndex(Function(s) s.StartsWith("UNT+"))
        Assert.Equal("UNT+" & iUNT & "+1", aSegments(iUNT))
        Assert.Equal("UNZ+1+CR0001", aSegments.Last())
    End Sub

    ' The CREMUL passed on to Nets keeps the imported interchange's own UNB as its only header.
    <Fact>
    Public Sub Export_PassesAnImportedCremulToNetsUnderItsOwnUNBOnly()
        Dim oEdi2Xml As New valdeNia.CEdi2Xml
        oEdi2Xml.BabelFiles = Import(valdeNia.BabelFiles.FileType.CREMUL, CREMUL)
        oEdi2Xml.BabelFiles(1).VB_FilenameInNo = 1     ' the setup's first input file, which Export picks
        oEdi2Xml.CompanyNo = "987654321"
        oEdi2Xml.OutputPath = IO.Path.Combine(IO.Path.GetTempPath(), "cremul_" & Guid.NewGuid.ToString("N") & ".edi")
        oEdi2Xml.BankByCode = valdeNia.BabelFiles.Bank.BBS
        oEdi2Xml.Format_Renamed = "CREMUL"
        Assert.True(oEdi2Xml.Export())

        Dim aSegments As List(Of String) = Segments(oEdi2Xml.OutputPath)
        Assert.Equal({"UNB+UNOC:3+00810506482+987654321+240315:1200+CR0001++CREMUL"}, aSegments.Where(Function(s) s.StartsWith("UNB+")))
        Assert.Equal("UNH+1+CREMUL:D:96A:UN", aSegments(1))
    End Sub

    ' A CREMUL of one client's payments, from a batch whose last payment is another client's.
    <Fact>
    Public Sub Export_WritesTheCremulOfOneClientFromABatchItSharesWithAnother()
        Dim oEdi2Xml As New valdeNia.CEdi2Xml
        oEdi2Xml.BabelFiles = Import(valdeNia.BabelFiles.FileType.CREMUL, CREMUL)
        oEdi2Xml.BabelFiles(1).Batches(1).Payments(1).VB_ClientNo = "1"
        oEdi2Xml.BabelFiles(1).Batches(1).Payments(2).VB_ClientNo = "2"
        oEdi2Xml.ClientNo = "1"
        oEdi2Xml.CompanyNo = "987654321"
        oEdi2Xml.OutputPath = IO.Path.Combine(IO.Path.GetTempPath(), "cremul_" & Guid.NewGuid.ToString("N") & ".edi")
        oEdi2Xml.BankByCode = valdeNia.BabelFiles.Bank.ZenmeTro
        oEdi2Xml.Format_Renamed = "CREMUL"
        Assert.True(oEdi2Xml.Export())

        Dim aSegments As List(Of String) = Segments(oEdi2Xml.OutputPath)
        Assert.Equal({"LIN+1"}, aSegments.Where(Function(s) s.StartsWith("LIN+")))
        Assert.Equal({"SEQ++1"}, aSegments.Where(Function(s) s.StartsWith("SEQ+")))
        Assert.Equal({"FII+OR+98765432101"}, aSegments.Where(Function(s) s.StartsWith("FII+OR+")))
    End Sub

    <Fact>
    Public Sub Import_ReadsABanstasStatusOfEachPayment()
        Dim oFile As valdeNia.BabelFile = Import(valdeNia.BabelFiles.FileType.BANSTA,
            "UNA:+,? '" & vbCrLf & "UNB+UNOC:3+DNBANOKK+987654321+240316:0800+BS0001++BANSTA'" & vbCrLf &
            "UNH+1+BANSTA:D:96A:UN:INPS05'BGM+77+BS0001'DTM+137:20240316:102'" & vbCrLf &
            "LIN+1'RFF+DM:BANK0001'RFF+CR:CUST0001'RFF+AGN:OWN1'SEQ++1'GIS+1'FTX+AAO+++Accepted'" & vbCrLf &
            "LIN+2'RFF+DM:BANK0002'RFF+AGN:OWN2'SEQ++1'GIS+E23'FTX+AAO+++Account closed'" & vbCrLf &
            "CNT+LI:2'UNT+18+1'UNZ+1+BS0001'")(1)

        Assert.Equal("BS0001", oFile.EDI_MessageNo)
        Dim aPayments As List(Of valdeNia.Payment) = oFile.Batches.Cast(Of valdeNia.Batch).SelectMany(Function(b) b.Payments.Cast(Of valdeNia.Payment)).ToList()
        Assert.Equal({"OWN1", "OWN2"}, aPayments.Select(Function(p) p.REF_Own))
        Assert.Equal({"BANK0001", "BANK0002"}, aPayments.Select(Function(p) p.REF_Bank1))
        Assert.Equal("CUST0001", aPayments(0).REF_Bank2)
        Assert.Equal({"1", "E23"}, aPayments.Select(Function(p) p.StatusCode))
        Assert.Equal("Account closed", aPayments(1).StatusText.Trim())
    End Sub

    <Fact>
    Public Sub Import_ReadsAContrlsAnswerToAnInterchange()
        Dim oFile As valdeNia.BabelFile = Import(valdeNia.BabelFiles.FileType.CONTRL,
            "UNA:+,? '" & vbCrLf & "UNB+UNOC:3+DNBANOKK+987654321+240316:0805+CT0001++CONTRL'" & vbCrLf &
            "UNH+1+CONTRL:D:3:UN'UCI+PM0001+987654321+00810506482+7'UCM+1+PAYMUL:D:96A:UN+4+18'UNT+4+1'UNZ+1+CT0001'")(1)

        ' The interchange PM0001 is accepted (7); its message 1 is rejected with error 18.
        Assert.Equal("PM0001", oFile.EDI_MessageNo)
        Assert.Equal("7", oFile.StatusCode)
        Dim oBatch As valdeNia.Batch = oFile.Batches.Cast(Of valdeNia.Batch).Single()
        Assert.Equal("1", oBatch.REF_Own)
        Assert.Equal("18", oBatch.StatusCode)
    End Sub

    ' A DTM without its format code: the date is read as it stands.
    <Fact>
    Public Sub Import_ReadsADateWithoutItsFormatCode()
        Dim oFile As valdeNia.BabelFile = Import(valdeNia.BabelFiles.FileType.CREMUL, CREMUL.Replace("DTM+209:20240315:102", "DTM+209:20240315"))(1)
        Dim oBatch As valdeNia.Batch = oFile.Batches.Cast(Of valdeNia.Batch).Single()
        Assert.Equal({"20240315", "20240315"}, oBatch.Payments.Cast(Of valdeNia.Payment).Select(Function(p) p.DATE_Value))
    End Sub

End Class
