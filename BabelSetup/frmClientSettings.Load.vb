Option Strict Off
Option Explicit On

Partial Friend Class frmClientSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Opens the program's database for the whole session of the form, lists the clients and the
    ''' database profiles, and shows the first client.
    ''' </summary>
    Private Sub frmClientSettings_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        FormvbStyle(Me, "", 0, 110)

        oMyDal = New valdeNia.DAL
        oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oMyDal.ConnectToDB() Then
            Throw New Exception(oMyDal.ErrorMessage)
        End If

        ' The type of a difference account is stored as the list position plus one, on this form
        ' and on its detail form alike.
        cmbDiffType.Items.Clear()
        frmDiffAccountDetail.cmbDiffType.Items.Clear()
        cmbDiffType.Items.Add(LRS(60345)) 'Account Receivable
        cmbDiffType.Items.Add(LRS(60344)) 'General Ledger account
        frmDiffAccountDetail.cmbDiffType.Items.AddRange(New Object() {LRS(60345), LRS(60344)})
        cmbDiffType.SelectedIndex = 0

        DatabaseUtils.dbGetClients(oMyDal)
        lstClients.Items.Clear()
        Do While oMyDal.Reader_ReadRecord
            lstClients.Items.Add(New _MyListBoxItem(oMyDal.Reader_GetString("ClientNo") & vbTab & oMyDal.Reader_GetString("Name"), CInt(oMyDal.Reader_GetString("Client_ID"))))
        Loop

        FillDBProfiles()

        ' No client is shown yet, so the first selection loads one.
        iClient_ID = -1
        If lstClients.Items.Count > 0 Then
            lstClients.SelectedIndex = 0
        End If
        bAnythingChanged = False

    End Sub

    ''' <summary>
    ''' The orange line above the buttons, as on the other setup forms.
    ''' </summary>
    Private Sub frmClientSettings_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.DrawLine(Pens.Orange, 21, 536, 683, 536)
    End Sub

    Private Function ClientSelected() As Boolean
        ClientSelected = lstClients.SelectedIndex > -1
    End Function

    ''' <summary>
    ''' Shows the selected client. The client left is saved first (SaveClient asks); if it can't be
    ''' saved, the selection goes back to it. A client just added (item data 0 while no client is
    ''' shown) is shown by cmdAddEasyClient itself.
    ''' </summary>
    Private Sub lstClients_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstClients.SelectedIndexChanged
        Dim i As Short
        Dim iDBProfile As Integer
        Dim lTypeText As Long

        If Not ClientSelected() Then
            Exit Sub
        End If
        ' Profiles can be chosen for any client shown; autobookings belong to a stored client.
        cmdSelectProfiles.Enabled = True
        cmdAutoBookings.Enabled = lstClients.Items(lstClients.SelectedIndex).itemdata > 0
        If lstClients.Items(lstClients.SelectedIndex).itemdata = iClient_ID Then
            Exit Sub
        End If

        If iClient_ID > -1 Then
            If Not SaveClient(True) Then
                For i = 0 To lstClients.Items.Count - 1
                    If lstClients.Items(i).itemdata = iClient_ID Then
                        lstClients.SelectedIndex = i
                        Exit For
                    End If
                Next i
                Exit Sub
            End If
        End If

        iClient_ID = lstClients.Items(lstClients.SelectedIndex).itemdata
        sClientNo = xDelim(lstClients.Items(lstClients.SelectedIndex).itemstring, vbTab, 1)
        sClientName = xDelim(lstClients.Items(lstClients.SelectedIndex).itemstring, vbTab, 2)
        bClientSavedAlready = False
        aAccountsDeleted = Nothing
        aDiffAccountsDeleted = Nothing

        ' Account lines hold the same tab fields as cmdShowAccounts_Click reads and SaveClient
        ' stores; item data is Account_ID.
        DatabaseUtils.dbGetAccounts(oMyDal, iClient_ID)
        lstAccounts.Items.Clear()
        Do While oMyDal.Reader_ReadRecord
            lstAccounts.Items.Add(New _MyListBoxItem(PadRight(oMyDal.Reader_GetString("Account", True), 100, " ") & vbTab & oMyDal.Reader_GetString("GLAccount", True) & vbTab & oMyDal.Reader_GetString("GLResultsAccount", True) & vbTab & _
                oMyDal.Reader_GetString("ConvertedAccount", True) & vbTab & oMyDal.Reader_GetString("ContractNo", True) & vbTab & _
                oMyDal.Reader_GetString("AvtaleGiroID", True) & vbTab & oMyDal.Reader_GetString("SWIFTAddr", True) & vbTab & _
                oMyDal.Reader_GetString("AccountCountryCode", True) & vbTab & oMyDal.Reader_GetString("CurrencyCode", True) & vbTab & _
                oMyDal.Reader_GetString("DebitAccountCountryCode", True) & vbTab & oMyDal.Reader_GetString("Client_ID", True), CInt(oMyDal.Reader_GetString("Account_ID", True))))
        Loop
        If lstAccounts.Items.Count > 0 Then
            lstAccounts.SelectedIndex = 0
        End If

        ' Difference account lines as cmdAddEasyDiffAccount_Click builds them; item data is
        ' DiffAccount_ID.
        DatabaseUtils.dbGetDiffAccounts(oMyDal, iClient_ID)
        lstDiffAccounts.Items.Clear()
        Do While oMyDal.Reader_ReadRecord
            lstDiffAccounts.Items.Add(New _MyListBoxItem(PadRight(oMyDal.Reader_GetString("Name", True), 100, " ") & vbTab & oMyDal.Reader_GetString("Pattern", True) & vbTab & oMyDal.Reader_GetString("Txt", True) & vbTab & _
                Str(Val(oMyDal.Reader_GetString("Type", True))) & vbTab & oMyDal.Reader_GetString("Function", True) & vbTab & oMyDal.Reader_GetString("VATCode", True) & vbTab & oMyDal.Reader_GetString("CurrencyCode", True), CInt(oMyDal.Reader_GetString("DiffAccount_ID", True))))
        Loop

        ' Profiles as cmdSelectProfiles_Click lists them; item data is the FileSetup_ID.
        DatabaseUtils.dbGetProfiles(oMyDal, iClient_ID)
        lstProfiles.Items.Clear()
        Do While oMyDal.Reader_ReadRecord
            If CBool(oMyDal.Reader_GetString("AutoMatch", True)) Then
                lTypeText = 60341
            ElseIf CBool(oMyDal.Reader_GetString("FromAccountingSys", True)) Then
                lTypeText = 60003
            Else
                lTypeText = 60004
            End If
            lstProfiles.Items.Add(New _MyListBoxItem(oMyDal.Reader_GetString("ShortName", True) & " (" & LRS(lTypeText) & ")", CInt(oMyDal.Reader_GetString("Filesetup_ID", True))))
        Loop

        DatabaseUtils.dbGetClientNotifications(oMyDal, iClient_ID, False)
        lstNotifications.Items.Clear()
        Do While oMyDal.Reader_ReadRecord
            lstNotifications.Items.Add(New _MyListBoxItem(PadRight(Microsoft.VisualBasic.Left(oMyDal.Reader_GetString("Name", True), 30), 30, " ") & vbTab & oMyDal.Reader_GetString("EMail_Adress", True), CInt(oMyDal.Reader_GetString("Notification_ID", True))))
        Loop

        DatabaseUtils.dbGetClients(oMyDal, iClient_ID)
        iDBProfile = 0
        If oMyDal.Reader_ReadRecord Then
            iDBProfile = CInt(Val(oMyDal.Reader_GetString("DBProfile_ID", True)))
        End If
        FillClientDetail()

        ' The client's database profile brings its pattern groups (cmbdbProfiles_SelectedIndexChanged).
        lstPatternGroup.Items.Clear()
        For i = 0 To cmbdbProfiles.Items.Count - 1
            If cmbdbProfiles.Items(i).itemdata = iDBProfile Then
                cmbdbProfiles.SelectedIndex = i
                Exit For
            End If
        Next i

        cmdRemoveAccount.Enabled = lstAccounts.Items.Count > 0
        cmdRemoveDiffAccount.Enabled = lstDiffAccounts.Items.Count > 0
        bPatternChanged = False
        bAnythingChanged = False

    End Sub

    Private Sub lstClients_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstClients.DoubleClick
        cmdShowClient_Click(cmdShowClient, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' The client groups already in use, to choose from on the client's detail form. A DAL of its
    ''' own keeps the client row that FillClientDetail is reading.
    ''' </summary>
    Private Sub FillClientGroups()
        Dim oGroupDal As valdeNia.DAL

        oGroupDal = New valdeNia.DAL
        oGroupDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        If Not oGroupDal.ConnectToDB() Then
            Throw New Exception(oGroupDal.ErrorMessage)
        End If
        oGroupDal.SQL = "Select ClientGroup FROM Client WHERE Company_ID = 1 GROUP BY ClientGroup"
        If Not oGroupDal.Reader_Execute() Then
            Throw New Exception(LRSCommon(45002) & oGroupDal.ErrorMessage)
        End If
        frmClientDetail.cmbClientGroup.Items.Clear()
        Do While oGroupDal.Reader_ReadRecord
            If Len(oGroupDal.Reader_GetString("ClientGroup")) > 0 Then
                frmClientDetail.cmbClientGroup.Items.Add(oGroupDal.Reader_GetString("ClientGroup"))
            End If
        Loop
        oGroupDal.Close()

    End Sub

End Class
