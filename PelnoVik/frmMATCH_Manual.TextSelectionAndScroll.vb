Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Partial Friend Class frmMATCH_Manual
	Inherits System.Windows.Forms.Form

    Private Const EM_GETTHUMB As Integer = &HBE
    Private Const WM_VSCROLL As Integer = &H115

    ''' <summary>
    ''' Returns the 1-based start of the match, or 0 if not found. When not found and
    ''' bAdjustIfNotFound is True, the box scrolls to the top.
    ''' </summary>
    Private Function FindSelStartAndLength(ByRef sTxt As String, ByRef sFindWhat As String, ByRef iLength As Long, Optional ByVal bAdjustIfNotFound As Boolean = False) As Long
		Dim iPos As Long
		Dim sTmp As String
		Dim i As Long
		Dim iLinesBefore As Long
		Dim lNewPos As Long
		
		' Searches for sFindWhat in sTxt;
		' Returns Start and Length
		
		' 1) up to date the search;
		iPos = InStr(sTxt, sFindWhat)
		
		' 2) If not found, let's be more thorough;
		If iPos > 0 Then
			
			' ok; we found it;
			iLength = Len(sFindWhat)
			
		Else
			
			' try to see it the text contains line feeds...
			sTmp = Replace(sTxt, vbCrLf, "")
			
			' Only a phrase split by exactly one line break is matched, because the loop below
			' inserts a single vbCrLf at each split point.
			iPos = InStr(sTmp, sFindWhat)
			If iPos > 0 Then
				
				' Line feed found; let's try to insert them at all start/end positions
				' until we get a match ... ugly, yes !
				
				For i = 1 To Len(sFindWhat) - 1
					
					' much more thorough search;
					sTmp = Microsoft.VisualBasic.Left(sFindWhat, i) & vbCrLf & Microsoft.VisualBasic.Right(sFindWhat, Len(sFindWhat) - i)
					iPos = InStr(sTxt, sTmp)
					
					If iPos > 0 Then
						Exit For
					End If
				Next i
				
				If iPos = 0 Then
					iLength = 0
				Else
					' The match in sTxt includes the two-character vbCrLf, so the reported length
					' is the phrase length plus 2.
					iLength = Len(sFindWhat) + 2
				End If
				
			End If
			
		End If
		
		' Set start of search to text of position found; set length of text to the length of variable DocText
		iLinesBefore = txtNotification.GetLineFromCharIndex(iPos)
		If iPos = 0 And Not bAdjustIfNotFound Then
			' do nothing;
		Else
			' Scroll text down by the number of lines in text containing the text found
            ' 09.07.2008 - Changed from iLinesBefore to 7, to show some of the text and not only
            '   the line found

            If iLinesBefore > 7 Then
                SetVerticalScrollPos(Me.txtNotification, (iLinesBefore - 7) * 14)
            Else
                SetVerticalScrollPos(Me.txtNotification, 0)
            End If

        End If
        lNewPos = GetVerticalScrollPos(Me.txtNotification)

        '   FIX: Scroll down by the use of the scrollbar, and not by
        '        selecting text. This will work also for RichTextBox
        FindSelStartAndLength = iPos
    End Function

#Region " Thumb Tracking Support "
    Public Sub SetVerticalScrollPos(ByRef rtb As RichTextBox, ByRef Position As Integer)
        ' Set scroll position of RichTextBox
        If Position < 32264 Then
            ' wParam carries 4 in the low word and the position in the high word. For example,
            ' position 42 gives 4 + 2752512. Positions of 32264 or more are ignored.
            SendMessage(rtb.Handle.ToInt32(), WM_VSCROLL, 4 + 65536 * Position, 0)
        End If
    End Sub
    Public Function GetVerticalScrollPos(ByRef rtb As RichTextBox) As Integer
        Return SendMessage(rtb.Handle.ToInt32(), EM_GETTHUMB, 0, 0)
    End Function
#End Region

End Class
