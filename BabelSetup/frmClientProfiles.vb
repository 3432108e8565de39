' Implements a two-list picker in which entries move between lstPossible and lstSelected, each
' move rebuilding the entry with its string and data. Select and unselect buttons all go through
' ProfileSelect or ProfileUnSelect, which do nothing for index -1. OK and Cancel only hide the
' form and set a flag; the caller reads it through AnythingChanged once the form is hidden, and
' can clear it with ResetAnythingChanged.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class frmClientProfiles
    Private frmClientSettings As frmClientSettings
    Private bAnythingChanged As Boolean
    ''' <summary>
    ''' Scratch item shared by both move routines; it is replaced by a new instance on every move.
    ''' </summary>
    Dim listitem As New _MyListBoxItem("", 0)

    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        Me.Hide()
        bAnythingChanged = False
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.Hide()
        bAnythingChanged = True
    End Sub
    Private Sub cmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectAll.Click
        Dim intCounter As Short
        ' Walks backwards so each RemoveAt leaves the lower, still-unvisited indices in place.
        ' With 3 items it moves indices 2, 1 and 0, so they land in lstSelected in reverse order.
        For intCounter = lstPossible.Items.Count - 1 To 0 Step -1
            ProfileSelect(intCounter)
        Next
        'Turn on top item
        If lstSelected.Items.Count > 0 Then
            lstSelected.SelectedIndex = 0
        End If
    End Sub
    Private Sub cmdSelectOne_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectOne.Click

        Dim intCounter As Integer
        ' SelectedIndex is -1 when nothing is highlighted, and ProfileSelect then does nothing.
        intCounter = lstPossible.SelectedIndex
        ProfileSelect(intCounter)
        'Turn on top item
        If lstPossible.Items.Count > 0 Then
            lstPossible.SelectedIndex = 0
        End If
    End Sub
    Private Sub ProfileSelect(ByRef iIndex As Short)
        Dim sString As String

        If iIndex > -1 Then
            ' Late-bound member access, which Option Strict Off allows on the untyped list items.
            sString = lstPossible.Items.Item(iIndex).itemstring
            ' A fresh instance keeps the object already added to a list from being changed by this
            ' move.
            listitem = New _MyListBoxItem("", 0)
            listitem.ItemString = sString
            listitem.ItemData = lstPossible.Items.Item(iIndex).itemdata
            ' Removal comes only after the string and data have been copied out.
            lstPossible.Items.RemoveAt(iIndex)
            lstSelected.Items.Add(listitem)

        End If
    End Sub

    Private Sub cmdUnSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUnselectAll.Click
        Dim intCounter As Short
        For intCounter = lstSelected.Items.Count - 1 To 0 Step -1
            ProfileUnSelect(intCounter)
        Next
        'Finally, turn on top item
        If lstPossible.Items.Count > 0 Then
            lstPossible.SelectedIndex = 0
        End If

    End Sub
    Private Sub cmdUnselectOne_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUnselectOne.Click
        ProfileUnSelect(lstSelected.SelectedIndex)
        'Turn on top item
        If lstSelected.Items.Count > 0 Then
            lstSelected.SelectedIndex = 0
        End If
    End Sub
    Private Sub ProfileUnSelect(ByVal iIndex As Short)
        Dim sString As String

        If iIndex > -1 Then
            sString = lstSelected.Items.Item(iIndex).itemstring
            listitem = New _MyListBoxItem("", 0)
            listitem.ItemString = sString
            listitem.ItemData = lstSelected.Items.Item(iIndex).itemdata
            lstPossible.Items.Add(listitem)
            ' Highlights the entry just appended to the end of lstPossible.
            lstPossible.SelectedIndex = lstPossible.Items.Count - 1

            lstSelected.Items.RemoveAt(iIndex)
        End If
    End Sub
    Private Sub frmClientProfiles_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        vb_Utils.FormvbStyle(Me, "", 0, 110)
        FormLRSCaptions(Me)
    End Sub
    ''' <summary>
    ''' True only after OK was pressed; Cancel and ResetAnythingChanged set it to False.
    ''' </summary>
    Function AnythingChanged() As Boolean
        AnythingChanged = bAnythingChanged
    End Function
    Function ResetAnythingChanged() As Boolean
        bAnythingChanged = False
    End Function
End Class
