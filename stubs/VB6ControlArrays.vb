' Stand-in for the control arrays of Microsoft.VisualBasic.Compatibility.VB6 (the VB6 compatibility
' library, not on this machine): BaseControlArray and the PictureBoxArray, LabelArray and
' PanelArray that the upgraded designers create. A designer makes the array with
' New XxxArray(components), gives each control its index with SetIndex, and the form reads the
' controls back by index (array(i) or array.Item(i)). The common events of the controls are raised
' by the array with the control as sender.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public MustInherit Class BaseControlArray
        Inherits Component
        Implements ISupportInitialize, IEnumerable

        Private ReadOnly moControls As New SortedDictionary(Of Short, Control)
        Private ReadOnly moIndexes As New Dictionary(Of Control, Short)

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal Container As IContainer)
            If Container IsNot Nothing Then Container.Add(Me)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ' The control type that this array holds.
        Protected MustOverride Function GetControlInstanceType() As Type

        Protected Function BaseGetItem(ByVal Index As Short) As Object
            Dim c As Control = Nothing
            If Not moControls.TryGetValue(Index, c) Then
                Throw New IndexOutOfRangeException("Control array element " & Index & " doesn't exist")
            End If
            Return c
        End Function

        ''' <summary>
        ''' The library's control arrays pair SetIndex with GetIndex, which returns the index of a
        ''' given control, for example the sender of an event. This stub has no GetIndex, even
        ''' though moIndexes holds the same map from control to index.
        ''' </summary>
        Public Sub SetIndex(ByVal o As Control, ByVal Index As Short)
            If o Is Nothing Then Throw New ArgumentNullException("o")
            If Not GetControlInstanceType().IsInstanceOfType(o) Then
                Throw New ArgumentException("The control is not a " & GetControlInstanceType().Name, "o")
            End If
            Dim nOld As Short
            If moIndexes.TryGetValue(o, nOld) Then
                moControls.Remove(nOld)
            Else
                HookUpControlEvents(o)
            End If
            moControls(Index) = o
            moIndexes(o) = Index
        End Sub

        Public Sub ResetIndex(ByVal o As Control)
            Dim n As Short
            If o IsNot Nothing AndAlso moIndexes.TryGetValue(o, n) Then
                moIndexes.Remove(o)
                moControls.Remove(n)
                UnhookControlEvents(o)
            End If
        End Sub

        Public ReadOnly Property Count() As Short
            Get
                Return CShort(moControls.Count)
            End Get
        End Property

        Public Function LBound() As Short
            If moControls.Count = 0 Then Return 0
            Return moControls.Keys.First()
        End Function

        Public Function UBound() As Short
            If moControls.Count = 0 Then Return -1
            Return moControls.Keys.Last()
        End Function

        ' VB6's Load: a new element like the lowest one, on the same parent, hidden.
        Public Sub Load(ByVal Index As Short)
            If moControls.ContainsKey(Index) Then Throw New ArgumentException("Control array element " & Index & " already exists")
            If moControls.Count = 0 Then Throw New InvalidOperationException("The control array has no element to copy")
            Dim oTemplate As Control = moControls(LBound())
            Dim oNew As Control = CType(Activator.CreateInstance(GetControlInstanceType()), Control)
            oNew.Bounds = oTemplate.Bounds
            oNew.Font = oTemplate.Font
            oNew.ForeColor = oTemplate.ForeColor
            oNew.BackColor = oTemplate.BackColor
            oNew.Text = oTemplate.Text
            oNew.Enabled = oTemplate.Enabled
            oNew.Visible = False
            If oTemplate.Parent IsNot Nothing Then oTemplate.Parent.Controls.Add(oNew)
            SetIndex(oNew, Index)
        End Sub

        Public Sub Unload(ByVal Index As Short)
            Dim c As Control = CType(BaseGetItem(Index), Control)
            ResetIndex(c)
            If c.Parent IsNot Nothing Then c.Parent.Controls.Remove(c)
            c.Dispose()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return moControls.Values.GetEnumerator()
        End Function

        ' Events every control array raises for its controls (sender: the control).
        Public Event Click As EventHandler
        Public Event DoubleClick As EventHandler
        Public Event Enter As EventHandler
        Public Event Leave As EventHandler
        Public Event TextChanged As EventHandler
        Public Event MouseDown As MouseEventHandler
        Public Event MouseUp As MouseEventHandler
        Public Event KeyDown As KeyEventHandler
        Public Event KeyUp As KeyEventHandler
        Public Event KeyPress As KeyPressEventHandler

        Protected Overridable Sub HookUpControlEvents(ByVal o As Control)
            AddHandler o.Click, AddressOf OnControlClick
            AddHandler o.DoubleClick, AddressOf OnControlDoubleClick
            AddHandler o.Enter, AddressOf OnControlEnter
            AddHandler o.Leave, AddressOf OnControlLeave
            AddHandler o.TextChanged, AddressOf OnControlTextChanged
            AddHandler o.MouseDown, AddressOf OnControlMouseDown
            AddHandler o.MouseUp, AddressOf OnControlMouseUp
            AddHandler o.KeyDown, AddressOf OnControlKeyDown
            AddHandler o.KeyUp, AddressOf OnControlKeyUp
            AddHandler o.KeyPress, AddressOf OnControlKeyPress
        End Sub

        Protected Overridable Sub UnhookControlEvents(ByVal o As Control)
            RemoveHandler o.Click, AddressOf OnControlClick
            RemoveHandler o.DoubleClick, AddressOf OnControlDoubleClick
            RemoveHandler o.Enter, AddressOf OnControlEnter
            RemoveHandler o.Leave, AddressOf OnControlLeave
            RemoveHandler o.TextChanged, AddressOf OnControlTextChanged
            RemoveHandler o.MouseDown, AddressOf OnControlMouseDown
            RemoveHandler o.MouseUp, AddressOf OnControlMouseUp
            RemoveHandler o.KeyDown, AddressOf OnControlKeyDown
            RemoveHandler o.KeyUp, AddressOf OnControlKeyUp
            RemoveHandler o.KeyPress, AddressOf OnControlKeyPress
        End Sub

        Private Sub OnControlClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub

        Private Sub OnControlDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent DoubleClick(sender, e)
        End Sub

        Private Sub OnControlEnter(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Enter(sender, e)
        End Sub

        Private Sub OnControlLeave(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Leave(sender, e)
        End Sub

        Private Sub OnControlTextChanged(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent TextChanged(sender, e)
        End Sub

        Private Sub OnControlMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            RaiseEvent MouseDown(sender, e)
        End Sub

        Private Sub OnControlMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            RaiseEvent MouseUp(sender, e)
        End Sub

        Private Sub OnControlKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            RaiseEvent KeyDown(sender, e)
        End Sub

        Private Sub OnControlKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            RaiseEvent KeyUp(sender, e)
        End Sub

        Private Sub OnControlKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            RaiseEvent KeyPress(sender, e)
        End Sub

    End Class

    ' What PictureBoxArray, LabelArray and PanelArray share, for their control type T.
    Public MustInherit Class ControlArray(Of T As Control)
        Inherits BaseControlArray
        Implements IExtenderProvider

        Protected Sub New()
        End Sub

        Protected Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

        Public Function CanExtend(ByVal target As Object) As Boolean Implements IExtenderProvider.CanExtend
            Return TypeOf target Is T
        End Function

        Protected Overrides Function GetControlInstanceType() As Type
            Return GetType(T)
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Short) As T
            Get
                Return CType(BaseGetItem(Index), T)
            End Get
        End Property

    End Class

    <ProvideProperty("Index", GetType(PictureBox))>
    Public Class PictureBoxArray
        Inherits ControlArray(Of PictureBox)

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

    End Class

    <ProvideProperty("Index", GetType(Label))>
    Public Class LabelArray
        Inherits ControlArray(Of Label)

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

    End Class

    <ProvideProperty("Index", GetType(Panel))>
    Public Class PanelArray
        Inherits ControlArray(Of Panel)

        Public Sub New()
        End Sub

        Public Sub New(ByVal Container As IContainer)
            MyBase.New(Container)
        End Sub

    End Class

End Namespace
