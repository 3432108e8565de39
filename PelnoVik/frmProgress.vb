Option Strict Off
Option Explicit On
Friend Class frmProgress
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Short fields, so values above 32767 overflow.
	''' </summary>
	Public iStartPointImport, iProgImport As Short
	
	''' <summary>
	''' Overrides the third bar's orange designer ForeColor on each load, then applies the shared
	''' form styling.
	''' </summary>
	Private Sub frmProgress_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		' VB6 Error: system color property unknown
		prgActionProsess3.ForeColor = System.Drawing.ColorTranslator.FromOle(&H1599FE)
        'UPGRADE_WARNING: Call FormvbStyle has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="E08345B6-11BC-46B4-BAC4-BA8598E48406"'
        Call vb_Utils.FormvbStyle(Me, "dollar.jpg", 500, 50)
	End Sub
End Class
