''' <summary>
''' Edits ten dimension values for one record, either Dim1 to Dim10 of an Account,
''' MATCH_DiffAccounts or Autobook row, or the GLResults dimension columns of an Account row. The
''' caller sets the client id and calls one of the id setters, which also picks the mode, before the
''' form loads. Load connects the data access object, fetches the label captions and the current
''' values, and clears the change flag. Any textbox edit sets that flag. OK saves without asking and
''' closes; Cancel asks first and closes either way. Reading and saving branch on the same mode
''' string, so an unset mode falls to the Autobook branch in both.
''' </summary>
Public Class frmDimensions
	Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Opened in Load and closed and set to Nothing by OK, by Cancel, or by a failed fill; every
    ''' query in the form runs through it.
    ''' </summary>
    Private oMyDal As valdeNia.DAL
    ''' <summary>
    ''' Set by any textbox edit and reset after filling and after a save that was not declined; when
    ''' it is False, saving does nothing and reports success.
    ''' </summary>
    Private bAnythingChanged As Boolean
    Private frmClientDetailISO20022 As frmClientDetailISO20022 = Nothing
    Private sMySQL As String
    Private iAccount_ID As Integer
    Private iDiffAccount_ID As Integer
    Private iAutoBook_ID As Integer
    Private iClient_ID As Integer
    ''' <summary>
    ''' Holds "ACCOUNT", "RESULTACCOUNT", "DIFFACCOUNT" or "AUTOBOOK"; both the SELECT and the
    ''' UPDATE compare against these exact strings.
    ''' </summary>
    Dim sMode As String

    ''' <summary>
    ''' Each id setter stores its id and overwrites the mode, so the last one called before Load
    ''' decides which table and key column are used.
    ''' </summary>
    Public Sub SetAccount_ID(ByVal iA_Id As Integer)
        iAccount_ID = iA_Id
        sMode = "ACCOUNT"
    End Sub
    Public Sub SetResultAccount_ID(ByVal iA_Id As Integer)
        iAccount_ID = iA_Id
        sMode = "RESULTACCOUNT"
    End Sub
    Public Sub SetDiffAccount_ID(ByVal iA_Id As Integer)
        iDiffAccount_ID = iA_Id
        sMode = "DIFFACCOUNT"
    End Sub
    Public Sub SetAutoBookAccount_ID(ByVal iA_Id As Integer)
        iAutoBook_ID = iA_Id
        sMode = "AUTOBOOK"
    End Sub
    ''' <summary>
    ''' Leaves the mode alone; the client id is added as an extra filter to both the read and the
    ''' update.
    ''' </summary>
    Public Sub SetClient_ID(ByVal iC_Id As Integer)
        iClient_ID = iC_Id
    End Sub

   
    ''' <summary>
    ''' Returns True when nothing changed or the update hit exactly one row, and False only when the
    ''' user answers No. A failed or non-matching update throws instead of returning.
    ''' </summary>
    Private Function SaveCurrentAccountDimensionSettings(Optional ByRef bAsk As Boolean = True) As Boolean
        Dim bReturnValue As Boolean
        Dim sAccountLanguage As String
        Dim bFound As Boolean
        Dim sGLResultsText As String

        sAccountLanguage = "1"
        bFound = False
        sGLResultsText = ""

        bReturnValue = True
        If bAnythingChanged Then
            If bAsk Then
                ' Only a Yes answer lets the update run; No skips it and returns False.
                bReturnValue = (MsgBox(LRS(60638, Nothing, Nothing, Nothing) & " ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "PelnoVik") = MsgBoxResult.Yes)
            Else
                ' Do not ask, save automatically
                bReturnValue = True
            End If
            If bReturnValue Then
                If sMode = "ACCOUNT" Then
                    sMySQL = "UPDATE Account SET "
                ElseIf sMode = "RESULTACCOUNT" Then
                    sMySQL = "UPDATE Account SET "
                    ' Prefixes every column name below, so Dim1 becomes GLResultsDim1 in the same
                    ' Account row.
                    sGLResultsText = "GLResults"
                ElseIf sMode = "DIFFACCOUNT" Then
                    sMySQL = "UPDATE MATCH_DiffAccounts SET "
                Else
                    ' AUTOBOOK
                    sMySQL = "UPDATE Autobook SET "
                End If

                ' Each value is trimmed and its single quotes are doubled, so O'Neil is written
                ' into the statement as 'O''Neil'.
                sMySQL = sMySQL & sGLResultsText & "Dim1 = '" & txtDim1.Text.Trim.Replace("'", "''") & "', "
                sMySQL = sMySQL & sGLResultsText & "Dim2 = '" & txtDim2.Text.Trim.Replace("'", "''") & "', "
                sMySQL = sMySQL & sGLResultsText & "Dim3 = '" & txtDim3.Text.Trim.Replace("'", "''") & "', "
                sMySQL = sMySQL & sGLResultsText & "Dim4 = '" & txtDim4.Text.Trim.Replace("'", "''") & "', "
                sMySQL = sMySQL & sGLResultsText & "Dim5 = '" & txtDim5.Text.Trim.Replace("'", "''") & "', "
                sMySQL = sMySQL & sGLResultsText & "Dim6 = '" & txtDim6.Text.Trim.Replace("'", "''") & "', "
                sMySQL = sMySQL & sGLResultsText & "Dim7 = '" & txtDim7.Text.Trim.Replace("'", "''") & "', "
                sMySQL = sMySQL & sGLResultsText & "Dim8 = '" & txtDim8.Text.Trim.Replace("'", "''") & "', "
                sMySQL = sMySQL & sGLResultsText & "Dim9 = '" & txtDim9.Text.Trim.Replace("'", "''") & "', "
                ' The last assignment has no trailing comma because the WHERE clause follows
                ' directly.
                sMySQL = sMySQL & sGLResultsText & "Dim10= '" & txtDim10.Text.Trim.Replace("'", "''") & "' "

                If sMode = "ACCOUNT" Or sMode = "RESULTACCOUNT" Then
                    sMySQL = sMySQL & "WHERE Account_Id = " & iAccount_ID
                ElseIf sMode = "DIFFACCOUNT" Then
                    sMySQL = sMySQL & "WHERE DiffAccount_Id = " & iDiffAccount_ID
                Else
                    ' AUTOBOOK
                    sMySQL = sMySQL & "WHERE Autobook_Id = " & iAutoBook_ID.ToString
                End If

                sMySQL = sMySQL & " AND Client_Id = " & iClient_ID
                oMyDal.SQL = sMySQL
                If oMyDal.ExecuteNonQuery Then
                    ' Exactly one row must match the id and client pair; zero rows throws with the
                    ' data access error text.
                    If oMyDal.RecordsAffected = 1 Then
                    Else
                        Throw New Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                    End If
                Else
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                End If

            End If
        End If
        ' A declined save leaves the flag set, so a later OK still writes the edits.
        If bReturnValue Then
            bAnythingChanged = False
        End If
        SaveCurrentAccountDimensionSettings = bReturnValue

    End Function


    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        Dim bResult As Boolean
        bResult = True
        If bAnythingChanged Then
            ' The result is ignored, so answering No discards the edits and the form still closes
            ' below.
            SaveCurrentAccountDimensionSettings()
        End If

        ' Cleanup and end, whether or not anything was saved
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        Me.Close()

    End Sub
    Public Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' With asking turned off this returns True unless an exception is thrown, and that
        ' exception leaves the form open.
        If SaveCurrentAccountDimensionSettings(False) Then
            ' Cleanup and end
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Me.Close()
        End If

    End Sub

    Private Sub frmDimensions_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ctl As System.Windows.Forms.Control
        Dim s As String

        ' The connection must exist before the labels and values are read below; if it fails, Load
        ' throws.
        oMyDal = New valdeNia.DAL
        oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oMyDal.ConnectToDB() Then
            Throw New Exception(oMyDal.ErrorMessage)
        End If

        FormvbStyle(Me, "", 600, 110)

        FormLRSCaptions(Me)

        ' The picture box at the top-left corner is treated as the header banner, and the heading
        ' label is moved onto it so its transparent background shows the banner.
        For Each ctl In Me.Controls
            If TypeName(ctl) = "PictureBox" Then
                If ctl.Left = 0 And ctl.Top = 0 Then 'Headerbanner
                    lblHeading.Location = New System.Drawing.Point(180, 18)
                    lblHeading.BackColor = System.Drawing.Color.Transparent
                    lblHeading.Parent = ctl
                End If
            End If
        Next

        ' The same variable s fills every position before the dimension labels, so only the ten
        ' lblDim captions are kept from this call.
        RetrieveLabels(oMyDal, "1", s, s, s, s, s, s, s, s, s, s, s, s, s, s, s, s, s, lblDim1.Text, _
                       lblDim2.Text, lblDim3.Text, lblDim4.Text, lblDim5.Text, lblDim6.Text, lblDim7.Text, lblDim8.Text, _
                      lblDim9.Text, lblDim10.Text)

        ' Filling the textboxes fires their TextChanged handler, so the flag must be cleared
        ' afterwards or an unedited form would count as changed.
        FillAccountDimensions()
        bAnythingChanged = False

    End Sub

    ''' <summary>
    ''' Draws an orange line at y = 382 from x = 56 to x = 411 on every repaint.
    ''' </summary>
    Private Sub thisForm_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Special logic for the orangeline above cmdCancel/cmdOK. 
        e.Graphics.DrawLine(Pens.Orange, 56, 382, 411, 382)

    End Sub

    Private Sub FillAccountDimensions()
        Dim sA_ID As String
        Dim sGLResultsText As String

        sGLResultsText = ""


        Try

            If sMode = "ACCOUNT" Then
                ' Unlike the update, this query also filters on Company_ID = 1.
                sMySQL = "SELECT Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10 FROM Account WHERE " & "Company_ID = 1 AND Account_ID = " & iAccount_ID.ToString & " AND Client_ID = " & iClient_ID.ToString
            ElseIf sMode = "RESULTACCOUNT" Then
                sGLResultsText = "GLResults"
                sMySQL = "SELECT GLResultsDim1, GLResultsDim2, GLResultsDim3, GLResultsDim4, GLResultsDim5, GLResultsDim6, GLResultsDim7, GLResultsDim8, GLResultsDim9, GLResultsDim10 FROM Account WHERE " & "Company_ID = 1 AND Account_ID = " & iAccount_ID.ToString & " AND Client_ID = " & iClient_ID.ToString
            ElseIf sMode = "DIFFACCOUNT" Then
                sMySQL = "SELECT Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10 FROM Match_DiffAccounts WHERE " & "Company_ID = 1 AND DiffAccount_ID = " & iDiffAccount_ID.ToString & " AND Client_ID = " & iClient_ID.ToString
            Else
                ' autobook
                sMySQL = "SELECT Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10 FROM AutoBook WHERE " & "Company_ID = 1 AND AutoBook_ID = " & iAutoBook_ID.ToString & " AND Client_ID = " & iClient_ID.ToString
            End If
            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute(-1) Then
                If oMyDal.Reader_HasRows() Then
                    ' Reads only the first row, then leaves the loop; the column names use the
                    ' same GLResults prefix as the save.
                    Do While oMyDal.Reader_ReadRecord
                        txtDim1.Text = oMyDal.Reader_GetString(sGLResultsText & "Dim1", True)
                        txtDim2.Text = oMyDal.Reader_GetString(sGLResultsText & "Dim2", True)
                        txtDim3.Text = oMyDal.Reader_GetString(sGLResultsText & "Dim3", True)
                        txtDim4.Text = oMyDal.Reader_GetString(sGLResultsText & "Dim4", True)
                        txtDim5.Text = oMyDal.Reader_GetString(sGLResultsText & "Dim5", True)
                        txtDim6.Text = oMyDal.Reader_GetString(sGLResultsText & "Dim6", True)
                        txtDim7.Text = oMyDal.Reader_GetString(sGLResultsText & "Dim7", True)
                        txtDim8.Text = oMyDal.Reader_GetString(sGLResultsText & "Dim8", True)
                        txtDim9.Text = oMyDal.Reader_GetString(sGLResultsText & "Dim9", True)
                        txtDim10.Text = oMyDal.Reader_GetString(sGLResultsText & "Dim10", True)

                        bAnythingChanged = False
                        Exit Do 'only one record
                    Loop
                Else
                    ' A missing row is treated as an error, so the form never opens with blank
                    ' values for an unknown id.
                    Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
            End If

        Catch ex As Exception

            ' The connection is closed and set to Nothing before the error is rethrown, since Load
            ' does not finish and OK or Cancel would not close it.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If

            ' The rethrown message names this routine and includes the failing SQL text.
            Throw New Exception("Function: FillAccountDimensions." & vbCrLf & ex.Message & vbCrLf & "SQL: " & sMySQL)
        End Try


    End Sub
    ''' <summary>
    ''' All ten textboxes share this handler, so any keystroke in any of them marks the form as
    ''' changed.
    ''' </summary>
    Private Sub txtDim_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDim10.TextChanged, txtDim9.TextChanged, txtDim8.TextChanged, txtDim7.TextChanged, txtDim6.TextChanged, txtDim5.TextChanged, txtDim4.TextChanged, txtDim3.TextChanged, txtDim2.TextChanged, txtDim1.TextChanged
        bAnythingChanged = True
    End Sub
End Class
