' Dialog for writing an external and an internal comment, each in its own text box, with
' ready-made phrases offered in two combo boxes. Callers pass the phrase arrays, and optionally
' call InitialMode, before the form loads. Picking a phrase, or typing at the very start of a box,
' adds a header line with the Windows user name and the current date and time.
' bInitialPresentation holds headers back until a text box is left. bAddedFromListbox keeps a pick
' from getting a second header.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Public Class frmEvdemexComments
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' While True, no header is added. Leaving either text box sets it False, and a typed header
    ''' sets it True again.
    ''' </summary>
    Private bInitialPresentation As Boolean = True
    Private aExternalTexts() As String
    Private aInternalTexts() As String
    ''' <summary>
    ''' Set by a pick so that the TextChanged raised by the pick's own Text assignment adds nothing
    ''' more.
    ''' </summary>
    Private bAddedFromListbox As Boolean = False

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Passing False lets headers appear from the first edit, without first leaving a text box.
    ''' </summary>
    Public Sub InitialMode(ByVal b As Boolean)
        bInitialPresentation = b
    End Sub
    Private Sub frmEvdemexComments_Load() Handles MyBase.Load
        ' The lists offer the texts handed in through ExternalTexts and InternalTexts, in their order.
        If Not aExternalTexts Is Nothing Then cmbExternal.Items.AddRange(aExternalTexts)
        If Not aInternalTexts Is Nothing Then cmbInternal.Items.AddRange(aInternalTexts)
    End Sub
    ''' <summary>
    ''' Read only at Load, so it must be called before the form is shown. Item order matches the
    ''' array, which lets SelectedIndex index it directly.
    ''' </summary>
    Public Sub ExternalTexts(ByVal a() As String)
        aExternalTexts = a
    End Sub
    Public Sub InternalTexts(ByVal a() As String)
        aInternalTexts = a
    End Sub

    Private Sub cmbExternal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbExternal.SelectedIndexChanged
        If Not bInitialPresentation Then
            bAddedFromListbox = True
            ' The new entry goes on top, in this order: the header line, the chosen phrase, then
            ' the earlier text.
            txtExternal.Text = Environ$("Username") & " " & VB6.Format(Date.Now, "yyyy.mm.dd") & "-" & VB6.Format(Date.Now, "hh:mm:ss") & vbCrLf & aExternalTexts(cmbExternal.SelectedIndex) & vbCrLf & txtExternal.Text
        End If
    End Sub

    Private Sub cmbInternal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbInternal.SelectedIndexChanged
        If Not bInitialPresentation Then
            bAddedFromListbox = True
            txtInternal.Text = Environ$("Username") & " " & VB6.Format(Date.Now, "yyyy.mm.dd") & "-" & VB6.Format(Date.Now, "hh:mm:ss") & vbCrLf & aInternalTexts(cmbInternal.SelectedIndex) & vbCrLf & txtInternal.Text
        End If
    End Sub

    Private Sub txtExternal_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExternal.Leave
        bInitialPresentation = False
    End Sub

    Private Sub txtExternal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExternal.TextChanged
        Dim lLen As Long = 0
        Dim cmbText As String = txtExternal.Text

        If Not bAddedFromListbox Then
            ' A caret below 2 means typing began at the start of the box. Setting the flag first
            ' stops the nested TextChanged from adding a second header.
            If txtExternal.SelectionStart < 2 And Not bInitialPresentation Then
                bInitialPresentation = True
                txtExternal.Text = Environ$("Username") & " " & VB6.Format(Date.Now, "yyyy.mm.dd") & "-" & VB6.Format(Date.Now, "hh:mm:ss") & vbCrLf & cmbText
                ' The header length places the caret after the typed text. With a 4-letter user
                ' name, 4+1+10+1+8+2 gives 26, so SelectionStart becomes 27.
                lLen = Len(Environ$("Username") & " " & VB6.Format(Date.Now, "yyyy.mm.dd") & "-" & VB6.Format(Date.Now, "hh:mm:ss") & vbCrLf)
                txtExternal.SelectionStart = lLen + 1
            End If
        End If
        ' It is cleared every time, so only the change that comes straight after a pick is
        ' skipped.
        bAddedFromListbox = False
    End Sub

    Private Sub txtInternal_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInternal.Leave
        bInitialPresentation = False
    End Sub

    Private Sub txtInternal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInternal.TextChanged
        Dim lLen As Long = 0
        Dim cmbText As String = txtInternal.Text

        If Not bAddedFromListbox Then
            ' Same as txtExternal_TextChanged, applied to the internal text.
            If txtInternal.SelectionStart < 2 And Not bInitialPresentation Then
                bInitialPresentation = True
                txtInternal.Text = Environ$("Username") & " " & VB6.Format(Date.Now, "yyyy.mm.dd") & "-" & VB6.Format(Date.Now, "hh:mm:ss") & vbCrLf & cmbText
                lLen = Len(Environ$("Username") & " " & VB6.Format(Date.Now, "yyyy.mm.dd") & "-" & VB6.Format(Date.Now, "hh:mm:ss") & vbCrLf)
                txtInternal.SelectionStart = lLen + 1
            End If
        End If
        bAddedFromListbox = False
    End Sub

End Class
