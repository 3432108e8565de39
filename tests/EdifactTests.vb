Imports Xunit

''' <summary>
''' EDIFACT out: CEdi2Xml.Export, as the export dispatcher calls it for an EDIFACT format, writes a
''' PAYMUL for the bank through CAppAdmExport.CreateEDIFile; the file is read back segment by segment.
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

End Class
