Option Strict Off
Option Explicit On
''' <summary>
''' The ProgId lets COM callers create this collection by name.
''' </summary>
<System.Runtime.InteropServices.ProgId("Payments_NET.Payments")> Public Class Payments
    Implements System.Collections.IEnumerable
    Private mCol As Collection
    Private aPaymentsSorted(,) As Double
    Private oCargo As Cargo

    Public Function Add(Optional ByRef sKey As String = "") As Payment
        'create a new object
        Dim objNewMember As Payment
        objNewMember = New Payment


        'set the properties passed into the method
        sKey = NextFreeKey(mCol)
        ' Because Str never returns an empty string, the unkeyed branch is not taken.
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            ' The key starts at count+1 and moves up past any key already in use, so it stays
            ' unique after a Remove.
            mCol.Add(objNewMember, sKey)
            ' Val ignores the leading space, so Index is the number in the key.
            objNewMember.Index = Val(sKey)
        End If
        objNewMember.Cargo = oCargo

        'return the object created
        Add = objNewMember
        objNewMember = Nothing


    End Function

    ''' <summary>
    ''' An integer selects by 1-based position. A string must match the key exactly, leading space
    ''' included.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As Payment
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
            Count = mCol.Count()
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator
    End Function

    Friend WriteOnly Property Cargo() As Cargo
        Set(ByVal value As Cargo)
            If IsReference(value) = False Then
                RaiseInvalidObject()
            End If
            oCargo = value
        End Set
    End Property

    Public ReadOnly Property VB_Sorting() As Object
        Get
            ' The raw array is returned, and it is Nothing until SetPaymentsSorted has run.
            VB_Sorting = aPaymentsSorted
        End Get
    End Property

    ''' <summary>
    ''' The Integer is a position, not a key. Later items shift down, so their Index no longer
    ''' matches their position.
    ''' </summary>
    Public Sub Remove(ByRef vntIndexKey As Integer)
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
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        'destroys collection when this class is terminated
        mCol = Nothing

    End Sub

    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' Index is the new upper bound of the last dimension. Raising it adds a slot, and lowering it
    ''' drops entries above it. Row 0 holds the original index, row 1 the change value and row 2 the
    ''' total, reset to 0.
    ''' </summary>
    Friend Function SetPaymentsSorted(ByRef Index As Integer, ByRef iOrigIndex As Integer, ByRef lChangeValue As Integer) As Boolean
        ' Used by Cargo when sorting the payments,
        '   in order to avoid creating new objects
        ReDim Preserve aPaymentsSorted(2, Index)
        aPaymentsSorted(0, Index) = iOrigIndex
        aPaymentsSorted(1, Index) = lChangeValue
        aPaymentsSorted(2, Index) = 0

    End Function
    Friend Function AddTotalAmount(ByRef Index As Integer, ByRef nTotalAmount As Double) As Boolean

        ' This needs a prior SetPaymentsSorted call reaching this Index; otherwise the index is
        ' out of range.
        aPaymentsSorted(2, Index) = nTotalAmount

    End Function
    Public Function VB_AddWithObject(ByRef oExistingPayment As Payment) As Payment
        Dim sKey As String


        'set the properties passed into the method
        sKey = Str(mCol.Count + 1)

        ' The payment is added without a key, so only its position can find it. Its Index is
        ' count+1 taken before the add, which equals that new position.
        mCol.Add(oExistingPayment)
        oExistingPayment.Index = Val(sKey)
        VB_AddWithObject = oExistingPayment

    End Function
End Class
