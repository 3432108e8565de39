Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
<System.Runtime.InteropServices.ProgId("BabelExport_NET.BabelExport")>
Partial Public Class BabelExport

    ' Property variables:

    Dim sFILE_Name As String
    Dim sVB_I_Account As String
    Dim iVB_Format_ID As Short
    Dim sVB_REF_Own As String
    Dim bVB_MultiFiles As Boolean
    Dim oBabelFiles As BabelFiles
    ' Cargo replaces BabelFiles, but we will for th time being have both within this class
    Dim oBabelFileExport As BabelFile
    Dim iVB_FilenameInNo As Short
    Dim sVB_ClientNo, sVB_CompanyNo As String
    Dim sVB_AdditionalID As String
    Dim sVB_Branch As String
    Dim sVB_AccountIDAdd As String
    Dim bFILE_OverWrite As Boolean
    Dim bFILE_WarningIfExists As Boolean
    Dim sFILE_MessageIfExists As String
    Dim sVB_Version As String
    Dim sVersion As String
    Dim sFilenameImported As String
    Private eBank As BabelFiles.Bank
    Dim nSequenceNumberStart, nSequenceNumberEnd As Double
    Dim nNoOfTransactionsExported, nAmountExported As Double
    Private sSpecial As String

    Dim bERR_UseErrorObject As Boolean
    Dim lERR_Number As Integer
    Dim sERR_Message As String

    Dim sLicensePath As String
    Dim bLicensePathSetFromOutside As Boolean

    Dim iStartposTest, iLengthTest As Short
    Dim sTestValue As String
    Dim iLineLength As Short

    Dim iStartposNoofRecords As Short
    Dim iNoOfRecords As Short
    Dim iLengthNoofRecords As Short

    Dim iStartposNoofLinesInEndRecord As Short
    Dim iNoofLinesInEndRecord As Short
    Dim iLengthNoofLinesInEndRecord As Short

    Dim nTotalAmount As Double
    Dim iStartposTotalAmount As Short
    Dim iLengthTotalAmount As Short

    Dim bPostAgainstObservationAccount As Boolean

    Dim iExportFormat As BabelFiles.FileType
    Dim eTypeofRecords As BabelFiles.TypeofRecords

    Dim bAutoMatch As Boolean
    Dim bLog As Boolean  '29.09.2016
    Dim oBabelLog As vbLog.vbLogging  '29.09.2016

    Dim oExternalUpdateConnection As valdeNia.DAL  '20.11.2019
    Dim oExternalReadConnection As valdeNia.DAL '22.11.2019
    Dim bSilent As Boolean '16.04.2020

    Public WriteOnly Property ConnectionUpdateToExternalDatabase() As DAL
        Set(ByVal Value As DAL)
            ' RaiseInvalidObject is called when IsReference rejects the value, before the
            ' connection field is replaced.
            If Not IsReference(Value) Then RaiseInvalidObject()
            oExternalUpdateConnection = Value
        End Set
    End Property

    Public WriteOnly Property ConnectionReadToExternalDatabase() As DAL
        Set(ByVal Value As DAL)
            If Not IsReference(Value) Then RaiseInvalidObject()
            oExternalReadConnection = Value
        End Set
    End Property
    Public WriteOnly Property BabelLog() As vbLog.vbLogging
        Set(ByVal Value As vbLog.vbLogging)
            oBabelLog = Value
        End Set
    End Property
    Public Property LoggingActivated() As Boolean
        Get
            LoggingActivated = bLog
        End Get
        Set(ByVal Value As Boolean)
            bLog = Value
        End Set
    End Property

    Public Property Bank() As BabelFiles.Bank
        Get
            Bank = eBank
        End Get
        Set(ByVal Value As BabelFiles.Bank)
            eBank = Value
        End Set
    End Property

    Public Property BabelFiles() As BabelFiles
        Get
            BabelFiles = oBabelFiles
        End Get
        Set(ByVal Value As BabelFiles)
            oBabelFiles = Value
        End Set
    End Property

    Public WriteOnly Property BabelFile() As BabelFile
        Set(ByVal Value As BabelFile)
            oBabelFileExport = Value
        End Set
    End Property
    Public Property ExportFormat() As BabelFiles.FileType
        Get
            ExportFormat = iExportFormat
        End Get
        Set(ByVal Value As BabelFiles.FileType)

            ' Accepted ranges are 1-155, 501-506, 900-1216, 1501-1512 and 1800-1830; anything else
            ' raises error 10019 before the field changes. 500 itself is rejected because the test
            ' is <= 500.
            If Value <= 0 Or Value > 155 Then
                If Value <= 500 Or Value > 506 Then
                    If Value < 900 Or Value > 1216 Then
                        If Value < 1501 Or Value > 1512 Then
                            If Value < 1800 Or Value > 1830 Then
                                Err.Raise(10019, , LRS(10019))
                            End If
                        End If
                    End If
                End If
            End If
            iExportFormat = Value
            ' PAYMULAutack is stored as PAYMUL, so reading ExportFormat back after setting
            ' PAYMULAutack returns PAYMUL.
            If iExportFormat = valdeNia.BabelFiles.FileType.PAYMULAutack Then
                iExportFormat = valdeNia.BabelFiles.FileType.PAYMUL
            End If
        End Set
    End Property
    Public WriteOnly Property TypeofRecords() As BabelFiles.TypeofRecords
        Set(ByVal Value As BabelFiles.TypeofRecords)
            eTypeofRecords = Value
        End Set
    End Property

    Public WriteOnly Property VB_Version() As String
        Set(ByVal Value As String)
            sVB_Version = Value
        End Set
    End Property
    Public WriteOnly Property Version() As String
        Set(ByVal Value As String)
            sVersion = Value
        End Set
    End Property
    Public WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
        End Set
    End Property

    WriteOnly Property LicensePath() As String
        Set(ByVal Value As String)
            sLicensePath = Value
            bLicensePathSetFromOutside = True
        End Set
    End Property
    WriteOnly Property FILE_Name() As String
        Set(ByVal Value As String)
            sFILE_Name = Value

        End Set
    End Property
    WriteOnly Property VB_Format_ID() As Short
        Set(ByVal Value As Short)
            iVB_Format_ID = Value
        End Set
    End Property
    WriteOnly Property VB_I_Account() As String
        Set(ByVal Value As String)
            sVB_I_Account = Value
        End Set
    End Property

    WriteOnly Property VB_REF_Own() As String
        Set(ByVal Value As String)
            sVB_REF_Own = Value

        End Set
    End Property
    WriteOnly Property VB_MultiFiles() As Boolean
        Set(ByVal Value As Boolean)
            bVB_MultiFiles = Value
        End Set
    End Property
    WriteOnly Property VB_FilenameInNo() As Short
        Set(ByVal Value As Short)
            iVB_FilenameInNo = Value
        End Set
    End Property
    WriteOnly Property VB_ClientNo() As String
        Set(ByVal Value As String)
            sVB_ClientNo = Value
        End Set
    End Property
    WriteOnly Property VB_CompanyNo() As String
        Set(ByVal Value As String)
            sVB_CompanyNo = Value
        End Set
    End Property
    WriteOnly Property VB_AdditionalID() As String
        Set(ByVal Value As String)
            sVB_AdditionalID = Value
        End Set
    End Property
    WriteOnly Property VB_Branch() As String
        Set(ByVal Value As String)
            sVB_Branch = Value
        End Set
    End Property
    WriteOnly Property VB_AccountIDAdd() As String
        Set(ByVal Value As String)
            sVB_AccountIDAdd = Value
        End Set
    End Property
    Public Property FILE_OverWrite() As Boolean
        Get
            FILE_OverWrite = bFILE_OverWrite
        End Get
        Set(ByVal Value As Boolean)
            bFILE_OverWrite = Value
        End Set
    End Property
    Public Property FILE_WarningIfExists() As Boolean
        Get
            FILE_WarningIfExists = bFILE_WarningIfExists
        End Get
        Set(ByVal Value As Boolean)
            bFILE_WarningIfExists = Value
        End Set
    End Property

    Public ReadOnly Property FILE_MessageIfExists() As String
        Get
            FILE_MessageIfExists = sFILE_MessageIfExists
        End Get
    End Property

    WriteOnly Property Bank_Renamed() As BabelFiles.Bank
        Set(ByVal Value As BabelFiles.Bank)
            ' Writes the same field as the Bank property, so whichever of the two is set last
            ' wins.
            eBank = Value
        End Set
    End Property
    WriteOnly Property ERR_UseErrorObject() As Boolean
        Set(ByVal Value As Boolean)
            bERR_UseErrorObject = Value
        End Set
    End Property
    ReadOnly Property ERR_Number() As Integer
        Get
            ERR_Number = lERR_Number
        End Get
    End Property

    ReadOnly Property ERR_Message() As String
        Get
            ERR_Message = sERR_Message
        End Get

    End Property

    Public Property VB_PostAgainstObservationAccount() As Boolean
        Get
            VB_PostAgainstObservationAccount = bPostAgainstObservationAccount
        End Get
        Set(ByVal Value As Boolean)
            bPostAgainstObservationAccount = Value
        End Set
    End Property
    Public Property Silent() As Boolean
        ' 18.05.2017 - For WEBBABEL
        ' -------------------------
        Get
            Silent = bSilent
        End Get
        Set(ByVal Value As Boolean)
            bSilent = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the end sequence number while the setter writes the start number, so a
    ''' value set here is not what is read back.
    ''' </summary>
    Public Property LastUsedSequenceNo() As Double
        ' The Sequenceno used for the first added record
        Get
            ' Reads -1 until nSequenceNumberEnd is assigned, as set in Class_Initialize_Renamed.
            LastUsedSequenceNo = nSequenceNumberEnd
        End Get
        Set(ByVal Value As Double)
            nSequenceNumberStart = Value
        End Set
    End Property
    Public ReadOnly Property NoOfTransactionsExported() As Double
        Get
            NoOfTransactionsExported = nNoOfTransactionsExported
        End Get
    End Property

    Public ReadOnly Property AmountExported() As Double
        Get
            AmountExported = nAmountExported
        End Get
    End Property

    Private Sub Class_Initialize_Renamed()
        sFILE_MessageIfExists = ""
        iVB_FilenameInNo = 0
        bFILE_OverWrite = False
        ' By default an existing output file is not overwritten and a warning is given.
        bFILE_WarningIfExists = True
        ' By default errors are reported through the error object, and the stored error number and
        ' message start cleared.
        bERR_UseErrorObject = True
        lERR_Number = 0
        sERR_Message = ""
        bPostAgainstObservationAccount = False
        eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.AllRecords
        nSequenceNumberStart = 0
        ' The end number, transaction count and amount start at -1, not 0, while the start
        ' sequence number starts at 0.
        nSequenceNumberEnd = -1
        nNoOfTransactionsExported = -1
        nAmountExported = -1
        sSpecial = ""
        ' This clears the path but not bLicensePathSetFromOutside, so New sets that flag
        ' separately before calling here.
        sLicensePath = ""
        eBank = valdeNia.BabelFiles.Bank.No_Bank_Specified

    End Sub
    Public Sub New()
        MyBase.New()
        ' Must be set before Class_Initialize_Renamed runs, because that routine does not touch
        ' the flag.
        bLicensePathSetFromOutside = False
        ' 18.05.2017 - For WEBBABEL
        bSilent = False
        ' Defaults are applied last, so every field it sets ends up at its initial value.
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Returns False only when LicOkToContinue refuses. Silent, LoggingActivated and BabelLog
    ''' should be set before calling, as their current values are passed on.
    ''' </summary>
    Friend Function CheckLicense() As Boolean
        Dim bCheckLicense As Boolean
        Dim oLicense As valdeNia.License

        bCheckLicense = True

        oLicense = New License

        If bLicensePathSetFromOutside Then
        End If


        If Not oLicense.LicOkToContinue(bSilent, bLog, oBabelLog) Then bCheckLicense = False

        oLicense = Nothing
        CheckLicense = bCheckLicense

    End Function

    ''' <summary>
    ''' Appends the text of every imported line whose Qualifier equals iQualifier to sFilenameOut,
    ''' in collection order.
    ''' </summary>
    Private Function WriteCargoImportedLines(ByRef oCargo As valdeNia.Cargo, ByRef sFilenameOut As String, ByRef iQualifier As Short)
        Dim oImportedLine As valdeNia.ImportedLine
        Dim oImportedLines As valdeNia.ImportedLines
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        ' With no cargo or no imported lines, the output file is neither opened nor created.
        If Not oCargo Is Nothing Then
            If Not oCargo.ImportedLines Is Nothing Then
                oImportedLines = oCargo.ImportedLines
                ' Mode 8 opens for appending, and True creates the file if it is missing, so
                ' existing content is kept. The file is created even when no line matches the
                ' qualifier.
                oFile = oFs.OpenTextFile(sFilenameOut, 8, True)
                For Each oImportedLine In oImportedLines
                    If oImportedLine.Qualifier = iQualifier Then
                        oFile.WriteLine(oImportedLine.Text)
                    End If
                Next oImportedLine
            End If
        End If
        ' oFile stays Nothing when the file was never opened, so the close is skipped in that
        ' case.
        If Not oFile Is Nothing Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

    End Function

End Class
