' Sets up the manual matching form: it builds the matched-items grid, restores saved setup values,
' and works out which grid columns are locked for data entry. It then sizes the form to the
' primary screen and builds the right-click menu of gridERP. The form's size and positions are
' held in twips and converted to pixels only when they are applied to controls. The loader
' branches on sSpecial, so SetSpecial must run before frmMATCH_ManualLoader for the "RALNEBEX",
' "DEMO" and "SG FINANS" cases to take effect. When client groups are found, the loader also adds
' filter items for them to the view menu and records how many it added.
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form


    '20.01.2017 - Ok.

Public Sub frmMATCH_ManualLoader()
        ' Steps run in a fixed order: grid creation, saved setup, column locks, form size, layout
        ' of child controls, sizing routines, and then menus; bLoaded stays False until the sizing
        ' routines have run.
        Dim sColumnsToEnter As String
        Dim i As Short
        Dim bSetColumnsToNotEnterData, bSwapError, bSwapFound As Boolean
        Dim aManualColumns() As String
        Dim sManualItems() As String
        Dim mnuViewMenu As New ToolStripMenuItem
        Dim aTopMenu() As String
        Dim bFilterClientGroupOnRightClick As Boolean
        ' The grid is created in code and placed inside frame_Matched; BeginInit and EndInit
        ' bracket the style and size assignments so the grid takes them as one batch.
        gridMatched = New MyDataGridView
        CType(gridMatched, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frame_Matched.Controls.Add(gridMatched)

        gridMatched.BorderStyle = BorderStyle.None
        gridMatched.ColumnHeadersDefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleLeft, .BackColor = System.Drawing.SystemColors.Control, .Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte)), .ForeColor = System.Drawing.SystemColors.WindowText, .SelectionBackColor = System.Drawing.SystemColors.Highlight, .SelectionForeColor = System.Drawing.SystemColors.HighlightText, .WrapMode = DataGridViewTriState.[True]}
        gridMatched.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        gridMatched.DefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleLeft, .BackColor = System.Drawing.SystemColors.Window, .Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte)), .ForeColor = System.Drawing.SystemColors.WindowText, .SelectionBackColor = System.Drawing.SystemColors.Highlight, .SelectionForeColor = System.Drawing.SystemColors.HighlightText, .WrapMode = DataGridViewTriState.[False]}
        gridMatched.Location = New System.Drawing.Point(btnWhoLocked, 3)
        gridMatched.Name = "gridMatched"
        gridMatched.RowHeadersDefaultCellStyle = New DataGridViewCellStyle With {.Alignment = DataGridViewContentAlignment.MiddleLeft, .BackColor = System.Drawing.SystemColors.Control, .Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte)), .ForeColor = System.Drawing.SystemColors.WindowText, .SelectionBackColor = System.Drawing.SystemColors.Highlight, .SelectionForeColor = System.Drawing.SystemColors.HighlightText, .WrapMode = DataGridViewTriState.[True]}
        gridMatched.Size = New System.Drawing.Size(284, 104)
        gridMatched.TabIndex = 59
        CType(gridMatched, System.ComponentModel.ISupportInitialize).EndInit()
        PictureeMail.Visible = False
        ' XNET 13.01.2012
        bLastPaymentReachedAndMatched = False
        bActivePaymentIsMatched = False
        bLoaded = False

        '14.10.2016 - NETTO - to make sure to reset variable first time you enter;
        bEvdarelAddRTVPostCalledWithRightClick = False

        ' XNET 30.01.2013
        ' Restore defaults from xml-file
        bb_utils.RestoreManualSetup(bJumpToNextFromSetup, sMatchedColumns, sColumnsToEnter, bOmitPaymentsActivated, bDeductMatched, bUseOriginalAmount, "", False, True, False, "", "", "", False, False, True, True, False, False, sHistoryDays)
        If sSpecial = "RALNEBEX" Then
            mnuPrintSpecial.Text = "Rapport finske betalinger"
            mnuPrintSpecial.Visible = True
        End If
        ' The import button is made visible only when the restore reports no error and at least
        ' one swap file was found; bSwapFilesExists records the same result.
        aSwapFilesArray = bb_utils.RestoreSwapFiles("1", bSwapError, bSwapFound)
        If Not bSwapError And bSwapFound Then
            bSwapFilesExists = True
            cmdImportFile.Visible = True
        Else
            bSwapFilesExists = False
        End If
        ' Check out grid for which columns to enter data;
        ' ===============================================
        bSetColumnsToNotEnterData = True
        ' The counters start at zero and the first and last editable columns start at -1, so they
        ' stay -1 when no flag character marks an editable column.
        iNumberOfColumnsToLockForEntering = 0
        iFirstEditableColumn = -1 ' first column ajn manuell which is enterable, assume that first column is NOT enterable
        iLastEditableColumn = -1 ' last column ajn manuell which is enterable, assume that last column is NOT enterable

        ' Each character of sColumnsToEnter is a flag for one column: "0" locks it, and any other
        ' character counts as editable. For "0110", the locked list becomes {2, 5}, the count is
        ' 2, the first editable column is 2 and the last is 3. The locked list stores i + 1, but
        ' the editable bounds store i, so the two are one apart.
        For i = 1 To Len(sColumnsToEnter)
            If Mid(sColumnsToEnter, i, 1) = "0" Then
                If bSetColumnsToNotEnterData Then
                    'XNET 18.05.2011 - First time, dimension exactly
                    ReDim Preserve aColumnsToNotEnterData(0)
                    aColumnsToNotEnterData(0) = i + 1
                    bSetColumnsToNotEnterData = False
                Else
                    ReDim Preserve aColumnsToNotEnterData(UBound(aColumnsToNotEnterData) + 1)
                    aColumnsToNotEnterData(UBound(aColumnsToNotEnterData)) = i + 1
                End If
                iNumberOfColumnsToLockForEntering = iNumberOfColumnsToLockForEntering + 1
            Else
                If iFirstEditableColumn = -1 Then
                    iFirstEditableColumn = i
                End If
                iLastEditableColumn = i
            End If
        Next i
        '09.05.2012 - added next 3 lines
        If bUseOriginalAmount Then
            mnuChangeReceivedAmount.Enabled = True
        End If

        '13.01.2012 - Er denne her rett??
        Mode = 1 '1 = Matchedview, 2 = Historyview, 3 = MidDialog
        lRealInvoiceCounter = 1 ' XNET 15.04.2011 - Dragndrop
        lTop = 0
        lLeft = 0
        ' The form fills the primary screen from its top left corner. Its height is 500 twips less
        ' than the screen, and the values are kept in twips and converted back to pixels.
        lHeight = VB6.PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - 500
        lWidth = VB6.PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width)
        Me.Top = VB6.TwipsToPixelsY(lTop)
        Me.Left = VB6.TwipsToPixelsX(lLeft)
        Me.Height = VB6.TwipsToPixelsY(lHeight)
        Me.Width = VB6.TwipsToPixelsX(lWidth)

        ' 16.06.2011
        Call FormvbStyle(Me, "", 1, 110)
        Call FormLRSCaptions(Me)

        ' Defaults for seek parameters
        lSeek_Top = lIncoming_Top
        ' The seek area sits to the right of the incoming area with a 50 twip gap, and its width
        ' leaves 100 twips in all. Its height takes 2100 twips (550 + 1550) off the form height;
        ' lIncoming_Top and lIncoming_Width must already hold the incoming area's values.
        lSeek_Left = lIncoming_Width + 50
        lSeek_Height = VB6.PixelsToTwipsY(Me.Height) - 550 - 1550
        lSeek_Width = VB6.PixelsToTwipsX(Me.Width) - lIncoming_Width - 100

        ' The bottom strip is laid out from the form's edges: lblLine1 sits 1300 twips above the
        ' bottom, and the error label, progress bar and progress label share one row 1150 twips
        ' above the bottom.
        lblLine1.Left = VB6.TwipsToPixelsX(150)
        lblLine1.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - 150) - lblLine1.Left
        lblLine1.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Height) - 1300)
        lblError.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Height) - 1150)
        lblError.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + 150)
        lblError.Width = VB6.TwipsToPixelsX(7000)
        lblError.ForeColor = System.Drawing.ColorTranslator.FromOle(1415678)
        ' XNET 15.04.2011 - BUGFIX (only reported missing changes)
        lblError.BackColor = System.Drawing.Color.White
        lblSeek.ForeColor = System.Drawing.ColorTranslator.FromOle(1415678)
        lblSeek.BackColor = System.Drawing.Color.White
        ProgressBar1.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Height) - 1150)
        ' The progress bar starts 50 twips after the 7000 twip error label. At 15 twips per pixel
        ' and a form width of 15360 twips, it starts at 0 + 200 + 7000 = 7200 twips and is 15360 -
        ' 7200 - 2000 = 6160 twips wide, because Me.Left is 0 here.
        ProgressBar1.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + 150 + 50 + VB6.PixelsToTwipsX(lblError.Width))
        ProgressBar1.Width = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - VB6.PixelsToTwipsX(ProgressBar1.Left) - 2000)

        ProgressBar1.ForeColor = System.Drawing.Color.LightGray
        lblProgress.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Height) - 1150)
        ' The progress label starts 1500 twips from the form's right edge, inside the 2000 twips
        ' the progress bar leaves free.
        lblProgress.Left = VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Width) - 1500)
        lblProgress.ForeColor = System.Drawing.Color.Gray

        ' XNET 16.01.2013
        bFilterDefaultValue = True 'The default value switches between True and False
        bFilterInUse = False 'The default value switches between True and False

        ' XNET 20.03.2013
        lblHeadKID.Top = VB6.TwipsToPixelsY(4325)
        lblKID.Top = VB6.TwipsToPixelsY(4325)

        ' These sizing routines run while bLoaded is still False and after the form size and the
        ' seek defaults above have been set.
        SizeIncoming(True)
        SizeMatched(True)
        SizeSeekResult(True)
        SizeNote()
        If sSpecial = "DEMO" Then
            cmdDemo.Visible = True
            ' Unlike the controls above, the demo button is placed in pixels straight from the
            ' screen bounds: 180 pixels above the bottom edge and 100 pixels from the right edge.
            cmdDemo.Top = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - 180
            cmdDemo.Left = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - 100
            cmdDemo.BackColor = System.Drawing.Color.Orange ' Make it look like a smallbutton
        Else
            cmdDemo.Visible = False
        End If

        bLoaded = True


        'XNET 26.04.2014
        Dim bShowMenuText As Boolean = False ' Dont always show
        ' bShowMenuText starts False, and the block of manual menu items below is added only while
        ' it is still False after this call.
        sManualItems = bb_utils.RetrieveManualMenuItem(oBabelFiles.VB_Profile.Company_ID, bShowMenuText)
        aManualColumns = sManualItems
        mnuMatchItemgridERP.Text = LRS(51001)
        mnuPartPaymentgridERP.Text = LRS(51002)
        mnuOnAccountgridERP.Text = LRS(51004)
        mnuOnAccountVendorgridERP.Text = LRS(51009)
        mnuRestbelopgridERP.Text = LRS(51005)
        mnuAddRTVPost.Text = LRS(51003)
        mnuDiscountAmountgridERP.Text = LRS(51006)
        mnuQuaneRiaExCollectioInterestgridERP.Text = LRS(51007)
        ' Outside "SG FINANS", both items are hidden and disabled; for "SG FINANS", only the
        ' interest item stays, because the AndVAT item is hidden in both branches.
        If sSpecial <> "SG FINANS" Then
            mnuQuaneRiaExCollectioInterestgridERP.Visible = False
            mnuQuaneRiaExCollectioInterestgridERP.Enabled = False
            mnuQuaneRiaExCollectioInterestAndVATgridERP.Visible = False
            mnuQuaneRiaExCollectioInterestAndVATgridERP.Enabled = False
        Else
            mnuQuaneRiaExCollectioInterestAndVATgridERP.Visible = False
            mnuQuaneRiaExCollectioInterestAndVATgridERP.Enabled = False
        End If

        '20.01.2017
        mnuSpecialgridERP1.Text = "SpecialgridERP1"
        mnuSpecialgridERP1.Visible = False
        mnuSpecialgridERP2.Text = "SpecialgridERP2"
        mnuSpecialgridERP2.Visible = False

        mnuSpecialgridERP3.Text = "SpecialgridERP1"
        mnuSpecialgridERP3.Visible = False
        mnuSpecialgridERP4.Text = "SpecialgridERP2"
        mnuSpecialgridERP4.Visible = False

        mnuSpecialgridERP5.Text = "SpecialgridERP1"
        mnuSpecialgridERP5.Visible = False
        mnuSpecialgridERP6.Text = "SpecialgridERP2"
        mnuSpecialgridERP6.Visible = False

        mnuSpecialgridERP7.Text = "SpecialgridERP1"
        mnuSpecialgridERP7.Visible = False
        mnuSpecialgridERP8.Text = "SpecialgridERP2"
        mnuSpecialgridERP8.Visible = False

        mnuSpecialgridERP9.Text = "SpecialgridERP1"
        mnuSpecialgridERP9.Visible = False
        mnuSpecialgridERP10.Text = "SpecialgridERP2"
        mnuSpecialgridERP10.Visible = False

        ' A new strip replaces any menu gridERP had, so the order of the Add calls below is the
        ' order shown to the user; adding an existing item to this strip takes it away from its
        ' previous owner.
        Dim smnu As New ContextMenuStrip
        gridERP.ContextMenuStrip = smnu
        '07.12.2017 - Add menuvariables
        gridERP.ContextMenuStrip.Items.Clear()
        gridERP.ContextMenuStrip.Items.Add(mnuMatchItemgridERP)
        gridERP.ContextMenuStrip.Items.Add(mnuPartPaymentgridERP)
        gridERP.ContextMenuStrip.Items.Add(mnuOnAccountgridERP)
        gridERP.ContextMenuStrip.Items.Add(mnuOnAccountVendorgridERP)
        gridERP.ContextMenuStrip.Items.Add(mnuRestbelopgridERP)
        If Not bShowMenuText Then
            gridERP.ContextMenuStrip.Items.Add(New System.Windows.Forms.ToolStripSeparator)
            ' Only the first ten entries of aManualColumns map to the fixed items mnuManualItem1
            ' to mnuManualItem10; the Select has no Case Else, so any further entries are ignored.
            For i = 0 To aManualColumns.GetUpperBound(0)
                Select Case i
                    Case 0
                        mnuManualItem1.Text = aManualColumns(i)
                        gridERP.ContextMenuStrip.Items.Add(mnuManualItem1)
                    Case 1
                        mnuManualItem2.Text = aManualColumns(i)
                        gridERP.ContextMenuStrip.Items.Add(mnuManualItem2)
                    Case 2
                        mnuManualItem3.Text = aManualColumns(i)
                        gridERP.ContextMenuStrip.Items.Add(mnuManualItem3)
                    Case 3
                        mnuManualItem4.Text = aManualColumns(i)
                        gridERP.ContextMenuStrip.Items.Add(mnuManualItem4)
                    Case 4
                        mnuManualItem5.Text = aManualColumns(i)
                        gridERP.ContextMenuStrip.Items.Add(mnuManualItem5)
                    Case 5
                        mnuManualItem6.Text = aManualColumns(i)
                        gridERP.ContextMenuStrip.Items.Add(mnuManualItem6)
                    Case 6
                        mnuManualItem7.Text = aManualColumns(i)
                        gridERP.ContextMenuStrip.Items.Add(mnuManualItem7)
                    Case 7
                        mnuManualItem8.Text = aManualColumns(i)
                        gridERP.ContextMenuStrip.Items.Add(mnuManualItem8)
                    Case 8
                        mnuManualItem9.Text = aManualColumns(i)
                        gridERP.ContextMenuStrip.Items.Add(mnuManualItem9)
                    Case 9
                        mnuManualItem10.Text = aManualColumns(i)
                        gridERP.ContextMenuStrip.Items.Add(mnuManualItem10)
                End Select
            Next i
        End If
        ' The fixed items follow the manual block after a separator, in this order, whether or not
        ' the manual block was added.
        gridERP.ContextMenuStrip.Items.Add(New System.Windows.Forms.ToolStripSeparator)
        gridERP.ContextMenuStrip.Items.Add(mnuAddRTVPost)
        gridERP.ContextMenuStrip.Items.Add(mnuDiscountAmountgridERP)
        gridERP.ContextMenuStrip.Items.Add(mnuQuaneRiaExCollectioInterestgridERP)
        gridERP.ContextMenuStrip.Items.Add(mnuQuaneRiaExCollectioInterestAndVATgridERP)
        gridERP.ContextMenuStrip.Items.Add(mnuSpecialgridERP1)
        gridERP.ContextMenuStrip.Items.Add(mnuSpecialgridERP2)
        gridERP.ContextMenuStrip.Items.Add(mnuSpecialgridERP3)
        gridERP.ContextMenuStrip.Items.Add(mnuSpecialgridERP4)
        gridERP.ContextMenuStrip.Items.Add(mnuSpecialgridERP5)
        gridERP.ContextMenuStrip.Items.Add(mnuSpecialgridERP6)
        gridERP.ContextMenuStrip.Items.Add(mnuSpecialgridERP7)
        gridERP.ContextMenuStrip.Items.Add(mnuSpecialgridERP8)
        gridERP.ContextMenuStrip.Items.Add(mnuSpecialgridERP9)
        gridERP.ContextMenuStrip.Items.Add(mnuSpecialgridERP10)

        ' aTopMenu holds the client group names, one menu item each; the filter items below are
        ' added only when the call sets bFilterClientGroupOnRightClick.
        aTopMenu = bb_utils.FindClientGroupName(bFilterClientGroupOnRightClick)

        If bFilterClientGroupOnRightClick Then ' Then we add new filter option to the Matched "Filter" menu
            '- 21.11.2018
            mnuViewMenu = MainMenu1.Items("ViewMenu")
            Dim mnuSeparator As New ToolStripSeparator
            Dim mnuResetFilterOption As New ToolStripMenuItem

            'Avmerk til filtrering på klientgrupper
            mnuViewMenu.DropDownItems.Add(mnuSeparator)
            ' This header item gets no click handler, so it serves only as a label above the reset
            ' item and the group list.
            mnuResetFilterOption.Text = "--- " & LRS(50522) & " ---"
            mnuViewMenu.DropDownItems.Add(mnuResetFilterOption)
            ' The same variable is reused for each new item; every New creates a separate item,
            ' and the earlier ones stay in the menu.
            mnuResetFilterOption = New ToolStripMenuItem
            mnuResetFilterOption.Text = LRS(62070) 'Avmerk all sortering
            mnuResetFilterOption.Visible = True
            mnuResetFilterOption.Name = "mnuFilterReset"
            mnuViewMenu.DropDownItems.Add(mnuResetFilterOption)
            AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterReset_Click

            ' Group index i is tied to a fixed handler, from mnuFilterClientGroup1_Click for index
            ' 0 to mnuFilterClientGroup15_Click for index 14. From the sixteenth group on, a
            ' message box appears for each extra group, and the item is still added, with no name
            ' or click handler.
            For i = 0 To aTopMenu.Length - 1
                mnuResetFilterOption = New ToolStripMenuItem
                mnuResetFilterOption.Text = aTopMenu(i)
                mnuResetFilterOption.Visible = True

                Select Case i
                    Case 0
                        mnuResetFilterOption.Name = "mnuFilterClientGroup1"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup1_Click
                    Case 1
                        mnuResetFilterOption.Name = "mnuFilterClientGroup2"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup2_Click
                    Case 2
                        mnuResetFilterOption.Name = "mnuFilterClientGroup3"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup3_Click
                    Case 3
                        mnuResetFilterOption.Name = "mnuFilterClientGroup4"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup4_Click
                    Case 4
                        mnuResetFilterOption.Name = "mnuFilterClientGroup5"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup5_Click
                    Case 5
                        mnuResetFilterOption.Name = "mnuFilterClientGroup6"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup6_Click
                    Case 6
                        mnuResetFilterOption.Name = "mnuFilterClientGroup7"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup7_Click
                    Case 7
                        mnuResetFilterOption.Name = "mnuFilterClientGroup8"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup8_Click
                    Case 8
                        mnuResetFilterOption.Name = "mnuFilterClientGroup9"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup9_Click
                    Case 9
                        mnuResetFilterOption.Name = "mnuFilterClientGroup10"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup10_Click
                    Case 10
                        mnuResetFilterOption.Name = "mnuFilterClientGroup11"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup11_Click
                    Case 11
                        mnuResetFilterOption.Name = "mnuFilterClientGroup12"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup12_Click
                    Case 12
                        mnuResetFilterOption.Name = "mnuFilterClientGroup13"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup13_Click
                    Case 13
                        mnuResetFilterOption.Name = "mnuFilterClientGroup14"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup14_Click
                    Case 14
                        mnuResetFilterOption.Name = "mnuFilterClientGroup15"
                        AddHandler mnuResetFilterOption.Click, AddressOf mnuFilterClientGroup15_Click
                    Case Else
                        MsgBox(LRS(50523), MsgBoxStyle.Critical, UCase(LRS(50522))) 'Det er mulig å legge til maksimum 15 forskjellige klientgrupper.
                End Select

                mnuViewMenu.DropDownItems.Add(mnuResetFilterOption)
            Next

            ' After the For loop, i equals aTopMenu.Length: three groups leave i = 3, and an empty
            ' list leaves 0. The count therefore includes any groups past the fifteenth.
            iNoOfClientGroupFilter = i
        Else
            iNoOfClientGroupFilter = 0
        End If
    End Sub
    ' XNET - 22.05.2013
    Public Function setManMatchFromERP(ByRef b As Boolean) As Boolean
        ' Only stores the flag; the function's return value is never assigned, so callers always
        ' get False.
        bManMatchFromERP = b
    End Function
    ''' <summary>
    ''' The loader tests sSpecial for "RALNEBEX", "DEMO" and "SG FINANS", so this must be called
    ''' before frmMATCH_ManualLoader for those settings to take effect.
    ''' </summary>
    Public Function SetSpecial(ByRef s As String) As Boolean
        ' Always returns True; the value is stored as given, with no check against the special
        ' names the loader tests.
        sSpecial = s
        SetSpecial = True
    End Function
End Class
