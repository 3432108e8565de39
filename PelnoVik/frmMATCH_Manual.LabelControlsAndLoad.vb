' Declares the form's label, image, picture box and checkbox control fields and its Load handler,
' which only sets bLoaded. With Option Strict Off, implicit narrowing conversions and late binding
' are allowed in this file.
Option Strict Off
Option Explicit On
Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses receive these controls' events.
    ''' </summary>
    Public WithEvents lblCurrency As System.Windows.Forms.Label
    Public WithEvents lblRef2 As System.Windows.Forms.Label
    Public WithEvents lblRef1 As System.Windows.Forms.Label
    Public WithEvents lblAmount As System.Windows.Forms.Label
    Public WithEvents lblToAccount As System.Windows.Forms.Label
    Public WithEvents lblDate As System.Windows.Forms.Label
    Public WithEvents ImageList2 As System.Windows.Forms.ImageList
    Public WithEvents imgGreen As System.Windows.Forms.PictureBox
    Public WithEvents imgRed As System.Windows.Forms.PictureBox
    Public WithEvents imgYellow As System.Windows.Forms.PictureBox
    Public WithEvents imgBlue As System.Windows.Forms.PictureBox
    Public WithEvents chkERPAll As System.Windows.Forms.CheckBox
    Public WithEvents lblPayersCC As System.Windows.Forms.Label

    ''' <summary>
    ''' Runs when the form's Load event fires, before the form is first displayed.
    ''' </summary>
    Public Sub frmMATCH_Manual_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        ' Nothing in this file sets bLoaded back to False.
        bLoaded = True

    End Sub

End Class
