''' <summary>
''' Form that sorts a profile's file setups into a send list and a return list, and closes with OK
''' or Cancel. The caller must assign oProfile before calling FillListboxes, which walks
''' oProfile.FileSetups, puts each setup that names at least one input file into one of the two list
''' boxes, and records its short name in aFilenameData by position.
''' </summary>
Friend Class frmSupportMail_New
    Inherits System.Windows.Forms.Form
    Friend oProfile As valdeNia.Profile
    Private oFileSetup As valdeNia.FileSetup
    Private aFilenameData() As String


    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click

        ' The form is hidden rather than closed, so the caller can still read it; None tells this
        ' outcome apart from OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.None
        Me.Hide()

    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()

    End Sub


    Private Sub frmSupportMail_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormvbStyle(Me, "dollar.jpg", 0, 110)

    End Sub
    Public Sub FillListboxes()
        'Fyller opp listene under Pelnovik
        Dim bFound As Boolean
        Dim i As Short
        lstSendProfiles.Items.Clear()
        lstReturnProfiles.Items.Clear()


        i = 0
        ' The oFileSetup field serves as the loop variable.
        For Each oFileSetup In oProfile.FileSetups
            ' The array grows by one slot per setup, so each index matches the setup's position. A
            ' skipped setup leaves its slot empty: for three setups where the second has no input
            ' files, the array is (name, Nothing, name).
            ReDim Preserve aFilenameData(i)
            ' A setup goes to the send list only if it comes from the accounting system and its ID
            ' differs from FileSetupOut. Every other setup goes to the return list.
            If oFileSetup.FromAccountingSystem And Not (oFileSetup.FileSetup_ID = oFileSetup.FileSetupOut) Then
                ' Check if anything has been specified for Filenameinn1-3;
                If Trim$(oFileSetup.FileNameIn1) = vbNullString And Trim$(oFileSetup.FileNameIn2) = vbNullString And Trim$(oFileSetup.FileNameIn3) = vbNullString Then
                    'Do nothing, don't add this to the list
                Else
                    bFound = True
                    ' The list item pairs the displayed short name with the setup ID.
                    lstSendProfiles.Items.Add(New vb_Utils._MyListBoxItem(oFileSetup.ShortName, oFileSetup.FileSetup_ID))
                    aFilenameData(i) = oFileSetup.ShortName
                End If
            Else
                ' Check if anything has been specified for Filenameinn1-3;
                If Trim$(oFileSetup.FileNameIn1) = vbNullString And Trim$(oFileSetup.FileNameIn2) = vbNullString And Trim$(oFileSetup.FileNameIn3) = vbNullString Then
                    'Do nothing, don't add this to the list
                Else
                    bFound = True
                    lstReturnProfiles.Items.Add(New vb_Utils._MyListBoxItem(oFileSetup.ShortName, oFileSetup.FileSetup_ID))
                    aFilenameData(i) = oFileSetup.ShortName
                End If
            End If
            i = i + 1
        Next oFileSetup

        lstSendProfiles.Refresh()
        lstReturnProfiles.Refresh()

    End Sub

End Class
