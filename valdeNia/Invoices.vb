Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq

<System.Runtime.InteropServices.ProgId("Invoices_NET.Invoices")> Public Class Invoices
	Implements System.Collections.IEnumerable
	'local variable to hold collection
	Private mCol As Collection

    ' Added 10.04.2019 - Pointer to Cargo object
    Private oCargo As Cargo

	Public Function Add(Optional ByRef sKey As String = "") As Invoice
		'create a new object
		Dim objNewMember As Invoice
		objNewMember = New Invoice
		
		'set the properties passed into the method
		sKey = NextFreeKey(mCol)
		If Len(sKey) = 0 Then
			mCol.Add(objNewMember)
		Else
			' Str gives positive numbers a leading space, so with 2 invoices and no removals the key and Index are
			' " 3". The caller's ByRef sKey is overwritten with it.
			mCol.Add(objNewMember, sKey)
			objNewMember.Index = sKey
		End If

		' Stays Nothing until the Cargo property has been set on this collection.
		objNewMember.Cargo = oCargo
		
		'return the object created
		Add = objNewMember
		objNewMember = Nothing
		
	End Function

    ' Changed 13.11.2019
    ' Changed from NO default parameterw to an input of Index
    ' Changed to PUBLIC MEMBER. Default = Item
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Integer) As Invoice
        Get
            ' An Integer argument makes Collection.Item use a 1-based position, not the key.
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count
        End Get
    End Property

    ' Referere til Nedbryting i Cargo 
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return mCol.GetEnumerator()
    End Function

    Friend WriteOnly Property Cargo() As Cargo
        Set(ByVal Value As Cargo)
            If Not IsReference(Value) Then
                vb_Utils.RaiseInvalidObject()
            End If
            oCargo = Value
        End Set
    End Property
    Sub Remove(ByRef vntIndexKey As Object)
        ' Removes by 1-based position, so later items move down one place.
        mCol.Remove(CInt(vntIndexKey))
    End Sub

    Private Sub Class_Initialize_Renamed()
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

    ' Added 28.08.2020 - Add WITH another object
    Public Function VB_AddWithObject(ByRef oExistingInvoice As Invoice) As Invoice

        'set the properties passed into the method
        Dim sKey As String = Str(mCol.Count + 1)
        ' Added without a key, and the invoice keeps its own Cargo.
        mCol.Add(oExistingInvoice)
        oExistingInvoice.Index = sKey

        'return the object created
        Return oExistingInvoice

    End Function

End Class
