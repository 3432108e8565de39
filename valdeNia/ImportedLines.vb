' Wraps a Visual Basic Collection of ImportedLine objects, created in the constructor, for adding,
' fetching, counting, removing and looping. Add stores each new line under a key from NextFreeKey
' and copies that key into the line's Index.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq

<System.Runtime.InteropServices.ProgId("ImportedLines_NET.ImportedLines")> Public Class ImportedLines
    Implements System.Collections.IEnumerable

    Private mCol As Collection

    ''' <summary>
    ''' Being ByRef, sKey returns the generated key to the caller, and any value passed in is
    ''' replaced.
    ''' </summary>
    Public Function Add(Optional ByRef sKey As String = "") As ImportedLine

        Dim oImportedLine As New ImportedLine

        sKey = NextFreeKey(mCol)
        ' An empty key stores the line by position only, which leaves its Index at 0.
        If Len(sKey) = 0 Then
            mCol.Add(oImportedLine)
        Else
            ' Keys are kept unique, since a repeated key makes
            ' Collection.Add throw.
            mCol.Add(oImportedLine, sKey)
            oImportedLine.Index = sKey
        End If

        Add = oImportedLine
        oImportedLine = Nothing

    End Function

    ''' <summary>
    ''' Accepts either a 1-based position or a string key.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As ImportedLine
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count()
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator
    End Function
    Public Sub Remove(ByRef vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    Private Sub Class_Initialize_Renamed()
        mCol = New Collection
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Terminate_Renamed()
        mCol = Nothing
    End Sub

End Class
