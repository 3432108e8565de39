' Shows a small dialog whose layout and checks depend on the sSpecial string, which must be set
' before the form loads. "LANVITIX_NV" shows a labelled combo box. "SYBEVEL" shows a from-date and
' a to-date box and a checkbox. Any other value keeps the designer layout. Load, Paint and OK all
' switch on sSpecial. Both buttons hide the form instead of closing it, so bAbandon and the
' control values stay readable afterwards. Option Compare Text makes the string comparisons on
' sSpecial case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility

Friend Class frmSpecial
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Selects the layout in Load, the separator position in Paint and whether OK validates dates.
	''' </summary>
	Public sSpecial As String
	''' <summary>
	''' True means the dialog was not confirmed; Load sets it True every time the form loads, and
	''' only an OK that passes every check sets it False.
	''' </summary>
	Public bAbandon As Boolean
	
	Private Sub thisForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
		'****************************************************
		' This is an ugly fix to draw a line under a
		' seems the is no other possible way to do it.
		'****************************************************
		
		Select Case sSpecial
			
			Case "LANVITIX_NV" 'Gammel
				' The orange line sits halfway between the combo box and the buttons, using
				' integer division; for example, a bottom of 120 and a top of 160 give y = 140.
				e.Graphics.DrawLine(Pens.Orange, 9, (cmbCombobox.Bottom + cmdOK.Top) \ 2, 582, (cmbCombobox.Bottom + cmdOK.Top) \ 2)
				
			Case "SYBEVEL"
				e.Graphics.DrawLine(Pens.Orange, 9, (Check1.Bottom + cmdOK.Top) \ 2, 582, (Check1.Bottom + cmdOK.Top) \ 2)
				
			Case Else 'Dnaul
				' Without a mode-specific anchor control, the line uses a fixed y of 230 pixels.
				e.Graphics.DrawLine(Pens.Orange, 9, 230, 582, 230)
				
		End Select
		
	End Sub
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		bAbandon = True
		Me.Hide()
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		Dim sTmp1 As String
		Dim sTmp2 As String
		Dim sTmp3 As String
		Dim bContinue As Boolean
		
		bContinue = True
		' Only the date mode validates; every other mode accepts OK immediately.
		If sSpecial = "SYBEVEL" Then
			' Counts dots by comparing lengths: "01.02.2024" has length 10 and 8 without dots, so
			' the difference is 2; any other count shows the format message.
			If Len(Text1.Text) - Len(Replace(Text1.Text, ".", "")) = 2 Then
				' Day is the text before the first dot, month is up to two characters after it,
				' and year is the last four characters; "5.1.2023" gives month "1." trimmed to
				' "1", so the result is day 5, month 1, year 2023.
				sTmp1 = VB.Left(Text1.Text, InStr(Text1.Text, ".") - 1)
				sTmp2 = Mid(Text1.Text, InStr(Text1.Text, ".") + 1, 2)
				If VB.Right(sTmp2, 1) = "." Then sTmp2 = VB.Left(sTmp2, 1)
				sTmp3 = VB.Right(Text1.Text, 4)
				
				' Each check shows its own message and execution continues, so one bad date can
				' produce several messages; Val gives 0 for non-numeric text, which fails the
				' ranges.
				If Val(sTmp3) < 2000 Or Val(sTmp3) > 2099 Then
					MsgBox(LRSCommon(20032) & LRSCommon(20031), MsgBoxStyle.Information)
					bContinue = False
				End If
				If Val(sTmp2) < 1 Or Val(sTmp2) > 12 Then
					MsgBox(LRSCommon(20033) & LRSCommon(20031), MsgBoxStyle.Information)
					bContinue = False
				End If
				If Val(sTmp1) < 1 Or Val(sTmp1) > 31 Then
					MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
					bContinue = False
				End If
				' April, June, September and November are capped at 30 days.
				If Val(sTmp2) = 4 Or Val(sTmp2) = 6 Or Val(sTmp2) = 9 Or Val(sTmp2) = 11 Then
					If Val(sTmp1) > 30 Then
						MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
						bContinue = False
					End If
				End If
				If Val(sTmp2) = 2 Then
					' February 29 passes only in leap years: 2024 passes (Mod 4 = 0), 2023 fails,
					' and 2000 passes because 2000 Mod 400 = 0.
					If Val(sTmp1) > 29 Or (Val(sTmp1) = 29 And (Val(sTmp3) Mod 4 <> 0 Or (Val(sTmp3) Mod 100 = 0 And Val(sTmp3) Mod 400 <> 0))) Then
						MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
						bContinue = False
					End If
				End If
				
				' The to-date is examined only when the from-date had exactly two dots, using the
				' same rules.
				If Len(Text2.Text) - Len(Replace(Text2.Text, ".", "")) = 2 Then
					sTmp1 = VB.Left(Text2.Text, InStr(Text2.Text, ".") - 1)
					sTmp2 = Mid(Text2.Text, InStr(Text2.Text, ".") + 1, 2)
					If VB.Right(sTmp2, 1) = "." Then sTmp2 = VB.Left(sTmp2, 1)
					sTmp3 = VB.Right(Text2.Text, 4)
					
					If Val(sTmp3) < 2000 Or Val(sTmp3) > 2099 Then
						MsgBox(LRSCommon(20032) & LRSCommon(20031), MsgBoxStyle.Information)
						bContinue = False
					End If
					If Val(sTmp2) < 1 Or Val(sTmp2) > 12 Then
						MsgBox(LRSCommon(20033) & LRSCommon(20031), MsgBoxStyle.Information)
						bContinue = False
					End If
					If Val(sTmp1) < 1 Or Val(sTmp1) > 31 Then
						MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
						bContinue = False
					End If
					If Val(sTmp2) = 4 Or Val(sTmp2) = 6 Or Val(sTmp2) = 9 Or Val(sTmp2) = 11 Then
						If Val(sTmp1) > 30 Then
							MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
							bContinue = False
						End If
					End If
					If Val(sTmp2) = 2 Then
						If Val(sTmp1) > 29 Or (Val(sTmp1) = 29 And (Val(sTmp3) Mod 4 <> 0 Or (Val(sTmp3) Mod 100 = 0 And Val(sTmp3) Mod 400 <> 0))) Then
							MsgBox(LRSCommon(20034) & LRSCommon(20031), MsgBoxStyle.Information)
							bContinue = False
						End If
					End If
				Else
					MsgBox(LRSCommon(20035, "dd.mm.yyyy"), MsgBoxStyle.Information)
					bContinue = False
				End If
			Else
				MsgBox(LRSCommon(20035, "dd.mm.yyyy"), MsgBoxStyle.Information)
				bContinue = False
			End If
		End If
		
		' When any check fails, the dialog stays open so the user can correct the input.
		If bContinue Then
			bAbandon = False
			Me.Hide()
		End If
		
	End Sub

	Private Sub frmSpecial_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		
		Select Case sSpecial
			
			Case "LANVITIX_NV" 'Gammel
				' Sizes are given in twips and converted to pixels for the current display.
				Me.Height = VB6.TwipsToPixelsY(3300)
				Me.Width = VB6.TwipsToPixelsX(7650)
				
				lblComboBox.Visible = True
				lblComboBox.Enabled = True
				lblComboBox.Text = LRS(64051) 'Utbetalingsmetode:
				
				cmbCombobox.Enabled = True
				cmbCombobox.Visible = True
				
				lblExplaination.Top = VB6.TwipsToPixelsY(1300)
				lblExplaination.Width = VB6.TwipsToPixelsX(4000)
				lblExplaination.Height = VB6.TwipsToPixelsY(800)
				lblExplaination.Text = LRS(64050)
				
				lblComboBox.Top = VB6.TwipsToPixelsY(1700)
				lblComboBox.Left = VB6.TwipsToPixelsX(1920)
				cmbCombobox.Top = VB6.TwipsToPixelsY(1700)
				cmbCombobox.Left = VB6.TwipsToPixelsX(4900)
				
				cmdOK.Top = VB6.TwipsToPixelsY(2400)
				cmdOK.Left = VB6.TwipsToPixelsX(4800)
				cmdCancel.Top = VB6.TwipsToPixelsY(2400)
				cmdCancel.Left = VB6.TwipsToPixelsX(5960)
				
				
			Case "SYBEVEL" 'Miderel Life
				Me.Height = VB6.TwipsToPixelsY(4100)
				Me.Width = VB6.TwipsToPixelsX(7250)
				
				lbl1.Visible = True
				lbl1.Enabled = True
				lbl1.Text = "Fra og med dato (format DD.MM.YYYY):"
				lbl1.Top = VB6.TwipsToPixelsY(1700)
				lbl1.Left = VB6.TwipsToPixelsX(1920)
				lbl1.Width = VB6.TwipsToPixelsX(3000)
				
				Text1.Visible = True
				Text1.Enabled = True
				Text1.Top = VB6.TwipsToPixelsY(1700)
				Text1.Left = VB6.TwipsToPixelsX(4900)
				
				lblExplaination.Width = VB6.TwipsToPixelsX(4000)
				lblExplaination.Height = VB6.TwipsToPixelsY(800)
				lblExplaination.Text = "Angi fradato og tildato for utplukk av poster." & vbCrLf &
	"PelnoVik vil kun hente ut poster som ikke tidligere er eksportert, hvis du ikke endrer dette."
				
				lbl2.Visible = True
				lbl2.Enabled = True
				lbl2.Text = "Til og med dato (format DD.MM.YYYY):"
				lbl2.Top = VB6.TwipsToPixelsY(2000)
				lbl2.Left = VB6.TwipsToPixelsX(1920)
				lbl2.Width = VB6.TwipsToPixelsX(3000)
				
				Text2.Visible = True
				Text2.Enabled = True
				Text2.Top = VB6.TwipsToPixelsY(2000)
				Text2.Left = VB6.TwipsToPixelsX(4900)
				
				
				Check1.Visible = True
				Check1.Enabled = True
				' The checkbox starts checked each time the form loads in this mode.
				Check1.CheckState = System.Windows.Forms.CheckState.Checked
				Check1.Text = "Ikke tidligere eksporterte poster"
				Check1.Top = VB6.TwipsToPixelsY(2300)
				Check1.Left = VB6.TwipsToPixelsX(1920)
				Check1.Width = VB6.TwipsToPixelsX(5000)
				
				cmdOK.Top = VB6.TwipsToPixelsY(3200)
				cmdOK.Left = VB6.TwipsToPixelsX(4800)
				cmdCancel.Top = VB6.TwipsToPixelsY(3200)
				cmdCancel.Left = VB6.TwipsToPixelsX(5960)
				
			' The designer's layout is kept unchanged.
			Case Else 'Dnaul
				
		End Select
		
		
		'Denne funksjonen skal sørge for at alle kontroller ser ut som formen hele tiden
		bAbandon = True
		Call FormvbStyle(Me, "", 0, 110)
		Call FormLRSCaptions(Me)
		
	End Sub
End Class
