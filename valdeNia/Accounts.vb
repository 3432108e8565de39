Option Strict Off
Option Explicit On
<System.Runtime.InteropServices.ProgId("Accounts_NET.Accounts")> _
Public Class Accounts
	Implements System.Collections.IEnumerable
	'local variable to hold collection
    Private mCol As Collection
    '------------------------------------------
    'Method name:  Add (Function)
    '------------------------------------------
	Public Function Add(Optional ByRef sKey As String = "") As Account
		'create a new object
		Dim objNewMember As Account
		objNewMember = New Account
		
		'set the properties passed into the method
		sKey = NextFreeKey(mCol)
		' sKey is ByRef and overwritten above, so any key passed in is ignored and the caller's
		' variable receives the generated one. Str puts a leading space before positive numbers:
		' the third member gets key " 3", which string lookups must match, while CDbl still reads
		' it as 3.
		If Len(sKey) = 0 Then
			mCol.Add(objNewMember)
		Else
			' After a Remove, Count + 1 can equal a key still held, so NextFreeKey moves
			' on to the next free number.
			mCol.Add(objNewMember, sKey)
            objNewMember.Index = CDbl(sKey)
        End If

        'return the object created
        Add = objNewMember
		objNewMember = Nothing
		
	End Function
    '------------------------------------------
    'Method name:  Item (Property)
    '------------------------------------------
	Public Default ReadOnly Property Item(ByVal vntIndexKey As Object) As Account
		Get
			'used when referencing an element in the collection
			'vntIndexKey contains either the Index or Key to the collection,
			'this is why it is declared as a Variant
			'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
			Item = mCol.Item(vntIndexKey)
		End Get
	End Property
    '------------------------------------------
    'Method name:  Count (Property)
    '------------------------------------------
	Public ReadOnly Property Count() As Integer
		Get
			'used when retrieving the number of elements in the
			'collection. Syntax: Debug.Print x.Count
			Count = mCol.Count()
		End Get
	End Property
    '------------------------------------------
    'Method name:  Remove  (Method)
    '------------------------------------------
	Public Sub Remove(ByRef vntIndexKey As Object)
		
		'used when removing an element from the collection
		'vntIndexKey contains either the Index or Key, which is why
		'it is declared as a Variant
		'Syntax: x.Remove(xyz)
		
		mCol.Remove(vntIndexKey)
	End Sub
    ''' <summary>
    ''' This yields the Account objects in insertion order.
    ''' </summary>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator
    End Function
    '------------------------------------------
    'Method name:  Class_Initialize
    '------------------------------------------
    Private Sub Class_Initialize_Renamed()
		'creates the collection when this class is created
		mCol = New Collection
	End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    '------------------------------------------
    'Method name:  Class_Terminate
    '------------------------------------------
    Private Sub Class_Terminate_Renamed()
		'destroys collection when this class is terminated
		mCol = Nothing
	End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
