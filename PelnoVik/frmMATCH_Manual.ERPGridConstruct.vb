' Rebuilds the ERP grid on the manual match form from the fields of the current oERPDal reader. It
' clears the grid, adds a fixed check box column and a hidden colour image column, then adds one
' column per reader field, choosing header, width, format and visibility by the field's name. For
' each recognised field it stores the new column's grid index in an lCol_ member, so other form
' code can address cells by meaning instead of position. It then shows or hides the filter with
' FilterVisible, and places chkERPAll over the grid's top-left corner, resetting it without firing
' its event. Any error is shown in a Yes/No box, and Yes ends the program.
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Class frmMATCH_Manual
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Needs oERPDal to expose the field names of the result to be shown. Because rows and columns
	''' are cleared first, any data must be loaded into the grid after this call.
	''' </summary>
	Private Sub sprERP_Construct()
		' sets up the design of the ERP-spread
		Dim myCol As Windows.Forms.DataGridViewTextBoxColumn
		Dim sStr As String
		Dim myCheckBoxColumn As Windows.Forms.DataGridViewCheckBoxColumn
		Dim myGridImageColumn As Windows.Forms.DataGridViewImageColumn

		Try

			With Me.gridERP

				' Together with EditMode set to EditProgrammatically, no cell can be edited by the
				' user, so check box values change only through code.
				.ReadOnly = True
				'Clean up first
				.Rows.Clear()
				' Clearing the columns resets indexes on every rebuild, so the check box column is
				' always index 0 and the image column always index 1.
				.Columns.Clear()
				.ScrollBars = Windows.Forms.ScrollBars.Both
				.SelectionMode = DataGridViewSelectionMode.FullRowSelect
				.AllowUserToAddRows = False 'Otherwise an empty row will be shown at the bottom
				.RowHeadersVisible = False 'Otherwise an empty column will be shown as the first column
				.BorderStyle = BorderStyle.None

				.BackgroundColor = System.Drawing.Color.White
				.RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue
				.RowsDefaultCellStyle.SelectionForeColor = Color.Black

				.RowTemplate.Height = 18 'Set row heigth
				.CellBorderStyle = DataGridViewCellBorderStyle.None 'No borders

				.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
				.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

				.AllowUserToAddRows = False

				.AllowUserToResizeColumns = False

				.EditMode = DataGridViewEditMode.EditProgrammatically

				' Headers are hidden, so HeaderText values are not drawn even though most columns
				' set one.
				.ColumnHeadersVisible = False
				' Set number of columns. One wite for Selection, Color column, one column for each selected
				' column in spreadERPHeader-settings
				.MultiSelect = True
				' 0.2 Selectioncolumn
				myCheckBoxColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn
				' Column 0 holds the row selection; TrueValue and FalseValue make its cell values
				' Boolean True or False.
				With myCheckBoxColumn
					.HeaderText = ""

					.FlatStyle = Windows.Forms.FlatStyle.Standard
					.CellTemplate = New Windows.Forms.DataGridViewCheckBoxCell()
					.CellTemplate.Style.BackColor = Color.Beige
					.TrueValue = True
					.FalseValue = False
				End With
				.Columns.Add(myCheckBoxColumn)

				' 0.2  one for BBRet_COLOR, hidden per default
				myGridImageColumn = New Windows.Forms.DataGridViewImageColumn
				' Column 1 shows the row colour image. NullValue Nothing makes empty cells draw
				' nothing instead of the DataGridView's default missing-image icon.
				With myGridImageColumn
					.HeaderText = " "
					.Width = WidthFromSpreadToGrid(2)
					.Resizable = DataGridViewTriState.NotSet
					.Visible = False
					'Default value
					.DefaultCellStyle.NullValue = Nothing
					.DisplayIndex = 1
				End With
				.Columns.Add(myGridImageColumn)

				' Fixed at 1 to match the image column just added.
				lCol_Color = 1

				'Init all columnnumbers
				lCol_Amount = 0
				lCol_ExternalClientNo = 0
				lCol_CustomerNo = 0
				lCol_InvoiceNo = 0
				lCol_Currency = 0
				lCol_DueDate = 0
				lCol_MatchID = 0
				lCol_aKontoID = 0
				lCol_ARName = 0
				lCol_MyField = 0
				lCol_VendorNo = 0
				lCol_Filter = 0
				lCol_DiscountAmount = 0
				lCol_MyField2 = 0
				lCol_MyField3 = 0
				lCol_Dim1 = 0
				lCol_Dim2 = 0
				lCol_Dim3 = 0
				lCol_Dim4 = 0
				lCol_Dim5 = 0
				lCol_Dim6 = 0
				lCol_Dim7 = 0
				lCol_Dim8 = 0
				lCol_Dim9 = 0
				lCol_Dim10 = 0

				' Field names are upper-cased so matching ignores case, and names EmptyString
				' treats as empty add no column.
				For i As Short = 0 To oERPDal.Reader_FieldCount
					sStr = UCase(oERPDal.Reader_GetFieldName(CInt(i)))

					If Not EmptyString(sStr) Then
						Select Case sStr
							' Colour fields add no column of their own; any one of them only makes
							' the image column at index 1 visible.
							Case "BBRET_RED", "BBRET_GREEN", "BBRET_YELLOW", "BBRET_BLUE"
								' New way, to make it possible to understand the colors
								.Columns(lCol_Color).Visible = True
								'Render red, green, yellow etc. - Will be hidden in bbMATCH
							Case "BBRET_CLIENTNO"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_ClientNoLabel
								myCol.Width = WidthFromSpreadToGrid(6)
								' DisplayIndex is set to the column count before Add, which equals
								' the index the column will get, so display order follows reader
								' order. Example: with the two fixed columns present, ColumnCount
								' is 2, so the client number column gets DisplayIndex 2 and
								' lCol_ExternalClientNo becomes 2 after Add.
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_ExternalClientNo = gridERP.ColumnCount - 1

							Case "BBRET_CUSTOMERNO"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_CustomerNoLabel
								myCol.Width = WidthFromSpreadToGrid(7)
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_CustomerNo = gridERP.ColumnCount - 1

							Case "BBRET_INVOICENO"

								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_InvoiceNoLabel
								myCol.Width = WidthFromSpreadToGrid(7)
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_InvoiceNo = gridERP.ColumnCount - 1

							Case "BBRET_AMOUNT"

								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = LRS(60086)
								myCol.Width = WidthFromSpreadToGrid(BtnDeleteLine)
								myCol.MinimumWidth = WidthFromSpreadToGrid(8)
								myCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
								myCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
								myCol.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
								' With ValueType Double the pattern applies to numeric values,
								' e.g. 1234.5 is shown as 1,234.50, with group and decimal signs
								' taken from the current culture.
								myCol.DefaultCellStyle.Format = "##,##0.00"
								myCol.ValueType = GetType(Double)
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Amount = gridERP.ColumnCount - 1

							Case "BBRET_VENDORNO"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_VendroNoLabel
								myCol.Width = WidthFromSpreadToGrid(7)
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_VendorNo = gridERP.ColumnCount - 1

							Case "BBRET_CURRENCY"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_CurrencyLabel
								myCol.Width = WidthFromSpreadToGrid(5)
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Currency = gridERP.ColumnCount - 1

							' Both names fill the same role; if both appear, lCol_DueDate ends up
							' pointing at whichever came later in the reader.
							Case "BBRET_DUEDATE", "FORFALLSDATO"

								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = LRS(60211)
								myCol.Width = WidthFromSpreadToGrid(BtnDeleteLine)
								myCol.ValueType = GetType(Date)
								' "d" is the current culture's short date pattern, applied because
								' ValueType is Date.
								myCol.DefaultCellStyle.Format = "d"
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_DueDate = gridERP.ColumnCount - 1

								'Use FORFALLSDATO for some special spreadsheets
							Case "BBRET_NAME"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_NameLabel
								myCol.Width = WidthFromSpreadToGrid(8)
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_ARName = gridERP.ColumnCount - 1

							Case "BBRET_DISCOUNT"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_DiscountLabel
								myCol.Width = WidthFromSpreadToGrid(BtnDeleteLine)
								myCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_DiscountAmount = gridERP.ColumnCount - 1

							Case "BBRET_MATCHID"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								' Hidden columns such as MatchID, aKontoID and Filter still get a
								' stored index, so code can read their values while the user never
								' sees them.
								myCol.Visible = False
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_MatchID = gridERP.ColumnCount - 1

							Case "BBRET_AKONTOID"

								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.Visible = False
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_aKontoID = gridERP.ColumnCount - 1

							Case "BBRET_MYFIELD"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_MyFieldLabel
								' The MyField columns get a header label but stay hidden; only
								' their stored index makes them reachable.
								myCol.Visible = False
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_MyField = gridERP.ColumnCount - 1

							Case "BBRET_MYFIELD2"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_MyField2Label
								myCol.Visible = False
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_MyField2 = gridERP.ColumnCount - 1

							Case "BBRET_MYFIELD3"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_MyField3Label
								myCol.Visible = False
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_MyField3 = gridERP.ColumnCount - 1

							Case "BBRET_DIM1"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_Dim1Label
								' The ten Dim columns are shown with the default width and no
								' special format.
								myCol.Visible = True
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Dim1 = gridERP.ColumnCount - 1

							Case "BBRET_DIM2"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_Dim2Label
								myCol.Visible = True
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Dim2 = gridERP.ColumnCount - 1

							Case "BBRET_DIM3"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_Dim3Label
								myCol.Visible = True
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Dim3 = gridERP.ColumnCount - 1

							Case "BBRET_DIM4"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_Dim4Label
								myCol.Visible = True
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Dim4 = gridERP.ColumnCount - 1

							Case "BBRET_DIM5"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_Dim5Label
								myCol.Visible = True
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Dim5 = gridERP.ColumnCount - 1

							Case "BBRET_DIM6"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_Dim6Label
								myCol.Visible = True
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Dim6 = gridERP.ColumnCount - 1

							Case "BBRET_DIM7"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_Dim7Label
								myCol.Visible = True
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Dim7 = gridERP.ColumnCount - 1

							Case "BBRET_DIM8"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_Dim8Label
								myCol.Visible = True
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Dim8 = gridERP.ColumnCount - 1

							Case "BBRET_DIM9"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_Dim9Label
								myCol.Visible = True
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Dim9 = gridERP.ColumnCount - 1

							Case "BBRET_DIM10"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = sBBRET_Dim10Label
								myCol.Visible = True
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Dim10 = gridERP.ColumnCount - 1

							Case "BBRET_FILTER"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.Visible = False
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Filter = gridERP.ColumnCount - 1

							Case "RESTBELØP"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								' The header depends on sSpecial; any other value falls back to
								' the field name as the reader returns it, not the upper-cased
								' form.
								If sSpecial = "BELSATRA" Then
									myCol.HeaderText = "Avdrag"
								ElseIf sSpecial = "GARDAVEX_AF" Then
									myCol.HeaderText = "Purrebeløp"
								ElseIf sSpecial = "GARDAVEX" Then
									myCol.HeaderText = "Saldo"
								ElseIf sSpecial = "SERGELNORGE" Then
									myCol.HeaderText = "Saldo"
								Else
									myCol.HeaderText = oERPDal.Reader_GetFieldName(CInt(i))
								End If

								myCol.Width = WidthFromSpreadToGrid(BtnDeleteLine)
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

								lCol_Restbelop = gridERP.ColumnCount - 1

							Case "RABATTBELØP"
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								' This column is added with no stored index and no numeric format,
								' so its values are shown as they come.
								myCol.HeaderText = oERPDal.Reader_GetFieldName(CInt(i))
								myCol.Width = WidthFromSpreadToGrid(BtnDeleteLine)
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

							' Numeric formatting is applied as for BBRET_AMOUNT, but no lCol_
							' index is stored, so these columns are found only by position.
							Case "SALDO", "BELØP" 'Saldo and BELOP must be set due to the data they will contain
								myCol = New Windows.Forms.DataGridViewTextBoxColumn
								myCol.HeaderText = oERPDal.Reader_GetFieldName(CInt(i))
								myCol.Width = WidthFromSpreadToGrid(BtnDeleteLine)
								myCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
								myCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
								myCol.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
								myCol.DefaultCellStyle.Format = "##,##0.00"
								myCol.ValueType = GetType(Double)
								myCol.DisplayIndex = Me.gridERP.ColumnCount
								.Columns.Add(myCol)

							Case Else
								' At the moment grid is set to display most columns
								' Force all (or almost all)amount-columns to end up as righthealigned, currency, with 2 decimals
								If InStr(sStr, "BELØP") > 0 Or InStr(sStr, "BELOP") > 0 Or InStr(sStr, "AMOUNT") > 0 Or UCase(sStr) = "BBRET_DISCOUNT" Then
									myCol = New Windows.Forms.DataGridViewTextBoxColumn
									myCol.HeaderText = oERPDal.Reader_GetFieldName(CInt(i))
									myCol.Width = WidthFromSpreadToGrid(BtnDeleteLine)
									myCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
									myCol.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
									myCol.HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight
									myCol.DefaultCellStyle.Format = "##,##0.00"
									myCol.ValueType = GetType(Double)
									myCol.DisplayIndex = Me.gridERP.ColumnCount
									.Columns.Add(myCol)
								Else
									myCol = New Windows.Forms.DataGridViewTextBoxColumn
									myCol.HeaderText = oERPDal.Reader_GetFieldName(CInt(i))
									' Only columns from this plain branch get a Name, equal to the
									' original field name, so they can be looked up by name.
									myCol.Name = myCol.HeaderText
									myCol.DisplayIndex = Me.gridERP.ColumnCount
									.Columns.Add(myCol)
									' For these sSpecial values the header becomes first letter
									' plus lower-case rest, e.g. KUNDENAVN becomes Kundenavn; Name
									' was set earlier, so it keeps the original spelling.
									If sSpecial = "GARNOTO_K90" Or sSpecial = "GARNOTO_K90NY" Then
										myCol.HeaderText = Microsoft.VisualBasic.Left(myCol.HeaderText, 1) & LCase(Mid(myCol.HeaderText, 2))
									End If
								End If
						End Select
						' Runs after the Select for every field. SALDO_BELØP falls into the
						' substring branch above, which always adds a column, so ColumnCount - 1
						' is that column's index.
						If sStr = "SALDO_BELØP" And sSpecial = "SERGELNORGE" Then
							lCol_ZALTEVOSaldoBelop = gridERP.ColumnCount - 1
						End If
					End If
				Next i
				' A positive lCol_Filter means a BBRET_FILTER field was found, since 0 marks
				' absence.
				If lCol_Filter > 0 Then
					' Make filter visible;
					FilterVisible(True)
				Else
					FilterVisible(False)
				End If
				'New 25.08.2015
				Me.chkERPAll.Top = Me.frameSeekResult.Top + Me.gridERP.Top + 2
				Me.chkERPAll.Left = Me.frameSeekResult.Left + Me.gridERP.Left + 3
				Me.chkERPAll.Visible = True
				' The tag is set only around the Checked change and then cleared, so code reading
				' it can tell this reset from a user click.
				Me.chkERPAll.Tag = "DoNotFireEvent"
				Me.chkERPAll.Checked = False
				Me.chkERPAll.Tag = ""

				.RowHeadersDefaultCellStyle.Font = FontChangeItalic(.Font, False)

				' This assignment replaces the font set on the line above, so the row-header font
				' ends as FontChangeBold applied to the grid font with False.
				.RowHeadersDefaultCellStyle.Font = FontChangeBold(.Font, False)

			End With

		Catch ex As Exception
			' Answering Yes runs End, which stops the whole application at once; No leaves the
			' grid as far as it was built when the error occurred.
			If MsgBox("Error in sprERP_Construct " & Err.Description, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
				End
			End If
		End Try

	End Sub
	Private Sub PrintDetailsPerDay()

	End Sub

End Class
