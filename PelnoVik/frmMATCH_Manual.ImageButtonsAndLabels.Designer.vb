Partial Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    Public WithEvents imgPrintForm As System.Windows.Forms.PictureBox
    Public WithEvents imgClose As System.Windows.Forms.PictureBox
    Public WithEvents imgFind3 As System.Windows.Forms.PictureBox
    Public WithEvents imgFind2 As System.Windows.Forms.PictureBox
    Public WithEvents imgFind1 As System.Windows.Forms.PictureBox
    Public WithEvents imgFindInvoice As System.Windows.Forms.PictureBox
    Public WithEvents imgFindCustomer As System.Windows.Forms.PictureBox
    Public WithEvents imgFindAmount As System.Windows.Forms.PictureBox
    Public WithEvents imgFront As System.Windows.Forms.PictureBox
    Public WithEvents imgDelete As System.Windows.Forms.PictureBox
    Public WithEvents imgUndo As System.Windows.Forms.PictureBox
    Public WithEvents imgTick As System.Windows.Forms.PictureBox
    Public WithEvents imgLast As System.Windows.Forms.PictureBox
    Public WithEvents imgNext As System.Windows.Forms.PictureBox
    Public WithEvents imgPrevious As System.Windows.Forms.PictureBox
    Public WithEvents imgFirst As System.Windows.Forms.PictureBox
    Public WithEvents lblSeek As System.Windows.Forms.Label
    Public WithEvents lblProgress As System.Windows.Forms.Label
    Public WithEvents lblError As System.Windows.Forms.Label
End Class
