' Connects a data access object to a database and exposes its settings, errors and row values
' through properties. Callers set Provider, TypeOfDB, UserID, Password and optionally
' Connectionstring, then call ConnectToDB. For WCF, ConnectToDB only pulls the company name and
' password out of the connection string; for other providers it opens an ADO.NET connection
' through a provider factory. Connection failures are not thrown to the caller: they are shown in
' a message box or kept for ErrorMessage and InnerException. CreateArrayForReturnvalues fills a
' slot matrix with -1 that the *InUse properties test, and GARRALIX_PostHttpClient posts match
' criteria as a form to an HTTP endpoint and returns the body.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.DAL
Imports System.Data.SqlClient
Imports valdeNia.BabelFiles

Partial Public Class DAL

    ''' <summary>
    ''' Row indices into the first dimension of aReturnValues, which CreateArrayForReturnvalues
    ''' sizes 0 to 38 so that Dim10 (38) is the highest index; 18 to 20 have no constant.
    ''' </summary>
    Public Const constBBRET_ClientNo As Int32 = 1
    Public Const constBBRET_CustomerNo As Int32 = 2
    Public Const constBBRET_InvoiceNo As Int32 = 3
    Public Const constBBRET_Amount As Int32 = 4
    Public Const constBBRET_Currency As Int32 = 5
    Public Const constBBRET_MatchID As Int32 = 6
    Public Const constBBRET_MyField As Int32 = 7
    Public Const constBBRET_Name As Int32 = 8
    Public Const constBBRET_Address As Int32 = 9
    Public Const constBBRET_Address2 As Int32 = 10
    Public Const constBBRET_ZIP As Int32 = 11
    Public Const constBBRET_Freetext As Int32 = 12
    Public Const constBBRET_DiscountAmount As Int32 = 13
    Public Const constBBRET_DiscountDate As Int32 = 14
    Public Const constBBRET_AKontoID As Int32 = 15
    Public Const constBBRET_GLID As Int32 = 16
    Public Const constBBRET_VATCode As Int32 = 17
    Public Const constBBRET_String1 As Int32 = 21
    Public Const constBBRET_String2 As Int32 = 22
    Public Const constBBRET_String3 As Int32 = 23
    Public Const constBBRET_Double1 As Int32 = 24
    Public Const constBBRET_Double2 As Int32 = 25
    Public Const constBBRET_Date1 As Int32 = 26
    Public Const constBBRET_MyField2 As Int32 = 27
    Public Const constBBRET_MyField3 As Int32 = 28
    Public Const constBBRET_Dim1 As Int32 = 29
    Public Const constBBRET_Dim2 As Int32 = 30
    Public Const constBBRET_Dim3 As Int32 = 31
    Public Const constBBRET_Dim4 As Int32 = 32
    Public Const constBBRET_Dim5 As Int32 = 33
    Public Const constBBRET_Dim6 As Int32 = 34
    Public Const constBBRET_Dim7 As Int32 = 35
    Public Const constBBRET_Dim8 As Int32 = 36
    Public Const constBBRET_Dim9 As Int32 = 37
    Public Const constBBRET_Dim10 As Int32 = 38

    ''' <summary>
    ''' Codes returned by Reader_Count to tell no rows, exactly one row read, or more than one.
    ''' </summary>
    Public Const Reader_NoRecords As Int32 = 0
    Public Const Reader_OneRecord As Int32 = 1
    Public Const Reader_MultippelRecords As Int32 = 2

    ''' <summary>
    ''' Field type codes grouped by tens: 1 for text, 11 to 15 for numeric kinds, 21 and 22 for
    ''' boolean and byte, 31 for date, and 0 when the type is unknown.
    ''' </summary>
    Public Const FieldType_Unknown As Int32 = 0
    Public Const FieldType_String As Int32 = 1
    Public Const FieldType_Integer As Int32 = 11
    Public Const FieldType_Double As Int32 = 12
    Public Const FieldType_Short As Int32 = 13
    Public Const FieldType_Decimal As Int32 = 14
    Public Const FieldType_BigInt As Int32 = 15
    Public Const FieldType_Boolean As Int32 = 21
    Public Const FieldType_Byte As Int32 = 22
    Public Const FieldType_Date As Int32 = 31

    ''' <summary>
    ''' Connection created by ConnectToDB for non-WCF providers; any previous one is closed and
    ''' disposed there before a new one is made, and it is disposed in the Catch when setup fails.
    ''' </summary>
    Private ConnERP As Common.DbConnection
    Private readerCommand As Common.DbCommand
    Private readerERP As Common.DbDataReader
    ''' <summary>
    ''' Used instead of readerERP when the provider is WCF, as Reader_FieldCount shows.
    ''' </summary>
    Private readerWCF As ReaderWCF
    Private myCommand As Common.DbCommand
    Private MyTrans As Common.DbTransaction
    Private cmdParms As Data.Common.DbParameter()
    Private bTestMode As Boolean
    Private sERPUID As String
    Private sERPPWD As String
    Private sERPClientNo As String
    Private sERPConnectionString As String
    Private eProviderType As ProviderType
    Private sMySQL As String
    Private iRecordsAffected As Int32
    Private iRecordCounter As Int32
    ''' <summary>
    ''' Matrix of return-value slots: the first index is a constBBRET_* number, the second the entry
    ''' chosen by iYIndex. A slot still holding -1 counts as not in use in the *InUse properties.
    ''' </summary>
    Private aReturnValues(,) As String
    Private iYIndex As Int32
    Private iCompany_ID As Int32
    Private iDBProfile_ID As Int32
    Private oException As Exception
    ''' <summary>
    ''' Set by ConnectToDB when it loads a BBDB connection string from configuration; while True,
    ''' the SQL setter rewrites True/False literals to 1/0.
    ''' </summary>
    Private bSQLServer As Boolean
    Private iConnectionTimeOut As Integer

    Public WriteOnly Property TypeOfMatching() As DAL.MatchingType
        Set(value As DAL.MatchingType)
            eMatchingType = value
        End Set
    End Property
    Public WriteOnly Property TypeOfDB() As DatabaseType
        Set(ByVal Value As DatabaseType)
            eTypeOfDB = Value
        End Set
    End Property
    ''' <summary>
    ''' Prefixes the number when it is nonzero, so number 11103 with text "X" reads "11103: X"; with
    ''' number 0 only the text is returned.
    ''' </summary>
    Public ReadOnly Property ErrorMessage() As String
        Get
            If lErrorNumber <> 0 Then
                ErrorMessage = lErrorNumber.ToString & ": " & sErrorMessage
            Else
                ErrorMessage = sErrorMessage
            End If
        End Get
    End Property
    ''' <summary>
    ''' Holds the exception caught by ConnectToDB when ShowErrorMessage is False; when it is True a
    ''' message box is shown instead and this field is left as it was.
    ''' </summary>
    Public ReadOnly Property InnerException() As Exception
        Get
            Return oException
        End Get
    End Property
    Public ReadOnly Property ErrorNumber() As Long
        Get
            Return lErrorNumber
        End Get
    End Property
    Public WriteOnly Property Debug() As Boolean
        Set(value As Boolean)
            bDebug = value
        End Set
    End Property
    Public WriteOnly Property NameOfSearch() As String
        Set(value As String)
            sNameOfSearch = value
        End Set
    End Property
    Public WriteOnly Property NameOfCompany() As String
        Set(value As String)
            sCompanyName = value
        End Set
    End Property
    Public WriteOnly Property CodeOfCompany() As String
        Set(value As String)
            ' Stored trimmed, so " 01 " is kept as "01".
            sCompanyCode = Trim$(value)
        End Set
    End Property
    Public WriteOnly Property ConnectionTimeOut() As Integer
        Set(ByVal Value As Integer)
            iConnectionTimeOut = Value
        End Set
    End Property

    Public WriteOnly Property ShowErrorMessage() As Boolean
        Set(ByVal Value As Boolean)
            bShowErrorMessage = Value
        End Set
    End Property
    Public WriteOnly Property TestMode() As Boolean
        Set(value As Boolean)
            bTestMode = value
        End Set
    End Property
    Public Property Provider() As ProviderType
        Get
            Return eProviderType
        End Get
        Set(ByVal Value As ProviderType)
            eProviderType = Value
        End Set
    End Property
    ''' <summary>
    ''' A non-empty value set before ConnectToDB is used instead of the configuration lookup, after
    ''' ConnectToDB writes the trimmed user id and password into its =UID and =PWD placeholders. The
    ''' getter then returns the substituted string, and a string loaded from configuration stays
    ''' here, so a later ConnectToDB call skips the lookup.
    ''' </summary>
    Public Property Connectionstring() As String
        Get
            Return sERPConnectionString
        End Get
        Set(ByVal Value As String)
            sERPConnectionString = Value
        End Set
    End Property
    Public WriteOnly Property UserID() As String
        Set(ByVal Value As String)
            sERPUID = Value
        End Set
    End Property
    ''' <summary>
    ''' Used only to fill the =PWD placeholder; for WCF, ConnectToDB overwrites it with the PWD=
    ''' value found in the connection string.
    ''' </summary>
    Public WriteOnly Property Password() As String
        Set(ByVal Value As String)
            sERPPWD = Value
        End Set
    End Property
    Public WriteOnly Property ERPClientNo() As String
        Set(ByVal Value As String)
            sERPClientNo = Value
        End Set
    End Property
    Public ReadOnly Property SQLServer() As Boolean
        Get
            Return bSQLServer
        End Get
    End Property


    ''' <summary>
    ''' The rewrite happens at assignment, not when the value is read, so SQL must be set after
    ''' bSQLServer has its final value. String.Replace is case-sensitive regardless of Option
    ''' Compare Text, so only the four listed spellings change, and it replaces text anywhere in the
    ''' statement: "Active = True" becomes "Active = 1".
    ''' </summary>
    Public Property SQL() As String
        Get
            Return sMySQL
        End Get
        Set(ByVal Value As String)
            sMySQL = Value
            If bSQLServer Then
                sMySQL = sMySQL.Replace("False", "0")
                sMySQL = sMySQL.Replace("false", "0")
                sMySQL = sMySQL.Replace("True", "1")
                sMySQL = sMySQL.Replace("true", "1")
            End If
        End Set
    End Property
    Public WriteOnly Property Company_ID() As Integer
        Set(ByVal Value As Integer)
            iCompany_ID = Value
        End Set
    End Property
    Public WriteOnly Property DBProfile_ID() As Integer
        Set(ByVal Value As Integer)
            iDBProfile_ID = Value
        End Set
    End Property

    Public WriteOnly Property TEST_UseCommitFromOutside() As Boolean
        Set(ByVal Value As Boolean)
            TEST_bUseCommitFromOutside = Value
        End Set
    End Property


    Public ReadOnly Property Reader_HasRows() As Boolean
        Get
            Return bReader_HasRows
        End Get
    End Property


    ''' <summary>
    ''' Relies on bReader_HasRows and lNumberOfRecordsRead; rows present with a count of 1 give
    ''' Reader_OneRecord, and any other count with rows present gives Reader_MultippelRecords.
    ''' </summary>
    Public ReadOnly Property Reader_Count() As Int32
        Get
            If Not bReader_HasRows Then
                Return Reader_NoRecords
            ElseIf lNumberOfRecordsRead = 1 Then
                Return Reader_OneRecord
            Else
                Return Reader_MultippelRecords
            End If
        End Get
    End Property


    ''' <summary>
    ''' Returns the highest column index, not the column count: a reader with 5 columns gives 4. No
    ''' rows, or no WCF reader, gives -1. The non-WCF branch needs readerERP to be assigned before
    ''' this is read.
    ''' </summary>
    Public ReadOnly Property Reader_FieldCount() As Integer
        Get
            If eProviderType = ProviderType.WCF Then
                If readerWCF IsNot Nothing Then
                    If Not readerWCF.HasRows() Then
                        ' No rows found
                        Reader_FieldCount = -1
                    Else
                        Reader_FieldCount = readerWCF.FieldCount - 1 ' Starts at 0
                    End If
                Else
                    ' No reader
                    Reader_FieldCount = -1
                End If
            Else
                If Not readerERP.HasRows Then
                    ' No rows found
                    Reader_FieldCount = -1
                    Exit Property
                Else
                    Reader_FieldCount = readerERP.FieldCount - 1 ' Starts at 0
                End If
            End If
        End Get
    End Property


    Public ReadOnly Property RecordsAffected() As Int32
        Get
            Return iRecordsAffected
        End Get
    End Property

    Public ReadOnly Property Reader_RecordCounter() As Int32
        Get
            Return iRecordCounter
        End Get
    End Property

    ''' <summary>
    ''' Field values of the current entry, returned by the plain properties such as CustomerNo and
    ''' Amount.
    ''' </summary>
    Private sBBRET_CustomerNo As String
    Private sBBRET_ClientNo As String
    Private sBBRET_InvoiceNo As String
    Private nBBRET_Amount As Double
    Private sBBRET_Currency As String
    Private sBBRET_MatchID As String
    Private sBBRET_MyField As String
    Private sBBRET_MyField2 As String
    Private sBBRET_MyField3 As String
    Private sBBRET_Dim1 As String
    Private sBBRET_Dim2 As String
    Private sBBRET_Dim3 As String
    Private sBBRET_Dim4 As String
    Private sBBRET_Dim5 As String
    Private sBBRET_Dim6 As String
    Private sBBRET_Dim7 As String
    Private sBBRET_Dim8 As String
    Private sBBRET_Dim9 As String
    Private sBBRET_Dim10 As String
    Private sBBRET_Name As String
    Private sBBRET_Address As String
    Private sBBRET_Address2 As String
    Private sBBRET_ZIP As String
    Private sBBRET_Freetext As String
    Private nBBRET_DiscountAmount As Double
    Private sBBRET_DiscountDate As String
    Private sBBRET_AKontoID As String
    Private sBBRET_GLID As String
    Private sBBRET_VATCode As String
    Private sBBRET_String1 As String
    Private sBBRET_String2 As String
    Private sBBRET_String3 As String
    Private nBBRET_Double1 As Double
    Private nBBRET_Double2 As Double
    Private dBBRET_Date1 As Date


    Public ReadOnly Property ClientNo() As String
        Get
            Return sBBRET_ClientNo
        End Get
    End Property

    ''' <summary>
    ''' True when the ClientNo slot of aReturnValues for the current iYIndex is above -1. The slot
    ''' must hold numeric text for CDbl, and CreateArrayForReturnvalues must have sized the array
    ''' first.
    ''' </summary>
    Public ReadOnly Property ClientNoInUse() As Boolean
        Get
            If CDbl(aReturnValues(constBBRET_ClientNo, iYIndex)) > -1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property CustomerNo() As String
        Get
            Return sBBRET_CustomerNo

        End Get
    End Property

    Public ReadOnly Property InvoiceNo() As String
        Get
            Return sBBRET_InvoiceNo
        End Get
    End Property

    Public ReadOnly Property Amount() As Double
        Get
            Return nBBRET_Amount
        End Get
    End Property

    Public ReadOnly Property Currency() As String
        Get
            Return sBBRET_Currency
        End Get
    End Property

    Public ReadOnly Property CurrencyInUse() As Boolean
        Get
            ' Same -1 test as ClientNoInUse, applied to the Currency slot.
            If CDbl(aReturnValues(constBBRET_Currency, iYIndex)) > -1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property MatchID() As String
        Get
            Return sBBRET_MatchID
        End Get
    End Property

    Public ReadOnly Property MatchIDInUse() As Boolean
        Get
            ' Same -1 test, applied to the MatchID slot.
            If CDbl(aReturnValues(constBBRET_MatchID, iYIndex)) > -1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    Public ReadOnly Property MyField() As String
        Get
            Return sBBRET_MyField
        End Get
    End Property

    Public ReadOnly Property MyField2() As String
        Get
            Return sBBRET_MyField2
        End Get
    End Property

    Public ReadOnly Property MyField3() As String
        Get
            Return sBBRET_MyField3
        End Get
    End Property


    Public ReadOnly Property Dim1() As String
        Get
            Return sBBRET_Dim1
        End Get
    End Property

    Public ReadOnly Property Dim2() As String
        Get
            Return sBBRET_Dim2
        End Get
    End Property

    Public ReadOnly Property Dim3() As String
        Get
            Return sBBRET_Dim3
        End Get
    End Property

    Public ReadOnly Property Dim4() As String
        Get
            Return sBBRET_Dim4
        End Get
    End Property

    Public ReadOnly Property Dim5() As String
        Get
            Return sBBRET_Dim5
        End Get
    End Property

    Public ReadOnly Property Dim6() As String
        Get
            Return sBBRET_Dim6
        End Get
    End Property

    Public ReadOnly Property Dim7() As String
        Get
            Return sBBRET_Dim7
        End Get
    End Property

    Public ReadOnly Property Dim8() As String
        Get
            Return sBBRET_Dim8
        End Get
    End Property

    Public ReadOnly Property Dim9() As String
        Get
            Return sBBRET_Dim9
        End Get
    End Property

    Public ReadOnly Property Dim10() As String
        Get
            Return sBBRET_Dim10
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return sBBRET_Name
        End Get
    End Property

    Public ReadOnly Property Address() As String
        Get
            Return sBBRET_Address
        End Get
    End Property

    Public ReadOnly Property Adr2() As String
        Get
            Return sBBRET_Address2
        End Get
    End Property

    Public ReadOnly Property ZIP() As String
        Get
            ZIP = sBBRET_ZIP
        End Get
    End Property

    Public ReadOnly Property Freetext() As String
        Get
            Return sBBRET_Freetext
        End Get
    End Property

    Public ReadOnly Property DiscountAmount() As Double
        Get
            Return nBBRET_DiscountAmount
        End Get
    End Property

    Public ReadOnly Property DiscountAmountInUse() As Boolean
        Get
            ' Same -1 test, applied to the DiscountAmount slot.
            If CDbl(aReturnValues(constBBRET_DiscountAmount, iYIndex)) > -1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property DiscountDate() As String
        Get
            Return sBBRET_DiscountDate
        End Get
    End Property

    Public ReadOnly Property DiscountDateInUse() As Boolean
        Get
            ' Same -1 test, applied to the DiscountDate slot.
            If CDbl(aReturnValues(constBBRET_DiscountDate, iYIndex)) > -1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property AKontoID() As String
        Get
            Return sBBRET_AKontoID
        End Get
    End Property

    Public ReadOnly Property AkontoIDInUse() As Boolean
        Get
            ' Same -1 test, applied to the AKontoID slot.
            If CDbl(aReturnValues(constBBRET_AKontoID, iYIndex)) > -1 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property GLID() As String
        Get
            Return sBBRET_GLID
        End Get
    End Property

    Public ReadOnly Property VATCode() As String
        Get
            Return sBBRET_VATCode
        End Get
    End Property

    Public ReadOnly Property String1() As String
        Get
            Return sBBRET_String1
        End Get
    End Property

    Public ReadOnly Property String2() As String
        Get
            Return sBBRET_String2
        End Get
    End Property

    Public ReadOnly Property String3() As String
        Get
            Return sBBRET_String3
        End Get
    End Property

    Public ReadOnly Property Double1() As Double
        Get
            Return nBBRET_Double1
        End Get
    End Property

    Public ReadOnly Property Double2() As Double
        Get
            Return nBBRET_Double2
        End Get
    End Property

    Public ReadOnly Property Date1() As Date
        Get
            Return dBBRET_Date1
        End Get
    End Property

    ''' <summary>
    ''' Parallel set of field values with the same layout as the BBRET_ fields.
    ''' </summary>
    Private sTemp_CustomerNo As String
    Private sTemp_ClientNo As String
    Private sTemp_InvoiceNo As String
    Private nTemp_Amount As Double
    Private sTemp_Currency As String
    Private sTemp_MatchID As String
    Private sTemp_MyField As String
    Private sTemp_MyField2 As String
    Private sTemp_MyField3 As String
    Private sTemp_Dim1 As String
    Private sTemp_Dim2 As String
    Private sTemp_Dim3 As String
    Private sTemp_Dim4 As String
    Private sTemp_Dim5 As String
    Private sTemp_Dim6 As String
    Private sTemp_Dim7 As String
    Private sTemp_Dim8 As String
    Private sTemp_Dim9 As String
    Private sTemp_Dim10 As String
    Private sTemp_Name As String
    Private sTemp_Address As String
    Private sTemp_Address2 As String
    Private sTemp_ZIP As String
    Private sTemp_Freetext As String
    Private nTemp_DiscountAmount As Double
    Private sTemp_DiscountDate As String
    Private sTemp_AKontoID As String
    Private sTemp_GLID As String
    Private sTemp_VATCode As String
    Private sTemp_String1 As String
    Private sTemp_String2 As String
    Private sTemp_String3 As String
    Private nTemp_Double1 As Double
    Private nTemp_Double2 As Double
    Private dTemp_Date1 As Date

    ''' <summary>
    ''' Third parallel set of field values, read back through the Marked* properties.
    ''' </summary>
    Private sMarked_CustomerNo As String
    Private sMarked_ClientNo As String
    Private sMarked_InvoiceNo As String
    Private nMarked_Amount As Double
    Private sMarked_Currency As String
    Private sMarked_MatchID As String
    Private sMarked_MyField As String
    Private sMarked_MyField2 As String
    Private sMarked_MyField3 As String
    Private sMarked_Dim1 As String
    Private sMarked_Dim2 As String
    Private sMarked_Dim3 As String
    Private sMarked_Dim4 As String
    Private sMarked_Dim5 As String
    Private sMarked_Dim6 As String
    Private sMarked_Dim7 As String
    Private sMarked_Dim8 As String
    Private sMarked_Dim9 As String
    Private sMarked_Dim10 As String
    Private sMarked_Name As String
    Private sMarked_Address As String
    Private sMarked_Address2 As String
    Private sMarked_ZIP As String
    Private sMarked_Freetext As String
    Private nMarked_DiscountAmount As Double
    Private sMarked_DiscountDate As String
    Private sMarked_AKontoID As String
    Private sMarked_GLID As String
    Private sMarked_VATCode As String
    Private sMarked_String1 As String
    Private sMarked_String2 As String
    Private sMarked_String3 As String
    Private nMarked_Double1 As Double
    Private nMarked_Double2 As Double
    Private dMarked_Date1 As Date

    ''' <summary>
    ''' Reading progress; lNumberOfRecordsRead decides between one and many rows in Reader_Count and
    ''' is also written into the error raised by GARRALIX_PostHttpClient.
    ''' </summary>
    Private bFirstRecordRead As Boolean
    Private bLastRecordRead As Boolean
    Private lNumberOfRecordsRead As Long

    Public ReadOnly Property MarkedClientNo() As String
        Get
            Return sMarked_ClientNo
        End Get
    End Property
    Public ReadOnly Property MarkedCustomerNo() As String
        Get
            Return sMarked_CustomerNo
        End Get
    End Property

    Public ReadOnly Property MarkedInvoiceNo() As String
        Get
            Return sMarked_InvoiceNo
        End Get
    End Property

    Public ReadOnly Property MarkedAmount() As Double
        Get
            Return nMarked_Amount
        End Get
    End Property

    Public ReadOnly Property MarkedCurrency() As String
        Get
            Return sMarked_Currency
        End Get
    End Property

    Public ReadOnly Property MarkedMatchID() As String
        Get
            Return sMarked_MatchID
        End Get
    End Property

    Public ReadOnly Property MarkedMyField() As String
        Get
            Return sMarked_MyField
        End Get
    End Property

    Public ReadOnly Property MarkedMyField2() As String
        Get
            Return sMarked_MyField2
        End Get
    End Property

    Public ReadOnly Property MarkedMyField3() As String
        Get
            Return sMarked_MyField3
        End Get
    End Property


    Public ReadOnly Property MarkedDim1() As String
        Get
            Return sMarked_Dim1
        End Get
    End Property

    Public ReadOnly Property MarkedDim2() As String
        Get
            Return sMarked_Dim2
        End Get
    End Property

    Public ReadOnly Property MarkedDim3() As String
        Get
            Return sMarked_Dim3
        End Get
    End Property

    Public ReadOnly Property MarkedDim4() As String
        Get
            Return sMarked_Dim4
        End Get
    End Property

    Public ReadOnly Property MarkedDim5() As String
        Get
            Return sMarked_Dim5
        End Get
    End Property

    Public ReadOnly Property MarkedDim6() As String
        Get
            Return sMarked_Dim6
        End Get
    End Property

    Public ReadOnly Property MarkedDim7() As String
        Get
            Return sMarked_Dim7
        End Get
    End Property

    Public ReadOnly Property MarkedDim8() As String
        Get
            Return sMarked_Dim8
        End Get
    End Property

    Public ReadOnly Property MarkedDim9() As String
        Get
            Return sMarked_Dim9
        End Get
    End Property

    Public ReadOnly Property MarkedDim10() As String
        Get
            Return sMarked_Dim10
        End Get
    End Property


    Public ReadOnly Property MarkedName() As String
        Get
            Return sMarked_Name
        End Get
    End Property

    Public ReadOnly Property MarkedAddress() As String
        Get
            Return sMarked_Address
        End Get
    End Property

    Public ReadOnly Property MarkedAdr2() As String
        Get
            Return sMarked_Address2
        End Get
    End Property

    Public ReadOnly Property MarkedZIP() As String
        Get
            Return sMarked_ZIP
        End Get
    End Property

    Public ReadOnly Property MarkedFreetext() As String
        Get
            Return sMarked_Freetext
        End Get
    End Property

    Public ReadOnly Property MarkedDiscountAmount() As Double
        Get
            Return nMarked_DiscountAmount
        End Get
    End Property

    Public ReadOnly Property MarkedDiscountDate() As String
        Get
            Return sMarked_DiscountDate
        End Get
    End Property

    Public ReadOnly Property MarkedAKontoID() As String
        Get
            Return sMarked_AKontoID
        End Get
    End Property

    Public ReadOnly Property MarkedGLID() As String
        Get
            Return sMarked_GLID
        End Get
    End Property

    Public ReadOnly Property MarkedVATCode() As String
        Get
            Return sMarked_VATCode
        End Get
    End Property

    Public ReadOnly Property MarkedString1() As String
        Get
            Return sMarked_String1
        End Get
    End Property

    Public ReadOnly Property MarkedString2() As String
        Get
            Return sMarked_String2
        End Get
    End Property

    Public ReadOnly Property MarkedString3() As String
        Get
            Return sMarked_String3
        End Get
    End Property

    Public ReadOnly Property MarkedDouble1() As Double
        Get
            Return nMarked_Double1
        End Get
    End Property

    Public ReadOnly Property MarkedDouble2() As Double
        Get
            Return nMarked_Double2
        End Get
    End Property

    Public ReadOnly Property MarkedDate1() As Date
        Get
            Return dMarked_Date1
        End Get
    End Property
    ''' <summary>
    ''' Posts sField/sCriteria pairs as a URL-encoded form to url plus sMethod, using HTTP Basic
    ''' authentication, and returns the response body as text. Braced input such as
    ''' "{BBRET_NAME}#{BBRET_ZIP}" with "{Ola Hansen}#{0150}" becomes up to four form fields;
    ''' unbraced input is posted as a single pair. Any failure is raised as error 11103 and the
    ''' client is disposed in every case.
    ''' </summary>
    Public Function GARRALIX_PostHttpClient(ByVal url As String, ByVal sMethod As String, ByVal sField As String, ByVal sCriteria As String, ByVal sUID As String, ByVal sPWD As String) As String
        Dim sResponse As String = ""
        Dim client As System.Net.Http.HttpClient = New System.Net.Http.HttpClient()
        Dim sFieldname As String = ""
        Dim sFieldContents As String = ""
        Dim sOperator As String = ""
        Dim aFieldContentsArray() As String
        Dim nArrayCounter As Integer = 0
        Try
            ' Declared As Object, so Add is bound at run time under Option Strict Off.
            Dim values As Object = New Dictionary(Of String, String)
            ' A brace in the field list marks the multi-field form; braces are stripped from both
            ' strings before splitting on "#".
            If InStr(sField, "{", CompareMethod.Text) > 0 Then
                sField = sField.Replace("{", "").Replace("}", "")
                sCriteria = sCriteria.Replace("{", "").Replace("}", "")
                ' The nArrayCounter-th piece of the field list is paired with the nArrayCounter-th
                ' piece of the criteria, for at most four pairs.
                For nArrayCounter = 1 To 4 ' max 4 fields can be matched on
                    sFieldname = xDelim(sField, "#", nArrayCounter)
                    sFieldContents = xDelim(sCriteria, "#", nArrayCounter)
                    If sFieldname.ToUpper = "BBRET_NAME" Then
                        ' The name is split on single spaces and only the last piece is kept. "Ola
                        ' Hansen" becomes "Hansen", and "Firstname Lastname (2)" becomes "(2)",
                        ' which the parenthesis step below then reduces.
                        aFieldContentsArray = Split(sFieldContents.Trim, " ")
                        ' Check different formats;
                        ' 1. Firstname Lastname (2)
                        ' 2. AS Lastname (2)
                        ' 3. Firstname Lastname (123456789) (4)
                        ' 4. AS Lastname (6th floor, 2nd staircase)

                        sFieldContents = aFieldContentsArray(aFieldContentsArray.GetUpperBound(0))
                    End If
                    ' The character after the first "(" is read as a length. "Ab(2)" is shorter
                    ' than 6 characters and becomes the text before "(", giving "Ab". "Hansen(2)"
                    ' is 9 characters long and becomes Left(...,2), giving "Ha". That character
                    ' must be numeric for Int, or the Catch raises 11103.
                    If InStr(sFieldContents, "(", CompareMethod.Text) > 0 Then
                        ' got a (1) here. Take only first one and of first 5 chars
                        sOperator = Mid(sFieldContents, InStr(sFieldContents, "(", CompareMethod.Text) + 1, 1)

                        If Len(sFieldContents) < 6 Then sFieldContents = Left(sFieldContents, InStr(sFieldContents, "(", CompareMethod.Text) - 1) _
                        Else sFieldContents = Left(sFieldContents, Int(sOperator))
                    End If
                    ' BBRET_NAME and BBRET_ADR2 values get a trailing "%", so "Hansen" is posted
                    ' as "Hansen%".
                    If sFieldname.ToUpper = "BBRET_NAME" Or sFieldname.ToUpper = "BBRET_ADR2" Then sFieldContents = sFieldContents & "%"
                    ' Pairing stops at the first field piece that EmptyString reports as empty, so
                    ' fewer than four fields post only those present.
                    If EmptyString(sFieldname) = False Then
                        values.Add(sFieldname, sFieldContents)
                    Else
                        Exit For
                    End If
                Next nArrayCounter
            Else
                ' Without braces, the field and criteria are posted unchanged as one pair.
                values.Add(sField, sCriteria)
            End If

            ' FormUrlEncodedContent encodes the dictionary as the request body in the order of the
            ' pairs.
            Dim content As Object = New System.Net.Http.FormUrlEncodedContent(values)
            client.BaseAddress = New System.Uri(url)
            client.DefaultRequestHeaders.Accept.Add(New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/x-www-form-urlencoded"))
            ' Basic credentials are the UTF-8 bytes of "uid:pwd" in Base64; an empty sUID and sPWD
            ' still send a header built from ":".
            client.DefaultRequestHeaders.Authorization = New System.Net.Http.Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(sUID & ":" & sPWD)))
            ' Blocks on .Result until the response arrives; the status code is not checked, so the
            ' body of an error response is returned like any other.
            Dim response As System.Net.Http.HttpResponseMessage = client.PostAsync(sMethod, content).Result
            sResponse = response.Content.ReadAsStringAsync().Result
            response.Dispose()
        Catch e As Exception
            ' Every failure, including a bad URL or the Int conversion above, surfaces as error
            ' 11103 carrying the message and the current lNumberOfRecordsRead.
            Err.Raise(11103, "DAL.Reader_ReadRecord", "Errormessage: " & e.Message & vbNewLine & "lNumberOfRecordsRead: " & lNumberOfRecordsRead.ToString)
        Finally
            ' Runs on success and failure alike, so the HttpClient is disposed whether or not the
            ' post worked.
            client.Dispose()
        End Try
        Return sResponse
    End Function
    ''' <summary>
    ''' Sizes aReturnValues to 39 slot rows by as many columns as the third dimension of aArray,
    ''' then marks every slot -1 so the *InUse properties report False until a slot is set. For
    ''' example, aArray sized (2, 5, 9) gives aReturnValues sized (38, 9).
    ''' </summary>
    Public Function CreateArrayForReturnvalues(ByVal aArray(,,) As String) As Boolean
        Dim nYIndex As Integer
        Dim nZIndex As Integer
        ReDim aReturnValues(38, UBound(aArray, 3))
        For nYIndex = 0 To UBound(aReturnValues, 1)
            For nZIndex = 0 To UBound(aReturnValues, 2)
                ' The integer -1 is stored as the string "-1" under Option Strict Off, which CDbl
                ' in the *InUse properties reads back as -1.
                aReturnValues(nYIndex, nZIndex) = -1
            Next
        Next
    End Function
    ''' <summary>
    ''' Prepares the connection for the chosen provider and returns True on success. On failure it
    ''' builds a localized message with the password masked, shows or stores it according to
    ''' ShowErrorMessage, and returns False without rethrowing.
    ''' </summary>
    Public Function ConnectToDB() As Boolean
        Dim factory As Common.DbProviderFactory
        Dim sProvider As String
        Dim sConnString As String
        Dim sMessage As String
        Dim sTmp As String
        Dim bCloseConn As Boolean
        Dim sAnomString As String = ""

        Try
            If eProviderType = ProviderType.WCF Then
                ' Everything after ";Company=" (9 characters) becomes the company name, so
                ' "...;PWD=p1;Company=Main" gives "Main"; anything after Company is included too.
                If InStr(sERPConnectionString, ";Company=", CompareMethod.Text) > 0 Then
                    sCompanyName = Mid$(sERPConnectionString, InStr(sERPConnectionString, ";Company=", CompareMethod.Text) + 9)
                End If
                ' The password is the text after "PWD=" up to the next ";", or to the end when no
                ' ";" follows, so "PWD=p1;Company=Main" gives "p1".
                If InStr(sERPConnectionString, "PWD=", CompareMethod.Text) > 0 Then
                    sERPPWD = Mid$(sERPConnectionString, InStr(sERPConnectionString, "PWD=", CompareMethod.Text) + 4)
                    If InStr(sERPPWD, ";", CompareMethod.Text) > 0 Then
                        sERPPWD = Left$(sERPPWD, InStr(sERPPWD, ";", CompareMethod.Text) - 1)
                    End If
                End If
            Else
                ' An earlier connection is closed if its state is not Closed (0) and disposed, so
                ' repeated calls do not leave connections open.
                If Not ConnERP Is Nothing Then
                    If ConnERP.State <> 0 Then ConnERP.Close()
                    ConnERP.Dispose()
                End If

                ' The reader and command are closed before a new connection replaces the one they
                ' used.
                Reader_Close()
                Command_Close()

                ' An empty connection string is loaded from configuration according to TypeOfDB;
                ' an unlisted type leaves it empty, and the later Open then fails into the Catch.
                If EmptyString(sERPConnectionString) Then
                    If eTypeOfDB = DatabaseType.ERPDB Then
                        ' hent connectionstring fra configfila:
                        sERPConnectionString = FindBBConnectionString(True)
                        RetrieveERPDBProfileInfo(sERPConnectionString)
                        sTmp = sERPConnectionString

                        ' Placeholders are replaced case-insensitively with the trimmed
                        ' credentials, so "User ID=UID" with UserID " sa " becomes "User ID=sa".
                        sERPConnectionString = Replace$(sERPConnectionString, "=UID", "=" & Trim$(sERPUID), , , vbTextCompare)
                        sERPConnectionString = Replace$(sERPConnectionString, "=PWD", "=" & Trim$(sERPPWD), , , vbTextCompare)

                    ElseIf eTypeOfDB = DatabaseType.BBDB Then
                        ' Only the BBDB branch decides bSQLServer, and it does no UID/PWD
                        ' substitution.
                        bSQLServer = BB_UseSQLServer()
                        ' hent connectionstring fra configfila:
                        sERPConnectionString = FindBBConnectionString(True)


                    ElseIf eTypeOfDB = DatabaseType.ArchiveDB Then
                        ' hent connectionstring fra configfila:
                        sERPConnectionString = FindBBConnectionString(True)
                        RetrieveArchiveInfo(sERPConnectionString)
                        sTmp = sERPConnectionString

                        sERPConnectionString = Replace$(sERPConnectionString, "=UID", "=" & Trim$(sERPUID), , , vbTextCompare)
                        sERPConnectionString = Replace$(sERPConnectionString, "=PWD", "=" & Trim$(sERPPWD), , , vbTextCompare)

                    End If


                Else
                    ' A caller-supplied string gets the same placeholder substitution; once the
                    ' placeholders have been replaced, a second call finds none and leaves the
                    ' string unchanged.
                    sERPConnectionString = Replace$(sERPConnectionString, "=UID", "=" & Trim$(sERPUID), , , vbTextCompare)
                    sERPConnectionString = Replace$(sERPConnectionString, "=PWD", "=" & Trim$(sERPPWD), , , vbTextCompare)
                End If

                ' Maps the provider type to an ADO.NET invariant name.
                Select Case eProviderType
                    Case ProviderType.OleDb
                        sProvider = "System.Data.OleDb"
                    Case ProviderType.Odbc
                        sProvider = "System.Data.Odbc"
                    Case ProviderType.OracleClient
                        sProvider = "System.Data.OracleClient"
                    Case ProviderType.SqlClient
                        sProvider = "System.Data.SqlClient"
                    Case ProviderType.SqlServerCe_3_5
                        sProvider = "System.Data.SqlServerCe.3.5"
                    Case ProviderType.WCF
                        ConnectToDB = True
                        Exit Function
                    Case Else
                        ' An unknown provider type throws here and reaches the Catch before
                        ' bCloseConn is set, so the message omits ex.Message.
                        Throw New ArgumentException(LRS(70006))
                End Select
                ' GetFactory throws when the named provider is not registered, for example
                ' SqlServerCe 3.5 if it is not installed. That exception lands in the Catch below.
                ' OLE DB to SQL Server (Provider=sqloledb) is served by the SQL Server stand-in.
                If sProvider = "System.Data.OleDb" And sERPConnectionString Like "*Provider=sqloledb*" Then sProvider = "System.Data.SqlClient"
                ' Because of Option Compare Text, the Like test above matches the sqloledb
                ' provider keyword in any case. OleDb and SqlClient use fixed factory instances,
                ' and every other name goes through DbProviderFactories.GetFactory.
                factory = If(sProvider = "System.Data.OleDb", System.Data.OleDb.OleDbFactory.Instance, If(sProvider = "System.Data.SqlClient", SqlServerStandIn.SqlServerFactory.Instance, System.Data.Common.DbProviderFactories.GetFactory(sProvider)))


                ConnERP = factory.CreateConnection()
                ' Marks that the factory step succeeded; from here on a failure comes from the
                ' connection string or Open, and its ex.Message is added to the error text.
                bCloseConn = True
                ConnERP.ConnectionString = sERPConnectionString
                ConnERP.Open()
            End If
            ConnectToDB = True
        Catch ex As Exception


            ' Releases a connection that failed to open; the field still refers to the disposed
            ' object afterwards.
            If Not ConnERP Is Nothing Then ConnERP.Dispose()

            ' The connection string shown or stored in the message has its password masked by
            ' AnonymizePWD.
            sAnomString = AnonymizePWD(sERPConnectionString)

            sMessage = LRS(70001) & vbNewLine & vbNewLine '"Kunne ikke opprette forbindelse til databasen"

            sMessage = sMessage & LRS(70004) & vbNewLine & sAnomString

            ' The driver's own message is appended only for failures after the connection was
            ' created; earlier failures get only the LRS(70003) line.
            If bCloseConn Then
                sMessage = sMessage & vbNewLine & LRS(70002) & vbNewLine & ex.Message
            Else
                sMessage = sMessage & vbNewLine & LRS(70003) '"Feilmelding:"
            End If
            If bTestMode Then sMessage = sMessage & vbNewLine & LRS(70005)
            ' With ShowErrorMessage True the user sees a critical message box and
            ' sErrorMessage/oException stay unchanged; otherwise both are stored for ErrorMessage
            ' and InnerException.
            If bShowErrorMessage Then
                MsgBox(sMessage, MsgBoxStyle.Critical, LRS(70007))
            Else
                sErrorMessage = sMessage
                oException = ex
            End If
            ConnectToDB = False
            Exit Function


        End Try
        ' Reached only when the Try completes, since the Catch leaves the function with False.
        ConnectToDB = True

    End Function

End Class
