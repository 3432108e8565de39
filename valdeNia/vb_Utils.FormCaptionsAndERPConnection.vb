Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Module vb_Utils

    '=========================================================================
    Public Sub FormLRSCaptions(ByRef frm As System.Windows.Forms.Form)
        ' Resume Next makes every failing statement silently skipped. A CInt on text that is not a
        ' number, a failing LRS call, or a cast to the wrong strip type leaves that text
        ' unchanged, and the loop carries on with the next statement.
        On Error Resume Next
        Dim Ctl As System.Windows.Forms.Control
        'New In RC5
        Dim ToolBarCol As System.Windows.Forms.ToolBar
        Dim ToolStripCol As System.Windows.Forms.ToolStrip
        Dim MenuStripCol As System.Windows.Forms.MenuStrip
        Dim i As Integer
        Dim oStripItem As System.Windows.Forms.ToolStripMenuItem
        Dim oSubStripItem As System.Windows.Forms.ToolStripMenuItem
        Dim oDropDownItem As Object
        Dim objTab As Object
        Dim bTypeOK As Boolean
        Dim aXInt As Object
        Dim sCtlText As String

        ' The form caption is replaced when its first five characters pass vbIsNumeric and are not
        ' "00000". For example, "25010 Customers" becomes LRS(25010), and the rest of the caption
        ' is dropped.
        aXInt = Left$(frm.Text, 5)
        sCtlText = ""
        bTypeOK = vbIsNumeric(aXInt, sCtlText)
        If bTypeOK And Left$(frm.Text, 5) <> "00000" Then
            frm.Text = LRS(CInt(Left$(frm.Text, 5)))
        End If

        ' Only the form's direct children are visited here. Nested controls are reached through
        ' the ControlsLRSCaptions calls made for container types below.
        For Each Ctl In frm.Controls
            aXInt = Left$(Ctl.Text, 5)
            sCtlText = ""
            bTypeOK = vbIsNumeric(aXInt, sCtlText)
            ' A control whose text starts with a number below 10000 keeps its text and skips the
            ' type switch entirely. For example, "01234 Name" is left as is, while "25001 Name"
            ' reaches the Select Case.
            If bTypeOK And Val(Left$(Ctl.Text, 5)) < 10000 Then
                Ctl.Text = Ctl.Text
            Else
                ' TypeName gives the exact runtime class name, so a control of a derived class
                ' matches none of these cases. Its text and its children are then left alone.
                Select Case Microsoft.VisualBasic.TypeName(Ctl)
                    Case "Label"
                        aXInt = Left$(Ctl.Text, 5)
                        sCtlText = ""
                        bTypeOK = vbIsNumeric(aXInt, sCtlText)
                        If bTypeOK And Left$(Ctl.Text, 5) <> "00000" Then
                            Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                        Else
                            If Left$(Ctl.Text, 5) = "00000" Then
                                Ctl.Text = "HUSK LRS!" & Mid$(Ctl.Text, 6)
                            End If
                        End If
                    ' For panels, the caption is translated when there is one, and the children
                    ' are always walked, whatever the panel's own text is.
                    Case "Panel", "TableLayoutPanel" '-- added in valdenia.net
                        aXInt = Left$(Ctl.Text, 5)
                        sCtlText = ""
                        bTypeOK = vbIsNumeric(aXInt, sCtlText)
                        If bTypeOK And Left$(Ctl.Text, 5) <> "00000" Then
                            Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                        End If
                        If Ctl.Name = "frame_Seek" Then
                            i = i
                        End If
                        'Set Frame controls LRS-captions if any:
                        ControlsLRSCaptions(Ctl)

                    ' GroupBox and ComboBox both get their own text translated and are then passed
                    ' to ControlsLRSCaptions, which walks any child controls.
                    Case "GroupBox", "ComboBox"
                        aXInt = Left$(Ctl.Text, 5)
                        sCtlText = ""
                        bTypeOK = vbIsNumeric(aXInt, sCtlText)
                        If bTypeOK And Left$(Ctl.Text, 5) <> "00000" Then
                            Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                        End If
                        ControlsLRSCaptions(Ctl)

                    ' The Button, CheckBox and radio cases need only a numeric five-character
                    ' prefix. Unlike ControlsLRSCaptions, they need no separator after it.
                    Case "Button"
                        If Left$(Ctl.Text, 5) <> "00000" Then
                            aXInt = Left$(Ctl.Text, 5)
                            sCtlText = ""
                            If vbIsNumeric(aXInt, sCtlText) Then
                                Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                            Else
                                If Left$(Ctl.Text, 5) = "00000" Then
                                    Ctl.Text = "HUSK LRS!" & Mid$(Ctl.Text, 6)
                                End If
                            End If
                        End If
                    Case "CheckBox"
                        If Left$(Ctl.Text, 5) <> "00000" Then
                            aXInt = Left$(Ctl.Text, 5)
                            sCtlText = ""
                            If vbIsNumeric(aXInt, sCtlText) Then
                                Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                            Else
                                If Left$(Ctl.Text, 5) = "00000" Then
                                    Ctl.Text = "HUSK LRS!" & Mid$(Ctl.Text, 6)
                                End If
                            End If
                        End If
                    Case "OptionButton", "RadioButton"
                        If Left$(Ctl.Text, 5) <> "00000" Then
                            aXInt = Left$(Ctl.Text, 5)
                            sCtlText = ""
                            If vbIsNumeric(aXInt, sCtlText) Then
                                Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                            Else
                                If Left$(Ctl.Text, 5) = "00000" Then
                                    Ctl.Text = "HUSK LRS!" & Mid$(Ctl.Text, 6)
                                End If
                            End If
                        End If
                    ' A TextBox is translated only when a separator follows the number, as in
                    ' "25001 - x" or "25001-x". This keeps typed numeric input such as "12345678"
                    ' from being replaced.
                    Case "TextBox"
                        aXInt = Left$(Ctl.Text, 5)
                        sCtlText = ""
                        bTypeOK = vbIsNumeric(aXInt, sCtlText)
                        If bTypeOK And (Mid$(Ctl.Text, 6, 3) = " - " Or Mid$(Ctl.Text, 6, 1) = "-") Then
                            Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                        End If
                    Case "Menu"
                        If Left$(Ctl.Text, 5) <> "00000" Then
                            aXInt = Left$(Ctl.Text, 5)
                            sCtlText = ""
                            If vbIsNumeric(aXInt, sCtlText) Then
                                Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                            End If
                        End If
                    ' Menu strip items are handled item by item, because a MenuStrip's own Text is
                    ' not shown as a caption. CLng is used here in place of CInt.
                    Case "MenuStrip"
                        'NOTE: 12.01.2008
                        'new for valdenia.net
                        If Left$(Ctl.Text, 5) <> "00000" Then
                            MenuStripCol = Ctl
                            For i = 0 To MenuStripCol.Items.Count - 1
                                oStripItem = MenuStripCol.Items(i)
                                aXInt = Left$(oStripItem.Text, 5)
                                sCtlText = ""
                                If vbIsNumeric(aXInt, sCtlText) Then
                                    oStripItem.Text = LRS(CLng(Left$(oStripItem.Text, 5)))
                                End If
                                ' Only one level of drop-down items is translated. Entries that
                                ' are not ToolStripMenuItem, such as separators, are skipped, and
                                ' deeper submenus are not visited.
                                For Each oDropDownItem In oStripItem.DropDownItems
                                    If Microsoft.VisualBasic.TypeName(oDropDownItem) = "ToolStripMenuItem" Then
                                        oSubStripItem = oDropDownItem
                                        aXInt = Left$(oSubStripItem.Text, 5)
                                        sCtlText = ""
                                        If vbIsNumeric(aXInt, sCtlText) Then
                                            oSubStripItem.Text = LRS(CLng(Left$(oSubStripItem.Text, 5)))
                                        End If
                                    End If
                                Next oDropDownItem
                            Next i
                        End If
                    Case "AxTabStrip"
                        For Each objTab In CObj(Ctl).Tabs
                            If Not objTab Is Nothing Then
                                ' The caption is converted with no numeric check. A caption
                                ' without a numeric prefix makes CInt fail, and Resume Next then
                                ' leaves that caption unchanged. The tooltip is checked first.
                                objTab.Caption = LRS(CInt(Left$(objTab.Caption, 5)))
                                'Test om bTypeOK
                                aXInt = Left$(objTab.ToolTipText, 5)
                                sCtlText = ""
                                If vbIsNumeric(aXInt, sCtlText) Then
                                    objTab.ToolTipText = LRS(CInt(Left$(objTab.ToolTipText, 5)))
                                End If
                            End If
                        Next objTab
                    Case "ToolStrip", "TabStrip" '---- NEW valdenia.net
                        ToolStripCol = Ctl
                        ' Strip items are not controls, so their tooltips are translated by
                        ' walking the Items collection rather than Controls.
                        For Each objTab In ToolStripCol.Items
                            '---- Need to list the tooltiptext for the toolbar-buttons
                            aXInt = Left$(objTab.ToolTipText, 5)
                            sCtlText = ""
                            If vbIsNumeric(aXInt, sCtlText) Then
                                objTab.ToolTipText = LRS(CInt(Left$(objTab.ToolTipText, 5)))
                            End If
                        Next objTab
                        ControlsLRSCaptions(Ctl)
                    Case "Toolbar"
                        ToolBarCol = Ctl
                        ' Toolbar buttons are treated the same way: only a tooltip with a numeric
                        ' prefix is replaced.
                        For Each objTab In ToolBarCol.Buttons
                            '---- Need to list the tooltiptext for the toolbar-buttons
                            aXInt = Left(objTab.ToolTipText, 5)
                            sCtlText = ""
                            If vbIsNumeric(aXInt, sCtlText) Then
                                objTab.ToolTipText = LRS(CInt(Left(objTab.ToolTipText, 5)))
                            End If
                        Next objTab
                        ControlsLRSCaptions(Ctl)
                    Case "Frame"
                        ' A frame captioned "00000" is neither translated nor walked, so its
                        ' children keep their original text.
                        If Left(Ctl.Text, 5) <> "00000" Then
                            aXInt = Left(Ctl.Text, 5)
                            sCtlText = ""
                            If vbIsNumeric(aXInt, sCtlText) Then
                                Ctl.Text = LRS(CInt(Left(Ctl.Text, 5)))
                            End If
                            'Set Frame controls LRS-captions if any:
                            ControlsLRSCaptions(Ctl)
                        Else
                            i = i
                        End If
                End Select
            End If
        Next Ctl
    End Sub

    '==============================================
    Public Sub ControlsLRSCaptions(ByRef MainCtl As System.Windows.Forms.Control)
        On Error Resume Next
        Dim Ctl As System.Windows.Forms.Control
        Dim aXInt As Object
        Dim sCtlText As String
        Dim bTypeOK As Boolean

        ' Recursive walk over a container's children. Leaf types are translated in place, and
        ' container types recurse, so any depth of nesting is covered.
        For Each Ctl In MainCtl.Controls
            Select Case Microsoft.VisualBasic.TypeName(Ctl)
                Case "Label", "RichTextBox", "ComboBox", "ListBox", "PictureBox", "RadioButton", "CommandButton", "Button", "CheckBox", "OptionButton"
                    aXInt = Left$(Ctl.Text, 5)
                    sCtlText = ""
                    bTypeOK = vbIsNumeric(aXInt, sCtlText)
                    ' For leaf controls, the five-digit prefix must be followed by " - ", "-" or a
                    ' space. For example, "25001 OK" becomes LRS(25001), while "25001OK" is left
                    ' unchanged.
                    If bTypeOK And (Mid$(Ctl.Text, 6, 3) = " - " Or Mid$(Ctl.Text, 6, 1) = "-" Or Mid$(Ctl.Text, 6, 1) = " ") Then
                        Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                    End If
                ' Option Compare Text also governs Select Case, so "Toolstrip" matches a
                ' ToolStrip. Containers recurse even when their own text is not translated.
                Case "GroupBox", "Panel", "Frame", "Menu", "MenuStrip", "ToolStripMenuItem", "Toolstrip", "AxTabStrip", "TabStrip"
                    aXInt = Left$(Ctl.Text, 5)
                    sCtlText = ""
                    bTypeOK = vbIsNumeric(aXInt, sCtlText)
                    If bTypeOK And (Mid$(Ctl.Text, 6, 3) = " - " Or Mid$(Ctl.Text, 6, 1) = "-" Or Mid$(Ctl.Text, 6, 1) = "-") Then
                        Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                    End If
                    ControlsLRSCaptions(Ctl)
                Case "TextBox"
                    aXInt = Left$(Ctl.Text, 5)
                    sCtlText = ""
                    bTypeOK = vbIsNumeric(aXInt, sCtlText)
                    If bTypeOK And (Mid$(Ctl.Text, 6, 3) = " - " Or Mid$(Ctl.Text, 6, 1) = "-" Or Mid$(Ctl.Text, 6, 1) = "-") Then
                        Ctl.Text = LRS(CInt(Left$(Ctl.Text, 5)))
                    End If
                ' Types not listed keep their text. Their children are not visited.
                Case Else
                    'Skip other controltypes for a start
                    Ctl.Text = Ctl.Text
            End Select
        Next Ctl

    End Sub
    Public Sub FormSelectAllTextboxs(ByRef frm As System.Windows.Forms.Form)
        On Error Resume Next

        Dim Ctl As System.Windows.Forms.Control
        Dim tBox As System.Windows.Forms.TextBox

        ' Only the form's direct TextBox children are affected. Text boxes inside panels or group
        ' boxes keep their current selection.
        For Each Ctl In frm.Controls
            Select Case Microsoft.VisualBasic.TypeName(Ctl)
                Case "TextBox"
                    tBox = Ctl
                    tBox.SelectionStart = 0
                    ' The selection starts at 0 and is as long as the trimmed text. Trailing
                    ' spaces are therefore left outside the selection.
                    tBox.SelectionLength = Len(Trim(tBox.Text))
            End Select
        Next Ctl

    End Sub
    Public Sub SelectAllText()
        Dim tBox As System.Windows.Forms.TextBox

        ' Runs with no error handler, so any exception from GetActiveControl reaches the caller.
        If TypeName(GetActiveControl) = "TextBox" Then
            tBox = GetActiveControl()
            tBox.SelectionStart = 0
            tBox.SelectionLength = Len(Trim(tBox.Text))
        End If

    End Sub

    '--------------------------------------------------------
    ' Connect to the ERP/Financialsystem
    '--------------------------------------------------------

    Public Function ConnectToERPDBNew(ByRef sProviderName As String, ByRef sConnectionString As String, ByRef sConUID As String, ByRef sConPWD As String, ByRef bTest As Boolean, ByRef sErrorString As String, ByRef bUseLRS As Boolean) As System.Data.Common.DbConnection

        'Modified 29 June, 2015  for the update to vb.NET to implement ADO.NET connections

        Dim cn As System.Data.Common.DbConnection = Nothing
        Dim sErrText As String
        Dim bConnected As Boolean
        Dim sTempConStr As String
        Dim myProviderFactory As System.Data.Common.DbProviderFactory

        ' Cleared first, so an empty sErrorString after the call means no error was recorded. This
        ' also holds when the function returns Nothing because the connection string is Nothing.
        sErrorString = ""

        ' With no connection string, nothing is attempted and the function returns Nothing without
        ' raising an error.
        If Not sConnectionString Is Nothing Then

            Try
                bConnected = False
                ' The string is kept before the password is put in. Error messages below show this
                ' copy, which still holds the "=PWD" placeholder rather than the password.
                sTempConStr = sConnectionString
                If Not bTest Then
                    ' Every "=PWD" from position 1 onward is replaced, matched without regard to
                    ' case, by "=" followed by the trimmed password. sConnectionString is ByRef,
                    ' so the caller's variable ends up holding the substituted string.
                    sConnectionString = Replace(sConnectionString, "=PWD", "=" & Trim(sConPWD), 1, , CompareMethod.Text)
                Else
                    sConnectionString = Replace(sConnectionString, "=PWD", "=" & Trim(sConPWD), 1, , CompareMethod.Text)
                End If

                ' GetFactory looks the provider up by its invariant name. An unknown name throws
                ' here, before bConnected is set, so the message reports a failure while building
                ' the connection string.
                myProviderFactory = System.Data.Common.DbProviderFactories.GetFactory(sProviderName)
                cn = myProviderFactory.CreateConnection()
                cn.ConnectionString = sConnectionString

                ' Set before Open. In the Catch block, True therefore means the connection was
                ' built and Open itself failed, so the provider's message is added. False means
                ' the factory or connection string setup failed.
                bConnected = True

                cn.Open()

            Catch ex As Exception
                '25001  - Greier ikke å logge på ekstern database
                'Pålogging rapporterte følgende feil:
                '~
                '25002
                '25003  - Feil under oppbygging av påloggingsstreng
                '25004  - Pålogginsstreng
                '25005  - Endre påloggingsstreng i oppsett.

                If Not cn Is Nothing Then cn = Nothing

                ' Inside a Catch, Err.Description holds the caught exception's message. With
                ' bUseLRS, the text comes from LRSCommon entries 25001–25005; otherwise the
                ' Norwegian fallback text is built directly.
                If bUseLRS Then
                    sErrText = LRSCommon(25001)
                    If bConnected Then
                        sErrText = sErrText & vbCrLf & LRSCommon(25002) & vbCrLf & Err.Description
                    Else
                        sErrText = sErrText & vbCrLf & LRSCommon(25003)
                    End If
                    ' In test mode, the message is only handed back through sErrorString and the
                    ' function returns Nothing. Otherwise it is raised as error 19502 to the
                    ' caller.
                    If bTest Then
                        sErrorString = sErrText
                    Else
                        sErrText = sErrText & vbCrLf & LRSCommon(25004) & sTempConStr & vbCrLf & LRSCommon(25005)
                        Err.Raise(19502, , sErrText)
                    End If
                Else
                    sErrText = "25001  - Greier ikke å logge på ekstern database"
                    If bConnected Then
                        sErrText = sErrText & vbCrLf & "Pålogging rapporterte følgende feil:" & vbCrLf & Err.Description
                    Else
                        sErrText = sErrText & vbCrLf & vbCrLf & "Feil under oppbygging av påloggingsstreng"
                    End If
                    If bTest Then
                        sErrorString = sErrText
                    Else
                        sErrText = sErrText & vbCrLf & vbCrLf & "Påloggingsstreng " & vbCrLf & sTempConStr & vbCrLf & vbCrLf & "Endre påloggingsstreng i oppsett."
                        Err.Raise(19502, , sErrText)
                    End If
                End If
            End Try

        End If

        ' Returns the opened connection, or Nothing after a handled test-mode failure or a Nothing
        ' connection string.
        ConnectToERPDBNew = cn

    End Function

    Public Function pwCrypt(ByRef pw As String) As String
        Dim Count As Short
        Dim ch As Integer
        Dim newpw As String = ""

        ' Count is a Short, so a string longer than 32767 characters overflows the loop counter.
        For Count = 1 To Len(pw)
            ch = Asc(Mid$(pw, Count, 1))

            ' Character codes are shifted down by band: below 81 by 10, 81–90 by 8, 91–100 by 5,
            ' 101–120 by 3, and 121 and up are kept. For example, "A" (65) becomes code 55 and "a"
            ' (97) becomes code 92. A code below 10 gives Chr a negative argument, which raises an
            ' error to the caller.
            If ch < 81 Then
                newpw = newpw & Chr(Asc(Mid$(pw, Count, 1)) - 10)
            ElseIf ch < 91 Then
                newpw = newpw & Chr(Asc(Mid$(pw, Count, 1)) - 8)
            ElseIf ch < 101 Then
                newpw = newpw & Chr(Asc(Mid$(pw, Count, 1)) - 5)
            ElseIf ch < 121 Then
                newpw = newpw & Chr(Asc(Mid$(pw, Count, 1)) - 3)
            Else
                newpw = newpw & Chr(Asc(Mid$(pw, Count, 1)))
            End If
        Next

        pwCrypt = newpw

    End Function

End Module
