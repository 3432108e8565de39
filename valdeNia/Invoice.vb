' Holds one invoice-level record of an imported payment file (amounts, references, matching flags,
' dimensions and free texts) and exposes each value as a property. Import stores the current text
' line in sImportLineBuffer, and ReadFile picks a reader from ImportFormat. The BETFOR record
' reader fills fields from fixed positions and returns the next line from the shared TextStream,
' which Import then releases. The other Import* methods take an XML node, clear the stream and
' delegate to their reader. objFile, Cargo and ImportFormat must be set before Import runs,
' because the reader pulls from the stream and reports rejects and errors through Cargo. Option
' Compare Text makes every string comparison here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<ProgId("Invoice_NET.Invoice")>
Partial Public Class Invoice

#Region "Local variables"

	''' <summary>
	''' Stream from which the text-line reader pulls the next record. Import sets it to Nothing
	''' after each call, and so does every XML import, so objFile must be set again before each
	''' Import.
	''' </summary>
	Private oFile As Scripting.TextStream
	Private oXLWSheet As Microsoft.Office.Interop.Excel.Worksheet
	Private oProfile As valdeNia.Profile
	Private oCargo As valdeNia.Cargo
	Private oMapping As valdeNia.Mapping
	Private oErrorObjects As valdeNia.ErrorObjects
	Private nIndex As Double
	Private sStatusCode As String
	Private sVisma_StatusCode As String
	''' <summary>
	''' Set through Cancel or by a BETFOR22 record marked "S". Once True it stays True on this
	''' instance and lets a later BETFOR99 record end reading without an import error.
	''' </summary>
	Private bCancel As Boolean
	Private bExported As Boolean
	''' <summary>
	''' Readers write this field directly instead of using MON_InvoiceAmount, so they raise
	''' bAmountSetInvoice themselves.
	''' </summary>
	Private nMON_InvoiceAmount As Double
	Private nMON_AccountAmount As Double
	Private nMON_TransferredAmount As Double
	Private nMON_LocalAmount As Double
	Private nMON_DiscountAmount As Double
	''' <summary>
	''' These flags turn True when an amount is assigned, even an assigned zero, so the flag, not
	''' the value, shows whether the amount was given.
	''' </summary>
	Private bAmountSetTransferred As Boolean
	Private bAmountSetInvoice As Boolean
	Private sREF_Bank As String
	Private sREF_Own As String
	Private sInvoice_ID As String
	Private sInvoiceNo As String
	Private sCustomerNo As String
	Private sUnique_Id As String
	Private sInvoiceDate As String
	Private sSTATEBANK_Text As String
	Private sSTATEBANK_Code As String
	Private sSTATEBANK_DATE As String
	Private sExtra1 As String
	''' <summary>
	''' Chooses the reader in ReadFile; it is compared both with FileType members and with bare
	''' numbers.
	''' </summary>
	Private iImportFormat As Short
	Private bMATCH_Final As Boolean
	Private bMATCH_Original As Boolean
	Private bMATCH_Matched As Boolean
	Private eMATCH_Type As BabelFiles.MatchType
	Private sMATCH_ID As String
	Private bMATCH_PartlyPaid As Boolean
	Private sMATCH_ClientNo As String
	Private sMATCH_VATCode As String
	' XNET 05.07.2011 - For use in Cargo.MatchUsingXXXX;
	Private sCargoFTX As String
	Private sMyField As String
	Private sMATCH_ERPName As String
	Private eQualifier As BabelFiles.InvoiceQualifier
	Private eTypeOfStructuredInfo As BabelFiles.TypeOfStructuredInfo
	''' <summary>
	''' The current raw record. On entry it is the line passed to Import; on exit it is the next
	''' line read, or the same line when the reader did not consume it.
	''' </summary>
	Private sImportLineBuffer As String
	''' <summary>
	''' The BETFOR reader appends one Freetext to this collection for each non-blank text field of a
	''' record.
	''' </summary>
	Private oFreetexts As Freetexts
	Private bToSpecialReport As Boolean
	''' <summary>
	''' One As clause covers both names, so sSupplierNo and sVisma_FrmNo are both String.
	''' </summary>
	Private sSupplierNo, sVisma_FrmNo As String
	Private nMON_CurrencyAmount As Double
	Private sMON_Currency As String
	''' <summary>
	''' All ten are String, because the single As clause applies to every name; each is only stored
	''' and returned by its own Dim property.
	''' </summary>
	Private sDim1, sDim2, sDim3, sDim4, sDim5, sDim6, sDim7, sDim8, sDim9, sDim10 As String
	' MyField2 and 3 added 04.10.2018
	Private sMyField2 As String
	Private sMyField3 As String

	Private bBackPayment As Boolean
	Private sBackPaymentAccount As String

#End Region

	Public ReadOnly Property Freetexts() As valdeNia.Freetexts
		Get
			Freetexts = oFreetexts
		End Get
	End Property


	Public Property Index() As Double
		Get
			Index = nIndex
		End Get
		Set(ByVal Value As Double)
			nIndex = Value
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
	Public Property Visma_StatusCode() As String
		Get
			Visma_StatusCode = sVisma_StatusCode
		End Get
		Set(ByVal Value As String)
			sVisma_StatusCode = Value
		End Set
	End Property
	Public Property Cancel() As Boolean
		Get
			Cancel = bCancel
		End Get
		Set(ByVal Value As Boolean)
			bCancel = Value
		End Set
	End Property
	Public Property Exported() As Boolean
		Get
			Exported = bExported
		End Get
		Set(ByVal Value As Boolean)
			bExported = Value
		End Set
	End Property
	Public Property Extra1() As String
		Get
			Extra1 = sExtra1
		End Get
		Set(ByVal Value As String)
			sExtra1 = Value
		End Set
	End Property
	''' <summary>
	''' Typed Object, so callers can pass any value. A numeric Value goes through Str and back
	''' through Val. Str always writes "." as the decimal separator, which is what Val reads, so
	''' 12.5 becomes " 12.5" and then 12.5 whatever the locale. When EmptyString judges the Str text
	''' empty, the amount becomes 0. The getter returns a boxed Double.
	''' </summary>
	Public Property MON_DiscountAmount() As Object
		Get
			MON_DiscountAmount = nMON_DiscountAmount
		End Get
		Set(ByVal Value As Object)
			If EmptyString(Str(Value)) Then
				nMON_DiscountAmount = 0
			Else
				nMON_DiscountAmount = Val(Str(Value))
			End If
		End Set
	End Property
	''' <summary>
	''' Assigning through this property also sets bAmountSetInvoice, even for 0.
	''' </summary>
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
	''' Uses the same Str-then-Val conversion as MON_DiscountAmount, but unlike MON_InvoiceAmount no
	''' flag records that it was set.
	''' </summary>
	Public Property MON_CurrencyAmount() As Object
		Get
			MON_CurrencyAmount = nMON_CurrencyAmount
		End Get
		Set(ByVal Value As Object)
			If EmptyString(Str(Value)) Then
				nMON_CurrencyAmount = 0
			Else
				nMON_CurrencyAmount = Val(Str(Value))
			End If
		End Set
	End Property
	''' <summary>
	''' The only member in this file that can set the transferred flag back to False, since the
	''' MON_TransferredAmount setter only ever sets it to True.
	''' </summary>
	Public Property AmountSetTransferred() As Boolean
		Get
			AmountSetTransferred = bAmountSetTransferred
		End Get
		Set(ByVal Value As Boolean)
			bAmountSetTransferred = Value
		End Set
	End Property
	''' <summary>
	''' Has no setter. In this file it turns True through MON_InvoiceAmount or a reader and is never
	''' set back to False.
	''' </summary>
	Friend ReadOnly Property AmountSetInvoice() As Boolean
		Get
			AmountSetInvoice = bAmountSetInvoice
		End Get
	End Property
	''' <summary>
	''' Assigning here sets bAmountSetTransferred as well, including when Value is 0.
	''' </summary>
	Public Property MON_TransferredAmount() As Double
		Get
			MON_TransferredAmount = nMON_TransferredAmount
		End Get
		Set(ByVal Value As Double)
			nMON_TransferredAmount = Value
			bAmountSetTransferred = True
		End Set
	End Property
	Public Property MON_AccountAmount() As Double
		Get
			MON_AccountAmount = nMON_AccountAmount
		End Get
		Set(ByVal Value As Double)
			nMON_AccountAmount = Value
		End Set
	End Property
	Public Property MON_LocalAmount() As Double
		Get
			MON_LocalAmount = nMON_LocalAmount
		End Get
		Set(ByVal Value As Double)
			nMON_LocalAmount = Value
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
	Public Property Invoice_ID() As String
		Get
			Invoice_ID = sInvoice_ID
		End Get
		Set(ByVal Value As String)
			sInvoice_ID = Value
		End Set
	End Property
	Public Property InvoiceNo() As String
		Get
			InvoiceNo = sInvoiceNo
		End Get
		Set(ByVal Value As String)
			sInvoiceNo = Value
		End Set
	End Property
	Public Property CustomerNo() As String
		Get
			CustomerNo = sCustomerNo
		End Get
		Set(ByVal Value As String)
			sCustomerNo = Value
		End Set
	End Property
	Public Property SupplierNo() As String
		Get
			SupplierNo = sSupplierNo
		End Get
		Set(ByVal Value As String)
			sSupplierNo = Value
		End Set
	End Property
	Public Property Unique_Id() As String
		Get
			Unique_Id = sUnique_Id
		End Get
		Set(ByVal Value As String)
			sUnique_Id = Value
		End Set
	End Property
	Public Property InvoiceDate() As String
		Get
			InvoiceDate = sInvoiceDate
		End Get
		Set(ByVal Value As String)
			sInvoiceDate = Value
		End Set
	End Property
	Public Property STATEBANK_Code() As String
		Get
			STATEBANK_Code = sSTATEBANK_Code
		End Get
		Set(ByVal Value As String)
			sSTATEBANK_Code = Value
		End Set
	End Property
	Public Property STATEBANK_Text() As String
		Get
			STATEBANK_Text = sSTATEBANK_Text
		End Get
		Set(ByVal Value As String)
			sSTATEBANK_Text = Value
		End Set
	End Property
	Public Property STATEBANK_DATE() As String
		Get
			STATEBANK_DATE = sSTATEBANK_DATE
		End Get
		Set(ByVal Value As String)
			sSTATEBANK_DATE = Value
		End Set
	End Property
	Public Property ImportFormat() As Short
		Get
			ImportFormat = iImportFormat
		End Get
		Set(ByVal Value As Short)
			iImportFormat = Value
		End Set
	End Property
	Public Property MATCH_Original() As Boolean
		Get
			MATCH_Original = bMATCH_Original
		End Get
		Set(ByVal Value As Boolean)
			bMATCH_Original = Value
		End Set
	End Property
	Public Property MATCH_Final() As Boolean
		Get
			MATCH_Final = bMATCH_Final
		End Get
		Set(ByVal Value As Boolean)
			bMATCH_Final = Value
		End Set
	End Property
	Public Property MATCH_Matched() As Boolean
		Get
			MATCH_Matched = bMATCH_Matched
		End Get
		Set(ByVal Value As Boolean)
			bMATCH_Matched = Value
		End Set
	End Property

	Public Property MATCH_PartlyPaid() As Boolean
		Get
			MATCH_PartlyPaid = bMATCH_PartlyPaid
		End Get
		Set(ByVal Value As Boolean)
			bMATCH_PartlyPaid = Value
		End Set
	End Property


	Public Property MATCH_MatchType() As BabelFiles.MatchType
		Get
			MATCH_MatchType = eMATCH_Type
		End Get
		Set(ByVal Value As BabelFiles.MatchType)
			eMATCH_Type = Value
		End Set
	End Property
	Public Property TypeOfStructuredInfo() As BabelFiles.TypeOfStructuredInfo
		Get
			TypeOfStructuredInfo = eTypeOfStructuredInfo
		End Get
		Set(ByVal Value As BabelFiles.TypeOfStructuredInfo)
			eTypeOfStructuredInfo = Value
		End Set
	End Property

	Public Property MATCH_ID() As String
		Get
			MATCH_ID = sMATCH_ID
		End Get
		Set(ByVal Value As String)
			sMATCH_ID = Value
		End Set
	End Property
	Public Property MATCH_ClientNo() As String
		Get
			MATCH_ClientNo = sMATCH_ClientNo
		End Get
		Set(ByVal Value As String)
			sMATCH_ClientNo = Value
		End Set
	End Property
	Public Property MATCH_VATCode() As String
		Get
			MATCH_VATCode = sMATCH_VATCode
		End Get
		Set(ByVal Value As String)
			sMATCH_VATCode = Value
		End Set
	End Property
	' XNET 05.07.2011 - For use in Cargo.MatchUsingXXXX;
	Friend WriteOnly Property CargoFTX() As String
		Set(ByVal Value As String)
			sCargoFTX = Value
		End Set
	End Property

	Public Property MyField() As String
		Get
			MyField = sMyField
		End Get
		Set(ByVal Value As String)
			sMyField = Value
		End Set
	End Property


	Public Property MATCH_ERPName() As String
		Get
			MATCH_ERPName = sMATCH_ERPName
		End Get
		Set(ByVal Value As String)
			sMATCH_ERPName = Value
		End Set
	End Property

	Public Property Qualifier() As BabelFiles.InvoiceQualifier
		Get
			Qualifier = eQualifier
		End Get
		Set(ByVal Value As BabelFiles.InvoiceQualifier)
			eQualifier = Value
		End Set
	End Property

	''' <summary>
	''' A Value that IsReference rejects raises 10001 with its LRS text before the assignment, so
	''' the previously held stream stays in place.
	''' </summary>
	Friend WriteOnly Property objFile() As Scripting.TextStream
		Set(ByVal Value As Scripting.TextStream)
			' Cannot set this property to Nothing
			If Not IsReference(Value) Then
				Err.Raise(10001, , LRS(10001))
			End If
			oFile = Value
		End Set
	End Property

	''' <summary>
	''' Uses the same 10001 guard as objFile and stores the sheet in oXLWSheet.
	''' </summary>
	Friend WriteOnly Property objXLSheet() As Microsoft.Office.Interop.Excel.Worksheet
		Set(ByVal Value As Microsoft.Office.Interop.Excel.Worksheet)
			' Cannot set this property to Nothing
			If Not IsReference(Value) Then
				Err.Raise(10001, , LRS(10001))
			End If
			oXLWSheet = Value
		End Set
	End Property

	''' <summary>
	''' Unlike objFile, a rejected Value here goes to RaiseInvalidObject instead of a numbered
	''' Err.Raise; Cargo, ErrorObjects and Mapping use the same check.
	''' </summary>
	Public Property VB_Profile() As Profile
		Get
			VB_Profile = oProfile
		End Get
		Set(ByVal Value As Profile)
			' Cannot set this property to Nothing
			If Not IsReference(Value) Then
				RaiseInvalidObject()
			End If
			oProfile = Value
		End Set
	End Property

	''' <summary>
	''' The BETFOR reader reads FilenameIn and Special from Cargo and sets its RejectsExists, so
	''' Cargo must be assigned before Import.
	''' </summary>
	Friend Property Cargo() As Cargo
		Get
			Cargo = oCargo
		End Get
		Set(ByVal Value As Cargo)
			' Cannot set this property to Nothing
			If Not IsReference(Value) Then
				RaiseInvalidObject()
			End If
			oCargo = Value
		End Set
	End Property

	Public Property ErrorObjects() As ErrorObjects
		Get
			ErrorObjects = oErrorObjects
		End Get
		Set(ByVal Value As ErrorObjects)
			' Cannot set this property to Nothing
			If Not IsReference(Value) Then
				RaiseInvalidObject()
			End If
			oErrorObjects = Value
		End Set
	End Property

	Friend WriteOnly Property Mapping() As Mapping
		Set(ByVal Value As Mapping)
			' Cannot set this property to Nothing
			If Not IsReference(Value) Then
				RaiseInvalidObject()
			End If
			oMapping = Value
		End Set
	End Property
	Public Property ToSpecialReport() As Boolean
		Get
			ToSpecialReport = bToSpecialReport
		End Get
		Set(ByVal Value As Boolean)
			bToSpecialReport = Value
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
	Public Property MON_Currency() As String
		Get
			MON_Currency = sMON_Currency
		End Get
		Set(ByVal Value As String)
			sMON_Currency = Value
		End Set
	End Property
	Public Property Dim1() As String
		Get
			Dim1 = sDim1
		End Get
		Set(ByVal Value As String)
			sDim1 = Value
		End Set
	End Property
	Public Property Dim2() As String
		Get
			Dim2 = sDim2
		End Get
		Set(ByVal Value As String)
			sDim2 = Value
		End Set
	End Property
	Public Property Dim3() As String
		Get
			Dim3 = sDim3
		End Get
		Set(ByVal Value As String)
			sDim3 = Value
		End Set
	End Property
	Public Property Dim4() As String
		Get
			Dim4 = sDim4
		End Get
		Set(ByVal Value As String)
			sDim4 = Value
		End Set
	End Property
	Public Property Dim5() As String
		Get
			Dim5 = sDim5
		End Get
		Set(ByVal Value As String)
			sDim5 = Value
		End Set
	End Property
	Public Property Dim6() As String
		Get
			Dim6 = sDim6
		End Get
		Set(ByVal Value As String)
			sDim6 = Value
		End Set
	End Property
	Public Property Dim7() As String
		Get
			Dim7 = sDim7
		End Get
		Set(ByVal Value As String)
			sDim7 = Value
		End Set
	End Property
	Public Property Dim8() As String
		Get
			Dim8 = sDim8
		End Get
		Set(ByVal Value As String)
			sDim8 = Value
		End Set
	End Property
	Public Property Dim9() As String
		Get
			Dim9 = sDim9
		End Get
		Set(ByVal Value As String)
			sDim9 = Value
		End Set
	End Property
	Public Property Dim10() As String
		Get
			Dim10 = sDim10
		End Get
		Set(ByVal Value As String)
			sDim10 = Value
		End Set
	End Property

	Public Property MyField2() As String
		Get
			MyField2 = sMyField2
		End Get
		Set(ByVal Value As String)
			sMyField2 = Value
		End Set
	End Property
	Public Property MyField3() As String
		Get
			MyField3 = sMyField3
		End Get
		Set(ByVal Value As String)
			sMyField3 = Value
		End Set
	End Property


	Public Property BackPayment() As Boolean
		Get
			BackPayment = bBackPayment
		End Get
		Set(ByVal Value As Boolean)
			bBackPayment = Value
		End Set
	End Property

	Public Property BackPaymentAccount() As String
		Get
			BackPaymentAccount = sBackPaymentAccount
		End Get
		Set(ByVal Value As String)
			sBackPaymentAccount = Value
		End Set
	End Property

	''' <summary>
	''' sData is converted to String on assignment under Option Strict Off. oFile is cleared only
	''' after ReadFile, because the reader pulls the next record from it. The returned string is
	''' that next record, or the passed line itself when the reader left it unconsumed.
	''' </summary>
	Friend Function Import(ByRef sData As Object) As String
		Dim sReturnString As String = ""

		sImportLineBuffer = sData
		sReturnString = ReadFile()

		oFile = Nothing

		Return sReturnString

	End Function
	''' <summary>
	''' Each XML-based import clears oFile first, since these readers work from the node and not the
	''' text stream, and returns the reader's Boolean unchanged.
	''' </summary>
	Friend Function ImportEDI(ByRef oPRC As MSXML2.IXMLDOMNode, ByRef oEDIMapping As MSXML2.IXMLDOMElement, ByRef sTypeOfPayment As String) As Boolean
		Dim bReturnValue As Boolean = False

		oFile = Nothing

		Return ReadEDIFile(oPRC, oEDIMapping, sTypeOfPayment)

	End Function
	''' <summary>
	''' Same pattern as ImportEDI, but takes a System.Xml node instead of an MSXML2 node.
	''' </summary>
	Friend Function ImportINS2000(ByRef nodPaymentDetails As System.Xml.XmlNode) As Boolean
		Dim bReturnValue As Boolean = False

		oFile = Nothing

		Return ReadINS2000(nodPaymentDetails)

	End Function
	Friend Function ImportBambora_XML(ByRef nodPaymentDetails As System.Xml.XmlNode) As Boolean
		Dim bReturnValue As Boolean = False

		oFile = Nothing

		Return ReadBambora_XML(nodPaymentDetails)

	End Function
	''' <summary>
	''' Takes its node ByVal, unlike the ByRef imports above, so the reader cannot replace the
	''' caller's reference.
	''' </summary>
	Friend Function ImporteGlobal(ByVal nodPaymentDetails As MSXML2.IXMLDOMNode) As Boolean
		Dim bReturnValue As Boolean = False

		oFile = Nothing

		Return ReadeGlobal(nodPaymentDetails)

	End Function
	Friend Function ImportTellerXML(ByRef nodTrans_Detail As MSXML2.IXMLDOMNode) As Boolean
		Dim bReturnValue As Boolean = False

		oFile = Nothing

		Return ReadTellerXML(nodTrans_Detail)

	End Function
	Friend Function ImportTellerXMLNew(ByRef nodTransaction As MSXML2.IXMLDOMNode) As Boolean
		Dim bReturnValue As Boolean = False

		oFile = Nothing

		Return ReadTellerXMLNew(nodTransaction)

	End Function
	Friend Function ImportTellerXMLNew_2015(ByVal nodTransaction As MSXML2.IXMLDOMNode) As Boolean
		Dim bReturnValue As Boolean = False

		oFile = Nothing

		Return ReadTellerXMLNew_2015(nodTransaction)

	End Function
	Friend Function ImportTellerCardXML(ByVal nodTransaction As System.Xml.XmlNode) As Boolean
		Dim bReturnValue As Boolean = False

		oFile = Nothing

		Return ReadTellerCardXML(nodTransaction)

	End Function
	Friend Function ImportCyveNia_XML_Nets(ByVal nodTransaction As System.Xml.XmlNode) As Boolean
		Dim bReturnValue As Boolean = False

		oFile = Nothing

		Return ReadCyveNia_XML_Nets(nodTransaction)

	End Function
	Friend Function ImportVippsXML(ByVal nodTransaction As System.Xml.XmlNode) As Boolean
		Dim bReturnValue As Boolean = False

		oFile = Nothing

		Return ReadVippsXML(nodTransaction)

	End Function

	''' <summary>
	''' Several FileType values share one reader; for example, BgMax and its three other variants
	''' all go to ReadBgMax. Select Case runs only the first matching case, so a later case with an
	''' equal value is never reached.
	''' </summary>
	Private Function ReadFile() As String
		Dim sReturnString As String = ""

		Select Case iImportFormat

			Case BabelFiles.FileType.Telepay
				sReturnString = ReadTelepayFile()

			Case BabelFiles.FileType.Telepay2
				' Telepay2 and Telepay2_Div invoice records (BETFOR21-23) are read by the Telepay
				' reader; the Div variant differs only at the payment level.
				Dim s As String = ""
				sReturnString = ReadTelepayFile()

			Case BabelFiles.FileType.Telepay2_Div
				Dim s As String = "+"
				sReturnString = ReadTelepayFile()

			' An empty case runs no reader and returns "" because sReturnString starts empty, so
			' the stream is not advanced.
			Case BabelFiles.FileType.Telepay_DnBNOR_Valroza
				' NOT IN USE, 25.03.2011

			Case BabelFiles.FileType.Telepay_DnBNOR_YtelserT04
				' NOT IN USE

			Case BabelFiles.FileType.Dirrem
				sReturnString = ReadDirremFile()

			Case BabelFiles.FileType.Coda
				sReturnString = ReadCodaFile()

			Case BabelFiles.FileType.Telepay_WinScp_DnBNOR_Valroza
				sReturnString = ReadTelepayFile()

			Case BabelFiles.FileType.OneTimeFormat
				sReturnString = ReadOneTimeFormat()

			Case BabelFiles.FileType.ZenmeTro_TBIW_Standard
				sReturnString = ReadZenmeTro_TBIW_Standard()

			Case BabelFiles.FileType.ZenmeTroAvtaleGiro
				sReturnString = ReadDTAUS()

			Case BabelFiles.FileType.MiderelUnitel
				sReturnString = ReadMiderelUnitel()

			Case BabelFiles.FileType.ShipNet
				sReturnString = ReadShipNet()

			Case BabelFiles.FileType.Garnoto_Migrering
				sReturnString = ReadGarnoto_Migrering()

			Case BabelFiles.FileType.CitiDirectUSCCD, BabelFiles.FileType.CitiDirectUSCTX
				sReturnString = ReadCitiDirectUSFlatFile()

			Case BabelFiles.FileType.First_Union_ACH
				sReturnString = ReadFirst_Union_ACH()

			Case BabelFiles.FileType.ZenmeTroNattsafe
				sReturnString = ReadZenmeTroNattsafe()

			Case BabelFiles.FileType.SecuritasNattsafe
				sReturnString = ReadSecuritasNattsafe()

			Case BabelFiles.FileType.Miderel_Innbet_Ktoinf_utl
				sReturnString = ReadMiderel_Innbet_Ktoinf_utl()

			Case BabelFiles.FileType.Valvoro_DK_Incoming
				sReturnString = ReadValvoro_DK_Domestic()

			Case BabelFiles.FileType.LM_Domestic_Finland
				sReturnString = ReadLM_Domestic_Finland()

			Case BabelFiles.FileType.LUM_International_Finland
				sReturnString = ReadLUM_International_Finland()

			Case BabelFiles.FileType.Excel
				sReturnString = ReadExcelFile()

			Case BabelFiles.FileType.Excel_TabSeparated_Innbetalinger, BabelFiles.FileType.Excel_CoDelivery_DnBNOR
				sReturnString = ReadExcelInnbetalingFile()

			Case BabelFiles.FileType.ErhvervsGiro_Udbetaling
				sReturnString = ReadErhvervsGiro()

			Case BabelFiles.FileType.MiderelDK_EDI
				sReturnString = ReadMiderelDK_EDI()

			Case BabelFiles.FileType.DIIF_Excel_xls
				sReturnString = ReadExcelXLS()

			Case BabelFiles.FileType.Avprickning
				sReturnString = ReadAvprickning()

			Case BabelFiles.FileType.BgMax, BabelFiles.FileType.BgMax_Avvist, BabelFiles.FileType.BgMax_KID_Avvist, BabelFiles.FileType.BgMax_Feil_i_Mapping
				sReturnString = ReadBgMax()

			Case BabelFiles.FileType.OCR_Bankgirot, BabelFiles.FileType.OCR_Bankgirot_Avvist
				sReturnString = ReadOCR_Bankgirot()

			' Numeric cases compare the Short value directly and need no FileType member.
			Case 58
				sReturnString = ReadErhvervsGiro()

			Case BabelFiles.FileType.Periodiska_Betalningar
				sReturnString = ReadPeriodiskaBetalningarFinland()

				'XNET - 16.11.2013 - Added the last to get same dataformatformat as other incoming electronic payments
			Case BabelFiles.FileType.Klink_Excelutbetaling, BabelFiles.FileType.Klink_Excelutbetaling_Mulitpayments_XLSX, BabelFiles.FileType.MELVENIX_Klink_Excel_utbetlaling
				sReturnString = ReadOBSADEX_ExcelUtbetaling()

			Case BabelFiles.FileType.ZenmeTro_TBI_UK
				sReturnString = ReadDnBNOR_UK_TBI_Standard()

			Case BabelFiles.FileType.Valvoro_ChartOfAccount_DK
				sReturnString = ReadValvoro_DK_Domestic()

			Case BabelFiles.FileType.ABNAmro_BTL91
				sReturnString = ReadABNAmroBTL91()

			Case BabelFiles.FileType.Girodirekt_Plusgiro
				sReturnString = ReadGirodirekt_Plusgiro()

				'SEB Cash Impact - MT940

			Case BabelFiles.FileType.SEB_BS3
				sReturnString = ReadSEB_CI_Incoming()

			Case BabelFiles.FileType.DanskeBankCollection
				sReturnString = ReadDanskeBankCollection()

			' "Case Is = X" behaves exactly like "Case X".
			Case Is = BabelFiles.FileType.TOTAL_ReceivablesDetail
				sReturnString = ReadTotal_IN()

			Case Is = BabelFiles.FileType.Swedbank_CardReconciliation
				sReturnString = ReadSwedbank_CardReconciliation()

			Case Is = 1002
				sReturnString = ReadMitavioMediaExcelFile()

			Case 1006
				sReturnString = ReadISS_SDVFile()

			Case 1008
				sReturnString = ReadISS_LonnsTrekk()

			Case 1009
				sReturnString = ReadSRI_Access()

			Case 1012
				sReturnString = ReadCaltetia()
				' Format 1013 moved to Logic 10.11.2015
			Case 1013
				sReturnString = ReadWelteRix()

			Case 1017
				sReturnString = ReadVelveraFile()

			Case 30, 34 'Denne leser Const/Betalingsretur/Charge back
				sReturnString = ReadDanskeBankLokaleDanske()

			Case 31 ' DnBTBUKIncoming
				sReturnString = ReadDnBTBUKIncoming()

			Case 1025 ' Excel export
				sReturnString = ReadCyraTorExcelFile()

			Case 1026 ' Stockholmfil innbetalinger
				sReturnString = ReadZenmeTroStockholmExcelFile()

			Case 1028
				sReturnString = ReadIxvaLioFile()

			Case Is = BabelFiles.FileType.ISS_Palkka
				sReturnString = ReadVALMELOR()

			Case 40 ' Sydbank, Denmark
				sReturnString = ReadSydbank()

			Case 1033
				sReturnString = ReadExcelFile()

			Case 1034
				sReturnString = ReadNCLFile()

			Case Is = BabelFiles.FileType.ZenmeTro_TBWK
				sReturnString = ReadDnBTBWK()

			Case 1041
				sReturnString = ReadQuatetro_Norge()

			Case 1042
				sReturnString = ReadLansaliaSingapore()

			Case 1172 ' (AvtaleGiro)
				sReturnString = ReadLansaliaSingapore_G3()

			Case 1093
				sReturnString = ReadDorrorelSingapore()

			Case 1045 ' 06.11.2014
				sReturnString = ReadVelsavo()

			Case 1046 'InvoiceFormat = BabelFiles.FileType.Excel (Samme som 1033, men uten waring, og med Reject)
				sReturnString = ReadExcelFile()

			' ReadSydbank is reachable both through the literal 40 above and through this member;
			' whichever case matches first runs.
			Case Is = BabelFiles.FileType.Sydbank
				sReturnString = ReadSydbank()

			Case 1051
				sReturnString = ReadFentaNor()

			Case 1053
				sReturnString = ReadNSA()

			Case 1054
				sReturnString = ReadVelrizaOutgoing()

			Case 1082
				sReturnString = ReadVALMELOR()

			Case 1085
				sReturnString = ReadValrobex_S2000_PAYMULFile()

			Case 1058 ' Misc format as we do the matching
				' Feb2021 - We have discontinued this format, and do NO longer create these files
				' Just create a OneTime format for eventual formats needed;

			Case BabelFiles.FileType.DnBNORUS_CCD_AR, BabelFiles.FileType.DnBNORUS_CCD_AR_Multi, BabelFiles.FileType.DnBNORUS_CCD_AR_EUR
				sReturnString = ReadCalviNo_US_Penta()

			Case Is = BabelFiles.FileType.RECSingapore
				sReturnString = ReadRECSingapore()

			Case Is = BabelFiles.FileType.MelveNix_UK_Sage
				sReturnString = Read_MelveNix_UK_Sage()

			Case Is = BabelFiles.FileType.Ralvador_Wages
				sReturnString = ReadRalvadorWages()

			Case Is = BabelFiles.FileType.SAP_PAYEXT_PEXR2002
				sReturnString = ReadSAP_PAYEXT_PEXR2002()

			Case Is = BabelFiles.FileType.ZenmeTro_NOR_Connect
				' Changed 03.08.2011 - Test system Imports are now for testing only
				sReturnString = ReadDnBNOR_Connect_Test()


				' XNET 30.07.2012
			Case Is = BabelFiles.FileType.DTAZV
				sReturnString = ReadDTAZV()

			Case 140
				sReturnString = ReadLindorff_Gebyr()

			Case Is = BabelFiles.FileType.FlyWire
				sReturnString = ReadFlyWire_Incoming()

			Case 154
				sReturnString = ReadBambora_CSV()

		End Select

		Return sReturnString

	End Function
	''' <summary>
	''' Parses one fixed-width record held in sImportLineBuffer, using 1-based Mid positions. The
	''' 8-character record type at position 41 selects the branch. An accepted record sets
	''' bImportLine so the next record is read from oFile and returned. A record that is not
	''' accepted leaves the buffer, and so the return value, unchanged.
	''' </summary>
	Private Function ReadTelepayFile() As String

		Dim bImportLine As Boolean
		Dim oFreeText As Freetext
		Dim sReturnString As String

		Dim sTempSpecial As String

		sTempSpecial = Mid(sImportLineBuffer, 41, 8)
		' Under Option Compare Text, "betfor04" would match this branch as well.
		If sTempSpecial = "BETFOR04" Then ' Begunstiget

			bImportLine = True

			'Status:
			sStatusCode = Mid(sImportLineBuffer, 4, 2)
			' A status above 2 flags the whole Cargo as holding rejects: "03" gives 3 and sets the
			' flag, while "02" and blanks (Val gives 0) do not.
			If Val(sStatusCode) > 2 Then
				oCargo.RejectsExists = True
			End If
			'Beløp:
			nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 151, 15))
			' Any sign character other than "D" (or "d", under Option Compare Text) negates the
			' amount: "000000000012550" followed by "K" gives -12550, and followed by "D" it stays
			' 12550.
			If Mid(sImportLineBuffer, 166, 1) <> "D" Then
				nMON_InvoiceAmount = nMON_InvoiceAmount * -1
			End If
			' Set here because the field was written directly, not through MON_InvoiceAmount.
			bAmountSetInvoice = True

			' KID:
			sREF_Own = Mid(sImportLineBuffer, 116, 35)

			'Oppdragskode:
			sInvoice_ID = Mid(sImportLineBuffer, 75, 6)
			'SBE Code
			sSTATEBANK_Code = Trim(Mid(sImportLineBuffer, 167, 6))

			'SBE Text
			sSTATEBANK_Text = Mid(sImportLineBuffer, 173, 60)

			'Check if norwegian, and set unique_id
			If sImportLineBuffer.Substring(292, 1).ToUpper = "K" Then
				'Fritekst/Unique_Id:
				sUnique_Id = Trim(Mid(sImportLineBuffer, 81, 35))
			End If

			'Username
			If Trim(Mid(sImportLineBuffer, 81, 35)) <> "" Then
				' The same 35 characters from position 81 become Unique_Id when the 0-based
				' Substring(292) character, Mid position 293, is "K". Substring throws on a line
				' shorter than 293 characters, where Mid would return "". Padding with five spaces
				' gives 40 characters, the width of the BETFOR23 text lines.
				oFreeText = oFreetexts.Add()
				oFreeText.Text = Mid(sImportLineBuffer, 81, 35) & Space(5)
			End If

		ElseIf sTempSpecial = "BETFOR21" Then
			' Only records with "E" at position 267 are consumed. Any other marker leaves
			' bImportLine False, so the same line goes back to the caller unread. Unlike BETFOR04
			' and BETFOR23, this amount has no sign check.
			If Mid(sImportLineBuffer, 267, 1) = "E" Then
				' Belop
				sStatusCode = Mid(sImportLineBuffer, 4, 2)
				If Val(sStatusCode) > 2 Then
					oCargo.RejectsExists = True
				End If
				nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 249, 15))
				bAmountSetInvoice = True
				bImportLine = True
			Else
				' moved to Prfxx94 (19.03.2013)
				' Will now read Corrections
			End If

		ElseIf sTempSpecial = "BETFOR22" Then
			' Belop
			sStatusCode = Mid(sImportLineBuffer, 4, 2)
			If Val(sStatusCode) > 2 Then
				oCargo.RejectsExists = True
			End If
			' An "S" here marks the invoice cancelled. Nothing in this method clears bCancel, so
			' it also decides how a later BETFOR99 on this instance is handled.
			If Mid(sImportLineBuffer, 137, 1) = "S" Then
				bCancel = True
			End If

			' Change 27.10.03;
			' When Mid(sImportLineBuffer, 137, 1) = "S" then
			' then we have a returned payment
			' Have discovered that there is information
			' about original creditor in this transaction
			' 04.02.2008 Changed from 261 to 283, find no info about what to change on old creditor
			' Visma Enterprise import

			sREF_Own = Mid(sImportLineBuffer, 138, 35)

			' Takes 10 characters, positions 283 to 292.
			sExtra1 = Mid(sImportLineBuffer, 283, 10)

			'Oppdragskode:
			sInvoice_ID = Mid(sImportLineBuffer, 75, 6)

			' Bel¿p for SEK, USD, DEM mfl,
			nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 122, 15))
			bAmountSetInvoice = True
			bImportLine = True

		ElseIf sTempSpecial = "BETFOR23" Then
			' Begunstiget
			' Belop
			sStatusCode = Mid(sImportLineBuffer, 4, 2)
			If Val(sStatusCode) > 2 Then
				oCargo.RejectsExists = True
			End If

			' Follows the BETFOR04 sign rule: a 15-digit amount from position 258, negated unless
			' position 273 is "D".
			nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 258, 15))
			If Mid(sImportLineBuffer, 273, 1) <> "D" Then
				' Negative amount
				nMON_InvoiceAmount = nMON_InvoiceAmount * -1
			End If
			bAmountSetInvoice = True

			' KID

			sREF_Own = Mid(sImportLineBuffer, 228, 30)

			'OPPDRAGSKODE T also BETFOR04 below
			sInvoice_ID = Mid(sImportLineBuffer, 75, 6)

			'Unique_Id:
			sUnique_Id = Mid(sImportLineBuffer, 201, 27)

			'Username
			If Trim(Mid(sImportLineBuffer, 81, 40)) <> "" Then
				' Reads up to three 40-character text lines at 81, 121 and 161 and skips blank
				' ones, so a record with only the third line filled yields one Freetext.
				oFreeText = oFreetexts.Add
				oFreeText.Text = Mid(sImportLineBuffer, 81, 40)
			End If
			If Trim(Mid(sImportLineBuffer, 121, 40)) <> "" Then
				oFreeText = oFreetexts.Add
				oFreeText.Text = Mid(sImportLineBuffer, 121, 40)
			End If
			If Trim(Mid(sImportLineBuffer, 161, 40)) <> "" Then
				oFreeText = oFreetexts.Add
				oFreeText.Text = Mid(sImportLineBuffer, 161, 40)
			End If
			bImportLine = True

		ElseIf sTempSpecial = "BETFOR99" Then
			' A BETFOR99 record ends quietly only after a cancellation; bImportLine stays False,
			' so the closing line is handed back unread.
			If bCancel Then
				bImportLine = False
			Else
				BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-004", "", "", "", 0)
			End If

		Else
			' Any unknown record type is reported with the same code as a BETFOR99 record without
			' a cancellation.
			BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-004", "", "", "", 0)

		End If

		If bImportLine Then
			' Option Compare Text makes this match regardless of case. RALNOTIX uses its own
			' record reader; every other Special uses the plain Telepay reader.
			If oCargo.Special = "RALNOTIX" Then
				' 07.04.2009 added new layout on some transactions
				sImportLineBuffer = ReadRecords.ReadTelepayRalnotixRecord(oFile, False)
			Else
				sImportLineBuffer = ReadRecords.ReadTelepayRecord(oFile, False)
			End If
		End If
		' Holds either the newly read record or the unconsumed input line.
		sReturnString = sImportLineBuffer

		Return sReturnString

	End Function

	''' <summary>
	''' The dispatcher above names these readers, but the program holds no reader of their
	''' formats at this level: reading one raises 35026, as a format without a reader does.
	''' </summary>
	Private Function ReadDirremFile() As String
		' LRS fills message 35026 with the format name from GetEnumFileType and the input file
		' name from Cargo, so Cargo must be set even for these readers.
		Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
	End Function
	Private Function ReadLM_Domestic_Finland() As String
		Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
	End Function
	Private Function ReadCaltetia() As String
		Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
	End Function
	Private Function ReadWelteRix() As String
		Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
	End Function
	Private Function ReadFentaNor() As String
		Err.Raise(35026, , LRS(35026, GetEnumFileType(iImportFormat), oCargo.FilenameIn))
	End Function
End Class
