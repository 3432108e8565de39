' Stand-in for Microsoft.VisualBasic.Compatibility.VB6 (the VB6 compatibility library, not on this
' machine): the members of its Support module that the parts call, written over the VB run-time
' and WinForms: twips and pixels, ShowForm, CopyArray, item data of list and combo boxes, the
' active control, font changes and the default button. Format is in VB6Format.vb, the control
' arrays in VB6ControlArrays.vb.
Option Strict Off
Option Explicit On

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Enum FormShowConstants
        Modeless = 0
        Modal = 1
    End Enum

    Partial Public Module Support

        ' VB6 measured forms in twips: 1440 a logical inch, 96 pixels a logical inch here.
        Private Const nTwipsPerInch As Double = 1440.0
        Private Const nPixelsPerInch As Double = 96.0

        Public Function TwipsPerPixelX() As Single
            Return CSng(nTwipsPerInch / nPixelsPerInch)
        End Function

        Public Function TwipsPerPixelY() As Single
            Return CSng(nTwipsPerInch / nPixelsPerInch)
        End Function

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X / TwipsPerPixelX()
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y / TwipsPerPixelY()
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerPixelX()
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixelY()
        End Function

        ' Shows a form as VB6's Form.Show did: modal (1) waits until it is closed.
        Public Sub ShowForm(ByVal Form As System.Windows.Forms.Form, Optional ByVal Modal As Integer = FormShowConstants.Modeless, Optional ByVal OwnerForm As Object = Nothing)
            Dim oOwner As System.Windows.Forms.IWin32Window = TryCast(OwnerForm, System.Windows.Forms.IWin32Window)
            If Modal = FormShowConstants.Modal Then
                If oOwner Is Nothing Then
                    Form.ShowDialog()
                Else
                    Form.ShowDialog(oOwner)
                End If
            Else
                If oOwner Is Nothing Then
                    Form.Show()
                Else
                    Form.Show(oOwner)
                End If
            End If
        End Sub

        ' A copy of an array (VB6 assigned arrays by value).
        Public Function CopyArray(ByVal SourceArray As System.Array) As System.Array
            If SourceArray Is Nothing Then Return Nothing
            Return CType(SourceArray.Clone(), System.Array)
        End Function

        ' ItemData of a ListBox or ComboBox item: kept in a ListBoxItem that replaces the item.
        Public Sub SetItemData(ByVal Control As Object, ByVal Index As Integer, ByVal ItemData As Integer)
            Dim oItems As System.Collections.IList = ItemsOf(Control)
            Dim oItem As Object = oItems(Index)
            Dim oListItem As ListBoxItem = TryCast(oItem, ListBoxItem)
            If oListItem IsNot Nothing Then
                oListItem.ItemData = ItemData
            Else
                Dim nSelected As Integer = SelectedIndexOf(Control)
                oItems(Index) = New ListBoxItem(ItemTextOf(Control, oItem), ItemData)
                If nSelected = Index Then SetSelectedIndex(Control, Index)
            End If
        End Sub

        Public Function GetItemData(ByVal Control As Object, ByVal Index As Integer) As Integer
            Dim oListItem As ListBoxItem = TryCast(ItemsOf(Control)(Index), ListBoxItem)
            If oListItem Is Nothing Then Return 0
            Return oListItem.ItemData
        End Function

        Public Function GetItemString(ByVal Control As Object, ByVal Index As Integer) As String
            Return ItemTextOf(Control, ItemsOf(Control)(Index))
        End Function

        Private Function ItemsOf(ByVal Control As Object) As System.Collections.IList
            If TypeOf Control Is System.Windows.Forms.ListBox Then Return DirectCast(Control, System.Windows.Forms.ListBox).Items
            If TypeOf Control Is System.Windows.Forms.ComboBox Then Return DirectCast(Control, System.Windows.Forms.ComboBox).Items
            Throw New ArgumentException("Not a ListBox or ComboBox", "Control")
        End Function

        Private Function ItemTextOf(ByVal Control As Object, ByVal oItem As Object) As String
            Dim lc As System.Windows.Forms.ListControl = TryCast(Control, System.Windows.Forms.ListControl)
            If lc IsNot Nothing Then Return lc.GetItemText(oItem)
            Return If(oItem Is Nothing, "", oItem.ToString())
        End Function

        Private Function SelectedIndexOf(ByVal Control As Object) As Integer
            Dim lc As System.Windows.Forms.ListControl = TryCast(Control, System.Windows.Forms.ListControl)
            If lc Is Nothing Then Return -1
            Return lc.SelectedIndex
        End Function

        Private Sub SetSelectedIndex(ByVal Control As Object, ByVal Index As Integer)
            Dim lc As System.Windows.Forms.ListControl = TryCast(Control, System.Windows.Forms.ListControl)
            If lc IsNot Nothing Then lc.SelectedIndex = Index
        End Sub

        ' The control that has the focus on the active form (inside containers too).
        Public Function GetActiveControl() As System.Windows.Forms.Control
            Dim oForm As System.Windows.Forms.Form = System.Windows.Forms.Form.ActiveForm
            If oForm Is Nothing Then Return Nothing
            Dim oControl As System.Windows.Forms.Control = oForm.ActiveControl
            Do While TypeOf oControl Is System.Windows.Forms.ContainerControl AndAlso DirectCast(oControl, System.Windows.Forms.ContainerControl).ActiveControl IsNot Nothing
                oControl = DirectCast(oControl, System.Windows.Forms.ContainerControl).ActiveControl
            Loop
            Return oControl
        End Function

        Private Function FontChangeStyle(ByVal CurrentFont As System.Drawing.Font, ByVal eStyle As System.Drawing.FontStyle, ByVal bOn As Boolean) As System.Drawing.Font
            Dim eNew As System.Drawing.FontStyle = If(bOn, CurrentFont.Style Or eStyle, CurrentFont.Style And Not eStyle)
            Return New System.Drawing.Font(CurrentFont, eNew)
        End Function

        Public Function FontChangeBold(ByVal CurrentFont As System.Drawing.Font, ByVal Bold As Boolean) As System.Drawing.Font
            Return FontChangeStyle(CurrentFont, System.Drawing.FontStyle.Bold, Bold)
        End Function

        Public Function FontChangeItalic(ByVal CurrentFont As System.Drawing.Font, ByVal Italic As Boolean) As System.Drawing.Font
            Return FontChangeStyle(CurrentFont, System.Drawing.FontStyle.Italic, Italic)
        End Function

        ' VB6's Default property of a command button: the form's AcceptButton.
        Public Sub SetDefault(ByVal Button As System.Windows.Forms.Button, ByVal [Default] As Boolean)
            Dim oForm As System.Windows.Forms.Form = Button.FindForm()
            If oForm Is Nothing Then Return
            If [Default] Then
                oForm.AcceptButton = Button
            ElseIf oForm.AcceptButton Is Button Then
                oForm.AcceptButton = Nothing
            End If
        End Sub

    End Module

    ' An item of a ListBox or ComboBox with VB6's ItemData.
    Public Class ListBoxItem

        Public ItemString As String
        Public ItemData As Integer

        Public Sub New(ByVal ItemString As String, Optional ByVal ItemData As Integer = 0)
            Me.ItemString = ItemString
            Me.ItemData = ItemData
        End Sub

        Public Overrides Function ToString() As String
            Return ItemString
        End Function

    End Class

End Namespace
