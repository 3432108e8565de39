' Lets the user edit a pair of folder paths, swap them, and then either apply the change across
' the program or store the pair on a company record. Running the change asks for Yes/No
' confirmation first and then calls ChangeAllFoldersInPelnoVik with the two texts. Saving writes
' both paths to the Company row whose ID was passed in through SetCompanyID, so that call must
' come before a save. The database connection is opened on the first save, reused by later saves,
' and closed on a failed save or when the form closes.
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmChangeFilePaths
    Inherits System.Windows.Forms.Form


    Dim oMyBBDal As valdeNia.DAL = Nothing

    Dim sMySQL As String

    Dim sCompanyID, sCompany_ID As String
    ''' <summary>
    ''' The stored ID is trimmed and inserted without quotes into the WHERE clause of the save.
    ''' </summary>
    Friend Function SetCompanyID(ByRef s As String) As Boolean
        sCompanyID = s
    End Function
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        'Cancel - exit changing these paths.
        Me.Hide()
    End Sub

    Private Sub cmdChangeFromAndTo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdChangeFromAndTo.Click
        Dim s As String

        s = Me.txtFilepathFrom.Text
        Me.txtFilepathFrom.Text = Me.txtFilepathTo.Text
        Me.txtFilepathTo.Text = s

    End Sub

    Private Sub cmdRun_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRun.Click
        Dim iAnswer As Integer

        ' DefaultButton2 makes No the default, so pressing Enter does not start the change.
        iAnswer = MsgBox(LRS(60273), MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2, LRS(60272))

        If iAnswer = MsgBoxResult.Yes Then
            Call ChangeAllFoldersInPelnoVik(Me.txtFilepathFrom.Text, Me.txtFilepathTo.Text, True)
        End If

    End Sub

    Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click

        Try

            If oMyBBDal Is Nothing Then
                oMyBBDal = New valdeNia.DAL
                oMyBBDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                If Not oMyBBDal.ConnectToDB() Then
                    Throw New Exception(oMyBBDal.ErrorMessage)
                End If
            End If

            ' Single quotes are doubled so a path stays inside its SQL literal, for example
            ' O'Brien becomes O''Brien.
            sMySQL = "Update Company SET OriginalPath = '" & Replace(Trim(txtFilepathFrom.Text), "'", "''") & "', NewPath = '" & Replace(Trim(txtFilepathTo.Text), "'", "''")
            sMySQL = sMySQL & "' WHERE Company_ID = " & Trim(sCompanyID)

            oMyBBDal.SQL = sMySQL

            If oMyBBDal.ExecuteNonQuery Then
                ' A count other than one means no Company row matched or several did; the user is
                ' warned but no exception is raised.
                If oMyBBDal.RecordsAffected <> 1 Then
                    MsgBox(LRS(15020), MsgBoxStyle.Critical)
                End If
            Else
                Throw New Exception(LRSCommon(45002) & vbCrLf & oMyBBDal.ErrorMessage)
            End If

        Catch ex As Exception

            ' The connection is dropped so the next save reconnects, and the error is rethrown
            ' with the handler name in front.
            If Not oMyBBDal Is Nothing Then
                oMyBBDal.Close()
                oMyBBDal = Nothing
            End If

            Throw New Exception("Function: Save_Click" & vbCrLf & ex.Message)

        End Try

    End Sub

    Private Sub frmChangeFilePaths_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        sCompany_ID = "1"

        FormLRSCaptions(Me)
        FormvbStyle(Me, "dollar.jpg", 1000, 110)

    End Sub

    Private Sub frmChangeFilePaths_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        ' Closing the form releases any open connection.
        If oMyBBDal IsNot Nothing Then
            oMyBBDal.Close()
            oMyBBDal = Nothing
            eventArgs.Cancel = Cancel
        End If


    End Sub

End Class
