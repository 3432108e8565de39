Imports System.Windows.Forms
Imports System.Reflection

''' <summary>
''' Plays the user at the setup screens: each step waits until the named form is the top form
''' shown, then acts on it. A message box that turns up is noted and answered.
''' </summary>
Friend Class ScreenUser
    Implements IDisposable

    Private ReadOnly oSteps As New Queue(Of KeyValuePair(Of String, Action(Of Form)))
    Private WithEvents oTimer As New Timer With {.Interval = 50}
    Private ReadOnly oAnswered As New List(Of Form)
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Errors As New List(Of Exception)
    ''' <summary>The button pressed on a message box.</summary>
    Public Answer As String = "OK"
    ' Screens still up after a minute are cancelled, so that a test that went astray ends.
    Private ReadOnly oClock As Stopwatch = Stopwatch.StartNew()

    Public Function At(ByVal sForm As String, ByVal oAction As Action(Of Form)) As ScreenUser
        oSteps.Enqueue(New KeyValuePair(Of String, Action(Of Form))(sForm, oAction))
        oTimer.Start()
        Return Me
    End Function

    Public ReadOnly Property StepsLeft As Integer
        Get
            Return oSteps.Count
        End Get
    End Property

    Private Sub oTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles oTimer.Tick
        Dim oTop As Form = Nothing
        For Each oForm As Form In Application.OpenForms
            UiScript.Seen(oForm)
            If oForm.Visible Then oTop = oForm
        Next
        If oTop Is Nothing Then Exit Sub
        If oClock.Elapsed.TotalSeconds > 60 AndAlso oTop.Enabled Then
            Dim oCancel() As Control = oTop.Controls.Find("CmdCancel", True)
            If oCancel.Length > 0 Then oTop.BeginInvoke(New MethodInvoker(AddressOf CType(oCancel(0), Button).PerformClick)) Else oTop.Hide()
            Exit Sub
        End If
        If oAnswered.Contains(oTop) Then Exit Sub
        If oTop.GetType.Name = "MessageBoxForm" Then
            ' Mono's message box keeps its text in a field of its own.
            oAnswered.Add(oTop)
            Messages.Add(CStr(oTop.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oTop)))
            For Each oControl As Control In oTop.Controls
                If TypeOf oControl Is Button AndAlso oControl.Text.Replace("&", "") = Answer Then
                    oTop.BeginInvoke(New MethodInvoker(AddressOf CType(oControl, Button).PerformClick))
                End If
            Next
        ElseIf oSteps.Count > 0 AndAlso oSteps.Peek.Key = oTop.Name AndAlso oTop.Enabled Then
            Dim oStep As KeyValuePair(Of String, Action(Of Form)) = oSteps.Dequeue()
            ' Run after this tick, so that a dialog the step opens has a message loop of its own.
            oTop.BeginInvoke(New MethodInvoker(Sub()
                                                   Try
                                                       oStep.Value.Invoke(oTop)
                                                   Catch ex As Exception
                                                       Errors.Add(ex)
                                                   End Try
                                               End Sub))
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oTimer.Dispose()
        UiScript.Release()
    End Sub

    Public Shared Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
        Return CType(oForm.Controls.Find(sName, True)(0), T)
    End Function

    Public Shared Sub Press(ByVal oForm As Form, ByVal sButton As String)
        Find(Of Button)(oForm, sButton).PerformClick()
    End Sub
End Class
