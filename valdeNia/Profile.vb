Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Configuration
Imports System.Data.OleDb
Imports valdeNia.BabelFiles
Imports valdeNia.Constants
''' <summary>
''' Keeps the company-level settings of one company, as stored in its Company row, together with the
''' FileSetups collection beneath it, and moves both to and from the database through OLE DB. Load
''' fills the fields and rebuilds the collection. Save compares the Status watermark against the
''' CollectionStatus levels to decide how much to write, then passes each FileSetup, its reports,
''' clients and accounts to the private save helpers inside one transaction. CheckFilesetupChanges
''' supplies the renumbered FileSetup IDs that those helpers write.
''' </summary>
<System.Runtime.InteropServices.ProgId("Profile_NET.Profile")> Public Class Profile
    '--------------------------------------------------------------------------------
    ' File name:        Profile.cls in Profile.dll
    ' Purpose:          This class holds all setup for the active company
    ' Collection of:    FileSetup
    ' Instanced by:     Top object
    '--------------------------------------------------------------------------------

    Private oFileSetups As FileSetups
    ''' <summary>
    ''' Connection shared by Load, Save, Save_Old and CloseConnection. SaveClient, SaveAccount and
    ''' their _old variants also build on it when they are handed a command or select command that
    ''' is Nothing. Load opens and closes it within the call. Save and Save_Old store a newly opened
    ''' connection here and return with it still open, which leaves the closing to CloseConnection.
    ''' </summary>
    Private myBBDB_AccessConnection As OleDbConnection
    ''' <summary>
    ''' Set from the argument as the first step of Load, before any database work, so it names the
    ''' requested company even when Load finds no row or raises. Save and Save_Old take the company
    ''' number as their own argument and do not read this field.
    ''' </summary>
    Private iCompany_ID As Short
    ''' <summary>
    ''' Name, address lines and city are trimmed when loaded. sCompanyZip, sCompanyNo and
    ''' sAdditionalNo are stored exactly as read, and both save methods write the zip and the two
    ''' numbers back untrimmed, so padding in those columns survives a load followed by a save.
    ''' </summary>
    Private sCompanyName As String
    Private sCompanyAdr1 As String
    Private sCompanyAdr2 As String
    Private sCompanyAdr3 As String
    Private sCompanyZip As String
    Private sCompanyCity As String
    ''' <summary>
    ''' Company-level number that SaveFilesetup writes into a setup whose own CompanyNo is empty.
    ''' When a save runs at Changed or higher and the license test passes, each setup still carrying
    ''' the previously stored Company number is switched to this value and marked Changed, so that
    ''' its row is rewritten.
    ''' </summary>
    Private sCompanyNo As String
    ''' <summary>
    ''' Fallback AdditionalNo for setups that have none, as for sCompanyNo. Save copies it into the
    ''' setups being switched only when it is not empty, while Save_Old copies it even when it is
    ''' empty.
    ''' </summary>
    Private sAdditionalNo As String
    ''' <summary>
    ''' Loaded trimmed from the Division column of Company. Save writes it back trimmed. Save_Old's
    ''' UPDATE does not include the column, so a change made here is stored only through Save.
    ''' </summary>
    Private sDivision As String
    ''' <summary>
    ''' Starts as a fixed marker text set in Class_Initialize_Renamed and takes the value of the
    ''' Company code column whenever that column is not NULL.
    ''' </summary>
    Private sCode As String
    Private bBackUp As Boolean
    ''' <summary>
    ''' Read through RetrieveIllegalCharactersInString and trimmed, written through
    ''' ReplaceIllegalCharactersInString with False. The custom texts and values and the export
    ''' backup path use the same pairing, so a new free-text column of that kind needs both calls to
    ''' round-trip.
    ''' </summary>
    Private sBackUpPath As String
    ''' <summary>
    ''' A Short that defaults to 30. StartLoad fills it from GetInt32 and Option Strict Off narrows
    ''' the value implicitly, so a stored number above 32767 raises an overflow inside Load.
    ''' </summary>
    Private iDelDays As Short
    ''' <summary>
    ''' High-water mark of pending change, compared by the numeric CollectionStatus values 0 to 5.
    ''' Only the Status setter and Class_Initialize_Renamed assign it. Neither Load nor the save
    ''' methods reset it, so a profile saved at Changed still reports Changed to the next Save
    ''' unless a caller sets NoChange.
    ''' </summary>
    Private eStatus As CollectionStatus
    ''' <summary>
    ''' StartLoad trims ConUID and ConString when it reads them, and Save writes both trimmed inside
    ''' quotes.
    ''' </summary>
    Private sConUID As String
    ''' <summary>
    ''' Load declares a local variable with the same name, which hides this field while Load runs.
    ''' The connection string Load builds with FindBBConnectionString therefore never lands here.
    ''' Only StartLoad fills the field, from the ConString column.
    ''' </summary>
    Private sConString As String
    ''' <summary>
    ''' Holds the password in the form pwCrypt produces. The ConPWD setter encrypts and the getter
    ''' decrypts, while StartLoad and both save methods copy the field to and from the ConPWD column
    ''' untouched. The column therefore keeps the same encrypted form as the field.
    ''' </summary>
    Private sConPWD As String
    ''' <summary>
    ''' StartLoad trims every email setting. Save trims all of them except EmailAutoReceiver, which
    ''' it writes as held, and it writes the SMTP flag in the Boolean form of the engine in use.
    ''' </summary>
    Private sEmailDisplayName As String
    Private sEmailSender As String
    Private sEmailAutoSender As String
    Private sEmailAutoDisplayName As String
    Private sEmailAutoReceiver As String
    Private sEmailReplyAdress As String
    Private seMailSMTPHost As String
    Private bEmailSMTP As Boolean
    ''' <summary>
    ''' Loaded from the ERPPaymentID column but left out of both UPDATE statements. A value set
    ''' through the property therefore stays in memory and is not written by this class.
    ''' </summary>
    Private sERPPaymentID As String
    Private bManMatchFromERP As Boolean
    ''' <summary>
    ''' Defaults to 15 when the column is NULL. Save writes it through Trim(Str()), which strips the
    ''' leading blank that Str puts before a positive number: Str(15) is " 15" and the SQL receives
    ''' 15.
    ''' </summary>
    Private iMaxSizeDB As Integer
    ''' <summary>
    ''' Backed by the ArchiveUseArchive column of Company, not by a column named after the field.
    ''' </summary>
    Private bUseArchive As Boolean
    ''' <summary>
    ''' Custom labels are trimmed in both directions and the paired values are not. Leading or
    ''' trailing blanks in a value are kept, while those in a label are dropped.
    ''' </summary>
    Private sCustom1Text As String
    Private sCustom1Value As String
    Private sCustom2Text As String
    Private sCustom2Value As String
    Private sCustom3Text As String
    Private sCustom3Value As String
    Private sCustom4Text As String
    Private sCustom4Value As String
    ''' <summary>
    ''' Both texts are trimmed on load. On save, InvoiceDescText is trimmed again and
    ''' GeneralNoteText is written as held.
    ''' </summary>
    Private sInvoiceDescText As String
    Private sGeneralNoteText As String
    Private sEmailCCSupport As String
    Private sEmailSupport As String

    Private sAccountsFile As String 'AccountingSystem - used to open txt file with account numbers
    ''' <summary>
    ''' Both save methods write RunTempCode and DebugCode. DebugCode is a Short read through
    ''' GetInt32, so the same overflow rule as for DelDays applies.
    ''' </summary>
    Private bRunTempCode As Boolean
    Private iDebugCode As Short
    ''' <summary>
    ''' CreateBackup, the three Bck flags, ExportBackuppath and ExportBackupGenerations are written
    ''' only by Save. Save_Old's UPDATE ends at BaseCurrency and leaves these columns as they were.
    ''' </summary>
    Private bCreateBackup As Boolean
    Private bBckBeforeImport As Boolean
    Private bBckBeforeExport As Boolean
    Private bBckAfterExport As Boolean
    Private sExportBackuppath As String
    ''' <summary>
    ''' Defaults to one generation. Like the other Short fields it is narrowed from GetInt32 on
    ''' load.
    ''' </summary>
    Private iExportBackupGenerations As Short
    Private bDisableAdminMenus As Boolean
    Private bLockPelnoVik As Boolean
    Private sBaseCurrency As String
    ''' <summary>
    ''' The three structured settings are trimmed in both directions. Together with HistoryDelDays
    ''' and the flags below, they are written only by Save.
    ''' </summary>
    Private sStructuredOCR As String
    Private sStructuredInvoice As String
    Private sStructuredCreditNote As String
    ''' <summary>
    ''' Integer that defaults to 50. StartLoad passes the value through Trim, which turns 60 into
    ''' the text "60", and Option Strict Off converts it back into 60, so the result equals the
    ''' stored number.
    ''' </summary>
    Private iHistoryDelDays As Integer
    ''' <summary>
    ''' These flags are read through Trim as well: GetBoolean's True becomes the text "True" and
    ''' converts back to True, so the round trip leaves the value unchanged. Save writes them as 1
    ''' or 0 for SQL Server and as True or False for Jet.
    ''' </summary>
    Private bTrimFreetext As Boolean
    Private bUseReturnConfirmation As Boolean
    Private bUseReturnRejection As Boolean
    Private bUseReturnPosting As Boolean
    Private bSEPASingle As Boolean
    Private bEndToEndRefFromPelnoVik As Boolean
    Private bUnDoDoubleMatched As Boolean
    Private bUnDoAllDoubleMatched As Boolean
    ''' <summary>
    ''' Initialised here and again in Class_Initialize_Renamed. When StartLoad loads a non-empty
    ''' value, it also pushes that value into the Language app setting.
    ''' </summary>
    Private sbbLanguage As String = ""
    ''' <summary>
    ''' Renumbering table built by CheckFilesetupChanges, with one column per setup in collection
    ''' order. Row 0 holds the FileSetup_ID each setup had, and row 1 the ID it gets once the
    ''' deleted setups are closed up. Setups run along the second dimension because ReDim Preserve
    ''' can only grow the last dimension of an array.
    ''' </summary>
    Private da(,) As Integer


    ''' <summary>
    ''' Levels of pending change, ordered so that a larger number means more to write. The Status
    ''' setter keeps the highest value seen, and the Select Case blocks of the save methods act on
    ''' the number. The order of the values, not their names, carries the meaning.
    ''' </summary>
    Public Enum CollectionStatus
        NoChange = 0
        ''' <summary>
        ''' Only a running sequence total moved. For such an object SaveFilesetup and SaveClient
        ''' write just SeqNoTotal, and at company level no Company row is written.
        ''' </summary>
        SeqNoChange = 1
        ''' <summary>
        ''' Something below this object changed. The object's own row is not rewritten, but its save
        ''' helper still returns True so that the reports, clients or accounts under it are
        ''' processed.
        ''' </summary>
        ChangeUnder = 2
        ''' <summary>
        ''' The object's own fields changed, so its UPDATE statements are run.
        ''' </summary>
        Changed = 3
        ''' <summary>
        ''' The object is new: its rows are inserted and then updated. At company level this first
        ''' deletes all stored FileSetup, FileSetup2, Client and ClientFormat rows and marks every
        ''' child NewCol, so the whole tree is written again.
        ''' </summary>
        NewCol = 4
        ''' <summary>
        ''' Both save methods treat it the same as NewCol. Because it is above Changed, setting it
        ''' through the Status property also marks every setup, client and account NewCol.
        ''' </summary>
        Deleted = 5
        ' Names the numbering of payments uses: a part of the profile changed, a record to save,
        ' and nothing left to save once saved.
        ChangePartOfProfile = ChangeUnder
        ChangeOrSaveRecord = Changed
        UnGetRead = NoChange
        bbChanged = Changed
    End Enum
    ''' <summary>
    ''' The getter creates an empty collection on first access, so callers never receive Nothing.
    ''' The setter swaps the collection without touching the database; what a later Save writes then
    ''' depends only on the statuses carried by the objects in the new collection. Load sets the
    ''' backing field to Nothing before reading and builds a new collection only once the Company
    ''' row is found.
    ''' </summary>
    Public Property FileSetups() As FileSetups
        Get
            If oFileSetups Is Nothing Then
                oFileSetups = New FileSetups
            End If

            FileSetups = oFileSetups
        End Get
        Set(ByVal Value As FileSetups)
            oFileSetups = Value
        End Set
    End Property
    ''' <summary>
    ''' Holds the company number set by Load or by a caller. The save methods receive the company
    ''' number as a parameter and do not read this property.
    ''' </summary>
    Public Property Company_ID() As Short
        Get
            Company_ID = iCompany_ID
        End Get
        Set(ByVal Value As Short)
            iCompany_ID = Value
        End Set
    End Property
    Public Property CompanyName() As String
        Get
            CompanyName = sCompanyName
        End Get
        Set(ByVal Value As String)
            sCompanyName = Value
        End Set
    End Property
    Public Property CompanyAdr1() As String
        Get
            CompanyAdr1 = sCompanyAdr1
        End Get
        Set(ByVal Value As String)
            sCompanyAdr1 = Value
        End Set
    End Property
    Public Property CompanyAdr2() As String
        Get
            CompanyAdr2 = sCompanyAdr2
        End Get
        Set(ByVal Value As String)
            sCompanyAdr2 = Value
        End Set
    End Property
    Public Property CompanyAdr3() As String
        Get
            CompanyAdr3 = sCompanyAdr3
        End Get
        Set(ByVal Value As String)
            sCompanyAdr3 = Value
        End Set
    End Property
    Public Property CompanyZip() As String
        Get
            CompanyZip = sCompanyZip
        End Get
        Set(ByVal Value As String)
            sCompanyZip = Value
        End Set
    End Property
    Public Property CompanyCity() As String
        Get
            CompanyCity = sCompanyCity
        End Get
        Set(ByVal Value As String)
            sCompanyCity = Value
        End Set
    End Property
    Public Property CompanyNo() As String
        Get
            CompanyNo = sCompanyNo
        End Get
        Set(ByVal Value As String)
            sCompanyNo = Value
        End Set
    End Property
    Public Property Division() As String
        Get
            Division = sDivision
        End Get
        Set(ByVal Value As String)
            sDivision = Value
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
    Public Property Backup() As Boolean
        Get
            Backup = bBackUp
        End Get
        Set(ByVal Value As Boolean)
            bBackUp = Value
        End Set
    End Property
    Public Property BackupPath() As String
        Get
            BackupPath = sBackUpPath
        End Get
        Set(ByVal Value As String)
            sBackUpPath = Value
        End Set
    End Property
    Public Property DelDays() As Short
        Get
            DelDays = iDelDays
        End Get
        Set(ByVal Value As Short)
            iDelDays = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the watermark. The setter raises the watermark, lowers it only for
    ''' NoChange, and cascades NewCol through the whole tree for the two highest levels. Example: at
    ''' Changed (3), setting SeqNoChange (1) leaves 3. Setting NewCol (4) stores 4 and marks every
    ''' setup, client and account NewCol. Setting NoChange stores 0 but leaves the children's own
    ''' statuses unchanged.
    ''' </summary>
    Public Property Status() As CollectionStatus
        Get
            Status = eStatus
        End Get
        Set(ByVal Value As CollectionStatus)

            Dim oFile As FileSetup
            Dim oClient As Client
            Dim oAccount As Account

            ' NoChange is the only way to lower the watermark. Without this branch, the comparison
            ' below could never bring it back to zero.
            If Value = CollectionStatus.NoChange Then
                eStatus = CollectionStatus.NoChange
            End If

            ' Any value above the current one replaces it, and a lower or equal one is ignored.
            ' Repeated small changes therefore cannot mask an earlier larger one.
            If Value > eStatus Then
                eStatus = Value
            End If

            ' NewCol and Deleted force a full rewrite, so every child is marked NewCol here. Save
            ' then deletes the stored rows and reinserts each object. The marking runs on every
            ' such assignment, even when the watermark was already at that level.
            If Value > CollectionStatus.Changed Then
                ' The loop goes through the FileSetups property, so a profile that was never
                ' loaded gets an empty collection and the loop does nothing.
                For Each oFile In Me.FileSetups
                    oFile.Status = CollectionStatus.NewCol

                    For Each oClient In oFile.Clients
                        oClient.Status = CollectionStatus.NewCol

                        For Each oAccount In oClient.Accounts
                            oAccount.Status = CollectionStatus.NewCol
                        Next oAccount

                    Next oClient

                Next oFile
            End If

        End Set
    End Property
    Public Property Custom1Text() As String
        Get
            Custom1Text = sCustom1Text
        End Get
        Set(ByVal Value As String)
            sCustom1Text = Value
        End Set
    End Property
    Public Property Custom1Value() As String
        Get
            Custom1Value = sCustom1Value
        End Get
        Set(ByVal Value As String)
            sCustom1Value = Value
        End Set
    End Property
    Public Property InvoiceDescText() As String
        Get
            InvoiceDescText = sInvoiceDescText
        End Get
        Set(ByVal Value As String)
            sInvoiceDescText = Value
        End Set
    End Property
    Public Property GeneralNoteText() As String
        Get
            GeneralNoteText = sGeneralNoteText
        End Get
        Set(ByVal Value As String)
            sGeneralNoteText = Value
        End Set
    End Property
    Public Property ConString() As String
        Get
            ConString = sConString
        End Get
        Set(ByVal Value As String)
            sConString = Value
        End Set
    End Property
    Public Property ConUID() As String
        Get
            ConUID = sConUID
        End Get
        Set(ByVal Value As String)
            sConUID = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared without a type, so under Option Strict Off it is an Object property. The getter
    ''' passes the stored field through pwDeCrypt, and the setter trims the value and passes it
    ''' through pwCrypt. StartLoad and the save methods bypass both and move the stored form
    ''' unchanged.
    ''' </summary>
    Public Property ConPWD()
        Get
            ConPWD = pwDeCrypt(CStr(sConPWD))
        End Get
        Set(ByVal Value)
            ' Trim converts the Object argument to a String first, and a Nothing value becomes an
            ' empty string before encryption. Blanks around a password are therefore never part of
            ' what is stored.
            sConPWD = pwCrypt(Trim(Value))
        End Set
    End Property
    Public Property Custom2Text() As String
        Get
            Custom2Text = sCustom2Text
        End Get
        Set(ByVal Value As String)
            sCustom2Text = Value
        End Set
    End Property
    Public Property Custom2Value() As String
        Get
            Custom2Value = sCustom2Value
        End Get
        Set(ByVal Value As String)
            sCustom2Value = Value
        End Set
    End Property
    Public Property Custom3Text() As String
        Get
            Custom3Text = sCustom3Text
        End Get
        Set(ByVal Value As String)
            sCustom3Text = Value
        End Set
    End Property
    Public Property Custom4Text() As String
        Get
            Custom4Text = sCustom4Text
        End Get
        Set(ByVal Value As String)
            sCustom4Text = Value
        End Set
    End Property
    Public Property Custom3Value() As String
        Get
            Custom3Value = sCustom3Value
        End Get
        Set(ByVal Value As String)
            sCustom3Value = Value
        End Set
    End Property
    Public Property Custom4Value() As String
        Get
            Custom4Value = sCustom4Value
        End Get
        Set(ByVal Value As String)
            sCustom4Value = Value
        End Set
    End Property
    Public Property EmailSender() As String
        Get
            EmailSender = sEmailSender
        End Get
        Set(ByVal Value As String)
            sEmailSender = Value
        End Set
    End Property
    Public Property EmailDisplayName() As String
        Get
            EmailDisplayName = sEmailDisplayName
        End Get
        Set(ByVal Value As String)
            sEmailDisplayName = Value
        End Set
    End Property
    Public Property EmailAutoSender() As String
        Get
            EmailAutoSender = sEmailAutoSender
        End Get
        Set(ByVal Value As String)
            sEmailAutoSender = Value
        End Set
    End Property
    Public Property EmailAutoDisplayName() As String
        Get
            EmailAutoDisplayName = sEmailAutoDisplayName
        End Get
        Set(ByVal Value As String)
            sEmailAutoDisplayName = Value
        End Set
    End Property
    Public Property EmailAutoReceiver() As String
        Get
            EmailAutoReceiver = sEmailAutoReceiver
        End Get
        Set(ByVal Value As String)
            sEmailAutoReceiver = Value
        End Set
    End Property
    Public Property EmailReplyAdress() As String
        Get
            EmailReplyAdress = sEmailReplyAdress
        End Get
        Set(ByVal Value As String)
            sEmailReplyAdress = Value
        End Set
    End Property
    Public Property EmailSMTPHost() As String
        Get
            EmailSMTPHost = seMailSMTPHost
        End Get
        Set(ByVal Value As String)
            seMailSMTPHost = Value
        End Set
    End Property
    Public Property EmailSMTP() As Boolean
        Get
            EmailSMTP = bEmailSMTP
        End Get
        Set(ByVal Value As Boolean)
            bEmailSMTP = Value
        End Set
    End Property
    Public Property EmailSupport() As String
        Get
            EmailSupport = sEmailSupport
        End Get
        Set(ByVal Value As String)
            sEmailSupport = Value
        End Set
    End Property
    Public Property BaseCurrency() As String
        Get
            BaseCurrency = sBaseCurrency
        End Get
        Set(ByVal Value As String)
            sBaseCurrency = Value
        End Set
    End Property
    Public Property StructuredOCR() As String
        Get
            StructuredOCR = sStructuredOCR
        End Get
        Set(ByVal Value As String)
            sStructuredOCR = Value
        End Set
    End Property
    Public Property StructuredInvoice() As String
        Get
            StructuredInvoice = sStructuredInvoice
        End Get
        Set(ByVal Value As String)
            sStructuredInvoice = Value
        End Set
    End Property
    Public Property StructuredCreditNote() As String
        Get
            StructuredCreditNote = sStructuredCreditNote
        End Get
        Set(ByVal Value As String)
            sStructuredCreditNote = Value
        End Set
    End Property
    Public Property HistoryDelDays() As Integer
        Get
            HistoryDelDays = iHistoryDelDays
        End Get
        Set(ByVal Value As Integer)
            iHistoryDelDays = Value
        End Set
    End Property
    Public Property TrimFreetext() As Boolean
        Get
            TrimFreetext = bTrimFreetext
        End Get
        Set(ByVal Value As Boolean)
            bTrimFreetext = Value
        End Set
    End Property
    Public Property UseReturnConfirmation() As Boolean
        Get
            UseReturnConfirmation = bUseReturnConfirmation
        End Get
        Set(ByVal Value As Boolean)
            bUseReturnConfirmation = Value
        End Set
    End Property
    Public Property UseReturnrejection() As Boolean
        Get
            UseReturnrejection = bUseReturnRejection
        End Get
        Set(ByVal Value As Boolean)
            bUseReturnRejection = Value
        End Set
    End Property
    Public Property UseReturnPosting() As Boolean
        Get
            UseReturnPosting = bUseReturnPosting
        End Get
        Set(ByVal Value As Boolean)
            bUseReturnPosting = Value
        End Set
    End Property
    Public Property SEPASingle() As Boolean
        Get
            SEPASingle = bSEPASingle
        End Get
        Set(ByVal Value As Boolean)
            bSEPASingle = Value
        End Set
    End Property
    Public Property EndToEndRefFromPelnoVik() As Boolean
        Get
            EndToEndRefFromPelnoVik = bEndToEndRefFromPelnoVik
        End Get
        Set(ByVal Value As Boolean)
            bEndToEndRefFromPelnoVik = Value
        End Set
    End Property
    Public Property UnDoDoubleMatched() As Boolean
        Get
            UnDoDoubleMatched = bUnDoDoubleMatched
        End Get
        Set(ByVal Value As Boolean)
            bUnDoDoubleMatched = Value
        End Set
    End Property
    Public Property UnDoAllDoubleMatched() As Boolean
        Get
            UnDoAllDoubleMatched = bUnDoAllDoubleMatched
        End Get
        Set(ByVal Value As Boolean)
            bUnDoAllDoubleMatched = Value
        End Set
    End Property
    Public Property EmailCCSupport() As String
        Get
            EmailCCSupport = sEmailCCSupport
        End Get
        Set(ByVal Value As String)
            sEmailCCSupport = Value
        End Set
    End Property
    ''' <summary>
    ''' A value set here stays in memory, because the Save UPDATE leaves ERPPaymentID out, as the
    ''' comment there explains.
    ''' </summary>
    Public Property ERPPaymentID() As String
        Get
            ERPPaymentID = sERPPaymentID
        End Get
        Set(ByVal Value As String)
            sERPPaymentID = Value
        End Set
    End Property
    Public Property ManMatchFromERP() As Boolean
        Get
            ManMatchFromERP = bManMatchFromERP
        End Get
        Set(ByVal Value As Boolean)
            bManMatchFromERP = Value
        End Set
    End Property
    Public Property AccountsFile() As String
        Get
            AccountsFile = sAccountsFile
        End Get
        Set(ByVal Value As String)
            sAccountsFile = Value
        End Set
    End Property
    Public Property RunTempCode() As Boolean
        Get
            RunTempCode = bRunTempCode
        End Get
        Set(ByVal Value As Boolean)
            bRunTempCode = Value
        End Set
    End Property
    Public Property DebugCode() As Short
        Get
            DebugCode = iDebugCode
        End Get
        Set(ByVal Value As Short)
            iDebugCode = Value
        End Set
    End Property
    Public Property MaxSizeDB() As Integer
        Get
            MaxSizeDB = iMaxSizeDB
        End Get
        Set(ByVal Value As Integer)
            iMaxSizeDB = Value
        End Set
    End Property
    Public Property UseArchive() As Boolean
        Get
            UseArchive = bUseArchive
        End Get
        Set(ByVal Value As Boolean)
            bUseArchive = Value
        End Set
    End Property
    Public Property CreateBackup() As Boolean
        Get
            CreateBackup = bCreateBackup
        End Get
        Set(ByVal Value As Boolean)
            bCreateBackup = Value
        End Set
    End Property
    Public Property BckBeforeImport() As Boolean
        Get
            BckBeforeImport = bBckBeforeImport
        End Get
        Set(ByVal Value As Boolean)
            bBckBeforeImport = Value
        End Set
    End Property
    Public Property BckBeforeExport() As Boolean
        Get
            BckBeforeExport = bBckBeforeExport
        End Get
        Set(ByVal Value As Boolean)
            bBckBeforeExport = Value
        End Set
    End Property
    Public Property BckAfterExport() As Boolean
        Get
            BckAfterExport = bBckAfterExport
        End Get
        Set(ByVal Value As Boolean)
            bBckAfterExport = Value
        End Set
    End Property
    Public Property ExportBackuppath() As String
        Get
            ExportBackuppath = sExportBackuppath
        End Get
        Set(ByVal Value As String)
            sExportBackuppath = Value
        End Set
    End Property
    Public Property DisableAdminMenus() As Boolean
        Get
            DisableAdminMenus = bDisableAdminMenus
        End Get
        Set(ByVal Value As Boolean)
            bDisableAdminMenus = Value
        End Set
    End Property
    Public Property LockPelnoVik() As Boolean
        Get
            LockPelnoVik = bLockPelnoVik
        End Get
        Set(ByVal Value As Boolean)
            bLockPelnoVik = Value
        End Set
    End Property
    Public Property ExportBackupGenerations() As Short
        Get
            ExportBackupGenerations = iExportBackupGenerations
        End Get
        Set(ByVal Value As Short)
            iExportBackupGenerations = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting this property changes only the field. StartLoad is what copies a non-empty language
    ''' into AppSettings, and Save is what writes the field to the bbLanguage column.
    ''' </summary>
    Public Property bbLanguage As String
        Get
            Return sbbLanguage
        End Get
        Set(value As String)
            sbbLanguage = value
        End Set
    End Property
    ''' <summary>
    ''' Runs Class_Initialize_Renamed so that each field starts at a known default. Load overwrites
    ''' only the fields whose columns are not NULL, so these defaults are also what NULL columns
    ''' leave behind on a first Load.
    ''' </summary>
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Sets the defaults a fresh profile has: DelDays 30, HistoryDelDays 50, MaxSizeDB 15, one
    ''' export backup generation, status NoChange, the listed flags False and the listed texts
    ''' empty. sCompanyAdr3 is not among them and stays Nothing until StartLoad reads a non-NULL
    ''' Adr3. The Trim in Save turns that Nothing into an empty string.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        sCompanyName = ""
        sCompanyAdr1 = ""
        sCompanyAdr2 = ""
        sCompanyZip = ""
        sCompanyCity = ""
        sCompanyNo = ""
        sDivision = ""
        sAdditionalNo = ""
        sCode = "zzxinit"
        bBackUp = False
        sBackUpPath = ""
        iDelDays = 30
        eStatus = CollectionStatus.NoChange
        sEmailSender = ""
        sEmailDisplayName = ""
        sEmailAutoSender = ""
        sEmailAutoDisplayName = ""
        sEmailAutoReceiver = ""
        sEmailReplyAdress = ""
        seMailSMTPHost = ""
        bEmailSMTP = False
        sCustom1Text = ""
        sCustom1Value = ""
        sCustom2Text = ""
        sCustom2Value = ""
        sCustom3Text = ""
        sCustom3Value = ""
        sCustom4Text = ""
        sCustom4Value = ""
        sInvoiceDescText = ""
        sGeneralNoteText = ""
        sConString = ""
        sConUID = ""
        sConPWD = ""
        sEmailSupport = ""
        sEmailCCSupport = ""
        sAccountsFile = ""
        sERPPaymentID = ""
        sBaseCurrency = ""
        sStructuredOCR = ""
        sStructuredInvoice = ""
        sStructuredCreditNote = ""
        iHistoryDelDays = 50
        bTrimFreetext = False
        bUseReturnConfirmation = False
        bUseReturnRejection = False
        bUseReturnPosting = False
        bSEPASingle = False
        bEndToEndRefFromPelnoVik = False
        bUnDoDoubleMatched = False
        bUnDoAllDoubleMatched = False
        bManMatchFromERP = False
        bCreateBackup = False
        bBckBeforeImport = False
        bBckBeforeExport = False
        bBckAfterExport = False
        sExportBackuppath = ""
        iExportBackupGenerations = 1
        bDisableAdminMenus = False
        bLockPelnoVik = False
        bRunTempCode = False
        iDebugCode = 0
        iMaxSizeDB = 15
        bUseArchive = False
        sbbLanguage = ""
    End Sub
    ''' <summary>
    ''' Drops the reference to the collection. If the object is used afterwards, the FileSetups
    ''' getter builds a new empty one.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        ' destroy collection

        oFileSetups = Nothing
    End Sub
    ''' <summary>
    ''' Closes and disposes the connection that Save or Save_Old left in the shared field, then
    ''' clears the field. A second call, or a call after a Load that completed (Load has already
    ''' cleared the field), therefore does nothing. Declared as a Function with no return type, it
    ''' returns Nothing as an Object.
    ''' </summary>
    Public Function CloseConnection()
        If Not myBBDB_AccessConnection Is Nothing Then
            If Not myBBDB_AccessConnection.State = ConnectionState.Closed Then
                myBBDB_AccessConnection.Close()
            End If
            myBBDB_AccessConnection.Dispose()
            myBBDB_AccessConnection = Nothing
        End If
    End Function

    ''' <summary>
    ''' Loads the company with the given number. StartLoad fills the fields from its Company row;
    ''' only if that row exists, one joined query returns the company's setups and each row goes to
    ''' a new FileSetup's Load. Returns StartLoad's result, or False when neither a database path
    ''' nor SQL Server is configured. With bDebug set, a modal message box appears at each step.
    ''' iCompanyNo is only read, although it is passed ByRef.
    ''' </summary>
    Public Function Load(ByRef iCompanyNo As Short, Optional ByVal bDebug As Boolean = False) As Boolean

        Dim myBBDB_AccessCommand As OleDbCommand = Nothing
        Dim myBBDB_AccessReader As OleDbDataReader = Nothing
        Dim sMySQL As String = ""
        Dim sSQLServer As String
        Dim bOK As Boolean
        Dim oFileSetup As FileSetup
        Dim bSQLServer As Boolean = False
        Dim sMyDatabasePath As String = ""
        Dim sConString As String = ""
        Try

            ' Stored first, so the field names the requested company even if a later step fails.
            iCompany_ID = iCompanyNo

            If bDebug Then MsgBox("Inne i oProfile.Load", MsgBoxStyle.Information, "DEBUG")
            ' destroy collection

            Me.oFileSetups = Nothing

            ' Find dbPath
            sMyDatabasePath = BB_DatabasePath(False, True, True)
            If bDebug Then MsgBox("BB_Databasepath = " & sMyDatabasePath, MsgBoxStyle.Information, "DEBUG")

            ' Continues when a database path was found or the SQL Server setting is on. Otherwise
            ' nothing is opened and the function ends without assigning a result, so it returns
            ' False and the collection stays Nothing until the getter is used.
            If sMyDatabasePath <> "" Or BB_UseSQLServer() Then

                'New 08.09.2014 - Sending inn UID and PWD for SQLServer
                bSQLServer = BB_UseSQLServer()
                ' Both engines are reached through OleDb, using whatever connection string
                ' FindBBConnectionString returns. The result goes into the local sConString, not
                ' into the field of the same name.
                sConString = FindBBConnectionString(True) 'True = Log the connectionstring

                myBBDB_AccessConnection = New OleDb.OleDbConnection(sConString)

                If bDebug Then MsgBox("Før myBBDB_AccessConnection.Open()" & sMyDatabasePath, MsgBoxStyle.Information, "DEBUG")
                myBBDB_AccessConnection.Open()
                If bDebug Then MsgBox("Etter myBBDB_AccessConnection.Open()" & sMyDatabasePath, MsgBoxStyle.Information, "DEBUG")

                ' One command serves both queries: StartLoad sets its text first, and this method
                ' then replaces the text with the FileSetup query.
                myBBDB_AccessCommand = myBBDB_AccessConnection.CreateCommand
                myBBDB_AccessCommand.CommandType = CommandType.Text
                myBBDB_AccessCommand.Connection = myBBDB_AccessConnection
                If bDebug Then MsgBox("Før StartLoad" & sMyDatabasePath, MsgBoxStyle.Information, "DEBUG")

                ' StartLoad hands back the Company reader through its ByRef argument, still open
                ' and already read to the end. It is closed below before the command is reused.
                bOK = StartLoad(iCompanyNo, myBBDB_AccessCommand, myBBDB_AccessReader)
                ' The return value is fixed here from StartLoad alone. The bOK values returned
                ' later by each FileSetup's Load overwrite the local variable but do not change
                ' what this function returns.
                Load = bOK

                If bOK Then
                    If bDebug Then MsgBox("bStartLoad=True", MsgBoxStyle.Information, "DEBUG")

                    ' The reader built from this list goes unchanged to FileSetup.Load, so the
                    ' list must carry every column that method reads. Bank's Enum_ID appears as
                    ' B.Enum_ID next to FileSetup's own EnumID.
                    sMySQL = "SELECT FileSetup_ID, Format_ID, EnumID, F.Bank_ID, ShortName, Description, Silent, Log, LogType, LogFilename, "
                    sMySQL = sMySQL & "LogOverwrite, LogShowStartStop, LogMaxLines, LogDetails, FileSetupOut, FileNameIn1, "
                    sMySQL = sMySQL & "FileNameIn2, FileNameIn3, BackupIn, Manual, OverWriteIn, WarningIn, FileNameOut1, "
                    sMySQL = sMySQL & "FileNameOut2, FileNameOut3, BackupOut, OverWriteOut, WarningOut, RemoveOldOut, "
                    sMySQL = sMySQL & "NotSplitOnAccount, SeqnoType, SeqNoTotal, SeqNoDay, Division, CompanyNo, AdditionalNo, "
                    sMySQL = sMySQL & "FromAccountingSys, InfoNewClient, KeepBatch, CtrlNegative, CtrlZip, CtrlAccount, "
                    sMySQL = sMySQL & "CtrlKID, ChangeDateDue, ChangeDateAll, RejectWrong, RedoWrong, Accumulation, "
                    sMySQL = sMySQL & "ClientToScreen, ClientToPrint, ClientToFile, ClientToMail, ReportToPrint1, ReportToPrint2, "
                    sMySQL = sMySQL & "ReportToPrint3, ReportToScreen1, ReportToScreen2, ReportToScreen3, Message, Version, "
                    sMySQL = sMySQL & "EDIFormat, ReturnMass, PreJCL, PostJCL, TreatSpecial, AutoMatch, MatchOCR, "
                    sMySQL = sMySQL & "ShowCorrections, PaymentType, Crypt, SplitAfter450, FilenameOut4, FormatOutID1, "
                    sMySQL = sMySQL & "FormatOutID2, FormatOutID3, FormatOutID4, MATCHOutGL, MATCHOutOCR, MATCHOutAutogiro, "
                    sMySQL = sMySQL & "MATCHOutRest, DelDays, ReportAllPayments, MergePayments, NotificationMail, NotificationPrint,"
                    sMySQL = sMySQL & "ChargeMeDomestic, ChargeMeAbroad, ChargesFromSetup, CodeNB, ExplanationNB, StructText, "
                    sMySQL = sMySQL & "StructInvoicePos, AddDays, MappingFileName, StructTextNegative, StructInvoicePosNegative, "
                    sMySQL = sMySQL & "SplitOCRandFBO, ExtractInfofromKID, BackupPath, UseSignalFile, FilenameSignalFile, "
                    sMySQL = sMySQL & "ValidateFormatAtImport, Sorting, SpecialMarker, B.Enum_ID, CurrencyToUse, Division2, TelepayDebitNO, StandardPurposeCode, SplitFiles, ISO20022 "
                    sMySQL = sMySQL & ",secFilenamePublicKey, secHash, secCypher, secEncrypt, secSign, secSecureEnvelope, secFilenameBankPublicKey, secCompressionType "
                    sMySQL = sMySQL & ",secPublicKey, secPrivateKey, secKeyCreationDate, secUserID, secPassword, secBANKPublicKey, FileEncoding, secConfidential "
                    sMySQL = sMySQL & ", FilenameSignalFileError "

                    ' These are inner joins. A FileSetup with no FileSetup2 row carrying the same
                    ' company and FileSetup_ID2, or with no matching Bank row, is not loaded at
                    ' all. Ordering by FileSetup_ID puts the collection in ID order, which is the
                    ' order in which CheckFilesetupChanges later counts deleted setups.
                    sSQLServer = sMySQL & "FROM FileSetup F, FileSetup2 I, Bank B " & _
                              "WHERE F.Company_ID = " & iCompanyNo.ToString & " AND " & _
                                    "F.Company_ID = I.Company_ID AND " & _
                                    "F.FileSetup_ID = I.FileSetup_ID2 AND " & _
                                    "F.Bank_ID = B.Bank_ID " & _
                              "ORDER BY FileSetup_ID ASC"

                    ' An OleDb connection allows one open reader at a time, so the Company reader
                    ' must be closed before ExecuteReader runs again on the same command.
                    If Not myBBDB_AccessReader.IsClosed Then myBBDB_AccessReader.Close()

                    myBBDB_AccessCommand.CommandText = sSQLServer

                    '-------- fetch the data --------
                    myBBDB_AccessReader = myBBDB_AccessCommand.ExecuteReader
                    ' reset collection
                    Me.oFileSetups = New FileSetups
                    ' An empty result still leaves a new, empty collection, so a company without
                    ' setups loads successfully with zero FileSetups.
                    If myBBDB_AccessReader.HasRows Then
                        ' loop thru each returned record and add to
                        ' collection
                        Do While myBBDB_AccessReader.Read
                            ' Each setup is added under its FileSetup_ID as text, so ID 7 goes
                            ' under the key "7". It then fills itself from the current reader row.
                            oFileSetup = Me.oFileSetups.Add(myBBDB_AccessReader.GetInt32(0).ToString)
                            ' The connection is passed along with the reader. The result of each
                            ' call is kept only in the local bOK and is not returned.
                            bOK = oFileSetup.Load(iCompanyNo, myBBDB_AccessReader, myBBDB_AccessConnection)
                        Loop
                    End If

                End If '      If bStartLoad Then

                ' Cleanup runs in reverse order of creation: reader, command, then the shared
                ' connection, which ends as Nothing. On the success path Load does not leave a
                ' connection open.
                If Not myBBDB_AccessReader Is Nothing Then
                    If Not myBBDB_AccessReader.IsClosed() Then
                        myBBDB_AccessReader.Close()
                    End If
                    myBBDB_AccessReader = Nothing
                End If

                If Not myBBDB_AccessCommand Is Nothing Then
                    myBBDB_AccessCommand.Dispose()
                    myBBDB_AccessCommand = Nothing
                End If

                If Not myBBDB_AccessConnection Is Nothing Then
                    If Not myBBDB_AccessConnection.State = ConnectionState.Closed Then
                        myBBDB_AccessConnection.Close()
                    End If
                    myBBDB_AccessConnection.Dispose()
                    myBBDB_AccessConnection = Nothing
                End If
            End If '        If sMyDatabasePath <> "" Then
            Exit Function

        Catch ex As Exception

            ' sSQLServer is assigned only after StartLoad has succeeded. Errors while opening the
            ' connection or reading Company are therefore raised again without SQL text, while
            ' errors in the FileSetup query or in FileSetup.Load carry the whole statement. The
            ' source is reported as LoadProfile either way.
            If Not EmptyString(sSQLServer) Then
                Err.Raise(Err.Number, "LoadProfile", Err.Description & vbCrLf & "SQL: " & sSQLServer)
            Else
                Err.Raise(Err.Number, "LoadProfile", Err.Description)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Reads the Company row for the given number into the fields and returns True when the row
    ''' exists. Columns are fetched by ordinal, so each index below must stay in step with its
    ''' position in the SELECT list; inserting a column in the middle shifts every later index by
    ''' one. The reader is handed back open through the ByRef argument.
    ''' </summary>
    Private Function StartLoad(ByRef iCompanyNo As Short, ByRef myBBDB_AccessCommand As OleDbCommand, ByRef myBBDB_AccessReader As OleDbDataReader) As Boolean

        Dim sMySQL As String
        StartLoad = False


        ' Fetch data from Company-table into class variables
        sMySQL = "SELECT Name, Adr1, Adr2, Adr3, Zip, City, CompanyNo, AdditionalNo, [Backup], BackupPath, code, Custom1Text, "
        sMySQL = sMySQL & "Custom1Value, Custom2Text, Custom2Value, Custom3Text, Custom3Value, Custom4Text, Custom4Value, "
        sMySQL = sMySQL & "InvoiceDescText, GeneralNoteText, ConString, ConUID, ConPWD, EmailSender, EmailDisplayName, "
        sMySQL = sMySQL & "EmailAutoSender, EmailAutoDisplayName, EmailAutoReceiver, EmailReplyAdress, EmailSMTPHost, "
        sMySQL = sMySQL & "EmailSMTP, EmailSupport, BaseCurrency, EmailCCSupport, AccountsFile, ERPPaymentID, ArchiveUseArchive, "
        sMySQL = sMySQL & "ManMatchFromERP, DelDays, CreateBackup, BckBeforeImport, BckBeforeExport, BckAfterExport, ExportBackuppath, "
        sMySQL = sMySQL & "ExportBackupGenerations, DisableAdminMenus, LockPelnoVik, RunTempCode, DebugCode, MaxSizeDB,"
        sMySQL = sMySQL & "StructuredOCR,StructuredInvoice, StructuredCreditNote, HistoryDelDays, TrimFreetext, UseReturnConfirmation, UseReturnRejection, UseReturnPosting, SEPASingle, EndToEndRefFromPelnoVik, "
        sMySQL = sMySQL & "UnDoDoubleMatched, UnDoAllDoubleMatched, Division, bbLanguage "
        ' The company number goes into the SQL as the decimal text of a Short, so 3 becomes "where
        ' Company_ID = 3".
        Dim sCommandText As String = sMySQL & " FROM Company where Company_ID = " & iCompanyNo.ToString
        myBBDB_AccessCommand.CommandText = sCommandText

        '-------- fetch the data --------
        myBBDB_AccessReader = myBBDB_AccessCommand.ExecuteReader

        ' Company_ID is expected to match one row. If several matched, the loop would end with the
        ' last row's non-NULL values, mixed with values from earlier rows wherever the last row
        ' has NULL.
        If myBBDB_AccessReader.HasRows Then
            ' loop thru each returned record and add to
            ' collection
            Do While myBBDB_AccessReader.Read
                ' Each column is copied only when it is not NULL, so a NULL keeps the field's
                ' current value. On a new object that is the default from
                ' Class_Initialize_Renamed. On an object loaded before, it is the earlier
                ' company's value, since Load does not reset fields between companies.
                If Not myBBDB_AccessReader.IsDBNull(0) Then
                    sCompanyName = myBBDB_AccessReader.GetString(0)
                    sCompanyName = Trim(sCompanyName)
                End If
                If Not myBBDB_AccessReader.IsDBNull(1) Then
                    sCompanyAdr1 = myBBDB_AccessReader.GetString(1)
                    sCompanyAdr1 = Trim(sCompanyAdr1)
                End If
                If Not myBBDB_AccessReader.IsDBNull(2) Then
                    sCompanyAdr2 = myBBDB_AccessReader.GetString(2)
                    sCompanyAdr2 = Trim(sCompanyAdr2)
                End If
                If Not myBBDB_AccessReader.IsDBNull(3) Then
                    sCompanyAdr3 = myBBDB_AccessReader.GetString(3)
                    sCompanyAdr3 = Trim(sCompanyAdr3)
                End If
                ' Zip, CompanyNo and AdditionalNo are kept untrimmed, unlike the name and address
                ' lines around them.
                If Not myBBDB_AccessReader.IsDBNull(4) Then sCompanyZip = myBBDB_AccessReader.GetString(4)
                If Not myBBDB_AccessReader.IsDBNull(5) Then
                    sCompanyCity = myBBDB_AccessReader.GetString(5)
                    sCompanyCity = Trim(sCompanyCity)
                End If
                If Not myBBDB_AccessReader.IsDBNull(6) Then sCompanyNo = myBBDB_AccessReader.GetString(6)
                If Not myBBDB_AccessReader.IsDBNull(7) Then sAdditionalNo = myBBDB_AccessReader.GetString(7)
                ' GetBoolean needs a Boolean-typed column. Backup is bracketed in the SELECT
                ' because BACKUP is a reserved word in SQL Server.
                If Not myBBDB_AccessReader.IsDBNull(8) Then bBackUp = myBBDB_AccessReader.GetBoolean(8)
                If Not myBBDB_AccessReader.IsDBNull(9) Then
                    sBackUpPath = Trim(RetrieveIllegalCharactersInString(myBBDB_AccessReader.GetString(9)))
                End If
                ' Replaces the marker text set in Class_Initialize_Renamed only when the column
                ' holds a value.
                If Not myBBDB_AccessReader.IsDBNull(10) Then sCode = myBBDB_AccessReader.GetString(10)
                If Not myBBDB_AccessReader.IsDBNull(11) Then
                    sCustom1Text = Trim(RetrieveIllegalCharactersInString(myBBDB_AccessReader.GetString(11)))
                End If
                ' Custom values are not trimmed, so leading and trailing blanks in a value
                ' survive, while the matching labels are trimmed.
                If Not myBBDB_AccessReader.IsDBNull(12) Then
                    sCustom1Value = RetrieveIllegalCharactersInString(myBBDB_AccessReader.GetString(12))
                End If
                If Not myBBDB_AccessReader.IsDBNull(13) Then
                    sCustom2Text = Trim(RetrieveIllegalCharactersInString(myBBDB_AccessReader.GetString(13)))
                End If
                If Not myBBDB_AccessReader.IsDBNull(14) Then
                    sCustom2Value = RetrieveIllegalCharactersInString(myBBDB_AccessReader.GetString(14))
                End If
                If Not myBBDB_AccessReader.IsDBNull(15) Then
                    sCustom3Text = Trim(RetrieveIllegalCharactersInString(myBBDB_AccessReader.GetString(15)))
                End If
                If Not myBBDB_AccessReader.IsDBNull(16) Then
                    sCustom3Value = RetrieveIllegalCharactersInString(myBBDB_AccessReader.GetString(16))
                End If
                If Not myBBDB_AccessReader.IsDBNull(17) Then
                    sCustom4Text = Trim(RetrieveIllegalCharactersInString(myBBDB_AccessReader.GetString(17)))
                End If
                If Not myBBDB_AccessReader.IsDBNull(18) Then
                    sCustom4Value = RetrieveIllegalCharactersInString(myBBDB_AccessReader.GetString(18))
                End If
                If Not myBBDB_AccessReader.IsDBNull(19) Then
                    sInvoiceDescText = myBBDB_AccessReader.GetString(19)
                    sInvoiceDescText = Trim(sInvoiceDescText)
                End If
                If Not myBBDB_AccessReader.IsDBNull(20) Then
                    sGeneralNoteText = myBBDB_AccessReader.GetString(20)
                    sGeneralNoteText = Trim(sGeneralNoteText)
                End If
                If Not myBBDB_AccessReader.IsDBNull(21) Then
                    sConString = myBBDB_AccessReader.GetString(21)
                    sConString = Trim(sConString)
                End If

                If Not myBBDB_AccessReader.IsDBNull(22) Then
                    sConUID = Trim(myBBDB_AccessReader.GetString(22))
                End If

                ' Stored as read, without pwDeCrypt. The column holds the same form the ConPWD
                ' setter produces, and the getter decrypts it on demand.
                If Not myBBDB_AccessReader.IsDBNull(23) Then
                    sConPWD = Trim(myBBDB_AccessReader.GetString(23))
                End If

                If Not myBBDB_AccessReader.IsDBNull(24) Then
                    sEmailSender = Trim(myBBDB_AccessReader.GetString(24))
                End If

                If Not myBBDB_AccessReader.IsDBNull(25) Then
                    sEmailDisplayName = Trim(myBBDB_AccessReader.GetString(25))
                End If

                If Not myBBDB_AccessReader.IsDBNull(26) Then
                    sEmailAutoSender = Trim(myBBDB_AccessReader.GetString(26))
                End If

                If Not myBBDB_AccessReader.IsDBNull(27) Then
                    sEmailAutoDisplayName = Trim(myBBDB_AccessReader.GetString(27))
                End If

                If Not myBBDB_AccessReader.IsDBNull(28) Then
                    sEmailAutoReceiver = Trim(myBBDB_AccessReader.GetString(28))
                End If

                If Not myBBDB_AccessReader.IsDBNull(29) Then
                    sEmailReplyAdress = Trim(myBBDB_AccessReader.GetString(29))
                End If

                If Not myBBDB_AccessReader.IsDBNull(30) Then
                    seMailSMTPHost = Trim(myBBDB_AccessReader.GetString(30))
                End If
                If Not myBBDB_AccessReader.IsDBNull(31) Then
                    bEmailSMTP = myBBDB_AccessReader.GetBoolean(31)
                End If
                If Not myBBDB_AccessReader.IsDBNull(32) Then
                    sEmailSupport = Trim(myBBDB_AccessReader.GetString(32))
                End If
                If Not myBBDB_AccessReader.IsDBNull(33) Then
                    sBaseCurrency = Trim(myBBDB_AccessReader.GetString(33))
                End If
                If Not myBBDB_AccessReader.IsDBNull(34) Then
                    sEmailCCSupport = Trim(myBBDB_AccessReader.GetString(34))
                End If
                If Not myBBDB_AccessReader.IsDBNull(35) Then
                    sAccountsFile = Trim(myBBDB_AccessReader.GetString(35))
                End If
                If Not myBBDB_AccessReader.IsDBNull(36) Then
                    sERPPaymentID = Trim(myBBDB_AccessReader.GetString(36))
                End If
                If Not myBBDB_AccessReader.IsDBNull(37) Then
                    bUseArchive = myBBDB_AccessReader.GetBoolean(37)
                End If
                If Not myBBDB_AccessReader.IsDBNull(38) Then
                    bManMatchFromERP = myBBDB_AccessReader.GetBoolean(38)
                End If
                If Not myBBDB_AccessReader.IsDBNull(39) Then
                    ' The GetInt32 result is narrowed to Short under Option Strict Off, so a
                    ' DelDays above 32767 raises an overflow here.
                    iDelDays = myBBDB_AccessReader.GetInt32(39)
                End If
                If Not myBBDB_AccessReader.IsDBNull(40) Then
                    bCreateBackup = myBBDB_AccessReader.GetBoolean(40)
                End If
                If Not myBBDB_AccessReader.IsDBNull(41) Then
                    bBckBeforeImport = myBBDB_AccessReader.GetBoolean(41)
                End If
                If Not myBBDB_AccessReader.IsDBNull(42) Then
                    bBckBeforeExport = myBBDB_AccessReader.GetBoolean(42)
                End If
                If Not myBBDB_AccessReader.IsDBNull(43) Then
                    bBckAfterExport = myBBDB_AccessReader.GetBoolean(43)
                End If
                If Not myBBDB_AccessReader.IsDBNull(44) Then
                    sExportBackuppath = Trim(RetrieveIllegalCharactersInString(myBBDB_AccessReader.GetString(44)))
                End If
                If Not myBBDB_AccessReader.IsDBNull(45) Then
                    ' Same Short narrowing as DelDays, so the generation count must fit in a
                    ' Short.
                    iExportBackupGenerations = myBBDB_AccessReader.GetInt32(45)
                End If
                If Not myBBDB_AccessReader.IsDBNull(46) Then
                    bDisableAdminMenus = myBBDB_AccessReader.GetBoolean(46)
                End If
                If Not myBBDB_AccessReader.IsDBNull(47) Then
                    bLockPelnoVik = myBBDB_AccessReader.GetBoolean(47)
                End If
                If Not myBBDB_AccessReader.IsDBNull(48) Then
                    bRunTempCode = myBBDB_AccessReader.GetBoolean(48)
                End If
                If Not myBBDB_AccessReader.IsDBNull(49) Then
                    iDebugCode = myBBDB_AccessReader.GetInt32(49)
                End If
                If Not myBBDB_AccessReader.IsDBNull(50) Then
                    iMaxSizeDB = myBBDB_AccessReader.GetInt32(50)
                End If
                If Not myBBDB_AccessReader.IsDBNull(51) Then
                    sStructuredOCR = Trim(myBBDB_AccessReader.GetString(51))
                End If
                If Not myBBDB_AccessReader.IsDBNull(52) Then
                    sStructuredInvoice = Trim(myBBDB_AccessReader.GetString(52))
                End If
                If Not myBBDB_AccessReader.IsDBNull(53) Then
                    sStructuredCreditNote = Trim(myBBDB_AccessReader.GetString(53))
                End If
                If Not myBBDB_AccessReader.IsDBNull(54) Then
                    ' Trim turns the number into text and the assignment converts it back, so 60
                    ' becomes "60" and then 60 again and the value is unchanged.
                    iHistoryDelDays = Trim(myBBDB_AccessReader.GetInt32(54))
                End If
                If Not myBBDB_AccessReader.IsDBNull(55) Then
                    ' The flags from here on go through the same text round trip: True becomes
                    ' "True" and converts back to True.
                    bTrimFreetext = Trim(myBBDB_AccessReader.GetBoolean(55))
                End If
                If Not myBBDB_AccessReader.IsDBNull(56) Then
                    bUseReturnConfirmation = Trim(myBBDB_AccessReader.GetBoolean(56))
                End If
                If Not myBBDB_AccessReader.IsDBNull(57) Then
                    bUseReturnRejection = Trim(myBBDB_AccessReader.GetBoolean(57))
                End If
                If Not myBBDB_AccessReader.IsDBNull(58) Then
                    bUseReturnPosting = Trim(myBBDB_AccessReader.GetBoolean(58))
                End If
                If Not myBBDB_AccessReader.IsDBNull(59) Then
                    bSEPASingle = Trim(myBBDB_AccessReader.GetBoolean(59))
                End If
                If Not myBBDB_AccessReader.IsDBNull(60) Then
                    bEndToEndRefFromPelnoVik = Trim(myBBDB_AccessReader.GetBoolean(60))
                End If
                If Not myBBDB_AccessReader.IsDBNull(61) Then
                    bUnDoDoubleMatched = Trim(myBBDB_AccessReader.GetBoolean(61))
                End If
                If Not myBBDB_AccessReader.IsDBNull(62) Then
                    bUnDoAllDoubleMatched = Trim(myBBDB_AccessReader.GetBoolean(62))
                End If

                If Not myBBDB_AccessReader.IsDBNull(63) Then
                    sDivision = myBBDB_AccessReader.GetString(63).Trim
                End If

                If Not myBBDB_AccessReader.IsDBNull(64) Then
                    sbbLanguage = myBBDB_AccessReader.GetString(64).Trim
                End If

                ' A blank or NULL bbLanguage leaves the Language app setting as it was, so the
                ' last non-empty language loaded in the process stays in effect.
                If Not EmptyString(sbbLanguage) Then
                    ConfigurationManager.AppSettings("Language") = sbbLanguage
                End If

            Loop

            ' Reached only when the reader had rows, even if every column in them was NULL.
            StartLoad = True

        Else
            ' No Company row was found. Load then skips the FileSetup query and returns False,
            ' with the fields still at their previous values.
            StartLoad = False
        End If

    End Function
    ''' <summary>
    ''' Saves the company through the Jet OLE DB provider on the database file named by
    ''' BB_DatabasePath, whatever the SQL Server setting is. All writes go through one transaction
    ''' on the shared connection. A second connection outside that transaction reads the stored
    ''' company number and, when the Company row is rewritten, serves the client and account
    ''' lookups. Returns True without any database work when the watermark is NoChange.
    ''' </summary>
    Public Function Save_Old(ByRef iCompanyNo As Short) As Boolean

        Dim myBBDB_AccessCommand As OleDbCommand = Nothing
        Dim myBBDB_AccessTransaction As OleDbTransaction = Nothing
        Dim myBBDB_AccessReader As OleDbDataReader = Nothing
        Dim myBBDB_AccessSelectCommand As OleDbCommand = Nothing
        Dim myBBDB_AccessSelectConnection As OleDbConnection = Nothing
        Dim sMySQL As String = ""
        Dim bOK As Boolean = True
        On Error GoTo ErrorHandler

        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim oLicense As License
        Dim bSaveCompany As Boolean = False
        Dim bCompanyExist As Boolean
        Dim bFileSetupChange As Boolean = False
        Dim bInsertCompany As Boolean = False

        bCompanyExist = False
        bFileSetupChange = False
        bInsertCompany = False

        ' Decide whether to save file setup or not
        Select Case eStatus

            ' At NoChange nothing at company level or below is written, even if some setups carry
            ' their own changed statuses, because the method exits before the setup loop.
            Case CollectionStatus.NoChange
                bSaveCompany = True

            ' SeqNoChange and ChangeUnder skip the Company UPDATE but still go on to the setups
            ' below.
            Case CollectionStatus.SeqNoChange
                bFileSetupChange = False

            Case CollectionStatus.ChangeUnder
                bFileSetupChange = False

            ' Changed rewrites the Company row and then the setups.
            Case CollectionStatus.Changed
                bFileSetupChange = True

            ' NewCol and Deleted both rebuild the company from scratch: the stored rows are
            ' deleted, every child is marked NewCol, and a Company row is inserted before the
            ' UPDATE.
            Case CollectionStatus.NewCol
                bInsertCompany = True
                bFileSetupChange = True

            Case CollectionStatus.Deleted
                bInsertCompany = True
                bFileSetupChange = True

        End Select

        ' Updates are not necessary in the firmprofile
        If bSaveCompany = True Then
            Save_Old = True
            Exit Function
        End If

        ' open database

        myBBDB_AccessConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & BB_DatabasePath(False, True, True))
        ' Booleans further down are written with Str, which gives True or False; Jet SQL accepts
        ' both as literals.
        myBBDB_AccessConnection.Open()

        ' A second connection that is not enlisted in the transaction opened below. It is used
        ' only for reads.
        myBBDB_AccessSelectConnection = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & BB_DatabasePath(False, True, True))
        myBBDB_AccessSelectConnection.Open()

        myBBDB_AccessCommand = myBBDB_AccessConnection.CreateCommand
        myBBDB_AccessCommand.Connection = myBBDB_AccessConnection
        myBBDB_AccessCommand.CommandType = CommandType.Text

        ' start the transaction
        myBBDB_AccessTransaction = myBBDB_AccessConnection.BeginTransaction

        'Assign transaction obect for a pending local transaction
        myBBDB_AccessCommand.Transaction = myBBDB_AccessTransaction

        ' delete all previous records for company in FileSetup and  client Headtable if any

        If bInsertCompany Then
            ' DELETE * is Jet's form of the statement. Only FileSetup, FileSetup2, Client and
            ' ClientFormat rows are removed. Account rows stay, which is why the account helpers
            ' first look for an existing row with the same account number. Reports rows are
            ' replaced setup by setup in the report helper.
            sMySQL = "DELETE * from FileSetup WHERE Company_ID = " & iCompanyNo.ToString
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

            sMySQL = "DELETE * from FileSetup2 WHERE Company_ID = " & iCompanyNo.ToString
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

            sMySQL = "DELETE * from Client WHERE Company_ID = " & iCompanyNo.ToString
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

            sMySQL = "DELETE * from ClientFormat WHERE Company_ID = " & iCompanyNo.ToString
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

            ' After the delete no setup, client or format rows of the company remain. Every object
            ' is therefore marked NewCol so the helpers insert it again instead of updating a row
            ' that no longer exists.
            For Each oFileSetup In Me.FileSetups
                oFileSetup.Status = CollectionStatus.NewCol
                For Each oClient In oFileSetup.Clients
                    oClient.Status = CollectionStatus.NewCol
                    For Each oAccount In oClient.Accounts
                        oAccount.Status = CollectionStatus.NewCol
                    Next
                Next
            Next
        End If ' If bInsertCompany Then

        If bInsertCompany = True Then
            ' Inserts a Company row carrying only its ID. Both insert cases also set
            ' bFileSetupChange, so the UPDATE below always fills in the rest.
            sMySQL = "INSERT INTO Company(Company_ID) VALUES(" & iCompanyNo.ToString & " )"
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()
        End If

        ' update company details
        If bFileSetupChange Then


            ' check if company-no is changed, hence a licensechange
            sMySQL = "SELECT CompanyNo, AdditionalNo FROM Company WHERE Company_ID = " & iCompanyNo.ToString
            ' Built on the select connection and then passed to the client and account helpers,
            ' which reuse it for their lookups. When the Company row is not rewritten it stays
            ' Nothing, and the helpers build their own command on the shared connection.
            myBBDB_AccessSelectCommand = myBBDB_AccessSelectConnection.CreateCommand
            myBBDB_AccessSelectCommand.CommandType = CommandType.Text
            myBBDB_AccessSelectCommand.Connection = myBBDB_AccessSelectConnection
            myBBDB_AccessSelectCommand.CommandText = sMySQL
            myBBDB_AccessReader = myBBDB_AccessSelectCommand.ExecuteReader

            Dim sOldCompanyno As String
            Dim sOldAdditionalNo As String
            ' Only the first row is read. A missing row or NULL columns leave sOldCompanyno as
            ' Nothing, which VB string comparison treats as equal to "", so no setup is updated
            ' below.
            If myBBDB_AccessReader.HasRows Then
                Do While myBBDB_AccessReader.Read()
                    If Not myBBDB_AccessReader.IsDBNull(0) Then sOldCompanyno = myBBDB_AccessReader.GetString(0)
                    If Not myBBDB_AccessReader.IsDBNull(1) Then sOldAdditionalNo = myBBDB_AccessReader.GetString(1)
                    Exit Do
                Loop
            End If
            myBBDB_AccessReader.Close()

            ' Update fields if filesetup.companyno = oldcompanyno
            oLicense = New License
            ' Text comparison makes the test case-insensitive. The propagation runs only when the
            ' licensed services string contains no T or t anywhere.
            If InStr(oLicense.LicServicesAvailable, "T", CompareMethod.Text) = 0 Then
                If sOldCompanyno <> "" Then
                    For Each oFileSetup In Me.FileSetups
                        ' Example: the stored CompanyNo is "123" and the profile now holds "456".
                        ' Each setup still holding "123" gets "456", the company's AdditionalNo
                        ' and status Changed, so the loop below rewrites its row. Setups with any
                        ' other number keep theirs.
                        If oFileSetup.CompanyNo = sOldCompanyno Then
                            oFileSetup.CompanyNo = sCompanyNo
                            oFileSetup.AdditionalNo = sAdditionalNo
                            oFileSetup.Status = CollectionStatus.Changed
                        End If
                    Next
                End If
            End If
            oLicense = Nothing

            ' The statement is built by concatenation. Text values go inside single quotes.
            ' Numbers go through Str, whose leading blank for positive values is harmless in SQL.
            ' Booleans go through Str as True or False.
            sMySQL = "UPDATE Company SET " & _
                "Name = '" & Trim(sCompanyName) & "', " & _
                "Adr1= '" & Trim(sCompanyAdr1) & "', " & _
                "Adr2 = '" & Trim(sCompanyAdr2) & "', " & _
                "Adr3= '" & Trim(sCompanyAdr3) & "', " & _
                "Zip = '" & sCompanyZip & "', " & _
                "City= '" & Trim(sCompanyCity) & "', " & _
                "CompanyNo = '" & sCompanyNo & "', " & _
                "AdditionalNo = '" & sAdditionalNo & _
                "', BackUp = " & Str(bBackUp) & ", " & _
                "BackUpPath = '" & ReplaceIllegalCharactersInString(sBackUpPath, False)
            sMySQL = sMySQL & "', DelDays = " & Str(iDelDays)
            sMySQL = sMySQL & ", Custom1Text = '" & Trim(ReplaceIllegalCharactersInString(sCustom1Text, False)) & "'"
            sMySQL = sMySQL & ", Custom1Value = '" & ReplaceIllegalCharactersInString(sCustom1Value, False) & "'"
            sMySQL = sMySQL & ", Custom2Text = '" & Trim(ReplaceIllegalCharactersInString(sCustom2Text, False)) & "'"
            sMySQL = sMySQL & ", Custom2Value = '" & ReplaceIllegalCharactersInString(sCustom2Value, False) & "'"
            sMySQL = sMySQL & ", Custom3Text = '" & Trim(ReplaceIllegalCharactersInString(sCustom3Text, False)) & "'"
            sMySQL = sMySQL & ", Custom3Value = '" & ReplaceIllegalCharactersInString(sCustom3Value, False) & "'"
            sMySQL = sMySQL & ", Custom4Text = '" & Trim(ReplaceIllegalCharactersInString(sCustom4Text, False)) & "'"
            sMySQL = sMySQL & ", Custom4Value = '" & ReplaceIllegalCharactersInString(sCustom4Value, False) & "'"
            sMySQL = sMySQL & ", InvoiceDescText = '" & Trim(sInvoiceDescText) & "'"
            sMySQL = sMySQL & ", GeneralNoteText = '" & sGeneralNoteText & "'"
            sMySQL = sMySQL & ", ConString = '" & Trim(sConString) & "', ConUID = '" & Trim(sConUID) & "', ConPWD = '" & sConPWD & "'"

            sMySQL = sMySQL & ", EmailSender = '" & Trim(sEmailSender) & "', EmailDisplayName = '" & Trim(sEmailDisplayName) & "'"
            sMySQL = sMySQL & ", EMailAutoSender = '" & Trim(sEmailAutoSender) & "'"
            sMySQL = sMySQL & ", EmailAutoDisplayName = '" & Trim(sEmailAutoDisplayName) & "'"
            sMySQL = sMySQL & ", EmailAutoReceiver = '" & sEmailAutoReceiver & "'"
            sMySQL = sMySQL & ", EMailReplyAdress = '" & Trim(sEmailReplyAdress) & "'"
            sMySQL = sMySQL & ", EmailSMTPHost = '" & Trim(seMailSMTPHost) & "', EmailSMTP = " & Trim(CStr(bEmailSMTP))
            sMySQL = sMySQL & ", EmailSupport = '" & Trim(sEmailSupport)
            sMySQL = sMySQL & "', EmailCCSupport = '" & Trim(sEmailCCSupport) & "', AccountsFile = '" & Trim(sAccountsFile)
            sMySQL = sMySQL & "', ManMatchFromERP = " & Str(bManMatchFromERP)
            sMySQL = sMySQL & ", RunTempCode = " & Str(bRunTempCode)
            sMySQL = sMySQL & ", DebugCode = " & Str(iDebugCode)
            sMySQL = sMySQL & ", MaxSizeDB = " & Trim(Str(iMaxSizeDB))
            sMySQL = sMySQL & ", ArchiveUseArchive = " & Str(bUseArchive)
            sMySQL = sMySQL & ", DisableAdminMenus = " & Str(bDisableAdminMenus)
            sMySQL = sMySQL & ", LockPelnoVik = " & Str(bLockPelnoVik)
            sMySQL = sMySQL & ", BaseCurrency = '" & Trim(sBaseCurrency) & "'"
            ' For company 5 this gives "WHERE Company_ID =  5"; the doubled blank comes from Str.
            sMySQL = sMySQL & " WHERE Company_ID = " & Str(iCompanyNo)
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

        End If ' If bFileSetupChange Then

        ' one of the detaisfields in File have changed
        Dim iFileSetupIndex As Short
        Dim bFilesetupSaved As Boolean

        ' Builds the renumbering table while the Deleted statuses are still in place. It must run
        ' before the loop, because SaveFilesetup resets each status to NoChange as it goes.
        iFileSetupIndex = CheckFilesetupChanges()
        bFilesetupSaved = False

        For Each oFileSetup In Me.FileSetups

            ' for each FileSetup in collection, save each element
            ' (still not Add to Collection - ambition to build a new collection with only saved
            ' elements )

            bFilesetupSaved = SaveFilesetup(iCompanyNo, oFileSetup, myBBDB_AccessCommand, False)

            ' Reports, clients and accounts of a setup are handled only when SaveFilesetup
            ' returned True, which happens for ChangeUnder, Changed and NewCol. For a setup at
            ' NoChange or SeqNoChange, the clients are skipped here.
            If bFilesetupSaved Then
                ' Try to save reports
                bFilesetupSaved = False
                ' Reports are stored under the renumbered ID. SaveReports returns True, so the
                ' client step follows whenever the reports were written.
                bFilesetupSaved = SaveReports(iCompanyNo, oFileSetup.Reports, CheckFilesetupChanges(CShort(oFileSetup.FileSetup_ID)), myBBDB_AccessCommand, False)
            End If

            If bFilesetupSaved Then
                bFilesetupSaved = False

                For Each oClient In oFileSetup.Clients

                    ' Clients marked Deleted are passed over here, so they are neither written nor
                    ' removed from memory.
                    If Not oClient.Status = CollectionStatus.Deleted Then

                        ' The select command is passed ByRef. If it is Nothing, the helper creates
                        ' one, and the following clients and accounts reuse it.
                        bFilesetupSaved = SaveClient_old(iCompanyNo, oClient, CShort(oFileSetup.FileSetup_ID), myBBDB_AccessCommand, myBBDB_AccessSelectCommand)

                        If bFilesetupSaved Then

                            bFilesetupSaved = False
                            ' Only the last account's result is kept in the flag, and the flag is
                            ' reset before the next client anyway.
                            For Each oAccount In oClient.Accounts
                                bFilesetupSaved = SaveAccount_old(iCompanyNo, oAccount, CShort(oFileSetup.FileSetup_ID), CShort(oClient.Index), myBBDB_AccessCommand, myBBDB_AccessSelectCommand)
                            Next

                        End If
                    End If
                Next

            End If

        Next 'For Each oFileSetup In Me.FileSetups

        ' Change back for safety
        iFileSetupIndex = CheckFilesetupChanges(-1)

        ' Commit new records
        myBBDB_AccessTransaction.Commit()

        If Not myBBDB_AccessCommand Is Nothing Then
            myBBDB_AccessCommand.Dispose()
            myBBDB_AccessCommand = Nothing
        End If
        If Not myBBDB_AccessSelectCommand Is Nothing Then
            myBBDB_AccessSelectCommand.Dispose()
            myBBDB_AccessSelectCommand = Nothing
        End If
        If Not myBBDB_AccessTransaction Is Nothing Then
            myBBDB_AccessTransaction.Dispose()
            myBBDB_AccessTransaction = Nothing
        End If
        If Not myBBDB_AccessReader Is Nothing Then
            If Not myBBDB_AccessReader.IsClosed Then
                myBBDB_AccessReader.Close()
            End If
            myBBDB_AccessReader = Nothing
        End If
        If Not myBBDB_AccessSelectConnection Is Nothing Then
            If Not myBBDB_AccessSelectConnection.State = ConnectionState.Closed Then

                ' When RunTime() reports False, a timestamp and the first 500 characters of the
                ' current stack trace are appended to a fixed log file before the select
                ' connection is closed.
                If RunTime() = False Then
                    ' log to file in DEBUG-folder
                    Dim oFs As Scripting.FileSystemObject
                    Dim oTextStream As Scripting.TextStream
                    Dim sFileName As String = "c:\projects.net\CompanyLogg.dat"
                    Dim sCallStack As String
                    ' 16.11.2016 changed from substring(0,2000) to cop off at 500 characters
                    ' because of stack overflow over the specified size limit
                    sCallStack = System.Environment.StackTrace.Substring(0, 500)
                    oFs = New Scripting.FileSystemObject
                    oTextStream = oFs.OpenTextFile(sFileName, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
                    oTextStream.Write(Now.ToString & "Company.Save, myBBDB_AccessSelectConnection.Close()" & vbCrLf & sCallStack & vbCrLf)
                    oTextStream.Close()
                    oTextStream = Nothing
                    oFs = Nothing

                End If

                myBBDB_AccessSelectConnection.Close()
            End If
            myBBDB_AccessSelectConnection.Dispose()
            myBBDB_AccessSelectConnection = Nothing
        End If
        Save_Old = True
        Exit Function

' Any error after On Error GoTo lands here. The commands are disposed, the transaction is rolled
' back so none of the deletes, inserts or updates remain, the reader and select connection are
' closed, and the original error number, source and description are raised again. Statuses the
' helpers already reset to NoChange in memory are not restored, and the shared connection stays
' open.
ErrorHandler:

        ' Send in 060809 - rremove transactions if errors.
        If myBBDB_AccessCommand IsNot Nothing Then
            myBBDB_AccessCommand.Dispose()
            myBBDB_AccessCommand = Nothing
        End If
        If myBBDB_AccessSelectCommand IsNot Nothing Then
            myBBDB_AccessSelectCommand.Dispose()
            myBBDB_AccessSelectCommand = Nothing
        End If
        If myBBDB_AccessTransaction IsNot Nothing Then
            myBBDB_AccessTransaction.Rollback() 'New 020609
            myBBDB_AccessTransaction.Dispose()
            myBBDB_AccessTransaction = Nothing
        End If
        If myBBDB_AccessReader IsNot Nothing Then
            If Not myBBDB_AccessReader.IsClosed Then
                myBBDB_AccessReader.Close()
            End If
            myBBDB_AccessReader = Nothing
        End If
        If myBBDB_AccessSelectConnection IsNot Nothing Then
            If Not myBBDB_AccessSelectConnection.State = ConnectionState.Closed Then
                myBBDB_AccessSelectConnection.Close()
            End If
            myBBDB_AccessSelectConnection.Dispose()
            myBBDB_AccessSelectConnection = Nothing
        End If

        Err.Raise(Err.Number, Err.Source, Err.Description)

    End Function

    ''' <summary>
    ''' Saves the company on whichever engine BB_UseSQLServer selects, using the connection string
    ''' from FindBBConnectionString. It differs from Save_Old in four ways: Booleans are written as
    ''' 1 or 0 for SQL Server, apostrophes in the name and address fields are doubled, the Company
    ''' columns Save_Old omits are also written, and all setups and reports are saved in one pass
    ''' before clients and accounts in a second. Returns True at once at NoChange. Otherwise all
    ''' writes run in one transaction, committed at the end or rolled back on error.
    ''' </summary>
    Public Function Save(ByRef iCompanyNo As Short) As Boolean

        Dim myBBDB_AccessCommand As OleDbCommand = Nothing
        Dim myBBDB_AccessTransaction As OleDbTransaction = Nothing
        Dim myBBDB_AccessReader As OleDbDataReader = Nothing
        Dim myBBDB_AccessSelectConnection As OleDbConnection = Nothing
        Dim sMySQL As String = ""
        Dim bOK As Boolean = True
        On Error GoTo ErrorHandler

        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oAccount As Account
        Dim oLicense As License
        Dim bSaveCompany As Boolean = False
        Dim bFileSetupChange As Boolean = False
        Dim bInsertCompany As Boolean = False

        bFileSetupChange = False
        bInsertCompany = False

        ' Decide whether to save file setup or not
        Select Case eStatus

            ' As in Save_Old, NoChange ends the call before any connection is opened, whatever the
            ' statuses of the setups beneath.
            Case CollectionStatus.NoChange
                bSaveCompany = True

            Case CollectionStatus.SeqNoChange
                bFileSetupChange = False

            Case CollectionStatus.ChangeUnder
                bFileSetupChange = False

            Case CollectionStatus.Changed
                bFileSetupChange = True

            Case CollectionStatus.NewCol
                bInsertCompany = True
                bFileSetupChange = True

            Case CollectionStatus.Deleted
                bInsertCompany = True
                bFileSetupChange = True

        End Select

        ' Updates are not necessary in the firmprofile
        If bSaveCompany = True Then
            Save = True
            Exit Function
        End If

        ' Decides the Boolean literal form for every statement below. CStr(-b) turns True into "1"
        ' and False into "0" for SQL Server bit columns, while Str(b) gives True or False for Jet.
        Dim bSQLServer As Boolean = BB_UseSQLServer()

        ' open database
        'New 08.09.2014 - Sending inn UID and PWD for SQLServer
        Dim sMyConString As String = FindBBConnectionString(True) 'True = Log the connectionstring

        myBBDB_AccessConnection = New OleDb.OleDbConnection(sMyConString)

        ' The command and transaction for every write below are created on this connection, which
        ' is left open in the shared field when the method returns.
        myBBDB_AccessConnection.Open()

        myBBDB_AccessSelectConnection = New OleDbConnection(sMyConString)
        myBBDB_AccessSelectConnection.Open()

        myBBDB_AccessCommand = myBBDB_AccessConnection.CreateCommand
        myBBDB_AccessCommand.Connection = myBBDB_AccessConnection
        myBBDB_AccessCommand.CommandType = CommandType.Text

        ' start the transaction
        myBBDB_AccessTransaction = myBBDB_AccessConnection.BeginTransaction

        'Assign transaction obect for a pending local transaction
        myBBDB_AccessCommand.Transaction = myBBDB_AccessTransaction

        ' delete all previous records for company in FileSetup and  client Headtable if any
        ' 08.10.2013 - Removed the code below - we will delete each filesetup when we don't need it.
        ' 07.06.2017 - Added back here
        If bInsertCompany Then
            ' Plain DELETE FROM is accepted by both engines. ClientFormat and Client rows are
            ' removed before FileSetup and FileSetup2. Account rows are kept, as in Save_Old.
            sMySQL = "DELETE from ClientFormat WHERE Company_ID = " & iCompanyNo.ToString
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

            sMySQL = "DELETE from Client WHERE Company_ID = " & iCompanyNo.ToString
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

            sMySQL = "DELETE from FileSetup WHERE Company_ID = " & iCompanyNo.ToString
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

            sMySQL = "DELETE from FileSetup2 WHERE Company_ID = " & iCompanyNo.ToString
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

            For Each oFileSetup In Me.FileSetups
                oFileSetup.Status = CollectionStatus.NewCol
                For Each oClient In oFileSetup.Clients
                    oClient.Status = CollectionStatus.NewCol
                    For Each oAccount In oClient.Accounts
                        oAccount.Status = CollectionStatus.NewCol
                    Next
                Next
            Next
        End If ' If bInsertCompany Then

        ' Same as Save_Old: an ID-only Company row that the UPDATE below completes.
        If bInsertCompany = True Then
            sMySQL = "INSERT INTO Company(Company_ID) VALUES(" & iCompanyNo.ToString & " )"
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()
        End If

        ' update company details
        If bFileSetupChange Then


            ' check if company-no is changed, hence a licensechange
            sMySQL = "SELECT CompanyNo, AdditionalNo FROM Company WHERE Company_ID = " & iCompanyNo.ToString
            ' Read on the transaction's own command. For a company inserted just above, the
            ' columns are NULL, so nothing is propagated.
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessReader = myBBDB_AccessCommand.ExecuteReader

            Dim sOldCompanyno As String
            Dim sOldAdditionalNo As String
            If myBBDB_AccessReader.HasRows Then
                Do While myBBDB_AccessReader.Read()
                    If Not myBBDB_AccessReader.IsDBNull(0) Then sOldCompanyno = myBBDB_AccessReader.GetString(0)
                    If Not myBBDB_AccessReader.IsDBNull(1) Then sOldAdditionalNo = myBBDB_AccessReader.GetString(1)
                    Exit Do
                Loop
            End If
            ' The reader must be closed before the UPDATE, because the same command and connection
            ' cannot run another statement while a reader is open.
            myBBDB_AccessReader.Close()

            ' Update fields if filesetup.companyno = oldcompanyno
            oLicense = New License
            ' Propagation also requires that DNBX does not occur in the licensed services string.
            ' Both tests ignore case.
            If InStr(oLicense.LicServicesAvailable, "T", CompareMethod.Text) = 0 And InStr(oLicense.LicServicesAvailable, "DNBX", CompareMethod.Text) = 0 Then
                If sOldCompanyno <> "" Then
                    For Each oFileSetup In Me.FileSetups
                        If oFileSetup.CompanyNo = sOldCompanyno Then
                            oFileSetup.CompanyNo = sCompanyNo
                            ' A blank company AdditionalNo leaves each setup's own AdditionalNo in
                            ' place. Save_Old instead overwrites it with the blank.
                            If Not EmptyString(sAdditionalNo) Then
                                oFileSetup.AdditionalNo = sAdditionalNo
                            End If
                            oFileSetup.Status = CollectionStatus.Changed
                        End If
                    Next
                End If
            End If
            oLicense = Nothing

            ' Each apostrophe in the name, address lines and city is doubled, which is the SQL
            ' escape. "Kid's Corner" is written as 'Kid''s Corner' and read back with a single
            ' apostrophe.
            sMySQL = "UPDATE Company SET " & _
                "Name = '" & Replace(Trim(sCompanyName), "'", "''") & "', " & _
                "Adr1= '" & Replace(Trim(sCompanyAdr1), "'", "''") & "', " & _
                "Adr2 = '" & Replace(Trim(sCompanyAdr2), "'", "''") & "', " & _
                "Adr3= '" & Replace(Trim(sCompanyAdr3), "'", "''") & "', " & _
                "Zip = '" & sCompanyZip & "', " & _
                "City= '" & Replace(Trim(sCompanyCity), "'", "''") & "', " & _
                "CompanyNo = '" & sCompanyNo & "', " & _
                "AdditionalNo = '" & sAdditionalNo
            ' BACKUP is a reserved word in SQL Server, so the column is bracketed there. With
            ' bBackUp True, the SQL Server branch emits "[BackUp] = 1" and the Jet branch emits
            ' "BackUp = True".
            If bSQLServer Then
                sMySQL = sMySQL & "', [BackUp] = " & CStr(-bBackUp) & ", " & _
                    "BackUpPath = '" & ReplaceIllegalCharactersInString(sBackUpPath, False) & "'"
            Else
                sMySQL = sMySQL & "', BackUp = " & Str(bBackUp) & ", " & _
                    "BackUpPath = '" & ReplaceIllegalCharactersInString(sBackUpPath, False) & "'"
            End If
            sMySQL = sMySQL & ", DelDays = " & Str(iDelDays)
            sMySQL = sMySQL & ", Custom1Text = '" & Trim(ReplaceIllegalCharactersInString(sCustom1Text, False)) & "'"
            sMySQL = sMySQL & ", Custom1Value = '" & ReplaceIllegalCharactersInString(sCustom1Value, False) & "'"
            sMySQL = sMySQL & ", Custom2Text = '" & Trim(ReplaceIllegalCharactersInString(sCustom2Text, False)) & "'"
            sMySQL = sMySQL & ", Custom2Value = '" & ReplaceIllegalCharactersInString(sCustom2Value, False) & "'"
            sMySQL = sMySQL & ", Custom3Text = '" & Trim(ReplaceIllegalCharactersInString(sCustom3Text, False)) & "'"
            sMySQL = sMySQL & ", Custom3Value = '" & ReplaceIllegalCharactersInString(sCustom3Value, False) & "'"
            sMySQL = sMySQL & ", Custom4Text = '" & Trim(ReplaceIllegalCharactersInString(sCustom4Text, False)) & "'"
            sMySQL = sMySQL & ", Custom4Value = '" & ReplaceIllegalCharactersInString(sCustom4Value, False) & "'"
            sMySQL = sMySQL & ", InvoiceDescText = '" & Trim(sInvoiceDescText) & "'"
            sMySQL = sMySQL & ", GeneralNoteText = '" & sGeneralNoteText & "'"
            sMySQL = sMySQL & ", ConString = '" & Trim(sConString) & "', ConUID = '" & Trim(sConUID) & "', ConPWD = '" & sConPWD & "'"

            sMySQL = sMySQL & ", EmailSender = '" & Trim(sEmailSender) & "', EmailDisplayName = '" & Trim(sEmailDisplayName) & "'"
            sMySQL = sMySQL & ", EMailAutoSender = '" & Trim(sEmailAutoSender) & "'"
            sMySQL = sMySQL & ", EmailAutoDisplayName = '" & Trim(sEmailAutoDisplayName) & "'"
            sMySQL = sMySQL & ", EmailAutoReceiver = '" & sEmailAutoReceiver & "'"
            ' The closing quote of EMailReplyAdress is added at the start of the next piece. That
            ' piece differs by engine only in how EmailSMTP is written.
            sMySQL = sMySQL & ", EMailReplyAdress = '" & Trim(sEmailReplyAdress)
            If bSQLServer Then
                sMySQL = sMySQL & "', EmailSMTPHost = '" & Trim(seMailSMTPHost) & "', EmailSMTP = " & CStr(-bEmailSMTP)
            Else
                sMySQL = sMySQL & "', EmailSMTPHost = '" & Trim(seMailSMTPHost) & "', EmailSMTP = " & Trim(CStr(bEmailSMTP))
            End If
            sMySQL = sMySQL & ", EmailSupport = '" & Trim(sEmailSupport)
            sMySQL = sMySQL & "', EmailCCSupport = '" & Trim(sEmailCCSupport) & "', AccountsFile = '" & Trim(sAccountsFile)
            If bSQLServer Then
                sMySQL = sMySQL & "', ManMatchFromERP = " & CStr(-bManMatchFromERP)
                sMySQL = sMySQL & ", RunTempCode = " & CStr(-bRunTempCode)
            Else
                sMySQL = sMySQL & "', ManMatchFromERP = " & Str(bManMatchFromERP)
                sMySQL = sMySQL & ", RunTempCode = " & Str(bRunTempCode)
            End If
            sMySQL = sMySQL & ", DebugCode = " & Str(iDebugCode)
            ' Trim(Str()) removes the leading blank that Str adds, so 15 becomes "15".
            sMySQL = sMySQL & ", MaxSizeDB = " & Trim(Str(iMaxSizeDB))
            If bSQLServer Then
                sMySQL = sMySQL & ", ArchiveUseArchive = " & CStr(-bUseArchive)
                sMySQL = sMySQL & ", DisableAdminMenus = " & CStr(-bDisableAdminMenus)
                sMySQL = sMySQL & ", LockPelnoVik = " & CStr(-bLockPelnoVik)
            Else
                sMySQL = sMySQL & ", ArchiveUseArchive = " & Str(bUseArchive)
                sMySQL = sMySQL & ", DisableAdminMenus = " & Str(bDisableAdminMenus)
                sMySQL = sMySQL & ", LockPelnoVik = " & Str(bLockPelnoVik)
            End If
            sMySQL = sMySQL & ", BaseCurrency = '" & Trim(sBaseCurrency) & "'"
            ' ERPPaymentID is left out: matching keeps it as a running counter (UpdateUniqueERPIDInfo), which a loaded value would set back.
            sMySQL = sMySQL & ", StructuredOCR = '" & Trim(sStructuredOCR) & "'"
            sMySQL = sMySQL & ", StructuredInvoice = '" & Trim(sStructuredInvoice) & "'"
            sMySQL = sMySQL & ", StructuredCreditNote = '" & Trim(sStructuredCreditNote) & "'"
            ' This is the company-level HistoryDelDays. SaveClient writes each client's own
            ' HistoryDelDays separately.
            sMySQL = sMySQL & ", HistoryDelDays = " & Trim(Str(iHistoryDelDays))
            If bSQLServer Then
                sMySQL = sMySQL & ", TrimFreetext = " & CStr(-bTrimFreetext)
                sMySQL = sMySQL & ", UseReturnConfirmation = " & CStr(-bUseReturnConfirmation)
                sMySQL = sMySQL & ", UseReturnRejection = " & CStr(-bUseReturnRejection)
                sMySQL = sMySQL & ", UseReturnPosting = " & CStr(-bUseReturnPosting)
                sMySQL = sMySQL & ", SEPASingle = " & CStr(-bSEPASingle)
                sMySQL = sMySQL & ", EndToEndRefFromPelnoVik = " & CStr(-bEndToEndRefFromPelnoVik)
                sMySQL = sMySQL & ", UnDoDoubleMatched = " & CStr(-bUnDoDoubleMatched)
                sMySQL = sMySQL & ", UnDoAllDoubleMatched = " & CStr(-bUnDoAllDoubleMatched)
            Else
                sMySQL = sMySQL & ", TrimFreetext = " & Str(bTrimFreetext)
                sMySQL = sMySQL & ", UseReturnConfirmation = " & Str(bUseReturnConfirmation)
                sMySQL = sMySQL & ", UseReturnRejection = " & Str(bUseReturnRejection)
                sMySQL = sMySQL & ", UseReturnPosting = " & Str(bUseReturnPosting)
                sMySQL = sMySQL & ", SEPASingle = " & Str(bSEPASingle)
                sMySQL = sMySQL & ", EndToEndRefFromPelnoVik = " & Str(bEndToEndRefFromPelnoVik)
                sMySQL = sMySQL & ", UnDoDoubleMatched = " & Str(bUnDoDoubleMatched)
                sMySQL = sMySQL & ", UnDoAllDoubleMatched = " & Str(bUnDoAllDoubleMatched)
            End If
            ' Division is written trimmed and without apostrophe escaping.
            sMySQL = sMySQL & ", Division = '" & sDivision.Trim & "'"
            If bSQLServer Then
                sMySQL = sMySQL & ", CreateBackup = " & CStr(-bCreateBackup)
                sMySQL = sMySQL & ", BckBeforeImport = " & CStr(-bBckBeforeImport)
                sMySQL = sMySQL & ", BckBeforeExport = " & CStr(-bBckBeforeExport)
                sMySQL = sMySQL & ", BckAfterExport = " & CStr(-BckAfterExport)
            Else
                sMySQL = sMySQL & ", CreateBackup = " & Str(bCreateBackup)
                sMySQL = sMySQL & ", BckBeforeImport = " & Str(bBckBeforeImport)
                sMySQL = sMySQL & ", BckBeforeExport = " & Str(bBckBeforeExport)
                sMySQL = sMySQL & ", BckAfterExport = " & Str(BckAfterExport)
            End If
            ' ExportBackuppath goes through ReplaceIllegalCharactersInString like the company
            ' backup path, matching the RetrieveIllegalCharactersInString call in StartLoad.
            sMySQL = sMySQL & ", ExportBackuppath = '" & Trim(ReplaceIllegalCharactersInString(sExportBackuppath, False)) & "'"
            sMySQL = sMySQL & ", ExportBackupGenerations = " & Str(iExportBackupGenerations)
            ' Stored trimmed. StartLoad reads it back and, when it is not empty, copies it into
            ' the Language app setting.
            sMySQL = sMySQL & ", bbLanguage = '" & Trim(sbbLanguage) & "'"
            sMySQL = sMySQL & " WHERE Company_ID = " & Str(iCompanyNo)
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

        End If 'If bFileSetupChange Then


        ' one of the detaisfields in File have changed
        Dim iFileSetupIndex As Short
        Dim bFilesetupSaved As Boolean

        ' Builds the renumbering table before any setup status is reset. Every later lookup reads
        ' this snapshot.
        iFileSetupIndex = CheckFilesetupChanges()
        bFilesetupSaved = False

        ' First pass: each setup row, and its reports when SaveFilesetup returns True, is written
        ' before any client or account row.
        For Each oFileSetup In Me.FileSetups

            ' for each FileSetup in collection, save each element
            ' (still not Add to Collection - ambition to build a new collection with only saved
            ' elements )
            ' 10.01.2013 - Sending in bSQL

            bFilesetupSaved = SaveFilesetup(iCompanyNo, oFileSetup, myBBDB_AccessCommand, bSQLServer)

            If bFilesetupSaved Then
                ' Try to save reports
                bFilesetupSaved = False
                bFilesetupSaved = SaveReports(iCompanyNo, oFileSetup.Reports, CheckFilesetupChanges(CShort(oFileSetup.FileSetup_ID)), myBBDB_AccessCommand, bSQLServer)
            End If

        Next 'For Each oFileSetup In Me.FileSetups

        ' Second pass. The flag is set True here and again at the end of each iteration, so every
        ' setup's clients are visited whatever SaveFilesetup returned for it. Save_Old differs
        ' here: it skips the clients of setups at NoChange or SeqNoChange.
        bFilesetupSaved = True

        ' Send in filesetups
        For Each oFileSetup In Me.FileSetups

            If bFilesetupSaved Then
                bFilesetupSaved = False

                For Each oClient In oFileSetup.Clients

                    If Not oClient.Status = CollectionStatus.Deleted Then

                        ' The reader is passed ByVal, so any reader SaveClient opens is closed
                        ' inside it and the local variable here stays Nothing.
                        bFilesetupSaved = SaveClient(iCompanyNo, oClient, CShort(oFileSetup.FileSetup_ID), myBBDB_AccessCommand, myBBDB_AccessReader, bSQLServer)

                        If bFilesetupSaved Then

                            bFilesetupSaved = False
                            For Each oAccount In oClient.Accounts
                                ' SaveAccount is reached only for clients whose SaveClient call
                                ' returned True, which happens for ChangeUnder, Changed and
                                ' NewCol. Accounts of an unchanged client keep their statuses.
                                bFilesetupSaved = SaveAccount(iCompanyNo, oAccount, CShort(oFileSetup.FileSetup_ID), CShort(oClient.Index), myBBDB_AccessCommand, myBBDB_AccessReader)
                            Next

                        End If
                    End If
                Next
                bFilesetupSaved = True

            End If

        Next

        ' Change back for safety
        iFileSetupIndex = CheckFilesetupChanges(-1)

        ' Commit new records
        myBBDB_AccessTransaction.Commit()

        If Not myBBDB_AccessCommand Is Nothing Then
            myBBDB_AccessCommand.Dispose()
            myBBDB_AccessCommand = Nothing
        End If
        If Not myBBDB_AccessTransaction Is Nothing Then
            myBBDB_AccessTransaction.Dispose()
            myBBDB_AccessTransaction = Nothing
        End If
        If Not myBBDB_AccessReader Is Nothing Then
            If Not myBBDB_AccessReader.IsClosed Then
                myBBDB_AccessReader.Close()
            End If
            myBBDB_AccessReader = Nothing
        End If
        If Not myBBDB_AccessSelectConnection Is Nothing Then
            If Not myBBDB_AccessSelectConnection.State = ConnectionState.Closed Then
                myBBDB_AccessSelectConnection.Close()
            End If
            myBBDB_AccessSelectConnection.Dispose()
            myBBDB_AccessSelectConnection = Nothing
        End If
        Save = True
        Exit Function

' Rolls back every write of this call and raises the original error again. The shared connection
' is left open, and statuses already reset in memory are not restored.
ErrorHandler:

        ' Send in 060809 - rremove transactions if errors.
        If Not myBBDB_AccessCommand Is Nothing Then
            myBBDB_AccessCommand.Dispose()
            myBBDB_AccessCommand = Nothing
        End If
        If Not myBBDB_AccessTransaction Is Nothing Then
            myBBDB_AccessTransaction.Rollback() 'New 020609
            myBBDB_AccessTransaction.Dispose()
            myBBDB_AccessTransaction = Nothing
        End If
        If Not myBBDB_AccessReader Is Nothing Then
            If Not myBBDB_AccessReader.IsClosed Then
                myBBDB_AccessReader.Close()
            End If
            myBBDB_AccessReader = Nothing
        End If
        If Not myBBDB_AccessSelectConnection Is Nothing Then
            If Not myBBDB_AccessSelectConnection.State = ConnectionState.Closed Then
                myBBDB_AccessSelectConnection.Close()
            End If
            myBBDB_AccessSelectConnection.Dispose()
            myBBDB_AccessSelectConnection = Nothing
        End If

        Err.Raise(Err.Number, Err.Source, Err.Description)
    End Function

    ''' <summary>
    ''' Writes one setup according to its status. Returns True for ChangeUnder, Changed and NewCol,
    ''' which tells the callers to go on to its reports and clients. Every row is addressed by the
    ''' renumbered ID from CheckFilesetupChanges, except in the SeqNoChange update, which uses the
    ''' setup's current FileSetup_ID. Ends by setting the setup's status to NoChange, whatever it
    ''' was.
    ''' </summary>
    Private Function SaveFilesetup(ByRef iCompanyNo As Short, ByRef oFilesetup As FileSetup, ByRef myBBDB_AccessCommand As OleDbCommand, ByVal bSQLServer As Boolean) As Boolean
        Dim sMySQL As String
        Dim bSaveFilesetup As Boolean = False
        Dim bDeleteFilesetup As Boolean = False
        Dim bInsertFilesetup As Boolean = False
        Dim bUpdateFilesetup As Boolean = False

        bDeleteFilesetup = False
        bUpdateFilesetup = False
        bInsertFilesetup = False

        ' Decide whether to save file setup or not
        Select Case oFilesetup.Status

            Case CollectionStatus.NoChange

            ' Only the sequence total is written, keyed by the setup's own FileSetup_ID rather
            ' than the renumbered one, and the function then returns False.
            Case CollectionStatus.SeqNoChange
                sMySQL = "UPDATE FileSetup SET " & "SeqNoTotal = " & oFilesetup.SeqNoTotal
                sMySQL = sMySQL & " WHERE Company_ID = " & Str(iCompanyNo) & " AND " & _
                                            "FileSetup_ID = " & Str(oFilesetup.FileSetup_ID)
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()

            ' Nothing is written for the setup itself, but True is returned so that its reports
            ' and clients are saved.
            Case CollectionStatus.ChangeUnder
                bSaveFilesetup = True

            Case CollectionStatus.Changed
                bUpdateFilesetup = True
                bSaveFilesetup = True

            ' A new setup is inserted under its renumbered ID and then filled by the three UPDATE
            ' statements below.
            Case CollectionStatus.NewCol
                bInsertFilesetup = True
                bUpdateFilesetup = True
                bSaveFilesetup = True

            Case CollectionStatus.Deleted
                bDeleteFilesetup = True

        End Select


        ' Both the FileSetup row and its FileSetup2 companion are created, because Load joins the
        ' two and would skip a setup that lacks either.
        If bInsertFilesetup Then
            ' Insert in filesetup


            sMySQL = "INSERT INTO FileSetup(Company_ID,FileSetup_ID,Format_ID,Bank_ID) " & _
             "VALUES(" & Str(iCompanyNo) & ", " & Str(CheckFilesetupChanges(CShort(oFilesetup.FileSetup_ID))) & ", " & Str(oFilesetup.Format_ID) & ", " & Str(oFilesetup.Bank_ID) & ")"
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

            sMySQL = "INSERT INTO FileSetup2(Company_ID,FileSetup_ID2) " & _
             "VALUES(" & Str(iCompanyNo) & ", " & Str(CheckFilesetupChanges(CShort(oFilesetup.FileSetup_ID))) & ")"
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

        End If

        If bUpdateFilesetup Then
            ' The setup is written in three statements: two UPDATEs of FileSetup and one of
            ' FileSetup2, each filtered by company and renumbered ID.
            With oFilesetup

                ' first part of FileSetup
                sMySQL = "UPDATE FileSetup SET " & "Format_ID = " & CStr(.Format_ID) & ",EnumID = " & CStr(.Enum_ID)

                sMySQL = sMySQL & ",Bank_ID = " & .Bank_ID & ", ShortName= '" & Trim(.ShortName)
                ' The SQL Server branch negates each flag before CStr, which turns a Boolean True
                ' into 1. The Jet branch passes the flags through Str. LogType and LogMaxLines go
                ' through Str in both branches.
                If bSQLServer Then
                    sMySQL = sMySQL & "', Silent = " & CStr(-.Silent)
                    sMySQL = sMySQL & ", [Log] = " & CStr(-.Log) & ", LogType = " & Str(.LogType)
                    sMySQL = sMySQL & ", LogFilename = '" & Trim(ReplaceIllegalCharactersInString(.LogFilename, False)) & "'"
                    sMySQL = sMySQL & ", LogOverwrite = " & CStr(-.LogOverwrite)
                    sMySQL = sMySQL & ", LogShowStartStop = " & CStr(-.LogShowStartStop) & ", LogMaxLines = " & Str(.LogMaxLines)
                    sMySQL = sMySQL & ", LogDetails = " & CStr(.LogDetails)
                Else
                    sMySQL = sMySQL & "', Silent = " & Str(.Silent)
                    sMySQL = sMySQL & ", Log = " & Str(.Log) & ", LogType = " & Str(.LogType)
                    sMySQL = sMySQL & ", LogFilename = '" & Trim(ReplaceIllegalCharactersInString(.LogFilename, False)) & "'"
                    sMySQL = sMySQL & ", LogOverwrite = " & Str(.LogOverwrite)
                    sMySQL = sMySQL & ", LogShowStartStop = " & Str(.LogShowStartStop) & ", LogMaxLines = " & Str(.LogMaxLines)
                    sMySQL = sMySQL & ", LogDetails = " & Str(.LogDetails)
                End If
                sMySQL = sMySQL & ", Description = '" & Trim(.Description)
                ' The output setup reference is renumbered too. Example: setup 5 sends to setup 4
                ' and setup 2 is deleted, so 3 is written. A FileSetupOut of 0 enters the rebuild
                ' branch of CheckFilesetupChanges, which returns 0.
                sMySQL = sMySQL & "', FileSetupOut= " & CStr(CheckFilesetupChanges(.FileSetupOut))
                sMySQL = sMySQL & ", FileNameIn1 = '" & Trim(ReplaceIllegalCharactersInString(.FileNameIn1, False))
                sMySQL = sMySQL & "', FileNameIn2= '" & Trim(ReplaceIllegalCharactersInString(.FileNameIn2, False))
                If bSQLServer Then
                    sMySQL = sMySQL & "', FileNameIn3 = '" & Trim(ReplaceIllegalCharactersInString(.FileNameIn3, False))
                    sMySQL = sMySQL & "', BackupIn= " & CStr(-.BackupIn)
                    sMySQL = sMySQL & ", Manual = " & CStr(-.Manual)
                    sMySQL = sMySQL & ", OverWriteIn = " & CStr(-.OverWriteIn)
                    sMySQL = sMySQL & ", WarningIn= " & CStr(-.WarningIn)
                Else
                    sMySQL = sMySQL & "', FileNameIn3 = '" & Trim(ReplaceIllegalCharactersInString(.FileNameIn3, False))
                    sMySQL = sMySQL & "', BackupIn= " & Str(.BackupIn)
                    sMySQL = sMySQL & ", Manual = " & Str(.Manual)
                    sMySQL = sMySQL & ", OverWriteIn = " & Str(.OverWriteIn)
                    sMySQL = sMySQL & ", WarningIn= " & Str(.WarningIn)
                End If
                sMySQL = sMySQL & ", FileNameOut1 = '" & Trim(ReplaceIllegalCharactersInString(.FileNameOut1, False))
                sMySQL = sMySQL & "', FileNameOut2= '" & Trim(ReplaceIllegalCharactersInString(.FileNameOut2, False))
                If bSQLServer Then
                    sMySQL = sMySQL & "', FileNameOut3 = '" & Trim(ReplaceIllegalCharactersInString(.FileNameOut3, False))
                    sMySQL = sMySQL & "', BackupOut= " & CStr(-.BackupOut)
                    sMySQL = sMySQL & ", OverWriteOut = " & CStr(-.OverWriteOut)
                    sMySQL = sMySQL & ", WarningOut= " & CStr(-.WarningOut)
                    sMySQL = sMySQL & ", RemoveOldOut= " & CStr(-.RemoveOldOut)
                    sMySQL = sMySQL & ", NotSplitOnAccount = " & CStr(-.NotSplitOnAccount)
                Else
                    sMySQL = sMySQL & "', FileNameOut3 = '" & Trim(ReplaceIllegalCharactersInString(.FileNameOut3, False))
                    sMySQL = sMySQL & "', BackupOut= " & Str(.BackupOut)
                    sMySQL = sMySQL & ", OverWriteOut = " & Str(.OverWriteOut)
                    sMySQL = sMySQL & ", WarningOut= " & Str(.WarningOut)
                    sMySQL = sMySQL & ", RemoveOldOut= " & Str(.RemoveOldOut)
                    sMySQL = sMySQL & ", NotSplitOnAccount = " & Str(.NotSplitOnAccount)
                End If
                sMySQL = sMySQL & ", SeqNoType = " & CStr(.SeqnoType) & ", SeqNoTotal= " & .SeqNoTotal
                sMySQL = sMySQL & ", SeqNoDay = " & .SeqNoDay & ", Division= '" & .Division
                ' An empty setup CompanyNo falls back to the company's number, so the stored row
                ' carries the company's number when the setup has none. The same rule follows for
                ' AdditionalNo.
                If .CompanyNo <> "" Then
                    sMySQL = sMySQL & "', CompanyNo = '" & .CompanyNo
                Else
                    ' Definied in company-setup
                    sMySQL = sMySQL & "', CompanyNo = '" & sCompanyNo
                End If

                If .AdditionalNo <> "" Then
                    sMySQL = sMySQL & "', AdditionalNo = '" & .AdditionalNo & "'"
                Else
                    sMySQL = sMySQL & "', AdditionalNo = '" & sAdditionalNo & "'"
                End If
                sMySQL = sMySQL & " where Company_ID = " & Str(iCompanyNo) & " AND " & _
                                            "FileSetup_ID = " & Str(CheckFilesetupChanges(CShort(oFilesetup.FileSetup_ID)))
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()

                ' second part of FileSetup
                sMySQL = "UPDATE FileSetup SET "

                ' Second statement: the remaining FileSetup columns, with the same
                ' engine-dependent Boolean form.
                If bSQLServer Then
                    sMySQL = sMySQL & "FromAccountingSys = " & CStr(-.FromAccountingSystem) & ", InfoNewClient= " & CStr(-.InfoNewClient)
                    sMySQL = sMySQL & ", KeepBatch = " & CStr(-.KeepBatch)
                    sMySQL = sMySQL & ", CtrlNegative = " & CStr(-.CtrlNegative) & ", CtrlZip= " & CStr(-.CtrlZip)
                    sMySQL = sMySQL & ", CtrlAccount = " & CStr(-.CtrlAccount) & ", CtrlKID= " & CStr(-.CtrlKID)
                    sMySQL = sMySQL & ", ChangeDateDue = " & CStr(-.ChangeDateDue) & ", ChangeDateAll= " & CStr(-.ChangeDateAll)
                    sMySQL = sMySQL & ", RejectWrong = " & CStr(-.RejectWrong) & ", Accumulation= " & CStr(-.Accumulation)
                    sMySQL = sMySQL & ", ClientToScreen = " & CStr(-.ClientToScreen) & ", ClientToPrint= " & CStr(-.ClientToPrint)
                    sMySQL = sMySQL & ", ClientToFile = " & CStr(-.ClientToFile) & ", ClientToMail= " & CStr(-.ClientToMail)
                    sMySQL = sMySQL & ", ReportToPrint1 = " & CStr(-.ReportToPrint1) & ", ReportToPrint2= " & CStr(-.ReportToPrint2)
                    sMySQL = sMySQL & ", ReportToPrint3 = " & CStr(-.ReportToPrint3) & ", ReportToScreen1= " & CStr(-.ReportToScreen1)
                    sMySQL = sMySQL & ", ReportToScreen2 = " & CStr(-.ReportToScreen2) & ", ReportToScreen3= " & CStr(-.ReportToScreen3)
                    sMySQL = sMySQL & ", Message = '" & Trim(ReplaceIllegalCharactersInString(.Message, False))
                    sMySQL = sMySQL & "', Version = '" & Trim(.Version) & "', EDIFormat = " & CStr(-.EDIFormat)
                    ' Apostrophes in the job-control texts are replaced by the marker @$@ instead
                    ' of being doubled, so the stored text holds the marker, not the apostrophe. A
                    ' PreJCL of it's is stored as it@$@s.
                    sMySQL = sMySQL & ", ReturnMass = " & CStr(-.ReturnMass) & ", PreJCL = '" & Replace(Trim(.PreJCL), "'", "@$@", , , CompareMethod.Text) & "', PostJCL = '" & Replace(Trim(.PostJCL), "'", "@$@", , , CompareMethod.Text) & "'"
                    sMySQL = sMySQL & ", TreatSpecial = '" & Trim(.TreatSpecial) & "', AutoMatch = " & CStr(-.AutoMatch)
                    sMySQL = sMySQL & ", MatchOCR = " & CStr(-.MatchOCR) & ", ShowCorrections= " & CStr(.ShowCorrections)
                    sMySQL = sMySQL & ", PaymentType = '" & .PaymentType & "', Crypt = " & CStr(-.Crypt) & ", SplitAfter450 = " & CStr(-.SplitAfter450)
                Else
                    sMySQL = sMySQL & "FromAccountingSys = " & Str(.FromAccountingSystem) & ", InfoNewClient= " & Str(.InfoNewClient)
                    sMySQL = sMySQL & ", KeepBatch = " & Str(.KeepBatch)
                    sMySQL = sMySQL & ", CtrlNegative = " & Str(.CtrlNegative) & ", CtrlZip= " & Str(.CtrlZip)
                    sMySQL = sMySQL & ", CtrlAccount = " & Str(.CtrlAccount) & ", CtrlKID= " & Str(.CtrlKID)
                    sMySQL = sMySQL & ", ChangeDateDue = " & Str(.ChangeDateDue) & ", ChangeDateAll= " & Str(.ChangeDateAll)
                    sMySQL = sMySQL & ", RejectWrong = " & Str(.RejectWrong) & ", Accumulation= " & Str(.Accumulation)
                    sMySQL = sMySQL & ", ClientToScreen = " & Str(.ClientToScreen) & ", ClientToPrint= " & Str(.ClientToPrint)
                    sMySQL = sMySQL & ", ClientToFile = " & Str(.ClientToFile) & ", ClientToMail= " & Str(.ClientToMail)
                    sMySQL = sMySQL & ", ReportToPrint1 = " & Str(.ReportToPrint1) & ", ReportToPrint2= " & Str(.ReportToPrint2)
                    sMySQL = sMySQL & ", ReportToPrint3 = " & Str(.ReportToPrint3) & ", ReportToScreen1= " & Str(.ReportToScreen1)
                    sMySQL = sMySQL & ", ReportToScreen2 = " & Str(.ReportToScreen2) & ", ReportToScreen3= " & Str(.ReportToScreen3)
                    sMySQL = sMySQL & ", Message = '" & Trim(ReplaceIllegalCharactersInString(.Message, False))
                    sMySQL = sMySQL & "', Version = '" & Trim(.Version) & "', EDIFormat = " & Str(.EDIFormat)
                    sMySQL = sMySQL & ", ReturnMass = " & Str(.ReturnMass) & ", PreJCL = '" & Replace(Trim(.PreJCL), "'", "@$@", , , CompareMethod.Text) & "', PostJCL = '" & Replace(Trim(.PostJCL), "'", "@$@", , , CompareMethod.Text) & "'"
                    sMySQL = sMySQL & ", TreatSpecial = '" & Trim(.TreatSpecial) & "', AutoMatch = " & Str(.AutoMatch)
                    sMySQL = sMySQL & ", MatchOCR = " & Str(.MatchOCR) & ", ShowCorrections= " & Str(.ShowCorrections)
                    sMySQL = sMySQL & ", PaymentType = '" & .PaymentType & "', Crypt = " & Str(.Crypt) & ", SplitAfter450 = " & Str(.SplitAfter450)
                End If
                sMySQL = sMySQL & ", FilenameOut4 = '" & Trim(ReplaceIllegalCharactersInString(.FilenameOut4, False))
                sMySQL = sMySQL & "', FormatOutID1 = " & CStr(.FormatOutID1)
                sMySQL = sMySQL & ", FormatOutID2 = " & CStr(.FormatOutID2) & ", FormatOutID3 = " & CStr(.FormatOutID3)
                If bSQLServer Then
                    sMySQL = sMySQL & ", FormatOutID4 = " & CStr(.FormatOutID4) & ", MATCHOutGL = " & CStr(.MATCHOutGL)
                    sMySQL = sMySQL & ", MATCHOutOCR = " & CStr(.MATCHOutOCR) & ", MATCHOutAutogiro = " & CStr(.MATCHOutAutogiro)
                    sMySQL = sMySQL & ", MATCHOutRest = " & CStr(.MATCHOutRest) & ", DelDays = " & CStr(.DelDays)
                    sMySQL = sMySQL & ", ReportAllPayments = " & CStr(-.ReportAllPayments) & ", MergePayments = " & CStr(.MergePayments)
                    sMySQL = sMySQL & ", NotificationMail = " & CStr(-.NotificationMail) & ", NotificationPrint = " & CStr(-.NotificationPrint)
                    sMySQL = sMySQL & ", RedoWrong = " & CStr(-.RedoWrong)
                Else
                    sMySQL = sMySQL & ", FormatOutID4 = " & CStr(.FormatOutID4) & ", MATCHOutGL = " & CStr(.MATCHOutGL)
                    sMySQL = sMySQL & ", MATCHOutOCR = " & CStr(.MATCHOutOCR) & ", MATCHOutAutogiro = " & CStr(.MATCHOutAutogiro)
                    sMySQL = sMySQL & ", MATCHOutRest = " & CStr(.MATCHOutRest) & ", DelDays = " & CStr(.DelDays)
                    sMySQL = sMySQL & ", ReportAllPayments = " & CStr(.ReportAllPayments) & ", MergePayments = " & CStr(.MergePayments)
                    sMySQL = sMySQL & ", NotificationMail = " & CStr(.NotificationMail) & ", NotificationPrint = " & CStr(.NotificationPrint)
                    sMySQL = sMySQL & ", RedoWrong = " & Str(.RedoWrong)
                End If
                sMySQL = sMySQL & " WHERE Company_ID = " & Str(iCompanyNo) & " AND " & _
                                            "FileSetup_ID = " & Str(CheckFilesetupChanges(CShort(oFilesetup.FileSetup_ID)))
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()

                ' third part of FileSetup
                sMySQL = "UPDATE FileSetup2 SET " & _
                             "CodeNB = " & Trim(.CodeNB) & _
                             ", ExplanationNB = '" & Trim(.ExplanationNB)
                ' In the FileSetup2 part, the text settings are trimmed inside quotes and the
                ' invoice position numbers go through Str.
                sMySQL = sMySQL & "', StructText = '" & Trim(.StructText) & "', StructInvoicePos = " & Str(.StructInvoicePos)
                sMySQL = sMySQL & ", StructTextNegative = '" & Trim(.StructTextNegative) & "', StructInvoicePosNegative = " & Str(.StructInvoicePosNegative)
                If bSQLServer Then
                    sMySQL = sMySQL & ", SplitOCRandFBO = " & CStr(-.SplitOCRandFBO)
                    sMySQL = sMySQL & ", BackupPath = '" & Trim(ReplaceIllegalCharactersInString(.BackupPath, False)) & "'"
                    sMySQL = sMySQL & ", ExtractInfoFromKID = " & CStr(-.ExtractInfofromKID) & ", AddDays = " & CStr(.AddDays)
                    sMySQL = sMySQL & ", ChargeMeDomestic = " & CStr(-.ChargeMeDomestic) & ", ChargeMeAbroad = " & CStr(-.ChargeMeAbroad)
                    sMySQL = sMySQL & ", ChargesFromSetup = " & CStr(-.ChargesFromSetup)
                    sMySQL = sMySQL & ", MappingFileName = '" & Trim(ReplaceIllegalCharactersInString(.MappingFileName, False)) & "'"
                    sMySQL = sMySQL & ", UseSignalFile = " & CStr(-.UseSignalFile)
                    sMySQL = sMySQL & ", FileNameSignalfile = '" & Trim(ReplaceIllegalCharactersInString(.FilenameSignalFile, False)) & "'"
                    sMySQL = sMySQL & ", ValidateFormatAtImport = " & CStr(-.ValidateFormatAtImport) & ", Sorting = " & Str(.Sorting)
                Else
                    sMySQL = sMySQL & ", SplitOCRandFBO = " & Str(.SplitOCRandFBO)
                    sMySQL = sMySQL & ", BackupPath = '" & Trim(ReplaceIllegalCharactersInString(.BackupPath, False)) & "'"
                    sMySQL = sMySQL & ", ExtractInfoFromKID = " & Str(.ExtractInfofromKID) & ", AddDays = " & Str(.AddDays)
                    ' On Jet these three values are concatenated directly with &, so the SQL
                    ' receives their default string form.
                    sMySQL = sMySQL & ", ChargeMeDomestic = " & .ChargeMeDomestic & ", ChargeMeAbroad = " & .ChargeMeAbroad
                    sMySQL = sMySQL & ", ChargesFromSetup = " & .ChargesFromSetup
                    sMySQL = sMySQL & ", MappingFileName = '" & Trim(ReplaceIllegalCharactersInString(.MappingFileName, False)) & "'"
                    sMySQL = sMySQL & ", UseSignalFile = " & Str(.UseSignalFile)
                    sMySQL = sMySQL & ", FileNameSignalfile = '" & Trim(ReplaceIllegalCharactersInString(.FilenameSignalFile, False)) & "'"
                    sMySQL = sMySQL & ", ValidateFormatAtImport = " & Str(.ValidateFormatAtImport) & ", Sorting = " & Str(.Sorting)
                End If
                sMySQL = sMySQL & ", SpecialMarker = '" & Trim(.SpecialMarker) & "' "
                sMySQL = sMySQL & ", CurrencyToUse = '" & Trim(.CurrencyToUse) & "' "
                sMySQL = sMySQL & ", Division2 = '" & Trim(.Division2) & "' "
                If bSQLServer Then
                    sMySQL = sMySQL & ", TelepayDebitNO = " & CStr(-.TelepayDebitNO) & " "
                    sMySQL = sMySQL & ", CodeNBCurrencyOnly = " & CStr(-.CodeNBCurrencyOnly) & " "
                    ' The purpose code is cut to its first four characters, so "ABCDE" is stored
                    ' as "ABCD".
                    sMySQL = sMySQL & ", StandardPurposeCode = '" & Left(Trim(.StandardPurposeCode), 4) & "'"
                    sMySQL = sMySQL & ", SplitFiles = " & CStr(-.SplitFiles)
                    sMySQL = sMySQL & ", ISO20022 = " & CStr(-.ISO20022)
                Else
                    sMySQL = sMySQL & ", TelepayDebitNO = " & Trim(CStr(.TelepayDebitNO)) & " "
                    sMySQL = sMySQL & ", CodeNBCurrencyOnly = " & Trim(CStr(.CodeNBCurrencyOnly)) & " "
                    sMySQL = sMySQL & ", StandardPurposeCode = '" & Left(Trim(.StandardPurposeCode), 4) & "'"
                    sMySQL = sMySQL & ", SplitFiles = " & CStr(.SplitFiles)
                    sMySQL = sMySQL & ", ISO20022 = " & CStr(.ISO20022)
                End If

                ' Added 30.10.2017
                sMySQL = sMySQL & ", secFileNamePublicKey = '" & Trim(.secFileNamePublicKey) & "' "
                sMySQL = sMySQL & ", secHash = '" & Trim(.secHash) & "' "
                sMySQL = sMySQL & ", secCypher = '" & Trim(.secCypher) & "' "
                ' The sec flags and secConfidential are negated before CStr on both engines,
                ' unlike the engine-dependent flags above.
                sMySQL = sMySQL & ", secEncrypt = " & CStr(-.secEncrypt)
                sMySQL = sMySQL & ", secSign = " & CStr(-.secSign)
                sMySQL = sMySQL & ", secSecureEnvelope = " & CStr(-.secSecureEnvelope)
                sMySQL = sMySQL & ", secFileNameBankPublicKey = '" & Trim(.secFileNameBankPublicKey) & "' "
                sMySQL = sMySQL & ", secCompressionType = '" & Trim(.secCompression) & "' "
                sMySQL = sMySQL & ", secPublicKey = '" & Trim(.secOurPublicKey) & "' "
                sMySQL = sMySQL & ", secPrivateKey = '" & Trim(.secOurPrivateKey) & "' "
                sMySQL = sMySQL & ", secKeyCreationDate = '" & Trim(.secKeyCreationDate) & "' "
                sMySQL = sMySQL & ", secUserID = '" & Trim(.secUserID) & "' "
                sMySQL = sMySQL & ", secPassword = '" & Trim(.secPassword) & "' "
                sMySQL = sMySQL & ", secBANKPublicKey = '" & Trim(.secBANKPublicKey) & "' "
                'Added 24.11.2017
                sMySQL = sMySQL & ", FileEncoding = " & CStr(.FileEncoding) & " "
                sMySQL = sMySQL & ", secConfidential = " & CStr(-.secConfidential)


                ' Trimmed with the String Trim method before encoding.
                sMySQL = sMySQL & ", FileNameSignalfileError = '" & ReplaceIllegalCharactersInString(.FilenameSignalFileError.Trim, False) & "'"

                ' FileSetup2 is keyed by FileSetup_ID2, the column Load joins to
                ' FileSetup.FileSetup_ID.
                sMySQL = sMySQL & " WHERE Company_ID = " & Str(iCompanyNo) & " AND " & _
                                            "FileSetup_ID2 = " & Str(CheckFilesetupChanges(CShort(oFilesetup.FileSetup_ID)))
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()
            End With

            ' Change BabelFile filesetup_id in memory after commit
            If oFilesetup.FileSetup_ID <> CheckFilesetupChanges(CShort(oFilesetup.FileSetup_ID)) Then
                ' Update file-collection in database with new
                ' files since setupchange
                ' first babelfiles
                sMySQL = "UPDATE BabelFile SET " & _
                        "Filesetup_ID = " & CStr(CheckFilesetupChanges(CShort(oFilesetup.FileSetup_ID))) & _
                        " WHERE Company_ID = " & Str(iCompanyNo) & " AND " & _
                        "FileSetup_ID = " & Str(oFilesetup.FileSetup_ID)
                ' Renumbering may have moved this setup, for example from 3 to 2 because an
                ' earlier setup was deleted. In that case the stored BabelFile rows still pointing
                ' at 3 are moved to 2 inside the transaction. The in-memory FileSetup_ID keeps its
                ' old value.
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()

                ' then importedfiles
                sMySQL = "UPDATE ImportedFiles SET " & _
                        "Filesetup_ID = " & CStr(CheckFilesetupChanges(CShort(oFilesetup.FileSetup_ID))) & _
                        " WHERE Company_ID = " & Str(iCompanyNo) & " AND " & _
                        "FileSetup_ID = " & Str(oFilesetup.FileSetup_ID)
                ' ImportedFiles rows are moved in the same way.
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()

                ' then importinformation
                sMySQL = "UPDATE ImportInformation SET " & _
                        "Filesetup_ID = '" & CStr(CheckFilesetupChanges(CShort(oFilesetup.FileSetup_ID))) & _
                        "' WHERE Company_ID = " & Str(iCompanyNo) & " AND " & _
                        "FileSetup_ID = '" & Trim(Str(oFilesetup.FileSetup_ID)) & "'"
                ' ImportInformation keeps the ID as text, so both values are quoted and the old
                ' one is built with Trim(Str()), giving "3" rather than " 3".
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()

            End If
        End If

        ' Reached for every status, including Deleted and SeqNoChange. After this call the setup
        ' no longer counts as deleted if the renumbering table is rebuilt.
        oFilesetup.Status = CollectionStatus.NoChange

        ' Returns False for NoChange, SeqNoChange and Deleted.
        SaveFilesetup = bSaveFilesetup

    End Function

    ''' <summary>
    ''' Writes one client according to its status. SeqNoChange updates only the ClientFormat
    ''' sequence total, Changed updates Client and ClientFormat, and NewCol first checks which of
    ''' the client's Client and ClientFormat rows already exist. Returns True for ChangeUnder,
    ''' Changed and NewCol, which is what makes Save go on to the client's accounts. Ends by
    ''' resetting the client's status to NoChange.
    ''' </summary>
    Private Function SaveClient(ByRef iCompanyNo As Short, ByRef oClient As Client, ByRef iFileSetup_ID As Short, ByRef myBBDB_AccessCommand As OleDbCommand, ByVal myBBDB_AccessClientReader As OleDbDataReader, ByVal bSQLServer As Boolean) As Boolean

        Dim bSaveClient As Boolean = False
        Dim bDeleteClient As Boolean = False
        Dim bInsertClient As Boolean = False
        Dim bClientFormatexists As Boolean = False
        Dim bUpdateClient As Boolean = False
        Dim sMySQL As String = ""
        Dim iFormatCount As Short

        bSaveClient = False
        bDeleteClient = False
        bInsertClient = False
        bClientFormatexists = False
        bUpdateClient = False
        sMySQL = ""

        ' Decide whether to save Client Format or not
        Select Case oClient.Status

            Case CollectionStatus.NoChange
                bSaveClient = False

            Case CollectionStatus.SeqNoChange
                ' Keyed by ClientFormat_ID only. The function then returns False, so the client's
                ' accounts are not visited.
                sMySQL = "UPDATE ClientFormat SET " & "SeqNoTotal = " & Trim(Str(oClient.SeqNoTotal))
                sMySQL = sMySQL & " WHERE Company_ID = " & Str(iCompanyNo) & " AND " & _
                                            "ClientFormat_ID = " & Str(oClient.ClientFormat_ID)
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()
                bSaveClient = False

            ' Nothing is written for the client, but returning True lets its accounts be saved.
            Case CollectionStatus.ChangeUnder
                bSaveClient = True

            Case CollectionStatus.Changed
                bUpdateClient = True
                bSaveClient = True

            Case CollectionStatus.NewCol
                sMySQL = "SELECT FormatIn, FormatOut FROM ClientFormat WHERE Company_ID = " & Str(iCompanyNo)
                sMySQL = sMySQL & " AND Client_ID = " & CStr(oClient.Client_ID)
                iFormatCount = 0
                ' Despite its name, True here means that a ClientFormat row will be inserted. It
                ' is cleared below when a stored row already has the same renumbered FormatIn and
                ' FormatOut.
                bClientFormatexists = True

                ' The connection allows one open reader, so any reader handed in is closed before
                ' a new query runs.
                If Not myBBDB_AccessClientReader Is Nothing Then
                    If Not myBBDB_AccessClientReader.IsClosed Then
                        myBBDB_AccessClientReader.Close()
                    End If
                End If

                ' A command created here is built on the shared connection.
                If myBBDB_AccessCommand Is Nothing Then
                    myBBDB_AccessCommand = myBBDB_AccessConnection.CreateCommand
                    myBBDB_AccessCommand.CommandType = CommandType.Text
                    myBBDB_AccessCommand.Connection = myBBDB_AccessConnection
                End If

                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessClientReader = myBBDB_AccessCommand.ExecuteReader

                If myBBDB_AccessClientReader.HasRows Then
                    Do While myBBDB_AccessClientReader.Read()
                        iFormatCount = iFormatCount + 1
                        ' Both formats are compared after renumbering, because the stored rows
                        ' carry renumbered IDs.
                        If myBBDB_AccessClientReader.GetInt32(0) = CheckFilesetupChanges(oClient.FormatIn) Then
                            If myBBDB_AccessClientReader.GetInt32(1) = CheckFilesetupChanges(oClient.FormatOut) Then
                                bClientFormatexists = False
                            End If
                        End If
                    Loop
                End If

                ' Closed before any INSERT or UPDATE below runs on the same command.
                myBBDB_AccessClientReader.Close()

                ' Three outcomes, all ending in the UPDATEs. With no ClientFormat rows for the
                ' client, a Client row and a ClientFormat row are inserted. With one stored row
                ' holding FormatIn 1 and FormatOut 3 while the client now maps to 1 and 2, only a
                ' new ClientFormat row is inserted. With a stored row holding 1 and 2, neither is
                ' inserted.
                If iFormatCount = 0 Then
                    bInsertClient = True
                    bClientFormatexists = True
                    bUpdateClient = True
                    bSaveClient = True
                Else
                    bUpdateClient = True
                    bSaveClient = True
                End If

            Case CollectionStatus.Deleted
                bDeleteClient = True

        End Select


        If bDeleteClient Then
            Me.FileSetups.Item(iFileSetup_ID).Clients.Remove(oClient.Index)
        End If 'If bDeleteClient Then

        If bInsertClient Then
            ' Insert in client

            sMySQL = "INSERT INTO Client(Company_ID, Client_ID) VALUES("
            ' Inserts only the key columns; the UPDATE below fills in the rest.
            sMySQL = sMySQL & Str(iCompanyNo) & ", " & Str(oClient.Client_ID)
            sMySQL = sMySQL & ")"
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

        End If

        If bClientFormatexists Then
            ' Insert in clientformat

            sMySQL = "INSERT INTO ClientFormat(Company_ID, ClientFormat_ID, Client_ID) VALUES("
            ' The ClientFormat row carries Client_ID from the start. The UPDATE below needs it,
            ' because its WHERE clause also filters on Client_ID.
            sMySQL = sMySQL & Str(iCompanyNo) & ", " & Str(oClient.ClientFormat_ID) & ", " & Str(oClient.Client_ID)
            sMySQL = sMySQL & ")"
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

        End If

        If bUpdateClient Then

            ' Apostrophes are removed from Name and City rather than doubled, so "Kid's" is stored
            ' as "Kids". The other text columns are inserted as held.
            With oClient

                ' first part of Client
                sMySQL = "UPDATE Client SET " & _
                            "ClientNo = '" & .ClientNo & "', " & _
                            "Name= '" & Replace(.Name, "'", "", , , CompareMethod.Text)
                sMySQL = sMySQL & "', City = '" & Replace(.City, "'", "", , , CompareMethod.Text) & "', CountryCode = '" & .CountryCode
                sMySQL = sMySQL & "', CompNo = '" & .CompNo & "', Division = '" & .Division
                sMySQL = sMySQL & "', Notification1 = " & CStr(.Notification1)
                sMySQL = sMySQL & ", Notification2 = " & CStr(.Notification2) & ", Notification3= " & CStr(.Notification3)
                sMySQL = sMySQL & ", ImportKID1 = '" & .ImportKID1
                sMySQL = sMySQL & "', ImportKID2 = '" & .ImportKID2 & "', ImportKID3= '" & .ImportKID3
                sMySQL = sMySQL & "', ExportKID = '" & .ExportKID
                sMySQL = sMySQL & "', NoMatchAccount = '" & .NoMatchAccount & "', NoMatchAccountType= " & CStr(.NoMatchAccountType)
                sMySQL = sMySQL & ", RoundingsAccount = '" & .RoundingsAccount & "', RoundingsAccountType= " & CStr(.RoundingsAccountType)
                sMySQL = sMySQL & ", ChargesAccount = '" & .ChargesAccount & "', ChargesAccountType= " & CStr(.ChargesAccountType)
                sMySQL = sMySQL & ", AKontoPattern = '" & .AkontoPattern & "', AKontoPatternType= " & CStr(.AkontoPatternType)
                sMySQL = sMySQL & ", MatchPattern = '" & .MatchPattern & "', MatchPatternType= " & CStr(.MatchPatternType)
                sMySQL = sMySQL & ", GLPattern = '" & .GLPattern & "', VoucherNo = '" & .VoucherNo & "', VoucherType = '" & .VoucherType & "',GLPatternType= " & CStr(.GLPatternType)
                sMySQL = sMySQL & ", VoucherNo2 = '" & .VoucherNo2 & "', VoucherType2 = '" & .VoucherType2
                sMySQL = sMySQL & "',HowToAddVoucherNo = " & CStr(.HowToAddVoucherNo)
                ' AddVoucherNoBeforeOCR and AddCounterToVoucherNo are negated before CStr on SQL
                ' Server and written as the plain CStr text of the value on Jet.
                If bSQLServer Then
                    sMySQL = sMySQL & ",AddVoucherNoBeforeOCR = " & CStr(-.AddVoucherNoBeforeOCR)
                    sMySQL = sMySQL & ",AddCounterToVoucherNo = " & CStr(-.AddCounterToVoucherNo)
                Else
                    sMySQL = sMySQL & ",AddVoucherNoBeforeOCR = " & CStr(.AddVoucherNoBeforeOCR)
                    sMySQL = sMySQL & ",AddCounterToVoucherNo = " & CStr(.AddCounterToVoucherNo)
                End If
                sMySQL = sMySQL & ", DBProfile_ID = " & Trim(Str(.DBProfile_ID))
                sMySQL = sMySQL & ", BB_Year = " & Trim(Str(.BB_Year))
                sMySQL = sMySQL & ", BB_Period = " & Trim(Str(.BB_Period))
                sMySQL = sMySQL & ", HistoryDelDays = " & Trim(Str(.HistoryDelDays))
                If bSQLServer Then
                    sMySQL = sMySQL & ", SEPASingle = " & CStr(-.SEPASingle)
                    sMySQL = sMySQL & ", EndToEndRefFromPelnoVik = " & CStr(-.EndToEndRefFromPelnoVik)
                Else
                    sMySQL = sMySQL & ", SEPASingle = " & Str(.SEPASingle)
                    sMySQL = sMySQL & ", EndToEndRefFromPelnoVik = " & Str(.EndToEndRefFromPelnoVik)
                End If
                sMySQL = sMySQL & ", MsgID_Variable = '" & Trim(.MsgID_Variable) & "'"
                sMySQL = sMySQL & ", ValidationLevel = " & Trim(Str(.ValidationLevel))
                If bSQLServer Then
                    sMySQL = sMySQL & ", SavePaymentData = " & CStr(-.SavePaymentData)
                    sMySQL = sMySQL & ", UseStateBankText = " & CStr(-.UseStateBankText)
                    sMySQL = sMySQL & ", AdjustForSchemaValidation = " & CStr(-.AdjustForSchemaValidation)
                    sMySQL = sMySQL & ", AdjustToBBANNorway = " & CStr(-.AdjustToBBANNorway)
                    sMySQL = sMySQL & ", AdjustToBBANSweden = " & CStr(-.AdjustToBBANSweden)
                    sMySQL = sMySQL & ", AdjustToBBANDenmark = " & CStr(-.AdjustToBBANDenmark)
                    sMySQL = sMySQL & ", UseDifferentInvoiceAndPaymentCurrency = " & CStr(-.UseDifferentInvoiceAndPaymentCurrency)
                Else
                    sMySQL = sMySQL & ", SavePaymentData = " & Str(.SavePaymentData)
                    sMySQL = sMySQL & ", UseStateBankText = " & Str(.UseStateBankText)
                    sMySQL = sMySQL & ", AdjustForSchemaValidation = " & Str(.AdjustForSchemaValidation)
                    sMySQL = sMySQL & ", AdjustToBBANNorway = " & Str(.AdjustToBBANNorway)
                    sMySQL = sMySQL & ", AdjustToBBANSweden = " & Str(.AdjustToBBANSweden)
                    sMySQL = sMySQL & ", AdjustToBBANDenmark = " & Str(.AdjustToBBANDenmark)
                    sMySQL = sMySQL & ", UseDifferentInvoiceAndPaymentCurrency = " & Str(.UseDifferentInvoiceAndPaymentCurrency)
                End If
                ' The ISO flags are negated before CStr on both engines.
                sMySQL = sMySQL & ", ISOSplitOCR = " & CStr(-.ISOSplitOCR)
                sMySQL = sMySQL & ", ISOSplitOCRWithCredits = " & CStr(-.ISOSplitOCRWithCredits)
                sMySQL = sMySQL & ", ISOSRedoFreetextToStruct = " & CStr(-.ISOSRedoFreetextToStruct)
                sMySQL = sMySQL & ", ISODoNotGroup = " & CStr(-.ISODoNotGroup)
                sMySQL = sMySQL & ", ISORemoveBICInSEPA = " & CStr(-.ISORemoveBICInSEPA)
                sMySQL = sMySQL & ", ISOUseTransferCurrency = " & CStr(-.ISOUseTransferCurrency)
                sMySQL = sMySQL & ", SocialSecurityNo = '" & Trim(.SocialSecurityNo) & "'"

                sMySQL = sMySQL & " WHERE Company_ID = " & Str(iCompanyNo) & " AND " & _
                                            "Client_ID = " & Str(.Client_ID)
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()
            End With

            With oClient
                ' second part of ClientFormat
                sMySQL = "UPDATE ClientFormat SET " & _
                             "FormatIn = " & CStr(CheckFilesetupChanges(.FormatIn))
                ' Outgoing follows the same engine rule. OwnRefText is written inside quotes as
                ' held.
                If bSQLServer Then
                    sMySQL = sMySQL & ", Outgoing = " & CStr(-.Outgoing) & ", OwnRefText = '" & .OwnRefText
                Else
                    sMySQL = sMySQL & ", Outgoing = " & Str(.Outgoing) & ", OwnRefText = '" & .OwnRefText
                End If
                sMySQL = sMySQL & _
                             "', FormatOut = " & CStr(CheckFilesetupChanges(.FormatOut))
                ' The sequence total is written only when this setup is the client's outgoing
                ' format, compared on unrenumbered IDs. A client listed under setup 4 with
                ' FormatOut 4 has SeqNoTotal saved. Listed under setup 2 with FormatOut 4, its
                ' total is left alone.
                If .FormatOut = iFileSetup_ID Then
                    sMySQL = sMySQL & _
                                 ", SeqNoTotal = " & Trim(Str(.SeqNoTotal))
                End If
                sMySQL = sMySQL & _
                         ", KIDStart = " & CStr(.KIDStart) & ", KIDLength = " & CStr(.KIDLength)
                sMySQL = sMySQL & _
                         ", KIDValue = '" & .KIDValue
                ' Filtered by ClientFormat_ID and Client_ID, so only this client's row changes.
                sMySQL = sMySQL & _
                             "' where Company_ID = " & Str(iCompanyNo) & " AND " & _
                             "ClientFormat_ID = " & Str(.ClientFormat_ID) & " AND " & _
                             "Client_ID = " & .Client_ID.ToString
            End With

            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()
        End If

        ' Reset for every status, so a client written once is not written again by a later save
        ' unless something marks it anew.
        oClient.Status = CollectionStatus.NoChange

        ' Closes the reader opened for NewCol. The caller's variable is unaffected because the
        ' reader was passed ByVal.
        If Not myBBDB_AccessClientReader Is Nothing Then
            If Not myBBDB_AccessClientReader.IsClosed Then
                myBBDB_AccessClientReader.Close()
            End If
            myBBDB_AccessClientReader = Nothing
        End If

        ' Save uses this result to decide whether to save the client's accounts.
        SaveClient = bSaveClient

    End Function
    ''' <summary>
    ''' Makes the same status decisions as SaveClient and is used by Save_Old. Lookups run on the
    ''' select command passed ByRef, which is created on the shared connection if it is Nothing and
    ''' handed back for reuse. The ClientFormat row is inserted without Client_ID, fewer Client
    ''' columns are written, and Booleans are written without the SQL Server negation.
    ''' </summary>
    Private Function SaveClient_old(ByRef iCompanyNo As Short, ByRef oClient As Client, ByRef iFileSetup_ID As Short, ByRef myBBDB_AccessCommand As OleDbCommand, ByRef myBBDB_AccessSelectCommand As OleDbCommand) As Boolean

        Dim bSaveClient As Boolean = False
        Dim bDeleteClient As Boolean = False
        Dim bInsertClient As Boolean = False
        Dim bClientFormatexists As Boolean = False
        Dim bUpdateClient As Boolean = False
        Dim myBBDB_AccessReader As OleDbDataReader
        Dim sMySQL As String = ""
        Dim iFormatCount As Short

        bSaveClient = False
        bDeleteClient = False
        bInsertClient = False
        bClientFormatexists = False
        bUpdateClient = False
        myBBDB_AccessReader = Nothing
        sMySQL = ""

        ' Decide whether to save Client Format or not
        Select Case oClient.Status

            Case CollectionStatus.NoChange
                bSaveClient = False

            Case CollectionStatus.SeqNoChange
                sMySQL = "UPDATE ClientFormat SET " & "SeqNoTotal = " & Trim(Str(oClient.SeqNoTotal))
                sMySQL = sMySQL & " WHERE Company_ID = " & Str(iCompanyNo) & " AND " & _
                                            "ClientFormat_ID = " & Str(oClient.ClientFormat_ID)
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()
                bSaveClient = False

            Case CollectionStatus.ChangeUnder
                bSaveClient = True

            Case CollectionStatus.Changed
                bUpdateClient = True
                bSaveClient = True

            Case CollectionStatus.NewCol
                sMySQL = "SELECT FormatIn, FormatOut FROM ClientFormat WHERE Company_ID = " & Str(iCompanyNo)
                sMySQL = sMySQL & " AND Client_ID = " & CStr(oClient.Client_ID)
                iFormatCount = 0
                bClientFormatexists = True

                If Not myBBDB_AccessReader Is Nothing Then
                    If Not myBBDB_AccessReader.IsClosed Then
                        myBBDB_AccessReader.Close()
                    End If
                End If

                If myBBDB_AccessSelectCommand Is Nothing Then
                    myBBDB_AccessSelectCommand = myBBDB_AccessConnection.CreateCommand
                    myBBDB_AccessSelectCommand.CommandType = CommandType.Text
                    myBBDB_AccessSelectCommand.Connection = myBBDB_AccessConnection
                End If

                myBBDB_AccessSelectCommand.CommandText = sMySQL
                ' The reader stays open until the end of the method, where it is closed.
                myBBDB_AccessReader = myBBDB_AccessSelectCommand.ExecuteReader

                If myBBDB_AccessReader.HasRows Then
                    Do While myBBDB_AccessReader.Read()
                        iFormatCount = iFormatCount + 1
                        If myBBDB_AccessReader.GetInt32(0) = CheckFilesetupChanges(oClient.FormatIn) Then
                            If myBBDB_AccessReader.GetInt32(1) = CheckFilesetupChanges(oClient.FormatOut) Then
                                bClientFormatexists = False
                            End If
                        End If
                    Loop
                End If

                ' Same outcomes as in SaveClient: with no stored format, Client and ClientFormat
                ' rows are inserted; otherwise only a missing format combination is added.
                If iFormatCount = 0 Then
                    bInsertClient = True
                    bClientFormatexists = True
                    bUpdateClient = True
                    bSaveClient = True
                Else
                    bUpdateClient = True
                    bSaveClient = True
                End If

            Case CollectionStatus.Deleted
                bDeleteClient = True

        End Select


        If bDeleteClient Then
            Me.FileSetups.Item(iFileSetup_ID).Clients.Remove(oClient.Index)
        End If 'If bDeleteClient Then

        If bInsertClient Then
            ' Insert in client

            sMySQL = "INSERT INTO Client(Company_ID, Client_ID) VALUES("
            sMySQL = sMySQL & Str(iCompanyNo) & ", " & Str(oClient.Client_ID)
            sMySQL = sMySQL & ")"
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

        End If

        If bClientFormatexists Then
            ' Insert in clientformat

            sMySQL = "INSERT INTO ClientFormat(Company_ID, ClientFormat_ID) VALUES("
            ' Inserted with only the company and ClientFormat_ID. Client_ID is set by the UPDATE
            ' below.
            sMySQL = sMySQL & Str(iCompanyNo) & ", " & Str(oClient.ClientFormat_ID)
            sMySQL = sMySQL & ")"
            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()

        End If

        If bUpdateClient Then
            With oClient

                ' first part of Client
                sMySQL = "UPDATE Client SET " & _
                            "ClientNo = '" & .ClientNo & "', " & _
                            "Name= '" & Replace(.Name, "'", "", , , CompareMethod.Text)
                sMySQL = sMySQL & "', City = '" & Replace(.City, "'", "", , , CompareMethod.Text) & "', CountryCode = '" & .CountryCode
                sMySQL = sMySQL & "', CompNo = '" & .CompNo & "', Division = '" & .Division
                sMySQL = sMySQL & "', Notification1 = " & CStr(.Notification1)
                sMySQL = sMySQL & ", Notification2 = " & CStr(.Notification2) & ", Notification3= " & CStr(.Notification3)
                sMySQL = sMySQL & ", ImportKID1 = '" & .ImportKID1
                sMySQL = sMySQL & "', ImportKID2 = '" & .ImportKID2 & "', ImportKID3= '" & .ImportKID3
                sMySQL = sMySQL & "', ExportKID = '" & .ExportKID
                sMySQL = sMySQL & "', NoMatchAccount = '" & .NoMatchAccount & "', NoMatchAccountType= " & CStr(.NoMatchAccountType)
                sMySQL = sMySQL & ", RoundingsAccount = '" & .RoundingsAccount & "', RoundingsAccountType= " & CStr(.RoundingsAccountType)
                sMySQL = sMySQL & ", ChargesAccount = '" & .ChargesAccount & "', ChargesAccountType= " & CStr(.ChargesAccountType)
                sMySQL = sMySQL & ", AKontoPattern = '" & .AkontoPattern & "', AKontoPatternType= " & CStr(.AkontoPatternType)
                sMySQL = sMySQL & ", MatchPattern = '" & .MatchPattern & "', MatchPatternType= " & CStr(.MatchPatternType)
                sMySQL = sMySQL & ", GLPattern = '" & .GLPattern & "', VoucherNo = '" & .VoucherNo & "', VoucherType = '" & .VoucherType & "',GLPatternType= " & CStr(.GLPatternType)
                sMySQL = sMySQL & ", VoucherNo2 = '" & .VoucherNo2 & "', VoucherType2 = '" & .VoucherType2
                sMySQL = sMySQL & "',HowToAddVoucherNo = " & CStr(.HowToAddVoucherNo)
                sMySQL = sMySQL & ",AddVoucherNoBeforeOCR = " & CStr(.AddVoucherNoBeforeOCR)
                sMySQL = sMySQL & ",AddCounterToVoucherNo = " & CStr(.AddCounterToVoucherNo)
                sMySQL = sMySQL & ", DBProfile_ID = " & Trim(Str(.DBProfile_ID))
                sMySQL = sMySQL & ", BB_Year = " & Trim(Str(.BB_Year))
                sMySQL = sMySQL & ", BB_Period = " & Trim(Str(.BB_Period))

                sMySQL = sMySQL & " where Company_ID = " & Str(iCompanyNo) & " AND " & _
                                            "Client_ID = " & Str(.Client_ID)
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()
            End With

            ' The second part sets Client_ID on the format row, which the insert above left out,
            ' and filters by ClientFormat_ID alone.
            With oClient
                ' second part of ClientFormat
                sMySQL = "UPDATE ClientFormat SET " & _
                             "Client_ID = " & .Client_ID & _
                             ", FormatIn= " & CStr(CheckFilesetupChanges(.FormatIn))
                sMySQL = sMySQL & ", Outgoing = " & Str(.Outgoing) & ", OwnRefText = '" & .OwnRefText
                sMySQL = sMySQL & _
                             "', FormatOut = " & CStr(CheckFilesetupChanges(.FormatOut))
                If .FormatOut = iFileSetup_ID Then
                    sMySQL = sMySQL & _
                                 ", SeqNoTotal = " & Trim(Str(.SeqNoTotal))
                End If
                sMySQL = sMySQL & _
                         ", KIDStart = " & CStr(.KIDStart) & ", KIDLength = " & CStr(.KIDLength)
                sMySQL = sMySQL & _
                         ", KIDValue = '" & .KIDValue
                sMySQL = sMySQL & _
                             "' where Company_ID = " & Str(iCompanyNo) & " AND " & _
                             "ClientFormat_ID = " & Str(.ClientFormat_ID)
            End With

            myBBDB_AccessCommand.CommandText = sMySQL
            myBBDB_AccessCommand.ExecuteNonQuery()
        End If

        oClient.Status = CollectionStatus.NoChange

        If Not myBBDB_AccessReader Is Nothing Then
            If Not myBBDB_AccessReader.IsClosed Then
                myBBDB_AccessReader.Close()
            End If
            myBBDB_AccessReader = Nothing
        End If

        SaveClient_old = bSaveClient

    End Function

    ''' <summary>
    ''' Replaces every stored report of a setup. All rows for the company and setup ID are deleted,
    ''' then each report in the collection is inserted again. Report_ID is renumbered from 1 in
    ''' collection order, so three reports are stored as 1, 2 and 3 whatever IDs they had before.
    ''' Returns True; any database error propagates to the calling save method's error handler.
    ''' </summary>
    Private Function SaveReports(ByRef iCompanyNo As Short, ByRef oReports As Reports, ByRef iFileSetup_ID As Short, ByRef myBBDB_AccessCommand As OleDbCommand, ByVal bSQLServer As Boolean) As Boolean
        Dim sMySQL As String = ""

        ' Delete all reports for this filesetup
        sMySQL = "DELETE from Reports WHERE Company_ID = " & Str(iCompanyNo) & " AND Filesetup_ID = " & Str(iFileSetup_ID)
        myBBDB_AccessCommand.CommandText = sMySQL
        myBBDB_AccessCommand.ExecuteNonQuery()

        Dim iReCounter As Short
        Dim oObjReport As Report

        ' An empty collection leaves the setup with no stored reports.
        For Each oObjReport In oReports

            ' Starts from 0, the default of a Short, so the first report gets Report_ID 1.
            iReCounter = iReCounter + 1

            ' Reinsert all reports for this filesetup
            With oObjReport

                sMySQL = "INSERT INTO Reports(Company_ID, Filesetup_ID, Report_ID, ReportNO, "
                sMySQL = sMySQL & "Preview, Printer, AskForPrinter, EMail, ExportType, ExportFilename, "
                sMySQL = sMySQL & "BreakLevel, TotalLevel, DetailLevel, Heading, BitmapFilename, PrinterName, "
                sMySQL = sMySQL & "Longdate, ReportName, ReportSQL, IncludeOCR, ReportSort, ReportWhen,"
                sMySQL = sMySQL & "ReportOnDatabase, SaveBeforeReport, SpecialReport, ClientReport, eMailAddresses, ActivateSpecialSQL) VALUES( "
                sMySQL = sMySQL & Str(iCompanyNo) & ", "
                sMySQL = sMySQL & Str(iFileSetup_ID) & ", "
                sMySQL = sMySQL & Str(iReCounter) & ", "
                sMySQL = sMySQL & CStr(.ReportNo) & ", "
                ' On SQL Server these flags are negated before CStr, which turns a Boolean True
                ' into 1. Jet gets the Str form.
                If bSQLServer Then
                    sMySQL = sMySQL & CStr(-.Preview) & ", "
                    sMySQL = sMySQL & CStr(-.Printer) & ", "
                    sMySQL = sMySQL & CStr(-.AskForPrinter) & ", "
                    sMySQL = sMySQL & CStr(-.EMail) & ", '"
                Else
                    sMySQL = sMySQL & Str(.Preview) & ", "
                    sMySQL = sMySQL & Str(.Printer) & ", "
                    sMySQL = sMySQL & Str(.AskForPrinter) & ", "
                    sMySQL = sMySQL & Str(.EMail) & ", '"
                End If
                sMySQL = sMySQL & .ExportType & "', '"
                sMySQL = sMySQL & ReplaceIllegalCharactersInString(.ExportFilename, False) & "', "
                ' On SQL Server the levels go through CStr and on Jet through Str, which only adds
                ' a leading blank.
                If bSQLServer Then
                    sMySQL = sMySQL & CStr(.BreakLevel) & ", "
                    sMySQL = sMySQL & CStr(.TotalLevel) & ", "
                    sMySQL = sMySQL & CStr(.DetailLevel) & ", '"
                Else
                    sMySQL = sMySQL & Str(.BreakLevel) & ", "
                    sMySQL = sMySQL & Str(.TotalLevel) & ", "
                    sMySQL = sMySQL & Str(.DetailLevel) & ", '"
                End If
                sMySQL = sMySQL & .Heading & "', '"
                sMySQL = sMySQL & .BitmapFilename & "', '"
                sMySQL = sMySQL & Trim(.PrinterName) & "', "
                If bSQLServer Then
                    sMySQL = sMySQL & CStr(-.LongDate) & ", '"
                Else
                    sMySQL = sMySQL & Str(.LongDate) & ", '"
                End If
                sMySQL = sMySQL & Trim(.ReportName) & "', '"
                sMySQL = sMySQL & .ReportSQL & "', "
                If bSQLServer Then
                    sMySQL = sMySQL & CStr(-.IncludeOCR) & ", "
                    sMySQL = sMySQL & CStr(.ReportSort) & ", "
                    sMySQL = sMySQL & CStr(.ReportWhen) & ", "
                    sMySQL = sMySQL & CStr(-.ReportOnDatabase) & ", "
                    sMySQL = sMySQL & CStr(-.SaveBeforeReport) & ", "
                    sMySQL = sMySQL & CStr(-.SpecialReport) & ", "
                    sMySQL = sMySQL & CStr(-.ClientReport) & ", '"
                Else
                    sMySQL = sMySQL & Str(.IncludeOCR) & ", "
                    sMySQL = sMySQL & Str(.ReportSort) & ", "
                    sMySQL = sMySQL & Str(.ReportWhen) & ", "
                    sMySQL = sMySQL & Str(.ReportOnDatabase) & ", "
                    sMySQL = sMySQL & Str(.SaveBeforeReport) & ", "
                    sMySQL = sMySQL & Str(.SpecialReport) & ", "
                    sMySQL = sMySQL & Str(.ClientReport) & ", '"
                End If
                sMySQL = sMySQL & .EMailAdresses & "', "
                If bSQLServer Then
                    sMySQL = sMySQL & CStr(-.ActivateSpecialSQL)
                Else
                    sMySQL = sMySQL & Str(.ActivateSpecialSQL)
                End If
                sMySQL = sMySQL & ")"

                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()

            End With

        Next

        SaveReports = True

    End Function

    ''' <summary>
    ''' Writes one account of the client at iClientIndex in the setup. When the renumbered setup has
    ''' fewer clients than that index, nothing happens and False is returned. Changed updates the
    ''' row, and NewCol reuses a stored row with the same account number or inserts a new one. The
    ''' status is reset to NoChange only when the index check passes. Returns True for Changed and
    ''' NewCol.
    ''' </summary>
    Private Function SaveAccount(ByRef iCompanyNo As Short, ByRef oaccount As Account, ByRef iFileSetup_ID As Short, ByRef iClientIndex As Short, ByRef myBBDB_AccessCommand As OleDbCommand, ByVal myBBDB_AccessAccountReader As OleDbDataReader) As Boolean

        Dim bSaveAccount As Boolean = False
        Dim bDeleteAccount As Boolean = False
        Dim bAccountExists As Boolean = False
        Dim bUpdateAccount As Boolean = False
        Dim sMySQL As String
        Dim iCounter As Short
        Dim iaccount_id As Short
        Dim iClient_ID As Short

        bDeleteAccount = False
        bUpdateAccount = False
        bAccountExists = False

        ' The client is read through FileSetups.Item with the renumbered setup ID, while the
        ' Deleted branch below uses the ID as it was passed.
        If Not Me.FileSetups.Item(CheckFilesetupChanges(iFileSetup_ID)).Clients.Count < iClientIndex Then

            iClient_ID = Me.FileSetups.Item(CheckFilesetupChanges(iFileSetup_ID)).Clients.Item(iClientIndex).Client_ID

            ' Decide whether to save Client or not
            Select Case oaccount.Status

                Case CollectionStatus.NoChange
                    bSaveAccount = False

                Case CollectionStatus.SeqNoChange
                    bSaveAccount = False

                ' ChangeUnder writes nothing for an account and returns False.
                Case CollectionStatus.ChangeUnder


                Case CollectionStatus.Changed
                    bUpdateAccount = True
                    bSaveAccount = True


                ' Looks up the account by its number under this client. Account rows survive the
                ' company-level delete, so a re-added account finds its old row.
                Case CollectionStatus.NewCol
                    ' Check if client is present
                    sMySQL = "SELECT Account_ID FROM Account WHERE Company_ID = " & Str(iCompanyNo)
                    sMySQL = sMySQL & " AND Client_ID = " & iClient_ID.ToString
                    sMySQL = sMySQL & " AND Account = '" & Trim(oaccount.Account) & "'"

                    ' 23.04.2014 New 16 lines - use of oReader vs oSelectCommand
                    myBBDB_AccessCommand.CommandText = sMySQL
                    If myBBDB_AccessCommand Is Nothing Then
                        myBBDB_AccessCommand = myBBDB_AccessConnection.CreateCommand
                        myBBDB_AccessCommand.CommandType = CommandType.Text
                        myBBDB_AccessCommand.Connection = myBBDB_AccessConnection
                    End If
                    myBBDB_AccessCommand.CommandText = sMySQL
                    myBBDB_AccessAccountReader = myBBDB_AccessCommand.ExecuteReader

                    iCounter = 0

                    If myBBDB_AccessAccountReader.HasRows Then
                        ' loop thru each returned record and add to
                        ' collection
                        Do While myBBDB_AccessAccountReader.Read
                            iCounter = iCounter + 1
                            ' When several rows match, the last one read supplies the Account_ID.
                            oaccount.Account_ID = myBBDB_AccessAccountReader.GetInt32(0)
                        Loop
                    End If

                    ' With zero rows, bAccountExists set True here means that a row has to be
                    ' inserted.
                    If iCounter = 0 Then
                        ' not exists
                        bAccountExists = True
                        bUpdateAccount = True
                        bSaveAccount = True

                    Else
                        bUpdateAccount = True
                        bSaveAccount = True
                    End If

                Case CollectionStatus.Deleted
                    bDeleteAccount = True

            End Select


            ' Closes the lookup reader before another statement runs on the same command.
            If Not myBBDB_AccessAccountReader Is Nothing Then
                If Not myBBDB_AccessAccountReader.IsClosed() Then
                    myBBDB_AccessAccountReader.Close()
                End If
                myBBDB_AccessAccountReader = Nothing
            End If
            If bDeleteAccount Then
                ' Removes the account from the in-memory collection when its Index is within the
                ' collection's count. No Account row is deleted.
                If Me.FileSetups.Item(iFileSetup_ID).Clients.Item(iClientIndex).Accounts.Count >= oaccount.Index Then
                    Me.FileSetups.Item(iFileSetup_ID).Clients.Item(iClientIndex).Accounts.Remove(oaccount.Index)
                End If
            End If ' If bDeleteAccount Then

            ' The new Account_ID is the number of accounts the client already has, plus one: with
            ' two stored rows, the new account gets 3.
            If bAccountExists Then
                ' Insert in account
                ' first, retrieve new account_id
                sMySQL = "SELECT * FROM Account WHERE Company_ID = " & iCompanyNo.ToString
                sMySQL = sMySQL & " AND Client_ID = " & iClient_ID.ToString

                If myBBDB_AccessCommand Is Nothing Then
                    myBBDB_AccessCommand = myBBDB_AccessConnection.CreateCommand
                    myBBDB_AccessCommand.CommandType = CommandType.Text
                    myBBDB_AccessCommand.Connection = myBBDB_AccessConnection
                End If
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessAccountReader = myBBDB_AccessCommand.ExecuteReader

                iCounter = 0

                If myBBDB_AccessAccountReader.HasRows Then
                    ' loop thru each returned record and add to
                    ' collection
                    Do While myBBDB_AccessAccountReader.Read
                        ' Counts the client's stored rows into iaccount_id, which starts at 0.
                        iaccount_id = iaccount_id + 1
                    Loop
                End If

                iaccount_id = iaccount_id + 1
                oaccount.Account_ID = iaccount_id

                If Not myBBDB_AccessAccountReader Is Nothing Then
                    If Not myBBDB_AccessAccountReader.IsClosed() Then
                        myBBDB_AccessAccountReader.Close()
                    End If
                    myBBDB_AccessAccountReader = Nothing
                End If

                ' Inserts only the keys; the UPDATE that follows fills in the account fields.
                sMySQL = "INSERT INTO Account(Company_ID,Client_ID,Account_ID) VALUES("
                sMySQL = sMySQL & Str(iCompanyNo) & ", " & Str(iClient_ID)
                sMySQL = sMySQL & ", " & Str(iaccount_id) & ")"
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()

            End If

            ' Filtered by company, client and Account_ID. For NewCol the Account_ID comes from the
            ' lookup or the insert above; for Changed it comes from the loaded account.
            If bUpdateAccount Then
                With oaccount

                    ' first part of Account
                    sMySQL = "UPDATE Account SET " & "Account = '" & .Account
                    sMySQL = sMySQL & "' ,ContractNo = '" & .ContractNo
                    sMySQL = sMySQL & "' ,ConvertedAccount = '" & .ConvertedAccount
                    sMySQL = sMySQL & "' ,GLAccount = '" & .GLAccount
                    sMySQL = sMySQL & "' ,GLResultsAccount = '" & .GLResultsAccount
                    sMySQL = sMySQL & "' ,SWIFTAddr = '" & .SWIFTAddress
                    sMySQL = sMySQL & "' ,AvtaleGiroID = '" & .AvtaleGiroID
                    sMySQL = sMySQL & "' ,AccountCountryCode = '" & .AccountCountryCode
                    sMySQL = sMySQL & "' ,CurrencyCode = '" & .CurrencyCode
                    sMySQL = sMySQL & "' ,DebitAccountCountryCode = '" & .DebitAccountCountryCode
                    sMySQL = sMySQL & "' where Company_ID = " & Str(iCompanyNo) & " AND Client_ID = " & Str(iClient_ID) & " AND Account_ID = " & CStr(.Account_ID)
                    myBBDB_AccessCommand.CommandText = sMySQL
                    myBBDB_AccessCommand.ExecuteNonQuery()

                End With
            End If

            ' Reached only when the index check passed, so an account skipped by that check keeps
            ' its status.
            oaccount.Status = CollectionStatus.NoChange
        End If 'If Not Me.FileSetups.Item(iFileSetup_ID).Clients.Count < iClientIndex Then

        If Not myBBDB_AccessAccountReader Is Nothing Then
            If Not myBBDB_AccessAccountReader.IsClosed() Then
                myBBDB_AccessAccountReader.Close()
            End If
            myBBDB_AccessAccountReader = Nothing
        End If

        SaveAccount = bSaveAccount

    End Function
    ''' <summary>
    ''' Makes the same status decisions as SaveAccount and is used by Save_Old. Queries run on the
    ''' select command passed ByRef, which is created on the shared connection if it is Nothing. The
    ''' lookup reader is closed before the counting query reuses the command.
    ''' DebitAccountCountryCode is not written.
    ''' </summary>
    Private Function SaveAccount_old(ByRef iCompanyNo As Short, ByRef oaccount As Account, ByRef iFileSetup_ID As Short, ByRef iClientIndex As Short, ByRef myBBDB_AccessCommand As OleDbCommand, ByRef myBBDB_AccessSelectCommand As OleDbCommand) As Boolean

        Dim bSaveAccount As Boolean
        Dim bDeleteAccount As Boolean
        Dim bAccountExists As Boolean
        Dim bUpdateAccount As Boolean
        Dim sMySQL As String
        Dim iCounter As Short
        Dim iaccount_id As Short
        Dim iClient_ID As Short
        Dim myBBDB_AccessReader As OleDbDataReader = Nothing

        bSaveAccount = False
        bDeleteAccount = False
        bUpdateAccount = False
        bAccountExists = False

        If Not Me.FileSetups.Item(CheckFilesetupChanges(iFileSetup_ID)).Clients.Count < iClientIndex Then

            iClient_ID = Me.FileSetups.Item(CheckFilesetupChanges(iFileSetup_ID)).Clients.Item(iClientIndex).Client_ID

            ' Decide whether to save Client or not
            Select Case oaccount.Status

                Case CollectionStatus.NoChange
                    bSaveAccount = False

                Case CollectionStatus.SeqNoChange
                    bSaveAccount = False

                Case CollectionStatus.ChangeUnder


                Case CollectionStatus.Changed
                    bUpdateAccount = True
                    bSaveAccount = True


                Case CollectionStatus.NewCol
                    ' Check if client is present
                    sMySQL = "SELECT Account_ID FROM Account WHERE Company_ID = " & Str(iCompanyNo)
                    sMySQL = sMySQL & " AND Client_ID = " & iClient_ID.ToString
                    sMySQL = sMySQL & " AND Account = '" & Trim(oaccount.Account) & "'"

                    If myBBDB_AccessSelectCommand Is Nothing Then
                        myBBDB_AccessSelectCommand = myBBDB_AccessConnection.CreateCommand
                        myBBDB_AccessSelectCommand.CommandType = CommandType.Text
                        myBBDB_AccessSelectCommand.Connection = myBBDB_AccessConnection
                    End If

                    myBBDB_AccessSelectCommand.CommandText = sMySQL
                    myBBDB_AccessReader = myBBDB_AccessSelectCommand.ExecuteReader

                    iCounter = 0

                    If myBBDB_AccessReader.HasRows Then
                        ' loop thru each returned record and add to
                        ' collection
                        Do While myBBDB_AccessReader.Read
                            iCounter = iCounter + 1
                            oaccount.Account_ID = myBBDB_AccessReader.GetInt32(0)
                        Loop
                    End If

                    If iCounter = 0 Then
                        ' not exists
                        bAccountExists = True
                        bUpdateAccount = True
                        bSaveAccount = True

                    Else
                        bUpdateAccount = True
                        bSaveAccount = True
                    End If

                Case CollectionStatus.Deleted
                    bDeleteAccount = True

            End Select


            If bDeleteAccount Then
                If Me.FileSetups.Item(iFileSetup_ID).Clients.Item(iClientIndex).Accounts.Count >= oaccount.Index Then
                    Me.FileSetups.Item(iFileSetup_ID).Clients.Item(iClientIndex).Accounts.Remove(oaccount.Index)
                End If
            End If ' If bDeleteAccount Then

            If bAccountExists Then
                ' Insert in account
                ' first, retrieve new account_id
                sMySQL = "SELECT * FROM Account WHERE Company_ID = " & iCompanyNo.ToString
                sMySQL = sMySQL & " AND Client_ID = " & iClient_ID.ToString

                If myBBDB_AccessSelectCommand Is Nothing Then
                    myBBDB_AccessSelectCommand = myBBDB_AccessConnection.CreateCommand
                    myBBDB_AccessSelectCommand.CommandType = CommandType.Text
                    myBBDB_AccessSelectCommand.Connection = myBBDB_AccessConnection
                End If

                If Not myBBDB_AccessReader Is Nothing Then
                    If Not myBBDB_AccessReader.IsClosed() Then
                        myBBDB_AccessReader.Close()
                    End If
                End If
                myBBDB_AccessSelectCommand.CommandText = sMySQL
                myBBDB_AccessReader = myBBDB_AccessSelectCommand.ExecuteReader

                iCounter = 0

                If myBBDB_AccessReader.HasRows Then
                    ' loop thru each returned record and add to
                    ' collection
                    Do While myBBDB_AccessReader.Read
                        iaccount_id = iaccount_id + 1
                    Loop
                End If

                ' Count plus one, as in SaveAccount: with two stored rows, the new account gets 3.
                iaccount_id = iaccount_id + 1
                oaccount.Account_ID = iaccount_id

                sMySQL = "INSERT INTO Account(Company_ID,Client_ID,Account_ID) VALUES("
                sMySQL = sMySQL & Str(iCompanyNo) & ", " & Str(iClient_ID)
                sMySQL = sMySQL & ", " & Str(iaccount_id) & ")"
                myBBDB_AccessCommand.CommandText = sMySQL
                myBBDB_AccessCommand.ExecuteNonQuery()

            End If

            If bUpdateAccount Then
                With oaccount

                    ' first part of Account
                    sMySQL = "UPDATE Account SET " & "Account = '" & .Account
                    sMySQL = sMySQL & "' ,ContractNo = '" & .ContractNo
                    sMySQL = sMySQL & "' ,ConvertedAccount = '" & .ConvertedAccount
                    sMySQL = sMySQL & "' ,GLAccount = '" & .GLAccount
                    sMySQL = sMySQL & "' ,GLResultsAccount = '" & .GLResultsAccount
                    sMySQL = sMySQL & "' ,SWIFTAddr = '" & .SWIFTAddress
                    sMySQL = sMySQL & "' ,AvtaleGiroID = '" & .AvtaleGiroID
                    sMySQL = sMySQL & "' ,AccountCountryCode = '" & .AccountCountryCode
                    sMySQL = sMySQL & "' ,CurrencyCode = '" & .CurrencyCode
                    sMySQL = sMySQL & "' where Company_ID = " & Str(iCompanyNo) & " AND Client_ID = " & Str(iClient_ID) & " AND Account_ID = " & CStr(.Account_ID)
                    myBBDB_AccessCommand.CommandText = sMySQL
                    myBBDB_AccessCommand.ExecuteNonQuery()

                End With
            End If

            oaccount.Status = CollectionStatus.NoChange
        End If 'If Not Me.FileSetups.Item(iFileSetup_ID).Clients.Count < iClientIndex Then

        If Not myBBDB_AccessReader Is Nothing Then
            If Not myBBDB_AccessReader.IsClosed() Then
                myBBDB_AccessReader.Close()
            End If
            myBBDB_AccessReader = Nothing
        End If

        SaveAccount_old = bSaveAccount

    End Function


    ''' <summary>
    ''' Renumbers FileSetup IDs so that stored IDs close up around deleted setups. Called with no
    ''' argument, it rebuilds the table in da from the current collection and statuses and returns
    ''' 0. With -1 it resets the table. With any other ID it returns the new ID recorded for it, or
    ''' 0 when the ID is not in the table or the table is empty. Example: setups 1, 2, 3 and 4 with
    ''' 2 marked Deleted map to 1, 1, 2 and 3. An ID of 0, such as a FormatIn or FileSetupOut of 0,
    ''' lands in the rebuild branch and yields 0.
    ''' </summary>
    Private Function CheckFilesetupChanges(Optional ByRef iOldFileSetupID As Short = 0) As Short

        ' When deleting and/or adding, it could be necessary
        ' to recode the filesetup_ID to avoid invalid data in
        ' transactionfile etc
        ' Fixed 21.04.2005

        '(index,...) (column,row)

        Dim oFilesetup As FileSetup
        Dim lCount As Short = 0
        Dim iDeletedFiles As Short
        Dim i As Short

        ' Leaves a single column of zeros rather than an empty array.
        If iOldFileSetupID = -1 Then
            ' reset array
            ReDim da(1, 0)
            CheckFilesetupChanges = 0
            Exit Function
        End If

        ' Build mode. The deleted count runs in collection order, so each setup is shifted down by
        ' the number of deleted setups up to and including itself.
        If iOldFileSetupID = 0 Then

            iDeletedFiles = 0

            For Each oFilesetup In Me.FileSetups

                ' Dimension and add records
                ReDim Preserve da(1, lCount)

                ' set old value
                da(0, lCount) = oFilesetup.FileSetup_ID

                ' Counted before the new value is computed, so a deleted setup maps to the same ID
                ' as the setup before it; in the example above, setup 2 maps to 1.
                If oFilesetup.Status = CollectionStatus.Deleted Then
                    iDeletedFiles = iDeletedFiles + 1
                End If

                ' set new value
                da(1, lCount) = oFilesetup.FileSetup_ID - iDeletedFiles

                lCount = lCount + 1

            Next

            CheckFilesetupChanges = 0
            Exit Function

        End If

        ' illegal value check
        If Array_IsEmpty(da) Then
            ' A table that has not been built gives 0 for any ID.
            CheckFilesetupChanges = 0
            Exit Function
        End If

        'loop through array
        For i = 0 To UBound(da, 2)

            ' Set new filesetup
            If da(0, i) = iOldFileSetupID Then
                ' found
                CheckFilesetupChanges = da(1, i)
                ' The first match wins. When nothing matches, the loop ends and the function
                ' returns 0, the default of a Short.
                Exit Function
            End If

        Next

    End Function

End Class
