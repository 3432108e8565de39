' Holds one imported payment file: its header identity, control totals, format flags, report and
' sort choices, and the Batches collection that carries its payments. It also carries a set of
' settings for outside systems that are only stored and returned. OpenInputFile opens the input
' either as a text stream, after CheckFile has vetted it, or as a read-only Excel workbook on a
' sheet chosen from sSpecial. Several setters check ranges and raise numbered errors, and some
' also turn on a companion flag: profile in use, amount set, EDI format or CONTRL message wanted.
' With Option Compare Text, every string comparison in the class ignores case, including the
' Select Case on sSpecial and the qualifier matching.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports System.Globalization
Imports System.Threading

<ProgId("BabelFile_NET.BabelFile")>
Partial Public Class BabelFile

    ''' <summary>
    ''' OpenInputFile only uses this object and never creates it, so it must be assigned before
    ''' OpenInputFile runs for non-EDI text input.
    ''' </summary>
    Dim oFs As Scripting.FileSystemObject
    ''' <summary>
    ''' Text stream that OpenInputFile leaves open for reading. It is not opened for EDI input or
    ''' for Excel input.
    ''' </summary>
    Dim oFile As Scripting.TextStream
    ''' <summary>
    ''' Assigned through VB_Profile, which also sets bProfileInUse to True.
    ''' </summary>
    Dim oProfile As Profile
    Dim oBatches As Batches
    Dim oCargo As Cargo
    Private oMapping As Mapping

    '14.10.2016
    Dim oErrorObjects As ErrorObjects
    Dim oXMLDoc As MSXML2.DOMDocument40
    Dim oEDIMappingDocument As MSXML2.DOMDocument40
    Dim oEDIMapping As MSXML2.IXMLDOMElement
    Dim oEDI2XML As CEdi2Xml
    ''' <summary>
    ''' Input path. In the text branch, OpenInputFile replaces it with the result of
    ''' FilenameImported after opening the file. The Excel branch leaves it unchanged.
    ''' </summary>
    Dim sFilenameIn As String
    Dim sIDENT_Sender As String
    Dim sFile_ID As String
    Dim sIDENT_Receiver As String
    ''' <summary>
    ''' Each amount has a matching flag below that its setter turns on. This lets a caller tell an
    ''' amount explicitly set to 0 from one that was never set, and nothing in this class turns the
    ''' flags off again.
    ''' </summary>
    Dim nMON_TransferredAmount As Double
    Dim nMON_InvoiceAmount As Double
    Dim bAmountSetTransferred As Boolean
    Dim bAmountSetInvoice As Boolean
    ''' <summary>
    ''' Counts are kept as Double, the same as the amounts, and are exchanged through setters that
    ''' do no checking.
    ''' </summary>
    Dim nNo_Of_Transactions As Double
    Dim nNo_Of_Records As Double
    ''' <summary>
    ''' Stored as a Date but read and written through DATE_Production as a string, using
    ''' DateToString and StringToDate.
    ''' </summary>
    Dim dDATE_Production As Date
    ''' <summary>
    ''' Checked against the accepted ranges by the ImportFormat setter before it is stored. Some
    ''' values also turn on bEDI_Format.
    ''' </summary>
    Dim iImportFormat As BabelFiles.FileType
    Dim bProfileInUse As Boolean
    Dim bRejectsExists As Boolean
    ''' <summary>
    ''' Limited by the REPORT_Print and REPORT_Screen setters. The screen setting accepts an extra
    ''' range and collapses 1 to 3 into PrintBatches.
    ''' </summary>
    Private eREPORT_Print As BabelFiles.PrintType
    Private eREPORT_Screen As BabelFiles.PrintType
    ' No_of rows in ini var No is the key
    Dim iFilenameInNo As Short

    'Used in Mobile - for checking no of TM per day
    Dim bFileFromBank As Boolean

    Dim sVersion As String

    'Used for specifying EDI files in dbProfile;
    Private bEDI_Format As Boolean
    'The EDI_MessageNo would be UNH/0062 (1 - 9)
    Private sEDI_MessageNo As String

    ''' <summary>
    ''' Read and written through VB_FileSetupID with no checks.
    ''' </summary>
    Dim iFileSetup_ID As Short

    ''' <summary>
    ''' The flag can only be written, through ERR_UseErrorObject. The number and message can only be
    ''' read, through ERR_Number and ERR_Message.
    ''' </summary>
    Dim bERR_UseErrorObject As Boolean
    Dim lERR_Number As Integer
    Dim sERR_Message As String

    ''' <summary>
    ''' This file's own position, exposed through Index. ReIndexBatches declares a local variable
    ''' with the same name, so renumbering the batches never changes this value.
    ''' </summary>
    Dim nIndex As Double

    ' Sprak 1=norsk, 2 = engelsk, (3 = svensk?)
    Dim lLanguage As Integer

    ''' <summary>
    ''' Free-text ERP system name, stored and returned unchanged.
    ''' </summary>
    Dim sERPSystem As String

    ''' <summary>
    ''' Bank enumeration exposed as BankByCode, with no range check.
    ''' </summary>
    Private eBank As BabelFiles.Bank

    ''' <summary>
    ''' Write-only flag. Setting a non-empty EDI_FilenameCONTRLMessage also turns it on.
    ''' </summary>
    Dim bEDI_CreateCONTRLMessage As Boolean
    Private sEDI_FilenameCONTRLMessage As String

    Private sStatusCode As String
    ''' <summary>
    ''' Exposed read-only through VB_DBBabelFileIndex. No setter in this class writes it.
    ''' </summary>
    Dim lDBBabelFileIndex As Integer

    Dim sClientNo As String
    Dim sSpecial As String
    ''' <summary>
    ''' Decides which branch OpenInputFile takes: a text stream, or an Excel workbook.
    ''' </summary>
    Dim bExcelFile As Boolean

    ''' <summary>
    ''' The Excel objects are typed As Object and called late-bound, which works here because Option
    ''' Strict is Off.
    ''' </summary>
    Dim appExcel As Object
    ''' <summary>
    ''' Holds the thread culture saved before OpenInputFile switches to en-US. The other branch
    ''' saves into OldCulture instead.
    ''' </summary>
    Dim oldCI As System.Globalization.CultureInfo
    Dim oXLWBook As Object
    Dim oXLWSheet As Object
    ''' <summary>
    ''' 1-based index of the worksheet to read. It is set from sSpecial in OpenInputFile and
    ''' defaults to 1.
    ''' </summary>
    Dim iXLWSheetNo As Short
    ''' <summary>
    ''' Exposed read-only through UNBSegmentet and UNHSegmentet. No setter in this class writes
    ''' them.
    ''' </summary>
    Dim sUNBSegmentet As String
    Dim sUNHSegmentet As String

    ''' <summary>
    ''' Period value stored and returned unchanged, with no range check.
    ''' </summary>
    Dim nPeriod As Double

    Dim eTypeOfTransaction As BabelFiles.TypeOfTransaction

    ' wrappers to events in Batches
    ' -----------------------------------------------------
    Public Event ProgressUpdated As ProgressUpdatedEventHandler
    ''' <summary>
    ''' Declared WithEvents, so the class can handle events raised by this import object.
    ''' </summary>
    Private WithEvents oAppAdmImport As CAppAdmImport

    ' -----------------------------------------------------
    'XokNET 16.10.2012

    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private sSortCriteria2 As String
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private sSortCriteria1 As String
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private sSortCriteria3 As String
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private sSortCriteria5 As String
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private sSortCriteria4 As String
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private sSortCriteria6 As String
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private iNoofSortCriterias As Short
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private bSortDescending1 As Boolean
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private bSortDescending2 As Boolean
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private bSortDescending3 As Boolean
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private bSortDescending4 As Boolean
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private bSortDescending5 As Boolean
    ' Added 02.01.06 - In use from UI in AppAdmin, by use of sort on Hold/release
    Private bSortDescending6 As Boolean

    ''' <summary>
    ''' Switched on and off through LoggingActivated. The logger itself is handed in through the
    ''' write-only BabelLog property.
    ''' </summary>
    Private bLog As Boolean

    Private oBabelLog As vbLog.vbLogging

    Private sVisma_FrmNo As String
    ' Added online 19.03.08
    Private sVisma_DatabaseName As String
    Private sVisma_BPartNo As String
    Private sVisma_OurPmtAcc As String
    ' Added 25.08.07 - Used online with Visma
    Private sVisma_ActivePayment As String
    Private sVisma_TypeOfPayment As String

    ''' <summary>
    ''' Unlike iImportFormat, this value is stored without any range check.
    ''' </summary>
    Private iExportFormat As BabelFiles.FileType
    Private sVisma_FrmName As String
    Private sVisma_ProfileGroupName As String
    Private sVisma_ProfileID As String
    Private sVisma_SystemDatabase As String
    Private sVisma_User As String

    'Added SingleFile 10.05.2019
    Private sVisma_ISO20022InitgNm As String


    ' Generic XML-file, read to parse an XML and load into Babel:
    Private oGenericXML As System.Xml.XmlDocument

    Private sImportLineBuffer As String

    ''' <summary>
    ''' Holds a String despite its object-style prefix. It is exposed through GenericText.
    ''' </summary>
    Private oGenericText As String

    'New 31.03.2020 - Populate DAL-object and give to BabelLogic (without calling ImportControl ..... ).
    ' To avoid locking MDB or TCP
    Private oMyExternalDal As valdeNia.DAL
    ''' <summary>
    ''' Stored and returned through UseReturnFiles with no side effects.
    ''' </summary>
    Private bUseReturnFiles As Boolean
    Dim Res As Boolean
    ' XNET - 06.12.2011 - New culture , added to use for decimalseparator
    Dim newCulture As System.Globalization.CultureInfo
    ''' <summary>
    ''' Holds the thread culture saved by OpenInputFile when the thread culture is left unchanged.
    ''' </summary>
    Dim OldCulture As System.Globalization.CultureInfo

    ''' <summary>
    ''' Numbers the batches 1, 2, 3 and so on in the order the Batches collection enumerates them.
    ''' For an empty collection it returns True and changes nothing.
    ''' </summary>
    Public Function ReIndexBatches() As Boolean
        Dim oBatch As Batch
        Dim nIndex As Double

        ' Any error in the loop jumps to the handler, which returns False. Batches already visited
        ' keep their new numbers.
        On Error GoTo ReIndexBatches_Err

        nIndex = 0
        For Each oBatch In Batches
            nIndex = nIndex + 1
            oBatch.Index = nIndex
        Next oBatch

        ReIndexBatches = True

        Exit Function

ReIndexBatches_Err:
        ReIndexBatches = False

    End Function
    ''' <summary>
    ''' Stored and returned unchanged. No other member in this class reads it.
    ''' </summary>
    Public Property TypeOfTransaction() As BabelFiles.TypeOfTransaction
        Get
            TypeOfTransaction = eTypeOfTransaction
        End Get
        Set(ByVal Value As BabelFiles.TypeOfTransaction)
            eTypeOfTransaction = Value
        End Set
    End Property

    Public Property GenericText() As String
        Get
            GenericText = oGenericText
        End Get
        Set(ByVal Value As String)
            If Not IsReference(Value) Then RaiseInvalidObject()
            oGenericText = Value
        End Set
    End Property

    Public Property GenericXML() As System.Xml.XmlDocument
        Get
            GenericXML = oGenericXML
        End Get
        Set(ByVal Value As System.Xml.XmlDocument)
            If Not IsReference(Value) Then RaiseInvalidObject()
            oGenericXML = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter guards with IsReference and then stores the reference it was given.
    ''' </summary>
    Public Property Cargo() As Cargo
        Get
            Cargo = oCargo
        End Get
        Set(ByVal Value As Cargo)
            If Not IsReference(Value) Then RaiseInvalidObject()
            oCargo = Value
        End Set
    End Property

    ''' <summary>
    ''' Friend and write-only: only code in the same assembly can set the mapping, and this class
    ''' offers no way to read it back.
    ''' </summary>
    Friend WriteOnly Property Mapping() As Mapping
        Set(ByVal Value As Mapping)
            If Not IsReference(Value) Then RaiseInvalidObject()
            oMapping = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the collection that ReIndexBatches and
    ''' BabelfileContainsPaymentsAccordingToQualifiers walk through.
    ''' </summary>
    Public Property Batches() As Batches
        Get
            Batches = oBatches
        End Get
        Set(ByVal Value As Batches)
            If Not IsReference(Value) Then RaiseInvalidObject()
            oBatches = Value
        End Set
    End Property

    ''' <summary>
    ''' No check is made when the path is set. CanParseFile and OpenInputFile do the checking later.
    ''' </summary>
    Public Property FilenameIn() As String
        Get
            FilenameIn = sFilenameIn
        End Get
        Set(ByVal Value As String)
            sFilenameIn = Value
        End Set
    End Property

    'XNET 01.12.2010
    Public ReadOnly Property UNBSegmentet() As String
        Get
            UNBSegmentet = sUNBSegmentet
        End Get
    End Property
    'XNET 01.12.2010
    Public ReadOnly Property UNHSegmentet() As String
        Get
            UNHSegmentet = sUNHSegmentet
        End Get
    End Property

    Public Property VB_FileSetupID() As Short
        Get
            VB_FileSetupID = iFileSetup_ID
        End Get
        Set(ByVal Value As Short)
            iFileSetup_ID = Value
        End Set
    End Property

    Public WriteOnly Property ERR_UseErrorObject() As Boolean
        Set(ByVal Value As Boolean)
            bERR_UseErrorObject = Value
        End Set
    End Property

    Public ReadOnly Property ERR_Number() As Integer
        Get
            ERR_Number = lERR_Number
        End Get
    End Property

    Public ReadOnly Property ERR_Message() As String
        Get
            ERR_Message = sERR_Message
        End Get
    End Property

    Public WriteOnly Property EDI_CreateCONTRLMessage() As Boolean
        Set(ByVal Value As Boolean)
            bEDI_CreateCONTRLMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting a non-empty name also turns on bEDI_CreateCONTRLMessage.
    ''' </summary>
    Public Property EDI_FilenameCONTRLMessage() As String
        Get
            EDI_FilenameCONTRLMessage = sEDI_FilenameCONTRLMessage
        End Get
        Set(ByVal Value As String)
            sEDI_FilenameCONTRLMessage = Value
            ' An empty name leaves the flag as it was, so the flag cannot be turned off through
            ' this property.
            If Not EmptyString(sEDI_FilenameCONTRLMessage) Then
                bEDI_CreateCONTRLMessage = True
            End If
        End Set
    End Property

    Public Property REPORT_Print() As BabelFiles.PrintType
        Get
            REPORT_Print = eREPORT_Print
        End Get
        Set(ByVal Value As BabelFiles.PrintType)
            ' And binds tighter than Or, so this reads as Value < 0, or 3 < Value < 501, or Value
            ' > 505. For example, 2 and 503 are stored, while 10 raises an error unless it equals
            ' Rejects.
            If Value < 0 Or Value > 3 And Value < 501 Or Value > 505 Then
                If Not Value = BabelFiles.PrintType.Rejects Then
                    Err.Raise(-2147208503, , LRS(13001, "REPORT_Print", Str(Value)))
                Else
                    eREPORT_Print = Value
                End If
            Else
                eREPORT_Print = Value
            End If
        End Set
    End Property

    Public Property REPORT_Screen() As BabelFiles.PrintType
        Get
            REPORT_Screen = eREPORT_Screen
        End Get
        Set(ByVal Value As BabelFiles.PrintType)
            ' Value is rejected outside 0 to 3, 501 to 505 and 1001 to 1003, with Rejects as the
            ' only exception. For example, 700 raises an error, and 1002 passes.
            If Value < 0 Or Value > 3 And Value < 501 Or Value > 505 And Value < 1001 Or Value > 1003 Then
                If Not Value = BabelFiles.PrintType.Rejects Then
                    Err.Raise(-2147208503, , LRS(13001, "REPORT_Screen", Str(Value)))
                Else
                    eREPORT_Screen = Value
                End If
            Else
                ' Values 1 to 3 are stored as PrintBatches, so setting 2 and reading it back
                ' returns PrintBatches, not 2. Value 0 and the higher ranges are kept as given.
                If Value > 0 And Value < 4 Then
                    eREPORT_Screen = BabelFiles.PrintType.PrintBatches
                Else
                    eREPORT_Screen = Value
                End If
            End If
        End Set
    End Property


    ''' <summary>
    ''' Setting a profile also marks it as in use. VB_ProfileInUse can override that mark
    ''' afterwards.
    ''' </summary>
    Public Property VB_Profile() As Profile
        Get
            VB_Profile = oProfile
        End Get
        Set(ByVal Value As Profile)
            If Not IsReference(Value) Then RaiseInvalidObject()
            oProfile = Value
            bProfileInUse = True
        End Set
    End Property

    ''' <summary>
    ''' Sets only this file's own number. ReIndexBatches numbers the batches, not the file.
    ''' </summary>
    Public Property Index() As Double
        Get
            Index = nIndex
        End Get
        Set(ByVal Value As Double)
            nIndex = Value
        End Set
    End Property
    Public Property File_id() As String
        Get
            File_id = sFile_ID
        End Get
        Set(ByVal Value As String)
            sFile_ID = Value
        End Set
    End Property


    Public Property IDENT_Sender() As String
        Get
            IDENT_Sender = sIDENT_Sender
        End Get
        Set(ByVal Value As String)
            sIDENT_Sender = Value
        End Set
    End Property

    Public Property IDENT_Receiver() As String
        Get
            IDENT_Receiver = sIDENT_Receiver
        End Get
        Set(ByVal Value As String)
            sIDENT_Receiver = Value
        End Set
    End Property

    Public Property MON_InvoiceAmount() As Double
        Get
            MON_InvoiceAmount = nMON_InvoiceAmount
        End Get
        Set(ByVal Value As Double)
            nMON_InvoiceAmount = Value
            bAmountSetInvoice = True
        End Set
    End Property

    Public Property MON_TransferredAmount() As Double
        Get
            MON_TransferredAmount = nMON_TransferredAmount
        End Get
        Set(ByVal Value As Double)
            nMON_TransferredAmount = Value
            bAmountSetTransferred = True
        End Set
    End Property

    Public Property No_Of_Transactions() As Double
        Get
            No_Of_Transactions = nNo_Of_Transactions
        End Get
        Set(ByVal Value As Double)
            nNo_Of_Transactions = Value
        End Set
    End Property

    Public Property Period() As Double
        Get
            Period = nPeriod
        End Get
        Set(ByVal Value As Double)
            nPeriod = Value
        End Set
    End Property


    Public Property No_Of_Records() As Double
        Get
            No_Of_Records = nNo_Of_Records
        End Get
        Set(ByVal Value As Double)
            nNo_Of_Records = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter formats the stored Date through DateToString, so the string read back may not
    ''' match the string that was written.
    ''' </summary>
    Public Property DATE_Production() As String
        Get
            DATE_Production = DateToString(dDATE_Production)
        End Get
        Set(ByVal Value As String)
            If StringContainsValidDate(Value) Then
                dDATE_Production = StringToDate(Value)
            Else
                ' The error is raised before anything is stored, so an invalid string leaves the
                ' previous date in place.
                Err.Raise(30010, , LRS(30010, "DATE_Production", "BabelFile", Value))
            End If
        End Set
    End Property

    Public Property ImportFormat() As BabelFiles.FileType
        Get
            ImportFormat = iImportFormat
        End Get
        Set(ByVal Value As BabelFiles.FileType)
            ' These values are accepted with no side effect: 1 to 155, 902, 904, 988 to 1218,
            ' 1801 to 1850 and 5001 to 5402, the formats added for names the code uses that the
            ' enum lacked. 501 to 507 and 1049 are also accepted and mark the file as EDI.
            ' Anything else, including 0 and negatives, raises 10009 before the value is stored.
            If Value <= 0 Or Value > 155 Then
                If Value <= 500 Or Value > 507 Then
                    If Value = 1049 Then
                        ' 1049 also falls inside the 988 to 1218 range. It is tested first, and
                        ' that is the only reason it marks the file as EDI.
                        bEDI_Format = True
                    Else
                        If Not Value = 904 And Not Value = 902 Then
                            If Value < 988 Or Value > 1218 Then
                                If (Value < 1801 Or Value > 1850) And (Value < 5001 Or Value > 5402) Then
                                    Err.Raise(10009, , LRS(10009))
                                End If
                            End If
                        End If
                    End If
                Else
                    bEDI_Format = True
                End If
            End If

            ' The setter only ever sets bEDI_Format to True. Changing from an EDI format to a
            ' non-EDI format leaves the flag True until EDI_Format is set to False.
            iImportFormat = Value

        End Set
    End Property

    ''' <summary>
    ''' This can turn the in-use flag off, or on, independently of whether a profile object is
    ''' actually assigned.
    ''' </summary>
    Public Property VB_ProfileInUse() As Boolean
        Get
            VB_ProfileInUse = bProfileInUse
        End Get
        Set(ByVal Value As Boolean)
            bProfileInUse = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain flag, stored and returned unchanged.
    ''' </summary>
    Public Property RejectsExists() As Boolean
        Get
            RejectsExists = bRejectsExists
        End Get
        Set(ByVal Value As Boolean)
            bRejectsExists = Value
        End Set
    End Property

    Public Property UseReturnFiles() As Boolean
        Get
            UseReturnFiles = bUseReturnFiles
        End Get
        Set(ByVal Value As Boolean)
            bUseReturnFiles = Value
        End Set
    End Property
    ''' <summary>
    ''' Position of this file among the input files. The qualifier search compares it with
    ''' iFilenameInNoQualifier.
    ''' </summary>
    Public Property VB_FilenameInNo() As Short
        Get
            VB_FilenameInNo = iFilenameInNo
        End Get
        Set(ByVal Value As Short)
            iFilenameInNo = Value
        End Set
    End Property

    Public Property FileFromBank() As Boolean
        Get
            FileFromBank = bFileFromBank
        End Get
        Set(ByVal Value As Boolean)
            bFileFromBank = Value
        End Set
    End Property

    Public Property Version() As String
        Get
            Version = sVersion
        End Get
        Set(ByVal Value As String)
            sVersion = Value
        End Set
    End Property

    Public Property EDI_MessageNo() As String
        Get
            EDI_MessageNo = sEDI_MessageNo
        End Get
        Set(ByVal Value As String)
            sEDI_MessageNo = Value
        End Set
    End Property

    Public Property StatusCode() As String
        Get
            StatusCode = sStatusCode
        End Get
        Set(ByVal Value As String)
            sStatusCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only. The value is stored in lLanguage.
    ''' </summary>
    Public WriteOnly Property Language() As Integer
        Set(ByVal Value As Integer)
            lLanguage = Value
        End Set
    End Property

    Public Property ERPSystem() As String
        Get
            ERPSystem = sERPSystem
        End Get
        Set(ByVal Value As String)
            sERPSystem = Value
        End Set
    End Property
    Public Property BankByCode() As BabelFiles.Bank
        Get
            BankByCode = eBank
        End Get
        Set(ByVal Value As BabelFiles.Bank)
            eBank = Value
        End Set
    End Property

    Public ReadOnly Property VB_DBBabelFileIndex() As Integer
        Get
            VB_DBBabelFileIndex = lDBBabelFileIndex
        End Get
    End Property
    Public Property ClientNo() As String
        Get
            ClientNo = sClientNo
        End Get
        Set(ByVal Value As String)
            sClientNo = Value
        End Set
    End Property


    Public Property Special() As String
        Get
            Special = sSpecial
        End Get
        Set(ByVal Value As String)
            sSpecial = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the EDI flag directly, bypassing the checks in ImportFormat. This is the only way shown
    ''' here to clear the flag.
    ''' </summary>
    Public Property EDI_Format() As Boolean
        Get
            EDI_Format = bEDI_Format
        End Get
        Set(ByVal Value As Boolean)
            bEDI_Format = Value
        End Set
    End Property


    ''' <summary>
    ''' Each sort criterion is stored trimmed and in upper case. Setting criterion N sets the count
    ''' to N, so the count reflects the last criterion set, not the highest one. For example,
    ''' setting 3 and then 1 leaves the count at 1, so criteria must be set in ascending order.
    ''' </summary>
    Public WriteOnly Property SortCriteria1() As String
        Set(ByVal Value As String)
            sSortCriteria1 = Trim$(UCase$(Value))
            iNoofSortCriterias = 1
        End Set
    End Property
    Public WriteOnly Property SortCriteria2() As String
        Set(ByVal Value As String)
            sSortCriteria2 = Trim$(UCase$(Value))
            iNoofSortCriterias = 2
        End Set
    End Property
    Public WriteOnly Property SortCriteria3() As String
        Set(ByVal Value As String)
            sSortCriteria3 = Trim$(UCase$(Value))
            iNoofSortCriterias = 3
        End Set
    End Property
    Public WriteOnly Property SortCriteria4() As String
        Set(ByVal Value As String)
            sSortCriteria4 = Trim$(UCase$(Value))
            iNoofSortCriterias = 4
        End Set
    End Property
    Public WriteOnly Property SortCriteria5() As String
        Set(ByVal Value As String)
            sSortCriteria5 = Trim$(UCase$(Value))
            iNoofSortCriterias = 5
        End Set
    End Property
    Public WriteOnly Property SortCriteria6() As String
        Set(ByVal Value As String)
            sSortCriteria6 = Trim$(UCase$(Value))
            iNoofSortCriterias = 6
        End Set
    End Property
    ''' <summary>
    ''' The descending flags do not change the criterion count. They only apply alongside the
    ''' criterion with the same number.
    ''' </summary>
    Public WriteOnly Property SortDescending1() As Boolean
        Set(ByVal Value As Boolean)
            bSortDescending1 = Value
        End Set
    End Property
    Public WriteOnly Property SortDescending2() As Boolean
        Set(ByVal Value As Boolean)
            bSortDescending2 = Value
        End Set
    End Property
    Public WriteOnly Property SortDescending3() As Boolean
        Set(ByVal Value As Boolean)
            bSortDescending3 = Value
        End Set
    End Property
    Public WriteOnly Property SortDescending4() As Boolean
        Set(ByVal Value As Boolean)
            bSortDescending4 = Value
        End Set
    End Property
    Public WriteOnly Property SortDescending5() As Boolean
        Set(ByVal Value As Boolean)
            bSortDescending5 = Value
        End Set
    End Property
    Public WriteOnly Property SortDescending6() As Boolean
        Set(ByVal Value As Boolean)
            bSortDescending6 = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the number set by the last SortCriteriaN setter that was called, or 0 if none has
    ''' been called.
    ''' </summary>
    Public ReadOnly Property NoofSortCriterias() As Short
        Get
            NoofSortCriterias = iNoofSortCriterias
        End Get
    End Property

    ''' <summary>
    ''' Write-only. The logger is only kept, and bLog decides whether logging is active.
    ''' </summary>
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

    ''' <summary>
    ''' This and the other properties in the same group only store and return strings, with no
    ''' checks or side effects.
    ''' </summary>
    Public Property Visma_DatabaseName() As String
        Get
            Visma_DatabaseName = sVisma_DatabaseName
        End Get
        Set(ByVal Value As String)
            sVisma_DatabaseName = Value
        End Set
    End Property

    Public Property Visma_FrmNo() As String
        Get
            Visma_FrmNo = sVisma_FrmNo
        End Get
        Set(ByVal Value As String)
            sVisma_FrmNo = Value
        End Set
    End Property

    Public Property Visma_FrmName() As String
        Get
            Visma_FrmName = sVisma_FrmName
        End Get
        Set(ByVal Value As String)
            sVisma_FrmName = Value
        End Set
    End Property

    Public Property Visma_BPartNo() As String
        Get
            Visma_BPartNo = sVisma_BPartNo
        End Get
        Set(ByVal Value As String)
            sVisma_BPartNo = Value
        End Set
    End Property
    Public Property Visma_OurPmtAcc() As String
        Get
            Visma_OurPmtAcc = sVisma_OurPmtAcc
        End Get
        Set(ByVal Value As String)
            sVisma_OurPmtAcc = Value
        End Set
    End Property
    Public Property Visma_ActivePayment() As String
        Get
            Visma_ActivePayment = sVisma_ActivePayment
        End Get
        Set(ByVal Value As String)
            sVisma_ActivePayment = Value
        End Set
    End Property
    Public Property Visma_TypeOfPayment() As String
        Get
            Visma_TypeOfPayment = sVisma_TypeOfPayment
        End Get
        Set(ByVal Value As String)
            sVisma_TypeOfPayment = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored without the range checks that ImportFormat applies.
    ''' </summary>
    Public Property ExportFormat() As BabelFiles.FileType
        Get
            ExportFormat = iExportFormat
        End Get
        Set(ByVal Value As BabelFiles.FileType)
            iExportFormat = Value
        End Set
    End Property

    Public Property Visma_ProfileGroupName() As String
        Get
            Visma_ProfileGroupName = sVisma_ProfileGroupName
        End Get
        Set(ByVal Value As String)
            sVisma_ProfileGroupName = Value
        End Set
    End Property

    Public Property Visma_ProfileID() As String
        Get
            Visma_ProfileID = sVisma_ProfileID
        End Get
        Set(ByVal Value As String)
            sVisma_ProfileID = Value
        End Set
    End Property

    Public Property Visma_SystemDatabase() As String
        Get
            Visma_SystemDatabase = sVisma_SystemDatabase
        End Get
        Set(ByVal Value As String)
            sVisma_SystemDatabase = Value
        End Set
    End Property


    Public Property Visma_User() As String
        Get
            Visma_User = sVisma_User
        End Get
        Set(ByVal Value As String)
            sVisma_User = Value
        End Set
    End Property

    Public Property Visma_ISO20022InitgNm() As String
        Get
            Visma_ISO20022InitgNm = sVisma_ISO20022InitgNm
        End Get
        Set(ByVal Value As String)
            sVisma_ISO20022InitgNm = Value
        End Set
    End Property

    Public Property Visma_BatchBooking() As Boolean
        Get
            Visma_BatchBooking = bVisma_BatchBooking
        End Get
        Set(ByVal Value As Boolean)
            bVisma_BatchBooking = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only. The external data access object is only stored here.
    ''' </summary>
    Public WriteOnly Property ConnectionToExternalDatabase() As valdeNia.DAL
        Set(ByVal Value As valdeNia.DAL)
            If Not IsReference(Value) Then RaiseInvalidObject()
            oMyExternalDal = Value
            'New 31.03.2020 - Populate DAL-object and give to BabelLogic (without calling ImportControl ..... ). To avoid lockingMDB or TCP


        End Set
    End Property

    ''' <summary>
    ''' Returns True when the file exists, and raises an error otherwise. It never returns False.
    ''' </summary>
    Private Function CanParseFile() As Boolean
        If Not File.Exists(FilenameIn) Then
            Err.Raise(-2147211502, , LRS(10002, FilenameIn))
        End If
        CanParseFile = True

    End Function

    ''' <summary>
    ''' Opens FilenameIn for reading. Text files are checked first with CheckFile, and Excel files
    ''' are opened read-only on a sheet chosen from sSpecial. Any failure is raised as an error, so
    ''' the function only ever returns True.
    ''' </summary>
    Private Function OpenInputFile() As Boolean
        'Open the file that themanger want to import to Pelnovik
        Dim sAsText As String = ""

        Dim iSVCChoice As Short

        Dim iReturn As Integer

        ' Only the text branch runs CheckFile and renames through FilenameImported. The Excel
        ' branch does neither.
        If Not bExcelFile Then
            iReturn = CheckFile(FilenameIn, vb_Utils.ErrorMessageType.Dont_Show, "OpenInputFile")
            ' Codes above 50 mean failure: 51 raises 30027 and 52 raises 30026, while 53 or any
            ' higher code raises 30023. Codes of 50 or below let the import go on.
            If iReturn > 50 Then
                If iReturn = 51 Then
                    'File is empty
                    Err.Raise(30027, "OpenInputFile", "OpenInputFile, Before import:" & vbCrLf & "30027 " & LRSCommon(30027, FilenameIn))
                ElseIf iReturn = 52 Then
                    'Something wrong with fileformat
                    Err.Raise(30026, "OpenInputFile", "OpenInputFile, Before import:" & vbCrLf & "30026 " & LRSCommon(30026, FilenameIn))
                Else
                    Err.Raise(30023, "OpenInputFile", "OpenInputFile, Before import:" & vbCrLf & "30023 " & LRSCommon(30023, FilenameIn))
                End If
            End If

            ' EDI input is only checked here, not opened. Other files are opened as a text stream
            ' through oFs.
            If Not bEDI_Format Then
                'Open the import file
                oFile = oFs.OpenTextFile(FilenameIn, Scripting.IOMode.ForReading, False)
            End If
            ' The rename happens after the stream was opened on the original path, so oFile still
            ' reads the file as it was named before this call.
            FilenameIn = FilenameImported(FilenameIn)
        Else
            'Open the import file
            appExcel = New Excel.Application
            ' Only RENVATOR switches the thread culture to en-US, keeping the previous culture in
            ' oldCI. Other setups leave the culture as it is and save it in OldCulture.
            If sSpecial = "RENVATOR" Then
                ' The old culture is saved first so it can be put back after reading. The en-US
                ' setting means numbers are read with a period as the decimal separator.
                oldCI = System.Threading.Thread.CurrentThread.CurrentCulture
                System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
            Else
                OldCulture = System.Threading.Thread.CurrentThread.CurrentCulture
            End If
            ' Suppresses Excel prompts so that opening the workbook does not stop for user input.
            appExcel.DisplayAlerts = False

            ' The third argument of Workbooks.Open is ReadOnly, so the workbook is opened without
            ' write access.
            oXLWBook = appExcel.Workbooks.Open(getlongpath(sFilenameIn), , True)

            '..... set the correct sheet to be imported.
            Select Case sSpecial
                ' The sheet number comes from sSpecial. Matching ignores case because of Option
                ' Compare Text, and any value not listed uses sheet 1.
                Case "TORTATRA"
                    iXLWSheetNo = 2
                Case "SOLVINOLONN_DK"
                    iXLWSheetNo = 2
                Case "PELTALIN" '21.07.2014
                    iXLWSheetNo = 6
                Case "CYBETEC" '20.01.2014
                    iXLWSheetNo = 5
                Case "TORDARIX"
                    iXLWSheetNo = 3
                Case "NORVOLIA_KJØTT" '.27.07.2017
                    iXLWSheetNo = 1
                Case "JALVIRO"
                    iXLWSheetNo = 2
                Case "DORVENOR"
                    ' This setup asks the user at run time: Yes reads sheet 1 (NOK payments) and
                    ' No reads sheet 2 (USD payments).
                    iSVCChoice = MsgBox("Ønsker du å kjøre NOK-betalinger?" & vbCrLf & "Svarer du Nei så kjøres USD-betalinger.", vbQuestion + vbYesNo, "Velg valuta")
                    If iSVCChoice = vbYes Then
                        iXLWSheetNo = 1
                    Else
                        iXLWSheetNo = 2
                    End If
                Case "SIGMA"
                    iXLWSheetNo = 1
                Case "ELMERIX"
                    iXLWSheetNo = 1
                Case "GARTATRO UTBETALING"
                    iXLWSheetNo = 1
                Case "LANNETIA_BAX"
                    iXLWSheetNo = 8
                Case Else
                    iXLWSheetNo = 1
            End Select

            ' Worksheets is indexed from 1. A sheet number beyond the workbook's sheet count makes
            ' this call fail.
            oXLWSheet = oXLWBook.Worksheets(iXLWSheetNo)

            ' added 22.09.2010 !
            ReadLineFromExcel(oXLWSheet, 1, -1)

        End If

        OpenInputFile = True

    End Function


    ''' <summary>
    ''' Returns True as soon as one payment in this file matches the qualifiers, and False
    ''' otherwise, including when the file number differs. The ByRef arguments are only read, never
    ''' changed.
    ''' </summary>
    Public Function BabelfileContainsPaymentsAccordingToQualifiers(ByRef iFilenameInNoQualifier As Integer, ByRef iFormat_IDQualifier As Integer, ByRef bMultiFiles As Boolean, ByRef sClientNoQualifier As String, ByRef bCheckIfAlreadyExported As Boolean, Optional ByRef sOwnRefQualifier As String = "") As Boolean

        Dim sTmpOwnRef As String
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim bOKToBreak As Boolean

        bOKToBreak = False

        ' If the file number does not match, neither loop runs, and the result stays False.
        If Me.iFilenameInNo = iFilenameInNoQualifier Then
            For Each oBatch In Me.Batches
                For Each oPayment In oBatch.Payments

                    ' When bCheckIfAlreadyExported is True, exported payments are skipped. When it
                    ' is False, every payment is considered.
                    If (bCheckIfAlreadyExported And Not oPayment.Exported) Or Not bCheckIfAlreadyExported Then
                        If oPayment.VB_FilenameOut_ID = iFormat_IDQualifier Then
                            ' In single-file mode, a match on the format id alone is enough.
                            If Not bMultiFiles Then
                                bOKToBreak = True
                            Else
                                'bMultiFiles:
                                'Also check clientno:
                                If oPayment.VB_ClientNo = sClientNoQualifier Then

                                    ' The reference to compare is whatever follows the first "&?"
                                    ' in REF_Own. For "ABC&?1234", InStr gives 4 and Len gives 9,
                                    ' so Right takes 9 - 4 - 1 = 4 characters, which is "1234".
                                    ' Without "&?" the reference is empty, which matches the
                                    ' default empty qualifier.
                                    If InStr(oPayment.REF_Own, "&?", CompareMethod.Text) <> 0 Then
                                        sTmpOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?", CompareMethod.Text) - 1)
                                    Else
                                        sTmpOwnRef = ""
                                    End If

                                    'Check if InvoiceNo agree
                                    If sTmpOwnRef = sOwnRefQualifier Then
                                        bOKToBreak = True
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The first match ends the payment loop, and the check after it ends the batch
                    ' loop, so no further payments are looked at.
                    If bOKToBreak Then
                        Exit For
                    End If

                Next oPayment
                If bOKToBreak Then
                    Exit For
                End If
            Next oBatch
        End If

        ' The flag serves as the result, so it is only True when a matching payment was found.
        BabelfileContainsPaymentsAccordingToQualifiers = bOKToBreak

    End Function


End Class
