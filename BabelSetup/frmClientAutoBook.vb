' Lets the user edit a client's automatic booking rules ("autobooks") and their match criteria,
' and writes each add, update and delete to the database at once through a data-access object
' opened in Load. Selecting an autobook runs cmdShowAutoBooks_Click, which loads its fields and
' criteria and sets iAutoBook_ID. Selecting a criterion runs cmdShowAutoBookDetails_Click, which
' sets iAutoBookDetail_ID, and the add, update and remove handlers use these two IDs as keys. New
' keys come from form counters: iNextAutoBook_ID starts at the highest ID read at load, and
' iNextAutoBookDetail_ID at the last criterion read. The change flag only drives the prompt at
' closing.
Imports Microsoft.VisualBasic.Compatibility
Imports System.Windows.Forms

Friend Class frmClientAutoBook
    Inherits System.Windows.Forms.Form

    Private frmClientSettings As frmClientSettings
    ''' <summary>
    ''' Set by the add, update and remove handlers. Cleared by Load, by ResetAnythingChanged, and by
    ''' SaveAutoBook when it returns True. Cancel reads it to decide whether to ask before closing.
    ''' </summary>
    Private bAnythingChanged As Boolean
    Private oMyDal As valdeNia.DAL = Nothing
    ''' <summary>
    ''' Key of the autobook whose fields and criteria are on screen. cmdShowAutoBooks_Click and
    ''' cmdRemoveAutoBook_Click take it from the selected list entry's ItemData. Criterion inserts,
    ''' updates and deletes and the Dimensions dialog all use it.
    ''' </summary>
    Private iAutoBook_ID As Short
    ''' <summary>
    ''' Criterion that Update and Remove act on. It is set from the selected criterion entry, from
    ''' the criterion just added, or from the last row reloaded after a removal, and to 0 when the
    ''' autobook has no criteria.
    ''' </summary>
    Private iAutoBookDetail_ID As Short '2015.07.31 - Changed from Integer to Short 
    ''' <summary>
    ''' Highest AutoBook_ID found at load. A new autobook is inserted with this plus one, and the
    ''' counter then moves up to it. For example, IDs 2, 7 and 5 at load give 7, so the next
    ''' autobook gets 8.
    ''' </summary>
    Private iNextAutoBook_ID As Short
    ''' <summary>
    ''' Last AutoBookDetail_ID read for the current autobook. cmdAddDetail_Click raises it by one
    ''' before inserting, so the new criterion gets the next number.
    ''' </summary>
    Private iNextAutoBookDetail_ID As Short
    Private bDontBotherHandlingKeypress As Boolean
    ''' <summary>
    ''' Client whose autobooks are edited. Every SQL statement and every DatabaseUtils call in this
    ''' form is given it.
    ''' </summary>
    Private iClient_ID As Integer
    ''' <summary>
    ''' Scratch list entry; a new one is built before each Add.
    ''' </summary>
    Private listitem As New _MyListBoxItem("", 0)

    ''' <summary>
    ''' Must be called before the form loads, because Load lists the autobooks of this client.
    ''' </summary>
    Public Sub SetClient_ID(ByVal iC_Id As Integer)
        iClient_ID = iC_Id
    End Sub
    ''' <summary>
    ''' Writes nothing itself, because each button has already written its change. It only decides
    ''' whether closing may go ahead. With bAsk True and changes pending, it asks the user and
    ''' returns the answer; otherwise it returns True. A True result clears the change flag.
    ''' </summary>
    Private Function SaveAutoBook(Optional ByRef bAsk As Boolean = True) As Boolean
        Dim bReturnValue As Boolean = True

        If bAnythingChanged Then
            If bAsk Then
                ' Question plus YesNo combines the icon and button flags, and only a Yes answer
                ' counts as True.
                bReturnValue = MsgBox(LRS(60470) & " ?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes
            Else
                'Don't ask - just save it.
                bReturnValue = True
            End If
        End If
        If bReturnValue Then
            bAnythingChanged = False
        End If
        SaveAutoBook = bReturnValue

    End Function
    ''' <summary>
    ''' Inserts a new autobook from the upper fields when a name (ignoring spaces) and a to-account
    ''' are given, then adds its list entry and selects it. The selection raises
    ''' SelectedIndexChanged, which runs cmdShowAutoBooks_Click and so moves iAutoBook_ID to the new
    ''' key before any criterion is added.
    ''' </summary>
    Private Sub cmdAddEasyAutoBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddEasyAutoBook.Click
        Dim sName As String
        Dim sClient_ID As String
        Dim sSQL As String = ""

        If Len(Trim(txtAutoName.Text)) > 0 And Len(txtAutoToAccount.Text) > 0 Then
            ' The counter is raised and the list entry added only after the INSERT has stored the
            ' row.
            sSQL = "INSERT INTO Autobook (Company_ID, Client_ID, AutoBook_ID, Name, ToAccount, BookText, Type, Active, ProposeMatch, VATCode) VALUES("

            ' Company_ID is fixed at 1, as in every other statement in this form.
            sSQL = sSQL & "1, "
            sSQL = sSQL & iClient_ID.ToString & ", "
            ' For example, a counter of 7 gives AutoBook_ID 8.
            sSQL = sSQL & (iNextAutoBook_ID + 1).ToString & ", '"
            ' Single quotes are doubled so that text containing an apostrophe stays inside the SQL
            ' string literal.
            sSQL = sSQL & Replace(txtAutoName.Text, "'", "''") & "', '"
            sSQL = sSQL & Replace(txtAutoToAccount.Text, "'", "''") & "', '"
            sSQL = sSQL & Replace(txtAutoText.Text, "'", "''") & "', "
            ' Stored as combo index plus one, so index 0 to 2 becomes Type 1 to 3.
            ' cmdShowAutoBooks_Click subtracts one when it reads the value back.
            sSQL = sSQL & (cmbAutoType.SelectedIndex + 1).ToString & ", " 'Type kan være 1 - 3
            ' Any CheckState other than Unchecked, Indeterminate included, stores True.
            If chkActive.CheckState <> 0 Then
                sSQL = sSQL & "True, "
            Else
                sSQL = sSQL & "False, "
            End If
            If chkProposedMatch.CheckState <> 0 Then
                sSQL = sSQL & "True, '"
            Else
                sSQL = sSQL & "False, '"
            End If
            sSQL = sSQL & Replace(txtVATCode.Text, "'", "''") & "')"

            oMyDal.SQL = sSQL

            ' A False result from ExecuteNonQuery means the statement failed. The insert must also
            ' affect exactly one row, and anything else is thrown as an exception.
            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected = 1 Then
                Else
                    Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

            iNextAutoBook_ID = iNextAutoBook_ID + 1
            listitem = New _MyListBoxItem("", 0)

            ' The "->" prefix marks an active autobook: "Rent" shows as "->Rent" when active and "
            ' Rent" when not. Only CheckState 1 (Checked) gets the arrow.
            listitem.ItemString = IIf(chkActive.CheckState = 1, "->", " ") & txtAutoName.Text
            listitem.ItemData = iNextAutoBook_ID
            lstAutoBooks.Items.Add(listitem)

            txtAutoName.Focus()
            cmdRemoveAutoBook.Enabled = True

            ' Setting the selection runs cmdShowAutoBooks_Click through SelectedIndexChanged,
            ' which loads the new row and its key.
            lstAutoBooks.SelectedIndex = lstAutoBooks.Items.Count - 1 'Highlight the new booking

            ' Cleared after the selection has reloaded the criteria, so the new autobook starts
            ' with an empty criterion list.
            lstAutoBookDetails.Items.Clear()

            sName = ""

            lstAutoBooks.SelectedIndex = lstAutoBooks.Items.Count - 1
            bAnythingChanged = True
            cmdAddEasyAutoBook.Enabled = False

        End If

        ' These lines run even when nothing was inserted, so pressing the button enables the
        ' criterion editor either way.
        cmdShowAutoBooks.Enabled = True
        cmdAddDetail.Enabled = True
        cmbAutoSelectField.Enabled = True
        txtAutoValue.Enabled = True
        txtAutoValue.Text = ""

    End Sub
    ''' <summary>
    ''' Adds a match criterion to the autobook in iAutoBook_ID when a value and a field are chosen.
    ''' The combo index picks both the stored column name and the label shown in the list. For
    ''' example, index 5 with value 100 stores MON_InvoiceAmount and 100, and shows "Beløp = 100".
    ''' </summary>
    Private Sub cmdAddDetail_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdAddDetail.Click
        Dim sName As String
        Dim sSQL As String = ""
        Dim sCompany_ID As String

        sCompany_ID = "1"

        If Len(txtAutoValue.Text) > 0 And cmbAutoSelectField.SelectedIndex > -1 Then
            ' Raised first so the INSERT below uses the next number: a last criterion of 3 gives
            ' 4.
            iNextAutoBookDetail_ID = iNextAutoBookDetail_ID + 1
            sName = ""
            sSQL = "INSERT INTO AutoBookDetail (Company_ID, Client_ID, AutoBook_ID, AutoBookDetail_ID, SelectOnField, ValueInField) VALUES("

            sSQL = sSQL & sCompany_ID & ", "
            sSQL = sSQL & iClient_ID.ToString & ", "
            sSQL = sSQL & iAutoBook_ID.ToString & ", "
            sSQL = sSQL & iNextAutoBookDetail_ID.ToString & ", '"

            ' The cases follow the order in which Load adds items to cmbAutoSelectField. The guard
            ' above keeps the index at 0 or more and the combo holds seven entries, so one case
            ' matches.
            Select Case cmbAutoSelectField.SelectedIndex
                Case 0 'Konto
                    sSQL = sSQL & "E_Account', '"
                    sName = "Konto"
                Case 1 'Name
                    sSQL = sSQL & "E_Name', '"
                    sName = "Navn"
                Case 2 'Fritekst
                    sSQL = sSQL & "Freetext', '"
                    sName = "Fritekst"
                Case 3 'Bankref.
                    sSQL = sSQL & "REF_Bank1', '"
                    sName = "Bankref."
                Case 4 'ToAccount
                    sSQL = sSQL & "I_Account', '"
                    sName = "Mottakerkonto"
                Case 5 'Amount
                    sSQL = sSQL & "MON_InvoiceAmount', '"
                    sName = "Beløp"
                Case 6 'Currency
                    sSQL = sSQL & "MON_InvoiceCurrency', '"
                    sName = "Valuta"
            End Select

            sSQL = sSQL & Replace(txtAutoValue.Text, "'", "''") & "')"

            ' The list text uses the raw value, while the SQL received the copy with doubled
            ' quotes.
            sName = sName & " = " & txtAutoValue.Text

            oMyDal.SQL = sSQL

            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected = 1 Then
                Else
                    Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If

            ' The new criterion becomes the current one, so Update acts on it next.
            iAutoBookDetail_ID = iNextAutoBookDetail_ID
            listitem = New _MyListBoxItem("", 0)

            listitem.ItemString = sName
            listitem.ItemData = iNextAutoBookDetail_ID
            lstAutoBookDetails.Items.Add(listitem)

            txtAutoValue.Text = ""

            bAnythingChanged = True
            ' Stays disabled until the value text changes again, which re-enables it through
            ' txtAutoValue_TextChanged.
            cmdAddDetail.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' After the user confirms, deletes the selected criterion of the current autobook and removes
    ''' its list entry. It then reloads the remaining criteria and leaves the editor and
    ''' iAutoBookDetail_ID on the last one read. With none left, the ID becomes 0.
    ''' </summary>
    Private Sub cmdRemoveCriteria_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveCriteria.Click
        Dim sName As String
        Dim sCompany_ID As String
        Dim sSQL As String = ""

        sCompany_ID = "1"

        If lstAutoBookDetails.Items.Count > 0 Then
            If lstAutoBookDetails.SelectedIndex > -1 Then
                iAutoBookDetail_ID = lstAutoBookDetails.Items.Item(lstAutoBookDetails.SelectedIndex).itemdata
                ' The prompt shows the entry text cut to its first 100 characters and trimmed.
                If MsgBox(LRS(60381) & " " & Trim(Microsoft.VisualBasic.Left(lstAutoBookDetails.Items.Item(lstAutoBookDetails.SelectedIndex).itemstring, 100)) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then
                    sSQL = "DELETE FROM AutoBookDetail Where Company_ID = " & sCompany_ID & " AND Client_ID = " & iClient_ID.ToString & " AND AutoBook_ID = " & iAutoBook_ID.ToString & " AND AutoBookDetail_ID = " & iAutoBookDetail_ID.ToString
                    oMyDal.SQL = sSQL
                    If oMyDal.ExecuteNonQuery Then
                        ' Here any positive count is accepted, whereas the inserts require exactly
                        ' one row.
                        If oMyDal.RecordsAffected > 0 Then
                        Else
                            Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                        End If
                    Else
                        Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                    End If
                    lstAutoBookDetails.Items.RemoveAt(lstAutoBookDetails.SelectedIndex)
                    bAnythingChanged = True

                    'Must reload the autobookdetail
                    DatabaseUtils.dbGetAutoBookDetail(oMyDal, iClient_ID, iAutoBook_ID, 0)

                    If oMyDal.Reader_HasRows = True Then
                        'dbGetAutoBookDetail is ordered by AutobookDetail_ID, so get the last
                        Do While oMyDal.Reader_ReadRecord
                            Select Case oMyDal.Reader_GetString("SelectOnField")
                                Case "E_Account" 'Konto
                                    cmbAutoSelectField.SelectedIndex = 0
                                Case "E_Name" 'Name
                                    cmbAutoSelectField.SelectedIndex = 1
                                Case "Freetext" 'Fritekst
                                    cmbAutoSelectField.SelectedIndex = 2
                                Case "REF_Bank1" 'Bankref.
                                    cmbAutoSelectField.SelectedIndex = 3
                                Case "I_Account" 'ToAccount
                                    cmbAutoSelectField.SelectedIndex = 4
                                Case "MON_InvoiceAmount" 'Amount
                                    cmbAutoSelectField.SelectedIndex = 5
                                Case "MON_InvoiceCurrency" 'Currency
                                    cmbAutoSelectField.SelectedIndex = 6
                            End Select
                            txtAutoValue.Text = oMyDal.Reader_GetString("ValueInField")
                            ' Each row overwrites the editor, so after the loop the combo, value
                            ' and ID hold the last row.
                            iAutoBookDetail_ID = CShort(oMyDal.Reader_GetString("AutoBookDetail_ID"))
                        Loop
                    Else
                        iAutoBookDetail_ID = 0
                    End If
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Writes the current criterion, when a field and a value are set, and then the autobook fields
    ''' for the selected entry. The criterion UPDATE targets iAutoBookDetail_ID and lets zero
    ''' affected rows through. The autobook UPDATE must hit exactly one row, or it throws.
    ''' </summary>
    Private Sub cmdUpdateAutoBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdUpdateAutoBook.Click
        Dim sName As String
        Dim sSelect As String = ""
        Dim sCompany_ID As String
        Dim sSQL As String = ""

        sCompany_ID = "1"
        ' Nothing is written without a selected autobook. The change flag is set before any SQL
        ' runs.
        If lstAutoBooks.SelectedIndex = -1 Then Exit Sub
        bAnythingChanged = True

        ' Index -1 matches no case and leaves sSelect empty, so only the autobook row is updated.
        Select Case cmbAutoSelectField.SelectedIndex
            Case 0 'Konto
                sSelect = "E_Account"
                sName = "Konto"
            Case 1 'Name
                sSelect = "E_Name"
                sName = "Navn"
            Case 2 'Fritekst
                sSelect = "Freetext"
                sName = "Fritekst"
            Case 3 'Bankref.
                sSelect = "REF_Bank1"
                sName = "Bankref."
            Case 4 'ToAccount
                sSelect = "I_Account"
                sName = "Mottakerkonto"
            Case 5 'Amount
                sSelect = "MON_InvoiceAmount"
                sName = "Beløp"
            Case 6 'Currency
                sSelect = "MON_InvoiceCurrency"
                sName = "Valuta"
        End Select


        If txtAutoValue.Text <> "" And sSelect <> "" Then
            sSQL = "UPDATE AutoBookDetail SET SelectOnField = '" & sSelect
            sSQL = sSQL & "', ValueInField = '" & Replace(txtAutoValue.Text, "'", "''")
            sSQL = sSQL & "' WHERE Company_ID = " & sCompany_ID & " AND Client_ID = " & iClient_ID.ToString
            sSQL = sSQL & " AND AutoBook_ID = " & iAutoBook_ID.ToString
            sSQL = sSQL & " AND AutoBookDetail_ID = " & iAutoBookDetail_ID.ToString

            oMyDal.SQL = sSQL

            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected = 1 Then

                Else
                    'No records affected ?
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
            End If
        End If
        'Else - With no criteria - just update the autobook

        sName = sName & " = " & txtAutoValue.Text

        ' Only the list entry of the criterion just updated gets the new text.
        If lstAutoBookDetails.Items.Count > 0 And txtAutoValue.Text <> "" And sSelect <> "" Then
            For iItem As Integer = 0 To lstAutoBookDetails.Items.Count - 1
                If lstAutoBookDetails.Items.Item(iItem).itemdata = iAutoBookDetail_ID Then
                    lstAutoBookDetails.Items.Item(iItem).itemstring = sName
                End If
            Next
        End If
        sSQL = "UPDATE AutoBook SET Name = '" & Replace(txtAutoName.Text, "'", "''")
        sSQL = sSQL & "', ToAccount = '" & Replace(txtAutoToAccount.Text, "'", "''")
        sSQL = sSQL & "', BookText = '" & Replace(txtAutoText.Text, "'", "''")
        ' Type is written as combo index plus one, the same mapping the INSERT uses.
        sSQL = sSQL & "', Type = " & (cmbAutoType.SelectedIndex + 1).ToString & "" 'Type canm være 1 eller 2
        If chkActive.CheckState <> 0 Then
            sSQL = sSQL & ", Active = True"
        Else
            sSQL = sSQL & ", Active = False"
        End If
        If chkProposedMatch.CheckState <> 0 Then
            sSQL = sSQL & ", ProposeMatch = True"
        Else
            sSQL = sSQL & ", ProposeMatch = False"
        End If
        sSQL = sSQL & ", VATCode = '" & Replace(txtVATCode.Text, "'", "''")
        sSQL = sSQL & "' WHERE Company_ID = " & sCompany_ID & " AND Client_ID = " & iClient_ID.ToString
        sSQL = sSQL & " AND AutoBook_ID = " & iAutoBook_ID.ToString

        oMyDal.SQL = sSQL

        If oMyDal.ExecuteNonQuery Then
            If oMyDal.RecordsAffected = 1 Then

            Else
                Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
            End If
        Else
            Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
        End If
        'Update ListBox with show
        lstAutoBooks.Items.Item(lstAutoBooks.SelectedIndex).itemstring = IIf(chkActive.CheckState = 1, "->", " ") & txtAutoName.Text
    End Sub
    ''' <summary>
    ''' Double-clicking and selecting both load the chosen autobook through cmdShowAutoBooks_Click.
    ''' </summary>
    Private Sub lstAutoBooks_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstAutoBooks.DoubleClick

        'UPGRADE_WARNING: Event cmdShowAutoBooks.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
        cmdShowAutoBooks_Click(cmdShowAutoBooks, New System.EventArgs())
        'UPGRADE_WARNING: Event cmdShowAutoBooks.Enabled may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
        cmdShowAutoBooks.Enabled = True
    End Sub
    ''' <summary>
    ''' Also runs for selections made in code, for example when cmdAddEasyAutoBook_Click or
    ''' cmdRemoveAutoBook_Click set SelectedIndex.
    ''' </summary>
    Private Sub lstAutoBooks_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstAutoBooks.SelectedIndexChanged
        'UPGRADE_WARNING: Event cmdShowAutoBooks.Click may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
        cmdShowAutoBooks_Click(cmdShowAutoBooks, New System.EventArgs())
        'UPGRADE_WARNING: Event cmdShowAutoBooks.Enabled may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
        cmdShowAutoBooks.Enabled = True
    End Sub
    ''' <summary>
    ''' Loads the chosen criterion into the editor so that Update and Remove act on it.
    ''' </summary>
    Private Sub lstAutoBookDetails_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstAutoBookDetails.DoubleClick
        cmdShowAutoBookDetails_Click()
        'UPGRADE_WARNING: Event cmdShowAutoBooks.Enabled may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
        cmdShowAutoBooks.Enabled = True
    End Sub
    Private Sub lstAutoBookDetails_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstAutoBookDetails.SelectedIndexChanged
        cmdShowAutoBookDetails_Click()
        'UPGRADE_WARNING: Event cmdShowAutoBooks.Enabled may fire when form is initialized. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="88B12AE1-6DE0-48A0-86F1-60C0686C026A"'
        cmdShowAutoBooks.Enabled = True
    End Sub
    ''' <summary>
    ''' Enter moves focus along the chain name, select field, value, to-account, type, book text.
    ''' Each KeyUp handler below does one step of that chain.
    ''' </summary>
    Private Sub txtAutoName_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtAutoName.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            cmbAutoSelectField.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Re-enables Add, which a successful insert disabled.
    ''' </summary>
    Private Sub txtAutoName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAutoName.TextChanged
        cmdAddEasyAutoBook.Enabled = True

    End Sub
    ''' <summary>
    ''' Editing the value re-enables both Add buttons.
    ''' </summary>
    Private Sub txtAutoValue_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtAutoValue.TextChanged
        cmdAddDetail.Enabled = True
        cmdAddEasyAutoBook.Enabled = True
    End Sub
    Private Sub cmbAutoSelectField_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmbAutoSelectField.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            txtAutoValue.Focus()
        End If
    End Sub
    Private Sub txtAutoValue_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtAutoValue.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            txtAutoToAccount.Focus()
        End If
    End Sub
    Private Sub txtAutoToAccount_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles txtAutoToAccount.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            cmbAutoType.Focus()
        End If
    End Sub
    Private Sub cmbAutoType_KeyUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles cmbAutoType.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        If KeyCode = System.Windows.Forms.Keys.Enter Then
            txtAutoText.Focus()
        End If
    End Sub
    ''' <summary>
    ''' Asks about pending changes, but the form closes whatever the answer, because each handler
    ''' has already written its change.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CmdCancel.Click
        Dim bOK As Boolean = True
        If bAnythingChanged Then
            bOK = SaveAutoBook(True)
        End If
        Me.Close()

    End Sub
    ''' <summary>
    ''' With bAsk False, SaveAutoBook returns True, so OK clears the change flag and closes the
    ''' form.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        'Save if something is changed
        If SaveAutoBook(False) Then
            Me.Close()
        End If

    End Sub
    ''' <summary>
    ''' After the user confirms, deletes the selected autobook row by its key and removes its list
    ''' entry. Selecting entry 0 afterwards runs cmdShowAutoBooks_Click, but the lines that follow
    ''' blank the name, value, text, account, VAT and check boxes, so those fields end up empty.
    ''' </summary>
    Private Sub cmdRemoveAutoBook_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemoveAutoBook.Click

        Dim sCompany_ID As String
        Dim sSQL As String = ""

        sCompany_ID = "1"

        If lstAutoBooks.SelectedIndex > -1 Then
            iAutoBook_ID = lstAutoBooks.Items.Item(lstAutoBooks.SelectedIndex).itemdata
            If MsgBox(LRS(60381) & " " & Trim(Microsoft.VisualBasic.Left(lstAutoBooks.Items.Item(lstAutoBooks.SelectedIndex).itemstring, 100)) & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "PelnoVik") = MsgBoxResult.Yes Then

                sSQL = "DELETE FROM AutoBook Where Company_ID = " & sCompany_ID & " AND Client_ID = " & iClient_ID.ToString & " AND AutoBook_ID = " & iAutoBook_ID.ToString
                oMyDal.SQL = sSQL
                If oMyDal.ExecuteNonQuery Then
                    If oMyDal.RecordsAffected = 1 Then
                    Else
                        Throw New System.Exception("No records affected" & vbCrLf & oMyDal.ErrorMessage)
                    End If
                Else
                    Throw New System.Exception(LRSCommon(45002) & vbCrLf & oMyDal.ErrorMessage)
                End If

                lstAutoBooks.Items.RemoveAt(lstAutoBooks.SelectedIndex)
                bAnythingChanged = True

                If lstAutoBooks.Items.Count > 0 Then lstAutoBooks.SelectedIndex = 0
                txtAutoName.Text = ""
                txtAutoValue.Text = ""
                txtAutoText.Text = ""
                txtAutoToAccount.Text = ""
                txtVATCode.Text = ""
                chkActive.CheckState = bVal(False)
                chkProposedMatch.CheckState = bVal(False)
                cmdRemoveAutoBook.Enabled = False
                If lstAutoBookDetails.Items.Count > 0 Then
                    lstAutoBookDetails.SelectedIndex = 0
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Loads the selected autobook into the upper fields and its criteria into the lower list. It
    ''' sets iAutoBook_ID and iNextAutoBookDetail_ID, which the add and update handlers then use.
    ''' </summary>
    Private Sub cmdShowAutoBooks_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShowAutoBooks.Click

        Dim iReturnCode As Integer
        Dim sSQL As String
        Dim i As Integer = 0

        If lstAutoBooks.SelectedIndex > -1 Then
            iAutoBook_ID = lstAutoBooks.Items.Item(lstAutoBooks.SelectedIndex).itemdata

            DatabaseUtils.dbGetAutoBook(oMyDal, iClient_ID, iAutoBook_ID)

            If oMyDal.Reader_HasRows = True Then
                If oMyDal.Reader_ReadRecord() Then
                    txtAutoName.Text = oMyDal.Reader_GetString("Name")
                    txtAutoText.Text = oMyDal.Reader_GetString("BookText")
                    txtAutoToAccount.Text = oMyDal.Reader_GetString("ToAccount")
                    txtVATCode.Text = oMyDal.Reader_GetString("VATCode")
                    ' A stored Type of 1 to 3 maps back to combo index 0 to 2. Any other value
                    ' gives an index the three-entry combo rejects.
                    cmbAutoType.SelectedIndex = CInt(oMyDal.Reader_GetString("Type")) - 1
                    chkActive.CheckState = bVal(CBool(oMyDal.Reader_GetString("Active")))
                    chkProposedMatch.CheckState = bVal(CBool(oMyDal.Reader_GetString("ProposeMatch")))
                    cmdRemoveAutoBook.Enabled = True
                End If
            End If

            ' Called with detail ID 0 here, and the rows read are shown as the full criterion
            ' list.
            DatabaseUtils.dbGetAutoBookDetail(oMyDal, iClient_ID, iAutoBook_ID, 0)

            lstAutoBookDetails.Items.Clear()
            Dim sName As String
            sName = ""

            i = 0
            If oMyDal.Reader_HasRows = True Then
                Do While oMyDal.Reader_ReadRecord
                    i = i + 1
                    Select Case oMyDal.Reader_GetString("SelectOnField")
                        Case "E_Account" 'Konto
                            sName = "Konto"
                        Case "E_Name" 'Name
                            sName = "Navn"
                        Case "Freetext" 'Fritekst
                            sName = "Fritekst"
                        Case "REF_Bank1" 'Bankref.
                            sName = "Bankref."
                        Case "I_Account" 'ToAccount
                            sName = "Mottakerkonto"
                        Case "MON_InvoiceAmount" 'Amount
                            sName = "Beløp"
                        Case "MON_InvoiceCurrency" 'Currency
                            sName = "Valuta"
                    End Select
                    ' For example, E_Account with value 12345678 gives "Konto = 12345678". An
                    ' unknown field name keeps the previous row's label.
                    sName = sName & " = " & oMyDal.Reader_GetString("ValueInField")

                    listitem = New _MyListBoxItem("", 0)

                    listitem.ItemString = sName
                    listitem.ItemData = CInt(oMyDal.Reader_GetString("AutoBookDetail_ID"))
                    lstAutoBookDetails.Items.Add(listitem)

                    ' Ends as the ID of the last row read, which cmdAddDetail_Click raises by one
                    ' for the next criterion.
                    iNextAutoBookDetail_ID = CInt(oMyDal.Reader_GetString("AutoBookDetail_ID"))
                Loop
            Else
                iAutoBookDetail_ID = 0
            End If

            ' Clears the criterion editor, so Update changes only the autobook until a criterion
            ' is picked.
            cmbAutoSelectField.SelectedIndex = -1
            txtAutoValue.Text = ""
            cmdAddDetail.Enabled = True
            cmbAutoSelectField.Enabled = True
            txtAutoValue.Enabled = True
            ' The Dimensions button is enabled only for the second type (stored Type 2), the same
            ' rule as cmbAutoType_SelectedIndexChanged.
            If cmbAutoType.SelectedIndex = 1 Then
                cmdDimensions.Enabled = True
            Else
                cmdDimensions.Enabled = False
            End If
            ' Refreshes the list label from the loaded values. CheckState.Checked is the same test
            ' as CheckState 1 used elsewhere.
            lstAutoBooks.Items().Item(lstAutoBooks.SelectedIndex).itemstring = IIf(chkActive.CheckState = CheckState.Checked, "->", " ") & txtAutoName.Text
        End If

    End Sub
    ''' <summary>
    ''' Reads one criterion by the selected entry's ItemData and puts its field and value in the
    ''' editor. It relies on iAutoBook_ID having been set by cmdShowAutoBooks_Click.
    ''' </summary>
    Private Sub cmdShowAutoBookDetails_Click()

        Dim iReturnCode As Integer
        Dim sName As String
        Dim sSQL As String

        If lstAutoBookDetails.SelectedIndex > -1 Then
            iAutoBookDetail_ID = lstAutoBookDetails.Items.Item(lstAutoBookDetails.SelectedIndex).itemdata

            DatabaseUtils.dbGetAutoBookDetail(oMyDal, iClient_ID, iAutoBook_ID, iAutoBookDetail_ID)

            If oMyDal.Reader_HasRows = True Then
                If oMyDal.Reader_ReadRecord() Then
                    Select Case oMyDal.Reader_GetString("SelectOnField")
                        Case "E_Account" 'Konto
                            cmbAutoSelectField.SelectedIndex = 0
                        Case "E_Name" 'Name
                            cmbAutoSelectField.SelectedIndex = 1
                        Case "Freetext" 'Fritekst
                            cmbAutoSelectField.SelectedIndex = 2
                        Case "REF_Bank1" 'Bankref.
                            cmbAutoSelectField.SelectedIndex = 3
                        Case "I_Account" 'ToAccount
                            cmbAutoSelectField.SelectedIndex = 4
                        Case "MON_InvoiceAmount" 'Amount
                            cmbAutoSelectField.SelectedIndex = 5
                        Case "MON_InvoiceCurrency" 'Currency
                            cmbAutoSelectField.SelectedIndex = 6
                    End Select
                    txtAutoValue.Text = oMyDal.Reader_GetString("ValueInField")
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens the data-access connection and throws its error text if that fails. It then fills the
    ''' two combos and lists the client's autobooks. It seeds iNextAutoBook_ID with the highest
    ''' AutoBook_ID read and iNextAutoBookDetail_ID with the last criterion ID read. Criterion
    ''' editing stays disabled until an autobook is shown.
    ''' </summary>
    Private Sub frmClientAutoBook_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Dim iReturnCode As Integer
        Dim sSQL As String
        Dim i As Integer = 0

        oMyDal = New valdeNia.DAL
        oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB


        If oMyDal.ConnectToDB() = False Then
            Throw New System.Exception(oMyDal.ErrorMessage)
        End If

        FormvbStyle(Me, "", 400)
        FormLRSCaptions(Me)
        cmdAddDetail.Enabled = False
        cmbAutoSelectField.Enabled = False
        txtAutoValue.Enabled = False
        cmdDimensions.Enabled = False

        ' The order of these seven labels is the index order that every Select Case on
        ' cmbAutoSelectField in this form relies on.
        cmbAutoSelectField.Items.Clear()
        cmbAutoSelectField.Items.Add("Konto")
        cmbAutoSelectField.Items.Add("Navn")
        cmbAutoSelectField.Items.Add("Fritekst")
        cmbAutoSelectField.Items.Add("Bankref.")
        cmbAutoSelectField.Items.Add("Mottakerkonto")
        cmbAutoSelectField.Items.Add("Beløp")
        cmbAutoSelectField.Items.Add("Valuta")
        cmbAutoSelectField.SelectedIndex = 0

        cmbAutoType.Items.Clear()
        ' Three types, stored as index plus one, so Type 1 to 3.
        cmbAutoType.Items.Add(LRS(60345))
        cmbAutoType.Items.Add(LRS(60344))
        cmbAutoType.Items.Add(LRS(60346))
        cmbAutoType.SelectedIndex = 0

        'Load allready defined AutoBookings
        i = 0
        DatabaseUtils.dbGetAutoBook(oMyDal, iClient_ID)
        iNextAutoBook_ID = 0

        lstAutoBooks.Items.Clear()
        If oMyDal.Reader_HasRows = True Then
            Do While oMyDal.Reader_ReadRecord

                i = i + 1
                listitem = New _MyListBoxItem("", 0)

                ' The same "->" marker as elsewhere, here taken from the stored Active flag.
                listitem.ItemString = IIf(CBool(oMyDal.Reader_GetString("Active")), "->", " ") & oMyDal.Reader_GetString("Name")
                listitem.ItemData = CInt(oMyDal.Reader_GetString("AutoBook_ID"))
                lstAutoBooks.Items.Add(listitem)
                ' Keeps the maximum rather than the last ID, so the order in which rows arrive
                ' does not matter.
                If CInt(oMyDal.Reader_GetString("AutoBook_ID")) > iNextAutoBook_ID Then
                    iNextAutoBook_ID = CInt(oMyDal.Reader_GetString("AutoBook_ID"))
                End If

            Loop
            txtAutoName.Text = ""
            txtAutoText.Text = ""
            txtVATCode.Text = ""
            txtAutoToAccount.Text = ""
            chkProposedMatch.Checked = False
            chkActive.Checked = False

            'Load AutobookDetails
            lstAutoBookDetails.Items.Clear()

            ' Reads the criteria for the current iAutoBook_ID only to seed the detail counter with
            ' the last ID returned.
            DatabaseUtils.dbGetAutoBookDetail(oMyDal, iClient_ID, iAutoBook_ID, 0)

            i = 0
            If oMyDal.Reader_HasRows = True Then
                Do While oMyDal.Reader_ReadRecord
                    i = i + 1
                    iNextAutoBookDetail_ID = CShort(oMyDal.Reader_GetString("AutoBookDetail_ID"))

                Loop
            End If
        Else
            lstAutoBookDetails.Items.Clear()
            iNextAutoBookDetail_ID = 0
        End If

        ' Reset after filling, so no field is preselected and the change flag starts clear.
        cmbAutoSelectField.SelectedIndex = -1
        txtAutoValue.Text = ""

        bAnythingChanged = False
        cmdAddDetail.Enabled = False
        cmbAutoSelectField.Enabled = False
        txtAutoValue.Enabled = False

    End Sub

    ''' <summary>
    ''' Lets the caller see whether any write was made while the form was open.
    ''' </summary>
    Public Function AnythingChanged() As Boolean
        AnythingChanged = bAnythingChanged
    End Function
    ''' <summary>
    ''' Lets the caller clear the flag after reading it.
    ''' </summary>
    Public Function ResetAnythingChanged()
        bAnythingChanged = False
    End Function

    ''' <summary>
    ''' Opens the dimensions dialog modally for the current autobook and client, then disposes it.
    ''' The button is enabled only when the type combo is at index 1.
    ''' </summary>
    Private Sub cmdDimensions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDimensions.Click
        Dim objFrmDimensions As New frmDimensions

        objFrmDimensions.SetAutoBookAccount_ID(iAutoBook_ID)
        objFrmDimensions.SetClient_ID(iClient_ID)
        objFrmDimensions.ShowDialog()
        objFrmDimensions.Close()
        objFrmDimensions.Dispose()
        objFrmDimensions = Nothing

    End Sub

    ''' <summary>
    ''' Enables Dimensions only for the second type. This also fires when cmdShowAutoBooks_Click
    ''' sets the type from the database.
    ''' </summary>
    Private Sub cmbAutoType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAutoType.SelectedIndexChanged
        If cmbAutoType.SelectedIndex = 1 Then
            cmdDimensions.Enabled = True
        Else
            cmdDimensions.Enabled = False
        End If
    End Sub
End Class
