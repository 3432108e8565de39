''' <summary>
''' Holds the Freetext lines of one payment, keyed by position.
''' </summary>
<System.Runtime.InteropServices.ProgId("Freetexts_NET.Freetexts")>  _
Public Class Freetexts
	Implements System.Collections.IEnumerable
	'local variable to hold collection
	Private mCol As Collection
	''' <summary>
	''' The key is Str(Count + 1), e.g. " 2" for the second line. It is written back to sKey and
	''' copied into Index. After a Remove that key may still exist, and Collection.Add then raises
	''' an error.
	''' </summary>
	Public Function Add(Optional ByRef sKey As String = "") As Freetext
		' create a new object
		Dim objNewMember As Freetext
		objNewMember = New Freetext


		' set the properties passed into the method

		' Must add with "Before and After" in certain order to keep correct sequence
		' set the Index (Name) to support the For...Next syntax to loop through collections
		' The key property then becomes the index, no need to convert it back :-)
		sKey = Str(mCol.Count + 1)

		If Len(sKey) = 0 Then
			' The same, but with a serial number auto-filled as the key
			' Add it to the collection with a unique but unpredictable key
			' The procedure used to set the Index (i.e. adding the object to the collection
			' with no key) makes the key predictable (just a number in sequence). That
			' becomes the Name
			mCol.Add(objNewMember)
		Else
			' you must use " & x & " as the key, if x is a number
			mCol.Add(objNewMember, sKey)
			objNewMember.Index = CDbl(sKey)
		End If

		' return the object created
		Add = objNewMember
		objNewMember = Nothing

	End Function

	''' <summary>
	''' Overwrites the Index of the existing line with its position here, so a line added to several
	''' collections keeps the last position.
	''' </summary>
	Public Function VB_AddWithObject(ByRef oExistingFreetext As Freetext) As Freetext
		Dim sKey As String

		sKey = Str(mCol.Count + 1)

		' Adds an existing Freetext object to the collection, with Key always BEING a Number
		mCol.Add(oExistingFreetext, sKey)
		oExistingFreetext.Index = CDbl(sKey)

		VB_AddWithObject = oExistingFreetext
	End Function

	''' <summary>
	''' A string must match a key exactly, leading space included, so Item(" 1") finds the entry and
	''' Item("1") does not.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As Freetext
		Get
			' used when referencing an element in the collection
			'vntIndexKey contains either the Index or Key to the collection,
			'this is why it is declared as a Variant
			'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
			Item = mCol.Item(vntIndexKey)
		End Get
	End Property

	Public ReadOnly Property Count() As Integer
		Get
			' used when retrieving the number of elements in the
			' collection. Syntax: Debug.Print x.Count
			Count = mCol.Count()
		End Get
	End Property

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		' this property allows you to enumerate
		' this collection with the For...Each syntax
		GetEnumerator = mCol.GetEnumerator
	End Function


	''' <summary>
	''' The remaining lines keep their Index values, so after a removal those values no longer match
	''' positions.
	''' </summary>
	Public Sub Remove(ByRef vntIndexKey As Object)
		' used when removing an element from the collection
		' vntIndexKey contains either the Index or Key, which is why
		' it is declared as a Variant
		' Syntax: x.Remove(xyz)


		mCol.Remove(vntIndexKey)
	End Sub


	Private Sub Class_Initialize_Renamed()
		' creates the collection when this class is created
		mCol = New Collection
	End Sub

	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub

	Private Sub Class_Terminate_Renamed()
		' destroys collection when this class is terminated
		mCol = Nothing
	End Sub
End Class
