Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices.Marshal

<System.Runtime.InteropServices.ProgId("Batches_NET.Batches")> Public Class Batches
  Implements System.Collections.IEnumerable

  Private mCol As Collection
  Private oCargo As Cargo

  ''' <summary>
  ''' The key starts at Str(Count + 1), which overwrites the caller's sKey. Str puts a leading space
  ''' before positive numbers, so keys are " 1", " 2", and so on. After a Remove, the number is raised
  ''' until the key is not already in use.
  ''' </summary>
  Function Add(Optional ByRef sKey As String = "") As Batch
    'create a new object
    Dim objNewMember As Batch
    objNewMember = New Batch
    sKey = NextFreeKey(mCol)
    If Len(sKey) = 0 Then
      mCol.Add(objNewMember)
    Else
      mCol.Add(objNewMember, sKey)
      objNewMember.Index = sKey
    End If

    'return the object created
    objNewMember.Cargo = oCargo
    Add = objNewMember
    objNewMember = Nothing

  End Function

  Function VB_AddWithObject(ByRef oExistingBatch As Batch) As Batch

    Dim sKey As String

    sKey = NextFreeKey(mCol)

    mCol.Add(oExistingBatch, sKey)
    oExistingBatch.Index = sKey

    VB_AddWithObject = oExistingBatch

  End Function

  ''' <summary>
  ''' Without a key, this batch can only be found by position, even though Index is set.
  ''' </summary>
  Function VB_AddWithObjectNoKey(ByRef oExistingBatch As Batch) As Batch

    Dim sKey As String

    sKey = Str(mCol.Count + 1)

    mCol.Add(oExistingBatch)
    oExistingBatch.Index = sKey

    VB_AddWithObjectNoKey = oExistingBatch

  End Function

  Function VB_AddWithObject_NEW(ByRef oExistingBatch As Batch) As Batch

    Dim sKey As String

    Dim i As Integer = 0

    sKey = Str(mCol.Count + 1)

    mCol.Add(oExistingBatch)

    VB_AddWithObject_NEW = oExistingBatch

    ' Renumbers every batch 1..n so that Index matches its position after the add.
    For Each oBatch As Batch In mCol
      i += 1
      oBatch.Index = i

    Next

  End Function

  ''' <summary>
  ''' A number selects by 1-based position, and a string selects by key, such as " 3".
  ''' </summary>
  Default ReadOnly Property Item(ByVal vntIndexKey As Object) As Batch
    Get
      'used when referencing an element in the collection
      'vntIndexKey contains either the Index or Key to the collection
      'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
      Item = mCol.Item(vntIndexKey)
    End Get
  End Property

  Public ReadOnly Property Count() As Integer
    Get
      'used when retrieving the number of elements in the 
      'collection. Syntax: Debug.Print x.Count
      Count = mCol.Count()
    End Get
  End Property

  Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    'this property allows you to enumerate
    'this collection with the For...Each syntax
    GetEnumerator = mCol.GetEnumerator
  End Function

  Friend WriteOnly Property Cargo() As Cargo
    Set(ByVal Value As Cargo)
      If Not IsReference(Value) Then RaiseInvalidObject()
      oCargo = Value
    End Set
  End Property

  ''' <summary>
  ''' Removes by position. Later items shift down, but their Index values are not renumbered.
  ''' </summary>
  Public Sub Remove(ByRef vntIndexKey As Integer)
    'used when removing an element from the collection
    'Syntax: x.Remove(xyz)

    mCol.Remove(vntIndexKey)
  End Sub

  Private Sub Class_Initialize_Renamed()
    'creates the collection when this class is created
    mCol = New Collection
  End Sub
  Public Sub New()
    MyBase.New()
    Class_Initialize_Renamed()
  End Sub

  Private Sub Class_Terminate_Renamed()
    'destroys collection when this class is terminated
    mCol = Nothing
  End Sub

End Class
