Option Strict Off
Option Explicit On
''' <summary>
''' Keyed collection of Client objects. Keys start from the member count and skip any key still in use, never from the caller.
''' </summary>
<System.Runtime.InteropServices.ProgId("Clients_NET.Clients")> Public Class Clients
    Implements System.Collections.IEnumerable
    'local variable to hold collection
    Private mCol As Collection
	
    Function Add(Optional ByRef sKey As String = "") As Client
        'create a new object
        Dim objNewMember As Client
        objNewMember = New Client


        'set the properties passed into the method
        sKey = NextFreeKey(mCol)
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            ' Collection keys must be unique. The generated key is one not held by
            ' another member.
            mCol.Add(objNewMember, sKey)
            objNewMember.Index = sKey
        End If

        'return the object created
        Add = objNewMember
        'UPGRADE_NOTE: Object objNewMember may not be destroyed until it is garbage collected.
        objNewMember = Nothing
    End Function

    ''' <summary>
    ''' An Integer picks by 1-based position, a String by key. After Remove, position 3 and key " 3"
    ''' can name different members.
    ''' </summary>
    Default ReadOnly Property Item(ByVal vntIndexKey As Object) As Client
        Get
            'used when referencing an element in the collection
            'vntIndexKey contains either the Index or Key to the collection,
            'this is why it is declared as a Variant
            'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            'used when retrieving the number of elements in the
            'collection. Syntax: Debug.Print x.Count
            Count = mCol.Count
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator
    End Function

    Public Sub Remove(ByRef vntIndexKey As Object)
        'used when removing an element from the collection
        'vntIndexKey contains either the Index or Key, which is why
        'it is declared as a Variant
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
        'UPGRADE_NOTE: Object mCol may not be destroyed until it is garbage collected.
        mCol = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

    Public Function VB_AddWithObject(ByVal oExistingClient As Client) As Client
        'Used when you want to attach an existing Client-object to the collection
        'When Client is attachedt in a collection, then a new Client is also
        'attached in each of the other collections within this collection
        Dim sKey As String

        'set the properties passed into the method
        sKey = NextFreeKey(mCol)
        ' Uses the same key scheme as Add. Index is overwritten, so a client held by several
        ' collections keeps only its last key.
        mCol.Add(oExistingClient, sKey)
        oExistingClient.Index = sKey
        VB_AddWithObject = oExistingClient
    End Function
End Class
