''' <summary>
''' Holds FileSetup entries keyed by position. It keeps two separate cursors, one over setups marked
''' for sending and one over setups marked for returning.
''' </summary>
<System.Runtime.InteropServices.ProgId("FileSetups_NET.FileSetups")>  _
Public Class FileSetups
	Implements System.Collections.IEnumerable
	'local variable to hold collection
	Private mCol As Collection

	''' <summary>
	''' This stays -1 until the caller sets it. Setup_GotoCurrentSend moves the send cursor back to
	''' this ID.
	''' </summary>
	Private iSetup_CurrentSend As Short
	Private iSetup_CurrentReturn As Short

	Public Property Setup_CurrentSend() As Short
		Get
			Setup_CurrentSend = iSetup_CurrentSend
		End Get
		Set(ByVal Value As Short)
			iSetup_CurrentSend = Value
		End Set
	End Property

	Public Property Setup_CurrentReturn() As Short
		Get
			Setup_CurrentReturn = iSetup_CurrentReturn
		End Get
		Set(ByVal Value As Short)
			iSetup_CurrentReturn = Value
		End Set
	End Property

	''' <summary>
	''' A number selects by 1-based position and a string selects by key. Keys made by Add start
	''' with a space, so Item(2) finds the entry but Item("2") does not match the key " 2".
	''' </summary>
	Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As FileSetup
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
	''' Returns the count as an Object holding a Short.
	''' </summary>
	Public Function Setup_NoOfSends() As Object
		Dim aFileSetup As FileSetup
		Dim iCounter As Short

		iCounter = 0
		For Each aFileSetup In mCol
			If aFileSetup.Setup_Send Then
				iCounter = iCounter + 1
			End If
		Next aFileSetup
		Setup_NoOfSends = iCounter

	End Function

	Public Function Setup_NoOfReturns() As Object
		Dim aFileSetup As FileSetup
		Dim iCounter As Short

		iCounter = 0
		For Each aFileSetup In mCol
			If aFileSetup.Setup_Return = True Then
				iCounter = iCounter + 1
			End If
		Next aFileSetup
		Setup_NoOfReturns = iCounter

	End Function

	''' <summary>
	''' With iSetNext, moves the cursor to that value and returns it. Without it, the first send setup
	''' whose ID is above the cursor moves the cursor to it. A result of -1 means no setup was
	''' above the cursor, which marks the end.
	''' </summary>
	Public Function Setup_GoToNextSend(Optional ByRef iSetNext As Object = Nothing) As Object
		' Static inside an instance method, so each FileSetups keeps its own cursor between calls.
		Static dLastNextSend As Short

		'Optional iSetNext sets value that become next return value
		'Initialize to -1 which means EOF
		Setup_GoToNextSend = -1
		If Not IsNothing(iSetNext) Then
			dLastNextSend = CShort(iSetNext)
			Setup_GoToNextSend = iSetNext
		Else
			Dim aFileSetup As FileSetup
			For Each aFileSetup In mCol
				' The cursor is a Short, so a FileSetup_ID above 32767 overflows in CShort.
				If aFileSetup.Setup_Send And Val(CStr(aFileSetup.FileSetup_ID)) > dLastNextSend Then
					dLastNextSend = CShort(aFileSetup.FileSetup_ID)
					Setup_GoToNextSend = aFileSetup.FileSetup_ID
					Exit For
				End If
			Next aFileSetup
		End If

	End Function

	''' <summary>
	''' Follows the same cursor rules as Setup_GoToNextSend, applied to setups marked for return.
	''' </summary>
	Public Function Setup_GoToNextReturn(Optional ByRef iSetNext As Object = Nothing) As Object
		Static dLastNextReturn As Short

		'Optional iSetNext sets value that become next return value

		Setup_GoToNextReturn = -1
		If Not IsNothing(iSetNext) Then
			dLastNextReturn = CShort(iSetNext)
			Setup_GoToNextReturn = iSetNext
		Else
			Dim aFileSetup As FileSetup
			For Each aFileSetup In mCol
				If aFileSetup.Setup_Return And Val(CStr(aFileSetup.FileSetup_ID)) > dLastNextReturn Then
					dLastNextReturn = CShort(aFileSetup.FileSetup_ID)
					Setup_GoToNextReturn = aFileSetup.FileSetup_ID
					Exit For
				End If
			Next aFileSetup
		End If

	End Function

	''' <summary>
	''' Returns the stored current send ID and moves the send cursor to it, so the next
	''' Setup_GoToNextSend continues after it.
	''' </summary>
	Public Function Setup_GotoCurrentSend() As Object
		Setup_GotoCurrentSend = iSetup_CurrentSend
		Me.Setup_GoToNextSend(iSetup_CurrentSend)
	End Function

	Public Function Setup_GotoCurrentReturn() As Object
		Setup_GotoCurrentReturn = iSetup_CurrentReturn
		Me.Setup_GoToNextReturn(iSetup_CurrentReturn)
	End Function

	''' <summary>
	''' Returns the first setup marked Setup_InitSend and moves the send cursor to it. If the
	''' collection is empty or no setup is marked, the send cursor is left as it is.
	''' </summary>
	Public Function Setup_GotoInitSend() As Object
		Dim aFileSetup As FileSetup
		For Each aFileSetup In mCol
			If aFileSetup.Setup_InitSend = True Then
				Setup_GotoInitSend = aFileSetup.FileSetup_ID
				'Initialize to next Send setup
				Setup_GoToNextSend(aFileSetup.FileSetup_ID)
				Exit For
			End If
		Next aFileSetup

	End Function

	''' <summary>
	''' Follows the same rules as Setup_GotoInitSend, using Setup_InitReturn and the return cursor.
	''' </summary>
	Public Function Setup_GotoInitReturn() As Object
		Dim aFileSetup As FileSetup
		For Each aFileSetup In mCol
			If aFileSetup.Setup_InitReturn = True Then
				Setup_GotoInitReturn = aFileSetup.FileSetup_ID
				'Initialize to next return setup
				Setup_GoToNextReturn(aFileSetup.FileSetup_ID)
				Exit For
			End If
		Next aFileSetup

	End Function

	''' <summary>
	''' True when every setup marked for send or return shares one Enum_ID, and also when none or
	''' one is marked. Unknown doubles as "not yet seen", so a setup whose Enum_ID is Unknown does
	''' not fix the format.
	''' </summary>
	Public Function Setup_SameFormat() As Object
		Dim aFileSetup As FileSetup
		Dim iFormat As valdeNia.BabelFiles.FileType
		Setup_SameFormat = True 'Initiate to True
		iFormat = BabelFiles.FileType.Unknown
		For Each aFileSetup In mCol
			If aFileSetup.Setup_Send Or aFileSetup.Setup_Return Then
				If iFormat = BabelFiles.FileType.Unknown Then
					iFormat = aFileSetup.Enum_ID
				Else
					If Not iFormat = aFileSetup.Enum_ID Then
						Setup_SameFormat = False
						Exit For
					End If
				End If
			End If
		Next aFileSetup

	End Function


	''' <summary>
	''' The key is Str(Count + 1), e.g. " 3" when two entries exist, and it is written back
	''' to the caller's sKey. After a Remove, if this key is already taken, the next free
	''' higher number is used instead.
	''' </summary>
	Public Function Add(Optional ByRef sKey As String = "") As FileSetup
		' create a new object
		Dim objNewMember As FileSetup
		objNewMember = New FileSetup

		' set the properties passed into the method

		' Must add with "Before and After" in certain order to keep correct sequence
		' set the Index (Name) to support the For...Next syntax to loop through collections
		' The key property then becomes the index, no need to convert it back :-)
		sKey = NextFreeKey(mCol)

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
			' CDbl ignores the leading space, so Index holds the key's number, e.g. 3.
			objNewMember.Index = CDbl(sKey)
		End If

		' return the object created
		Add = objNewMember
		objNewMember = Nothing
	End Function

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
		' -1 means no current setup has been chosen yet.
		iSetup_CurrentSend = -1
		iSetup_CurrentReturn = -1
		' Initialize to -1
		Dim lToPosition As Object
		' Resetting both cursors to -1 lets the first GoToNext call pick up setups with ID 0 and
		' above.
		lToPosition = -1
		Setup_GoToNextSend(lToPosition)
		'Initialize to -1
		lToPosition = -1
		Setup_GoToNextReturn(lToPosition)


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
