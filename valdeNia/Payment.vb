Option Compare Text
Option Strict Off
Option Explicit On

<System.Runtime.InteropServices.ProgId("Payment_NET.Payment")> _
Partial Public Class Payment

#Region "Local variables"

    ''' <summary>
    ''' One payment record with its invoices. Option Compare Text applies to this whole file, so
    ''' string = and &lt;&gt; comparisons here ignore case. String fields start as Nothing. VB's =
    ''' treats Nothing and "" as equal, but calling a String method on an unset field throws a
    ''' NullReferenceException. oFile and oXLWSheet hold COM objects from the Scripting runtime and
    ''' Excel interop, so the project needs both references to build.
    ''' </summary>
    Private oFile As Scripting.TextStream
    ''' <summary>
    ''' Filled only through the Friend, write-only objXLSheet property, and no property returns it,
    ''' so the worksheet is read, if at all, only by code inside Payment.
    ''' </summary>
    Private oXLWSheet As Microsoft.Office.Interop.Excel.Worksheet

    ''' <summary>
    ''' Has no property of its own. VB_SetFilenameOut_ID declares a ByRef parameter also named
    ''' oProfile, and inside that function the parameter hides this field.
    ''' </summary>
    Private oProfile As Profile
    ''' <summary>
    ''' Read and written through VB_Client with no check on the value, so it can hold Nothing and
    ''' code that uses it must allow for that.
    ''' </summary>
    Private oClient As Client
    ''' <summary>
    ''' Read and written through the Invoices property, whose setter runs its IsReference test
    ''' before each assignment.
    ''' </summary>
    Private oInvoices As Invoices
    ''' <summary>
    ''' Exposed through the Cargo property, whose setter stores whatever it is given.
    ''' </summary>
    Private oCargo As Cargo
    ''' <summary>
    ''' Written only by the Friend, write-only Mapping property, so callers outside the assembly
    ''' cannot set it and no property reads it back.
    ''' </summary>
    Private oMapping As Mapping
    ''' <summary>
    ''' Kept as a Double, so a fractional index is stored as given; nothing in Index rounds it to a
    ''' whole number.
    ''' </summary>
    Private nIndex As Double
    ''' <summary>
    ''' Status code and status text are set independently, and assigning one leaves the other as it
    ''' was.
    ''' </summary>
    Private sStatusCode As String
    Private sPayment_ID As String
    ''' <summary>
    ''' Starts False and changes only through the Cancel property.
    ''' </summary>
    Private bCancel As Boolean
    Private sStatusText As String
    ''' <summary>
    ''' Only text that has passed StringContainsValidDate reaches this field. Until then it holds
    ''' Date's default value.
    ''' </summary>
    Private dDate_Payment As Date
    ''' <summary>
    ''' Amounts are Double. Binary fractions make 0.1 + 0.2 come out as 0.30000000000000004, so a
    ''' sum of several amounts may not compare exactly equal to a single amount. Compare such totals
    ''' against a tolerance rather than with =.
    ''' </summary>
    Private nMON_TransferredAmount As Double 'Amount to transfer
    Private bAmountSetInvoice As Boolean 'DO NOT USE THIS ANYMORE!! Temporary variable for CS2xml-imports
    ''' <summary>
    ''' Starts False, so this flag is the only way to tell a transferred amount that reads 0 because
    ''' it was never assigned from an explicit 0.
    ''' </summary>
    Private bAmountSetTransferred As Boolean
    ''' <summary>
    ''' Stored independently of nMON_TransferredAmount. Neither setter checks or converts the other.
    ''' </summary>
    Private sMON_TransferCurrency As String

    ''' <summary>
    ''' The bank and message references are plain strings, stored as given with no format or length
    ''' check.
    ''' </summary>
    Private sREF_Bank1 As String
    ''' <summary>
    ''' Can carry a second part after the marker "&amp;?". PaymentIsAccordingToQualifiers compares
    ''' only the text after the first such marker with its own-reference qualifier.
    ''' </summary>
    Private sREF_Own As String
    Private sREF_Bank2 As String
    Private sREF_MessageID As String

    Private sFormatType As String

    ''' <summary>
    ''' Prefix and suffix are held apart from sE_Account. None of the setters joins them to it or
    ''' splits them out of it.
    ''' </summary>
    Private sE_AccountPrefix As String 'XokNET 08.06 Added because of handling of banknumber as separate field
    Private sE_AccountSuffix As String 'XokNET 08.06 Added because of handling of banknumber as separate field
    Private sE_Adr1 As String
    ''' <summary>
    ''' Changing E_Account leaves the prefix and suffix fields as they were.
    ''' </summary>
    Private sE_Account As String
    Private sE_Name As String
    Private sE_Adr2 As String
    Private sE_City As String
    Private sE_Adr3 As String
    Private sE_Zip As String
    Private sE_CountryCode As String
    Private sE_OrgNo As String
    ''' <summary>
    ''' Exposed through e_Social_Security_Number and stored with no format check.
    ''' </summary>
    Private sE_Social_Security_Number As String
    ''' <summary>
    ''' An enum field starts at the member whose value is 0 until its property is assigned. The same
    ''' holds for every enum-typed field in this class.
    ''' </summary>
    Private eE_AccountType As BabelFiles.AccountType

    ''' <summary>
    ''' Like dDate_Payment, reached only through its setter after StringContainsValidDate accepts
    ''' the text.
    ''' </summary>
    Private dDATE_Value As Date
    Private bPriority As Boolean
    Private bIsSEPA As Boolean

    ''' <summary>
    ''' Exposed as I_Client and stored as given.
    ''' </summary>
    Private sI_Client As String 'Inserted (13.11.02)
    Private sText_E_Statement As String
    Private sText_I_Statement As String
    Private sPayCode As String
    Private eCheque As BabelFiles.ChequeType

    ''' <summary>
    ''' Starts False. ToOwnAccount reads and writes it without looking at any of the account fields.
    ''' </summary>
    Private bToOwnAccount As Boolean
    ''' <summary>
    ''' PayType and PayTypeSetInImport are separate. Assigning PayType does not raise the flag, so
    ''' code that relies on the flag must set it as well.
    ''' </summary>
    Private sPayType As String
    ''' <summary>
    ''' Written by the setter that also tests sBANK_AccountCountryCode. It is stored whatever that
    ''' test finds.
    ''' </summary>
    Private sDnBNORTBIPayType As String
    Private bPayTypeSetInImport As Boolean
    ''' <summary>
    ''' Also the name of a ByRef parameter of VB_SetFilenameOut_ID. Inside that function the name
    ''' refers to the parameter, not to this field.
    ''' </summary>
    Private sI_Account As String
    Private sI_Name As String
    Private sI_Adr3 As String
    Private sI_Adr1 As String
    Private sI_Adr2 As String
    Private sI_Zip As String
    Private sI_City As String
    Private sI_CountryCode As String
    ''' <summary>
    ''' Like eE_AccountType, it starts at the enum's 0 member until I_AccountType is set.
    ''' </summary>
    Private eI_AccountType As BabelFiles.AccountType

    Private bStructured As Boolean
    ''' <summary>
    ''' PaymentIsAccordingToQualifiers compares this with the client-number qualifier, but only in
    ''' multi-file mode.
    ''' </summary>
    Private sVB_ClientNo As String
    ''' <summary>
    ''' Each ExtraD field backs the property with the same number. None of these setters checks the
    ''' text.
    ''' </summary>
    Private sExtraD4 As String
    Private sExtraD2 As String
    Private sExtraD1 As String
    Private sExtraD3 As String
    Private sExtraD5 As String
    ''' <summary>
    ''' Each amount here has its own currency field. No setter converts between them or checks that
    ''' an amount and its currency agree.
    ''' </summary>
    Private nMON_LocalAmount As Double
    Private sMON_LocalCurrency As String
    ''' <summary>
    ''' Unlike the invoice and transferred amounts, this setter raises no flag, so 0 here cannot be
    ''' told apart from never set.
    ''' </summary>
    Private nMON_AccountAmount As Double
    ''' <summary>
    ''' Assigning MON_InvoiceAmount also sets bAmountSetInvoice, whatever the value.
    ''' </summary>
    Private nMON_InvoiceAmount As Double
    Private sMON_AccountCurrency As String
    Private sMON_CreditAccountCurrency As String
    Private sMON_InvoiceCurrency As String
    'Inserted 27.11.2019 - To be able to manipulate BBs switch of credit/debit
    Private bLocalCredit As Boolean

    'Inserted (28.01.03)
    Private nMON_EuroAmount As Double
    ''' <summary>
    ''' Exchange rates start at 0, and the setters accept 0 or negative values. Any division by a
    ''' rate must therefore guard against 0 first.
    ''' </summary>
    Private nMON_AccountExchRate As Double
    Private nMON_EuroExchRate As Double
    Private nMON_LocalExchRate As Double
    ''' <summary>
    ''' The domestic and abroad charges are independent Doubles. Neither setter adds them to each
    ''' other or to any payment amount.
    ''' </summary>
    Private nMON_ChargesAmount As Double
    Private nMON_ChargesAmountAbroad As Double
    ''' <summary>
    ''' The originally paid amount and its currency are kept apart from the transferred amount and
    ''' are not updated when that amount changes.
    ''' </summary>
    Private nMON_OriginallyPaidAmount As Double
    Private sMON_OriginallyPaidCurrency As String
    Private bMON_LocalExchRateSet As Boolean
    Private sMON_ChargesCurrency As String
    ''' <summary>
    ''' The two charge flags are independent, so both can be True at once. Neither setter clears the
    ''' other.
    ''' </summary>
    Private bMON_ChargeMeDomestic As Boolean
    Private bMON_ChargeMeAbroad As Boolean
    ''' <summary>
    ''' The agreed rate, its counterparty text and its date are stored separately. Only the date
    ''' goes through a validity check.
    ''' </summary>
    Private nERA_ExchRateAgreed As Double
    Private sERA_DealMadeWith As String
    ''' <summary>
    ''' The ERA_Date setter writes here only after StringContainsValidDate accepts the text.
    ''' Otherwise Err.Raise leaves the old value in place.
    ''' </summary>
    Private dERA_Date As Date
    ''' <summary>
    ''' The forward contract rate and number are stored independently, with no check that both are
    ''' present.
    ''' </summary>
    Private nFRW_ForwardContractRate As Double
    Private sFRW_ForwardContractNo As String
    ''' <summary>
    ''' The notification fields are plain values. The party is a Short and the others are Strings,
    ''' all stored as given.
    ''' </summary>
    Private sNOTI_NotificationMessageToBank As String
    Private sNOTI_NotificationType As String
    Private iNOTI_NotificationParty As Short
    Private sNOTI_NotificationAttention As String
    Private sNOTI_NotificationIdent As String
    ''' <summary>
    ''' The bank fields are stored as given. These setters check no SWIFT, branch or country-code
    ''' format.
    ''' </summary>
    Private sBANK_SWIFTCode As String
    Private sBANK_BranchNo As String
    ''' <summary>
    ''' The branch types of the bank, the correspondent bank and BANK_I each start at their enum's 0
    ''' member.
    ''' </summary>
    Private eBANK_BranchType As BabelFiles.BankBranchType
    Private sBANK_Adr2 As String
    Private sBANK_Name As String
    Private sBANK_Adr1 As String
    Private sBANK_Adr3 As String
    Private sBANK_CountryCode As String
    Private sBANK_SWIFTCodeCorrBank As String
    Private eBANK_BranchTypeCorrBank As BabelFiles.BankBranchType
    Private sBANK_BranchNoCorrBank As String
    ''' <summary>
    ''' The pay-type setter compares this with "SG". Option Compare Text makes that comparison
    ''' ignore case, so "sg" matches too.
    ''' </summary>
    Private sBANK_AccountCountryCode As String
    Private sBANK_I_SWIFTCode As String
    Private eBANK_I_BranchType As BabelFiles.BankBranchType
    ''' <summary>
    ''' Starts False and changes only through BANK_I_Domestic.
    ''' </summary>
    Private bBANK_I_Domestic As Boolean
    ''' <summary>
    ''' Four free-text lines for the correspondent bank, each stored and returned unchanged.
    ''' </summary>
    Private sBANK_NameAddressCorrBank1 As String
    Private sBANK_NameAddressCorrBank2 As String
    Private sBANK_NameAddressCorrBank3 As String
    Private sBANK_NameAddressCorrBank4 As String
    Private sBANK_CountryCodeCorrBank As String

    'XOKNET-01.02.2008
    Private sExtraI2 As String
    ''' <summary>
    ''' ExtraI1 is Public while ExtraI2 and ExtraI3 are Friend, so only ExtraI1 is reachable from
    ''' outside the assembly.
    ''' </summary>
    Private sExtraI1 As String
    Private sExtraI3 As String

    'XNET 12.01.2011
    Private bProfileInUse As Boolean

    Private iImportFormat As Short
    ''' <summary>
    ''' Holds the payment method's 0 member until PaymentMethod is set.
    ''' </summary>
    Private ePaymentMethod As BabelFiles.PaymentMethod
    ''' <summary>
    ''' Starts at 0. PaymentIsAccordingToQualifiers compares it with iFormat_IDQualifier, so a
    ''' payment that was never given a file id matches only qualifier 0.
    ''' </summary>
    Private iFilenameOut_ID As Short
    Private sMATCH_MatchingIDAgainstObservationAccount As String
    'The value of one of the fields as specified
    'in the profile to be used for matching against the payment when
    'the payment is entered to the Observationsaccount - like Endtoendreference !!!
    Private eMATCH_Matched As BabelFiles.MatchStatus
    ''' <summary>
    ''' The difference and discount limits are stored as given. These setters do not compare them
    ''' with any amount.
    ''' </summary>
    Private nMATCH_DifferenceAllowed As Double
    Private bMATCH_DifferenceExact As Boolean
    Private bMATCH_DifferenceFinalIfAdjustments As Boolean
    'DnBNOR TBIPORVO
    Private sMATCH_DifferenceAccount As String
    ''' <summary>
    ''' The account-type codes are Shorts, limited only by the type's own range.
    ''' </summary>
    Private iMATCH_DifferenceAccountType As Short
    'End DnBNOR TBIPORVO
    Private sMATCH_DifferenceText As String
    ''' <summary>
    ''' A Double like the difference limit, so a value of 0 is stored as is.
    ''' </summary>
    Private nMATCH_DiscountAllowed As Double
    Private sMATCH_DiscountAccount As String
    Private iMATCH_DiscountAccountType As Short
    Private sMATCH_DiscountText As String
    ''' <summary>
    ''' The property for this field is read-only, so outside code can read an error text but cannot
    ''' clear it.
    ''' </summary>
    Private sMATCH_ErrorText As String
    Private bMATCH_ErrorInValuta As Boolean
    ''' <summary>
    ''' Read and written through MATCH_HowMatched with no check on the text.
    ''' </summary>
    Private sMATCH_HowMatched As String
    ''' <summary>
    ''' Starts False. MATCH_UseOriginalAmountInMatching reads and writes it without touching any
    ''' amount.
    ''' </summary>
    Private bMATCH_UseOriginalAmountInMatching As Boolean
    'To create unique PaymentId when splitting one "payment" to serveral payments
    Private nUnique_PaymentID As Double
    ''' <summary>
    ''' The ERP id text is stored as given, with no uniqueness check.
    ''' </summary>
    Private sUnique_ERPID As String
    ''' <summary>
    ''' The voucher number and voucher type are separate strings, and setting one leaves the other
    ''' unchanged.
    ''' </summary>
    Private sVoucherNo As String
    Private sVoucherType As String
    '20.06.2018 - Picked from Client in GLMaps0
    Private bWritePaymentAmountIfOpen As Boolean
    ''' <summary>
    ''' OmitExport, SpecialMark and DoNotShow are independent flags that all start False.
    ''' </summary>
    Private bOmitExport As Boolean
    Private bSpecialMark As Boolean
    Private bDoNotShow As Boolean
    ''' <summary>
    ''' A Double counter. PaymentCounter accepts any value, including fractions and negatives.
    ''' </summary>
    Private nPaymentCounter As Double
    ''' <summary>
    ''' XMLnodInfo stores and returns this node reference. An XmlNode is a class, so the node itself
    ''' is shared, not copied.
    ''' </summary>
    Private nodInfo As System.Xml.XmlNode
    Private sVB_ObservationAccount As String
    ''' <summary>
    ''' Exposed only through the read-only UserID property.
    ''' </summary>
    Private sUserID As String

    ''' <summary>
    ''' Backs MATCH_InvoiceDescription, whose name differs from the field's.
    ''' </summary>
    Private sInvoiceDescription As String
    ''' <summary>
    ''' Backs MATCH_NoOfLeadingZeros. As a Short it cannot go above 32,767.
    ''' </summary>
    Private iNoOfLeadingZeros As Short ' XNET - 11.11.2011
    ''' <summary>
    ''' Two-dimensional array that stays Nothing until something allocates it. UBound on it before
    ''' then throws.
    ''' </summary>
    Private aPossibleInvoiceNos(,) As String
    ''' <summary>
    ''' Set only through DATE_Initiated, after StringContainsValidDate accepts the text.
    ''' </summary>
    Private dDATE_Initiated As Date
    ''' <summary>
    ''' The second index for every per-invoice MATCH_ property. It must lie between 0 and
    ''' UBound(aPossibleInvoiceNos, 2), or those accesses throw IndexOutOfRangeException.
    ''' </summary>
    Private lInvoiceCounter As Integer
    ''' <summary>
    ''' A Short exposed as StatusSplittedFreetext, with no range check beyond the type's own.
    ''' </summary>
    Private iStatusSplittedFreetext As Short
    ''' <summary>
    ''' Read by PaymentIsAccordingToQualifiers. When this is True and the caller passes
    ''' bCheckIfAlreadyExported as True, the payment is left out.
    ''' </summary>
    Private bExported As Boolean
    Private sImportLineBuffer As String '24.02.2009
    ''' <summary>
    ''' Starts False. ToSpecialReport reads and writes it.
    ''' </summary>
    Private bToSpecialReport As Boolean '09.05.2012 - DnBNOR
    ''' <summary>
    ''' Kept separate from sREF_Own and not used by the own-reference match in
    ''' PaymentIsAccordingToQualifiers.
    ''' </summary>
    Private sREF_EndToEnd As String '09.05.2012 - DnBNOR
    ''' <summary>
    ''' Two text fields, each exposed one-to-one by its property and stored as given.
    ''' </summary>
    Private sVisma_FrmNo As String
    Private sVisma_DatabaseName As String

    'XokNET 06.02.2013 - Start ***
    Private bMergeThis As Boolean
    ''' <summary>
    ''' MergeID sets this independently of bMergeThis. Neither setter looks at the other field.
    ''' </summary>
    Private nMergeID As Double
    ''' <summary>
    ''' Declared Object, so with Option Strict Off it takes any value and converts late wherever it
    ''' is used as a String.
    ''' </summary>
    Private sMergeCriteria As Object
    'XokNET 06.02.2013 - End ***
    Private sPurposeCode As Object
    '29.12.2021
    Private sUltimateE_Name As String
    ''' <summary>
    ''' Each of the Ultimate address fields is backed one-to-one by its property and stored as
    ''' given.
    ''' </summary>
    Private sUltimateE_Adr1 As String
    Private sUltimateE_Adr2 As String
    Private sUltimateE_Adr3 As String
    Private sUltimateE_City As String
    Private sUltimateE_Zip As String
    Private sUltimateE_CountryCode As String
    Private sUltimateI_Name As String
    Private sUltimateI_Adr1 As String
    Private sUltimateI_Adr2 As String
    Private sUltimateI_Adr3 As String
    Private sUltimateI_City As String
    Private sUltimateI_Zip As String
    Private sUltimateI_CountryCode As String
    'XNET 27.01.2014
    Private sCategoryPurposeCode As Object

    ''' <summary>
    ''' Note text exposed through Match_Note without change.
    ''' </summary>
    Private sMatch_Note As String

    ''' <summary>
    ''' An Object field whose String property converts it back with CStr on read.
    ''' </summary>
    Private sRef_Own_PelnoVikGenerated As Object
    Private sVisma_Statuscode As String

#End Region

#Region "Properties"
    Public Property Index() As Double
        Get
            Index = nIndex
        End Get
        Set(ByVal Value As Double)
            nIndex = Value
        End Set
    End Property
    Public Property Invoices() As Invoices
        Get
            Invoices = oInvoices
        End Get
        Set(ByVal Value As Invoices)
            ' Only RaiseInvalidObject stands between a rejected value and the assignment below. If
            ' it returns instead of throwing, oInvoices is overwritten anyway.
            If Not IsReference(Value) Then
                RaiseInvalidObject()
            End If
            oInvoices = Value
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


    Public Property StatusText() As String
        Get
            StatusText = sStatusText
        End Get
        Set(ByVal Value As String)
            sStatusText = Value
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

    '09.05.12
    Public Property ToSpecialReport() As Boolean
        Get
            Return bToSpecialReport
        End Get
        Set(ByVal value As Boolean)
            bToSpecialReport = value
        End Set
    End Property
    'END

    Public Property Payment_ID() As String
        Get
            ' Stored and returned as given. Nothing here makes the id unique.
            Payment_ID = sPayment_ID
        End Get
        Set(ByVal Value As String)
            sPayment_ID = Value
        End Set
    End Property


    Public Property DATE_Payment() As String
        Get
            ' The date is stored as Date and exposed as String. If never set, dDate_Payment holds
            ' Date's default (midnight, 1 January of year 1), and that is what DateToString
            ' receives.
            DATE_Payment = DateToString(dDate_Payment)
        End Get
        Set(ByVal Value As String)
            ' The text is checked before it is converted, so StringToDate only ever receives input
            ' that StringContainsValidDate has accepted.
            If StringContainsValidDate(Value) Then
                dDate_Payment = StringToDate(Value)
            Else
                ' A string that StringContainsValidDate rejects raises here and leaves
                ' dDate_Payment as it was. Nothing is coerced or defaulted.
                Throw New System.Exception(LRS(30010, "DATE_Payment", "Payment", Value))
            End If
        End Set
    End Property

    Public Property DATE_Initiated() As String
        Get
            ' An unset dDATE_Initiated reaches DateToString as Date's default value, as in
            ' DATE_Payment.
            Return DateToString(dDATE_Initiated)
        End Get
        Set(value As String)
            ' Same check-then-convert order as DATE_Payment, so StringToDate never sees rejected
            ' text.
            If StringContainsValidDate(value) Then
                dDATE_Initiated = StringToDate(value)
            Else
                ' A bad date is reported through Err.Raise with number 30010, while DATE_Payment
                ' and DATE_Value throw a plain System.Exception. Code that branches on Err.Number
                ' should not expect 30010 from every date setter in this class. dDATE_Initiated
                ' keeps its old value.
                Err.Raise(30010, , LRS(30010, "DATE_Initiated", "Payment", value))
            End If
        End Set
    End Property

    Public Property MON_TransferredAmount() As Double
        Get
            MON_TransferredAmount = nMON_TransferredAmount
        End Get
        Set(ByVal Value As Double)
            nMON_TransferredAmount = Value
            ' The amount counts as supplied even when Value is 0, so a zero transfer can be told
            ' apart from one never set. AmountSetTransferred can clear the flag again afterwards,
            ' and the last of the two assignments wins.
            bAmountSetTransferred = True
        End Set
    End Property
    ''' <summary>
    ''' Friend and read-only, so COM clients cannot see this flag, and callers inside the assembly
    ''' cannot reset it.
    ''' </summary>
    Friend ReadOnly Property AmountSetInvoice() As Boolean
        Get
            AmountSetInvoice = bAmountSetInvoice
        End Get
    End Property

    'Has a value been given by the user?
    Public Property AmountSetTransferred() As Boolean
        Get
            AmountSetTransferred = bAmountSetTransferred
        End Get
        Set(ByVal Value As Boolean)
            ' Writing False after MON_TransferredAmount has been set makes the amount look never
            ' supplied again, while the amount itself keeps its value.
            bAmountSetTransferred = Value
        End Set
    End Property


    Public Property MON_TransferCurrency() As String
        Get
            MON_TransferCurrency = sMON_TransferCurrency
        End Get
        Set(ByVal Value As String)
            sMON_TransferCurrency = Value
        End Set
    End Property


    ''' <summary>
    ''' PaymentIsAccordingToQualifiers splits this text at its first "&amp;?" marker, so anything
    ''' placed after the marker takes part in output-file selection.
    ''' </summary>
    Public Property REF_Own() As String
        Get
            REF_Own = sREF_Own
        End Get
        Set(ByVal Value As String)
            sREF_Own = Value
        End Set
    End Property

    '29.12.2021
    Public Property PurposeCode() As String
        Get
            ' The backing field is declared Object. This setter only stores Strings, and the
            ' getter hands the value back through CStr, so the property always shows a String
            ' type.
            Return CStr(sPurposeCode)
        End Get
        Set(ByVal Value As String)
            sPurposeCode = Value
        End Set
    End Property

    ''' <summary>
    ''' The Ultimate properties that follow are plain one-to-one reads and writes. None of them
    ''' checks or trims the text.
    ''' </summary>
    Public Property UltimateE_Name() As String
        Get
            Return sUltimateE_Name
        End Get
        Set(ByVal Value As String)
            sUltimateE_Name = Value
        End Set
    End Property

    Public Property UltimateE_Adr1() As String
        Get
            Return sUltimateE_Adr1
        End Get
        Set(ByVal Value As String)
            sUltimateE_Adr1 = Value
        End Set
    End Property

    Public Property UltimateE_Adr2() As String
        Get
            Return sUltimateE_Adr2
        End Get
        Set(ByVal Value As String)
            sUltimateE_Adr2 = Value
        End Set
    End Property

    Public Property UltimateE_Adr3() As String
        Get
            Return sUltimateE_Adr3
        End Get
        Set(ByVal Value As String)
            sUltimateE_Adr3 = Value
        End Set
    End Property

    Public Property UltimateE_City() As String
        Get
            Return sUltimateE_City
        End Get
        Set(ByVal Value As String)
            sUltimateE_City = Value
        End Set
    End Property

    Public Property UltimateE_Zip() As String
        Get
            Return sUltimateE_Zip
        End Get
        Set(ByVal Value As String)
            sUltimateE_Zip = Value
        End Set
    End Property

    Public Property UltimateE_CountryCode() As String
        Get
            Return sUltimateE_CountryCode
        End Get
        Set(ByVal Value As String)
            sUltimateE_CountryCode = Value
        End Set
    End Property

    Public Property UltimateI_Name() As String
        Get
            Return sUltimateI_Name
        End Get
        Set(ByVal Value As String)
            sUltimateI_Name = Value
        End Set
    End Property

    Public Property UltimateI_Adr1() As String
        Get
            Return sUltimateI_Adr1
        End Get
        Set(ByVal Value As String)
            sUltimateI_Adr1 = Value
        End Set
    End Property

    Public Property UltimateI_Adr2() As String
        Get
            Return sUltimateI_Adr2
        End Get
        Set(ByVal Value As String)
            sUltimateI_Adr2 = Value
        End Set
    End Property

    Public Property UltimateI_Adr3() As String
        Get
            Return sUltimateI_Adr3
        End Get
        Set(ByVal Value As String)
            sUltimateI_Adr3 = Value
        End Set
    End Property

    Public Property UltimateI_City() As String
        Get
            Return sUltimateI_City
        End Get
        Set(ByVal Value As String)
            sUltimateI_City = Value
        End Set
    End Property

    Public Property UltimateI_Zip() As String
        Get
            Return sUltimateI_Zip
        End Get
        Set(ByVal Value As String)
            sUltimateI_Zip = Value
        End Set
    End Property

    Public Property UltimateI_CountryCode() As String
        Get
            Return sUltimateI_CountryCode
        End Get
        Set(ByVal Value As String)
            sUltimateI_CountryCode = Value
        End Set
    End Property

    Public Property CategoryPurposeCode() As String
        Get
            ' Backed by an Object field like PurposeCode, and converted back with CStr on read.
            Return CStr(sCategoryPurposeCode)
        End Get
        Set(ByVal Value As String)
            sCategoryPurposeCode = Value
        End Set
    End Property

    Public Property Match_Note() As String
        Get
            Return sMatch_Note
        End Get
        Set(ByVal Value As String)
            sMatch_Note = Value
        End Set
    End Property


    Public Property Ref_Own_PelnoVikGenerated() As String
        Get
            ' Backed by an Object field, so the getter converts with CStr. The setter only ever
            ' puts a String there.
            Ref_Own_PelnoVikGenerated = CStr(sRef_Own_PelnoVikGenerated)
        End Get
        Set(ByVal Value As String)
            sRef_Own_PelnoVikGenerated = Value
        End Set
    End Property

    Public Property REF_EndToEnd() As String
        Get
            REF_EndToEnd = sREF_EndToEnd
        End Get
        Set(ByVal Value As String)
            sREF_EndToEnd = Value
        End Set
    End Property

    Public Property REF_Bank1() As String
        Get
            REF_Bank1 = sREF_Bank1
        End Get
        Set(ByVal Value As String)
            sREF_Bank1 = Value
        End Set
    End Property


    Public Property REF_Bank2() As String
        Get
            REF_Bank2 = sREF_Bank2
        End Get
        Set(ByVal Value As String)
            sREF_Bank2 = Value
        End Set
    End Property

    Public Property REF_MessageID() As String
        Get
            REF_MessageID = sREF_MessageID
        End Get
        Set(ByVal Value As String)
            sREF_MessageID = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning E_Account does not touch E_AccountPrefix or E_AccountSuffix.
    ''' </summary>
    Public Property E_Account() As String
        Get
            E_Account = sE_Account
        End Get
        Set(ByVal Value As String)
            sE_Account = Value
        End Set
    End Property


    Public Property E_AccountType() As BabelFiles.AccountType
        Get
            E_AccountType = eE_AccountType
        End Get
        Set(ByVal Value As BabelFiles.AccountType)
            eE_AccountType = Value
        End Set
    End Property

    Public Property I_AccountType() As BabelFiles.AccountType
        Get
            I_AccountType = eI_AccountType
        End Get
        Set(ByVal Value As BabelFiles.AccountType)
            eI_AccountType = Value
        End Set
    End Property

    Public Property E_AccountPrefix() As String 'Xoknet 06.06
        Get
            E_AccountPrefix = sE_AccountPrefix
        End Get
        Set(ByVal Value As String)
            sE_AccountPrefix = Value
        End Set
    End Property


    Public Property E_AccountSuffix() As String 'Xoknet 06.06
        Get
            E_AccountSuffix = sE_AccountSuffix
        End Get
        Set(ByVal Value As String)
            sE_AccountSuffix = Value
        End Set
    End Property


    Public Property E_Name() As String
        Get
            E_Name = sE_Name
        End Get
        Set(ByVal Value As String)
            sE_Name = Value
        End Set
    End Property


    ''' <summary>
    ''' VB identifiers ignore case, so callers may also write this lower-case e_ property as
    ''' E_OrgNo.
    ''' </summary>
    Public Property e_OrgNo() As String
        Get
            e_OrgNo = sE_OrgNo
        End Get
        Set(ByVal Value As String)
            sE_OrgNo = Value
        End Set
    End Property
    Public Property e_Social_Security_Number() As String
        Get
            Return sE_Social_Security_Number
        End Get
        Set(ByVal value As String)
            sE_Social_Security_Number = value
        End Set
    End Property

    Public Property E_Adr1() As String
        Get
            E_Adr1 = sE_Adr1
        End Get
        Set(ByVal Value As String)
            sE_Adr1 = Value
        End Set
    End Property


    Public Property E_Adr2() As String
        Get
            E_Adr2 = sE_Adr2
        End Get
        Set(ByVal Value As String)
            sE_Adr2 = Value
        End Set
    End Property


    Public Property E_Adr3() As String
        Get
            E_Adr3 = sE_Adr3
        End Get
        Set(ByVal Value As String)
            sE_Adr3 = Value
        End Set
    End Property


    Public Property E_Zip() As String
        Get
            E_Zip = sE_Zip
        End Get
        Set(ByVal Value As String)
            sE_Zip = Value
        End Set
    End Property


    Public Property E_City() As String
        Get
            E_City = sE_City
        End Get
        Set(ByVal Value As String)
            sE_City = Value
        End Set
    End Property


    Public Property E_CountryCode() As String
        Get
            E_CountryCode = sE_CountryCode
        End Get
        Set(ByVal Value As String)
            sE_CountryCode = Value
        End Set
    End Property


    Public Property DATE_Value() As String
        Get
            DATE_Value = DateToString(dDATE_Value)
        End Get
        Set(ByVal Value As String)
            If StringContainsValidDate(Value) Then
                ' Same rule as DATE_Payment: rejected text throws and dDATE_Value keeps its
                ' previous value.
                dDATE_Value = StringToDate(Value)
            Else
                'XNET 08.02.2012 -Changed error message
                Throw New System.Exception(LRS(30010, "DATE_Value", "Payment", Value))
            End If
        End Set
    End Property


    Public Property Priority() As Boolean
        Get
            Priority = bPriority
        End Get
        Set(ByVal Value As Boolean)
            bPriority = Value
        End Set
    End Property
    'XNET 03.02.2018
    Public Property IsSEPA() As Boolean
        Get
            IsSEPA = bIsSEPA
        End Get
        Set(ByVal Value As Boolean)
            bIsSEPA = Value
        End Set
    End Property


    Public Property I_Client() As String 'Inserted (13.11.02)
        Get
            I_Client = sI_Client
        End Get
        Set(ByVal Value As String)
            sI_Client = Value
        End Set
    End Property


    Public Property Text_E_Statement() As String
        Get
            Text_E_Statement = sText_E_Statement
        End Get
        Set(ByVal Value As String)
            sText_E_Statement = Value
        End Set
    End Property


    Public Property Text_I_Statement() As String
        Get
            Text_I_Statement = sText_I_Statement
        End Get
        Set(ByVal Value As String)
            sText_I_Statement = Value
        End Set
    End Property


    Public Property Cheque() As BabelFiles.ChequeType
        Get
            Cheque = eCheque
        End Get
        Set(ByVal Value As BabelFiles.ChequeType)
            eCheque = Value
        End Set
    End Property


    Public Property ToOwnAccount() As Boolean
        Get
            ToOwnAccount = bToOwnAccount
        End Get
        Set(ByVal Value As Boolean)
            bToOwnAccount = Value
        End Set
    End Property

    '** FIXED LENGTH FILES *
    Public Property PayCode() As String
        Get
            PayCode = sPayCode
        End Get
        Set(ByVal Value As String)
            sPayCode = Value
        End Set
    End Property

    '** TEXT FILES *
    Public Property PayType() As String
        Get
            PayType = sPayType
        End Get
        Set(ByVal Value As String)
            sPayType = Value
        End Set
    End Property

    ''' <summary>
    ''' Only a flag. Toggling it never changes PayType.
    ''' </summary>
    Public Property PayTypeSetInImport() As Boolean
        Get
            PayTypeSetInImport = bPayTypeSetInImport
        End Get
        Set(ByVal Value As Boolean)
            bPayTypeSetInImport = Value
        End Set
    End Property

    Public Property DnBNORTBIPayType() As String
        Get
            DnBNORTBIPayType = sDnBNORTBIPayType
        End Get
        Set(ByVal Value As String)
            ' And evaluates both comparisons. Under Option Compare Text both ignore case, so "sg"
            ' and "gen" also satisfy the test.
            If sBANK_AccountCountryCode = "SG" And Value = "GEN" Then
                'This is a  SEPA
                ' SG is no SEPA country (IsSEPACountry, FindDomesticCurrency), so IsSEPA is not set here.
                sBANK_AccountCountryCode = "SG"
            End If
            ' The pay type is stored in every case, whether or not the branch above ran.
            sDnBNORTBIPayType = Value
        End Set
    End Property


    Public Property I_Account() As String
        Get
            I_Account = sI_Account
        End Get
        Set(ByVal Value As String)
            sI_Account = Value
        End Set
    End Property


    Public Property I_Name() As String
        Get
            I_Name = sI_Name
        End Get
        Set(ByVal Value As String)
            sI_Name = Value
        End Set
    End Property


    Public Property I_Adr1() As String
        Get
            I_Adr1 = sI_Adr1
        End Get
        Set(ByVal Value As String)
            sI_Adr1 = Value
        End Set
    End Property


    Public Property I_Adr2() As String
        Get
            I_Adr2 = sI_Adr2
        End Get
        Set(ByVal Value As String)
            sI_Adr2 = Value
        End Set
    End Property


    Public Property I_Adr3() As String
        Get
            I_Adr3 = sI_Adr3
        End Get
        Set(ByVal Value As String)
            sI_Adr3 = Value
        End Set
    End Property


    Public Property I_Zip() As String
        Get
            I_Zip = sI_Zip
        End Get
        Set(ByVal Value As String)
            sI_Zip = Value
        End Set
    End Property


    Public Property I_City() As String
        Get
            I_City = sI_City
        End Get
        Set(ByVal Value As String)
            sI_City = Value
        End Set
    End Property

    Public Property I_CountryCode() As String
        Get
            I_CountryCode = sI_CountryCode
        End Get
        Set(ByVal Value As String)
            sI_CountryCode = Value
        End Set
    End Property

    Public Property Structured() As Boolean
        Get
            Structured = bStructured
        End Get
        Set(ByVal Value As Boolean)
            bStructured = Value
        End Set
    End Property

    Public Property VB_ClientNo() As String
        Get
            VB_ClientNo = sVB_ClientNo
        End Get
        Set(ByVal Value As String)
            sVB_ClientNo = Value
        End Set
    End Property

    Public Property ExtraD1() As String 'Xokne t 1.02.08, betingelse er satt i fil OpusXML
        Get
            ExtraD1 = sExtraD1
        End Get
        Set(ByVal Value As String)
            sExtraD1 = Value
        End Set
    End Property

    Public Property ExtraD2() As String 'Xokne t 1.02.08, betingelse er satt i fil OpusXML
        Get
            ExtraD2 = sExtraD2
        End Get
        Set(ByVal Value As String)
            sExtraD2 = Value
        End Set
    End Property

    Public Property ExtraD3() As String 'Xokne t 1.02.08, betingelse er satt i fil OpusXML
        Get
            ExtraD3 = sExtraD3
        End Get
        Set(ByVal Value As String)
            sExtraD3 = Value
        End Set
    End Property

    Public Property ExtraD4() As String 'Xokne t 1.02.08, betingelse er satt i fil OpusXML
        Get
            ExtraD4 = sExtraD4
        End Get
        Set(ByVal Value As String)
            sExtraD4 = Value
        End Set
    End Property

    Public Property ExtraD5() As String 'Xokne t 1.02.08, betingelse er satt i fil OpusXML
        Get
            ExtraD5 = sExtraD5
        End Get
        Set(ByVal Value As String)
            sExtraD5 = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. This setter does not derive the local amount from another amount and a
    ''' rate.
    ''' </summary>
    Public Property MON_LocalAmount() As Double
        Get
            MON_LocalAmount = nMON_LocalAmount
        End Get
        Set(ByVal Value As Double)
            nMON_LocalAmount = Value
        End Set
    End Property

    Public Property MON_LocalCurrency() As String
        Get
            MON_LocalCurrency = sMON_LocalCurrency
        End Get
        Set(ByVal Value As String)
            sMON_LocalCurrency = Value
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

    Public Property MON_AccountCurrency() As String
        Get
            MON_AccountCurrency = sMON_AccountCurrency
        End Get
        Set(ByVal Value As String)
            sMON_AccountCurrency = Value
        End Set
    End Property

    Public Property MON_CreditAccountCurrency() As String
        Get
            MON_CreditAccountCurrency = sMON_CreditAccountCurrency
        End Get
        Set(ByVal Value As String)
            sMON_CreditAccountCurrency = Value
        End Set
    End Property

    Public Property MON_InvoiceAmount() As Double
        Get
            MON_InvoiceAmount = nMON_InvoiceAmount
        End Get
        Set(ByVal Value As Double)
            nMON_InvoiceAmount = Value
            ' Any assignment, 0 included, sets bAmountSetInvoice. Nothing in this class sets it
            ' back to False, and AmountSetInvoice only reads it.
            bAmountSetInvoice = True
        End Set
    End Property
    'Inserted 27.11.2019 - to be able tio change credit or not in BBs
    Public Property Credit() As Boolean
        Get
            ' Credit reads and writes bLocalCredit, so the property and field names differ. The
            ' flag starts False.
            Credit = bLocalCredit
        End Get
        Set(ByVal Value As Boolean)
            bLocalCredit = Value
        End Set
    End Property
    'End Inserted 27.11.2019

    Public Property MON_InvoiceCurrency() As String
        Get
            MON_InvoiceCurrency = sMON_InvoiceCurrency
        End Get
        Set(ByVal Value As String)
            sMON_InvoiceCurrency = Value
        End Set
    End Property

    Public Property MON_OriginallyPaidAmount() As Double
        Get
            MON_OriginallyPaidAmount = nMON_OriginallyPaidAmount
        End Get
        Set(ByVal Value As Double)
            nMON_OriginallyPaidAmount = Value
        End Set
    End Property

    Public Property MON_OriginallyPaidCurrency() As String
        Get
            MON_OriginallyPaidCurrency = sMON_OriginallyPaidCurrency
        End Get
        Set(ByVal Value As String)
            sMON_OriginallyPaidCurrency = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. The euro rate is not used to derive this amount here.
    ''' </summary>
    Public Property MON_EuroAmount() As Double
        Get
            MON_EuroAmount = nMON_EuroAmount
        End Get
        Set(ByVal Value As Double)
            nMON_EuroAmount = Value
        End Set
    End Property


    Public Property MON_AccountExchRate() As Double
        Get
            MON_AccountExchRate = nMON_AccountExchRate
        End Get
        Set(ByVal Value As Double)
            nMON_AccountExchRate = Value
        End Set
    End Property


    Public Property MON_LocalExchRate() As Double
        Get
            MON_LocalExchRate = nMON_LocalExchRate
        End Get
        Set(ByVal Value As Double)
            nMON_LocalExchRate = Value
        End Set
    End Property

    ''' <summary>
    ''' This flag is separate from MON_LocalExchRate. Assigning a rate does not set it, so code that
    ''' relies on the flag must set both.
    ''' </summary>
    Public Property MON_LocalExchRateSet() As Boolean
        Get
            MON_LocalExchRateSet = bMON_LocalExchRateSet
        End Get
        Set(ByVal Value As Boolean)
            bMON_LocalExchRateSet = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter, so only code inside Payment can change nMON_EuroExchRate. Until that
    ''' happens, callers read 0.
    ''' </summary>
    Public ReadOnly Property MON_EuroExchRate() As Double
        Get
            MON_EuroExchRate = nMON_EuroExchRate
        End Get
    End Property


    Public Property MON_ChargesAmount() As Double
        Get
            MON_ChargesAmount = nMON_ChargesAmount
        End Get
        Set(ByVal Value As Double)
            nMON_ChargesAmount = Value
        End Set
    End Property

    Public Property MON_ChargesAmountAbroad() As Double
        Get
            MON_ChargesAmountAbroad = nMON_ChargesAmountAbroad
        End Get
        Set(ByVal Value As Double)
            nMON_ChargesAmountAbroad = Value
        End Set
    End Property


    Public Property MON_ChargesCurrency() As String
        Get
            MON_ChargesCurrency = sMON_ChargesCurrency
        End Get
        Set(ByVal Value As String)
            sMON_ChargesCurrency = Value
        End Set
    End Property

    Public Property MON_ChargeMeDomestic() As Boolean
        Get
            MON_ChargeMeDomestic = bMON_ChargeMeDomestic
        End Get
        Set(ByVal Value As Boolean)
            bMON_ChargeMeDomestic = Value
        End Set
    End Property

    Public Property MON_ChargeMeAbroad() As Boolean
        Get
            MON_ChargeMeAbroad = bMON_ChargeMeAbroad
        End Get
        Set(ByVal Value As Boolean)
            bMON_ChargeMeAbroad = Value
        End Set
    End Property

    Public Property ERA_ExchRateAgreed() As Double
        Get
            ERA_ExchRateAgreed = nERA_ExchRateAgreed
        End Get
        Set(ByVal Value As Double)
            nERA_ExchRateAgreed = Value
        End Set
    End Property

    Public Property ERA_DealMadeWith() As String
        Get
            ERA_DealMadeWith = sERA_DealMadeWith
        End Get
        Set(ByVal Value As String)
            sERA_DealMadeWith = Value
        End Set
    End Property


    Public Property ERA_Date() As String
        Get
            ' Same as DATE_Payment: an unset dERA_Date reaches DateToString as Date's default
            ' value.
            ERA_Date = DateToString(dERA_Date)
        End Get
        Set(ByVal Value As String)
            ' Same check-then-convert order as DATE_Payment. Only the way the error is raised
            ' differs.
            If StringContainsValidDate(Value) Then
                dERA_Date = StringToDate(Value)
            Else
                ' Placeholders are filled in the order %1 field name, %2 class name, %3 rejected
                ' text. Because the rejected text goes in last, a "%1" or "%2" inside it is left
                ' as typed. This setter builds the message itself, while DATE_Payment and
                ' DATE_Value pass the three values to LRS.
                Err.Raise(30010, , Replace(Replace(Replace(LRS(30010), "%1", "ERA_Date"), "%2", "Payment"), "%3", Value))
            End If
        End Set
    End Property


    Public Property FRW_ForwardContractRate() As Double
        Get
            FRW_ForwardContractRate = nFRW_ForwardContractRate
        End Get
        Set(ByVal Value As Double)
            nFRW_ForwardContractRate = Value
        End Set
    End Property

    Public Property FRW_ForwardContractNo() As String
        Get
            FRW_ForwardContractNo = sFRW_ForwardContractNo
        End Get
        Set(ByVal Value As String)
            sFRW_ForwardContractNo = Value
        End Set
    End Property


    Public Property NOTI_NotificationMessageToBank() As String
        Get
            NOTI_NotificationMessageToBank = sNOTI_NotificationMessageToBank
        End Get
        Set(ByVal Value As String)
            sNOTI_NotificationMessageToBank = Value
        End Set
    End Property

    Public Property NOTI_NotificationType() As String
        Get
            NOTI_NotificationType = sNOTI_NotificationType
        End Get
        Set(ByVal Value As String)
            sNOTI_NotificationType = Value
        End Set
    End Property

    ''' <summary>
    ''' Short holds -32,768 to 32,767. A wider value fails with an overflow when it is converted for
    ''' this setter, before the field is touched.
    ''' </summary>
    Public Property NOTI_NotificationParty() As Short
        Get
            NOTI_NotificationParty = iNOTI_NotificationParty
        End Get
        Set(ByVal Value As Short)
            iNOTI_NotificationParty = Value
        End Set
    End Property

    Public Property NOTI_NotificationIdent() As String
        Get
            NOTI_NotificationIdent = sNOTI_NotificationIdent
        End Get
        Set(ByVal Value As String)
            sNOTI_NotificationIdent = Value
        End Set
    End Property

    Public Property NOTI_NotificationAttention() As String
        Get
            NOTI_NotificationAttention = sNOTI_NotificationAttention
        End Get
        Set(ByVal Value As String)
            sNOTI_NotificationAttention = Value
        End Set
    End Property


    Public Property BANK_SWIFTCode() As String
        Get
            BANK_SWIFTCode = sBANK_SWIFTCode
        End Get
        Set(ByVal Value As String)
            sBANK_SWIFTCode = Value
        End Set
    End Property

    '** TEXT AND XML *
    Public Property BANK_BranchType() As BabelFiles.BankBranchType
        Get
            BANK_BranchType = eBANK_BranchType
        End Get
        Set(ByVal Value As BabelFiles.BankBranchType)
            eBANK_BranchType = Value
        End Set
    End Property

    Public Property BANK_BranchNo() As String
        Get
            BANK_BranchNo = sBANK_BranchNo
        End Get
        Set(ByVal Value As String)
            sBANK_BranchNo = Value
        End Set
    End Property

    Public Property BANK_Name() As String
        Get
            BANK_Name = sBANK_Name
        End Get
        Set(ByVal Value As String)
            sBANK_Name = Value
        End Set
    End Property


    Public Property BANK_Adr1() As String
        Get
            BANK_Adr1 = sBANK_Adr1
        End Get
        Set(ByVal Value As String)
            sBANK_Adr1 = Value
        End Set
    End Property


    Public Property BANK_Adr2() As String
        Get
            BANK_Adr2 = sBANK_Adr2
        End Get
        Set(ByVal Value As String)
            sBANK_Adr2 = Value
        End Set
    End Property


    Public Property BANK_Adr3() As String
        Get
            BANK_Adr3 = sBANK_Adr3
        End Get
        Set(ByVal Value As String)
            sBANK_Adr3 = Value
        End Set
    End Property


    Public Property BANK_CountryCode() As String
        Get
            BANK_CountryCode = sBANK_CountryCode
        End Get
        Set(ByVal Value As String)
            sBANK_CountryCode = Value
        End Set
    End Property


    Public Property BANK_AccountCountryCode() As String
        Get
            BANK_AccountCountryCode = sBANK_AccountCountryCode
        End Get
        Set(ByVal Value As String)
            ' The pay-type setter reads this field when it runs, so assign the account country
            ' code before the pay type if that test should see the new code.
            sBANK_AccountCountryCode = Value
        End Set
    End Property


    Public Property BANK_SWIFTCodeCorrBank() As String
        Get
            BANK_SWIFTCodeCorrBank = sBANK_SWIFTCodeCorrBank
        End Get
        Set(ByVal Value As String)
            sBANK_SWIFTCodeCorrBank = Value
        End Set
    End Property

    Public Property BANK_BranchTypeCorrBank() As BabelFiles.BankBranchType
        Get
            BANK_BranchTypeCorrBank = eBANK_BranchTypeCorrBank
        End Get
        Set(ByVal Value As BabelFiles.BankBranchType)
            eBANK_BranchTypeCorrBank = Value
        End Set
    End Property

    Public Property BANK_BranchNoCorrBank() As String
        Get
            BANK_BranchNoCorrBank = sBANK_BranchNoCorrBank
        End Get
        Set(ByVal Value As String)
            sBANK_BranchNoCorrBank = Value
        End Set
    End Property


    Public Property BANK_NameAddressCorrBank1() As String
        Get
            BANK_NameAddressCorrBank1 = sBANK_NameAddressCorrBank1
        End Get
        Set(ByVal Value As String)
            sBANK_NameAddressCorrBank1 = Value
        End Set
    End Property


    Public Property BANK_NameAddressCorrBank2() As String
        Get
            BANK_NameAddressCorrBank2 = sBANK_NameAddressCorrBank2
        End Get
        Set(ByVal Value As String)
            sBANK_NameAddressCorrBank2 = Value
        End Set
    End Property


    Public Property BANK_NameAddressCorrBank3() As String
        Get
            BANK_NameAddressCorrBank3 = sBANK_NameAddressCorrBank3
        End Get
        Set(ByVal Value As String)
            sBANK_NameAddressCorrBank3 = Value
        End Set
    End Property


    Public Property BANK_NameAddressCorrBank4() As String
        Get
            BANK_NameAddressCorrBank4 = sBANK_NameAddressCorrBank4
        End Get
        Set(ByVal Value As String)
            sBANK_NameAddressCorrBank4 = Value
        End Set
    End Property


    Public Property BANK_CountryCodeCorrBank() As String
        Get
            BANK_CountryCodeCorrBank = sBANK_CountryCodeCorrBank
        End Get
        Set(ByVal Value As String)
            sBANK_CountryCodeCorrBank = Value
        End Set
    End Property


    Public Property BANK_I_SWIFTCode() As String
        Get
            BANK_I_SWIFTCode = sBANK_I_SWIFTCode
        End Get
        Set(ByVal Value As String)
            sBANK_I_SWIFTCode = Value
        End Set
    End Property

    Public Property BANK_I_BranchType() As BabelFiles.BankBranchType
        Get
            BANK_I_BranchType = eBANK_I_BranchType
        End Get
        Set(ByVal Value As BabelFiles.BankBranchType)
            eBANK_I_BranchType = Value
        End Set
    End Property


    Public Property BANK_I_Domestic() As Boolean
        Get
            BANK_I_Domestic = bBANK_I_Domestic
        End Get
        Set(ByVal Value As Boolean)
            bBANK_I_Domestic = Value
        End Set
    End Property

    Public Property ExtraI1() As String
        Get
            ExtraI1 = sExtraI1
        End Get
        Set(ByVal Value As String)
            sExtraI1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Friend, unlike ExtraI1. It is visible only inside this assembly and is not exposed to COM
    ''' clients of Payment_NET.Payment.
    ''' </summary>
    Friend Property ExtraI2() As String
        Get
            ExtraI2 = sExtraI2
        End Get
        Set(Value As String)
            sExtraI2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Friend like ExtraI2, so it is not reachable through the COM ProgId.
    ''' </summary>
    Friend Property ExtraI3() As String
        Get
            ExtraI3 = sExtraI3
        End Get
        Set(Value As String)
            sExtraI3 = Value
        End Set
    End Property
    'XOKNET - END END


    'XNET 12.01.2011
    Public Property VB_ProfileInUse() As Boolean
        Get
            ' VB_ProfileInUse reads and writes bProfileInUse, so the property and field names
            ' differ.
            VB_ProfileInUse = bProfileInUse
        End Get
        Set(ByVal Value As Boolean)
            bProfileInUse = Value
        End Set
    End Property

    ''' <summary>
    ''' Short range applies here too: values outside -32,768 to 32,767 overflow on conversion.
    ''' </summary>
    Public Property ImportFormat() As Short
        Get
            ImportFormat = iImportFormat
        End Get
        Set(ByVal Value As Short)
            iImportFormat = Value
        End Set
    End Property

    Public Property PaymentMethod() As BabelFiles.PaymentMethod
        Get
            PaymentMethod = ePaymentMethod
        End Get
        Set(ByVal Value As BabelFiles.PaymentMethod)
            ePaymentMethod = Value
        End Set
    End Property

    ''' <summary>
    ''' As a Double, whole-number IDs up to 9,007,199,254,740,992 (2^53) are held exactly. Above
    ''' that, neighbouring values can collapse into one.
    ''' </summary>
    Public Property Unique_PaymentID() As Double
        Get
            Unique_PaymentID = nUnique_PaymentID
        End Get
        Set(ByVal Value As Double)
            ' Assigned as given. The setter does not check that the value is unique.
            nUnique_PaymentID = Value
        End Set
    End Property

    Public Property PaymentCounter() As Double
        Get
            PaymentCounter = nPaymentCounter
        End Get
        Set(ByVal Value As Double)
            nPaymentCounter = Value
        End Set
    End Property


    Public Property Unique_ERPID() As String
        Get
            Unique_ERPID = sUnique_ERPID
        End Get
        Set(ByVal Value As String)
            sUnique_ERPID = Value
        End Set
    End Property


    Public Property MATCH_MatchingIDAgainstObservationAccount() As String
        Get
            MATCH_MatchingIDAgainstObservationAccount = sMATCH_MatchingIDAgainstObservationAccount
        End Get
        Set(ByVal Value As String)
            sMATCH_MatchingIDAgainstObservationAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' Short range: a file id above 32,767 cannot be stored here.
    ''' </summary>
    Public Property VB_FilenameOut_ID() As Short
        Get
            VB_FilenameOut_ID = iFilenameOut_ID
        End Get
        Set(ByVal Value As Short)
            ' PaymentIsAccordingToQualifiers compares this value with iFormat_IDQualifier when it
            ' chooses the output file.
            iFilenameOut_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' The output file of the account's client in file setup iFileSetup_ID (as an import finds it).
    ''' </summary>
    Public Function VB_SetFilenameOut_ID(ByRef sI_Account As String, ByRef sOwnRef As String, ByRef oProfile As Profile, ByRef iFileSetup_ID As Short) As Short
        ' FileSetup_ID is given iFileSetup_ID before CheckAccountNo runs, and the function returns
        ' CheckAccountNo's result as a Short. All parameters are ByRef, so the called code can
        ' change the caller's variables.
        FileSetup_ID(iFileSetup_ID)
        ' Here sI_Account and oProfile are the parameters, not the fields with the same names, so
        ' the call uses what the caller passed in.
        VB_SetFilenameOut_ID = CheckAccountNo(sI_Account, sOwnRef, oProfile)
    End Function

    Public Property VoucherNo() As String
        Get
            VoucherNo = sVoucherNo
        End Get
        Set(ByVal Value As String)
            sVoucherNo = Value
        End Set
    End Property

    Public Property VoucherType() As String
        Get
            VoucherType = sVoucherType
        End Get
        Set(ByVal Value As String)
            sVoucherType = Value
        End Set
    End Property

    ''' <summary>
    ''' VB_WritePaymentAmountIfOpen reads and writes bWritePaymentAmountIfOpen with no other effect.
    ''' </summary>
    Public Property VB_WritePaymentAmountIfOpen() As Boolean
        Get
            VB_WritePaymentAmountIfOpen = bWritePaymentAmountIfOpen
        End Get
        Set(ByVal Value As Boolean)
            bWritePaymentAmountIfOpen = Value
        End Set
    End Property

    Public Property OmitExport() As Boolean
        Get
            OmitExport = bOmitExport
        End Get
        Set(ByVal Value As Boolean)
            bOmitExport = Value
        End Set
    End Property
    Public Property SpecialMark() As Boolean
        Get
            SpecialMark = bSpecialMark
        End Get
        Set(ByVal Value As Boolean)
            bSpecialMark = Value
        End Set
    End Property
    Public Property DoNotShow() As Boolean
        Get
            DoNotShow = bDoNotShow
        End Get
        Set(ByVal Value As Boolean)
            bDoNotShow = Value
        End Set
    End Property
    Public Property VB_ObservationAccount() As String
        Get
            VB_ObservationAccount = sVB_ObservationAccount
        End Get
        Set(ByVal Value As String)
            sVB_ObservationAccount = Value
        End Set
    End Property

    Public ReadOnly Property UserID() As String
        Get
            ' Read-only from outside. sUserID is Nothing until code inside Payment assigns it.
            UserID = sUserID
        End Get
    End Property


    ''' <summary>
    ''' Writing False makes an exported payment eligible again under the exported check in
    ''' PaymentIsAccordingToQualifiers.
    ''' </summary>
    Public Property Exported() As Boolean
        Get
            Exported = bExported
        End Get
        Set(ByVal Value As Boolean)
            bExported = Value
        End Set
    End Property


    Public Property MATCH_Matched() As BabelFiles.MatchStatus
        Get
            MATCH_Matched = eMATCH_Matched
        End Get
        Set(ByVal Value As BabelFiles.MatchStatus)
            eMATCH_Matched = Value
        End Set
    End Property

    Public ReadOnly Property MATCH_ErrorText() As String
        Get
            ' Read-only from outside. Only code inside Payment can fill sMATCH_ErrorText, and
            ' until then it reads Nothing.
            MATCH_ErrorText = sMATCH_ErrorText
        End Get
    End Property

    Public Property MATCH_HowMatched() As String
        Get
            MATCH_HowMatched = sMATCH_HowMatched
        End Get
        Set(ByVal Value As String)
            sMATCH_HowMatched = Value
        End Set
    End Property
    Public Property MATCH_UseOriginalAmountInMatching() As Boolean
        Get
            MATCH_UseOriginalAmountInMatching = bMATCH_UseOriginalAmountInMatching
        End Get
        Set(ByVal Value As Boolean)
            bMATCH_UseOriginalAmountInMatching = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given. The setter does not check for negative values.
    ''' </summary>
    Public Property MATCH_DifferenceAllowed() As Double
        Get
            MATCH_DifferenceAllowed = nMATCH_DifferenceAllowed
        End Get
        Set(ByVal Value As Double)
            nMATCH_DifferenceAllowed = Value
        End Set
    End Property

    Public Property Cargo() As Cargo
        Get
            Cargo = oCargo
        End Get
        Set(ByVal Value As Cargo)
            oCargo = Value
        End Set
    End Property
    Public Property VB_Client() As Client
        Get
            VB_Client = oClient
        End Get
        Set(ByVal Value As Client)
            oClient = Value
        End Set
    End Property
    ''' <summary>
    ''' There is no getter, so the worksheet cannot be read back through this property.
    ''' </summary>
    Friend WriteOnly Property objXLSheet() As Microsoft.Office.Interop.Excel.Worksheet
        Set(ByVal Value As Microsoft.Office.Interop.Excel.Worksheet)
            oXLWSheet = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only in the same way as objXLSheet, and Friend, so only code in this assembly can set
    ''' it.
    ''' </summary>
    Friend WriteOnly Property Mapping() As Mapping
        Set(ByVal Value As Mapping)
            oMapping = Value
        End Set
    End Property
    Public Property MergeThis() As Boolean
        Get
            MergeThis = bMergeThis
        End Get
        Set(ByVal Value As Boolean)
            bMergeThis = Value
        End Set
    End Property
    Public Property MergeID() As Double
        Get
            MergeID = nMergeID
        End Get
        Set(ByVal Value As Double)
            nMergeID = Value
        End Set
    End Property
    Public Property MergeCriteria() As String
        Get
            ' With Option Strict Off the Object field converts to String implicitly here, where
            ' PurposeCode uses an explicit CStr. The conversion happens at this point on every
            ' read.
            MergeCriteria = sMergeCriteria
        End Get
        Set(ByVal Value As String)
            ' The String value goes into an Object field. Only this setter writes it, so it stays
            ' a String.
            sMergeCriteria = Value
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
    Public Property Visma_DatabaseName() As String
        Get
            Visma_DatabaseName = sVisma_DatabaseName
        End Get
        Set(ByVal Value As String)
            sVisma_DatabaseName = Value
        End Set
    End Property
    Public Property Visma_StatusCode() As String
        Get
            Visma_StatusCode = sVisma_Statuscode
        End Get
        Set(ByVal Value As String)
            sVisma_Statuscode = Value
        End Set
    End Property
    Public Property StatusSplittedFreetext() As Short
        Get
            StatusSplittedFreetext = iStatusSplittedFreetext
        End Get
        Set(ByVal Value As Short)
            iStatusSplittedFreetext = Value
        End Set
    End Property
    Public Property XMLnodInfo() As System.Xml.XmlNode
        Get
            XMLnodInfo = nodInfo
        End Get
        Set(ByVal Value As System.Xml.XmlNode)
            nodInfo = Value
        End Set
    End Property
    Public Property MATCH_DifferenceExact() As Boolean
        Get
            MATCH_DifferenceExact = bMATCH_DifferenceExact
        End Get
        Set(ByVal Value As Boolean)
            bMATCH_DifferenceExact = Value
        End Set
    End Property
    Public Property MATCH_InvoiceDescription() As String
        Get
            MATCH_InvoiceDescription = sInvoiceDescription
        End Get
        Set(ByVal Value As String)
            sInvoiceDescription = Value
        End Set
    End Property
    Public Property MATCH_NoOfLeadingZeros() As Short
        Get
            MATCH_NoOfLeadingZeros = iNoOfLeadingZeros
        End Get
        Set(ByVal Value As Short)
            iNoOfLeadingZeros = Value
        End Set
    End Property
    ''' <summary>
    ''' Number of possible invoices in aPossibleInvoiceNos; 0 while row 1 of column 0 holds "*".
    ''' </summary>
    Public ReadOnly Property MATCH_PossibleNumberOfInvoices() As Integer
        Get
            ' If row 1 of column 0 is "*", the result is 0 however many columns exist. A Nothing
            ' in that cell is not equal to "*", so the column count is returned instead.
            If aPossibleInvoiceNos(1, 0) = "*" Then
                MATCH_PossibleNumberOfInvoices = 0
            Else
                ' Counts columns, not filled ones. For an array allocated as (30, 4), UBound(…, 2)
                ' is 4 and the result is 5, whatever the cells hold.
                MATCH_PossibleNumberOfInvoices = UBound(aPossibleInvoiceNos, 2) + 1
            End If
        End Get
    End Property
    ''' <summary>
    ''' The MATCH_ properties below read and write one row of the current possible invoice, the
    ''' column lInvoiceCounter of aPossibleInvoiceNos, in the rows MATCH_SaveData reads them from.
    ''' </summary>
    Public Property MATCH_InvoiceNumber() As String
        Get
            ' Reads row 0 of the current column. While the array is still Nothing this throws
            ' NullReferenceException.
            MATCH_InvoiceNumber = aPossibleInvoiceNos(0, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(0, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_InvoiceIndex() As Integer
        Get
            ' Val reads the leading number and stops at the first character it cannot use, so
            ' "12abc" gives 12 and "" gives 0. The Double is then converted to Integer with
            ' round-half-to-even, so "2.5" gives 2.
            MATCH_InvoiceIndex = Val(aPossibleInvoiceNos(1, lInvoiceCounter))
        End Get
        Set(ByVal Value As Integer)
            ' Str puts a space before a non-negative number, which Trim removes: 7 becomes " 7"
            ' and is stored as "7". Writing any index into column 0 replaces a "*" marker, after
            ' which MATCH_PossibleNumberOfInvoices counts columns instead of returning 0.
            aPossibleInvoiceNos(1, lInvoiceCounter) = Trim(Str(Value))
        End Set
    End Property
    Public Property MATCH_InvoiceCustomerNo() As String
        Get
            MATCH_InvoiceCustomerNo = aPossibleInvoiceNos(2, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(2, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_InvoiceAmount() As Double
        Get
            ' Val uses "." as the decimal separator whatever the culture, which matches what the
            ' setter writes. A stored "1234.5" reads back as 1234.5.
            MATCH_InvoiceAmount = Val(aPossibleInvoiceNos(3, lInvoiceCounter))
        End Get
        Set(ByVal Value As Double)
            ' Str always writes "." as the decimal separator: 1234.5 is stored as "1234.5" and -20
            ' as "-20". Very large or small values may be written in exponent form, which Val also
            ' reads back.
            aPossibleInvoiceNos(3, lInvoiceCounter) = Trim(Str(Value))
        End Set
    End Property
    Public Property MATCH_Currency() As String
        Get
            MATCH_Currency = aPossibleInvoiceNos(4, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(4, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_ClientNo() As String
        Get
            MATCH_ClientNo = aPossibleInvoiceNos(5, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(5, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_MyField() As String
        Get
            MATCH_MyField = aPossibleInvoiceNos(6, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(6, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Freetext() As String
        Get
            MATCH_Freetext = aPossibleInvoiceNos(7, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(7, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_InvoiceGLAccount() As String
        Get
            MATCH_InvoiceGLAccount = aPossibleInvoiceNos(8, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(8, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_InvoiceMatchID() As String
        Get
            MATCH_InvoiceMatchID = aPossibleInvoiceNos(9, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(9, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_InvoiceAKontoID() As String
        Get
            MATCH_InvoiceAKontoID = aPossibleInvoiceNos(10, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(10, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_InvoiceVendorNo() As String
        Get
            MATCH_InvoiceVendorNo = aPossibleInvoiceNos(12, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(12, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_PartlyPaid() As String
        Get
            MATCH_PartlyPaid = aPossibleInvoiceNos(13, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(13, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Extra1() As String
        Get
            MATCH_Extra1 = aPossibleInvoiceNos(14, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(14, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_InvoiceERPName() As String
        Get
            MATCH_InvoiceERPName = aPossibleInvoiceNos(15, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(15, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_ThisPatternIsKID() As String
        Get
            MATCH_ThisPatternIsKID = aPossibleInvoiceNos(16, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(16, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_DiscountAmount() As Double
        Get
            ' Same Val and Str round trip as MATCH_InvoiceAmount. A cell holding non-numeric text
            ' reads as 0.
            MATCH_DiscountAmount = Val(aPossibleInvoiceNos(17, lInvoiceCounter))
        End Get
        Set(ByVal Value As Double)
            aPossibleInvoiceNos(17, lInvoiceCounter) = Trim(Str(Value))
        End Set
    End Property
    Public Property MATCH_MyField2() As String
        Get
            MATCH_MyField2 = aPossibleInvoiceNos(18, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(18, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_MyField3() As String
        Get
            MATCH_MyField3 = aPossibleInvoiceNos(19, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(19, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Dim1() As String
        Get
            MATCH_Dim1 = aPossibleInvoiceNos(20, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(20, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Dim2() As String
        Get
            MATCH_Dim2 = aPossibleInvoiceNos(21, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(21, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Dim3() As String
        Get
            MATCH_Dim3 = aPossibleInvoiceNos(22, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(22, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Dim4() As String
        Get
            MATCH_Dim4 = aPossibleInvoiceNos(23, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(23, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Dim5() As String
        Get
            MATCH_Dim5 = aPossibleInvoiceNos(24, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(24, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Dim6() As String
        Get
            MATCH_Dim6 = aPossibleInvoiceNos(25, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(25, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Dim7() As String
        Get
            MATCH_Dim7 = aPossibleInvoiceNos(26, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(26, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Dim8() As String
        Get
            MATCH_Dim8 = aPossibleInvoiceNos(27, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(27, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Dim9() As String
        Get
            MATCH_Dim9 = aPossibleInvoiceNos(28, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(28, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_Dim10() As String
        Get
            MATCH_Dim10 = aPossibleInvoiceNos(29, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(29, lInvoiceCounter) = Value
        End Set
    End Property
    Public Property MATCH_BackPaymentAccount() As String
        Get
            ' Row 30 is the highest row these properties use, so the array's first dimension must
            ' reach at least 30 for this property to work.
            MATCH_BackPaymentAccount = aPossibleInvoiceNos(30, lInvoiceCounter)
        End Get
        Set(ByVal Value As String)
            aPossibleInvoiceNos(30, lInvoiceCounter) = Value
        End Set
    End Property

#End Region


    ''' <summary>
    ''' True when this payment belongs to output file iFormat_IDQualifier, with the same rules as
    ''' Batch.BatchContainsPaymentsAccordingToQualifiers: an exported payment is skipped when
    ''' bCheckIfAlreadyExported is set, and in multi-file mode the client number and the own
    ''' reference after "&?" in REF_Own must also match.
    ''' </summary>
    Public Function PaymentIsAccordingToQualifiers(ByRef iFormat_IDQualifier As Short, ByRef bMultiFiles As Boolean, ByRef sClientNoQualifier As String, ByRef bCheckIfAlreadyExported As Boolean, Optional ByRef sOwnRefQualifier As String = "") As Boolean
        ' Stays "" when REF_Own has no "&?". In multi-file mode such a payment therefore matches
        ' only an empty own-reference qualifier, which is the default.
        Dim sOwnRef As String = ""

        ' Exported payments are rejected before any other test. Both operands are plain Booleans,
        ' so And gives the same result as AndAlso.
        If bCheckIfAlreadyExported And bExported Then
            Return False
        End If
        ' Checked next, so a payment with a different output-file id is rejected even when export
        ' checking is off.
        If iFilenameOut_ID <> iFormat_IDQualifier Then
            Return False
        End If
        ' In single-file mode the file id alone decides, and the client number and own reference
        ' are not examined.
        If Not bMultiFiles Then
            Return True
        End If
        ' Under Option Compare Text this ignores case. An unset client number equals an empty
        ' qualifier, because VB treats Nothing and "" alike here.
        If sVB_ClientNo <> sClientNoQualifier Then
            Return False
        End If
        ' InStr returns the 1-based position or 0, and with Option Strict Off any non-zero
        ' position counts as True. Only the first "&?" is used.
        If InStr(sREF_Own, "&?") Then
            ' Skips the marker's two characters. For "INV77&?AB12", Len is 11 and InStr gives 6,
            ' so Right takes 11 - 6 - 1 = 4 characters, "AB12". If REF_Own ends with "&?", the
            ' count is 0 and sOwnRef is "".
            sOwnRef = Right(sREF_Own, Len(sREF_Own) - InStr(sREF_Own, "&?") - 1)
        End If
        ' Case-insensitive under Option Compare Text, so an extracted "ab12" matches a qualifier
        ' of "AB12".
        Return sOwnRef = sOwnRefQualifier
    End Function
End Class
