Option Strict Off
Option Explicit On

Imports System.Security.Cryptography
Imports DidiSoft.Pgp
Imports System.Net.Mail
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility

Partial Module vb_Utils
	''' <summary>
	''' FormLRSCaptions replaces each caption or tooltip that starts with a five-digit number with
	''' LRS of that number, and drops the rest of the text. It walks only the form's own Controls
	''' and picks the handling by the runtime class name from TypeName. Containers are passed to
	''' ControlsLRSCaptions so that nested controls are handled too. Because of On Error Resume
	''' Next, a statement that fails (a conversion or a cast, for example) is skipped and the loop
	''' carries on.
	''' </summary>
	Public Sub FormLRSCaptions(ByRef frm As System.Windows.Forms.Form)
		On Error Resume Next
		Dim tempCtrl As System.Windows.Forms.Control
		Dim tBar As System.Windows.Forms.ToolBar
		Dim tTip As System.Windows.Forms.ToolStrip
		Dim mu As System.Windows.Forms.MenuStrip
		Dim mi As System.Windows.Forms.ToolStripMenuItem
		Dim mis As System.Windows.Forms.ToolStripMenuItem
		Dim tabObj As Object
		Dim i As Integer
		Dim tabCtl As Object
		Dim sCtrl As String

        ' The form caption "00123 Customers" becomes LRS(123). A "00000" prefix leaves the caption
        ' as it is.
        If vbIsNumeric(Left(frm.Text, 5), "") And Left(frm.Text, 5) <> "00000" Then
            frm.Text = CStr(LRS(CInt(Left(frm.Text, 5))))
        End If
		For Each tempCtrl In frm.Controls
			' A control whose prefix is numeric with a value below 10000 (for example "00500 x")
			' keeps its text and is never searched for children. Only a prefix such as "25001" or
			' a non-numeric text reaches the type switch.
			If vbIsNumeric(Left(tempCtrl.Text, 5), "") And Val(Left(tempCtrl.Text, 5)) < 10000 Then
				tempCtrl.Text = tempCtrl.Text
			Else
				' TypeName returns the exact class name, so a subclass with a different name falls
				' to Case Else and is skipped.
				sCtrl = TypeName(tempCtrl)

				Select Case sCtrl
					Case "Label"
                        ' A "00000" prefix marks a label that has no text number yet; "HUSK LRS!"
                        ' is put in front of whatever follows the five characters.
                        If vbIsNumeric(Left(tempCtrl.Text, 5), "") And Left(tempCtrl.Text, 5) <> "00000" Then
                            tempCtrl.Text = CStr(LRS(CInt(Left(tempCtrl.Text, 5))))
                        ElseIf Left(tempCtrl.Text, 5) = "00000" Then
                            tempCtrl.Text = "HUSK LRS!" & Mid(tempCtrl.Text, 6)
                        End If

                    ' Panels are translated themselves and then searched for child controls.
                    Case "Panel", "TableLayoutPanel"
                        If vbIsNumeric(Left(tempCtrl.Text, 5), "") And Left(tempCtrl.Text, 5) <> "00000" Then
                            tempCtrl.Text = CStr(LRS(CInt(Left(tempCtrl.Text, 5))))
                        End If
                        If tempCtrl.Name = "frame_Seek" Then
                            i = i
                        End If
                        Call ControlsLRSCaptions(tempCtrl)

                    Case "GroupBox", "ComboBox"
                        If vbIsNumeric(Left(tempCtrl.Text, 5), "") And Left(tempCtrl.Text, 5) <> "00000" Then
                            tempCtrl.Text = CStr(LRS(CInt(Left(tempCtrl.Text, 5))))
                        End If
                        Call ControlsLRSCaptions(tempCtrl)
                    Case "Button"
                        If Left(tempCtrl.Text, 5) <> "00000" Then
                            If vbIsNumeric(Left(tempCtrl.Text, 5), "") Then
                                tempCtrl.Text = CStr(LRS(CInt(Left(tempCtrl.Text, 5))))
                            ElseIf Left(tempCtrl.Text, 5) = "00000" Then
                                tempCtrl.Text = "HUSK LRS!" & Mid(tempCtrl.Text, 6)
                            End If
                        End If
                    Case "CheckBox"
                        If Left(tempCtrl.Text, 5) <> "00000" Then
                            If vbIsNumeric(Left(tempCtrl.Text, 5), "") Then
                                tempCtrl.Text = CStr(LRS(CInt(Left(tempCtrl.Text, 5))))
                            ElseIf Left(tempCtrl.Text, 5) = "00000" Then
                                tempCtrl.Text = "HUSK LRS!" & Mid(tempCtrl.Text, 6)
                            End If
                        End If
                    Case "OptionButton", "RadioButton"
                        If Left(tempCtrl.Text, 5) <> "00000" Then
                            If vbIsNumeric(Left(tempCtrl.Text, 5), "") Then
                                tempCtrl.Text = CStr(LRS(CInt(Left(tempCtrl.Text, 5))))
                            ElseIf Left(tempCtrl.Text, 5) = "00000" Then
                                tempCtrl.Text = "HUSK LRS!" & Mid(tempCtrl.Text, 6)
                            End If
                        End If
                    Case "TextBox"
                        ' A TextBox is translated only when the number is followed by " - " or
                        ' "-", so a value such as "12345678" typed into the box is left alone.
                        ' "12345 - Name" becomes LRS(12345).
                        If vbIsNumeric(Left(tempCtrl.Text, 5), "") And ((Mid(tempCtrl.Text, 6, 3) = " - ") Or (Mid(tempCtrl.Text, 6, 1) = "-")) Then
                            tempCtrl.Text = CStr(LRS(CInt(Left(tempCtrl.Text, 5))))
                        End If

                    Case "Menu"
                        If Left(tempCtrl.Text, 5) <> "00000" Then
                            If vbIsNumeric(Left(tempCtrl.Text, 5), "") Then
                                tempCtrl.Text = CStr(LRS(CInt(Left(tempCtrl.Text, 5))))
                            End If
                        End If
                    ' Only the top-level menu items and their first level of drop-down items are
                    ' translated; deeper submenus keep their text. CLng is used here instead of
                    ' CInt.
                    Case "MenuStrip"
						If Left(tempCtrl.Text, 5) <> "00000" Then
							mu = DirectCast(tempCtrl, System.Windows.Forms.MenuStrip)
							For i = 0 To mu.Items.Count - 1
                                mi = DirectCast(mu.Items.Item(i), System.Windows.Forms.ToolStripMenuItem)
                                If vbIsNumeric(Left(mi.Text, 5), "") Then
                                    mi.Text = CStr(LRS(CLng(Left(mi.Text, 5))))
                                End If
                                For Each tabObj In mi.DropDownItems
                                    ' Separators and other entries that are not menu items are
                                    ' filtered out by TypeName before the cast.
                                    If TypeName(tabObj) = "ToolStripMenuItem" Then
                                        mis = DirectCast(tabObj, System.Windows.Forms.ToolStripMenuItem)
                                        If vbIsNumeric(Left(mis.Text, 5), "") Then
                                            mis.Text = CStr(LRS(CLng(Left(mis.Text, 5))))
                                        End If
                                    End If
                                Next tabObj
                            Next i
                        End If

                    ' The tab strip is used late-bound through CObj, which Option Strict Off
                    ' allows. The caption is converted without a numeric check, so a non-numeric
                    ' caption makes CInt fail and the whole assignment is skipped.
                    Case "AxTabStrip"
                        For Each tabCtl In CObj(tempCtrl).Tabs
                            If Not tabCtl Is Nothing Then
                                tabCtl.Caption = CStr(LRS(CInt(Left(tabCtl.Caption, 5))))
                                If vbIsNumeric(Left(tabCtl.ToolTipText, 5), "") Then
                                    tabCtl.ToolTipText = CStr(LRS(CInt(Left(tabCtl.ToolTipText, 5))))
                                End If
                            End If
						Next
					' Only the tooltips of the ToolStrip items are translated here. The call below
					' then searches the strip's Controls collection, not its Items.
					Case "ToolStrip", "TabStrip"
						tTip = DirectCast(tempCtrl, System.Windows.Forms.ToolStrip)
						For Each tabCtl In tTip.Items
                            If vbIsNumeric(Left(tabCtl.ToolTipText, 5), "") Then
                                tabCtl.ToolTipText = CStr(LRS(CInt(Left(tabCtl.ToolTipText, 5))))
                            End If
						Next
                        Call ControlsLRSCaptions(tempCtrl)

					' Legacy ToolBar buttons carry only tooltips, and those are translated the
					' same way.
					Case "ToolBar"
						tBar = DirectCast(tempCtrl, System.Windows.Forms.ToolBar)
                        For Each tabCtl In tBar.Buttons
                            If vbIsNumeric(Left(tabCtl.ToolTipText, 5), "") Then
                                tabCtl.ToolTipText = CStr(LRS(CInt(Left(tabCtl.ToolTipText, 5))))
                            End If
                        Next
                        Call ControlsLRSCaptions(tempCtrl)

                    ' A frame marked "00000" is neither translated nor searched for children.
                    Case "Frame"
                        If Left(tempCtrl.Text, 5) <> "00000" Then
                            If vbIsNumeric(Left(tempCtrl.Text, 5), "") Then
                                tempCtrl.Text = CStr(LRS(CInt(Left(tempCtrl.Text, 5))))
                            End If
                            Call ControlsLRSCaptions(tempCtrl)
                        Else
                            i = i
                        End If
					Case Else
				End Select
			End If
		Next tempCtrl
	End Sub
    ''' <summary>
    ''' ControlsLRSCaptions is a recursive worker used by FormLRSCaptions and by itself, so
    ''' containers can be nested to any depth. Text changes only when the five-digit prefix is
    ''' followed by a separator. On Error Resume Next lets a control whose Text cannot be read or
    ''' set be skipped, and the loop then moves on to its siblings.
    ''' </summary>
    Public Sub ControlsLRSCaptions(ByRef MainCtl As System.Windows.Forms.Control)
        'Loops thru all Users´s controls.

        On Error Resume Next

        Dim sControl As String
        Dim Ctrl As System.Windows.Forms.Control

        'Capture the error since Menubar won´t work otherwise.

        For Each Ctrl In MainCtl.Controls

            sControl = TypeName(Ctrl)

            Select Case sControl

                ' Leaf controls also accept a single space as the separator, so "12345 OK" becomes
                ' LRS(12345).
                Case "Label", "RichTextBox", "ComboBox", "ListBox", "PictureBox", "RadioButton", "CommandButton", "Button", "CheckBox", "OptionButton"
                    If vbIsNumeric(Left$(Ctrl.Text, 5), "") And ((Mid(Ctrl.Text, 6, 3) = " - ") Or (Mid(Ctrl.Text, 6, 1) = "-") Or (Mid(Ctrl.Text, 6, 1) = " ")) Then
                        Ctrl.Text = CStr(LRS(CInt(Left(Ctrl.Text, 5))))
                    End If

                ' A container's own text is translated first, and then its children are processed
                ' by the recursive call.
                Case "GroupBox", "Panel", "Frame", "Menu", "MenuStrip", "ToolStripMenuItem", "ToolStrip", "AxTabStrip", "TabStrip"
                    If vbIsNumeric(Left$(Ctrl.Text, 5), "") And ((Mid(Ctrl.Text, 6, 3) = " - ") Or (Mid(Ctrl.Text, 6, 1) = "-") Or (Mid(Ctrl.Text, 6, 1) = "-")) Then
                        Ctrl.Text = CStr(LRS(CInt(Left(Ctrl.Text, 5))))
                    End If
                    Call ControlsLRSCaptions(Ctrl)

                Case "TextBox"
                    If vbIsNumeric(Left$(Ctrl.Text, 5), "") And ((Mid(Ctrl.Text, 6, 3) = " - ") Or (Mid(Ctrl.Text, 6, 1) = "-") Or (Mid(Ctrl.Text, 6, 1) = "-")) Then
                        Ctrl.Text = CStr(LRS(CInt(Left(Ctrl.Text, 5))))
                    End If

                Case Else

                    ' Every other control type keeps its text unchanged.
                    Ctrl.Text = Ctrl.Text

            End Select
        Next Ctrl

    End Sub
    ''' <summary>
    ''' FormSelectAllTextboxs selects the text of every TextBox placed directly on the form; boxes
    ''' inside panels or group boxes are not reached. The selection starts at 0 and runs for the
    ''' trimmed length. "  ab" therefore selects only the two leading spaces.
    ''' </summary>
    Public Sub FormSelectAllTextboxs(ByRef frm As System.Windows.Forms.Form)
		On Error Resume Next
		Dim tempCtrl As System.Windows.Forms.Control
		Dim currentCtrl As String
		For Each tempCtrl In frm.Controls
			currentCtrl = TypeName(tempCtrl)
			Select Case currentCtrl
				Case "TextBox"
					With DirectCast(tempCtrl, System.Windows.Forms.TextBox)
						.SelectionStart = 0
						.SelectionLength = Len(Trim(.Text))
					End With


                Case Else

            End Select
		Next tempCtrl
	End Sub
	''' <summary>
	''' SelectAllText applies the same selection rule to the control that currently has focus. It
	''' does nothing when that control is not a TextBox.
	''' </summary>
	Public Sub SelectAllText()
		Select Case TypeName(VB6.GetActiveControl)
			Case "TextBox"
                With DirectCast(VB6.GetActiveControl, System.Windows.Forms.TextBox)
                    .SelectionStart = 0
                    .SelectionLength = Len(Trim(.Text))
                End With


            Case Else

        End Select
    End Sub
    ''' <summary>
    ''' ConnectToERPDBNew builds a connection from a provider invariant name and a connection string
    ''' that holds an "=PWD" placeholder. It returns the opened connection, or Nothing. Failures go
    ''' to sErrorString in test mode and are raised as error 19502 otherwise. Because
    ''' sConnectionString is ByRef, the caller's variable holds the string with the password
    ''' inserted after the call.
    ''' </summary>
    Public Function ConnectToERPDBNew(ByRef sProviderName As String, ByRef sConnectionString As String, ByRef sConUID As String, ByRef sConPWD As String, ByRef bTest As Boolean, ByRef sErrorString As String, ByRef bUseLRS As Boolean) As System.Data.Common.DbConnection
        Dim dbERPfactory As System.Data.Common.DbProviderFactory

        Dim sOutputString As String
        Dim bConnected As Boolean
        Dim sTempConnectionString As String
        Dim dbERPConnection As System.Data.Common.DbConnection

        ' A Nothing connection string returns Nothing with an empty sErrorString, so the caller
        ' cannot tell it apart from a successful test without checking the result.
        ConnectToERPDBNew = Nothing
        dbERPConnection = Nothing
        sErrorString = "" 'No errormessage unless the connection fails

        If sConnectionString Is Nothing Then
            'Nothing to do, don't catch as error
        Else
            Try
                bConnected = False

                ' The untouched copy keeps the placeholder and is the one shown in the raised
                ' message, so the password itself is not put into that text.
                sTempConnectionString = sConnectionString

                'Attach password to the Connectionstring
                If Not bTest Then
                    ' For example, "Server=x;Password=PWD" becomes "Server=x;Password=" followed
                    ' by the trimmed password.
                    sConnectionString = Replace(sConnectionString, "=PWD", "=" & Trim$(sConPWD))
                Else
                    sConnectionString = Replace(sConnectionString, "=PWD", "=" & Trim$(sConPWD))
                End If

                'Initialize the ADO-provider
                dbERPfactory = System.Data.Common.DbProviderFactories.GetFactory(sProviderName)

                ' GetFactory throws if the invariant name is not registered, and CreateConnection
                ' can also fail. Both failures reach Catch while bConnected is still False.
                dbERPConnection = dbERPfactory.CreateConnection()

                dbERPConnection.ConnectionString = sConnectionString
                ' A bad keyword in the string throws on the assignment above, before this flag is
                ' set, so it is reported as a build failure. A failure of Open afterwards is
                ' reported as a login failure with the driver's message.
                bConnected = True

                dbERPConnection.Open()

            Catch ex As Exception
                If Not (dbERPConnection Is Nothing) Then
                    dbERPConnection = Nothing
                End If

                ' The message is built from LRSCommon texts 25001 to 25005, or from fixed
                ' Norwegian texts with the same meaning when LRS is not in use.
                If bUseLRS Then
                    sOutputString = LRSCommon(25001)
                    If bConnected Then
                        sOutputString = sOutputString & vbCrLf & LRSCommon(25002) & vbCrLf & Err.Description
                    Else
                        sOutputString = sOutputString & vbCrLf & LRSCommon(25003)
                    End If
                    ' In test mode the message is only returned. Otherwise the connection string
                    ' and the advice to change it in setup are added, and error 19502 is raised
                    ' for the caller to handle.
                    If bTest Then
                        sErrorString = sOutputString
                    Else
                        sOutputString = sOutputString & vbCrLf & LRSCommon(25004) & sTempConnectionString & vbCrLf & LRSCommon(25005)
                        Err.Raise(19502, , sOutputString)
                    End If
                Else
                    sOutputString = "25001  - Greier ikke å logge på ekstern database"
                    If bConnected Then
                        sOutputString = sOutputString & vbCrLf & "Pålogging rapporterte følgende feil:" & vbCrLf & Err.Description
                    Else
                        sOutputString = sOutputString & vbCrLf & vbCrLf & "Feil under oppbygging av påloggingsstreng"
                    End If
                    If bTest Then
                        sErrorString = sOutputString
                    Else
                        sOutputString = sOutputString & vbCrLf & vbCrLf & "Påloggingsstreng " & vbCrLf & sTempConnectionString & vbCrLf & vbCrLf & "Endre påloggingsstreng i oppsett."
                        Err.Raise(19502, , sOutputString)
                    End If
                End If
            End Try
        End If
        ' On failure dbERPConnection has been cleared, so only an opened connection is ever
        ' returned.
        Return dbERPConnection

    End Function
    ''' <summary>
    ''' pwCrypt shifts each character code down by an amount chosen by its range: below 81 by
    ''' HELP_CONTEXTMENU, 81 to 90 by 8, 91 to 100 by 5, and 101 to 120 by 3; codes of 121 and above
    ''' stay the same. For example "Z" (90) becomes "R" (82), "d" (100) becomes "_" (95), and "x"
    ''' (120) becomes "u" (117). An empty input returns "".
    ''' </summary>
    Public Function pwCrypt(ByRef pw As String) As String
        Dim i As Short
        pwCrypt = ""

        For i = 1 To Len(pw)
            If Asc(Mid(pw, i, 1)) < 81 Then
                pwCrypt = pwCrypt & Chr(Asc(Mid(pw, i, 1)) - HELP_CONTEXTMENU)
            ElseIf Asc(Mid(pw, i, 1)) < 91 Then
                pwCrypt = pwCrypt & Chr(Asc(Mid(pw, i, 1)) - 8)
            ElseIf Asc(Mid(pw, i, 1)) < 101 Then
                pwCrypt = pwCrypt & Chr(Asc(Mid(pw, i, 1)) - 5)
            ElseIf Asc(Mid(pw, i, 1)) < 121 Then
                pwCrypt = pwCrypt & Chr(Asc(Mid(pw, i, 1)) - 3)
            Else
                pwCrypt = pwCrypt & Chr(Asc(Mid(pw, i, 1)))
            End If
        Next i
    End Function
End Module
