Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
<System.Runtime.InteropServices.ProgId("BabelExport_NET.BabelExport")>
Partial Public Class BabelExport

    ' Property variables:

    Dim sFILE_Name As String
    ''' <summary>
    ''' Account value handed to most writers and to CEdi2Xml as I_Account. Class_Initialize_Renamed
    ''' does not set it, so it stays Nothing until VB_I_Account is written.
    ''' </summary>
    Dim sVB_I_Account As String
    ''' <summary>
    ''' Format identifier passed to most writers and to CEdi2Xml as FilesetupOut. A few writers get
    ''' no identifier at all, such as the backpayment writer, the writers of the account,
    ''' cost-centre and user lists, and the internal CREMUL writer.
    ''' </summary>
    Dim iVB_Format_ID As Short
    ''' <summary>
    ''' Own reference passed to many of the writers, but not to CEdi2Xml. Several writers, for
    ''' example the ISO 20022 one, are called without it.
    ''' </summary>
    Dim sVB_REF_Own As String
    ''' <summary>
    ''' Passed as the second argument to most writers. Class_Initialize_Renamed never sets it, so it
    ''' is False unless VB_MultiFiles is written before Export.
    ''' </summary>
    Dim bVB_MultiFiles As Boolean
    ''' <summary>
    ''' Payment collection read by every pre-processing step in Export and by nearly every writer.
    ''' It is Nothing until the BabelFiles property is set. The NavigaIncoming case also reads its
    ''' VB_Profile after writing to find the backup path.
    ''' </summary>
    Dim oBabelFiles As BabelFiles
    ' Cargo replaces BabelFiles, but we will for th time being have both within this class
    Dim oBabelFileExport As BabelFile
    ''' <summary>
    ''' Passed to several writers and to CEdi2Xml as FilenameInNo. Class_Initialize_Renamed starts
    ''' it at 0.
    ''' </summary>
    Dim iVB_FilenameInNo As Short
    ''' <summary>
    ''' Both variables are String, because one As clause covers every name in the Dim. The client
    ''' number reaches many writers. The company number reaches a smaller set of writers and
    ''' CEdi2Xml as CompanyNo.
    ''' </summary>
    Dim sVB_ClientNo, sVB_CompanyNo As String
    ''' <summary>
    ''' Passed only to the writers that take an additional identifier, for example the OCR variants,
    ''' the ISO 20022 writer and the giro writers. CEdi2Xml does not receive it.
    ''' </summary>
    Dim sVB_AdditionalID As String
    ''' <summary>
    ''' Branch value passed to the sequence-numbered writers, the MT940, MT101 and ISO 20022
    ''' writers, and two Asian clearing-file writers.
    ''' </summary>
    Dim sVB_Branch As String
    Dim sVB_AccountIDAdd As String
    ''' <summary>
    ''' Export never checks the output file itself. The overwrite decision rests with the writers
    ''' given this flag: the screen writer, the generic text writer and the two split writers.
    ''' </summary>
    Dim bFILE_OverWrite As Boolean
    ''' <summary>
    ''' Starts True. Only the screen writer and the two split writers receive it.
    ''' </summary>
    Dim bFILE_WarningIfExists As Boolean
    ''' <summary>
    ''' Class_Initialize_Renamed sets it to an empty string. It is exposed read-only through
    ''' FILE_MessageIfExists, and Export does not assign it.
    ''' </summary>
    Dim sFILE_MessageIfExists As String
    ''' <summary>
    ''' Passed only to CEdi2Xml as VB_Version. The separate sVersion field goes to the other writers
    ''' instead.
    ''' </summary>
    Dim sVB_Version As String
    ''' <summary>
    ''' Passed to the sequence-numbered writers and to the MT940 and MT101 writers, never to
    ''' CEdi2Xml.
    ''' </summary>
    Dim sVersion As String
    Dim sFilenameImported As String
    ''' <summary>
    ''' Defaults to No_Bank_Specified. Both Bank and Bank_Renamed write it. Export passes it to
    ''' CEdi2Xml as BankByCode and to writers such as MT940, MT101, ISO 20022, Telepay2 and
    ''' TelepayPlus.
    ''' </summary>
    Private eBank As BabelFiles.Bank
    ''' <summary>
    ''' Both are Double, since one As clause covers both names. The sequence-numbered writers
    ''' receive both as a pair. LastUsedSequenceNo reads the end number and writes the start number.
    ''' </summary>
    Dim nSequenceNumberStart, nSequenceNumberEnd As Double
    ''' <summary>
    ''' Both start at -1. The class assigns them only in Class_Initialize_Renamed. Within Export,
    ''' the incoming-OCR writer near the end of the Select is the only one handed them, so for other
    ''' formats the matching read-only properties keep their start value.
    ''' </summary>
    Dim nNoOfTransactionsExported, nAmountExported As Double
    ''' <summary>
    ''' Upper-cased in Export to choose a pre-processing step, then passed unchanged to many writers
    ''' and to CEdi2Xml. It starts as "", which matches none of the pre-processing cases.
    ''' </summary>
    Private sSpecial As String

    ''' <summary>
    ''' Chooses how Export reports a failure. True rethrows the caught exception. False stores its
    ''' number and message in the two fields below and makes Export return False.
    ''' </summary>
    Dim bERR_UseErrorObject As Boolean
    ''' <summary>
    ''' Reset at the start of every Export call. Assigned otherwise only in Export's Catch, and only
    ''' when bERR_UseErrorObject is False.
    ''' </summary>
    Dim lERR_Number As Integer
    Dim sERR_Message As String

    ''' <summary>
    ''' Written by LicensePath together with bLicensePathSetFromOutside. Class_Initialize_Renamed
    ''' resets the path but leaves the flag alone.
    ''' </summary>
    Dim sLicensePath As String
    ''' <summary>
    ''' Read only by CheckLicense. New sets it to False, and LicensePath sets it to True.
    ''' </summary>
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

    ''' <summary>
    ''' Starts False. Export passes it to a handful of writers, including the accounting and the
    ''' inkasso writers, as their posting option.
    ''' </summary>
    Dim bPostAgainstObservationAccount As Boolean

    ''' <summary>
    ''' Holds only values the ExportFormat setter accepted, with PAYMULAutack already replaced by
    ''' PAYMUL. Class_Initialize_Renamed does not set it, so it holds 0 until ExportFormat is
    ''' written.
    ''' </summary>
    Dim iExportFormat As BabelFiles.FileType
    ''' <summary>
    ''' Defaults to AllRecords. Some writers receive the value as is. Others receive only a Boolean
    ''' that is True when it equals OCRonly.
    ''' </summary>
    Dim eTypeofRecords As BabelFiles.TypeofRecords

    Dim bAutoMatch As Boolean
    ''' <summary>
    ''' Passed with oBabelLog to the licence check and, during Export, to the generic text writer
    ''' and the two CREMUL writers that log.
    ''' </summary>
    Dim bLog As Boolean  '29.09.2016
    ''' <summary>
    ''' The class never creates a logger. Only the BabelLog property sets this field, so it stays
    ''' Nothing unless the caller supplies one.
    ''' </summary>
    Dim oBabelLog As vbLog.vbLogging  '29.09.2016

    ''' <summary>
    ''' In Export, only the Telepay2 writer and one invoice-payment writer receive this connection,
    ''' and both also receive oExternalReadConnection.
    ''' </summary>
    Dim oExternalUpdateConnection As valdeNia.DAL  '20.11.2019
    Dim oExternalReadConnection As valdeNia.DAL '22.11.2019
    ''' <summary>
    ''' New sets it to False. It is passed as is to the licence check. The collector-posting
    ''' validation in Export receives its inverse.
    ''' </summary>
    Dim bSilent As Boolean '16.04.2020

    ''' <summary>
    ''' Write-only, so the connection cannot be read back through this class. Export uses it only as
    ''' a writer argument.
    ''' </summary>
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
    ''' <summary>
    ''' Unlike the two connection setters, this one performs no IsReference test; whatever is given,
    ''' including Nothing, is stored and later passed to the licence check and the logging writers.
    ''' </summary>
    Public WriteOnly Property BabelLog() As vbLog.vbLogging
        Set(ByVal Value As vbLog.vbLogging)
            oBabelLog = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting this to True does not create a logger. The flag and the BabelLog object are handed
    ''' on separately, so both must be set for logging to have a target.
    ''' </summary>
    Public Property LoggingActivated() As Boolean
        Get
            LoggingActivated = bLog
        End Get
        Set(ByVal Value As Boolean)
            bLog = Value
        End Set
    End Property

    ''' <summary>
    ''' Shares its field with Bank_Renamed. Export reads the value when setting up CEdi2Xml and when
    ''' calling several writers.
    ''' </summary>
    Public Property Bank() As BabelFiles.Bank
        Get
            Bank = eBank
        End Get
        Set(ByVal Value As BabelFiles.Bank)
            eBank = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same reference that was set. Export passes this one reference to the
    ''' pre-processing step and the writer. Because the property has the type's own name, the code
    ''' here qualifies the enums with valdeNia.BabelFiles.
    ''' </summary>
    Public Property BabelFiles() As BabelFiles
        Get
            BabelFiles = oBabelFiles
        End Get
        Set(ByVal Value As BabelFiles)
            oBabelFiles = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only by the Auth002 case of Export, which passes this file ahead of the full
    ''' collection.
    ''' </summary>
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
                ' Worked cases: for 502 the first test is True because 502 > 155, then 502 is
                ' neither <= 500 nor > 506, so the nesting stops and 502 is stored. For 156 every
                ' range test fails and the raise is reached. For 0 the same happens.
                If Value <= 500 Or Value > 506 Then
                    If Value < 900 Or Value > 1216 Then
                        If Value < 1501 Or Value > 1512 Then
                            If Value < 1800 Or Value > 1830 Then
                                ' This is the same error number Export raises when a stored format
                                ' has no writer.
                                Err.Raise(10019, , LRS(10019))
                            End If
                        End If
                    End If
                End If
            End If
            ' Reached only when a range test ends the nesting, so a rejected value leaves the
            ' previous format in place.
            iExportFormat = Value
            ' PAYMULAutack is stored as PAYMUL, so reading ExportFormat back after setting
            ' PAYMULAutack returns PAYMUL.
            If iExportFormat = valdeNia.BabelFiles.FileType.PAYMULAutack Then
                ' After this mapping, Export sends such files through the CEdi2Xml case together
                ' with the other EDIFACT formats.
                iExportFormat = valdeNia.BabelFiles.FileType.PAYMUL
            End If
        End Set
    End Property
    ''' <summary>
    ''' Used only in Export, where some writers take this value and others take a Boolean derived
    ''' from it.
    ''' </summary>
    Public WriteOnly Property TypeofRecords() As BabelFiles.TypeofRecords
        Set(ByVal Value As BabelFiles.TypeofRecords)
            eTypeofRecords = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed only to CEdi2Xml. Version, below, feeds the other writers instead.
    ''' </summary>
    Public WriteOnly Property VB_Version() As String
        Set(ByVal Value As String)
            sVB_Version = Value
        End Set
    End Property
    ''' <summary>
    ''' Read by the sequence-numbered writers and by the MT940 and MT101 writers, never by CEdi2Xml.
    ''' </summary>
    Public WriteOnly Property Version() As String
        Set(ByVal Value As String)
            sVersion = Value
        End Set
    End Property
    ''' <summary>
    ''' Export compares this value after UCase, so case does not matter: a lower-case value matches
    ''' its upper-case Case label in the pre-processing Select.
    ''' </summary>
    Public WriteOnly Property Special() As String
        Set(ByVal Value As String)
            sSpecial = Value
        End Set
    End Property

    ''' <summary>
    ''' Without an access modifier, VB makes a class property Public, as with the unqualified
    ''' properties below.
    ''' </summary>
    WriteOnly Property LicensePath() As String
        Set(ByVal Value As String)
            sLicensePath = Value
            ' Records that a caller supplied a path. The flag survives Class_Initialize_Renamed,
            ' which clears only sLicensePath.
            bLicensePathSetFromOutside = True
        End Set
    End Property
    ''' <summary>
    ''' Used as the output path by nearly all writers and as OutputPath by CEdi2Xml. Nothing in this
    ''' class checks whether the name exists.
    ''' </summary>
    WriteOnly Property FILE_Name() As String
        Set(ByVal Value As String)
            sFILE_Name = Value

        End Set
    End Property
    ''' <summary>
    ''' Passed on in Export as the format identifier for most writers and as FilesetupOut for
    ''' CEdi2Xml.
    ''' </summary>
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
    ''' <summary>
    ''' Read in Export as the second argument to most writers. The split writers and the few writers
    ''' that take only the collection do not receive it.
    ''' </summary>
    WriteOnly Property VB_MultiFiles() As Boolean
        Set(ByVal Value As Boolean)
            bVB_MultiFiles = Value
        End Set
    End Property
    ''' <summary>
    ''' Class_Initialize_Renamed starts it at 0.
    ''' </summary>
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
    ''' <summary>
    ''' Export reads it when calling the writers that handle existing files themselves.
    ''' </summary>
    Public Property FILE_OverWrite() As Boolean
        Get
            FILE_OverWrite = bFILE_OverWrite
        End Get
        Set(ByVal Value As Boolean)
            bFILE_OverWrite = Value
        End Set
    End Property
    ''' <summary>
    ''' True by default, so writers that receive it warn about an existing file unless the caller
    ''' turns it off.
    ''' </summary>
    Public Property FILE_WarningIfExists() As Boolean
        Get
            FILE_WarningIfExists = bFILE_WarningIfExists
        End Get
        Set(ByVal Value As Boolean)
            bFILE_WarningIfExists = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only. Nothing in this class changes it after Class_Initialize_Renamed, so it reads as
    ''' an empty string.
    ''' </summary>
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
    ''' <summary>
    ''' Export's Catch reads it at the moment an error occurs, so it must be set before Export is
    ''' called.
    ''' </summary>
    WriteOnly Property ERR_UseErrorObject() As Boolean
        Set(ByVal Value As Boolean)
            bERR_UseErrorObject = Value
        End Set
    End Property
    ''' <summary>
    ''' Example: with ERR_UseErrorObject False and a format that has no writer, Export returns False
    ''' and this reads 10019. After a call that succeeds it reads 0.
    ''' </summary>
    ReadOnly Property ERR_Number() As Integer
        Get
            ERR_Number = lERR_Number
        End Get
    End Property

    ''' <summary>
    ''' Holds the caught exception's Message. For the 10019 raise in Export, that is the LRS(10019)
    ''' text given to Err.Raise.
    ''' </summary>
    ReadOnly Property ERR_Message() As String
        Get
            ERR_Message = sERR_Message
        End Get

    End Property

    ''' <summary>
    ''' Passed in Export to the writers that take a posting option against the observation account.
    ''' </summary>
    Public Property VB_PostAgainstObservationAccount() As Boolean
        Get
            VB_PostAgainstObservationAccount = bPostAgainstObservationAccount
        End Get
        Set(ByVal Value As Boolean)
            bPostAgainstObservationAccount = Value
        End Set
    End Property
    ''' <summary>
    ''' Read by CheckLicense for the licence call and, inverted, by the collector-posting validation
    ''' in Export.
    ''' </summary>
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
            ' The start number is what the sequence-numbered writers receive as the first sequence
            ' number.
            nSequenceNumberStart = Value
        End Set
    End Property
    ''' <summary>
    ''' Class_Initialize_Renamed sets this to -1, and within Export only the incoming-OCR writer
    ''' receives the field.
    ''' </summary>
    Public ReadOnly Property NoOfTransactionsExported() As Double
        Get
            NoOfTransactionsExported = nNoOfTransactionsExported
        End Get
    End Property

    ''' <summary>
    ''' Starts at -1 in Class_Initialize_Renamed, and only the incoming-OCR writer in Export
    ''' receives the field.
    ''' </summary>
    Public ReadOnly Property AmountExported() As Double
        Get
            AmountExported = nAmountExported
        End Get
    End Property

    ''' <summary>
    ''' Called from New. Fields not assigned here keep VB's defaults: False, 0 or Nothing. For
    ''' example, bVB_MultiFiles is False and sFILE_Name is Nothing.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' Starts empty and is exposed unchanged through FILE_MessageIfExists.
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
        ' The end sequence number, the transaction count and the exported amount start at -1, but
        ' this start number begins at 0.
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
        ' Read by CEdi2Xml and several writers in Export, so an unset bank reaches them as
        ' No_Bank_Specified.
        eBank = valdeNia.BabelFiles.Bank.No_Bank_Specified

    End Sub
    Public Sub New()
        ' A VB constructor may call MyBase.New only as its first statement.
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

        ' Starts True, so only a refusal from the licence object turns the result to False.
        bCheckLicense = True

        ' A new License object is created on every call, so nothing carries over from one export
        ' to the next.
        oLicense = New License

        If bLicensePathSetFromOutside Then
        End If


        ' Passes the current Silent, LoggingActivated and BabelLog values. An exception from this
        ' call is not caught here.
        If Not oLicense.LicOkToContinue(bSilent, bLog, oBabelLog) Then bCheckLicense = False

        ' Releases this method's reference before returning the Boolean result.
        oLicense = Nothing
        CheckLicense = bCheckLicense

    End Function

    ''' <summary>
    ''' Writes the collection to FILE_Name in ExportFormat. The special treatments that Special or
    ''' the format ask for run first, then the Write routine of the format. Returns that routine's
    ''' result, and False when the licence refuses. A format without a writer raises 10019. With
    ''' ERR_UseErrorObject set to False an error is kept in ERR_Number and ERR_Message and False is
    ''' returned instead of raising.
    ''' </summary>
    Public Function Export() As Boolean
        ' Also the value returned when the Catch swallows an error because ERR_UseErrorObject is
        ' False.
        Dim bReturnValue As Boolean = False
        Dim oEdi2Xml As CEdi2Xml

        ' Cleared first, so after a successful call ERR_Number reads 0 and ERR_Message reads "",
        ' even if an earlier call failed.
        lERR_Number = 0
        sERR_Message = ""

        ' Checked outside the Try. A refusal returns False without setting ERR_Number, whatever
        ' ERR_UseErrorObject says, and an exception thrown during the check reaches the caller.
        If Not CheckLicense() Then
            Return False
        End If

        ' Wraps both the pre-processing step and the writer, so an exception from either goes to
        ' the same Catch.
        Try
            ' Treatments of the payments before they are written
            Select Case UCase(sSpecial)
                Case "SOLVETRO_LONN"
                    ' This pre-processing step and the next one also receive the export format.
                    ' The other steps get only the collection.
                    SOLVETRO_Lonn_PreProcessExport(oBabelFiles, iExportFormat)
                Case "ZENNETRAUS"
                    ZenneTraUS_PreProcessExport(oBabelFiles, iExportFormat)
                Case "ZENMETOR_SE"
                    PrepareZenmeTorSweden(oBabelFiles)
                Case "EVSAREL"
                    TreatEvsarelTerminkontrakt(oBabelFiles)
                Case "SOLVETRO_INNBETALINGER"
                    ' The merge runs only for NavigaIncoming exports. The same Special value also
                    ' starts a backup after a successful NavigaIncoming write further down.
                    If iExportFormat = valdeNia.BabelFiles.FileType.NavigaIncoming Then
                        SOLVETRO_MergeNavigaCreditNotes(oBabelFiles)
                    End If
                Case "VISMA_COLLECTORS"
                    ' The second argument is the inverse of Silent. The third argument is always
                    ' True.
                    Validate_GalbemexCollectorsPostingBabelFiles(oBabelFiles, Not bSilent, True)
            End Select

            ' PAYMULAutack never arrives here, because the ExportFormat setter stores it as
            ' PAYMUL.
            Select Case iExportFormat

                Case valdeNia.BabelFiles.FileType.OCR
                    ' The three OCR cases use one writer and differ only in the two Booleans
                    ' before sSpecial: OCR passes False, True. OCR_Simulated passes True, False.
                    ' OCR_Simulated_KID passes True, True.
                    bReturnValue = WriteOCRFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_ClientNo, False, True, sSpecial)
                Case valdeNia.BabelFiles.FileType.OCR_Simulated
                    ' OCR records made from payments that were not OCR payments
                    bReturnValue = WriteOCRFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_ClientNo, True, False, sSpecial)
                Case valdeNia.BabelFiles.FileType.OCR_Simulated_KID
                    bReturnValue = WriteOCRFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_ClientNo, True, True, sSpecial)
                Case valdeNia.BabelFiles.FileType.AutoGiro
                    bReturnValue = WriteAutogiroReturnFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Dirrem
                    bReturnValue = WriteDirRemFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_AdditionalID, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Telepay, valdeNia.BabelFiles.FileType.TelepayTBIO, valdeNia.BabelFiles.FileType.Telepay_BETFOR0099, valdeNia.BabelFiles.FileType.TelepayUNIX
                    ' Four formats share this writer. The three Booleans tell the variants apart:
                    ' for Telepay_BETFOR0099, TelepayTBIO or TelepayUNIX exactly one is True, and
                    ' for plain Telepay all three are False.
                    bReturnValue = WriteTelepayFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo, sVB_CompanyNo, sVB_Branch, sVersion, iExportFormat = valdeNia.BabelFiles.FileType.Telepay_BETFOR0099, iExportFormat = valdeNia.BabelFiles.FileType.TelepayTBIO, iExportFormat = valdeNia.BabelFiles.FileType.TelepayUNIX, nSequenceNumberStart, nSequenceNumberEnd, sVB_ClientNo, sSpecial)
                Case valdeNia.BabelFiles.FileType.PostbOCROld
                    bReturnValue = WritePostbOCROldFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.AutogiroEngangs
                    bReturnValue = WriteAutogiroEngangsFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.ErhvervsGiro_Udbetaling
                    ' The final argument is fixed at False in this call.
                    bReturnValue = WriteErhvervsgiroUtbet(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_AdditionalID, iVB_FilenameInNo, sVB_CompanyNo, False)
                Case valdeNia.BabelFiles.FileType.Leverantorsbetalningar
                    ' Also receives the format, so the writer can see which value chose it.
                    bReturnValue = WriteLeverantorsBetalningar(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_AdditionalID, iExportFormat)
                Case valdeNia.BabelFiles.FileType.Valvoro_DK_Domestic
                    bReturnValue = WriteValvoro_DK_Domestic(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.HDP_Citibank
                    bReturnValue = WriteHDP_CitibankFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo)
                Case valdeNia.BabelFiles.FileType.MiderelUnitel
                    bReturnValue = WriteMiderelUnitel(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.TBIXML, valdeNia.BabelFiles.FileType.TBI_General, valdeNia.BabelFiles.FileType.TBI_FI, valdeNia.BabelFiles.FileType.TBI_ACH, valdeNia.BabelFiles.FileType.TBI_Salary, valdeNia.BabelFiles.FileType.TBI_Reference, valdeNia.BabelFiles.FileType.tbi_local, _
                     valdeNia.BabelFiles.FileType.CREMUL, valdeNia.BabelFiles.FileType.PAYMUL, valdeNia.BabelFiles.FileType.BANSTA, valdeNia.BabelFiles.FileType.DEBMUL, valdeNia.BabelFiles.FileType.CONTRL, valdeNia.BabelFiles.FileType.COACSU, valdeNia.BabelFiles.FileType.BANSTA_Negative
                    ' EDIFACT and the TBI XML files are made by CEdi2Xml, which picks its writer by
                    ' the format's name.
                    oEdi2Xml = New CEdi2Xml
                    ' Every setting is copied to the object before Export runs on it, so the
                    ' object's Export sees the values this class holds at this point.
                    oEdi2Xml.BabelFiles = oBabelFiles
                    oEdi2Xml.FilesetupOut = iVB_Format_ID
                    oEdi2Xml.FilenameInNo = iVB_FilenameInNo
                    oEdi2Xml.CompanyNo = sVB_CompanyNo
                    oEdi2Xml.OutputPath = sFILE_Name
                    oEdi2Xml.BankByCode = eBank
                    ' The format is passed by name through GetEnumFileType rather than as the
                    ' numeric enum value.
                    oEdi2Xml.Format_Renamed = GetEnumFileType(iExportFormat)
                    ' The EDIFACT version is fixed for every format in this group, including the
                    ' TBI XML formats.
                    oEdi2Xml.EDIVersion = "D96A"
                    oEdi2Xml.Special = sSpecial
                    oEdi2Xml.VB_Version = sVB_Version
                    oEdi2Xml.I_Account = sVB_I_Account
                    oEdi2Xml.ClientNo = sVB_ClientNo
                    bReturnValue = oEdi2Xml.Export()
                Case valdeNia.BabelFiles.FileType.OCR_Postgirot
                    bReturnValue = WriteOCRPostgirotFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo, sVB_CompanyNo)
                Case valdeNia.BabelFiles.FileType.Czech_payments_Citibank
                    bReturnValue = WriteCzech_Payments_CitibankFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo)
                Case valdeNia.BabelFiles.FileType.ShipNet
                    bReturnValue = WriteShipNetFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.DanskeBankTeleService
                    bReturnValue = WriteDanskeBankFI(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Navision_for_SI_Data
                    bReturnValue = WriteNavision_for_SI_Data(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, bPostAgainstObservationAccount, sSpecial)
                Case valdeNia.BabelFiles.FileType.MT940
                    bReturnValue = WriteMT940File(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo, sVB_CompanyNo, sVB_Branch, sVersion, eBank, sSpecial)
                Case valdeNia.BabelFiles.FileType.MT101
                    bReturnValue = WriteMT101File(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo, sVB_CompanyNo, sVB_Branch, sVersion, eBank, sSpecial)
                Case valdeNia.BabelFiles.FileType.DanskeBankLokaleDanske
                    bReturnValue = WriteDanskeBankCMBOCMUO(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, eBank, sSpecial)
                Case valdeNia.BabelFiles.FileType.DanskeBankColDebitor
                    bReturnValue = WriteDanskeBankColDebitor(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.DanskeBankFinland
                    bReturnValue = WriteDanskeBankCMFI(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.DanskeBankSweden
                    bReturnValue = WriteDanskeBankCMSI(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Swedbank_SUS
                    bReturnValue = WriteSwedbank_SUS(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Telepay2
                    ' Passes False for both variant flags, plus the bank and the two external
                    ' database connections that no Telepay-family writer above receives.
                    bReturnValue = WriteTelepay2File(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo, sVB_CompanyNo, sVB_Branch, sVersion, False, False, nSequenceNumberStart, nSequenceNumberEnd, sVB_ClientNo, sSpecial, eBank, oExternalUpdateConnection, oExternalReadConnection)
                Case valdeNia.BabelFiles.FileType.TelepayPlus
                    ' Unlike Telepay2, this writer also receives the export format, plus a
                    ' trailing False, but no database connections.
                    bReturnValue = WriteTelepayPlusFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo, sVB_CompanyNo, sVB_Branch, sVersion, False, False, nSequenceNumberStart, nSequenceNumberEnd, sVB_ClientNo, sSpecial, eBank, iExportFormat, False)
                Case valdeNia.BabelFiles.FileType.PBS
                    bReturnValue = WritePBSFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Bellin_TRDB_RAXCM
                    bReturnValue = WriteBellinTreasury(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID)
                Case valdeNia.BabelFiles.FileType.Bankdata_DK
                    bReturnValue = WriteBankdata_DK(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Bankdata_DK_45, valdeNia.BabelFiles.FileType.Bankdata_DK_4_45
                    bReturnValue = WriteBankdata_DK_45(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.SEB_Screen
                    ' The only writer here that gets both sequence numbers together with the
                    ' overwrite and warning flags.
                    bReturnValue = WriteSEBScreenFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo, sVB_CompanyNo, sVB_Branch, sVersion, nSequenceNumberStart, nSequenceNumberEnd, bFILE_OverWrite, bFILE_WarningIfExists)
                Case valdeNia.BabelFiles.FileType.SEBScreen_International
                    bReturnValue = WriteSEBScreen_International(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.SEBScreen_Denmark
                    bReturnValue = WriteSEBScreen_DK(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.SEBScreen_Germany
                    bReturnValue = WriteSEBScreen_Germany(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.BOLS
                    bReturnValue = WriteBolsFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_AdditionalID)
                Case valdeNia.BabelFiles.FileType.QUANERIABOLS
                    bReturnValue = WriteQUANERIA_BOLSFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_AdditionalID)
                Case valdeNia.BabelFiles.FileType.Nacha
                    bReturnValue = WriteNachaUS(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_CompanyNo)
                Case valdeNia.BabelFiles.FileType.HB_GlobalOnline_MT101
                    bReturnValue = WriteHBGlobalOnline_MT101File(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo, sVB_CompanyNo, sVB_Branch, sVersion, nSequenceNumberStart, nSequenceNumberEnd)
                Case valdeNia.BabelFiles.FileType.BAILockBox, valdeNia.BabelFiles.FileType.BAILockBoxACH, valdeNia.BabelFiles.FileType.BAILockBoxMT940
                    ' Three BAI variants share one writer and are told apart by the iExportFormat
                    ' argument.
                    bReturnValue = WriteBAILockBoxDnBNOR(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_CompanyNo, iExportFormat)
                Case valdeNia.BabelFiles.FileType.BgMax
                    bReturnValue = WriteBGMaxFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_AdditionalID, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.StandardSeparatedExport
                    bReturnValue = WriteStandardSeparated(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sSpecial)
                Case valdeNia.BabelFiles.FileType.Valvoro_Bankavstemming
                    bReturnValue = WriteValvoro_Bankavst(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_CompanyNo)
                Case valdeNia.BabelFiles.FileType.GiroDirekt_Plusgiro
                    bReturnValue = WriteGiroDirektFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_AdditionalID, sVB_CompanyNo)
                Case valdeNia.BabelFiles.FileType.DTAZV
                    bReturnValue = Write_DTAZVFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_ClientNo, sSpecial, sVB_CompanyNo)
                Case valdeNia.BabelFiles.FileType.Excel_Export
                    bReturnValue = Write_ExcelFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Pain001, valdeNia.BabelFiles.FileType.Pain002, valdeNia.BabelFiles.FileType.Camt053, valdeNia.BabelFiles.FileType.Camt054
                    ' Pain001, Pain002, Camt053 and Camt054 share one ISO 20022 writer. The
                    ' message type reaches it only through iExportFormat.
                    bReturnValue = WriteISO_20022(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_CompanyNo, sVB_Branch, sVB_ClientNo, sSpecial, eBank, iExportFormat)
                Case valdeNia.BabelFiles.FileType.GenericXML
                    bReturnValue = WriteGenericXML(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sSpecial)
                Case valdeNia.BabelFiles.FileType.GenericText
                    ' Unlike GenericXML, this writer also receives the overwrite flag and the
                    ' logging pair.
                    bReturnValue = WriteGenericText(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sSpecial, bFILE_OverWrite, bLog, oBabelLog)
                Case valdeNia.BabelFiles.FileType.Avtalegiro
                    bReturnValue = WriteAvtalegiroFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Miderel_SE_Plusgirot_FakturabetalningService
                    bReturnValue = WriteMiderel_SE_Plusgirot_Fakturabetalning(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo, sVB_CompanyNo, sVB_AdditionalID, sVB_ClientNo, oExternalUpdateConnection, oExternalReadConnection)
                Case valdeNia.BabelFiles.FileType.Total_IN
                    bReturnValue = WriteTotalInFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_AdditionalID, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.SEB_Sisu
                    bReturnValue = WriteSEB_Sisu(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_AdditionalID)
                Case valdeNia.BabelFiles.FileType.MiderelCorporateFilePayments
                    bReturnValue = WriteCorporateFilePayments(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, iVB_FilenameInNo, sVB_CompanyNo, sVB_AdditionalID, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.KAR_kontovask_Nets_AccountOwner, valdeNia.BabelFiles.FileType.KAR_kontovask_Nets_AccountPayment
                    bReturnValue = WriteKAR_Kontovask_Nets(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, iExportFormat)
                Case valdeNia.BabelFiles.FileType.Valrobex_kontovask
                    bReturnValue = WriteValrobex_Kontovask(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.BGAutogiro
                    bReturnValue = WriteBGAutogiroFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_AdditionalID, sSpecial)
                Case valdeNia.BabelFiles.FileType.JPMorgan_Norway
                    bReturnValue = WriteJPMorgan_Norway(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_CompanyNo, sVB_ClientNo, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.HSBC_SG_ACH
                    bReturnValue = WriteHSBC_SG_ACH(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_CompanyNo, sVB_Branch)
                Case valdeNia.BabelFiles.FileType.RENLENEX_SG
                    bReturnValue = WriteRENLENEX_SG_Giro(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_CompanyNo, sVB_Branch)
                Case valdeNia.BabelFiles.FileType.PowerOfficeGo
                    bReturnValue = Write_PowerOfficeGo(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.NavigaIncoming
                    ' The last argument is True only when TypeofRecords equals OCRonly. For
                    ' AllRecords, the default, it is False.
                    bReturnValue = Write_NavigaIncoming(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sSpecial, sVB_ClientNo, eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly)
                    ' VB's And evaluates both sides. The backup runs only for this Special value
                    ' and only after the writer returned True.
                    If UCase(sSpecial) = "SOLVETRO_INNBETALINGER" And bReturnValue Then
                        ' Reads the backup folder from the collection's VB_Profile. Any exception
                        ' here is handled by the same Catch as a writer error.
                        SOLVETRO_Backup(sFILE_Name, oBabelFiles.VB_Profile.BackupPath)
                    End If
                Case valdeNia.BabelFiles.FileType.SI_XML
                    bReturnValue = WriteSI_Invoice(oBabelFiles, bVB_MultiFiles, iVB_Format_ID, sFILE_Name, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.SGClientCSVOCROnly
                    ' These two cases use the same writer and pass a fixed record type each,
                    ' ignoring the TypeofRecords property.
                    bReturnValue = WriteSGClientCSV(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, valdeNia.BabelFiles.TypeofRecords.OCRonly)
                Case valdeNia.BabelFiles.FileType.SGClientCSVNotOCR
                    bReturnValue = WriteSGClientCSV(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, valdeNia.BabelFiles.TypeofRecords.NotOcr)
                Case valdeNia.BabelFiles.FileType.SG_DirekteBetalingsbrev
                    bReturnValue = WriteSG_DirekteBetalingsbrev(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, eTypeofRecords)
                Case valdeNia.BabelFiles.FileType.SG_SaldoFil_Aq_CSV, valdeNia.BabelFiles.FileType.SG_SaldoFil_Aq_Fixed, valdeNia.BabelFiles.FileType.SG_SaldoFil_Kunde
                    bReturnValue = WriteQuaneRia_SaldoKunde(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, iExportFormat, sSpecial)
                Case valdeNia.BabelFiles.FileType.SG_FakturaHistorikFil_Aq, valdeNia.BabelFiles.FileType.SG_FakturaHistorikkFil_Kunde, valdeNia.BabelFiles.FileType.SG_FakturaFil_Aq_CSV
                    bReturnValue = WriteQuaneRia_FakturaHistorikkKunde(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, iExportFormat)
                Case valdeNia.BabelFiles.FileType.SG_0000778_TalviRa, valdeNia.BabelFiles.FileType.SG_0000127_MelnoVexFactoring, valdeNia.BabelFiles.FileType.SG_0001327_PelleVexFactoring, valdeNia.BabelFiles.FileType.SG_0004889_ValmevelFactoring, valdeNia.BabelFiles.FileType.SG_0004193_PeldeRoFactoring, valdeNia.BabelFiles.FileType.SG_0001471_DalrorelFactoring, valdeNia.BabelFiles.FileType.SG_ZenvaLia_Factoring, valdeNia.BabelFiles.FileType.SG_0001217_ZennonoFactoring, valdeNia.BabelFiles.FileType.SG_0000032_TalviRaSYD
                    ' Nine factoring formats share this writer, and iExportFormat is not among its
                    ' arguments.
                    bReturnValue = WriteSGFinans_Fakturafil(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.SG_0000127_MelnoVexCustomer, valdeNia.BabelFiles.FileType.SG_0001471_DalrorelCustomer
                    bReturnValue = WriteSGFinans_Kundefil(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, sSpecial)
                Case valdeNia.BabelFiles.FileType.Database_Innbetaling
                    bReturnValue = WriteDatabase_Innbetaling(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, eTypeofRecords)
                Case valdeNia.BabelFiles.FileType.PelnoVik_BackPayment
                    ' Receives only the collection, with no file name, format identifier or
                    ' account.
                    bReturnValue = PrepareAndWriteBackpaymentFile(oBabelFiles)
                Case valdeNia.BabelFiles.FileType.OneTimeFormat
                    bReturnValue = WriteOneTimeFormat(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, iExportFormat)
                Case valdeNia.BabelFiles.FileType.ReportOnly
                    ' Nothing is written; the reports are made by the caller.
                    bReturnValue = True
                Case valdeNia.BabelFiles.FileType.CREMULIntern
                    ' Receives only the collection and the output name.
                    bReturnValue = WriteCREMULInternFile(oBabelFiles, sFILE_Name)
                Case valdeNia.BabelFiles.FileType.ISS_SDV
                    bReturnValue = WriteExcelCSV_SDV(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, sSpecial)
                Case valdeNia.BabelFiles.FileType.LHLEkstern
                    bReturnValue = WriteGARRALIXEkstern(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.SRI_AccessReturn
                    bReturnValue = WriteQUARAREL_AccessReturn(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.BriraRix
                    bReturnValue = WriteWinOrg(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.QXLOCR
                    bReturnValue = WriteQXLOCR(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.pgs
                    bReturnValue = WriteVALMELORReturn(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Visma_Global, valdeNia.BabelFiles.FileType.WritePolitietsFellesForbund_Visma_Global
                    ' Two formats share this writer, and iExportFormat is not passed.
                    bReturnValue = WriteVisma_Global(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, iVB_FilenameInNo, sSpecial)
                Case valdeNia.BabelFiles.FileType.Visma_Business
                    ' The last argument is True only when TypeofRecords equals OCRonly.
                    bReturnValue = WriteVisma_Business(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, eTypeofRecords = valdeNia.BabelFiles.TypeofRecords.OCRonly)
                Case valdeNia.BabelFiles.FileType.Albelio_XML
                    bReturnValue = WriteAlbelio_XML(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.VelraRa
                    bReturnValue = WriteVelraRa(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Garnoto_K90, valdeNia.BabelFiles.FileType.Garnoto_K90_Utland, valdeNia.BabelFiles.FileType.Garnoto_K90GL
                    ' The three K90 formats share one writer, which receives the record type and
                    ' posting option but not the format.
                    bReturnValue = WriteGarnoto_K90(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, eTypeofRecords, bPostAgainstObservationAccount)
                Case valdeNia.BabelFiles.FileType.VelrizaIncomingOCR
                    ' The only writer in this Select handed the fields behind
                    ' NoOfTransactionsExported and AmountExported.
                    bReturnValue = WriteVelrizaIncomingOCR(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_ClientNo, nNoOfTransactionsExported, nAmountExported)
                Case valdeNia.BabelFiles.FileType.SI_SIRI
                    bReturnValue = WriteSI_SIRI(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, eTypeofRecords)
                Case valdeNia.BabelFiles.FileType.Politiets_CSV
                    bReturnValue = WritePolitiets_CSV(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.AIG_Account
                    bReturnValue = WriteLANVORA_Kontoinfo(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID)
                Case valdeNia.BabelFiles.FileType.CyroroInnbet
                    bReturnValue = WriteCyroro(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Zalvozo_fondene
                    bReturnValue = WriteZalvozo_fondene(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Velvirel
                    bReturnValue = WriteVelvirel(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, eTypeofRecords)
                Case valdeNia.BabelFiles.FileType.Zenrevel_Retur
                    bReturnValue = WriteZenrevelRetur(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Silver_XML
                    bReturnValue = WriteSilver_XML(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Valrobex_S2000_BANSTA
                    bReturnValue = WriteValrobex_S2000_BANSTA(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Valrobex_S2000_DEBMUL
                    bReturnValue = WriteValrobex_S2000_DEBMUL(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Valrobex_S2000_CREMUL
                    bReturnValue = WriteValrobex_S2000_CREMUL(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, sVB_REF_Own, bLog, oBabelLog, sSpecial)
                Case valdeNia.BabelFiles.FileType.Valrobex_S2000_CONTRL
                    bReturnValue = WriteValrobex_S2000_CONTRL(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Valrobex_S2000_FINSTA
                    bReturnValue = WriteValrobex_S2000_FINSTA(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Axapta_Hands
                    ' The target variant is passed as a fixed string rather than taken from a
                    ' property.
                    bReturnValue = WriteAxapta_ColumbusITandHands(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, "HANDS")
                Case valdeNia.BabelFiles.FileType.RalnoFen_CREMUL
                    bReturnValue = WriteRalnoFen_CREMUL(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, sVB_REF_Own, bLog, oBabelLog, sSpecial)
                Case valdeNia.BabelFiles.FileType.Formula_B9000, valdeNia.BabelFiles.FileType.Navision_DradeVio
                    ' Two formats share this writer and are told apart by iExportFormat.
                    bReturnValue = WriteFormula_B900BPelnoVik_InnbetalingFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, iExportFormat, sSpecial)
                Case valdeNia.BabelFiles.FileType.Valrobex_Utbytte
                    bReturnValue = WriteValrobexUtbytteReturn(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.EvdarelInkasso_TNT
                    bReturnValue = WriteEvdarelInkasso_TNT(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.INS2000, valdeNia.BabelFiles.FileType.NHC_Philippines
                    ' The final Boolean is True only for NHC_Philippines, which separates it from
                    ' INS2000.
                    bReturnValue = WriteINS2000(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, iExportFormat = valdeNia.BabelFiles.FileType.NHC_Philippines)
                Case valdeNia.BabelFiles.FileType.OdinFakeExport
                    bReturnValue = WriteRalnebexFakeExport(oBabelFiles)
                Case valdeNia.BabelFiles.FileType.XML_Gardavex
                    ' Totals are added to the collection before the XML writer runs on it.
                    GardavexAddTotalsToFenvirexFile(oBabelFiles)
                    bReturnValue = WriteXML_Gardavex(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_ClientNo, sSpecial)
                Case valdeNia.BabelFiles.FileType.AccountControl
                    bReturnValue = WriteAccountControl(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Garnenix_XLS
                    bReturnValue = Write_GarnenixXLSFile(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.DRADERA_Ax
                    bReturnValue = WriteDRADERA_Ax(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.CremulSplitted
                    ' The split writers take no MultiFiles flag, but they do receive the overwrite
                    ' and warning flags.
                    bReturnValue = Write_CremulSplitted(oBabelFiles, sFILE_Name, iVB_Format_ID, bFILE_OverWrite, bFILE_WarningIfExists)
                Case valdeNia.BabelFiles.FileType.eFaktura_b2b_Splitted
                    bReturnValue = Write_eFaktura_b2b_Splitted(oBabelFiles, sFILE_Name, iVB_Format_ID, bFILE_OverWrite, bFILE_WarningIfExists)
                Case valdeNia.BabelFiles.FileType.Wachovia_820_Receivables
                    bReturnValue = WriteWachovia_820_Receivables(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sVB_CompanyNo, nSequenceNumberStart, nSequenceNumberEnd)
                Case valdeNia.BabelFiles.FileType.eGlobal
                    bReturnValue = WriteeGlobal(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Connect_WCF
                    bReturnValue = WriteConnect_WCF_Inkasso(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_AdditionalID, sVB_ClientNo, sSpecial, bPostAgainstObservationAccount)
                Case valdeNia.BabelFiles.FileType.Connect_WCF_Remit
                    bReturnValue = WriteConnect_WCF_Remit_Update(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Valletec_IFS
                    bReturnValue = WriteValletecIFS(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.Ins2000_Instech_InPayment
                    bReturnValue = WriteIns2000_InPayment(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Archer_US_CSV
                    bReturnValue = Write_Archer_US_CSV(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sSpecial)
                Case valdeNia.BabelFiles.FileType.MellaRio
                    bReturnValue = WriteMellaRio_XML(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.NetSuite
                    bReturnValue = Write_NetSuite_csv(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, sSpecial)
                Case valdeNia.BabelFiles.FileType.MySoftCRM
                    bReturnValue = WriteMySoftCRM(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.XLedger
                    bReturnValue = WriteXLedger(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, iVB_FilenameInNo, sSpecial)
                Case valdeNia.BabelFiles.FileType.ApticIPCXML
                    bReturnValue = WriteApticIPCXML(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, bPostAgainstObservationAccount, sSpecial, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Maconomy
                    bReturnValue = WriteMaconomy(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo, iVB_FilenameInNo, sSpecial, eTypeofRecords)
                Case valdeNia.BabelFiles.FileType.RennoRen_Matched
                    ' No output name is passed to this writer.
                    bReturnValue = WriteRennoRen_MatchedToKAF(oBabelFiles, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.RennoRen_UnMatched
                    bReturnValue = WriteRennoRen_UnMatched(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_ClientNo)
                Case valdeNia.BabelFiles.FileType.Auth002_Melvario
                    ' The only call here that uses the file set through the BabelFile property.
                    bReturnValue = WriteAuth002_Melvario(oBabelFileExport, oBabelFiles, bVB_MultiFiles, iVB_Format_ID, sFILE_Name, sVB_I_Account, sVB_ClientNo, iExportFormat)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_Basware, valdeNia.BabelFiles.FileType.ValrobexJDE_Basware_XML
                    ' One writer serves three families of formats, chosen by the literal passed
                    ' last: "Basware" here, "FileNet" and "P2000" below.
                    bReturnValue = WriteValrobexJDE_Basware_SUGL(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, "Basware")
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_FileNet, valdeNia.BabelFiles.FileType.ValrobexJDE_FileNet_XLedger
                    bReturnValue = WriteValrobexJDE_Basware_SUGL(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, "FileNet")
                    ' The address file is written only after the first file succeeds, and its
                    ' result replaces bReturnValue. If the first write fails, False is kept.
                    If bReturnValue Then
                        bReturnValue = WriteValrobexJDE_Filenet_Address(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                    End If
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_P2000, valdeNia.BabelFiles.FileType.ValrobexJDE_P2000_NY, valdeNia.BabelFiles.FileType.ValrobexJDE_P2000_XLedger
                    bReturnValue = WriteValrobexJDE_Basware_SUGL(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, "P2000")
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_HB01, valdeNia.BabelFiles.FileType.ValrobexJDE_HB01_H1, valdeNia.BabelFiles.FileType.ValrobexJDE_CSV_S12, valdeNia.BabelFiles.FileType.ValrobexF2100_SE_DK
                    bReturnValue = WriteValrobexJDE_S12GL(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_GL02b, valdeNia.BabelFiles.FileType.ValrobexJDE_F2100_SE_DK_GL02b, valdeNia.BabelFiles.FileType.ValrobexJDE_GL02b_Input
                    bReturnValue = WriteValrobexJDE_GL02b(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_GL02_SYS
                    bReturnValue = WriteValrobexJDE_GL02_SYS(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_GL02_SYSandAP02
                    ' The GL02-SYS writer leaves the AP payments for the AP02 writer.
                    bReturnValue = WriteValrobexJDE_GL02_SYS(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own)
                    If bReturnValue Then
                        ' Runs only if the GL02-SYS write returned True. The trailing False is
                        ' fixed for this combined format.
                        bReturnValue = WriteValrobexJDE_AP02(oBabelFiles, bVB_MultiFiles, sFILE_Name, iVB_Format_ID, sVB_I_Account, sVB_REF_Own, False)
                    End If
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_Accounts_XML, valdeNia.BabelFiles.FileType.ValrobexJDE_XLedger_Accounts_XML
                    ' This writer and the XML list writers below take only the collection, the
                    ' MultiFiles flag and the output name.
                    bReturnValue = WriteValrobexJDE_Accounts(oBabelFiles, bVB_MultiFiles, sFILE_Name)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_Costcenters_XML, valdeNia.BabelFiles.FileType.ValrobexJDE_XLedger_Costcenters_XML
                    bReturnValue = WriteValrobexJDE_Costcenters(oBabelFiles, bVB_MultiFiles, sFILE_Name)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_Suppliers_XML, valdeNia.BabelFiles.FileType.ValrobexJDE_XLedger_Suppliers_XML
                    bReturnValue = WriteValrobexJDE_Suppliers(oBabelFiles, bVB_MultiFiles, sFILE_Name)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_UAccounts_XML
                    bReturnValue = WriteValrobexJDE_UAccounts(oBabelFiles, bVB_MultiFiles, sFILE_Name)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_UnderRegnskap_XML, valdeNia.BabelFiles.FileType.ValrobexJDE_XLedger_Underregnskap_XML
                    bReturnValue = WriteValrobexJDE_UnderRegnskap(oBabelFiles, bVB_MultiFiles, sFILE_Name)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_Users_XML
                    bReturnValue = WriteValrobexJDE_Users(oBabelFiles, bVB_MultiFiles, sFILE_Name)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_AdvancedPermissions_XML
                    bReturnValue = WriteValrobexJDE_AdvancedPermissions(oBabelFiles, bVB_MultiFiles, sFILE_Name)
                Case valdeNia.BabelFiles.FileType.ValrobexJDE_AdvancedPermissionsXLedger_XML
                    bReturnValue = WriteValrobexJDE_AdvancedPermissions_XLedger(oBabelFiles, bVB_MultiFiles, sFILE_Name)

                ' The raise happens inside the Try, so with ERR_UseErrorObject False, Export
                ' returns False with ERR_Number 10019.
                Case Else
                    ' No writer for this format
                    Err.Raise(10019, "Export", LRS(10019))
            End Select

        Catch ex As Exception
            ' Throw with no operand rethrows the caught exception, keeping its original stack
            ' trace.
            If bERR_UseErrorObject Then
                Throw
            End If
            ' Err.Number reflects the caught exception. For the Case Else raise it is 10019.
            lERR_Number = Err.Number
            sERR_Message = ex.Message
            bReturnValue = False
        End Try

        ' True only when the chosen writer, or the ReportOnly case, reported success and no
        ' exception occurred.
        Return bReturnValue

    End Function

    ''' <summary>
    ''' Appends the text of every imported line whose Qualifier equals iQualifier to sFilenameOut,
    ''' in collection order.
    ''' </summary>
    Private Function WriteCargoImportedLines(ByRef oCargo As valdeNia.Cargo, ByRef sFilenameOut As String, ByRef iQualifier As Short)
        Dim oImportedLine As valdeNia.ImportedLine
        Dim oImportedLines As valdeNia.ImportedLines
        ' As New creates the object at declaration, so oFs is not Nothing until it is released at
        ' the end.
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream

        ' With no cargo or no imported lines, the output file is neither opened nor created.
        If Not oCargo Is Nothing Then
            ' A cargo with no ImportedLines collection is treated like a missing cargo.
            If Not oCargo.ImportedLines Is Nothing Then
                oImportedLines = oCargo.ImportedLines
                ' ForAppending opens for appending, and True creates the file if it is missing, so
                ' existing content is kept. The file is created even when no line matches the
                ' qualifier.
                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
                ' Lines are written in the order the collection enumerates them.
                For Each oImportedLine In oImportedLines
                    ' Lines with any other qualifier are skipped without being counted.
                    If oImportedLine.Qualifier = iQualifier Then
                        oFile.WriteLine(oImportedLine.Text)
                    End If
                Next oImportedLine
            End If
        End If
        ' oFile stays Nothing when the file was never opened, so the close is skipped in that
        ' case.
        If Not oFile Is Nothing Then
            ' Close flushes the appended lines to disk before the reference is released.
            oFile.Close()
            oFile = Nothing
        End If
        If Not oFs Is Nothing Then
            ' This only drops the reference. There is no file handle left open on this object to
            ' close.
            oFs = Nothing
        End If

    End Function

End Class
