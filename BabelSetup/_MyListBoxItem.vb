' Pairs a display string with an integer value, so the object shows its text wherever it is turned
' into a string and counts as equal to anything whose string form matches that text.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ApplicationServices
Imports valdeNia

Public Class _MyListBoxItem
	Private m_ItemData As Integer
	Private m_ItemString As String = ""

	Public Sub New(Optional ByVal sItemString As String = "", Optional ByVal iItemData As Integer = 0)
		m_ItemString = sItemString
		m_ItemData = iItemData
	End Sub
	Public Property ItemData() As Integer
		Get
			Return m_ItemData
		End Get
		Set(ByVal value As Integer)
			m_ItemData = value
		End Set
	End Property
	Public Property ItemString() As String
		Get
			Return m_ItemString
		End Get

		Set(ByVal value As String)
			m_ItemString = value
		End Set
	End Property
	Public Overrides Function ToString() As String
		Return m_ItemString
	End Function
	''' <summary>
	''' Only the text is compared: the item equals a plain String or another item with the same
	''' ItemString, even when ItemData differs.
	''' </summary>
	Public Overrides Function Equals(obj As Object) As Boolean
		Return (obj.ToString = m_ItemString)
	End Function
End Class
