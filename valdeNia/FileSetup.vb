Option Compare Text
''' <summary>
''' Holds one file-processing profile. The constructor sets the defaults, and Load overwrites them
''' from one database row and rebuilds the attached Clients and Reports. Most properties are plain
''' get/set pairs over the private fields, with no checks. Status is the exception, because it
''' merges values instead of replacing them. The class is registered for COM under the ProgId shown.
''' </summary>
<System.Runtime.InteropServices.ProgId("FileSetup_NET.FileSetup")> Public Class FileSetup
    ''' <summary>
    ''' nIndex is public, so it can be changed directly as well as through the Index property.
    ''' </summary>
    Public nIndex As Double
    ''' <summary>
    ''' Backing field for Clients. Load always replaces it with a new collection built from the
    ''' client query. The Clients getter creates an empty one only when this is still Nothing, so
    ''' code inside the class that reads oClients directly can meet Nothing before either has run.
    ''' </summary>
    Dim oClients As Clients
    ''' <summary>
    ''' Backing field for Reports, handled the same way as oClients. Load swaps in a fresh
    ''' collection filled from the Reports table. The getter creates an empty one on first read when
    ''' none is held.
    ''' </summary>
    Dim oReports As Reports
    ''' <summary>
    ''' Load reads this from column 0 before anything else. It is then written into the WHERE
    ''' clauses of both the client query and the report query, and compared with every report row.
    ''' It must therefore hold the loaded ID before either query text is built.
    ''' </summary>
    Dim nFileSetup_ID As Double
    ''' <summary>
    ''' Filled from the Int32 column 1 and narrowed to a Short during the assignment. It starts at
    ''' 0.
    ''' </summary>
    Dim iFormat_ID As Short
    ''' <summary>
    ''' Filled from column 2 with GetInt16. The constructor gives -1 here, but Load overwrites it on
    ''' every call because this column is read without a NULL check.
    ''' </summary>
    Dim iEnum_ID As Short
    ''' <summary>
    ''' Column 3 is read as an Int16 and widened into this Integer. After Load it lies within the
    ''' Short range, even though values set through Bank_ID can use the full Integer range.
    ''' </summary>
    Dim lBank_ID As Integer
    ''' <summary>
    ''' Unlike Bank_ID, this value comes from the floating-point column 104, rounded by CInt. A NULL
    ''' there sets 0 rather than keeping the earlier value.
    ''' </summary>
    Dim lEnumBank_ID As Integer
    ''' <summary>
    ''' Load trims column 4 before storing it here. A NULL leaves the empty string set by the
    ''' constructor.
    ''' </summary>
    Dim sShortName As String
    Dim sDescription As String
    Dim bSilent As Boolean
    ''' <summary>
    ''' Starts at -1. Column 14, read as an Int16, replaces it only when the column is not NULL.
    ''' </summary>
    Dim iFilesetupOut As Short
    Dim sFileNameIn2 As String
    Dim sFileNameIn1 As String
    Dim sFileNameIn3 As String
    Dim bOverWriteIn As Boolean
    Dim bBackupIn As Boolean
    Dim bWarningIn As Boolean
    Dim sFileNameOut2 As String
    Dim sFileNameOut1 As String
    Dim sFileNameOut3 As String
    Dim bWarningOut As Boolean
    Dim bBackupOut As Boolean
    Dim bOverWriteOut As Boolean
    Dim bRemoveOldOut As Boolean
    Dim bNotSplitOnAccount As Boolean
    ''' <summary>
    ''' Starts at PerFilesetup. Load assigns the Int16 from column 30 straight to this enum field,
    ''' with no check that the number names a defined member. Example: a stored 7 becomes an enum
    ''' value of 7 whatever the enum declares.
    ''' </summary>
    Dim eSeqnoType As BabelFiles.SeqnoType
    ''' <summary>
    ''' Both sequence counters are Doubles filled from the Int32 columns 31 and 32. Every Int32
    ''' value is stored exactly, so a stored 2147483647 reads back unchanged.
    ''' </summary>
    Dim nSeqnoTotal As Double
    Dim nSeqNoDay As Double
    Dim sDivision As String
    Dim sCompanyNo As String
    Dim sAdditionalNo As String
    Dim bInfoNewClient As Boolean
    Dim bFromAccountingSystem As Boolean
    Dim bKeepBatch As Boolean
    Dim bCtrlNegative As Boolean
    Dim bCtrlZip As Boolean
    Dim bCtrlKID As Boolean
    Dim bCtrlAccount As Boolean
    Dim bReturnMass As Boolean
    Dim bRejectWrong As Boolean
    Dim bChangeDateDue As Boolean
    Dim bChangeDateAll As Boolean
    Dim bRedoWrong As Boolean
    Dim bClientToScreen As Boolean
    Dim bAccumulation As Boolean
    Dim bClientToPrint As Boolean
    Dim bClientToFile As Boolean
    Dim bClientToMail As Boolean
    Dim bReportToPrint2 As Boolean
    Dim bReportToPrint1 As Boolean
    Dim bReportToPrint3 As Boolean
    Dim bReportToScreen2 As Boolean
    Dim bReportToScreen1 As Boolean
    Dim bReportToScreen3 As Boolean
    ''' <summary>
    ''' Filled from column 58 after vb_Utils.RetrieveIllegalCharactersInString and Trim$, like the
    ''' file names.
    ''' </summary>
    Dim sMessage As String
    ''' <summary>
    ''' Changed only by the constructor and by the Status setter. Load never reads a status from the
    ''' row, so a newly loaded profile reports NoChange until something sets Status.
    ''' </summary>
    Dim eStatus As Profile.CollectionStatus
    Dim sVersion As String
    Dim bEDIFormat As Boolean
    Dim bAutoMatch As Boolean
    Dim bMatchOCR As Boolean
    ''' <summary>
    ''' One of the Short fields that Load resets to 0 when its column is NULL, instead of keeping
    ''' the value it had before the call.
    ''' </summary>
    Dim iShowCorrections As Short
    Dim sFilenameOut4 As String
    Dim iFormatOutID3 As Short
    Dim iFormatOutID1 As Short
    Dim iFormatOutID2 As Short
    Dim iFormatOutID4 As Short
    Dim iMATCHOutAutogiro As Short
    Dim iMATCHOutGL As Short
    Dim iMATCHOutOCR As Short
    Dim iMATCHOutRest As Short
    Dim iDelDays As Short
    Dim bReportAllPayments As Boolean
    Dim iMergePayments As Short
    Dim sPaymentType As String
    Dim bCrypt As Boolean
    Dim bSplitAfter450 As Boolean
    ''' <summary>
    ''' None of the six Setup_ flags is read by Load. The constructor sets Send, Return, NewSend and
    ''' NewReturn to False. InitSend and InitReturn are not assigned there and keep the language
    ''' default of False. All six change only through their properties.
    ''' </summary>
    Dim bSetup_NewSend As Boolean
    Dim bSetup_Send As Boolean
    Dim bSetup_Return As Boolean
    Dim bSetup_NewReturn As Boolean
    Dim bSetup_InitSend As Boolean
    ''' <summary>
    ''' No column of the file setup row feeds this flag, so its value lives only in this object for
    ''' as long as the caller keeps it.
    ''' </summary>
    Public Property Setup_InitSend() As Boolean
        Get
            Setup_InitSend = bSetup_InitSend
        End Get
        Set(ByVal Value As Boolean)
            bSetup_InitSend = Value
        End Set
    End Property
    ''' <summary>
    ''' Like bSetup_InitSend, this field has no explicit default and Load does not touch it.
    ''' </summary>
    Dim bSetup_InitReturn As Boolean
    Public Property Setup_InitReturn() As Boolean
        Get
            Setup_InitReturn = bSetup_InitReturn
        End Get
        Set(ByVal Value As Boolean)
            bSetup_InitReturn = Value
        End Set
    End Property
    ''' <summary>
    ''' Both JCL texts have the @$@ marker turned back into single quotes only when Load reads
    ''' columns 62 and 63. Text assigned through PreJCL or PostJCL is stored exactly as given, with
    ''' no replacement.
    ''' </summary>
    Dim sPostJCL As String
    Dim sPreJCL As String
    Dim sTreatSpecial As String
    Dim bLogOverwrite As Boolean
    Dim bLog As Boolean
    Dim bLogShowStartStop As Boolean
    ''' <summary>
    ''' Held as a Byte and read with GetByte from column 8, so the stored column must be a
    ''' single-byte type. The default is 1.
    ''' </summary>
    Dim nLogType As Byte
    Dim sLogFilename As String
    Dim iLogDetails As Short
    ''' <summary>
    ''' Kept as a Double but filled from the Int32 column 12, so a stored 500 becomes 500.0 with no
    ''' rounding.
    ''' </summary>
    Dim nLogMaxLines As Double
    Dim bNotificationMail As Boolean
    Dim bNotificationPrint As Boolean
    Dim bChargeMeAbroad As Boolean
    Dim bChargeMeDomestic As Boolean
    Dim bChargesFromSetup As Boolean
    Dim bManual As Boolean
    ''' <summary>
    ''' Starts at -1 and is replaced by the Int32 in column 88 only when that column is not NULL.
    ''' </summary>
    Dim lCodeNB As Integer
    ''' <summary>
    ''' Defaults to a single space. Column 89 replaces it exactly as stored, without trimming.
    ''' </summary>
    Dim sExplanationNB As String
    Dim sStructText As String
    Dim iStructInvoicePos As Short
    Dim sStructTextNegative As String
    Dim iStructInvoicePosNegative As Short
    Dim bSplitOCRandFBO As Boolean
    Dim bExtractInfofromKID As Boolean
    ''' <summary>
    ''' Filled from column 98 after vb_Utils.RetrieveIllegalCharactersInString and Trim$.
    ''' </summary>
    Dim sBackUpPath As String
    Dim iAddDays As Short
    Dim sMappingFilename As String
    Dim iSorting As Short
    Dim bUseSignalFile As Boolean
    Dim sFilenameSignalFile As String
    Dim bValidateFormatAtImport As Boolean
    Dim sSpecialMarker As String
    Dim sCurrencyToUse As String
    Dim sDivision2 As String
    Dim bTelepayDebitNO As Boolean
    Dim bCodeNBCurrencyOnly As Boolean
    Dim sStandardPurposeCode As String
    Dim bSplitFiles As Boolean
    ' ISO20022
    Dim bISO20022 As Boolean
    ' XNET 11.11.2013
    Dim sHash As String
    ''' <summary>
    ''' The security settings from here on are read from columns 111 to 118 and trimmed. Of these,
    ''' only the bank public key file name in column 117 also goes through
    ''' vb_Utils.RetrieveIllegalCharactersInString.
    ''' </summary>
    Dim sCypher As String
    Dim bEncrypt As Boolean
    Dim bSign As Boolean
    Dim bSecureEnvelope As Boolean
    Dim sFileNamePublicKey As String
    Dim sFileNameBankPublicKey As String
    Dim sCompression As String
    ' XNET 31.10.2017
    Dim sOurPublicKey As String
    ''' <summary>
    ''' With sOurPublicKey above, these six texts come from columns 119 to 124 in declaration order.
    ''' Each is trimmed and otherwise stored as read.
    ''' </summary>
    Dim sOurPrivateKey As String
    Dim sKeyCreationDate As String
    Dim sSecUserID As String
    Dim sSecPassword As String
    Dim sBANKPublicKey As String
    ' XokNET 13.12.2019
    Dim eFileEncoding As BabelFiles.Encoding
    ' XNET 21.03.2023
    Dim bConfidential As Boolean
    ' xokNET 10.11.2023
    Dim sFilenameSignalFileError As String
    ''' <summary>
    ''' The setter accepts any collection, including Nothing, and replaces the current reference
    ''' without touching the old collection's contents. A later Load replaces whatever was set here.
    ''' </summary>
    Public Property Clients() As Clients
        Get
            ' Clients is never returned as Nothing. A missing collection is created empty on first
            ' read, including after the property was set to Nothing.
            If oClients Is Nothing Then
                oClients = New Clients
            End If
            Clients = oClients
        End Get
        Set(ByVal Value As Clients)
            oClients = Value
        End Set
    End Property
    Public Property Reports() As Reports
        Get
            ' Reports is never returned as Nothing. A missing collection is created empty on first
            ' read, including after the property was set to Nothing.
            If oReports Is Nothing Then
                oReports = New Reports
            End If
            Reports = oReports
        End Get
        Set(ByVal Value As Reports)
            oReports = Value
        End Set
    End Property
    ''' <summary>
    ''' Load never sets this value. It stays 0 unless the caller assigns it here or through the
    ''' public nIndex field, and both paths write the same storage.
    ''' </summary>
    Public Property Index() As Double
        Get
            Index = nIndex
        End Get
        Set(ByVal Value As Double)
            nIndex = Value
        End Set
    End Property
    ''' <summary>
    ''' This is kept as a Double even though Load reads an Int32. Load writes it into SQL text with
    ''' ToString and compares report rows against it.
    ''' </summary>
    Public Property FileSetup_ID() As Double
        Get
            FileSetup_ID = nFileSetup_ID
        End Get
        Set(ByVal Value As Double)
            ' Changing the ID after Load does not refresh Clients or Reports. They keep the rows
            ' that the queries built with the earlier ID returned.
            nFileSetup_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' Load fills this from column 1. The Short type limits it to -32768 to 32767, whether the
    ''' value comes from the row or is set here.
    ''' </summary>
    Public Property Format_ID() As Short
        Get
            Format_ID = iFormat_ID
        End Get
        Set(ByVal Value As Short)
            iFormat_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 2 overwrites this on every Load, so the -1 default survives only on profiles that are
    ''' never loaded.
    ''' </summary>
    Public Property Enum_ID() As Short
        Get
            Enum_ID = iEnum_ID
        End Get
        Set(ByVal Value As Short)
            iEnum_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' Load fills this from the Int16 column 3. Values set here can use the full Integer range.
    ''' </summary>
    Public Property Bank_ID() As Integer
        Get
            Bank_ID = lBank_ID
        End Get
        Set(ByVal Value As Integer)
            lBank_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 104 fills this after rounding. A NULL column resets it to 0, even when a value was
    ''' set here before Load ran.
    ''' </summary>
    Public Property EnumBank_ID() As Integer
        Get
            EnumBank_ID = lEnumBank_ID
        End Get
        Set(ByVal Value As Integer)
            lEnumBank_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 4 is trimmed on Load. A value set here is stored untrimmed.
    ''' </summary>
    Public Property ShortName() As String
        Get
            ShortName = sShortName
        End Get
        Set(ByVal Value As String)
            sShortName = Value
        End Set
    End Property
    ''' <summary>
    ''' When the text came from Load, it is returned with the single quotes already restored from
    ''' the @$@ marker.
    ''' </summary>
    Public Property PreJCL() As String
        Get
            PreJCL = sPreJCL
        End Get
        Set(ByVal Value As String)
            sPreJCL = Value
        End Set
    End Property
    Public Property PostJCL() As String
        Get
            PostJCL = sPostJCL
        End Get
        Set(ByVal Value As String)
            sPostJCL = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 64, stored exactly as read, without trimming.
    ''' </summary>
    Public Property TreatSpecial() As String
        Get
            TreatSpecial = sTreatSpecial
        End Get
        Set(ByVal Value As String)
            sTreatSpecial = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = sDescription
        End Get
        Set(ByVal Value As String)
            sDescription = Value
        End Set
    End Property
    Public Property Silent() As Boolean
        Get
            Silent = bSilent
        End Get
        Set(ByVal Value As Boolean)
            bSilent = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 7. The remaining log settings follow in columns 8 to 13: type, file name, overwrite,
    ''' start and stop display, maximum lines and details.
    ''' </summary>
    Public Property Log() As Boolean
        Get
            Log = bLog
        End Get
        Set(ByVal Value As Boolean)
            bLog = Value
        End Set
    End Property
    Public Property LogOverwrite() As Boolean
        Get
            LogOverwrite = bLogOverwrite
        End Get
        Set(ByVal Value As Boolean)
            bLogOverwrite = Value
        End Set
    End Property
    Public Property LogShowStartStop() As Boolean
        Get
            LogShowStartStop = bLogShowStartStop
        End Get
        Set(ByVal Value As Boolean)
            bLogShowStartStop = Value
        End Set
    End Property
    Public Property LogType() As Byte
        Get
            LogType = nLogType
        End Get
        Set(ByVal Value As Byte)
            nLogType = Value
        End Set
    End Property
    Public Property LogMaxLines() As Double
        Get
            LogMaxLines = nLogMaxLines
        End Get
        Set(ByVal Value As Double)
            nLogMaxLines = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled from the Int32 column 13 and narrowed to a Short on Load.
    ''' </summary>
    Public Property LogDetails() As Short
        Get
            LogDetails = iLogDetails
        End Get
        Set(ByVal Value As Short)
            iLogDetails = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 9 passes through vb_Utils.RetrieveIllegalCharactersInString and Trim$ before it is
    ''' stored. A NULL keeps the default log file name from the constructor.
    ''' </summary>
    Public Property LogFilename() As String
        Get
            LogFilename = sLogFilename
        End Get
        Set(ByVal Value As String)
            sLogFilename = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 14. The -1 default is kept when the column is NULL.
    ''' </summary>
    Public Property FileSetupOut() As Short
        Get
            FileSetupOut = iFilesetupOut
        End Get
        Set(ByVal Value As Short)
            iFilesetupOut = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 15 to 17 fill the three input names in order. Each is cleaned and trimmed the same
    ''' way.
    ''' </summary>
    Public Property FileNameIn1() As String
        Get
            FileNameIn1 = sFileNameIn1
        End Get
        Set(ByVal Value As String)
            sFileNameIn1 = Value
        End Set
    End Property
    Public Property FileNameIn2() As String
        Get
            FileNameIn2 = sFileNameIn2
        End Get
        Set(ByVal Value As String)
            sFileNameIn2 = Value
        End Set
    End Property
    Public Property FileNameIn3() As String
        Get
            FileNameIn3 = sFileNameIn3
        End Get
        Set(ByVal Value As String)
            sFileNameIn3 = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 19, which sits between BackupIn (18) and OverWriteIn (20) in the row. The SELECT must
    ''' keep that order.
    ''' </summary>
    Public Property Manual() As Boolean
        Get
            Manual = bManual
        End Get
        Set(ByVal Value As Boolean)
            bManual = Value
        End Set
    End Property
    Public Property BackupIn() As Boolean
        Get
            BackupIn = bBackupIn
        End Get
        Set(ByVal Value As Boolean)
            bBackupIn = Value
        End Set
    End Property
    Public Property OverWriteIn() As Boolean
        Get
            OverWriteIn = bOverWriteIn
        End Get
        Set(ByVal Value As Boolean)
            bOverWriteIn = Value
        End Set
    End Property
    Public Property WarningIn() As Boolean
        Get
            WarningIn = bWarningIn
        End Get
        Set(ByVal Value As Boolean)
            bWarningIn = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 22 to 24 fill the three output names. The fourth output name comes much later in the
    ''' row, from column 71.
    ''' </summary>
    Public Property FileNameOut1() As String
        Get
            FileNameOut1 = sFileNameOut1
        End Get
        Set(ByVal Value As String)
            sFileNameOut1 = Value
        End Set
    End Property
    Public Property FileNameOut2() As String
        Get
            FileNameOut2 = sFileNameOut2
        End Get
        Set(ByVal Value As String)
            sFileNameOut2 = Value
        End Set
    End Property
    Public Property FileNameOut3() As String
        Get
            FileNameOut3 = sFileNameOut3
        End Get
        Set(ByVal Value As String)
            sFileNameOut3 = Value
        End Set
    End Property
    Public Property BackupOut() As Boolean
        Get
            BackupOut = bBackupOut
        End Get
        Set(ByVal Value As Boolean)
            bBackupOut = Value
        End Set
    End Property
    Public Property OverWriteOut() As Boolean
        Get
            OverWriteOut = bOverWriteOut
        End Get
        Set(ByVal Value As Boolean)
            bOverWriteOut = Value
        End Set
    End Property
    Public Property WarningOut() As Boolean
        Get
            WarningOut = bWarningOut
        End Get
        Set(ByVal Value As Boolean)
            bWarningOut = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 28, followed by NotSplitOnAccount in column 29.
    ''' </summary>
    Public Property RemoveOldOut() As Boolean
        Get
            RemoveOldOut = bRemoveOldOut
        End Get
        Set(ByVal Value As Boolean)
            bRemoveOldOut = Value
        End Set
    End Property
    Public Property NotSplitOnAccount() As Boolean
        Get
            NotSplitOnAccount = bNotSplitOnAccount
        End Get
        Set(ByVal Value As Boolean)
            bNotSplitOnAccount = Value
        End Set
    End Property
    Public Property SeqnoType() As BabelFiles.SeqnoType
        Get
            SeqnoType = eSeqnoType
        End Get
        Set(ByVal Value As BabelFiles.SeqnoType)
            eSeqnoType = Value
        End Set
    End Property
    Public Property SeqNoTotal() As Double
        Get
            SeqNoTotal = nSeqnoTotal
        End Get
        Set(ByVal Value As Double)
            nSeqnoTotal = Value
        End Set
    End Property
    Public Property SeqNoDay() As Double
        Get
            SeqNoDay = nSeqNoDay
        End Get
        Set(ByVal Value As Double)
            nSeqNoDay = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 33, trimmed. Division2 is a separate value that comes from column 106.
    ''' </summary>
    Public Property Division() As String
        Get
            Division = sDivision
        End Get
        Set(ByVal Value As String)
            sDivision = Value
        End Set
    End Property
    ''' <summary>
    ''' CompanyNo and AdditionalNo, columns 34 and 35, are stored without trimming, so any padding
    ''' in the database stays in these values.
    ''' </summary>
    Public Property CompanyNo() As String
        Get
            CompanyNo = sCompanyNo
        End Get
        Set(ByVal Value As String)
            sCompanyNo = Value
        End Set
    End Property
    Public Property AdditionalNo() As String
        Get
            AdditionalNo = sAdditionalNo
        End Get
        Set(ByVal Value As String)
            sAdditionalNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 36, followed by InfoNewClient (37) and KeepBatch (38).
    ''' </summary>
    Public Property FromAccountingSystem() As Boolean
        Get
            FromAccountingSystem = bFromAccountingSystem
        End Get
        Set(ByVal Value As Boolean)
            bFromAccountingSystem = Value
        End Set
    End Property
    Public Property InfoNewClient() As Boolean
        Get
            InfoNewClient = bInfoNewClient
        End Get
        Set(ByVal Value As Boolean)
            bInfoNewClient = Value
        End Set
    End Property
    Public Property KeepBatch() As Boolean
        Get
            KeepBatch = bKeepBatch
        End Get
        Set(ByVal Value As Boolean)
            bKeepBatch = Value
        End Set
    End Property
    ''' <summary>
    ''' The four control flags come from columns 39 to 42 in the order Negative, Zip, Account, KID.
    ''' That order differs from the order in which their properties appear in this class.
    ''' </summary>
    Public Property CtrlNegative() As Boolean
        Get
            CtrlNegative = bCtrlNegative
        End Get
        Set(ByVal Value As Boolean)
            bCtrlNegative = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 61 is read well after the other flags in this group. A NULL keeps the default True.
    ''' </summary>
    Public Property ReturnMass() As Boolean
        Get
            ReturnMass = bReturnMass
        End Get
        Set(ByVal Value As Boolean)
            bReturnMass = Value
        End Set
    End Property
    Public Property CtrlZip() As Boolean
        Get
            CtrlZip = bCtrlZip
        End Get
        Set(ByVal Value As Boolean)
            bCtrlZip = Value
        End Set
    End Property
    Public Property CtrlAccount() As Boolean
        Get
            CtrlAccount = bCtrlAccount
        End Get
        Set(ByVal Value As Boolean)
            bCtrlAccount = Value
        End Set
    End Property
    Public Property CtrlKID() As Boolean
        Get
            CtrlKID = bCtrlKID
        End Get
        Set(ByVal Value As Boolean)
            bCtrlKID = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 43 and 44 hold ChangeDateDue and ChangeDateAll. RejectWrong (45) and RedoWrong (46)
    ''' follow them.
    ''' </summary>
    Public Property ChangeDateDue() As Boolean
        Get
            ChangeDateDue = bChangeDateDue
        End Get
        Set(ByVal Value As Boolean)
            bChangeDateDue = Value
        End Set
    End Property
    Public Property ChangeDateAll() As Boolean
        Get
            ChangeDateAll = bChangeDateAll
        End Get
        Set(ByVal Value As Boolean)
            bChangeDateAll = Value
        End Set
    End Property
    Public Property RejectWrong() As Boolean
        Get
            RejectWrong = bRejectWrong
        End Get
        Set(ByVal Value As Boolean)
            bRejectWrong = Value
        End Set
    End Property
    Public Property RedoWrong() As Boolean
        Get
            RedoWrong = bRedoWrong
        End Get
        Set(ByVal Value As Boolean)
            bRedoWrong = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 47, just before the four client output flags.
    ''' </summary>
    Public Property Accumulation() As Boolean
        Get
            Accumulation = bAccumulation
        End Get
        Set(ByVal Value As Boolean)
            bAccumulation = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 48 to 51 fill the four client output flags in the order Screen, Print, File, Mail.
    ''' </summary>
    Public Property ClientToScreen() As Boolean
        Get
            ClientToScreen = bClientToScreen
        End Get
        Set(ByVal Value As Boolean)
            bClientToScreen = Value
        End Set
    End Property
    Public Property ClientToPrint() As Boolean
        Get
            ClientToPrint = bClientToPrint
        End Get
        Set(ByVal Value As Boolean)
            bClientToPrint = Value
        End Set
    End Property
    Public Property ClientToFile() As Boolean
        Get
            ClientToFile = bClientToFile
        End Get
        Set(ByVal Value As Boolean)
            bClientToFile = Value
        End Set
    End Property
    Public Property ClientToMail() As Boolean
        Get
            ClientToMail = bClientToMail
        End Get
        Set(ByVal Value As Boolean)
            bClientToMail = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 52 to 54 fill ReportToPrint1 to 3, and columns 55 to 57 fill ReportToScreen1 to 3.
    ''' </summary>
    Public Property ReportToPrint1() As Boolean
        Get
            ReportToPrint1 = bReportToPrint1
        End Get
        Set(ByVal Value As Boolean)
            bReportToPrint1 = Value
        End Set
    End Property
    Public Property ReportToPrint2() As Boolean
        Get
            ReportToPrint2 = bReportToPrint2
        End Get
        Set(ByVal Value As Boolean)
            bReportToPrint2 = Value
        End Set
    End Property
    Public Property ReportToPrint3() As Boolean
        Get
            ReportToPrint3 = bReportToPrint3
        End Get
        Set(ByVal Value As Boolean)
            bReportToPrint3 = Value
        End Set
    End Property
    Public Property ReportToScreen1() As Boolean
        Get
            ReportToScreen1 = bReportToScreen1
        End Get
        Set(ByVal Value As Boolean)
            bReportToScreen1 = Value
        End Set
    End Property
    Public Property ReportToScreen2() As Boolean
        Get
            ReportToScreen2 = bReportToScreen2
        End Get
        Set(ByVal Value As Boolean)
            bReportToScreen2 = Value
        End Set
    End Property
    Public Property ReportToScreen3() As Boolean
        Get
            ReportToScreen3 = bReportToScreen3
        End Get
        Set(ByVal Value As Boolean)
            bReportToScreen3 = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the other properties, Status does not simply replace the value. It merges each new
    ''' value into the status already recorded, so a series of updates keeps the strongest change
    ''' seen.
    ''' </summary>
    Public Property Status() As Profile.CollectionStatus
        Get
            ' Reading returns the merged status as it stands and does not reset it. Only a set to
            ' NoChange, or a new object, starts the merge over.
            Status = eStatus
        End Get
        Set(ByVal Value As Profile.CollectionStatus)
            ' Must add a repriorization on status, for instance:
            ' If status is noChange and SeqNo has changed then the status must be "changed"
            ' Otherwise will repeated status-information overwrite previous status!

            If Value = Profile.CollectionStatus.NoChange Then
                ' NoChange is the only value that can lower the status. It always resets whatever
                ' was recorded before, and every other value can only keep or raise it.
                eStatus = Profile.CollectionStatus.NoChange
            Else

                ' SeqNoChange and ChangeUnder are merged rather than ranked: either one arriving
                ' on top of the other yields Changed. Example: NoChange, then SeqNoChange gives
                ' SeqNoChange, and a following ChangeUnder gives Changed.
                If Value = Profile.CollectionStatus.SeqNoChange Then
                    ' From NoChange the incoming SeqNoChange is taken as is. From Changed, or from
                    ' any status other than ChangeUnder, the current value stays.
                    If eStatus = Profile.CollectionStatus.NoChange Then
                        eStatus = Profile.CollectionStatus.SeqNoChange
                    ElseIf eStatus = Profile.CollectionStatus.Changed Then
                        '--- Keep value as it is...
                    ElseIf eStatus = Profile.CollectionStatus.ChangeUnder Then
                        ' Status is Changed from 'SeqNoChange' and 'ChangeUnder'
                        eStatus = Profile.CollectionStatus.Changed
                    Else
                        ' keep value as Is...
                    End If
                ElseIf Value = Profile.CollectionStatus.ChangeUnder Then
                    ' This mirrors the SeqNoChange branch above with the two roles swapped. From
                    ' NoChange it takes ChangeUnder, from SeqNoChange it goes to Changed, and
                    ' otherwise it keeps the current value.
                    If eStatus = Profile.CollectionStatus.NoChange Then
                        eStatus = Profile.CollectionStatus.ChangeUnder
                    ElseIf eStatus = Profile.CollectionStatus.Changed Then
                        '--- Keep value as it is...
                    ElseIf eStatus = Profile.CollectionStatus.SeqNoChange Then
                        ' Status is Changed from 'SeqNoChange' and 'ChangeUnder'
                        eStatus = Profile.CollectionStatus.Changed
                    Else
                        ' keep value as Is...
                    End If
                Else
                    ' All other values are compared by their numeric enum value, so a status with
                    ' a lower number never overwrites one with a higher number.
                    If Value > eStatus Then eStatus = Value
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Columns 65 and 66 fill AutoMatch and MatchOCR in that order.
    ''' </summary>
    Public Property AutoMatch() As Boolean
        Get
            AutoMatch = bAutoMatch
        End Get
        Set(ByVal Value As Boolean)
            bAutoMatch = Value
        End Set
    End Property
    Public Property MatchOCR() As Boolean
        Get
            MatchOCR = bMatchOCR
        End Get
        Set(ByVal Value As Boolean)
            bMatchOCR = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 67. A NULL resets this to 0 during Load.
    ''' </summary>
    Public Property ShowCorrections() As Short
        Get
            ShowCorrections = iShowCorrections
        End Get
        Set(ByVal Value As Short)
            iShowCorrections = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 68, stored without trimming.
    ''' </summary>
    Public Property PaymentType() As String
        Get
            PaymentType = sPaymentType
        End Get
        Set(ByVal Value As String)
            sPaymentType = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 69, followed by SplitAfter450 in column 70.
    ''' </summary>
    Public Property Crypt() As Boolean
        Get
            Crypt = bCrypt
        End Get
        Set(ByVal Value As Boolean)
            bCrypt = Value
        End Set
    End Property
    Public Property SplitAfter450() As Boolean
        Get
            SplitAfter450 = bSplitAfter450
        End Get
        Set(ByVal Value As Boolean)
            bSplitAfter450 = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 71, cleaned and trimmed like the other output names.
    ''' </summary>
    Public Property FilenameOut4() As String
        Get
            FilenameOut4 = sFilenameOut4
        End Get
        Set(ByVal Value As String)
            sFilenameOut4 = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 72 to 75 fill FormatOutID1 to 4. Each one becomes 0 when its column is NULL.
    ''' </summary>
    Public Property FormatOutID1() As Short
        Get
            FormatOutID1 = iFormatOutID1
        End Get
        Set(ByVal Value As Short)
            iFormatOutID1 = Value
        End Set
    End Property
    Public Property FormatOutID2() As Short
        Get
            FormatOutID2 = iFormatOutID2
        End Get
        Set(ByVal Value As Short)
            iFormatOutID2 = Value
        End Set
    End Property
    Public Property FormatOutID3() As Short
        Get
            FormatOutID3 = iFormatOutID3
        End Get
        Set(ByVal Value As Short)
            iFormatOutID3 = Value
        End Set
    End Property
    Public Property FormatOutID4() As Short
        Get
            FormatOutID4 = iFormatOutID4
        End Get
        Set(ByVal Value As Short)
            iFormatOutID4 = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 76 to 79 fill GL, OCR, Autogiro and Rest in that order. That order differs from the
    ''' order in which the backing fields are declared.
    ''' </summary>
    Public Property MATCHOutGL() As Short
        Get
            MATCHOutGL = iMATCHOutGL
        End Get
        Set(ByVal Value As Short)
            iMATCHOutGL = Value
        End Set
    End Property
    Public Property MATCHOutOCR() As Short
        Get
            MATCHOutOCR = iMATCHOutOCR
        End Get
        Set(ByVal Value As Short)
            iMATCHOutOCR = Value
        End Set
    End Property
    Public Property MATCHOutAutogiro() As Short
        Get
            MATCHOutAutogiro = iMATCHOutAutogiro
        End Get
        Set(ByVal Value As Short)
            iMATCHOutAutogiro = Value
        End Set
    End Property
    Public Property MATCHOutRest() As Short
        Get
            MATCHOutRest = iMATCHOutRest
        End Get
        Set(ByVal Value As Short)
            iMATCHOutRest = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 80. Its NULL case and its constructor default give different values, 0 and 90.
    ''' </summary>
    Public Property DelDays() As Short
        Get
            DelDays = iDelDays
        End Get
        Set(ByVal Value As Short)
            iDelDays = Value
        End Set
    End Property
    Public Property ReportAllPayments() As Boolean
        Get
            ReportAllPayments = bReportAllPayments
        End Get
        Set(ByVal Value As Boolean)
            bReportAllPayments = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 82. It is reset to 0 when NULL.
    ''' </summary>
    Public Property MergePayments() As Short
        Get
            MergePayments = iMergePayments
        End Get
        Set(ByVal Value As Short)
            iMergePayments = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 83 and 84 fill NotificationMail and NotificationPrint.
    ''' </summary>
    Public Property NotificationMail() As Boolean
        Get
            NotificationMail = bNotificationMail
        End Get
        Set(ByVal Value As Boolean)
            bNotificationMail = Value
        End Set
    End Property
    Public Property NotificationPrint() As Boolean
        Get
            NotificationPrint = bNotificationPrint
        End Get
        Set(ByVal Value As Boolean)
            bNotificationPrint = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 85 to 87 fill ChargeMeDomestic, ChargeMeAbroad and ChargesFromSetup. Domestic
    ''' defaults to True and the other two to False.
    ''' </summary>
    Public Property ChargeMeDomestic() As Boolean
        Get
            ChargeMeDomestic = bChargeMeDomestic
        End Get
        Set(ByVal Value As Boolean)
            bChargeMeDomestic = Value
        End Set
    End Property
    Public Property ChargeMeAbroad() As Boolean
        Get
            ChargeMeAbroad = bChargeMeAbroad
        End Get
        Set(ByVal Value As Boolean)
            bChargeMeAbroad = Value
        End Set
    End Property
    Public Property ChargesFromSetup() As Boolean
        Get
            ChargesFromSetup = bChargesFromSetup
        End Get
        Set(ByVal Value As Boolean)
            bChargesFromSetup = Value
        End Set
    End Property
    Public Property CodeNB() As Integer
        Get
            CodeNB = lCodeNB
        End Get
        Set(ByVal Value As Integer)
            lCodeNB = Value
        End Set
    End Property
    ''' <summary>
    ''' Load reads no column for this flag. It keeps the constructor's False until it is set here.
    ''' </summary>
    Public Property CodeNBCurrencyOnly() As Boolean
        Get
            CodeNBCurrencyOnly = bCodeNBCurrencyOnly
        End Get
        Set(ByVal Value As Boolean)
            bCodeNBCurrencyOnly = Value
        End Set
    End Property
    Public Property ExplanationNB() As String
        Get
            ExplanationNB = sExplanationNB
        End Get
        Set(ByVal Value As String)
            sExplanationNB = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 90 and 91 give StructText and StructInvoicePos, and the negative pair comes later,
    ''' from columns 94 and 95. Both texts are stored untrimmed.
    ''' </summary>
    Public Property StructText() As String
        Get
            StructText = sStructText
        End Get
        Set(ByVal Value As String)
            sStructText = Value
        End Set
    End Property
    Public Property StructTextNegative() As String
        Get
            StructTextNegative = sStructTextNegative
        End Get
        Set(ByVal Value As String)
            sStructTextNegative = Value
        End Set
    End Property
    Public Property MappingFileName() As String
        Get
            MappingFileName = sMappingFilename
        End Get
        Set(ByVal Value As String)
            sMappingFilename = Value
        End Set
    End Property
    Public Property StructInvoicePos() As Short
        Get
            StructInvoicePos = iStructInvoicePos
        End Get
        Set(ByVal Value As Short)
            iStructInvoicePos = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 92, an Int32 narrowed to this Short. A stored 40000 would throw OverflowException.
    ''' </summary>
    Public Property AddDays() As Short
        Get
            AddDays = iAddDays
        End Get
        Set(ByVal Value As Short)
            iAddDays = Value
        End Set
    End Property
    Public Property StructInvoicePosNegative() As Short
        Get
            StructInvoicePosNegative = iStructInvoicePosNegative
        End Get
        Set(ByVal Value As Short)
            iStructInvoicePosNegative = Value
        End Set
    End Property
    Public Property SplitOCRandFBO() As Boolean
        Get
            SplitOCRandFBO = bSplitOCRandFBO
        End Get
        Set(ByVal Value As Boolean)
            bSplitOCRandFBO = Value
        End Set
    End Property
    Public Property ExtractInfofromKID() As Boolean
        Get
            ExtractInfofromKID = bExtractInfofromKID
        End Get
        Set(ByVal Value As Boolean)
            bExtractInfofromKID = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 98, cleaned and trimmed.
    ''' </summary>
    Public Property BackupPath() As String
        Get
            BackupPath = sBackUpPath
        End Get
        Set(ByVal Value As String)
            sBackUpPath = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 102, an Int32 narrowed to a Short.
    ''' </summary>
    Public Property Sorting() As Short
        Get
            Sorting = iSorting
        End Get
        Set(ByVal Value As Short)
            iSorting = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 58. A NULL keeps the empty default.
    ''' </summary>
    Public Property Message() As String
        Get
            Message = sMessage
        End Get
        Set(ByVal Value As String)
            sMessage = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 59, trimmed.
    ''' </summary>
    Public Property Version() As String
        Get
            Version = sVersion
        End Get
        Set(ByVal Value As String)
            sVersion = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 60, read as a Boolean like the flags around it.
    ''' </summary>
    Public Property EDIFormat() As Boolean
        Get
            EDIFormat = bEDIFormat
        End Get
        Set(ByVal Value As Boolean)
            bEDIFormat = Value
        End Set
    End Property
    Public Property Setup_Send() As Boolean
        Get
            Setup_Send = bSetup_Send
        End Get
        Set(ByVal Value As Boolean)
            bSetup_Send = Value
        End Set
    End Property
    Public Property Setup_Return() As Boolean
        Get
            Setup_Return = bSetup_Return
        End Get
        Set(ByVal Value As Boolean)
            bSetup_Return = Value
        End Set
    End Property
    Public Property Setup_NewSend() As Boolean
        Get
            Setup_NewSend = bSetup_NewSend
        End Get
        Set(ByVal Value As Boolean)
            bSetup_NewSend = Value
        End Set
    End Property
    Public Property Setup_NewReturn() As Boolean
        Get
            Setup_NewReturn = bSetup_NewReturn
        End Get
        Set(ByVal Value As Boolean)
            bSetup_NewReturn = Value
        End Set
    End Property
    ''' <summary>
    ''' Columns 99 and 100 give the flag and the signal file name. The error signal file name is the
    ''' last column read, 127.
    ''' </summary>
    Public Property UseSignalFile() As Boolean
        Get
            UseSignalFile = bUseSignalFile
        End Get
        Set(ByVal Value As Boolean)
            bUseSignalFile = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 101.
    ''' </summary>
    Public Property ValidateFormatAtImport() As Boolean
        Get
            ValidateFormatAtImport = bValidateFormatAtImport
        End Get
        Set(ByVal Value As Boolean)
            bValidateFormatAtImport = Value
        End Set
    End Property
    Public Property FilenameSignalFile() As String
        Get
            FilenameSignalFile = sFilenameSignalFile
        End Get
        Set(ByVal Value As String)
            sFilenameSignalFile = Value
        End Set
    End Property
    Public Property FilenameSignalFileError() As String
        Get
            FilenameSignalFileError = sFilenameSignalFileError
        End Get
        Set(ByVal Value As String)
            sFilenameSignalFileError = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 103, trimmed.
    ''' </summary>
    Public Property SpecialMarker() As String
        Get
            SpecialMarker = sSpecialMarker
        End Get
        Set(ByVal Value As String)
            sSpecialMarker = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 105, trimmed. Because the default is Nothing, a VB = comparison with an empty string
    ''' still matches, but calling a String method such as Length on it directly throws
    ''' NullReferenceException.
    ''' </summary>
    Public Property CurrencyToUse() As String
        Get
            CurrencyToUse = sCurrencyToUse
        End Get
        Set(ByVal Value As String)
            sCurrencyToUse = Value
        End Set
    End Property
    Public Property Division2() As String
        Get
            Division2 = sDivision2
        End Get
        Set(ByVal value As String)
            sDivision2 = value
        End Set
    End Property
    ''' <summary>
    ''' Column 107.
    ''' </summary>
    Public Property TelepayDebitNO() As Boolean
        Get
            TelepayDebitNO = bTelepayDebitNO
        End Get
        Set(ByVal value As Boolean)
            bTelepayDebitNO = value
        End Set
    End Property
    ''' <summary>
    ''' Column 108, trimmed.
    ''' </summary>
    Public Property StandardPurposeCode() As String
        Get
            StandardPurposeCode = sStandardPurposeCode
        End Get
        Set(ByVal value As String)
            sStandardPurposeCode = value
        End Set
    End Property
    ''' <summary>
    ''' Column 109.
    ''' </summary>
    Public Property SplitFiles() As Boolean
        Get
            SplitFiles = bSplitFiles
        End Get
        Set(ByVal value As Boolean)
            bSplitFiles = value
        End Set
    End Property
    ' ISO20022
    Public Property ISO20022() As Boolean
        Get
            ' Column 110.
            ISO20022 = bISO20022
        End Get
        Set(ByVal value As Boolean)
            bISO20022 = value
        End Set
    End Property
    ' XNET 11.11.2013
    Public Property secFileNamePublicKey() As String
        Get
            ' Column 111 is trimmed. Unlike the bank key file name in column 117, it is not passed
            ' through vb_Utils.RetrieveIllegalCharactersInString.
            secFileNamePublicKey = sFileNamePublicKey
        End Get
        Set(ByVal value As String)
            sFileNamePublicKey = value
        End Set
    End Property
    Public Property secHash() As String
        Get
            ' Columns 112, 113 and 118 fill the hash, cypher and compression names as trimmed
            ' text. Nothing here limits them to particular values.
            secHash = sHash
        End Get
        Set(ByVal value As String)
            sHash = value
        End Set
    End Property
    Public Property secCypher() As String
        Get
            secCypher = sCypher
        End Get
        Set(ByVal value As String)
            sCypher = value
        End Set
    End Property
    Public Property secEncrypt() As Boolean
        Get
            ' Columns 114 to 116 fill secEncrypt, secSign and secSecureEnvelope.
            secEncrypt = bEncrypt
        End Get
        Set(ByVal value As Boolean)
            bEncrypt = value
        End Set
    End Property
    Public Property secSign() As Boolean
        Get
            secSign = bSign
        End Get
        Set(ByVal value As Boolean)
            bSign = value
        End Set
    End Property
    Public Property secConfidential() As Boolean
        Get
            ' Filled from column 126, one of the last two columns that Load reads.
            secConfidential = bConfidential
        End Get
        Set(ByVal value As Boolean)
            bConfidential = value
        End Set
    End Property
    Public Property secSecureEnvelope() As Boolean
        Get
            secSecureEnvelope = bSecureEnvelope
        End Get
        Set(ByVal value As Boolean)
            bSecureEnvelope = value
        End Set
    End Property
    Public Property secFileNameBankPublicKey() As String
        Get
            ' Column 117, the only security text that is also cleaned by
            ' vb_Utils.RetrieveIllegalCharactersInString.
            secFileNameBankPublicKey = sFileNameBankPublicKey
        End Get
        Set(ByVal value As String)
            sFileNameBankPublicKey = value
        End Set
    End Property
    Public Property secCompression() As String
        Get
            secCompression = sCompression
        End Get
        Set(ByVal value As String)
            sCompression = value
        End Set
    End Property
    ' Xnet 31.10.2017
    Public Property secOurPublicKey() As String
        Get
            ' Columns 119 to 124 fill the key, date, user and password texts, all trimmed.
            ' secKeyCreationDate stays text and is never parsed as a date.
            secOurPublicKey = sOurPublicKey
        End Get
        Set(ByVal value As String)
            sOurPublicKey = value
        End Set
    End Property
    Public Property secBANKPublicKey() As String
        Get
            secBANKPublicKey = sBANKPublicKey
        End Get
        Set(ByVal value As String)
            sBANKPublicKey = value
        End Set
    End Property
    Public Property secOurPrivateKey() As String
        Get
            secOurPrivateKey = sOurPrivateKey
        End Get
        Set(ByVal value As String)
            sOurPrivateKey = value
        End Set
    End Property
    Public Property secKeyCreationDate() As String
        Get
            secKeyCreationDate = sKeyCreationDate
        End Get
        Set(ByVal value As String)
            sKeyCreationDate = value
        End Set
    End Property
    Public Property secUserID() As String
        Get
            secUserID = sSecUserID
        End Get
        Set(ByVal value As String)
            sSecUserID = value
        End Set
    End Property
    Public Property secPassword() As String
        Get
            secPassword = sSecPassword
        End Get
        Set(ByVal value As String)
            sSecPassword = value
        End Set
    End Property
    ' XokNET 13.12.2019
    Public Property FileEncoding() As BabelFiles.Encoding
        Get
            ' Column 125 is an Int32 converted to this enum. A NULL keeps No_Specific_Encoding.
            FileEncoding = eFileEncoding
        End Get
        Set(ByVal value As BabelFiles.Encoding)
            eFileEncoding = value
        End Set
    End Property
    ''' <summary>
    ''' Sets the defaults that Load keeps for every column that comes back NULL. Most are empty
    ''' strings, zero or False; the exceptions are noted below.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' The collections, nIndex and the two Setup_Init flags are not assigned here. They keep
        ' the language defaults of Nothing, 0 and False until set elsewhere.
        nFileSetup_ID = 0
        iFormat_ID = 0
        ' Enum_ID, FileSetupOut and CodeNB start at -1, not 0.
        iEnum_ID = -1
        lBank_ID = 0
        lEnumBank_ID = 0
        sShortName = ""
        sDescription = ""
        bSilent = False
        bLog = False
        ' The logging defaults are type 1, file PelnoVik.log, 500 lines, detail level 4, and
        ' start and stop shown.
        nLogType = 1
        sLogFilename = "PelnoVik.log"
        bLogOverwrite = False
        bLogShowStartStop = True
        nLogMaxLines = 500
        iLogDetails = 4
        iFilesetupOut = -1
        sFileNameIn1 = ""
        sFileNameIn2 = ""
        sFileNameIn3 = ""
        bBackupIn = False
        bManual = False
        bOverWriteIn = False
        bWarningIn = False
        sFileNameOut1 = ""
        sFileNameOut2 = ""
        sFileNameOut3 = ""
        bBackupOut = False
        bOverWriteOut = False
        bWarningOut = False
        bRemoveOldOut = False
        bNotSplitOnAccount = False
        ' PerFilesetup is the starting sequence type, which column 30 can replace.
        eSeqnoType = BabelFiles.SeqnoType.PerFilesetup
        nSeqnoTotal = 0
        nSeqNoDay = 0
        sDivision = ""
        sCompanyNo = ""
        sAdditionalNo = ""
        bFromAccountingSystem = False
        bInfoNewClient = False
        bKeepBatch = False
        bCtrlNegative = False
        ' ReturnMass defaults to True, and so does ChargeMeDomestic further down.
        bReturnMass = True
        bCtrlZip = False
        bCtrlAccount = False
        bCtrlKID = False
        bChangeDateDue = False
        bChangeDateAll = False
        bRejectWrong = False
        bRedoWrong = False
        bAccumulation = False
        bClientToScreen = False
        bClientToPrint = False
        bClientToFile = False
        bClientToMail = False
        bReportToPrint1 = False
        bReportToPrint2 = False
        bReportToPrint3 = False
        bReportToScreen1 = False
        bReportToScreen2 = False
        bReportToScreen3 = False
        ' The status starts at NoChange, the value that the Status setter always accepts.
        eStatus = Profile.CollectionStatus.NoChange
        sMessage = ""
        sVersion = ""
        bEDIFormat = False
        bSetup_Send = False
        bSetup_Return = False
        bSetup_NewSend = False
        bSetup_NewReturn = False
        sPreJCL = ""
        sPostJCL = ""
        sTreatSpecial = ""
        bAutoMatch = False
        bMatchOCR = False
        iShowCorrections = 0
        sPaymentType = ""
        bCrypt = False
        bSplitAfter450 = False
        sFilenameOut4 = ""
        ' The four output format IDs start at 0, the same value Load uses for a NULL column, so a
        ' new profile and a loaded one with NULLs agree here.
        iFormatOutID1 = 0
        iFormatOutID2 = 0
        iFormatOutID3 = 0
        iFormatOutID4 = 0
        iMATCHOutGL = 0
        iMATCHOutOCR = 0
        iMATCHOutAutogiro = 0
        iMATCHOutRest = 0
        ' The default here is 90, but a NULL DelDays column in Load sets 0.
        iDelDays = 90
        bReportAllPayments = False
        iMergePayments = 0
        bNotificationMail = False
        bNotificationPrint = False
        bChargeMeDomestic = True
        bChargeMeAbroad = False
        bChargesFromSetup = False
        lCodeNB = -1
        bCodeNBCurrencyOnly = False
        ' This default is a single space, not an empty string.
        sExplanationNB = " "
        sStructText = ""
        iStructInvoicePos = 0
        sStructTextNegative = ""
        iStructInvoicePosNegative = 0
        bSplitOCRandFBO = False
        bExtractInfofromKID = False
        sBackUpPath = ""
        iAddDays = 0
        sMappingFilename = ""
        bUseSignalFile = False
        bValidateFormatAtImport = False
        sFilenameSignalFile = ""
        sFilenameSignalFileError = ""
        iSorting = 0
        sSpecialMarker = ""
        ' This field starts as Nothing, unlike the other text fields, which start as an empty
        ' string. Reading CurrencyToUse before Load, or after Load met a NULL column, gives
        ' Nothing.
        sCurrencyToUse = Nothing
        sDivision2 = ""
        bTelepayDebitNO = False
        sStandardPurposeCode = ""
        ' ISO20022 and SplitFiles start False. Columns 110 and 109 replace them when they are not
        ' NULL.
        bISO20022 = False
        bSplitFiles = False
        ' xnet 11.11.2013
        sFileNamePublicKey = ""
        sHash = ""
        sCypher = ""
        bEncrypt = False
        bSign = False
        bSecureEnvelope = False
        sFileNameBankPublicKey = ""
        sCompression = ""
        bConfidential = False
        ' XNET 31.10.2017
        sOurPublicKey = ""
        sOurPrivateKey = ""
        sKeyCreationDate = ""
        sSecUserID = ""
        sSecPassword = ""
        sBANKPublicKey = ""
        ' 09.06.2021
        eFileEncoding = BabelFiles.Encoding.No_Specific_Encoding

    End Sub
    ''' <summary>
    ''' Sets every field to its default, so a new profile holds usable values before Load is called.
    ''' </summary>
    Public Sub New()
        ' All defaults come from Class_Initialize_Renamed. A new field's default must be added
        ' there to apply both to new profiles and to columns that Load finds NULL.
        Class_Initialize_Renamed()
    End Sub
    Private Sub Class_Terminate_Renamed()
        oClients = Nothing
        oReports = Nothing
    End Sub
    ''' <summary>
    ''' Fills the profile from the current row of the passed reader, then replaces Clients and
    ''' Reports with new collections read through the passed connection. The caller must already
    ''' have moved the reader onto a row. Load neither advances nor closes that reader, and it
    ''' leaves the connection open. A NULL column keeps the value set in the constructor, unless a
    ''' branch below sets it explicitly.
    ''' </summary>
    Public Function Load(ByRef iCompanyNo As Short, ByRef myBBDB_AccessFileSetupReader As System.Data.OleDb.OleDbDataReader, ByRef myBBDB_AccessConnection As System.Data.OleDb.OleDbConnection) As Boolean
        ' sSQLClient first holds the client query and is later reused for the report query, so
        ' each query runs before its text is overwritten.
        Dim sSQLClient As String
        Dim oClient As Client
        Dim bReturnValue As Boolean
        Dim oReport As Report
        Dim sSQL As String
        ' The readers and commands for the two child queries are created inside Load and released
        ' at its end. None of them outlives the call.
        Dim BBDB_FileSetupClientsReader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim BBDB_FileSetupClientsCommand As System.Data.OleDb.OleDbCommand = Nothing
        Dim BBDB_FileSetupReportsReader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim BBDB_FileSetupReportsCommand As System.Data.OleDb.OleDbCommand = Nothing

        ' Columns are read by position, not by name, so the SELECT that produced this reader must
        ' keep exactly this column order. The typed getters do no conversion, so each column must
        ' have the type read here, such as Int32 for 0 and 1 and Int16 for 2 and 3. A column of
        ' any other type makes the call throw InvalidCastException.
        nFileSetup_ID = myBBDB_AccessFileSetupReader.GetInt32(0)  ' FileSetup_ID
        ' An Int32 is stored in a Short here, so a value outside -32768 to 32767 throws
        ' OverflowException. The same rule holds for every other Int32 column read into a Short
        ' field below.
        iFormat_ID = myBBDB_AccessFileSetupReader.GetInt32(1) ' Format_ID
        ' Columns 0 to 3 are read without an IsDBNull check, so a NULL in any of them makes the
        ' typed getter throw. Only the later columns fall back to defaults.
        iEnum_ID = myBBDB_AccessFileSetupReader.GetInt16(2) ' Enum_ID
        ' The Int16 is widened into the Integer field, so this assignment cannot overflow.
        ' Example: a stored -5 stays -5.
        lBank_ID = myBBDB_AccessFileSetupReader.GetInt16(3) ' Bank_ID
        ' ShortName is trimmed, while Description is kept exactly as stored.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(4) Then sShortName = Trim$(myBBDB_AccessFileSetupReader.GetString(4)) ' ShortName
        If Not myBBDB_AccessFileSetupReader.IsDBNull(5) Then sDescription = myBBDB_AccessFileSetupReader.GetString(5) ' Description
        ' Trim$ turns the Boolean into the text True or False, and the assignment converts it
        ' back. The field therefore receives the column's own value.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(6) Then bSilent = Trim$(myBBDB_AccessFileSetupReader.GetBoolean(6))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(7) Then bLog = myBBDB_AccessFileSetupReader.GetBoolean(7)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(8) Then nLogType = myBBDB_AccessFileSetupReader.GetByte(8)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(9) Then sLogFilename = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(9)))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(10) Then bLogOverwrite = Trim$(myBBDB_AccessFileSetupReader.GetBoolean(10))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(11) Then bLogShowStartStop = myBBDB_AccessFileSetupReader.GetBoolean(11)
        ' An Int32 fits exactly in the Double field, so a stored 500 becomes 500.0 with no
        ' rounding.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(12) Then nLogMaxLines = myBBDB_AccessFileSetupReader.GetInt32(12)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(13) Then iLogDetails = myBBDB_AccessFileSetupReader.GetInt32(13)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(14) Then iFilesetupOut = myBBDB_AccessFileSetupReader.GetInt16(14) ' FileSetupOut
        ' File names, paths, the log file name and the message are passed through
        ' vb_Utils.RetrieveIllegalCharactersInString and then trimmed. Most other text columns are
        ' only trimmed, or are taken exactly as stored.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(15) Then sFileNameIn1 = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(15))) ' FilenameIN1
        If Not myBBDB_AccessFileSetupReader.IsDBNull(16) Then sFileNameIn2 = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(16))) ' FilenameIN2
        If Not myBBDB_AccessFileSetupReader.IsDBNull(17) Then sFileNameIn3 = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(17))) ' FilenameIN3
        If Not myBBDB_AccessFileSetupReader.IsDBNull(18) Then bBackupIn = myBBDB_AccessFileSetupReader.GetBoolean(18)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(19) Then bManual = myBBDB_AccessFileSetupReader.GetBoolean(19)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(20) Then bOverWriteIn = myBBDB_AccessFileSetupReader.GetBoolean(20)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(21) Then bWarningIn = myBBDB_AccessFileSetupReader.GetBoolean(21)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(22) Then sFileNameOut1 = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(22))) ' FilenameOUT1
        If Not myBBDB_AccessFileSetupReader.IsDBNull(23) Then sFileNameOut2 = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(23))) ' FilenameOUT2
        If Not myBBDB_AccessFileSetupReader.IsDBNull(24) Then sFileNameOut3 = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(24))) ' FilenameOUT3
        If Not myBBDB_AccessFileSetupReader.IsDBNull(25) Then bBackupOut = myBBDB_AccessFileSetupReader.GetBoolean(25)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(26) Then bOverWriteOut = myBBDB_AccessFileSetupReader.GetBoolean(26)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(27) Then bWarningOut = myBBDB_AccessFileSetupReader.GetBoolean(27)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(28) Then bRemoveOldOut = myBBDB_AccessFileSetupReader.GetBoolean(28)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(29) Then bNotSplitOnAccount = myBBDB_AccessFileSetupReader.GetBoolean(29)
        ' The Int16 is converted to the enum with no check that the number names a defined member.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(30) Then eSeqnoType = myBBDB_AccessFileSetupReader.GetInt16(30) ' Not used in PelnoVik 2.0
        If Not myBBDB_AccessFileSetupReader.IsDBNull(31) Then nSeqnoTotal = myBBDB_AccessFileSetupReader.GetInt32(31)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(32) Then nSeqNoDay = myBBDB_AccessFileSetupReader.GetInt32(32)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(33) Then sDivision = Trim$(myBBDB_AccessFileSetupReader.GetString(33))
        ' CompanyNo is not trimmed, so trailing spaces from a fixed-width column remain.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(34) Then sCompanyNo = myBBDB_AccessFileSetupReader.GetString(34)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(35) Then sAdditionalNo = myBBDB_AccessFileSetupReader.GetString(35)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(36) Then bFromAccountingSystem = myBBDB_AccessFileSetupReader.GetBoolean(36) ' FromAccSystem
        If Not myBBDB_AccessFileSetupReader.IsDBNull(37) Then bInfoNewClient = myBBDB_AccessFileSetupReader.GetBoolean(37)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(38) Then bKeepBatch = myBBDB_AccessFileSetupReader.GetBoolean(38)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(39) Then bCtrlNegative = myBBDB_AccessFileSetupReader.GetBoolean(39)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(40) Then bCtrlZip = myBBDB_AccessFileSetupReader.GetBoolean(40)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(41) Then bCtrlAccount = myBBDB_AccessFileSetupReader.GetBoolean(41)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(42) Then bCtrlKID = myBBDB_AccessFileSetupReader.GetBoolean(42)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(43) Then bChangeDateDue = myBBDB_AccessFileSetupReader.GetBoolean(43)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(44) Then bChangeDateAll = myBBDB_AccessFileSetupReader.GetBoolean(44)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(45) Then bRejectWrong = myBBDB_AccessFileSetupReader.GetBoolean(45)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(46) Then bRedoWrong = myBBDB_AccessFileSetupReader.GetBoolean(46)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(47) Then bAccumulation = myBBDB_AccessFileSetupReader.GetBoolean(47)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(48) Then bClientToScreen = myBBDB_AccessFileSetupReader.GetBoolean(48)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(49) Then bClientToPrint = myBBDB_AccessFileSetupReader.GetBoolean(49)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(50) Then bClientToFile = myBBDB_AccessFileSetupReader.GetBoolean(50)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(51) Then bClientToMail = myBBDB_AccessFileSetupReader.GetBoolean(51)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(52) Then bReportToPrint1 = myBBDB_AccessFileSetupReader.GetBoolean(52)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(53) Then bReportToPrint2 = myBBDB_AccessFileSetupReader.GetBoolean(53)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(54) Then bReportToPrint3 = myBBDB_AccessFileSetupReader.GetBoolean(54)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(55) Then bReportToScreen1 = myBBDB_AccessFileSetupReader.GetBoolean(55)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(56) Then bReportToScreen2 = myBBDB_AccessFileSetupReader.GetBoolean(56)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(57) Then bReportToScreen3 = myBBDB_AccessFileSetupReader.GetBoolean(57)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(58) Then sMessage = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(58)))
        ' The version text is trimmed but otherwise stored as read.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(59) Then sVersion = Trim$(myBBDB_AccessFileSetupReader.GetString(59))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(60) Then bEDIFormat = myBBDB_AccessFileSetupReader.GetBoolean(60) ' Changed to trash 2010.07.19
        ' A NULL keeps the constructor's True, unlike most flags, which default to False.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(61) Then bReturnMass = myBBDB_AccessFileSetupReader.GetBoolean(61)
        ' The stored text holds the marker @$@ in place of a single quote. Every occurrence is
        ' replaced, so a stored value of echo @$@done@$@ becomes echo 'done'.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(62) Then sPreJCL = Replace(Trim$(myBBDB_AccessFileSetupReader.GetString(62)), "@$@", "'")  ' Can't put ' in database
        If Not myBBDB_AccessFileSetupReader.IsDBNull(63) Then sPostJCL = Replace(Trim$(myBBDB_AccessFileSetupReader.GetString(63)), "@$@", "'") ' Can't put ' in database
        ' TreatSpecial is stored exactly as read, with no trimming.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(64) Then sTreatSpecial = myBBDB_AccessFileSetupReader.GetString(64)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(65) Then bAutoMatch = myBBDB_AccessFileSetupReader.GetBoolean(65)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(66) Then bMatchOCR = myBBDB_AccessFileSetupReader.GetBoolean(66)
        ' Unlike most columns, a NULL here sets the field to 0 rather than keeping the earlier
        ' value. The same applies to the FormatOut, MATCHOut, DelDays and MergePayments columns
        ' below, which matters when Load runs on an object that is already filled.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(67) Then
            iShowCorrections = myBBDB_AccessFileSetupReader.GetInt32(67)
        Else
            iShowCorrections = 0
        End If
        If Not myBBDB_AccessFileSetupReader.IsDBNull(68) Then sPaymentType = myBBDB_AccessFileSetupReader.GetString(68)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(69) Then bCrypt = myBBDB_AccessFileSetupReader.GetBoolean(69)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(70) Then bSplitAfter450 = myBBDB_AccessFileSetupReader.GetBoolean(70)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(71) Then sFilenameOut4 = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(71)))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(72) Then
            ' CInt turns the Int32 into an Integer, and the assignment then narrows it to the
            ' Short field. Example: a stored 40000 passes CInt but throws OverflowException when
            ' stored.
            iFormatOutID1 = CInt(myBBDB_AccessFileSetupReader.GetInt32(72))
        Else
            iFormatOutID1 = 0
        End If
        If Not myBBDB_AccessFileSetupReader.IsDBNull(73) Then
            iFormatOutID2 = CInt(myBBDB_AccessFileSetupReader.GetInt32(73))
        Else
            iFormatOutID2 = 0
        End If
        If Not myBBDB_AccessFileSetupReader.IsDBNull(74) Then
            iFormatOutID3 = CInt(myBBDB_AccessFileSetupReader.GetInt32(74))
        Else
            iFormatOutID3 = 0
        End If
        If Not myBBDB_AccessFileSetupReader.IsDBNull(75) Then
            iFormatOutID4 = CInt(myBBDB_AccessFileSetupReader.GetInt32(75))
        Else
            iFormatOutID4 = 0
        End If
        If Not myBBDB_AccessFileSetupReader.IsDBNull(76) Then
            iMATCHOutGL = CInt(myBBDB_AccessFileSetupReader.GetInt32(76))
        Else
            iMATCHOutGL = 0
        End If
        If Not myBBDB_AccessFileSetupReader.IsDBNull(77) Then
            iMATCHOutOCR = CInt(myBBDB_AccessFileSetupReader.GetInt32(77))
        Else
            iMATCHOutOCR = 0
        End If
        If Not myBBDB_AccessFileSetupReader.IsDBNull(78) Then
            iMATCHOutAutogiro = CInt(myBBDB_AccessFileSetupReader.GetInt32(78))
        Else
            iMATCHOutAutogiro = 0
        End If
        If Not myBBDB_AccessFileSetupReader.IsDBNull(79) Then
            iMATCHOutRest = CInt(myBBDB_AccessFileSetupReader.GetInt32(79))
        Else
            iMATCHOutRest = 0
        End If
        ' A NULL DelDays column gives 0, not the constructor default of 90.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(80) Then
            iDelDays = CInt(myBBDB_AccessFileSetupReader.GetInt32(80))
        Else
            iDelDays = 0
        End If
        If Not myBBDB_AccessFileSetupReader.IsDBNull(81) Then bReportAllPayments = myBBDB_AccessFileSetupReader.GetBoolean(81)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(82) Then
            ' The Int32 is narrowed to a Short, as with the other numeric settings in this group.
            iMergePayments = myBBDB_AccessFileSetupReader.GetInt32(82)
        Else
            iMergePayments = 0
        End If
        If Not myBBDB_AccessFileSetupReader.IsDBNull(83) Then bNotificationMail = (myBBDB_AccessFileSetupReader.GetBoolean(83))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(84) Then bNotificationPrint = myBBDB_AccessFileSetupReader.GetBoolean(84)
        ' A NULL keeps ChargeMeDomestic True. The following two charge flags keep False.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(85) Then bChargeMeDomestic = myBBDB_AccessFileSetupReader.GetBoolean(85)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(86) Then bChargeMeAbroad = myBBDB_AccessFileSetupReader.GetBoolean(86)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(87) Then bChargesFromSetup = myBBDB_AccessFileSetupReader.GetBoolean(87)
        ' A NULL CodeNB keeps -1 from the constructor.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(88) Then lCodeNB = myBBDB_AccessFileSetupReader.GetInt32(88)
        ' A NULL keeps the single-space default, and a stored value is taken untrimmed.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(89) Then sExplanationNB = myBBDB_AccessFileSetupReader.GetString(89)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(90) Then sStructText = myBBDB_AccessFileSetupReader.GetString(90)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(91) Then iStructInvoicePos = myBBDB_AccessFileSetupReader.GetInt32(91)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(92) Then iAddDays = myBBDB_AccessFileSetupReader.GetInt32(92)
        ' Unlike the other file names, the mapping file name is not trimmed.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(93) Then sMappingFilename = vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(93))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(94) Then sStructTextNegative = myBBDB_AccessFileSetupReader.GetString(94)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(95) Then iStructInvoicePosNegative = myBBDB_AccessFileSetupReader.GetInt32(95)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(96) Then bSplitOCRandFBO = myBBDB_AccessFileSetupReader.GetBoolean(96)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(97) Then bExtractInfofromKID = myBBDB_AccessFileSetupReader.GetBoolean(97)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(98) Then sBackUpPath = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(98)))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(99) Then bUseSignalFile = myBBDB_AccessFileSetupReader.GetBoolean(99)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(100) Then sFilenameSignalFile = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(100)))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(101) Then bValidateFormatAtImport = Trim$(myBBDB_AccessFileSetupReader.GetBoolean(101))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(102) Then iSorting = myBBDB_AccessFileSetupReader.GetInt32(102)
        If Not myBBDB_AccessFileSetupReader.IsDBNull(103) Then sSpecialMarker = Trim$(myBBDB_AccessFileSetupReader.GetString(103))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(104) Then
            ' This column is read as a Double and rounded by CInt, which rounds halves to the even
            ' number: 3.5 gives 4 and 2.5 gives 2. A value beyond the Integer range throws
            ' OverflowException.
            lEnumBank_ID = CInt(myBBDB_AccessFileSetupReader.GetDouble(104))
        Else
            lEnumBank_ID = 0
        End If
        ' A NULL leaves the constructor's Nothing in place of text.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(105) Then sCurrencyToUse = Trim$(myBBDB_AccessFileSetupReader.GetString(105))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(106) Then sDivision2 = Trim$(myBBDB_AccessFileSetupReader.GetString(106))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(107) Then bTelepayDebitNO = Trim$(myBBDB_AccessFileSetupReader.GetBoolean(107))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(108) Then sStandardPurposeCode = Trim$(myBBDB_AccessFileSetupReader.GetString(108))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(109) Then bSplitFiles = Trim$(myBBDB_AccessFileSetupReader.GetBoolean(109))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(110) Then bISO20022 = Trim$(myBBDB_AccessFileSetupReader.GetBoolean(110))
        ' XNET 11.11.2013
        If Not myBBDB_AccessFileSetupReader.IsDBNull(111) Then sFileNamePublicKey = Trim$(myBBDB_AccessFileSetupReader.GetString(111))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(112) Then sHash = Trim$(myBBDB_AccessFileSetupReader.GetString(112))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(113) Then sCypher = Trim$(myBBDB_AccessFileSetupReader.GetString(113))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(114) Then bEncrypt = Trim$(myBBDB_AccessFileSetupReader.GetBoolean(114))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(115) Then bSign = Trim$(myBBDB_AccessFileSetupReader.GetBoolean(115))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(116) Then bSecureEnvelope = Trim$(myBBDB_AccessFileSetupReader.GetBoolean(116))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(117) Then sFileNameBankPublicKey = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(117)))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(118) Then sCompression = Trim$(myBBDB_AccessFileSetupReader.GetString(118))
        ' XNET 31.10.2017
        If Not myBBDB_AccessFileSetupReader.IsDBNull(119) Then sOurPublicKey = Trim$(myBBDB_AccessFileSetupReader.GetString(119))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(120) Then sOurPrivateKey = Trim$(myBBDB_AccessFileSetupReader.GetString(120))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(121) Then sKeyCreationDate = Trim$(myBBDB_AccessFileSetupReader.GetString(121))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(122) Then sSecUserID = Trim$(myBBDB_AccessFileSetupReader.GetString(122))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(123) Then sSecPassword = Trim$(myBBDB_AccessFileSetupReader.GetString(123))
        If Not myBBDB_AccessFileSetupReader.IsDBNull(124) Then sBANKPublicKey = Trim$(myBBDB_AccessFileSetupReader.GetString(124))
        ' xokNET, 13.12.19
        ' Add FileSetup_FileEncoding(125) for file branches that does not admin encoding themselfes.
        ' If empty, then use the Format encoding
        If Not myBBDB_AccessFileSetupReader.IsDBNull(125) Then eFileEncoding = myBBDB_AccessFileSetupReader.GetInt32(125)
        ' xnet 21.03.2023
        If Not myBBDB_AccessFileSetupReader.IsDBNull(126) Then bConfidential = Trim$(myBBDB_AccessFileSetupReader.GetBoolean(126))
        ' Column 127 is the last one read. The SELECT behind the caller's reader must therefore
        ' supply at least 128 columns, in exactly this order.
        If Not myBBDB_AccessFileSetupReader.IsDBNull(127) Then sFilenameSignalFileError = Trim$(vb_Utils.RetrieveIllegalCharactersInString(myBBDB_AccessFileSetupReader.GetString(127)))

        sSQL = ""
        ' The clients query joins ClientFormat to Client and takes every client whose format row
        ' uses this profile either as input or as output. Rows come back ordered by Client_ID.
        sSQL = "SELECT ClientFormat_ID, CF.Client_ID, ClientNO, FormatIn, FormatOut, SeqnoTotal, OwnRefText, Outgoing, Name, City, "
        ' The column list continues across these lines. Its order is the order in which the client
        ' reader exposes columns, so Client.Load sees exactly these columns at these positions.
        sSQL = sSQL & "CountryCode, CompNo, Division, Notification1, Notification2, Notification3, ImportKID1, ImportKID2, "
        sSQL = sSQL & "ImportKID3, ExportKID, NoMatchAccount, NoMatchAccountType, RoundingsAccount, RoundingsAccountType, "
        sSQL = sSQL & "ChargesAccount, ChargesAccountType, AkontoPattern, AkontoPatternType, MatchPattern, MatchPatternType, "
        sSQL = sSQL & "GLPattern, GLPatternType, VoucherNo, VoucherType, VoucherNo2, VoucherType2, HowToAddVoucherNo, "
        sSQL = sSQL & "AddVoucherNoBeforeOCR, AddCounterToVoucherNo, DBProfile_ID, KIDStart, KIDLength, KIDValue, "
        sSQL = sSQL & "BB_Year, BB_Period, "
        sSQL = sSQL & "HistoryDelDays, SEPASingle, EndToEndRefFromPelnoVik, MsgID_Variable, ValidationLevel, SavePaymentData, UseStateBankText, "
        sSQL = sSQL & "AdjustForSchemaValidation, AdjustToBBANNorway, AdjustToBBANSweden, AdjustToBBANDenmark, UseDifferentInvoiceAndPaymentCurrency, "
        sSQL = sSQL & "ISOSplitOCR, ISOSplitOCRWithCredits, ISOSRedoFreetextToStruct, ISODoNotGroup, ISORemoveBICInSEPA, ISOUseTransferCurrency, SocialSecurityNo, ISOAdjustOverdueDates"
        ' Both values are numbers and are written straight into the SQL text. A whole Double
        ' prints without decimals, so FileSetup_ID must stay a whole number. Example: company 1
        ' and FileSetup_ID 12 give "CF.Company_ID = 1 ... (cf.FormatIn = 12 Or cf.FormatOut =
        ' 12)".
        sSQLClient = sSQL & " FROM ClientFormat CF, Client C where CF.Company_ID = " & iCompanyNo.ToString & " And cf.Client_ID = c.Client_ID And (cf.FormatIn = " & nFileSetup_ID.ToString & " Or cf.FormatOut = " & nFileSetup_ID.ToString & ") ORDER BY c.Client_ID"

        ' The command is created on the caller's connection. That connection must already be open,
        ' or ExecuteReader below throws InvalidOperationException.
        If BBDB_FileSetupClientsCommand Is Nothing Then
            BBDB_FileSetupClientsCommand = myBBDB_AccessConnection.CreateCommand()
            BBDB_FileSetupClientsCommand.CommandType = System.Data.CommandType.Text
            BBDB_FileSetupClientsCommand.Connection = myBBDB_AccessConnection
        End If
        If Not BBDB_FileSetupClientsReader Is Nothing Then
            If Not BBDB_FileSetupClientsReader.IsClosed Then
                BBDB_FileSetupClientsReader.Close()
            End If
        End If
        BBDB_FileSetupClientsCommand.CommandText = sSQLClient
        ' The client rows are read in full here before the report query runs. The caller's file
        ' setup reader stays open on its current row throughout.
        BBDB_FileSetupClientsReader = BBDB_FileSetupClientsCommand.ExecuteReader
        ' Any clients held before are dropped, because each Load starts a new collection. If the
        ' query returns no rows, Clients is left empty but not Nothing.
        oClients = New Clients
        'Changed 06.09.06 to work around a bug in .NET-framework
        If BBDB_FileSetupClientsReader.HasRows Then
            ' Read moves to each row in turn and returns False after the last, so the loop visits
            ' every matching client exactly once.
            Do While BBDB_FileSetupClientsReader.Read()
                ' The collection key is the Client_ID from column 1 of this query, as text: 42
                ' becomes "42". The reader is handed to Client.Load still positioned on this row,
                ' so the SELECT list above decides which columns that call can read.
                oClient = oClients.Add(BBDB_FileSetupClientsReader.GetInt32(1).ToString)
                ' Client.Load receives the company number, this reader on the current row and the
                ' caller's connection. The loop continues to the next row whatever it returns.
                bReturnValue = oClient.Load(iCompanyNo, BBDB_FileSetupClientsReader, myBBDB_AccessConnection)
            Loop
        End If

        sSQL = ""
        ' The report columns start with FileSetup_ID and ReportNo, which the loop below reads as
        ' columns 0 and 1. Any new column should go after them.
        sSQL = "SELECT FileSetup_ID, ReportNo, Preview, Printer, AskForPrinter, EMail, ExportType, ExportFilename, BreakLevel, TotalLevel, "
        sSQL = sSQL & "DetailLevel, Heading, BitmapFilename, PrinterName, LongDate, ReportName, ReportSQL, IncludeOCR, "
        sSQL = sSQL & "ReportSort, ReportWhen, ReportOnDatabase, SaveBeforeReport, SpecialReport, ClientReport, "
        sSQL = sSQL & "eMailAddresses, ActivateSpecialSQL "
        ' The reports query reuses the sSQLClient variable for its text. Only Company_ID and
        ' FileSetup_ID filter the rows.
        sSQLClient = sSQL & "FROM Reports where Company_ID = " & iCompanyNo.ToString & " And Filesetup_ID = " & nFileSetup_ID.ToString

        If BBDB_FileSetupReportsCommand Is Nothing Then
            BBDB_FileSetupReportsCommand = myBBDB_AccessConnection.CreateCommand()
            BBDB_FileSetupReportsCommand.CommandType = System.Data.CommandType.Text
            BBDB_FileSetupReportsCommand.Connection = myBBDB_AccessConnection
        End If
        If Not BBDB_FileSetupReportsReader Is Nothing Then
            If Not BBDB_FileSetupReportsReader.IsClosed Then
                BBDB_FileSetupReportsReader.Close()
            End If
        End If
        BBDB_FileSetupReportsCommand.CommandText = sSQLClient

        ' The clients reader is still open here. It is closed only in the clean-up at the end of
        ' Load.
        BBDB_FileSetupReportsReader = BBDB_FileSetupReportsCommand.ExecuteReader
        ' As with clients, any reports held before are dropped, and no matching rows leaves an
        ' empty collection.
        oReports = New Reports
        'MARKED 06.09.06 TO WORK AROUND BUG in .NET-framework
        If ((BBDB_FileSetupReportsReader.HasRows)) Then
            Do While BBDB_FileSetupReportsReader.Read()
                ' Column 0 is the report's FileSetup_ID, compared here with the Double field. Rows
                ' that belong to another profile are skipped, on top of the filter already in the
                ' WHERE clause.
                If BBDB_FileSetupReportsReader.GetInt32(0) = nFileSetup_ID Then
                    ' Reports are keyed by ReportNo as text, so 3 becomes "3".
                    oReport = oReports.Add(BBDB_FileSetupReportsReader.GetInt32(1).ToString)
                    ' Report.Load receives the company number and the reader on the current row,
                    ' but not the connection. Nothing it returns affects the loop.
                    oReport.Load(iCompanyNo, BBDB_FileSetupReportsReader)
                End If
            Loop
        End If

        ' Clean up:
        If Not BBDB_FileSetupClientsReader Is Nothing Then
            ' Each reader is closed before its command is disposed. Only the readers and commands
            ' created in Load are released; the passed connection and the file setup reader stay
            ' open for the caller.
            If Not BBDB_FileSetupClientsReader.IsClosed Then
                BBDB_FileSetupClientsReader.Close()
            End If
            BBDB_FileSetupClientsReader = Nothing
        End If
        If Not BBDB_FileSetupClientsCommand Is Nothing Then
            ' Dispose releases the command object only. The connection it was created from stays
            ' open for the caller.
            BBDB_FileSetupClientsCommand.Dispose()
            BBDB_FileSetupClientsCommand = Nothing
        End If
        If Not BBDB_FileSetupReportsReader Is Nothing Then
            If Not BBDB_FileSetupReportsReader.IsClosed Then
                BBDB_FileSetupReportsReader.Close()
            End If
            BBDB_FileSetupReportsReader = Nothing
        End If
        If Not BBDB_FileSetupReportsCommand Is Nothing Then
            BBDB_FileSetupReportsCommand.Dispose()
            BBDB_FileSetupReportsCommand = Nothing
        End If

    End Function
End Class
