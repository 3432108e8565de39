Public Class ErrorObjects

    Implements System.Collections.IEnumerable

    ' local variable to hold collection
    Private mCol As Collection

    ''' <summary>
    ''' sKey is ByRef and is always overwritten, so any key the caller passes is replaced. Str gives
    ''' a leading space, so the third item's key is " 3" and CDbl(" 3") gives Index 3.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As ErrorObject
        ' create a new object
        Dim objNewMember As ErrorObject
        objNewMember = New ErrorObject

        'set the properties passed into the method
        sKey = NextFreeKey(mCol)
        ' Str never returns an empty string, so only the Else branch runs.
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            ' The key starts at Count + 1 and moves up past any key still in use, so it stays
            ' unique after a Remove.
            mCol.Add(objNewMember, sKey)
            objNewMember.Index = CDbl(sKey)
        End If

        ' return the object created
        Add = objNewMember
        objNewMember = Nothing

    End Function

    ''' <summary>
    ''' Stores and returns the passed instance itself, overwriting its Index.
    ''' </summary>
    Public Function VB_AddWithObject(ByRef oExistingErrorObject As ErrorObject) As ErrorObject
        ' create a new object
        Dim sKey As String

        'set the properties passed into the method
        sKey = NextFreeKey(mCol)

        mCol.Add(oExistingErrorObject, sKey)
        oExistingErrorObject.Index = CDbl(sKey)
        ' return the object created
        Return oExistingErrorObject

    End Function

    ''' <summary>
    ''' An integer is a 1-based position. A string must match the key, leading space included.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As ErrorObject
        Get
            Return CType(mCol.Item(vntIndexKey), ErrorObject)

        End Get
    End Property

    Public ReadOnly Property Count() As Long
        Get
            Return mCol.Count()
        End Get
    End Property

    Public Sub Remove(ByRef vntIndexKey As Object)

        mCol.Remove(vntIndexKey)

    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Initialize_Renamed()
        ' creates the collection when this class is created
        mCol = New Collection
    End Sub

    Private Sub Class_Terminate_Renamed()
        ' destroys collection when this class is terminated
        mCol = Nothing
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator
    End Function
End Class
