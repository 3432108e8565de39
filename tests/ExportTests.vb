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

End Class
