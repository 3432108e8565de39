' Lets a user keep a list of notification recipients (a name plus an e-mail address) and choose
' which of them one client receives. Two list boxes hold the entries, lstPossible for unassigned
' and lstSelected for assigned, and each item's ItemData carries its Notification_ID, with 0
' meaning the entry was typed here and not yet stored. The move buttons shift items between the
' lists, and removal queues the ID in aNotificationsDeleted. SetDAL and SetClient_ID must run
' before OK is clicked, because cmdOK_Click writes every change through oMyDal for iClient_ID.
Imports VB = Microsoft.VisualBasic

Friend Class frmClientNotifications
	Inherits System.Windows.Forms.Form

	Private frmClientSettings As frmClientSettings
	''' <summary>
	''' Notification_IDs removed from lstPossible; stays unallocated until the first removal, grows
	''' by one slot per removal, and is only acted on when OK is clicked.
	''' </summary>
	Private aNotificationsDeleted() As Short
	''' <summary>
	''' Set True by OK and False by Cancel or ResetAnythingChanged; the caller reads it through
	''' AnythingChanged.
	''' </summary>
	Private bAnythingChanged As Boolean
	'Added DAL object to be able to call SQL objects
	Private oMyDal As valdeNia.DAL = Nothing
    Private iClient_ID As Integer
	''' <summary>
	''' Scratch item; every add builds a fresh instance, so list entries never share one object.
	''' </summary>
	Private listitem As New _MyListBoxItem("", 0)

    Sub SetDAL(ByVal DAL As valdeNia.DAL)
        oMyDal = DAL
    End Sub
    Sub SetClient_ID(ByVal iC_Id As Integer)
        iClient_ID = iC_Id
    End Sub
	Private Sub cmdAddEasy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddEasy.Click
		
		' The name is trimmed before the length test but the address is not, so an address of only
		' spaces still passes.
		If Len(Trim(Me.txtName.Text)) > 0 And Len(Me.txtMailAddress.Text) > 0 Then
			
            listitem = New _MyListBoxItem
            ' The name is padded to 30 characters, then a tab, then the address, e.g. "Ann"
            ' becomes "Ann" plus 27 spaces, a tab and the address; cmdOK_Click splits on that tab,
            ' and the removal prompt shows the first 30 characters. ItemData is not assigned here,
            ' and cmdOK_Click treats 0 as not yet stored.
            listitem.ItemString = PadRight(txtName.Text, 30, " ") & vbTab & Trim(txtMailAddress.Text)
			Me.lstPossible.Items.Insert(0, listitem)
			txtName.Text = "" 'Hide
			txtMailAddress.Text = "" 'Hide
			Me.lstPossible.SelectedIndex = 0
			txtName.Focus()
		End If
		
	End Sub
	
	''' <summary>
	''' Hides without writing anything; list edits and queued deletions remain in the form.
	''' </summary>
	Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
		Me.Hide()
		bAnythingChanged = False
	End Sub
	
	Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
		'Update ClientNotifications
		
		Dim sSQL As String
		' Added 25.04.05
		Dim sCompany_ID As String
        ' Company is fixed at 1 in every statement below.
        sCompany_ID = "1"
		Dim iLastNotification_ID As Short
		Dim sSelectedName As String
		Dim sSelectedAddress As String
		Dim lLoopIndex As Short

		' new 13.06.03 - reset flag
		Me.Hide()
		' Set before any database work, so it stays True even if a later statement throws.
		bAnythingChanged = True

        'Added 25.04.05

        sSQL = "SELECT MAX(Notification_ID) AS MaxID FROM Notification " & "WHERE Company_ID = " & sCompany_ID

        With oMyDal
            .SQL = sSQL

            If .Reader_Execute(-1) Then
                If .Reader_HasRows Then
                    Do While .Reader_ReadRecord
                        ' Next free ID is the company's highest ID plus one, e.g. MAX 7 gives 8;
                        ' the aggregate yields one row, so the loop assigns once and the Else
                        ' branch only runs when no row comes back.
                        iLastNotification_ID = CShort(.Reader_GetString("MaxID", True)) + 1
                    Loop
                Else
                    iLastNotification_ID = 1
                End If
            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oMyDal.ErrorMessage)
            End If


            ' 1. Insert notification into Notification table
            ' Loop through lstPossible
            For lLoopIndex = 0 To lstPossible.Items.Count - 1
                ' Only new items (ItemData 0) are inserted, with consecutive IDs, e.g. two new
                ' items after MAX 7 get 8 and 9; writing the ID back into ItemData keeps a later
                ' OK from inserting them again.
                If lstPossible.Items(lLoopIndex).itemdata = 0 Then
                    ' delimte and dim MAiladdress
                    sSelectedName = Trim(xDelim((lstPossible.Items(lLoopIndex)).itemstring, vbTab, 1, "", "", ""))
                    sSelectedAddress = Trim(xDelim(lstPossible.Items(lLoopIndex).itemstring, vbTab, 2, "", "", ""))

                    sSQL = "INSERT INTO Notification "
                    sSQL = sSQL & "(Company_ID, Notification_ID, "
                    sSQL = sSQL & "Name, EMail_Adress) VALUES("
                    sSQL = sSQL & sCompany_ID & ", "
                    sSQL = sSQL & iLastNotification_ID.ToString & ",'"
                    ' Single quotes are doubled so names and addresses containing apostrophes
                    ' remain valid SQL literals.
                    sSQL = sSQL & Replace(sSelectedName, "'", "''") & "','"
                    sSQL = sSQL & Replace(sSelectedAddress, "'", "''") & "')"

                    .SQL = sSQL

                    If .ExecuteNonQuery Then
                        ' Exactly one row must be written, otherwise it throws; statements already
                        ' run before the throw are not undone here.
                        If .RecordsAffected = 1 Then
                        Else
                            Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                        End If
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                    End If

                    ' Set the itemdata to reflect the ID of the db-record
                    lstPossible.Items(lLoopIndex).itemdata = iLastNotification_ID

                    ' Increase the Notification_ID with each line in the listbox
                    iLastNotification_ID = iLastNotification_ID + 1
                End If
            Next lLoopIndex


            ' 2. Insert Notifications in client notifications table
            ' loop throug lstSelected



            For lLoopIndex = 0 To lstSelected.Items.Count - 1


                ' New items that were moved straight to lstSelected are stored the same way,
                ' numbering on from where lstPossible stopped, so every selected item has a real
                ' ID before the link rows are built.
                If lstSelected.Items(lLoopIndex).itemdata = 0 Then
                    ' delimte and dim MAiladdress
                    sSelectedName = Trim(xDelim(lstSelected.Items(lLoopIndex).itemstring, vbTab, 1, "", "", ""))
                    sSelectedAddress = Trim(xDelim(lstSelected.Items(lLoopIndex).itemstring, vbTab, 2, "", "", ""))

                    sSQL = "INSERT INTO Notification "
                    sSQL = sSQL & "(Company_ID, Notification_ID, "
                    sSQL = sSQL & "Name, EMail_Adress) VALUES("
                    sSQL = sSQL & sCompany_ID & ", "
                    sSQL = sSQL & iLastNotification_ID.ToString & ",'"
                    sSQL = sSQL & Replace(sSelectedName, "'", "''") & "','"
                    sSQL = sSQL & Replace(sSelectedAddress, "'", "''") & "')"

                    .SQL = sSQL

                    If .ExecuteNonQuery Then
                        If .RecordsAffected = 1 Then
                        Else
                            Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                        End If
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                    End If

                    ' Set the itemdata to reflect the ID of the db-record
                    lstSelected.Items(lLoopIndex).itemdata = iLastNotification_ID

                    ' Increase the Notification_ID with each line in the listbox
                    iLastNotification_ID = iLastNotification_ID + 1
                End If
            Next lLoopIndex
            ' 3 Remove clientNotifications from clientnotification
            'CLientNotificiaton and then add them again

            sSQL = "DELETE FROM ClientNotifications WHERE Company_ID = " & sCompany_ID & " AND "
            sSQL = sSQL & "Client_ID = "
            sSQL = sSQL & iClient_ID.ToString

            .SQL = sSQL

            ' All of the client's links are deleted and re-inserted from lstSelected, so the table
            ' mirrors the list; any row count is accepted, including 0 for a client with no links
            ' yet.
            If .ExecuteNonQuery Then
                If .RecordsAffected = 1 Then
                Else
                End If

            Else
                Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
            End If

            For lLoopIndex = 0 To lstSelected.Items.Count - 1

                sSQL = "INSERT INTO ClientNotifications "
                sSQL = sSQL & "(Company_ID, Notification_ID, Client_ID) VALUES("
                sSQL = sSQL & sCompany_ID & ", "
                ' Str puts a leading space before positive numbers, e.g. " 8", which the SQL
                ' accepts.
                sSQL = sSQL & Str(lstSelected.Items(lLoopIndex).itemdata) & ", "
                sSQL = sSQL & iClient_ID.ToString & ")"
                .SQL = sSQL

                If .ExecuteNonQuery Then
                    If .RecordsAffected = 1 Then
                    Else
                        Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                    End If
                Else
                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                End If
            Next lLoopIndex

            ' 4. Slette notifications not used
            If Not Array_IsEmpty(aNotificationsDeleted) Then

                For lLoopIndex = 0 To UBound(aNotificationsDeleted)
                    iLastNotification_ID = aNotificationsDeleted(lLoopIndex)
                    sSQL = "DELETE FROM Notification "
                    sSQL = sSQL & "WHERE Company_ID = " & sCompany_ID & " AND "
                    sSQL = sSQL & "Notification_ID = " & iLastNotification_ID.ToString
                    .SQL = sSQL

                    ' Row counts are not checked here, so an ID that is already gone does not
                    ' throw.
                    If .ExecuteNonQuery Then
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                    End If

                    sSQL = "DELETE FROM ClientNotifications WHERE Company_ID = " & sCompany_ID & " AND "
                    sSQL = sSQL & "Notification_ID = "
                    sSQL = sSQL & iLastNotification_ID.ToString
                    .SQL = sSQL


                    If .ExecuteNonQuery Then
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oMyDal.ErrorMessage)
                    End If
                Next lLoopIndex

            End If
        End With
		
	End Sub
	
	Private Sub cmdRemoveDiffAccount_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveDiffAccount.Click
		
		' Only lstPossible items can be removed, so an assigned entry has to be unselected first.
		If lstPossible.SelectedIndex > -1 Then
			If MsgBox(LRS(60381, Nothing, Nothing, Nothing) & " " & Trim(VB.Left(lstPossible.Items(lstPossible.SelectedIndex).itemstring, 30)) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then
				
				' remove the item from the list, save the itemdata into the array for deletion
				' upon SaveData
				If Array_IsEmpty(aNotificationsDeleted) Then
					ReDim aNotificationsDeleted(0)
				Else
					ReDim Preserve aNotificationsDeleted(UBound(aNotificationsDeleted) + 1)
				End If
				' The ID is only queued; the database changes when OK is clicked.
				aNotificationsDeleted(UBound(aNotificationsDeleted)) = CShort(lstPossible.Items(lstPossible.SelectedIndex).itemdata)
				
				lstPossible.Items.RemoveAt(lstPossible.SelectedIndex)
				If lstPossible.Items.Count > 0 Then
					lstPossible.SelectedIndex = 0
				End If
				
			End If
			
		End If
		
	End Sub
	
	Private Sub cmdSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectAll.Click
		
		Dim i As Short
		
		' Runs from last to first so each RemoveAt does not shift indexes not yet visited; items
		' are appended, so lstSelected receives them in reverse order.
		For i = lstPossible.Items.Count - 1 To 0 Step -1
			
			Call Notificationselect(i)
			
		Next i
		If lstSelected.Items.Count > 0 Then
			lstSelected.SelectedIndex = 0
		End If
	End Sub
	
	Private Sub cmdSelectOne_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSelectOne.Click
		
		Dim i As Integer
		' With nothing selected this is -1, which Notificationselect ignores; the Integer is
		' converted to the Short parameter on the call.
		i = lstPossible.SelectedIndex
		If lstPossible.Items.Count > 0 Then
			Call Notificationselect(i)
			If lstPossible.Items.Count > 0 Then
				lstPossible.SelectedIndex = 0
			End If
		End If
		
	End Sub
	
	''' <summary>
	''' Copies text and ItemData into a new item so the stored ID travels with the entry.
	''' </summary>
	Private Sub Notificationselect(ByRef iIndex As Short)
		
		Dim sOldString As String
		
		If iIndex > -1 Then
            sOldString = lstPossible.Items(iIndex).itemstring

            listitem = New _MyListBoxItem
            listitem.ItemString = sOldString
            listitem.ItemData = lstPossible.Items(iIndex).itemdata
            lstSelected.Items.Add(listitem)
			lstPossible.Items.RemoveAt(iIndex)
		End If
		
	End Sub
	
	Private Sub cmdUnSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUnselectAll.Click
		
		Dim i As Short
		
		' Reverse order for the same reason as in cmdSelectAll_Click.
		For i = lstSelected.Items.Count - 1 To 0 Step -1
			
			Call NotificationsUnSelect(i)
			
		Next i
		If lstPossible.Items.Count > 0 Then
			lstPossible.SelectedIndex = 0
		End If
	End Sub
	
	Private Sub cmdUnselectOne_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUnselectOne.Click
		
		If lstSelected.SelectedIndex > -1 Then
			' The extra parentheses pass a copy of the property value to the ByRef parameter.
			Call NotificationsUnSelect((lstSelected.SelectedIndex))
			If lstSelected.Items.Count > 0 Then
				lstSelected.SelectedIndex = 0
			End If
		End If
		
	End Sub
	
	Private Sub NotificationsUnSelect(ByRef iIndex As Integer)
		
		Dim sOldString As String
		Dim iOldNumber As Short
		
		If iIndex > -1 Then
			
			sOldString = lstSelected.Items(iIndex).itemstring
			iOldNumber = CShort(lstSelected.Items(iIndex).itemdata)

            listitem = New _MyListBoxItem
            listitem.ItemString = sOldString
            listitem.ItemData = lstSelected.Items(iIndex).itemdata
            lstPossible.Items.Add(listitem)

            ' Selects the item just moved; after removal, lstSelected selects its last entry, or
            ' -1 when it is empty.
            lstPossible.SelectedIndex = lstPossible.Items.Count - 1
			lstSelected.Items.RemoveAt(iIndex)
			lstSelected.SelectedIndex = lstSelected.Items.Count - 1
			
		End If
		
	End Sub
	
	Private Sub frmClientNotifications_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Call FormLRSCaptions(Me)
	End Sub

    ''' <summary>
    ''' Enter in the name box moves to the address box.
    ''' </summary>
    Private Sub txtName_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtName.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Return Then
            txtMailAddress.Focus()
        End If

    End Sub

    Private Sub txtMailAddress_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtMailAddress.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        ' Enter in the address box adds the entry, so names can be entered without the mouse.
        If KeyCode = System.Windows.Forms.Keys.Return Then
            cmdAddEasy_Click(cmdAddEasy, New System.EventArgs())
        End If

    End Sub
	
	''' <summary>
	''' True only after OK, until Cancel or ResetAnythingChanged clears it.
	''' </summary>
	Public Function AnythingChanged() As Boolean
		AnythingChanged = bAnythingChanged
	End Function
	
	''' <summary>
	''' Lets the caller clear the flag before showing the form again.
	''' </summary>
	Public Function ResetAnythingChanged()
		bAnythingChanged = False
	End Function
End Class
