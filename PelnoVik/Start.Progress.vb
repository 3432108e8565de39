Option Strict Off
Option Explicit On

Partial Module Start
    ' The progress window, frmProgress (its default instance, which Progress moves too):
    ' ProgressStart shows it with its first bar, ShowProgressBar2 and 3 show the other two,
    ' ProgressText, ProgressPos and their 2 and 3 forms set each bar's text and position (0 to 100),
    ' ProgressPercentage3 shows a fraction as a percentage beside the third bar, and ProgressStop
    ' closes the window. With no window open the setters do nothing.

    Private bProgressShown As Boolean

    ''' <summary>
    ''' Opens the progress window, or nothing when bSilent.
    ''' </summary>
    Public Sub ProgressStart(ByVal bSilent As Boolean)
        ProgressStop()
        If Not bSilent Then
            frmProgress.Show()
            bProgressShown = True
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    Public Sub ProgressText(ByVal sText As String)
        If bProgressShown Then
            frmProgress.lblAction1.Text = sText
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    Public Sub ProgressPos(ByVal iPos As Short)
        If bProgressShown Then
            frmProgress.prgActionProgress.Value = iPos
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    Public Sub ShowProgressBar2()
        If bProgressShown Then
            frmProgress.lblProsess2.Visible = True
            frmProgress.prgActionProsess2.Visible = True
        End If
    End Sub
    Public Sub ShowProgressBar3()
        If bProgressShown Then
            frmProgress.lblProsess3.Visible = True
            frmProgress.prgActionProsess3.Visible = True
            frmProgress.lblPercent3.Visible = True
        End If
    End Sub
    Public Sub ProgressText2(ByVal sText As String)
        If bProgressShown Then
            frmProgress.lblProsess2.Text = sText
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    Public Sub ProgressText3(ByVal sText As String)
        If bProgressShown Then
            frmProgress.lblProsess3.Text = sText
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    Public Sub ProgressPos3(ByVal iPos As Short)
        If bProgressShown Then
            frmProgress.prgActionProsess3.Value = iPos
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    ''' <summary>
    ''' nFraction is a share, 0.75 for 75 %.
    ''' </summary>
    Public Sub ProgressPercentage3(ByVal nFraction As Double)
        If bProgressShown Then
            frmProgress.lblPercent3.Text = Format(nFraction, "0 %")
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
    Public Sub ProgressStop()
        If bProgressShown Then
            frmProgress.Close()
            bProgressShown = False
        End If
    End Sub
End Module
