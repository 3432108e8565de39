' Holds one batch of payments: header values read from an input file (dates, references, amounts,
' counts, raw segment strings) and links to a shared Profile, Cargo, Mapping, payments collection
' and an output text stream or worksheet. ReadFile gives the Cargo to the payments collection and
' then chooses one reader function by the numeric ImportFormat code; that reader's string becomes
' the result, and a code with no case gives the empty string.
' BatchContainsPaymentsAccordingToQualifiers scans the payments for the first one routed to a
' given output file id, optionally narrowed by client number and an own-reference suffix. Object
' setters check their value with IsReference before storing it. Date properties are exchanged as
' validated strings, and amount setters record that a value was given.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports vbLog
Imports Microsoft.Office.Interop
Imports System.Linq

<System.Runtime.InteropServices.ProgId("Batch_NET.Batch")>
Partial Public Class Batch

	Private oFile As Scripting.TextStream
	''' <summary>
	''' Write-only, so this stream can be handed in from Friend code but is never read back through
	''' a property.
	''' </summary>
	Friend WriteOnly Property objFile() As Scripting.TextStream
		Set(ByVal Value As Scripting.TextStream)
			' The check runs before the field is replaced; a value failing IsReference raises
			' 10001 with the LRS text for that number.
			If Not IsReference(Value) Then
				Err.Raise(10001, , LRS(10001))
			End If
			oFile = Value
		End Set
	End Property

	Private oXLWSheet As Excel.Worksheet
	''' <summary>
	''' Works like objFile, but for a worksheet: the same 10001 guard runs before the field is
	''' replaced.
	''' </summary>
	Friend WriteOnly Property objXLSheet() As Excel.Worksheet
		Set(ByVal Value As Excel.Worksheet)
			If Not IsReference(Value) Then
				Err.Raise(10001, , LRS(10001))
			End If
			oXLWSheet = Value
		End Set
	End Property

	'Purpose
	'   Collection of payments

	Private oPayments As Payments
	''' <summary>
	''' The payments this batch works on. ReadFile uses the field directly and
	''' BatchContainsPaymentsAccordingToQualifiers goes through this property, so it must be
	''' assigned before either runs.
	''' </summary>
	Public Property Payments() As Payments
		Get
			'oPayments is a reference to a Payments-collection
			Payments = oPayments
		End Get
		Set(ByVal Value As Payments)
			' Checked before the field is touched; the same guard through RaiseInvalidObject
			' repeats in the VB_Profile, Cargo and Mapping setters.
			If Not IsReference(Value) Then
				RaiseInvalidObject()
			End If
			oPayments = Value
		End Set
	End Property

	'Purpose
	'   A reference to current profileobject

	Private oProfile As Profile
	Public Property VB_Profile() As Profile
		Get
			'oProfile is a reference to a Profile-object
			VB_Profile = oProfile
		End Get
		Set(ByVal Value As Profile)
			If Not IsReference(Value) Then
				RaiseInvalidObject()
			End If
			oProfile = Value
			' Assigning a profile also switches VB_ProfileInUse on. That flag has its own setter,
			' so it can later be turned off while oProfile still holds the reference.
			bProfileInUse = True
		End Set
	End Property

	Private bIsSEPAPaymentSet As Boolean
	Public Property IsSEPAPaymentSet() As Boolean
		Get
			IsSEPAPaymentSet = bIsSEPAPaymentSet
		End Get
		Set(ByVal Value As Boolean)
			bIsSEPAPaymentSet = Value
		End Set
	End Property

	'Purpose
	'   A reference to current cargoobject

	Private oCargo As Cargo
	''' <summary>
	''' The cargo is passed to the payments collection at the start of ReadFile, and the raising
	''' readers at the end take the input file name from it.
	''' </summary>
	Public Property Cargo() As Cargo
		Get
			'oCargo is a reference to a Cargo-object
			Cargo = oCargo
		End Get
		Set(ByVal Value As Cargo)
			If Not IsReference(Value) Then
				RaiseInvalidObject()
			End If
			oCargo = Value
		End Set
	End Property

	'Purpose
	'   A reference to current mappingobject
	Private oMapping As Mapping
	''' <summary>
	''' Write-only from Friend code and guarded like the other object setters.
	''' </summary>
	Friend WriteOnly Property Mapping() As Mapping
		Set(ByVal Value As Mapping)
			If Not IsReference(Value) Then
				RaiseInvalidObject()
			End If
			oMapping = Value
		End Set
	End Property

	Private oErrorObjects As ErrorObjects
	''' <summary>
	''' Sequence numbers, index and the transaction and record counts are held as Double, not as
	''' whole-number types.
	''' </summary>
	Private nSequenceNoStart As Double
	Private nIndex As Double
	Private nSequenceNoEnd As Double
	Private sVersion As String
	Private sStatusCode As String
	Private sOperatorID As String
	Private sFormatType As String
	Private sI_EnterpriseNo As String
	Private sI_Branch As String
	''' <summary>
	''' The dates are stored as Date but only exchanged as strings through the DATE_ properties.
	''' Until one is set, it keeps the default Date value.
	''' </summary>
	Private dDATE_Production As Date
	Private sBatch_ID As String
	Private sREF_Own As String
	Private sREF_Bank As String
	Private nMON_TransferredAmount As Double
	Private nMON_InvoiceAmount As Double
	''' <summary>
	''' These flags record whether an amount setter has run. A batch whose amount was set to 0 can
	''' then be told apart from one that was never set.
	''' </summary>
	Private bAmountSetTransferred As Boolean
	Private bAmountSetInvoice As Boolean
	Private nNo_Of_Transactions As Double
	Private nNo_Of_Records As Double
	''' <summary>
	''' Turned on by the VB_Profile setter and also writable directly through VB_ProfileInUse.
	''' </summary>
	Private bProfileInUse As Boolean
	''' <summary>
	''' The format code that ReadFile switches on to choose the reader.
	''' </summary>
	Private iImportFormat As Short
	Private nMON_BalanceIN As Double
	Private nMON_BalanceOUT As Double
	Private nMON_BalanceOUTInterest As Double
	Private nMON_BalanceOUTInterestNOK As Double
	Private nMON_BalanceOUTNOK As Double
	Private nCurrencyRate As Double
	Private dDATE_BalanceIN As Date
	Private dDATE_BalanceOUT As Date
	''' <summary>
	''' Raw segment texts, kept exactly as given and returned unchanged by the matching String
	''' properties.
	''' </summary>
	Private sUNHString As String
	Private sNADString As String
	Private sBGMString As String
	Private sUCIString As String
	Private sBUSString As String
	Private sImportLineBuffer As String
	Private sVisma_FrmNo As String
	Private eVisma_Bank As BabelFiles.Bank
	Private sVisma_DatabaseName As String
	Private sPayType As String
	Private bThisIsTBIO As Boolean

	Public Property Index() As Double
		Get
			Index = nIndex
		End Get
		Set(ByVal Value As Double)
			nIndex = Value
		End Set
	End Property

	Public Property SequenceNoStart() As Double
		Get
			SequenceNoStart = nSequenceNoStart
		End Get
		Set(ByVal Value As Double)
			nSequenceNoStart = Value
		End Set
	End Property

	Public Property SequenceNoEnd() As Double
		Get
			SequenceNoEnd = nSequenceNoEnd
		End Get
		Set(ByVal Value As Double)
			nSequenceNoEnd = Value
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

	Public Property PayType() As String
		Get
			PayType = sPayType
		End Get
		Set(ByVal Value As String)
			sPayType = Value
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

	Public Property OperatorID() As String
		Get
			OperatorID = sOperatorID
		End Get
		Set(ByVal Value As String)
			sOperatorID = Value
		End Set
	End Property

	Public Property I_EnterpriseNo() As String
		Get
			I_EnterpriseNo = sI_EnterpriseNo
		End Get
		Set(ByVal Value As String)
			sI_EnterpriseNo = Value
		End Set
	End Property

	Public Property I_Branch() As String
		Get
			I_Branch = sI_Branch
		End Get
		Set(ByVal Value As String)
			sI_Branch = Value
		End Set
	End Property

	''' <summary>
	''' The value is exchanged as text. The getter formats the stored Date with DateToString and the
	''' setter parses it with StringToDate, so callers never handle the Date type here.
	''' </summary>
	Public Property DATE_Production() As String
		Get
			DATE_Production = DateToString(dDATE_Production)
		End Get
		Set(ByVal Value As String)
			' Text that fails StringContainsValidDate raises 30010 before any assignment, so the
			' previously stored date stays as it was.
			If StringContainsValidDate(Value) Then
				dDATE_Production = StringToDate(Value)
			Else
				' Here LRS receives the property name, the class name and the rejected value as
				' extra arguments. The two balance-date setters below fill the %1, %2 and %3
				' markers of the LRS text themselves with Replace.
				Err.Raise(30010, , LRS(30010, "DATE_Production", "Batch", Value))
			End If
		End Set
	End Property

	Public Property DATE_BalanceIN() As String
		Get
			DATE_BalanceIN = DateToString(dDATE_BalanceIN)
		End Get
		Set(ByVal Value As String)
			If StringContainsValidDate(Value) Then
				dDATE_BalanceIN = StringToDate(Value)
			Else
				' Worked example: for Value "abc", the raised text is LRS(30010) with %1 replaced
				' by DATE_BalanceIN, %2 by Batch and %3 by abc. The replacements are applied
				' innermost first.
				Err.Raise(30010, , Replace(Replace(Replace(LRS(30010), "%1", "DATE_BalanceIN"), "%2", "Batch"), "%3", Value))
			End If
		End Set
	End Property

	Public Property DATE_BalanceOUT() As String
		Get
			DATE_BalanceOUT = DateToString(dDATE_BalanceOUT)
		End Get
		Set(ByVal Value As String)
			If StringContainsValidDate(Value) Then
				dDATE_BalanceOUT = StringToDate(Value)
			Else
				Err.Raise(30010, , Replace(Replace(Replace(LRS(30010), "%1", "DATE_BalanceOUT"), "%2", "Batch"), "%3", Value))
			End If
		End Set
	End Property

	''' <summary>
	''' Setting the transferred amount, even to 0, makes AmountSetTransferred return True from then
	''' on.
	''' </summary>
	Public Property MON_TransferredAmount() As Double
		Get
			MON_TransferredAmount = nMON_TransferredAmount
		End Get
		Set(ByVal Value As Double)
			nMON_TransferredAmount = Value
			' Only this setter touches the transferred flag.
			bAmountSetTransferred = True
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

	''' <summary>
	''' The balance setters, the interest and NOK balances and CurrencyRate all set
	''' bAmountSetInvoice, the same flag as MON_InvoiceAmount. For example, assigning MON_BalanceIN
	''' = 0 alone makes AmountSetInvoice True even though MON_InvoiceAmount was never given.
	''' </summary>
	Public Property MON_BalanceIN() As Double
		Get
			MON_BalanceIN = nMON_BalanceIN
		End Get
		Set(ByVal Value As Double)
			nMON_BalanceIN = Value
			bAmountSetInvoice = True
		End Set
	End Property

	Public Property MON_BalanceOUT() As Double
		Get
			MON_BalanceOUT = nMON_BalanceOUT
		End Get
		Set(ByVal Value As Double)
			nMON_BalanceOUT = Value
			bAmountSetInvoice = True
		End Set
	End Property

	Public Property MON_BalanceOUTNOK() As Double
		Get
			MON_BalanceOUTNOK = nMON_BalanceOUTNOK
		End Get
		Set(ByVal Value As Double)
			nMON_BalanceOUTNOK = Value
			bAmountSetInvoice = True
		End Set
	End Property

	Public Property MON_BalanceOUTInterest() As Double
		Get
			MON_BalanceOUTInterest = nMON_BalanceOUTInterest
		End Get
		Set(ByVal Value As Double)
			nMON_BalanceOUTInterest = Value
			bAmountSetInvoice = True
		End Set
	End Property

	Public Property MON_BalanceOUTInterestNOK() As Double
		Get
			MON_BalanceOUTInterestNOK = nMON_BalanceOUTInterestNOK
		End Get
		Set(ByVal Value As Double)
			nMON_BalanceOUTInterestNOK = Value
			bAmountSetInvoice = True
		End Set
	End Property

	Public Property CurrencyRate() As Double
		Get
			CurrencyRate = nCurrencyRate
		End Get
		Set(ByVal Value As Double)
			nCurrencyRate = Value
			bAmountSetInvoice = True
		End Set
	End Property

	''' <summary>
	''' Friend read-only views of the two set-flags. They tell whether a setter ran, not whether the
	''' amount is non-zero.
	''' </summary>
	Friend ReadOnly Property AmountSetTransferred() As Boolean
		Get
			AmountSetTransferred = bAmountSetTransferred
		End Get
	End Property

	Friend ReadOnly Property AmountSetInvoice() As Boolean
		Get
			AmountSetInvoice = bAmountSetInvoice
		End Get
	End Property

	Public Property No_Of_Transactions() As Double
		Get
			No_Of_Transactions = nNo_Of_Transactions
		End Get
		Set(ByVal Value As Double)
			nNo_Of_Transactions = Value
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

	Public Property Batch_ID() As String
		Get
			Batch_ID = sBatch_ID
		End Get
		Set(ByVal Value As String)
			sBatch_ID = Value
		End Set
	End Property

	Public Property UNHString() As String
		Get
			UNHString = sUNHString
		End Get
		Set(ByVal Value As String)
			sUNHString = Value
		End Set
	End Property

	Public Property NADString() As String
		Get
			NADString = sNADString
		End Get
		Set(ByVal Value As String)
			sNADString = Value
		End Set
	End Property

	Public Property BGMString() As String
		Get
			BGMString = sBGMString
		End Get
		Set(ByVal Value As String)
			sBGMString = Value
		End Set
	End Property

	Public Property BUSString() As String
		Get
			BUSString = sBUSString
		End Get
		Set(ByVal Value As String)
			sBUSString = Value
		End Set
	End Property

	Public Property UCIString() As String
		Get
			UCIString = sUCIString
		End Get
		Set(ByVal Value As String)
			sUCIString = Value
		End Set
	End Property

	Public Property REF_Own() As String
		Get
			REF_Own = sREF_Own
		End Get
		Set(ByVal Value As String)
			sREF_Own = Value
		End Set
	End Property

	Public Property REF_Bank() As String
		Get
			REF_Bank = sREF_Bank
		End Get
		Set(ByVal Value As String)
			sREF_Bank = Value
		End Set
	End Property

	Public Property FormatType() As String
		Get
			FormatType = sFormatType
		End Get
		Set(ByVal Value As String)
			sFormatType = Value
		End Set
	End Property

	''' <summary>
	''' This can disagree with the VB_Profile reference, because setting it False does not clear
	''' oProfile.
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
	''' Read by the Select Case in ReadFile. A code that matches no Case there makes ReadFile return
	''' the empty string without reading anything.
	''' </summary>
	Public Property ImportFormat() As Short
		Get
			ImportFormat = iImportFormat
		End Get
		Set(ByVal Value As Short)
			iImportFormat = Value
		End Set
	End Property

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

	Public Property Visma_Bank() As BabelFiles.Bank
		Get
			Visma_Bank = eVisma_Bank
		End Get
		Set(ByVal Value As BabelFiles.Bank)
			eVisma_Bank = Value
		End Set
	End Property

	Public Property ThisIsTBIO() As Boolean
		Get
			ThisIsTBIO = bThisIsTBIO
		End Get
		Set(ByVal Value As Boolean)
			bThisIsTBIO = Value
		End Set
	End Property

    ''' <summary>
    ''' Returns True at the first payment that qualifies and writes that payment's Index into
    ''' nReturnPaymentIndex. With no qualifying payment, including an empty collection, the result
    ''' is False and nReturnPaymentIndex keeps whatever the caller passed. The other ByRef arguments
    ''' are only read.
    ''' </summary>
    Public Function BatchContainsPaymentsAccordingToQualifiers(ByRef iFormat_IDQualifier As Short, ByRef bMultiFiles As Boolean, ByRef sClientNoQualifier As String,
       ByRef nReturnPaymentIndex As Double, ByRef bCheckIfAlreadyExported As Boolean, Optional ByRef sOwnRefQualifier As String = "") As Boolean
        Dim bBatchContainsPayments As Boolean = False
        Dim sOwnRef As String
        ' Enumerates through the public Payments property, so it scans whatever collection was
        ' last assigned there.
        For Each oPayment As Payment In Payments
            ' With bCheckIfAlreadyExported True, only payments whose Exported is False are
            ' considered. With it False, every payment is considered, exported or not.
            If (bCheckIfAlreadyExported And Not oPayment.Exported) Or Not bCheckIfAlreadyExported Then
                ' A payment qualifies at all only when its output file id equals
                ' iFormat_IDQualifier.
                If oPayment.VB_FilenameOut_ID = iFormat_IDQualifier Then
                    ' For single-file output the id match is enough. For multi-file output, the
                    ' client number and the own-reference suffix must also match.
                    If Not bMultiFiles Then
                        bBatchContainsPayments = True
                        nReturnPaymentIndex = oPayment.Index
                    Else
                        ' Because of Option Compare Text, this comparison and the suffix
                        ' comparison below ignore letter case.
                        If oPayment.VB_ClientNo = sClientNoQualifier Then
                            ' InStr returns a position, which is 0 when "&?" is absent. With
                            ' Option Strict Off, any nonzero position is taken as True.
                            If InStr(oPayment.REF_Own, "&?") Then
                                ' Keeps the text after the first "&?". Example: REF_Own "ABC&?XY"
                                ' has length 7 and the marker at position 4, so Right keeps 7 - 4
                                ' - 1 = 2 characters, which gives "XY".
                                sOwnRef = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                            Else
                                ' Without the marker the suffix is empty, so such a payment
                                ' matches only when sOwnRefQualifier is empty, which is also that
                                ' argument's default.
                                sOwnRef = ""
                            End If
                            ' The suffix must match exactly. A reference ending in the marker,
                            ' such as "ABC&?", gives Right(5 - 4 - 1 = 0) = "", so it also matches
                            ' an empty qualifier.
                            If sOwnRef = sOwnRefQualifier Then
                                bBatchContainsPayments = True
                                nReturnPaymentIndex = oPayment.Index
                            End If
                        End If
                    End If
                End If
                ' Leaving at the first hit means a later qualifying payment never overwrites
                ' nReturnPaymentIndex.
                If bBatchContainsPayments Then
                    Exit For
                End If
            End If
        Next oPayment
        BatchContainsPaymentsAccordingToQualifiers = bBatchContainsPayments
    End Function

    ''' <summary>
    ''' Gives the current Cargo to the payments collection, runs at most one reader chosen by
    ''' iImportFormat, and returns that reader's text.
    ''' </summary>
    Private Function ReadFile() As String
        Dim sReadText As String
        ' Done before the dispatch so the chosen reader finds the current cargo through the
        ' collection. oPayments must already be assigned, or this line throws a null-reference
        ' error.
        oPayments.Cargo = oCargo

        ' Stays empty when iImportFormat matches no Case, since the Select has no Case Else.
        sReadText = ""
        Select Case iImportFormat

            ' Codes 4 and 8 call the same reader. Several other groups below also share one, for
            ' instance 29 and 108, 16 and 904, 11 and 70, 9 and 58, and 40 and 50.
            Case 4
                sReadText = ReadTelepayFile()

            Case 2 'Autogiro
                sReadText = ReadAutogiroFile()

            Case 7
                sReadText = ReadAutogiroEngangs()

            ' Codes 33 and 71 use one reader and differ only in the argument passed: the empty
            ' string for 33 and "+" for 71.
            Case 33 'Telepay2, Avtalegiro without KID
                sReadText = ReadTelepay2File("")

            Case 71 'Avtalegiro with KID
                sReadText = ReadTelepay2File("+")

            Case 1
                sReadText = ReadOCRFile()

            Case 3 'Telepay DirectRemittant (ZenmeTro)
                sReadText = ReadDirremFile()

            Case 5
                sReadText = ReadCodaFile()

            Case 10
                sReadText = Readleverantorsbetalningar()

            Case 8       'TelePay (TBI)
                sReadText = ReadTelepayFile()

            Case 997
                'OneTime
                sReadText = ReadOneTimeFormat()

            Case 19
                sReadText = ReadZenmeTro_TBIW_Standard()
            Case 20
                sReadText = ReadDTAUS()
            Case 14
                sReadText = ReadMiderelUnitel()
            Case 21
                sReadText = ReadShipNet()
            Case 22
                sReadText = ReadCitiDirectUSFlatFile()
            Case 23
                sReadText = ReadDanskeBankTeleService()
            Case 24
                sReadText = ReadBACSforTBI()
            Case 25
                sReadText = ReadFirst_Union_ACH()
            Case 26
                sReadText = ReadZenmeTroNattsafe()
            Case 27
                sReadText = ReadSecuritasNattsafe()
            ' Listing both codes in one Case sends either of them to the same reader.
            Case 29, 108
                sReadText = ReadMT940()
            Case 128
                sReadText = ReadCorporate_Banking_Interbancario()
            ' Codes 65 and 73 share one reader as well, passing False for 65 and True for 73.
            Case 65
                sReadText = ReadMT940E_Valvoro(False)
            Case 73
                sReadText = ReadMT940E_Valvoro(True)
            Case 30, 34
                sReadText = ReadDanskeBankLokaleDanske()
            Case 31
                sReadText = ReadDnBTBUKIncoming()
            Case 53
                sReadText = ReadMiderel_Innbet_Ktoinf_utl()
            Case 11
                sReadText = ReadValvoro_DK_Domestic()
            Case 35  'LM Domestic Finland
                sReadText = ReadLM_Domestic_Finland()
            Case 36  'LUM International Finland
                sReadText = ReadLUM_International_Finland()
            Case 38  '01.11.2007 - Nye muligheter for BEC format
                sReadText = ReadBEC()
            Case 40  'Sydbank FIK71
                sReadText = ReadSydbank()
            Case 41  'SEK md2Divxx
                sReadText = ReadSEK2File()
            Case 9  'Erhvervsgiro
                sReadText = ReadErhvervsGiro()
            Case 42
                'ZenmeTro_TBWK
                sReadText = ReadDnBTBWK()
            Case 44
                sReadText = ReadMiderelDK_EDI()
            Case 45
                'Excel .XLS
                sReadText = ReadExcelXLS()
            Case 50
                'Sydbank Salary payments
                sReadText = ReadSydbank()
            Case 51 'AvPrickningFil
                sReadText = ReadAvprickning()
            Case 74 'BgMax (Bankgirot)
                sReadText = ReadBgMax()
            Case 16 'OCR Bankgirot
                sReadText = ReadOCR_Bankgirot()
            Case 904 'OCR Bankgirot
                sReadText = ReadOCR_Bankgirot()
            Case 72 'Autogiro Bankgirot
                sReadText = ReadAutogiro_Bankgirot()
            Case 56
                sReadText = ReadBOLSFile() 'BOLSFile implemented 31.08.2009
            Case 58 'Erhvervsgiro Plusbew
                sReadText = ReadErhvervsGiro()
            Case 59 'Periodiske betalninger FI
                sReadText = ReadPeriodiskaBetalningarFinland()
            Case 62 'Bank of America - UK
                sReadText = ReadBankOfAmerica_UK()
            Case 66
                sReadText = ReadPelnoVikMappingOut()
            ' Codes 67 and 907 share this reader. 1042 and 1172, and 129 and 1174, are grouped the
            ' same way further down.
            Case 67, 907
                sReadText = ReadOBSADEX_ExcelUtbetaling()
            Case 68
                'ZenmeTro Transfer
                sReadText = ReadDnBNOR_UK_TBI_Standard()
            Case 70
                sReadText = ReadValvoro_DK_Domestic()
            Case 77
                sReadText = ReadMT101()
            Case 78
                sReadText = ReadABNAmroBTL91()
            Case 79
                sReadText = ReadValvoro_Bankavstemming()
            Case 80
                sReadText = ReadABA_Australia()
            Case 81
                'Excel .XLS
                sReadText = ReadExcelXLS()
            Case 83 'Girodirekt
                sReadText = ReadGirodirekt_Plusgiro()
            Case 85 'ISABEL Concord
                sReadText = ReadISABEL_APS130_Foreign()
            Case 86 'SEBScreen Finland
                sReadText = ReadSEBScreen_Finland()
            Case 89
                sReadText = ReadBACSTel()
            Case 92 'SWIFT MT100
                sReadText = ReadMT100()
            Case 57 'NACHA - US
                sReadText = Read_Nacha_US()
            Case 117 'Swedbank Card Reconciliation
                sReadText = ReadSwedbank_CardReconciliation()
            Case 119 'Commerzbank incoming
                sReadText = ReadCommerzbank_CSV_Incoming()
            Case 125 'Standard Chartered Bank CSV_incoming
                sReadText = ReadSG_CSV_Incoming()
            Case 142 'RENLENEX Singapore Incoming CSV
                sReadText = ReadRENLENEX_SG_Giro_Return()
            Case 145 'KTL
                sReadText = ReadKTL()
            Case 146 'TITO
                sReadText = ReadTITO()
            Case 1002 'Mitavio Media Excel export
                sReadText = ReadMitavioMediaExcelFile()
            Case 1003 'Nortalix Excel export
                sReadText = ReadNortalixExcelFile()
            Case 1006 'ISS .SDV-file
                sReadText = ReadISS_SDVFile()
            Case 1008 'ISS lønnstrekk
                sReadText = ReadISS_LonnsTrekk()
            Case 1009 'SRI Access
                sReadText = ReadSRI_Access()
            Case 1011 'eCommerce Logistics
                sReadText = ReadeCommerce_Logistics()
            Case 1012 'CalteTia
                sReadText = ReadCaltetia()
            Case 1013 'WelteRix
                sReadText = ReadevreRia()
            Case 1016 'PelnoVik internal file
                sReadText = ReadVB_InternalFile()
            Case 1017 'Elkjøp
                sReadText = ReadVelveraFile()
            Case 1018 'Garrofen Autogiro
                sReadText = ReadGarrofenAutogiro()
            Case 1019 'ISS paleggstrekk
                sReadText = ReadISS_Paleggstrekk()
            Case 1020 '3M Reiseregning
                sReadText = Read3M_Reiseregning()
            Case 1023 'Navision S1 Reskontro
                sReadText = ReadNavision_NorvoVia_Reskontro()
            Case 1024 'BACS for Agresso
                sReadText = ReadBACS_for_Agresso()
            Case 1025 'CyraTor
                sReadText = ReadCyraTorExcelFile()
            Case 1026 'ZenmeTro NOR Stockholm
                sReadText = ReadZenmeTroStockholmExcelFile()
            Case 1028 'IxvaLio
                sReadText = ReadIxvaLio()
            Case 1029 'Tormefen Singapore Salary
                sReadText = ReadTormefenSingaporeSalary()

            ' Codes 39, 1033, 1046 and 1215 use ReadExcelFile. Codes 1074, 1212, 1217 and 1218 use
            ' ReadExcelInnbetalingFile.
            Case 39
                'Excel
                sReadText = ReadExcelFile()

            Case 1215
                'Excel
                sReadText = ReadExcelFile()

            Case 1074
                'Excel
                sReadText = ReadExcelInnbetalingFile()

            Case 1212
                'Excel
                sReadText = ReadExcelInnbetalingFile()

            Case 1217
                'Excel
                sReadText = ReadExcelInnbetalingFile()

            Case 1032 'PGS
                sReadText = ReadVALMELOR()
            Case 1033
                ' 11.04.2012
                sReadText = ReadExcelFile()
            Case 1034 'NCL file
                sReadText = ReadNCLFile()
            Case 1036 'RTV File
                sReadText = ReadRTVFile()
            Case 902 'RTV File report in xslx
                sReadText = ReadRTVFile2()
            Case 909 'RTVFile AltInn
                sReadText = ReadRTVFileAltInn()
            Case 1039 'Financial Elravia Scotland
                sReadText = ReadElravia_Scotland()
            Case 1048 'SAGE UK
                sReadText = ReadSage_UK_Bacs()
            Case 1041
                'Quatetro Norge
                sReadText = ReadQuatetro_Norge()

            Case 1042, 1172 'Lansalia Singapore
                sReadText = ReadLansaliaSingapore()

            Case 1093 'Teekaysingapore
                sReadText = ReadDorrorelSingapore()

            Case 1043 'Hexagon
                sReadText = ReadHexagon()
            Case 1044 'CydazoSG_Salary
                sReadText = ReadCydazoSG_Salary()
            Case 1045 'Velsavo
                sReadText = ReadVelsavo()
            Case 1046 'ImportExcel.XLS
                sReadText = ReadExcelFile()
            Case 1051 'Fentanor
                sReadText = ReadFentaNor()
            Case 1053 'Norsk kundeservice Abonnement
                sReadText = ReadNSA()
            Case 1054 'Velriza outgoing payments
                sReadText = ReadVelrizaOutgoing()
            Case 1057 'QuaneRia Bolsfile
                sReadText = ReadQUANERIA_BOLSFile()
            Case 1060 'SGClientReportingFile, QuaneRia, Norway
                sReadText = ReadSGClientReportingFile()
            Case 1067 'Zalnenia, factoring
                sReadText = ReadZalneniaFactoringCustomerFile()
            Case 1068 'Omustad Singapore Salary
                sReadText = ReadZalroMexSingaporeSalary()
            Case 1064 'QuaneRia, factoring
                sReadText = ReadQuaneRiaFactoring()
            Case 1070
                sReadText = ReadQuaneRiaCustomerFile()
            Case 1075
                'Talvira knif og sakser, factoring
                sReadText = ReadSG_0000778_TalviRaFactoringCustomerFile()
            Case 1103
                'Talvira testapp, application
                sReadText = ReadSG_0000778_TalviRaFactoringCustomerFile()
            Case 1076 'SkaarFactoring, factoring
                sReadText = Read_0000127_MelnoVexFactoring()
            Case 1077 '0000127_MelnoVexfromrubrikk, customer
                sReadText = Read_0000127_MelnoVexCustomer()
            ' Codes 1078 and 1122 reach the same reader through separate cases, as do 1032 and
            ' 1082, and 1075 and 1103.
            Case 1078  'DnBNORUS_ACH_Incoming, ZenmeTro NOR USA
                sReadText = Read_DnBNORUS_ACH_Incoming()
            Case 1122 'SalesAudit, DnBNORUS_ACH_Incoming, ZenmeTro NOR USA
                sReadText = Read_DnBNORUS_ACH_Incoming()
            Case 1080 'PelleVexFactoring Factoring
                sReadText = Read_0001327_PelleVexFactoring()
            Case 1082 'PGSSubsea
                sReadText = ReadVALMELOR()
            Case 1085 'Valrobex S2000 PayMul
                sReadText = ReadValrobex_S2000_PAYMULFile()
            Case 1058 'Velriza incoming
                sReadText = ReadVelrizaIncoming()
            Case 1089 'QuaneRia Saldoaq
                sReadText = ReadQuaneRia_SaldoAq()
            Case 1091 'QuaneRia FakturaHistorikk (Aq-fil)
                sReadText = ReadQuaneRia_FakturaHistorikkAq()
            Case 1095 '0004889_ValmevelCustomer - SG Finansfactoring
                sReadText = Read_0004889_ValmevelCustomer()
            Case 1096 '0004193_PeldeRoCustomer 
                sReadText = Read_0004193_PeldeRoCustomer()
            Case 1097 '0001471 Factoring SG Finans
                sReadText = Read_0001471_DalrorelFactoring()
            Case 1098 '0001471 Customer SG Finans
                sReadText = Read_0001471_DalrorelCustomer()
            Case 1099 '0001569 SG Zenvalia factoring
                sReadText = Read_SG_ZenvaLia_Factoring()
            Case 1107  'Renberex UK
                sReadText = Read_Renberex_UK()
            Case 1109
                'Excel .XLS
                sReadText = ReadCyroraExcelXLS()
            Case 69 'PayEx CSV-file, Paymentcard
                sReadText = ReadPayEx_CSV()
            Case 1110 'DnBNOR USA Penta 
                sReadText = ReadDnBNOR_US_Penta()
            Case 1113 'DnBNORSingaporeRECSingapore
                sReadText = ReadRECSingapore()
            Case 1114 'DnBNOR UK Sage report
                sReadText = Read_MelveNix_UK_Sage()
            Case 1117
                sReadText = ReadRalvadorWages()
            Case 1118 'VelreTec BACS-file from ABN AMRO
                sReadText = Read_VelreTec_BACS()
            Case 1120 ' Valrobex Utbytte
                sReadText = ReadValrobexUtbytte()
            Case 1123 'Lanvitix Salary FI
                sReadText = ReadLanvitix_Salary_FI()
            Case 1125 ' SOLROTIX Technology Canada salary
                sReadText = ReadSolrotixCanadaSalary()
            Case 1135 ' FenbeZa UK
                sReadText = ReadFenbeZa_UK()
            Case 1136
                'MT942_Odin
                sReadText = ReadMT942_Odin()

            Case 1137 'MelveNix UK BACS, MelveNix UK
                sReadText = Read_MelveNix_UK_BACS()

            Case 1138 'Zaldenia UK Ltd. BACS
                sReadText = Read_Zaldenia_UK_BACS()

            Case 1139 'PridelixOs
                sReadText = ReadGivertelefon()

            Case 1143 'Almevio UK
                sReadText = Read_Almevio_UK()

            Case 1153 'Alnetro, Kollektivnett 
                sReadText = ReadVingcardNettingFile()
            Case 1159 ' Spike UK
                sReadText = ReadSpike_UK()
            Case 1160  'Pelvenor_UK
                sReadText = ReadPelvenor_UK()
            Case 1161   'Faroe UK
                sReadText = ReadFaroe_UK()
            Case 1162   'Zenvadex
                sReadText = ReadZenvaDex()
            Case 1163 'OBVONEX UK
                sReadText = ReadObvoNex_UK()
            Case 129, 1174  ' 18. September 2017 - Zennolor Oil Incoming file
                sReadText = ReadZennolor_Oil()
            Case 82  'SAP PAYEXT PEXR2002
                sReadText = ReadSAP_PAYEXT_PEXR2002()
            Case 1129  '23.12.2018 - DnBNOR Connect Test
                sReadText = ReadDnBNOR_Connect_Test()
            Case 1131 'DnBNOR Gardavex Incoming Ralvinex Norge 
                sReadText = ReadGardavex_Ralvinex()
            Case 1134 'GC Galtarel UK
                sReadText = ReadGC_Galtarel_UK()
            Case 1140 '23.05.2019 - ZalraVio (Accounting Plus) UK Ltd
                sReadText = ReadZalraVio_UK()
            Case 1216 'Garnoto Migrering
                sReadText = ReadGarnoto_Migrering()
            Case 1144 ' 20.06.2019 - Teldafen UK
                sReadText = ReadTeldafen_UK()
            Case 1147 ' ACH-format
                sReadText = Read_DnBNORUS_ACH_820()
            Case 1801
                sReadText = ReadValrobexJDE_Basware()
            Case 1802
                sReadText = ReadValrobexJDE_FileNet()
            Case 1803
                sReadText = ReadValrobexJDE_HB01()
            Case 1806
                sReadText = ReadValrobexJDE_F2100_SE_DK()
            Case 1808
                sReadText = ReadValrobexJDE_CSV_S12()
            Case 1818
                sReadText = ReadValrobexJDE_HB01_H1()
            Case 1826
                sReadText = ReadValrobexJDE_FileNet_XLedger()
            Case 1828
                sReadText = ReadValrobexJDE_F2100_SE_DK_GL02b()
            Case 1836
                sReadText = ReadValrobexJDE_GL02b()
            Case 1829
                sReadText = ReadValrobexJDE_Aditro()
            Case 1831
                sReadText = ReadValrobexJDE_IDIT()
            Case 1832
                ' Read of CSV-format P2000
                sReadText = ReadValrobexJDE_P2000_XLedger()
            ' Codes 1833, 1834, 1835 and 1837 all read through ReadValrobexJDE_INPAS.
            Case 1833
                sReadText = ReadValrobexJDE_INPAS()

            Case 1834
                'JDE Pensjon
                sReadText = ReadValrobexJDE_INPAS()

            Case 1835
                'JDE Pensjon
                sReadText = ReadValrobexJDE_INPAS()

            Case 1837
                'JDE Pensjon
                sReadText = ReadValrobexJDE_INPAS()

            ' Codes 1838 and 1840 to 1845 use ReadValrobexJDE_GoudaFaktura, while 1839, 1846 and
            ' 1847 use ReadValrobexJDE_GoudaNets.
            Case 1838
                'New Format Gouda
                sReadText = ReadValrobexJDE_GoudaFaktura()

            Case 1839 'New fromat for Gouda, translate directly
                sReadText = ReadValrobexJDE_GoudaNets()

            Case 1840
                'New Format Gouda
                sReadText = ReadValrobexJDE_GoudaFaktura()
            Case 1841
                'New Format Gouda
                sReadText = ReadValrobexJDE_GoudaFaktura()
            Case 1842
                'New Format Gouda
                sReadText = ReadValrobexJDE_GoudaFaktura()
            Case 1843
                'New Format Gouda
                sReadText = ReadValrobexJDE_GoudaFaktura()
            Case 1844
                'New Format Gouda
                sReadText = ReadValrobexJDE_GoudaFaktura()
            Case 1845
                'New Format Gouda
                sReadText = ReadValrobexJDE_GoudaFaktura()

            Case 1846 'New fromat for Gouda, translate directly
                'Testfile delivered 20.04.2017, and tested that it actually works OK
                sReadText = ReadValrobexJDE_GoudaNets()

            Case 1847 'New fromat for Gouda, translate directly
                'Testfile delivered 20.04.2017, and tested that it actually works OK
                sReadText = ReadValrobexJDE_GoudaNets()

            Case 1848 'New fromat for Gouda from 01.12.2018, translate directly
                sReadText = ReadValrobexJDE_GoudaFIKC5()

            Case 1849 'New fromat for Gouda, translate directly
                sReadText = ReadValrobexJDE_GoudaOCRBBS()

            Case 84 ' 19.04.2020 - DTAZV
                sReadText = ReadDTAZV()
            Case 1148 'Velrera UK
                sReadText = ReadVelrera_UK()
            Case 1149 ' 07.08.2020 - Syronex AB CMS
                sReadText = ReadSyronex()
            Case 98
                'SEB Incoming SEB_CI_Incoming #98 CI (Customer Invoice)
                sReadText = ReadSEB_CI_Incoming()
            Case 100
                sReadText = ReadDanskeBankCollection()
            Case 102 ' Implemented 27.12.2018
                sReadText = ReadAvtalegiroFile()
            Case 103
                sReadText = ReadSEBScreen_UK()
            Case 104 'Miderel SE Plusgiro fakturabetalingsservice
                sReadText = ReadMiderel_SE_Plusgiro_FakturabetalningService()
            Case 105 'Implemented 27.07.2021
                sReadText = ReadTotal_IN()
            Case 107 'Implemented 07.09.2021
                sReadText = ReadSEB_Sisu()
            Case 155
                sReadText = ReadSwedbank_SUS()
            Case 1165 'Almevio UK 2
                sReadText = ReadElavonFile()
            Case 1166 ' New format 21.12.2021
                sReadText = ReadCalvoRa_UK()
            Case 1156 'Dorbevio incoming salary
                sReadText = ReadDorbevio_Salary_UK()
            Case 1158 'TGS UK
                sReadText = ReadTGS_UK()
            Case 1164 'SageReport
                sReadText = Read_SageReport()
            Case 1167 'DaldeTra UK, Bank payment report "Bank Statement"
                sReadText = ReadDaldeTra_UK()
            Case 1171 'Pelvenor_Scotland
                sReadText = ReadPelvenor_Scotland()
            Case 1177
                sReadText = ReadValrobex_Kontovask()
            Case 1173 ' Obvonex UK Sage Evriren UK
                sReadText = ReadObvoNex_Evriren()
            Case 111
                'SEB 1st Pay
                sReadText = ReadCorporateFilePayments()
            Case 1181
                'Velrera.dk
                sReadText = ReadVelreraBACS()
            Case 116
                'Excel .XLS
                sReadText = ReadExcelXLS()
            Case 127
                sReadText = ReadZENMETROSingapore_Standard()
            Case 1187
                'DOF Supplier file
                sReadText = ReadDOF_Supplier()
            Case 1188
                'DOF salarytransactions
                sReadText = ReadDOF_Salary()
            Case 136 'Vipps
                sReadText = ReadVippsXLS()
            Case 154 ' Bambora
                sReadText = ReadBambora_CSV()
            Case 138 ' 27.04.2022
                sReadText = ReadExcel_IncomingXLS()
            Case 137
                sReadText = ReadEvdarel_Incoming()
            Case 140
                sReadText = ReadEvdarel_Gebyr()
            Case 1192 'Elavon Whitelist
                sReadText = ReadElavon_2017()
            Case 1193
                sReadText = ReadFlyWire_Incoming()
            Case 1194 'Lanrovik UK
                sReadText = ReadLanroVik_BACS()
            Case 1196 ' Eget filoppsett EvriTor 15.09.2022
                sReadText = ReadPayPal_EvriTor()
            Case 1199 ' Garlavia Ltd UK, BACS Statement.csv 
                sReadText = ReadGarlavia_BACS()
            Case 1200 '09.11.2022 - Microsoft Excel - invoice reconciliation (1200)
                sReadText = ReadConfide_Excel()
            Case 1201 ' Quatavia AS
                sReadText = ReadQuatavia()
            Case 1203 ' Belbefen Commercial Services Ltd.
                sReadText = ReadBelbefen_BACS()
            Case 1204 ' Vipps.no Nets and BN version
                sReadText = ReadVipps_Nets()
            Case 1209 'Trident Salary
                sReadText = ReadTrident_Salary()
            Case 1218 'Excel
                sReadText = ReadExcelInnbetalingFile()
        End Select

        ReadFile = sReadText

    End Function

    ''' <summary>
    ''' The dispatcher above names these readers, but the program holds no reader of their
    ''' formats at this level: reading one raises 35026, as a format without a reader does.
    ''' </summary>
    Private Function ReadTGS_UK() As String
        ' The message is filled with GetEnumFileType of the current import code and with
        ' oCargo.FilenameIn, so the cargo must be set. Because Err.Raise throws, none of these
        ' functions ever returns a value to ReadFile.
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadDOF_Supplier() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadDOF_Salary() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadLanroVik_BACS() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadISS_Paleggstrekk() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function Read3M_Reiseregning() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadFentaNor() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function Read_SG_ZenvaLia_Factoring() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
    Private Function ReadFaroe_UK() As String
        Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
    End Function
End Class
