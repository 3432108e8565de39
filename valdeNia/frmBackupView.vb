' Lets the user browse the backup files listed in gridFiles and pick an action for one of them.
' The caller passes a two-dimensional file array through SendFilesArray and shows the form. After
' the form hides, the caller reads ifrmReturn: 1 for copy, 3 for cancel or close, 4 for mail. View
' opens the selected file in one of two ways: as plain text in frmTextView, or, when it has an
' import format, by importing it and showing the result in bbViewer.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Friend Class frmBackupView
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Result code the caller reads after the form hides; it stays 0 until a button or closing the
    ''' window sets it.
    ''' </summary>
    Public ifrmReturn As Short
    ''' <summary>
    ''' Grid row of the current selection, set by RowEnter and reset to 1 by SendFilesArray.
    ''' </summary>
    Public iRow As Short
	''' <summary>
	''' File table indexed as (field, entry); cmdView_Click reads field 5 as an import format number
	''' and field 7 as the file path.
	''' </summary>
	Private aFiles(,) As Object
	Private sMode As String = ""
	
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
		
		ifrmReturn = 3
		Me.Hide()
		
	End Sub
	
	''' <summary>
	''' The argument must convert to a two-dimensional Object array, otherwise CType throws.
	''' </summary>
	Public Sub SendFilesArray(ByRef aF As Object)
		
		aFiles = CType(aF, Object(,))
        iRow = 1
		
	End Sub
	
	Private Sub cmdCopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCopy.Click
        
		ifrmReturn = 1
		Me.Hide()
		
	End Sub
	
	Public Sub SetMode(ByVal sM As String)
		
		sMode = sM
		
	End Sub
	
    Private Sub cmdView_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdView.Click
        Dim oReport As BabelReport
        Dim oViewer As bbViewer
        Dim ofrmView As frmTextView
        Dim fs As Scripting.FileSystemObject
        Dim oStream As Scripting.TextStream
        Dim oBabelFiles As BabelFiles
        Dim oBabelFile As BabelFile
        Dim sDummy As String
        Dim i As Short
        Dim iLines As Short
        ' This local shadows the field: it holds the array entry index read from grid column 7,
        ' while Me.iRow remains the grid row.
        Dim iRow As Short
        Dim bOK As Boolean

        'Check if it is a textbased file, and hence could be viewed by itself.
        iRow = Val(gridFiles.Rows.Item(Me.iRow).Cells.Item(7).Value)
        ' A format below 1 marks a file that can be shown as plain text.
        If aFiles(5, iRow) < 1 Then
            'textbased file
            fs = New Scripting.FileSystemObject
            oStream = fs.OpenTextFile(aFiles(7, iRow))

            'Read the file
            iLines = 0
            Do While Not oStream.AtEndOfStream
                iLines = iLines + 1
                sDummy = sDummy & oStream.ReadLine & vbCrLf
                ' The counter is raised and the line appended before this test, so reading stops
                ' after 1001 lines.
                If iLines > 1000 Then
                    Exit Do
                End If
            Loop

            If Not oStream Is Nothing Then
                oStream.Close()
                oStream = Nothing
            End If
            If Not fs Is Nothing Then
                fs = Nothing
            End If

            ofrmView = New frmTextView
            ' Long paths keep only their last 50 characters behind "...", so a 70-character path
            ' shows "..." followed by characters 21 to 70.
            If Len(aFiles(7, iRow)) > 50 Then
                ofrmView.Text = "..." & VB.Right(aFiles(7, iRow), 50)
            Else
                ofrmView.Text = aFiles(7, iRow)
            End If
            ofrmView.txtFile.Text = sDummy
            ofrmView.ShowDialog()

        Else
            'Create a treefile that contains this file

            oBabelFiles = New BabelFiles
            oBabelFile = oBabelFiles.Add("")
            oBabelFile.ImportFormat = aFiles(5, iRow)
            oBabelFile.FilenameIn = aFiles(7, iRow)

            oBabelFile.REPORT_Print = BabelFiles.PrintType.NoPrint
            oBabelFile.REPORT_Screen = BabelFiles.PrintType.PrintBatches

            ' The collection is imported before it is handed to bbViewer, which displays
            ' oBabelFiles.
            i = oBabelFile.Import()

            oViewer = New bbViewer
            oViewer.BabelFiles = oBabelFiles
            oViewer.Show()

        End If

    End Sub

    Private Sub frmBackupView_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        FormvbStyle(Me, "dollar.jpg", 0, 110)
        FormLRSCaptions(Me)

    End Sub

    Private Sub frmBackupView_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ' Closing the window without pressing a button leaves 0 here, which is then reported the
        ' same as Cancel.
        If ifrmReturn < 1 Then
            ifrmReturn = 3
        End If

    End Sub

    Private Sub gridFiles_RowEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles gridFiles.RowEnter

        Try
            With gridFiles
                ' Keeps the grid row so cmdView_Click can find the matching file entry through
                ' column 7.
                iRow = e.RowIndex
            End With
        Catch
            If MsgBox("Error in RowEnter - " & Err.Description, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            End If
        End Try

    End Sub
    Private Sub cmdMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMail.Click
        ifrmReturn = 4
        Me.Hide()
    End Sub
End Class
