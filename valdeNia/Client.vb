''' <summary>
''' Holds one client's settings and its accounts. Load copies a data-reader row into private fields,
''' column by column, then queries the Account table for the same company and client and fills a
''' fresh Accounts collection, which the Accounts property exposes. The constructor gives nearly
''' every field a starting value first, so a null column leaves that value in place. The two period
''' fields are the exception: on a null column they fall back to the current year and month. Most
''' properties are plain get/set pairs over the fields, but Status merges each new value with the
''' stored one instead of overwriting it. Load needs a reader already positioned on a row and an
''' open connection that can run the account query.
''' </summary>
<System.Runtime.InteropServices.ProgId("Client_NET.Client")> Public Class Client
    ''' <summary>
    ''' Public field that the Index property also wraps, so callers can reach the same value either
    ''' way; the constructor does not set it, so it starts at zero.
    ''' </summary>
    Public nIndex As Double
    ''' <summary>
    ''' Created on demand by the Accounts getter and replaced by a brand-new collection on every
    ''' call to Load.
    ''' </summary>
    Private oAccounts As Accounts
    ''' <summary>
    ''' Starts at -1 from the constructor; Load fills it from reader column 0 with no null check.
    ''' </summary>
    Private nCLientFormat_ID As Double
    ''' <summary>
    ''' Starts at -1; Load reads it from column 1, and the account query in Load filters on it
    ''' through the Client_ID property.
    ''' </summary>
    Private nClient_ID As Double
    Private iFormatIn As Short
    Private iFormatOut As Short
    ''' <summary>
    ''' Not set by the constructor, so it stays at the Double default of zero when column 5 is null.
    ''' </summary>
    Private nSeqnoTotal As Double
    Private sOwnRefText As String
    Private sName As String
    Private bOutgoing As Boolean
    Private sCountryCode As String
    Private sCity As String
    Private sCompNo As String
    Private sDivision As String
    Private sClientNo As String
    ''' <summary>
    ''' The three notification fields start at -1 and are read with GetInt16, unlike the other
    ''' numeric columns, which use GetInt32.
    ''' </summary>
    Private iNotification2 As Short
    Private iNotification1 As Short
    Private iNotification3 As Short
    Private sImportKID2 As String
    Private sImportKID1 As String
    Private sImportKID3 As String
    Private sExportKID As String
    Private sNoMatchAccount As String
    Private iNoMatchAccountType As Short
    Private sRoundingsAccount As String
    Private iRoundingsAccountType As Short
    Private sChargesAccount As String
    Private iChargesAccountType As Short
    Private sAkontoPattern As String
    Private iAkontoPatternType As Short
    Private sMatchPattern As String
    Private iMatchPatternType As Short
    Private sGLPattern As String
    Private iGLPatternType As Short
    Private sVoucherNo As String
    Private sVoucherType As String

    ''' <summary>
    ''' The two changed flags start False; Load does not touch them, so only callers of the
    ''' VoucherNo1Changed and VoucherNo2Changed properties set them.
    ''' </summary>
    Private bVoucherNo1Changed As Boolean
    Private sVoucherNo2 As String
    Private sVoucherType2 As String
    Private bVoucherNo2Changed As Boolean
    Private iHowToAddVoucherNo As Short
    Private bAddVoucherNoBeforeOCR As Boolean
    Private bAddCounterToVoucherNo As Boolean
    ''' <summary>
    ''' Set to zero by the constructor and otherwise only through tmpFlag; Load does not read it.
    ''' </summary>
    Private itmpFlag As Short
    ''' <summary>
    ''' iBB_Year and iBB_Period take today's year and month both at construction and in Load when
    ''' their columns are null, so they are never left at zero by either path.
    ''' </summary>
    Private iBB_Year As Short
    Private iBB_Period As Short
    Private iKIDStart As Short
    Private iKIDLength As Short
    Private sKIDValue As String
    Private iDBProfile_ID As Short
    ''' <summary>
    ''' Written only through the Status setter's merge rules and reset to NoChange by the
    ''' constructor.
    ''' </summary>
    Private eStatus As Profile.CollectionStatus
    ''' <summary>
    ''' Defaults to 90 and is replaced by column 45 when that column is not null.
    ''' </summary>
    Private iHistoryDelDays As Integer

    Private bSEPASingle As Boolean
    Private bUseStateBankText As Boolean
    Private bEndToEndRefFromPelnoVik As Boolean
    Private sMsgID_Variable As String
    Private iValidationLevel As Integer
    Private bSavePaymentData As Boolean
    Private bAdjustForSchemaValidation As Boolean
    ''' <summary>
    ''' Initialised here and again by the constructor through the SocialSecurityNo property, so a
    ''' fresh object holds an empty string either way.
    ''' </summary>
    Private sSocialSecurityNo As String = ""

    ''' <summary>
    ''' These flags are False both here and in the constructor; Load overwrites them from columns 53
    ''' to 62 and 64 when those are not null.
    ''' </summary>
    Private bAdjustToBBANNorway As Boolean = False
    Private bAdjustToBBANSweden As Boolean = False
    Private bAdjustToBBANDenmark As Boolean = False
    Private bUseDifferentInvoiceAndPaymentCurrency As Boolean = False
    Private bISOSplitOCR As Boolean = False
    Private bISOSplitOCRWithCredits As Boolean = False
    Private bISOSRedoFreetextToStruct As Boolean = False
    Private bISODoNotGroup As Boolean = False
    Private bISORemoveBICInSEPA As Boolean = False
    Private bISOUseTransferCurrency As Boolean = False
    Private bISOAdjustOverdueDates As Boolean = False

    ''' <summary>
    ''' Lazily creates the collection, so the getter does not hand back Nothing: even after Accounts
    ''' is set to Nothing, the next read creates an empty Accounts.
    ''' </summary>
    Public Property Accounts() As Accounts
        Get
            ' Keeps callers from getting Nothing when Load has not run yet.
            If oAccounts Is Nothing Then
                oAccounts = New Accounts
            End If
            Accounts = oAccounts
        End Get
        Set(ByVal Value As Accounts)
            oAccounts = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the public nIndex field, so both paths see the same number.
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
    ''' Returns -1 until Load or a caller sets it.
    ''' </summary>
    Public Property ClientFormat_ID() As Double
        Get
            ClientFormat_ID = nCLientFormat_ID
        End Get
        Set(ByVal Value As Double)
            nCLientFormat_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Load concatenates this Double into the account SQL, so a value of 12 becomes the text
    ''' Client_ID=12 in the WHERE clause.
    ''' </summary>
    Public Property Client_ID() As Double
        Get
            Client_ID = nClient_ID
        End Get
        Set(ByVal Value As Double)
            nClient_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Load fills this from column 3 with GetInt32, narrowed to Short on assignment, so the stored
    ''' value must fit the Short range.
    ''' </summary>
    Public Property FormatIn() As Short
        Get
            FormatIn = iFormatIn
        End Get
        Set(ByVal Value As Short)
            iFormatIn = Value
        End Set
    End Property

    Public Property FormatOut() As Short
        Get
            FormatOut = iFormatOut
        End Get
        Set(ByVal Value As Short)
            iFormatOut = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by nSeqnoTotal, which Load fills from an Int32 column and widens to Double.
    ''' </summary>
    Public Property SeqNoTotal() As Double
        Get
            SeqNoTotal = nSeqnoTotal
        End Get
        Set(ByVal Value As Double)
            nSeqnoTotal = Value
        End Set
    End Property

    ''' <summary>
    ''' Load trims the database text before storing it, so leading and trailing spaces from the
    ''' column never reach this property.
    ''' </summary>
    Public Property OwnRefText() As String
        Get
            OwnRefText = sOwnRefText
        End Get
        Set(ByVal Value As String)
            sOwnRefText = Value
        End Set
    End Property
    Public Property Outgoing() As Boolean
        Get
            Outgoing = bOutgoing
        End Get
        Set(ByVal Value As Boolean)
            bOutgoing = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = sName
        End Get
        Set(ByVal Value As String)
            sName = Value
        End Set
    End Property


    Public Property City() As String
        Get
            City = sCity
        End Get
        Set(ByVal Value As String)
            sCity = Value
        End Set
    End Property
    Public Property CountryCode() As String
        Get
            CountryCode = sCountryCode
        End Get
        Set(ByVal Value As String)
            sCountryCode = Value
        End Set
    End Property

    Public Property CompNo() As String
        Get
            CompNo = sCompNo
        End Get
        Set(ByVal Value As String)
            sCompNo = Value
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

    Public Property ClientNo() As String
        Get
            ClientNo = sClientNo
        End Get
        Set(ByVal Value As String)
            sClientNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts at -1 and is filled from column 13 by Load.
    ''' </summary>
    Public Property Notification1() As Short
        Get
            Notification1 = iNotification1
        End Get
        Set(ByVal Value As Short)
            iNotification1 = Value
        End Set
    End Property

    Public Property Notification2() As Short
        Get
            Notification2 = iNotification2
        End Get
        Set(ByVal Value As Short)
            iNotification2 = Value
        End Set
    End Property

    Public Property Notification3() As Short
        Get
            Notification3 = iNotification3
        End Get
        Set(ByVal Value As Short)
            iNotification3 = Value
        End Set
    End Property

    ''' <summary>
    ''' The three ImportKID values come from columns 16 to 18 and start as empty strings.
    ''' </summary>
    Public Property ImportKID1() As String
        Get
            ImportKID1 = sImportKID1
        End Get
        Set(ByVal Value As String)
            sImportKID1 = Value
        End Set
    End Property
    Public Property ImportKID2() As String
        Get
            ImportKID2 = sImportKID2
        End Get
        Set(ByVal Value As String)
            sImportKID2 = Value
        End Set
    End Property
    Public Property ImportKID3() As String
        Get
            ImportKID3 = sImportKID3
        End Get
        Set(ByVal Value As String)
            sImportKID3 = Value
        End Set
    End Property

    Public Property ExportKID() As String
        Get
            ExportKID = sExportKID
        End Get
        Set(ByVal Value As String)
            sExportKID = Value
        End Set
    End Property

    ''' <summary>
    ''' Pairs with NoMatchAccountType; the account text starts empty and the type starts at -1, and
    ''' Load fills them from columns 20 and 21.
    ''' </summary>
    Public Property NoMatchAccount() As String
        Get
            NoMatchAccount = sNoMatchAccount
        End Get
        Set(ByVal Value As String)
            sNoMatchAccount = Value
        End Set
    End Property

    Public Property NoMatchAccountType() As Short
        Get
            NoMatchAccountType = iNoMatchAccountType
        End Get
        Set(ByVal Value As Short)
            iNoMatchAccountType = Value
        End Set
    End Property

    ''' <summary>
    ''' Paired with RoundingsAccountType; Load fills them from columns 22 and 23.
    ''' </summary>
    Public Property RoundingsAccount() As String
        Get
            RoundingsAccount = sRoundingsAccount
        End Get
        Set(ByVal Value As String)
            sRoundingsAccount = Value
        End Set
    End Property

    Public Property RoundingsAccountType() As Short
        Get
            RoundingsAccountType = iRoundingsAccountType
        End Get
        Set(ByVal Value As Short)
            iRoundingsAccountType = Value
        End Set
    End Property


    ''' <summary>
    ''' Paired with ChargesAccountType; Load fills them from columns 24 and 25.
    ''' </summary>
    Public Property ChargesAccount() As String
        Get
            ChargesAccount = sChargesAccount
        End Get
        Set(ByVal Value As String)
            sChargesAccount = Value
        End Set
    End Property

    Public Property ChargesAccountType() As Short
        Get
            ChargesAccountType = iChargesAccountType
        End Get
        Set(ByVal Value As Short)
            iChargesAccountType = Value
        End Set
    End Property

    ''' <summary>
    ''' The pattern strings and their type codes come from columns 26 to 31 in the order Akonto,
    ''' Match, GL, with each type starting at -1.
    ''' </summary>
    Public Property AkontoPattern() As String
        Get
            AkontoPattern = sAkontoPattern
        End Get
        Set(ByVal Value As String)
            sAkontoPattern = Value
        End Set
    End Property

    Public Property AkontoPatternType() As Short
        Get
            AkontoPatternType = iAkontoPatternType
        End Get
        Set(ByVal Value As Short)
            iAkontoPatternType = Value
        End Set
    End Property
    Public Property MatchPattern() As String
        Get
            MatchPattern = sMatchPattern
        End Get
        Set(ByVal Value As String)
            sMatchPattern = Value
        End Set
    End Property

    Public Property MatchPatternType() As Short
        Get
            MatchPatternType = iMatchPatternType
        End Get
        Set(ByVal Value As Short)
            iMatchPatternType = Value
        End Set
    End Property

    Public Property GLPattern() As String
        Get
            GLPattern = sGLPattern
        End Get
        Set(ByVal Value As String)
            sGLPattern = Value
        End Set
    End Property


    ''' <summary>
    ''' Load fills VoucherNo, VoucherType, VoucherNo2 and VoucherType2 from columns 32 to 35.
    ''' </summary>
    Public Property VoucherNo() As String
        Get
            VoucherNo = sVoucherNo
        End Get
        Set(ByVal Value As String)
            sVoucherNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Not loaded from the database; only this setter and the constructor change it.
    ''' </summary>
    Public Property VoucherNo1Changed() As Boolean
        Get
            VoucherNo1Changed = bVoucherNo1Changed
        End Get
        Set(ByVal Value As Boolean)
            bVoucherNo1Changed = Value
        End Set
    End Property
    Public Property AddVoucherNoBeforeOCR() As Boolean
        Get
            AddVoucherNoBeforeOCR = bAddVoucherNoBeforeOCR
        End Get
        Set(ByVal Value As Boolean)
            bAddVoucherNoBeforeOCR = Value
        End Set
    End Property
    ''' <summary>
    ''' Column 38 feeds this flag; it defaults to False.
    ''' </summary>
    Public Property AddCounterToVoucherNo() As Boolean
        Get
            AddCounterToVoucherNo = bAddCounterToVoucherNo
        End Get
        Set(ByVal Value As Boolean)
            bAddCounterToVoucherNo = Value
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

    Public Property VoucherNo2() As String
        Get
            VoucherNo2 = sVoucherNo2
        End Get
        Set(ByVal Value As String)
            sVoucherNo2 = Value
        End Set
    End Property

    Public Property VoucherType2() As String
        Get
            VoucherType2 = sVoucherType2
        End Get
        Set(ByVal Value As String)
            sVoucherType2 = Value
        End Set
    End Property
    Public Property VoucherNo2Changed() As Boolean
        Get
            VoucherNo2Changed = bVoucherNo2Changed
        End Get
        Set(ByVal Value As Boolean)
            bVoucherNo2Changed = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at -1 and is read from column 36.
    ''' </summary>
    Public Property HowToAddVoucherNo() As Short
        Get
            HowToAddVoucherNo = iHowToAddVoucherNo
        End Get
        Set(ByVal Value As Short)
            iHowToAddVoucherNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Only this property and the constructor touch the backing field.
    ''' </summary>
    Public Property tmpFlag() As Short
        Get
            tmpFlag = itmpFlag
        End Get
        Set(ByVal Value As Short)
            itmpFlag = Value
        End Set
    End Property

    Public Property GLPatternType() As Short
        Get
            GLPatternType = iGLPatternType
        End Get
        Set(ByVal Value As Short)
            iGLPatternType = Value
        End Set
    End Property

    ''' <summary>
    ''' KIDStart and KIDLength both default to -1 and come from columns 40 and 41, while KIDValue
    ''' comes from column 42.
    ''' </summary>
    Public Property KIDStart() As Short
        Get
            KIDStart = iKIDStart
        End Get
        Set(ByVal Value As Short)
            iKIDStart = Value
        End Set
    End Property
    Public Property KIDLength() As Short
        Get
            KIDLength = iKIDLength
        End Get
        Set(ByVal Value As Short)
            iKIDLength = Value
        End Set
    End Property
    Public Property KIDValue() As String
        Get
            KIDValue = sKIDValue
        End Get
        Set(ByVal Value As String)
            sKIDValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Read from column 39 with GetInt32 and narrowed to Short, so it must fit the Short range.
    ''' </summary>
    Public Property DBProfile_ID() As Short
        Get
            DBProfile_ID = iDBProfile_ID
        End Get
        Set(ByVal Value As Short)
            iDBProfile_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter combines the incoming value with the stored one, so the result depends on what
    ''' was set before and not only on Value.
    ''' </summary>
    Public Property Status() As Profile.CollectionStatus
        Get
            Status = eStatus
        End Get
        Set(ByVal Value As Profile.CollectionStatus)

            ' Low value = low priority ;-)
            If Value = Profile.CollectionStatus.NoChange Then
                ' Setting NoChange resets the status outright; the final comparison below cannot
                ' raise it again because NoChange is not greater than itself.
                eStatus = Profile.CollectionStatus.NoChange
            End If
            ' SeqNoChange on top of NoChange becomes SeqNoChange, and SeqNoChange on top of
            ' ChangeUnder becomes Changed, which merges the two kinds of change.
            If Value = Profile.CollectionStatus.SeqNoChange Then
                If eStatus = Profile.CollectionStatus.NoChange Then
                    eStatus = Profile.CollectionStatus.SeqNoChange
                ElseIf eStatus = Profile.CollectionStatus.ChangeUnder Then
                    eStatus = Profile.CollectionStatus.Changed
                End If
            End If

            ' The mirror case: ChangeUnder on top of NoChange becomes ChangeUnder, and ChangeUnder
            ' on top of SeqNoChange becomes Changed.
            If Value = Profile.CollectionStatus.ChangeUnder Then
                If eStatus = Profile.CollectionStatus.NoChange Then
                    eStatus = Profile.CollectionStatus.ChangeUnder
                ElseIf eStatus = Profile.CollectionStatus.SeqNoChange Then
                    eStatus = Profile.CollectionStatus.Changed
                End If
            End If

            ' After the merges, a value that ranks higher in the enum's numeric order still
            ' replaces the stored one, so a higher status is not lowered here.
            If Value > eStatus Then ' ex. changeunder is more important than nochange
                eStatus = Value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Defaults to the current year at construction and when column 43 is null.
    ''' </summary>
    Public Property BB_Year() As Short
        Get
            BB_Year = iBB_Year
        End Get
        Set(ByVal Value As Short)
            iBB_Year = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to the current month, taken from Month(Today), when column 44 is null.
    ''' </summary>
    Public Property BB_Period() As Short
        Get
            BB_Period = iBB_Period
        End Get
        Set(ByVal Value As Short)
            iBB_Period = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 90; Load reads column 45.
    ''' </summary>
    Public Property HistoryDelDays() As Integer
        Get
            HistoryDelDays = iHistoryDelDays
        End Get
        Set(ByVal Value As Integer)
            iHistoryDelDays = Value
        End Set
    End Property
    ''' <summary>
    ''' Load trims column 63 before storing it here.
    ''' </summary>
    Public Property SocialSecurityNo() As String
        Get
            SocialSecurityNo = sSocialSecurityNo
        End Get
        Set(ByVal Value As String)
            sSocialSecurityNo = Value
        End Set
    End Property
    Public Property UseStateBankText() As Boolean
        Get
            UseStateBankText = bUseStateBankText
        End Get
        Set(ByVal Value As Boolean)
            bUseStateBankText = Value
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
    ''' <summary>
    ''' Starts True, unlike most flags in this class; column 47 can switch it off.
    ''' </summary>
    Public Property EndToEndRefFromPelnoVik() As Boolean
        Get
            EndToEndRefFromPelnoVik = bEndToEndRefFromPelnoVik
        End Get
        Set(ByVal Value As Boolean)
            bEndToEndRefFromPelnoVik = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts True; Load replaces it only when column 50 is not null.
    ''' </summary>
    Public Property SavePaymentData() As Boolean
        Get
            SavePaymentData = bSavePaymentData
        End Get
        Set(ByVal Value As Boolean)
            bSavePaymentData = Value
        End Set
    End Property
    Public Property MsgID_Variable() As String
        Get
            MsgID_Variable = sMsgID_Variable
        End Get
        Set(ByVal Value As String)
            sMsgID_Variable = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at 1; column 49 overrides it.
    ''' </summary>
    Public Property ValidationLevel() As Integer
        Get
            ValidationLevel = iValidationLevel
        End Get
        Set(ByVal Value As Integer)
            iValidationLevel = Value
        End Set
    End Property
    Public Property AdjustForSchemaValidation() As Boolean
        Get
            AdjustForSchemaValidation = bAdjustForSchemaValidation
        End Get
        Set(ByVal Value As Boolean)
            bAdjustForSchemaValidation = Value
        End Set
    End Property
    Public Property AdjustToBBANNorway() As Boolean
        Get
            AdjustToBBANNorway = bAdjustToBBANNorway
        End Get
        Set(ByVal Value As Boolean)
            bAdjustToBBANNorway = Value
        End Set
    End Property
    Public Property AdjustToBBANSweden() As Boolean
        Get
            AdjustToBBANSweden = bAdjustToBBANSweden
        End Get
        Set(ByVal Value As Boolean)
            bAdjustToBBANSweden = Value
        End Set
    End Property
    Public Property AdjustToBBANDenmark() As Boolean
        Get
            AdjustToBBANDenmark = bAdjustToBBANDenmark
        End Get
        Set(ByVal Value As Boolean)
            bAdjustToBBANDenmark = Value
        End Set
    End Property
    Public Property UseDifferentInvoiceAndPaymentCurrency() As Boolean
        Get
            UseDifferentInvoiceAndPaymentCurrency = bUseDifferentInvoiceAndPaymentCurrency
        End Get
        Set(ByVal Value As Boolean)
            bUseDifferentInvoiceAndPaymentCurrency = Value
        End Set
    End Property
    ''' <summary>
    ''' The ISO flags come from columns 57 to 62, and ISOAdjustOverdueDates from column 64; all of
    ''' them start False.
    ''' </summary>
    Public Property ISOSplitOCR() As Boolean
        Get
            ISOSplitOCR = bISOSplitOCR
        End Get
        Set(ByVal Value As Boolean)
            bISOSplitOCR = Value
        End Set
    End Property
    Public Property ISOSplitOCRWithCredits() As Boolean
        Get
            ISOSplitOCRWithCredits = bISOSplitOCRWithCredits
        End Get
        Set(ByVal Value As Boolean)
            bISOSplitOCRWithCredits = Value
        End Set
    End Property
    Public Property ISOSRedoFreetextToStruct() As Boolean
        Get
            ISOSRedoFreetextToStruct = bISOSRedoFreetextToStruct
        End Get
        Set(ByVal Value As Boolean)
            bISOSRedoFreetextToStruct = Value
        End Set
    End Property
    Public Property ISODoNotGroup() As Boolean
        Get
            ISODoNotGroup = bISODoNotGroup
        End Get
        Set(ByVal Value As Boolean)
            bISODoNotGroup = Value
        End Set
    End Property
    Public Property ISORemoveBICInSEPA() As Boolean
        Get
            ISORemoveBICInSEPA = bISORemoveBICInSEPA
        End Get
        Set(ByVal Value As Boolean)
            bISORemoveBICInSEPA = Value
        End Set
    End Property
    Public Property ISOUseTransferCurrency() As Boolean
        Get
            ISOUseTransferCurrency = bISOUseTransferCurrency
        End Get
        Set(ByVal Value As Boolean)
            bISOUseTransferCurrency = Value
        End Set
    End Property
    Public Property ISOAdjustOverdueDates() As Boolean
        Get
            ISOAdjustOverdueDates = bISOAdjustOverdueDates
        End Get
        Set(ByVal Value As Boolean)
            bISOAdjustOverdueDates = Value
        End Set
    End Property
    ''' <summary>
    ''' Sets the starting value of nearly all fields; nIndex, nSeqnoTotal and oAccounts are left at
    ''' their type defaults.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        ' Initialize class-variables
        nCLientFormat_ID = -1
        nClient_ID = -1
        iFormatIn = 0
        iFormatOut = 0
        sOwnRefText = ""
        bOutgoing = False
        sName = ""
        sCity = ""
        sCountryCode = ""
        sCompNo = ""
        sDivision = ""
        sClientNo = ""
        iNotification1 = -1
        iNotification2 = -1
        iNotification3 = -1
        sImportKID1 = ""
        sImportKID2 = ""
        sImportKID3 = ""
        sExportKID = ""
        sNoMatchAccount = ""
        iNoMatchAccountType = -1
        sRoundingsAccount = ""
        iRoundingsAccountType = -1
        sChargesAccount = ""
        iChargesAccountType = -1
        sAkontoPattern = ""
        iAkontoPatternType = -1
        sMatchPattern = ""
        iMatchPatternType = -1
        sGLPattern = ""
        sVoucherNo = ""
        sVoucherType = ""
        sVoucherNo2 = ""
        sVoucherType2 = ""
        iHowToAddVoucherNo = -1
        itmpFlag = 0
        bVoucherNo1Changed = False
        bVoucherNo2Changed = False
        bAddVoucherNoBeforeOCR = False
        bAddCounterToVoucherNo = False ' XNET - 28.06.2013
        ' Takes the date at construction time, so an object built in March of a year starts with
        ' that year and period 3.
        iBB_Year = Year(Today)
        iBB_Period = Month(Today)
        iGLPatternType = -1
        iKIDStart = -1
        iKIDLength = -1
        sKIDValue = ""
        iDBProfile_ID = -1
        eStatus = Profile.CollectionStatus.NoChange
        iHistoryDelDays = 90
        bSEPASingle = False
        bUseStateBankText = False
        bEndToEndRefFromPelnoVik = True ' Default True
        sMsgID_Variable = ""
        ' Goes through the property setter, which stores into the same field as the declaration
        ' initialiser.
        SocialSecurityNo = ""
        iValidationLevel = 1 ' Default level 1
        ' Load keeps this True when column 50 is null.
        bSavePaymentData = True ' Important to set to True for corporates as default!
        bAdjustForSchemaValidation = False
        bAdjustToBBANNorway = False
        bAdjustToBBANSweden = False
        bAdjustToBBANDenmark = False
        bUseDifferentInvoiceAndPaymentCurrency = False
        bISOSplitOCR = False
        bISOSplitOCRWithCredits = False
        bISOSRedoFreetextToStruct = False
        bISODoNotGroup = False
        bISORemoveBICInSEPA = False
        bISOUseTransferCurrency = False
        bISOAdjustOverdueDates = False

    End Sub

    ''' <summary>
    ''' Runs the defaults before any caller can read a property, so Load starts from a known state.
    ''' </summary>
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Drops the Accounts reference when the object is finalised.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        oAccounts = Nothing
    End Sub

    ''' <summary>
    ''' Clears the Accounts reference before the base finalizer runs.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub


    ''' <summary>
    ''' Reads columns 0 to 64 of the current row by ordinal, so the caller's query must return the
    ''' columns in exactly that order. Load then builds the account list and returns True when no
    ''' exception occurs.
    ''' </summary>
    Public Function Load(ByRef iCompanyNo As Short, ByRef myBBDB_AccessClientReader As System.Data.OleDb.OleDbDataReader, ByRef myBBDB_AccessConnection As System.Data.OleDb.OleDbConnection) As Boolean

        ' Get the information from the recordset and
        ' place it in properties in the class
        Dim sMySQL As String
        Dim oAccount As Account
        Dim bx As Boolean
        Dim myBBDB_AccessAccountReader As System.Data.OleDb.OleDbDataReader = Nothing
        Dim myBBDB_AccessAccountReaderCommand As System.Data.OleDb.OleDbCommand = Nothing
        Dim sDb As String

        ' Columns 0 to 2 are read without a null check, so a null in any of them makes the typed
        ' getter throw.
        nCLientFormat_ID = myBBDB_AccessClientReader.GetInt32(0) 'Unique
        nClient_ID = myBBDB_AccessClientReader.GetInt32(1) 'Unique
        sClientNo = myBBDB_AccessClientReader.GetString(2)

        ' Each guarded read below leaves the constructor default in place when the column is null.
        If Not myBBDB_AccessClientReader.IsDBNull(3) Then
            iFormatIn = myBBDB_AccessClientReader.GetInt32(3)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(4) Then
            iFormatOut = myBBDB_AccessClientReader.GetInt32(4)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(5) Then
            nSeqnoTotal = myBBDB_AccessClientReader.GetInt32(5)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(6) Then
            ' Trimmed, unlike the other string columns, which are stored as read.
            sOwnRefText = Trim(myBBDB_AccessClientReader.GetString(6))
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(7) Then
            bOutgoing = myBBDB_AccessClientReader.GetBoolean(7)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(8) Then
            sName = myBBDB_AccessClientReader.GetString(8)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(9) Then
            sCity = myBBDB_AccessClientReader.GetString(9)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(10) Then
            sCountryCode = myBBDB_AccessClientReader.GetString(10)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(11) Then
            sCompNo = myBBDB_AccessClientReader.GetString(11)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(12) Then
            sDivision = myBBDB_AccessClientReader.GetString(12)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(13) Then
            ' The typed getters must match the provider's column types; GetInt16 here and GetInt32
            ' elsewhere throw InvalidCastException on a mismatch.
            iNotification1 = myBBDB_AccessClientReader.GetInt16(13)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(14) Then
            iNotification2 = myBBDB_AccessClientReader.GetInt16(14)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(15) Then
            iNotification3 = myBBDB_AccessClientReader.GetInt16(15)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(16) Then
            sImportKID1 = myBBDB_AccessClientReader.GetString(16)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(17) Then
            sImportKID2 = myBBDB_AccessClientReader.GetString(17)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(18) Then
            sImportKID3 = myBBDB_AccessClientReader.GetString(18)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(19) Then
            sExportKID = myBBDB_AccessClientReader.GetString(19)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(20) Then
            sNoMatchAccount = myBBDB_AccessClientReader.GetString(20)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(21) Then
            iNoMatchAccountType = myBBDB_AccessClientReader.GetInt32(21)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(22) Then
            sRoundingsAccount = myBBDB_AccessClientReader.GetString(22)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(23) Then
            iRoundingsAccountType = myBBDB_AccessClientReader.GetInt32(23)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(24) Then
            sChargesAccount = myBBDB_AccessClientReader.GetString(24)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(25) Then
            iChargesAccountType = myBBDB_AccessClientReader.GetInt32(25)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(26) Then
            sAkontoPattern = myBBDB_AccessClientReader.GetString(26)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(27) Then
            iAkontoPatternType = myBBDB_AccessClientReader.GetInt32(27)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(28) Then
            sMatchPattern = myBBDB_AccessClientReader.GetString(28)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(29) Then
            iMatchPatternType = myBBDB_AccessClientReader.GetInt32(29)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(30) Then
            sGLPattern = myBBDB_AccessClientReader.GetString(30)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(31) Then
            iGLPatternType = myBBDB_AccessClientReader.GetInt32(31)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(32) Then
            sVoucherNo = myBBDB_AccessClientReader.GetString(32)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(33) Then
            sVoucherType = myBBDB_AccessClientReader.GetString(33)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(34) Then
            sVoucherNo2 = myBBDB_AccessClientReader.GetString(34)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(35) Then
            sVoucherType2 = myBBDB_AccessClientReader.GetString(35)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(36) Then
            iHowToAddVoucherNo = myBBDB_AccessClientReader.GetInt32(36)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(37) Then
            bAddVoucherNoBeforeOCR = myBBDB_AccessClientReader.GetBoolean(37)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(38) Then
            bAddCounterToVoucherNo = myBBDB_AccessClientReader.GetBoolean(38)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(39) Then
            iDBProfile_ID = myBBDB_AccessClientReader.GetInt32(39)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(40) Then
            iKIDStart = myBBDB_AccessClientReader.GetInt32(40)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(41) Then
            iKIDLength = myBBDB_AccessClientReader.GetInt32(41)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(42) Then
            sKIDValue = myBBDB_AccessClientReader.GetString(42)
        End If
        ' When the year is stored it wins; otherwise the current year is used, mirroring the
        ' constructor.
        If Not myBBDB_AccessClientReader.IsDBNull(43) Then
            iBB_Year = myBBDB_AccessClientReader.GetInt32(43)
        Else
            iBB_Year = Year(Today)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(44) Then
            iBB_Period = myBBDB_AccessClientReader.GetInt32(44)
        Else
            iBB_Period = Month(Today)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(45) Then
            ' The integer passes through text and back by implicit conversion, so 30 becomes "30"
            ' and then 30 again.
            iHistoryDelDays = Trim(CStr(myBBDB_AccessClientReader.GetInt32(45)))
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(46) Then
            ' The Boolean becomes "True" or "False" and is converted back implicitly, so the
            ' stored value matches the column.
            bSEPASingle = Trim(CStr(myBBDB_AccessClientReader.GetBoolean(46)))
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(47) Then
            bEndToEndRefFromPelnoVik = Trim(CStr(myBBDB_AccessClientReader.GetBoolean(47)))
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(48) Then
            sMsgID_Variable = Trim(myBBDB_AccessClientReader.GetString(48))
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(49) Then
            iValidationLevel = Trim(CStr(myBBDB_AccessClientReader.GetInt32(49)))
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(50) Then
            bSavePaymentData = Trim(CStr(myBBDB_AccessClientReader.GetBoolean(50)))
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(51) Then
            bUseStateBankText = Trim(CStr(myBBDB_AccessClientReader.GetBoolean(51)))
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(52) Then
            bAdjustForSchemaValidation = myBBDB_AccessClientReader.GetBoolean(52)
        End If

        'XNET 1/7-2011
        If Not myBBDB_AccessClientReader.IsDBNull(53) Then
            bAdjustToBBANNorway = myBBDB_AccessClientReader.GetBoolean(53)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(54) Then
            bAdjustToBBANSweden = myBBDB_AccessClientReader.GetBoolean(54)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(55) Then
            bAdjustToBBANDenmark = myBBDB_AccessClientReader.GetBoolean(55)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(56) Then
            bUseDifferentInvoiceAndPaymentCurrency = myBBDB_AccessClientReader.GetBoolean(56)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(57) Then
            bISOSplitOCR = myBBDB_AccessClientReader.GetBoolean(57)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(58) Then
            bISOSplitOCRWithCredits = myBBDB_AccessClientReader.GetBoolean(58)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(59) Then
            bISOSRedoFreetextToStruct = myBBDB_AccessClientReader.GetBoolean(59)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(60) Then
            bISODoNotGroup = myBBDB_AccessClientReader.GetBoolean(60)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(61) Then
            bISORemoveBICInSEPA = myBBDB_AccessClientReader.GetBoolean(61)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(62) Then
            bISOUseTransferCurrency = myBBDB_AccessClientReader.GetBoolean(62)
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(63) Then
            ' Trimmed before storing, like OwnRefText and MsgID_Variable.
            sSocialSecurityNo = Trim(myBBDB_AccessClientReader.GetString(63))
        End If
        If Not myBBDB_AccessClientReader.IsDBNull(64) Then
            bISOAdjustOverdueDates = myBBDB_AccessClientReader.GetBoolean(64)
        End If

        ' Objects

        'Retrieve accounts for this client
        sDb = ""

        ' The selected columns are the ones the Account's own Load reads from this reader, with
        ' Account_ID first because the loop below uses ordinal 0 as the key.
        sDb = "SELECT Account_ID, Client_ID, Account, GLAccount, GLResultsAccount, ContractNo, ConvertedAccount, AccountCountryCode, "
        sDb = sDb & "SWIFTAddr, AvtaleGiroID, CurrencyCode, DebitAccountCountryCode, Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10 "
        ' Str puts a leading space before non-negative numbers, so company 1 gives Company_ID= 1,
        ' which SQL still parses; ordering by Account_ID fixes the order in which accounts are
        ' added.
        sMySQL = sDb & "FROM Account where Company_ID=" & Str(iCompanyNo) & " and Client_ID=" & Client_ID & " ORDER BY Account_ID"

        'Open the SQL statement
        If myBBDB_AccessAccountReaderCommand Is Nothing Then
            ' The command is created on the same connection that the caller passed in, so that
            ' connection must already be open.
            myBBDB_AccessAccountReaderCommand = myBBDB_AccessConnection.CreateCommand
            myBBDB_AccessAccountReaderCommand.CommandType = CommandType.Text
            myBBDB_AccessAccountReaderCommand.Connection = myBBDB_AccessConnection
        End If

        If Not myBBDB_AccessAccountReader Is Nothing Then
            If myBBDB_AccessAccountReader.IsClosed = False Then
                myBBDB_AccessAccountReader.Close()
            End If
        End If
        myBBDB_AccessAccountReaderCommand.CommandText = sMySQL
        ' ExecuteReader runs the text query built above; errors from the provider propagate to the
        ' caller of Load.
        myBBDB_AccessAccountReader = myBBDB_AccessAccountReaderCommand.ExecuteReader()

        ' A new collection replaces any earlier one, so calling Load twice does not append
        ' duplicate accounts.
        oAccounts = New Accounts

        If myBBDB_AccessAccountReader.HasRows Then
            'There are some accounts here
            Do While myBBDB_AccessAccountReader.Read
                oAccount = oAccounts.Add(myBBDB_AccessAccountReader.GetInt32(0).ToString)

                bx = oAccount.Load(iCompanyNo, myBBDB_AccessAccountReader)

            Loop
        End If
        ' The account reader is closed here once all rows are read.
        If Not myBBDB_AccessAccountReader Is Nothing Then
            If myBBDB_AccessAccountReader.IsClosed = False Then
                myBBDB_AccessAccountReader.Close()
            End If
            myBBDB_AccessAccountReader = Nothing
        End If

        ' Disposing the command after the reader is closed releases it; the connection itself
        ' stays open for the caller.
        If Not myBBDB_AccessAccountReaderCommand Is Nothing Then
            myBBDB_AccessAccountReaderCommand.Dispose()
            myBBDB_AccessAccountReaderCommand = Nothing
        End If

        ' The function reports True once the row and accounts are read; failures surface as
        ' exceptions rather than as a False result.
        Load = True

    End Function

End Class
