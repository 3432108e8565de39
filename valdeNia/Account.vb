' Holds one account record for a client. Load copies a single data-reader row into private fields
' by column position, and the properties then hand those values back unchanged. The constructor
' first sets most string fields to empty, so a column that Load finds null leaves that default in
' place. Status is kept apart from the loaded data and, apart from a reset to NoChange, it only
' moves upward through its setter.
Option Strict Off
Option Explicit On
<System.Runtime.InteropServices.ProgId("Account_NET.Account")> _
Public Class Account
	' local variable(s) to hold property value(s)
	Public nIndex As Double
	Dim nAccount_ID As Double
	Dim nClient_ID As Double
	''' <summary>
	''' sGLAccount and sGLResultsAccount are not set in the initializer, so they stay Nothing until
	''' Load finds a non-null value in column 3 or 4.
	''' </summary>
	Dim sGLAccount As String
	''' <summary>
	''' This field is read and written through the Account property, and Load fills it from column 2.
	''' </summary>
	Dim sAccount As String
	Dim sGLResultsAccount As String
	Dim sConvertedAccount As String
	Dim sContractNo As String
	Dim sSWIFTAddress As String
	Dim sAvtaleGiroID As String
	Dim sAccountCountryCode As String
	Dim sCurrencyCode As String
    Dim sDebitAccountCountryCode As String
    Dim sDim1 As String
    Dim sDim2 As String
    Dim sDim3 As String
    Dim sDim4 As String
    Dim sDim5 As String
    Dim sDim6 As String
    Dim sDim7 As String
    Dim sDim8 As String
    Dim sDim9 As String
    Dim sDim10 As String
    Dim eStatus As Profile.CollectionStatus

	Public Property Index() As Double
		Get
			Index = nIndex
		End Get
		Set(ByVal Value As Double)
			nIndex = Value
		End Set
	End Property
	Public Property Account_ID() As Double
		Get
			Account_ID = nAccount_ID
		End Get
		Set(ByVal Value As Double)
			nAccount_ID = Value
		End Set
	End Property
	Public Property Client_ID() As Double
		Get
			Client_ID = nClient_ID
		End Get
		Set(ByVal Value As Double)
			nClient_ID = Value
		End Set
	End Property
	'------------------------------------------------------------------------------
	'Property name: Account
	'
	'Set
	'Get
	'------------------------------------------------------------------------------
	Public Property Account() As String
		Get
			Account = sAccount
		End Get
		Set(ByVal Value As String)
			sAccount = Value
		End Set
	End Property
	Public Property GLAccount() As String
		Get
			GLAccount = sGLAccount
		End Get
		Set(ByVal Value As String)
			sGLAccount = Value
		End Set
	End Property
	Public Property GLResultsAccount() As String
		Get
			GLResultsAccount = sGLResultsAccount
		End Get
		Set(ByVal Value As String)
			sGLResultsAccount = Value
		End Set
	End Property
	Public Property ContractNo() As String
		Get
			ContractNo = sContractNo
		End Get
		Set(ByVal Value As String)
			sContractNo = Value
		End Set
	End Property
	Public Property ConvertedAccount() As String
		Get
			ConvertedAccount = sConvertedAccount
		End Get
		Set(ByVal Value As String)
			sConvertedAccount = Value
		End Set
	End Property
	Public Property AccountCountryCode() As String
		Get
			AccountCountryCode = sAccountCountryCode
		End Get
		Set(ByVal Value As String)
			sAccountCountryCode = Value
		End Set
	End Property
	Public Property SWIFTAddress() As String
		Get
			SWIFTAddress = sSWIFTAddress
		End Get
		Set(ByVal Value As String)
			sSWIFTAddress = Value
		End Set
	End Property
	Public Property AvtaleGiroID() As String
		Get
			AvtaleGiroID = sAvtaleGiroID
		End Get
		Set(ByVal Value As String)
			sAvtaleGiroID = Value
		End Set
	End Property
	Public Property CurrencyCode() As String
		Get
			CurrencyCode = sCurrencyCode
		End Get
		Set(ByVal Value As String)
			sCurrencyCode = Value
		End Set
	End Property
	Public Property DebitAccountCountryCode() As String
		Get
			DebitAccountCountryCode = sDebitAccountCountryCode
		End Get
		Set(ByVal Value As String)
			sDebitAccountCountryCode = Value
		End Set
	End Property
    Public Property Dim1() As String
        Get
            Dim1 = sDim1
        End Get
        Set(Value As String)
            sDim1 = Value
        End Set
    End Property
    Public Property Dim2() As String
        Get
            Dim2 = sDim2
        End Get
        Set(Value As String)
            sDim2 = Value
        End Set
    End Property
    Public Property Dim3() As String
        Get
            Dim3 = sDim3
        End Get
        Set(Value As String)
            sDim3 = Value
        End Set
    End Property
    Public Property Dim4() As String
        Get
            Dim4 = sDim4
        End Get
        Set(Value As String)
            sDim4 = Value
        End Set
    End Property
    Public Property Dim5() As String
        Get
            Dim5 = sDim5
        End Get
        Set(Value As String)
            sDim5 = Value
        End Set
    End Property
    Public Property Dim6() As String
        Get
            Dim6 = sDim6
        End Get
        Set(Value As String)
            sDim6 = Value
        End Set
    End Property
    Public Property Dim7() As String
        Get
            Dim7 = sDim7
        End Get
        Set(Value As String)
            sDim7 = Value
        End Set
    End Property
    Public Property Dim8() As String
        Get
            Dim8 = sDim8
        End Get
        Set(Value As String)
            sDim8 = Value
        End Set
    End Property
    Public Property Dim9() As String
        Get
            Dim9 = sDim9
        End Get
        Set(Value As String)
            sDim9 = Value
        End Set
    End Property
    Public Property Dim10() As String
        Get
            Dim10 = sDim10
        End Get
        Set(Value As String)
            sDim10 = Value
        End Set
    End Property
    Public Property Status() As Profile.CollectionStatus
        Get
            Status = eStatus
        End Get
        Set(ByVal Value As Profile.CollectionStatus)
            If Value = Profile.CollectionStatus.NoChange Then
                eStatus = Profile.CollectionStatus.NoChange
            End If
            ' This check runs after the reset, so when Value is NoChange it compares equal values
            ' and changes nothing.
            If Value > eStatus Then
                eStatus = Value
            End If
        End Set
    End Property
	''' <summary>
	''' Reads the reader's current row, so the caller must have advanced the reader onto a row
	''' first. Columns are matched by ordinal, not by name, so the query must return them in the
	''' order 0 to 21 used here. The function returns True whenever it finishes, and a reader error
	''' raises out of it instead of returning False.
	''' </summary>
	Public Function Load(ByRef iCompanyNo As Short, ByRef myBBDB_AccessReader As System.Data.OleDb.OleDbDataReader) As Boolean
		
		' Columns 0 and 1 are read with GetInt32 and no null check, so they must hold non-null
		' integers; the values widen to Double.
		nAccount_ID = myBBDB_AccessReader.GetInt32(0)
		nClient_ID = myBBDB_AccessReader.GetInt32(1)
		' Each later column is copied only when it is not null. A null keeps the field's current
		' value, which is the constructor default on a new object or the value from an earlier
		' Load on a reused one.
		If Not myBBDB_AccessReader.IsDBNull(2) Then
			sAccount = myBBDB_AccessReader.GetString(2)
		End If
		If Not myBBDB_AccessReader.IsDBNull(3) Then
			sGLAccount = myBBDB_AccessReader.GetString(3)
		End If
		If Not myBBDB_AccessReader.IsDBNull(4) Then
			sGLResultsAccount = myBBDB_AccessReader.GetString(4)
		End If
		If Not myBBDB_AccessReader.IsDBNull(5) Then
			sContractNo = myBBDB_AccessReader.GetString(5)
		End If
		If Not myBBDB_AccessReader.IsDBNull(6) Then
			sConvertedAccount = myBBDB_AccessReader.GetString(6)
			' Only the converted account is trimmed; the other strings keep any surrounding spaces
			' from the database.
			sConvertedAccount = sConvertedAccount.Trim()
		End If
		If Not myBBDB_AccessReader.IsDBNull(7) Then
			sAccountCountryCode = myBBDB_AccessReader.GetString(7)
		End If
		If Not myBBDB_AccessReader.IsDBNull(8) Then
			sSWIFTAddress = myBBDB_AccessReader.GetString(8)
		End If
		If Not myBBDB_AccessReader.IsDBNull(9) Then
			sAvtaleGiroID = myBBDB_AccessReader.GetString(9)
		End If
		If Not myBBDB_AccessReader.IsDBNull(10) Then
			sCurrencyCode = myBBDB_AccessReader.GetString(10)
		End If
        ' Debit account country code
        If Not myBBDB_AccessReader.IsDBNull(11) Then
            sDebitAccountCountryCode = myBBDB_AccessReader.GetString(11)
        End If
        ' Columns 12 to 21 map in order onto Dim1 to Dim10.
        If Not myBBDB_AccessReader.IsDBNull(12) Then
            sDim1 = myBBDB_AccessReader.GetString(12)
        End If
        If Not myBBDB_AccessReader.IsDBNull(13) Then
            sDim2 = myBBDB_AccessReader.GetString(13)
        End If
        If Not myBBDB_AccessReader.IsDBNull(14) Then
            sDim3 = myBBDB_AccessReader.GetString(14)
        End If
        If Not myBBDB_AccessReader.IsDBNull(15) Then
            sDim4 = myBBDB_AccessReader.GetString(15)
        End If
        If Not myBBDB_AccessReader.IsDBNull(16) Then
            sDim5 = myBBDB_AccessReader.GetString(16)
        End If
        If Not myBBDB_AccessReader.IsDBNull(17) Then
            sDim6 = myBBDB_AccessReader.GetString(17)
        End If
        If Not myBBDB_AccessReader.IsDBNull(18) Then
            sDim7 = myBBDB_AccessReader.GetString(18)
        End If
        If Not myBBDB_AccessReader.IsDBNull(19) Then
            sDim8 = myBBDB_AccessReader.GetString(19)
        End If
        If Not myBBDB_AccessReader.IsDBNull(20) Then
            sDim9 = myBBDB_AccessReader.GetString(20)
        End If
        If Not myBBDB_AccessReader.IsDBNull(21) Then
            sDim10 = myBBDB_AccessReader.GetString(21)
        End If
		Load = True
		
	End Function
	
	
    ''' <summary>
    ''' Called only from New, so every new Account starts from these defaults before Load or any
    ''' setter runs.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        nAccount_ID = 0
        nClient_ID = 0
        sAccount = ""
        sContractNo = ""
        sConvertedAccount = ""
        sAccountCountryCode = ""
        ' This goes through the SWIFTAddress property, which sets sSWIFTAddress just as the other
        ' lines set their fields directly.
        SWIFTAddress = ""
        ' Starting at NoChange means the first later set with a greater value is stored.
        eStatus = Profile.CollectionStatus.NoChange
        sAvtaleGiroID = ""
        sCurrencyCode = ""
        ' This is Nothing rather than empty, so callers see Nothing, not "", until Load reads a
        ' non-null column 11.
        sDebitAccountCountryCode = Nothing
        sDim1 = ""
        sDim2 = ""
        sDim3 = ""
        sDim4 = ""
        sDim5 = ""
        sDim6 = ""
        sDim7 = ""
        sDim8 = ""
        sDim9 = ""
        sDim10 = ""
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
