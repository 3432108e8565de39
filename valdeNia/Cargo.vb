' Holds the context for one imported file: the bank, the input file name, the last payment ID, a
' reject flag and the collection of imported lines. It also holds payment values (accounts, names,
' currency, amount, reference, codes, date) and the credit/debit flags, country and SWIFT code
' that the country-specific matching engine reads. Every property is a plain get/set over its
' private field except DATE_Payment, which checks and converts a string into a Date. The
' constructor sets defaults and creates an empty ImportedLines, so callers can use that collection
' without assigning one first. Option Compare Text makes the string comparisons in this file
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Public Class Cargo

    ''' <summary>
    ''' Starts False in the constructor and only changes when a caller sets RejectsExists; nothing
    ''' in this class reads it.
    ''' </summary>
    Private bRejectsExists As Boolean

    Private eBank As BabelFiles.Bank
    Private sFilenameIn As String  'Inputfilename for the current file.
    ''' <summary>
    ''' Starts at 0 in the constructor and is changed only through LastPayment_ID.
    ''' </summary>
    Private lLastPayment_ID As Integer 'Internally used only.
    Private sI_Account As String
    Private sI_Name As String
    Private sE_Name As String
    Private sE_Account As String
    Private sMONCurrency As String
    Private nMONInvoiceAmount As Double
    Private sREF As String
    Private sPayCode As String
    Private sPayType As String
    Private dDate_Payment As Date
    Private sSpecial As String
    Private sFreetext As String
    Private oImportedLines As ImportedLines

    Private sStatusCode As String
    Private sTemp As String

    'Values used in the countryspesific matchingengine
    Private sBANK_I_SWIFTCode As String
    Private bCredit As Boolean
    Private bDebit As Boolean
    Private eCountryName As BabelFiles.CountryName

    Public Property ImportedLines() As ImportedLines
        Get
            ImportedLines = oImportedLines
        End Get
        Set(ByVal Value As ImportedLines)
            ' RaiseInvalidObject is called when the value is not a reference type; the assignment
            ' below then does not run, so the earlier collection stays.
            If Not IsReference(Value) Then RaiseInvalidObject() 'Must be an object reference
            oImportedLines = Value
        End Set
    End Property

    Public Property RejectsExists() As Boolean
        Get
            RejectsExists = bRejectsExists
        End Get
        Set(ByVal Value As Boolean)
            bRejectsExists = Value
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
    Public Property FilenameIn() As String
        Get
            FilenameIn = sFilenameIn
        End Get
        Set(ByVal Value As String)
            sFilenameIn = Value
        End Set
    End Property

    Public Property Temp() As String
        Get
            Temp = sTemp
        End Get
        Set(ByVal Value As String)
            sTemp = Value
        End Set
    End Property

    Public Property LastPayment_ID() As Integer
        Get
            LastPayment_ID = lLastPayment_ID
        End Get
        Set(ByVal Value As Integer)
            lLastPayment_ID = Value
        End Set
    End Property
    Public Property MON_InvoiceAmount() As Double
        Get
            MON_InvoiceAmount = nMONInvoiceAmount
        End Get
        Set(ByVal Value As Double)
            nMONInvoiceAmount = Value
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
    Public Property E_Name() As String
        Get
            E_Name = sE_Name
        End Get
        Set(ByVal Value As String)
            sE_Name = Value
        End Set
    End Property
    Public Property E_Account() As String
        Get
            E_Account = sE_Account
        End Get
        Set(ByVal Value As String)
            sE_Account = Value
        End Set
    End Property
    Public Property MONCurrency() As String
        Get
            MONCurrency = sMONCurrency
        End Get
        Set(ByVal Value As String)
            sMONCurrency = Value
        End Set
    End Property
    Public Property REF() As String
        Get
            REF = sREF
        End Get
        Set(ByVal Value As String)
            sREF = Value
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
    Public Property FreeText() As String
        Get
            FreeText = sFreetext
        End Get
        Set(ByVal Value As String)
            sFreetext = Value
        End Set
    End Property
    Public Property PayCode() As String
        Get
            PayCode = sPayCode
        End Get
        Set(ByVal Value As String)
            sPayCode = Value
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

    ''' <summary>
    ''' The date is stored as a Date and turned into text on each read. If the setter never ran, the
    ''' field keeps the Date default, because the constructor does not assign it.
    ''' </summary>
    Public Property DATE_Payment() As String
        Get
            'Returns 01.01.1990 formatting
            DATE_Payment = DateToString(dDate_Payment)
        End Get
        Set(ByVal Value As String)
            'Input must be ddmmyyyy

            If Not StringContainsValidDate(Value) Then
                ' The message comes from resource 30010, with %1 replaced by the property name, %2
                ' by the class name and %3 by the rejected input. Because the error is raised
                ' before the assignment, the stored date does not change.
                Err.Raise(30010, , Replace(Replace(Replace(LRS(30010), "%1", "DATE_Payment"), "%2", "Cargo"), "%3", Value))
            End If

            ' This line runs only for strings that passed StringContainsValidDate, so StringToDate
            ' is never given text that failed that check.
            dDate_Payment = StringToDate(Value)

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
    'New in 3.3
    Public Property Credit() As Boolean
        Get
            ' The comment means a True value marks a credit payment. Nothing here ties Credit to
            ' Debit, so both can be True or both False; after construction both are False.
            Credit = bCredit  'If true, siginificates creditpayment. If false, debit payment.
        End Get
        Set(ByVal Value As Boolean)
            bCredit = Value
        End Set
    End Property
    'New in 3.3
    Public Property Debit() As Boolean
        Get
            Debit = bDebit
        End Get
        Set(ByVal Value As Boolean)
            bDebit = Value
        End Set
    End Property
    'New in 3.3
    Public Property CountryName() As BabelFiles.CountryName
        Get
            ' After construction this is CountryName.Unknown until a caller sets it.
            CountryName = eCountryName   'Used by matchingengine
        End Get
        Set(ByVal Value As BabelFiles.CountryName)
            eCountryName = Value
        End Set
    End Property

    'New in 3.3
    Public Property BANK_I_SWIFTCode() As String
        Get
            BANK_I_SWIFTCode = sBANK_I_SWIFTCode
        End Get
        Set(ByVal Value As String)
            sBANK_I_SWIFTCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the starting state: no bank specified, payment ID 0, empty strings for the account,
    ''' currency, reference, codes, special text and SWIFT code, and an amount of 0. Fields not
    ''' assigned here, such as I_Name, E_Name, E_Account, FreeText, StatusCode, Temp and the payment
    ''' date, keep their type defaults (Nothing for the strings).
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        bRejectsExists = False
        eBank = BabelFiles.Bank.No_Bank_Specified
        lLastPayment_ID = 0
        sI_Account = ""
        sMONCurrency = ""
        nMONInvoiceAmount = 0
        sREF = ""
        sPayCode = ""
        sPayType = ""
        sSpecial = ""
        sI_Account = ""
        sBANK_I_SWIFTCode = ""
        bCredit = False 'Initial as debit
        eCountryName = BabelFiles.CountryName.Unknown

        ' The getter hands out this instance directly, so lines callers add to it are held by this
        ' Cargo object.
        oImportedLines = New ImportedLines
    End Sub
    Public Sub New()
        MyBase.New()
        ' Runs after the base constructor, so every new Cargo starts with the defaults above and
        ' its own ImportedLines.
        Class_Initialize_Renamed()
    End Sub

End Class
