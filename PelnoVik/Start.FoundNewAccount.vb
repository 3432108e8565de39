' Prompts the user to assign a client to newly found accounts, and checks that the database folder
' can be written. FoundNewAccount first fills in the client number or name. When a client was
' already found, it looks only in the given file setup. Otherwise it searches every file setup in
' the profile. A match in another setup shows a message, sets iPelnoVikCancel to -1 and returns
' "@ERROR". Otherwise it fills frmFoundNewAccount, shows it as a modal dialog, and returns what
' the user entered.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module Start

    Function FoundNewAccount(ByVal oProfile As valdeNia.Profile, ByVal oFilesetup As valdeNia.FileSetup, ByVal bClientFound As Boolean, ByRef sClientNo As String, ByRef sClientName As String, ByVal sFilenameIn As String, ByVal aNewAccounts() As String, ByVal bFileFromBank As Boolean, ByVal iFilenameNo As Integer, Optional ByVal bClientNoFixed As Boolean = False, Optional ByVal bClientNameFixed As Boolean = False) As String
        Dim oClient As valdeNia.Client
        Dim bNewAccountFound As Boolean
        Dim oFilesetup2 As valdeNia.FileSetup
        Dim sTmp As String
        Dim lCounter As Integer
        Dim bExistingClientName As Boolean
        Dim oAccount As valdeNia.Account

        'Let's check if we shall show the wizard
        If bClientFound Then
            frmFoundNewAccount.Text = LRS(60059)
            For Each oClient In oFilesetup.Clients
                ' With a fixed name the match is case-insensitive and yields the number; otherwise
                ' the number yields the name; if nothing matches both stay as passed in.
                If bClientNameFixed Then
                    If UCase(oClient.Name) = UCase(sClientName) Then
                        sClientNo = oClient.ClientNo
                        Exit For
                    End If
                Else
                    If oClient.ClientNo = sClientNo Then
                        sClientName = oClient.Name
                        Exit For
                    End If
                End If
            Next oClient
        Else
            ' if we have a clientno, then check if this can be found in other setups
            If sClientNo <> vbNullString Then
                For Each oFilesetup2 In oProfile.FileSetups
                    For Each oClient In oFilesetup2.Clients
                        If oClient.ClientNo = sClientNo Then
                            sClientName = oClient.Name
                            bNewAccountFound = True
                            Exit For
                        End If
                    Next oClient
                    If bNewAccountFound Then
                        Exit For
                    End If
                Next oFilesetup2
            ElseIf bClientNameFixed Then
                For Each oFilesetup2 In oProfile.FileSetups
                    For Each oClient In oFilesetup2.Clients
                        If UCase(oClient.Name) = UCase(sClientName) Then
                            sClientNo = oClient.ClientNo
                            bNewAccountFound = True
                            Exit For
                        End If
                    Next oClient
                    If bNewAccountFound Then
                        Exit For
                    End If
                Next oFilesetup2
            Else
                For Each oFilesetup2 In oProfile.FileSetups
                    For Each oClient In oFilesetup2.Clients
                        ' Exit For here leaves only the account loop, so the client loop keeps
                        ' running and a later client in the same setup holding the account
                        ' overwrites the name and number.
                        For Each oAccount In oClient.Accounts
                            If oAccount.Account = aNewAccounts(0) Then
                                sClientName = oClient.Name
                                sClientNo = oClient.ClientNo
                                bNewAccountFound = True
                                Exit For
                            End If
                        Next oAccount
                    Next oClient
                    If bNewAccountFound Then
                        Exit For
                    End If
                Next oFilesetup2
            End If
            If bNewAccountFound = False Then
                frmFoundNewAccount.Text = LRS(60018)
            End If

        End If
        ' The client already lives in another file setup, so no dialog is shown and the caller
        ' gets "@ERROR" with iPelnoVikCancel set to -1.
        If bNewAccountFound Then
            bClientFound = False
            ' 20.04.2007 - a little changed (Since the client now is moved to other
            ' filesetup (can happend that messagepart will be wrong if not change following line
            iPelnoVikCancel = -1
            MsgBox(LRS(60061, sClientNo) & vbCrLf & Replace(LRS(60062, sClientNo, oFilesetup.ShortName), "%3", sFilenameIn), MsgBoxStyle.Information)
            frmFoundNewAccount.cmdOK.Visible = False
            frmFoundNewAccount.Close()
            frmFoundNewAccount = Nothing
            FoundNewAccount = "@ERROR"
            Exit Function
        End If
        ' The heading differs only in its closing text, depending on whether a client was found;
        ' the middle text depends on whether the file came from the bank.
        If bClientFound Or bNewAccountFound Then
            If bFileFromBank = False Then
                sTmp = LRS(60019) & " " & LRS(60046) & oFilesetup.ShortName & " " & LRS(60060)
            Else
                sTmp = LRS(60019) & " " & LRS(60047) & oFilesetup.ShortName & " " & LRS(60060)
            End If
        Else
            If bFileFromBank = False Then
                sTmp = LRS(60019) & " " & LRS(60046) & oFilesetup.ShortName & " " & LRS(60020)
            Else
                sTmp = LRS(60019) & " " & LRS(60047) & oFilesetup.ShortName & " " & LRS(60020)
            End If
        End If
        frmFoundNewAccount.lblHeading.Text = sTmp
        sTmp = vbNullString
        ' A fixed name is shown read-only in the label, and its text box is hidden.
        If bClientNameFixed Then
            frmFoundNewAccount.txtClientName.Visible = False
            frmFoundNewAccount.lblClientName.Text = LRS(60026) & "              " & sClientName
        Else
            frmFoundNewAccount.lblClientName.Text = LRS(60026)
            frmFoundNewAccount.txtClientName.Text = sClientName
        End If
        If sClientNo <> vbNullString Then
            sTmp = LRS(60021) & "          " & sClientNo
            frmFoundNewAccount.lblClientNo.Text = sTmp
        Else
            sTmp = LRS(60021)
            frmFoundNewAccount.lblClientNo.Text = sTmp
        End If
        ' The number can be typed only when no client was found anywhere.
        If Not bClientFound And bNewAccountFound = False Then
            frmFoundNewAccount.txtClientNo.Enabled = True
        End If
        frmFoundNewAccount.txtClientNo.Visible = True
        frmFoundNewAccount.txtClientNo.Text = sClientNo

        frmFoundNewAccount.lblAccount.Text = LRS(60022)
        sTmp = vbNullString
        ' At most three accounts are listed, e.g. A, B, C, D gives "A, B, C".
        For lCounter = 0 To UBound(aNewAccounts)
            If lCounter = 0 Then
                sTmp = aNewAccounts(lCounter)
            ElseIf lCounter < 3 Then
                sTmp = sTmp & ", " & aNewAccounts(lCounter)
            ElseIf lCounter > 2 Then
                Exit For
            End If
        Next lCounter
        frmFoundNewAccount.lblAccountData.Text = sTmp

        sTmp = vbNullString
        sTmp = LRS(60023) & vbCrLf & LRS(60024) & vbCrLf & LRS(60025)
        frmFoundNewAccount.lblFileInfo.Text = sTmp
        sTmp = vbNullString
        ' The length includes the trailing vbCrLf, so a 60-character name (62 with vbCrLf) becomes
        ' "..." plus its last 43 characters and the vbCrLf, 48 characters in all.
        sTmp = sFilenameIn & vbCrLf
        If VB.Len(sTmp) > 48 Then
            sTmp = "..." & VB.Right(sTmp, 45)
        End If

        ' For files not from the bank, the shown file type and output name come from the setup
        ' whose FileSetup_ID equals FileSetupOut, searched with 1-based indexes.
        If bFileFromBank = False Then
            For lCounter = 1 To oProfile.FileSetups.Count
                If oProfile.FileSetups.Item(lCounter).FileSetup_ID = oFilesetup.FileSetupOut Then
                    sTmp = sTmp & bb_utils.GetEnumFileType(oProfile.FileSetups(lCounter).Enum_ID) & vbCrLf
                    ' iFilenameNo picks one of three output names; any other value adds no name.
                    Select Case iFilenameNo
                        Case 1
                            sTmp = sTmp & oProfile.FileSetups(lCounter).FileNameOut1 & vbCrLf
                        Case 2
                            sTmp = sTmp & oProfile.FileSetups(lCounter).FileNameOut2 & vbCrLf
                        Case 3
                            sTmp = sTmp & oProfile.FileSetups(lCounter).FileNameOut3 & vbCrLf
                    End Select
                End If
            Next lCounter
        Else
            sTmp = sTmp & bb_utils.GetEnumFileType(oFilesetup.Enum_ID) & vbCrLf
            Select Case iFilenameNo
                Case 1
                    sTmp = sTmp & oFilesetup.FileNameOut1 & vbCrLf
                Case 2
                    sTmp = sTmp & oFilesetup.FileNameOut2 & vbCrLf
                Case 3
                    sTmp = sTmp & oFilesetup.FileNameOut3 & vbCrLf
            End Select

        End If

        frmFoundNewAccount.lblFileInfoData.Text = sTmp

        frmFoundNewAccount.fraClientInfo.Text = LRS(60048)
        frmFoundNewAccount.fraFileInfo.Text = LRS(60049)
        ' Focus starts on the number when it is unknown, else on the name; when a client was found
        ' the name cannot be edited.
        If Not bClientFound And bNewAccountFound = False Then
            If sClientNo = vbNullString Then
                frmFoundNewAccount.txtClientNo.TabIndex = 0
            Else
                frmFoundNewAccount.txtClientName.TabIndex = 0
            End If
        Else
            frmFoundNewAccount.txtClientName.Enabled = False
        End If

        ' Hands the current setup's clients to the form before it is shown.
        bExistingClientName = frmFoundNewAccount.ExistingClients(oFilesetup.Clients)

        ' Blocks until the form closes; bCancel and the text boxes are read afterwards.
        frmFoundNewAccount.ShowDialog()

        If Not frmFoundNewAccount.bCancel Then
            ' Case:  New account found
            If Not bClientNameFixed Then
                sClientName = frmFoundNewAccount.txtClientName.Text
            End If
            ' A number known before the dialog is kept; only an empty one is taken from the text
            ' box.
            If sClientNo = vbNullString Then
                sClientNo = frmFoundNewAccount.txtClientNo.Text
            End If
            If frmFoundNewAccount.bCancel Then
                iPelnoVikCancel = -1
            End If
            If bNewAccountFound Then
                sClientName = vbNullString
                sClientNo = vbNullString
                iPelnoVikCancel = -1
            End If
            If bClientNameFixed Then
                FoundNewAccount = sClientNo
            Else
                FoundNewAccount = sClientName
            End If
        Else
            FoundNewAccount = "@ERROR"
        End If
        ' The form is closed and the reference is cleared on every path that reaches the dialog.
        frmFoundNewAccount.Close()
        frmFoundNewAccount = Nothing

    End Function

    ''' <summary>
    ''' Returns False when the database file is read-only or the test write in its folder fails, and
    ''' True when the file does not exist.
    ''' </summary>
    Public Function CheckReadOnly() As Boolean
        Dim fs As New Scripting.FileSystemObject
        Dim sMsgToUser As String, sBBPath As String
        Dim oTextStream As Scripting.TextStream

        ' Any error from here on, including a failed test write, goes to the handler, which
        ' returns False and shows sMsgToUser.
        On Error GoTo errCheckReadOnly

        CheckReadOnly = True
        fs = New Scripting.FileSystemObject
        If fs.FileExists(BB_DatabasePath(False, True, True)) Then
            ' A read-only database gives a warning and False, but the folder write test below
            ' still runs.
            If (GetAttr(BB_DatabasePath(False, True, True)) And FileAttribute.ReadOnly) > 0 Then
                CheckReadOnly = False
                sMsgToUser = "NB! PelnoVik database is READONLY. " & vbCrLf
                sMsgToUser = sMsgToUser & "This will prevent Pelnovik from opening the database correctly." & vbCrLf & vbCrLf
                MsgBox(sMsgToUser, MsgBoxStyle.Exclamation)
            End If
            fs = New Scripting.FileSystemObject
            ' Folder is everything before the last backslash, e.g. "X:\dir\db.mdb" gives "X:\dir".
            sBBPath = VB.Left$(BB_DatabasePath(False, True, True), InStrRev(BB_DatabasePath(False, True, True), "\") - 1)
            ' Set before the test write so the error handler can show it if the write fails.
            sMsgToUser = "NB! The permissions in " & sBBPath & " is insufficient!" & vbCrLf
            ' Test permissions by copying a file to DBPath
            oTextStream = fs.OpenTextFile(sBBPath & "\xzcvTestfile.txt", Scripting.IOMode.ForWriting, True)
            oTextStream.Write("Hello PelnoVik!")
            oTextStream.Close()
            ' The test file is deleted only when Dir finds it.
            If Len(Dir(sBBPath & "\xzcvTestfile.txt", FileAttribute.Normal And FileAttribute.Archive)) > 0 Then
                Kill(sBBPath & "\xzcvTestfile.txt")
            End If
        Else
            CheckReadOnly = True
        End If

        If Not oTextStream Is Nothing Then
            oTextStream.Close()
            oTextStream = Nothing
        End If

        If Not fs Is Nothing Then
            fs = Nothing
        End If

        Exit Function

' sMsgToUser holds whatever was last set before the error, so an error before the permissions text
' was built shows the read-only text or an empty message.
errCheckReadOnly:

        If Not oTextStream Is Nothing Then
            oTextStream.Close()
            oTextStream = Nothing
        End If

        If Not fs Is Nothing Then
            fs = Nothing
        End If

        CheckReadOnly = False
        MsgBox(sMsgToUser, MsgBoxStyle.Exclamation)

    End Function

End Module
