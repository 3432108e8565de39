' Handles events on the client settings form. It keeps the unmatched and cash discount account
' check boxes mutually exclusive and reloads pattern groups and patterns when the database profile
' changes. It opens modal dialogs for auto bookings, notifications and profiles, filling their
' lists from the data layer beforehand and copying the chosen entries back afterwards. It also
' saves a quickly entered new client and clears the form for the next one. Every query runs
' through the shared oMyDal reader, which each handler drains before the next query, and the
' shared listitem variable is rebuilt for every row.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmClientSettings
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checking this box unchecks the cash discount box, which raises that box's own handler. That
    ''' handler sees Unchecked and does nothing more, so the two boxes never loop or end up both
    ''' checked.
    ''' </summary>
    Private Sub chkUnmatchedAccount_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkUnmatchedAccount.CheckStateChanged
        bAnythingChanged = True
        If chkUnmatchedAccount.CheckState = CheckState.Checked Then
            chkCashDiscountAccount.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
    End Sub

    Private Sub chkCashdiscountAccount_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkCashDiscountAccount.CheckStateChanged
        bAnythingChanged = True
        If chkCashDiscountAccount.CheckState = CheckState.Checked Then
            chkUnmatchedAccount.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If
    End Sub

    ''' <summary>
    ''' Reads the profile id from the selected entry, then lists the pattern groups for that
    ''' profile. Patterns are loaded into frmPatterns only when exactly one group exists, because
    ''' only then is a group selected.
    ''' </summary>
    Private Sub cmbdbProfiles_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbdbProfiles.SelectedIndexChanged
        Dim i As Integer

        ' Option Strict Off lets itemdata be read late bound from the list item object.
        iDBProfile_ID = cmbdbProfiles.Items(cmbdbProfiles.SelectedIndex).itemdata

        ' All patterngroups
        DatabaseUtils.dbGetPatternGroups(oMyDal, iDBProfile_ID)

        ' i counts the rows read, so the code can tell a single group apart from several.
        i = 0
        If oMyDal.Reader_HasRows = True Then

            lstPatternGroup.Items.Clear()
            While oMyDal.Reader_ReadRecord
                i = i + 1

                listitem = New _MyListBoxItem("", 0)
                listitem.ItemString = oMyDal.Reader_GetString("Name", True)
                listitem.ItemData = CInt(oMyDal.Reader_GetString("PatternGroup_ID", True))
                lstPatternGroup.Items.Add(listitem)
            End While
            ' With one group the code selects it automatically. With, for example, three groups
            ' nothing is selected and the remove button is disabled, so the pattern block below is
            ' skipped and the user must choose a group.
            If i = 1 Then
                ' One and only one PatternGroup
                lstPatternGroup.SelectedIndex = 0
                ' iPatternGroup_ID is needed by the pattern query that follows.
                iPatternGroup_ID = CShort(lstPatternGroup.Items(0).itemdata)
            Else
                lstPatternGroup.SelectedIndex = -1
                cmdRemovePatternGroup.Enabled = False
            End If
        Else
            lstPatternGroup.SelectedIndex = -1
            cmdRemovePatternGroup.Enabled = False
        End If

        ' Patterns:
        If lstPatternGroup.SelectedIndex <> -1 Then
            ' For all PatternGroups, All Patterns
            DatabaseUtils.dbGetPatterns(oMyDal, iDBProfile_ID, iPatternGroup_ID, iClient_ID)
            i = 0
            ' The pattern list is cleared only when rows come back, so if the group has no
            ' patterns, the entries already in frmPatterns stay.
            If oMyDal.Reader_HasRows = True Then
                With frmPatterns
                    .lstPatterns.Items.Clear()
                    While oMyDal.Reader_ReadRecord
                        i = i + 1
                        listitem = New _MyListBoxItem("", 0)
                        listitem.ItemString = oMyDal.Reader_GetString("Description", True)
                        listitem.ItemData = CInt(oMyDal.Reader_GetString("Pattern_ID", True))
                        .lstPatterns.Items.Add(listitem)

                        ' KID-markings:
                        If CBool(oMyDal.Reader_GetString("KID", True)) Then
                            ' Items.Count - 1 is the item that was just added, so the row's KID
                            ' value drives its own check mark.
                            .lstPatterns.SetItemChecked(.lstPatterns.Items.Count - 1, True)
                        End If
                    End While
                    ' Mirrors the group rule: a single pattern is selected and its text is copied
                    ' into txtPattern, otherwise nothing is selected and removal is disabled.
                    If i = 1 Then
                        .lstPatterns.SelectedIndex = 0
                        .txtPattern.Text = .lstPatterns.Items(.lstPatterns.SelectedIndex).itemstring
                    Else
                        .lstPatterns.SelectedIndex = -1
                        .cmdRemovePattern.Enabled = False
                    End If
                End With
            Else
                frmPatterns.cmdRemovePattern.Enabled = False
            End If
        Else
            frmPatterns.cmdRemovePattern.Enabled = False
        End If
        ' The change flag is set by any profile selection, even when the lists end up the same.
        bAnythingChanged = True
    End Sub

    Private Sub cmdAutoBookings_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAutoBookings.Click

        ' The client id must be passed before the modal form opens so that it works on this
        ' client.
        frmClientAutoBook.SetClient_ID(iClient_ID)

        ' Style 1 shows the form modally, so this handler waits until it closes.
        VB6.ShowForm(frmClientAutoBook, 1, Me)

    End Sub

    Private Sub cmdNotifications_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNotifications.Click
        Dim i As Short

        With frmClientNotifications
            ' False loads the notifications already linked to the client, and the True call below
            ' loads the ones not yet linked.
            DatabaseUtils.dbGetClientNotifications(oMyDal, iClient_ID, False)

            .lstSelected.Items.Clear()
            If oMyDal.Reader_HasRows Then
                Do While oMyDal.Reader_ReadRecord

                    ' The name is cut to 30 characters and then padded to 30, so the tab-separated
                    ' e-mail addresses line up. For example, "Ann" becomes "Ann" followed by 27
                    ' spaces.
                    .lstSelected.Items.Add(vb_Utils.PadRight(VB.Left(oMyDal.Reader_GetString("Name", True), 30), 30, " ") & vbTab & oMyDal.Reader_GetString("EMail_Adress", True))
                    VB6.SetItemData(.lstSelected, .lstSelected.Items.Count - 1, CInt(oMyDal.Reader_GetString("Notification_ID", True)))
                Loop
            End If

            ' Get those not selected:
            DatabaseUtils.dbGetClientNotifications(oMyDal, iClient_ID, True)

            .lstPossible.Items.Clear()
            If oMyDal.Reader_HasRows Then
                Do While oMyDal.Reader_ReadRecord
                    listitem = New _MyListBoxItem("", 0)
                    listitem.ItemString = vb_Utils.PadRight(VB.Left(oMyDal.Reader_GetString("Name", True), 30), 30, " ") & vbTab & oMyDal.Reader_GetString("EMail_Adress", True)
                    listitem.ItemData = CInt(oMyDal.Reader_GetString("Notification_ID", True))
                    .lstPossible.Items.Add(listitem)
                Loop
            End If

            ' The first entry of each non-empty list is preselected so the dialog starts with a
            ' current item.
            If .lstPossible.Items.Count > 0 Then
                .lstPossible.SelectedIndex = 0
            End If
            If .lstSelected.Items.Count > 0 Then
                .lstSelected.SelectedIndex = 0
            End If

            frmClientNotifications.SetClient_ID(iClient_ID)
            ' The dialog gets this form's data layer object so it can run its own queries.
            frmClientNotifications.SetDAL(oMyDal)
            VB6.ShowForm(frmClientNotifications, 1, Me)

            ' After the dialog closes, the notification list is always rebuilt from the dialog's
            ' selected list, with no check for changes and without setting bAnythingChanged.
            lstNotifications.Items.Clear()
            For i = 0 To frmClientNotifications.lstSelected.Items.Count - 1
                listitem = New _MyListBoxItem("", 0)
                listitem.ItemString = frmClientNotifications.lstSelected.Items(i).itemstring
                listitem.ItemData = frmClientNotifications.lstSelected.Items(i).itemdata
                lstNotifications.Items.Add(listitem)
            Next i

        End With
    End Sub

    Private Sub cmdSelectProfiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectProfiles.Click
        Dim i As Short
        Dim sShortName As String

        ' Fills the profile dialog's selected list with profiles linked to the client and its
        ' possible list with all profiles, tagging each entry with a direction label.
        DatabaseUtils.dbGetProfiles(oMyDal, iClient_ID)

        frmClientProfiles.lstSelected.Items.Clear()
        If oMyDal.Reader_HasRows Then
            Do While oMyDal.Reader_ReadRecord
                ' AutoMatch is tested first, so an automatch profile gets that label even when
                ' FromAccountingSys is also true.
                If CBool(oMyDal.Reader_GetString("AutoMatch", True)) Then
                    sShortName = CStr(60341) '"Automataching"
                ElseIf CBool(oMyDal.Reader_GetString("FromAccountingSys", True)) Then
                    sShortName = CStr(60003) '"Fra regnskapssystemet"
                Else
                    sShortName = CStr(60004) '"Til regnskapssystemet"
                End If
                listitem = New _MyListBoxItem("", 0)
                ' The numeric resource id is stored as a string and turned back into a Long for
                ' LRS. The label text, not the number, ends up in brackets after the short name.
                listitem.ItemString = oMyDal.Reader_GetString("ShortName", True) & " (" & LRS(CLng(sShortName), Nothing, Nothing, Nothing) & ")"
                listitem.ItemData = CInt(oMyDal.Reader_GetString("Filesetup_ID", True))
                frmClientProfiles.lstSelected.Items.Add(listitem)
            Loop

        End If

        ' Get those not selected:
        DatabaseUtils.dbGetAllProfiles(oMyDal, iClient_ID)

        frmClientProfiles.lstPossible.Items.Clear()
        If oMyDal.Reader_HasRows Then
            Do While oMyDal.Reader_ReadRecord
                If CBool(oMyDal.Reader_GetString("AutoMatch", True)) Then
                    sShortName = CStr(60341) '"Automataching"
                ElseIf CBool(oMyDal.Reader_GetString("FromAccountingSys", True)) Then
                    sShortName = CStr(60003) '"Fra regnskapssystemet"
                Else
                    sShortName = CStr(60004) '"Til regnskapssystemet"
                End If
                listitem = New _MyListBoxItem("", 0)
                listitem.ItemString = oMyDal.Reader_GetString("ShortName", True) & " (" & LRS(CLng(sShortName), Nothing, Nothing, Nothing) & ")"
                ' Entries in the possible list carry ItemData 0, while selected entries carry the
                ' Filesetup_ID.
                listitem.ItemData = 0
                frmClientProfiles.lstPossible.Items.Add(listitem)
            Loop
        End If

        If frmClientProfiles.lstPossible.Items.Count > 0 Then
            frmClientProfiles.lstPossible.SelectedIndex = 0
        End If
        If frmClientProfiles.lstSelected.Items.Count > 0 Then
            frmClientProfiles.lstSelected.SelectedIndex = 0
        End If

        VB6.ShowForm(frmClientProfiles, 1, Me)

        ' The profile list is rebuilt only when the dialog reports a change, and only then is the
        ' change flag set.
        If frmClientProfiles.AnythingChanged() Then
            bAnythingChanged = True
            lstProfiles.Items.Clear()
            For i = 0 To frmClientProfiles.lstSelected.Items.Count - 1
                listitem = New _MyListBoxItem("", 0)
                listitem.ItemString = frmClientProfiles.lstSelected.Items(i).itemstring
                listitem.ItemData = frmClientProfiles.lstSelected.Items(i).itemdata
                lstProfiles.Items.Add(listitem)
            Next i
        End If

    End Sub

    Private Sub cmdAddEasyClient_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddEasyClient.Click

        ' Integer And Boolean does a bitwise And, where True is -1. For client number "A1" and a
        ' non-empty name this gives 2 And -1 = 2, which is non-zero, so the block runs; an empty
        ' name gives 0. The block therefore runs only when both fields hold non-blank text.
        If Len(Trim(txtClientNo.Text)) And (Len(Trim(txtClientName.Text)) > 0) Then
            'Validate information
            If ValidateClient((Trim(txtClientNo.Text))) Then
                ' Save
                Dim bChangeClientNo As Boolean
                bChangeClientNo = False
                ' False is passed, so SaveClient treats this as saving a new client rather than
                ' renaming a client number. The form is reset only when the save succeeds.
                If SaveClient(bChangeClientNo) Then
                    ' Utfør en klargjøring for innlegging av regler
                    iClient_ID = 0
                    sClientNo = txtClientNo.Text
                    sClientName = txtClientName.Text
                    lstAccounts.Items.Clear()
                    lstProfiles.Items.Clear()
                    lstDiffAccounts.Items.Clear()
                    lstNotifications.Items.Clear()
                    bAnythingChanged = True
                    bClientSavedAlready = False
                    ' The new client is inserted at the top of the client list with ItemData 0 and
                    ' selected before the detail and profile lists are refilled.
                    lstClients.Items.Insert(0, New _MyListBoxItem(txtClientNo.Text & vbTab & txtClientName.Text, 0))
                    lstClients.SelectedIndex = 0 ' 10.12.2007 - added
                    FillClientDetail()
                    FillDBProfiles()
                    txtClientNo.Focus()
                    ' Focus moves to the client number box before both boxes are cleared, so the
                    ' next client can be typed straight away.
                    txtClientNo.Text = ""
                    txtClientName.Text = ""
                    txtClientNo.SelectionStart = 0
                    ' The flag is set again after the fill calls, so it is true when the handler
                    ' ends whatever those calls did to it.
                    bAnythingChanged = True
                End If
            End If

        End If
    End Sub
End Class
