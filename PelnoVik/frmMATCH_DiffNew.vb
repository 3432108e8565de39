' A dialog for settling a leftover amount when matching: it shows the amount, a list of quick
' postings and a list of customer accounts, and lets the user pick one entry from either list. The
' caller fills lstQuickPostings, then calls RestAmount and Customers before showing the form,
' because Customers sizes the window from both list counts. Selecting in one list clears the
' other, and OK, double-click or Enter on a quick posting all hand over to TheChoiceIsMade. After
' the form closes, the caller reads the result through Action, Account, AccountType and
' SpreadText.
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Windows.Forms

Friend Class frmMATCH_DiffNew
	Inherits System.Windows.Forms.Form

	Dim nRestAmount As Double
	''' <summary>
	''' Holds the value that Action returns; Cancel sets it to 0.
	''' </summary>
	Dim lAction As Integer
	Dim sDiscrepancyAccount As String
	Dim sObservationAccount As String
	Dim sChargesAccount As String
	
	
	''' <summary>
	''' Holds the non-empty customer entries at the same index they had in the caller's array, so
	''' after a skipped empty entry these indices no longer match positions in lstToAccount.
	''' </summary>
	Dim aCustomers() As String
	Dim aQuickPostings(,) As String
	Dim sSpreadText As String
    Dim sAccount As String
    Dim sAccountType As String

    Private Sub frmMATCH_DiffNew_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Call FormvbStyle(Me, "dollar.jpg", 300, 50)
        Call FormLRSCaptions(Me)

        sSpreadText = ""

        ' Starts with the first quick posting selected and focused, so OK or Enter works at once
        ' without a click.
        If lstQuickPostings.Items.Count > 0 Then
            lstQuickPostings.SelectedIndex = 0
            lstQuickPostings.Focus()
        End If
    End Sub
	
    ''' <summary>
    ''' Read this after the dialog has closed; it returns 0 when the user cancelled.
    ''' </summary>
    Public Function Action() As Object
        ' returns 1,2,3, or 4 for Difference, Discrepancy, Observation og Postering
        'New 24.01.2006 - Support for Creditors
        Action = lAction
    End Function
    Public Function Account() As Object
        ' returns Debtornumber or RegnskapslinjeID depending on AccountType 
        Account = sAccount
    End Function
    Public Function SpreadText() As Object
        SpreadText = sSpreadText
    End Function
    Public Function AccountType() As Object
        ' Account Or Regnskapsline 
        AccountType = sAccountType
    End Function

    Public Sub RestAmount(ByRef nRest As Double)
        nRestAmount = nRest
        ' For example, 1234.5 is shown as "1,234.50" after the LRS text; the third decimal appears
        ' only when it is not zero.
        lblDiff.Text = LRS(60129, Nothing, Nothing, Nothing) & " " & VB6.Format(nRestAmount, "##,##0.00#")
    End Sub

    Public Sub Customers(ByRef aCust() As String)
        Dim i As Integer
        Dim lMaxNrOfLines As Short
        Dim lNrOfQuickPostings As Short
        Dim lNrOfCustomers As Short
        Dim lLineSpacing As Integer

        ReDim aCustomers(0)
        ' A first element that is empty or Nothing hides the customer list, and the rest of the
        ' array is not read.
        If aCust(0) = "" Then
            lstToAccount.Visible = False
        Else
            If Not Array_IsEmpty(aCust) Then
                For i = 0 To UBound(aCust)
                    If i > 0 Then
                        ' Grows the array by one slot per index, so it keeps the same upper bound
                        ' as aCust even when some entries are skipped.
                        ReDim Preserve aCustomers(i)
                    End If
                    If aCust(i) <> vbNullString Then
                        lstToAccount.Items.Add(aCust(i))
                        aCustomers(i) = aCust(i)
                    End If
                Next i
            Else
                lstToAccount.Visible = False
            End If
        End If

        lNrOfQuickPostings = lstQuickPostings.Items.Count 'we know this is a value < 25 from previous code
        lNrOfCustomers = lstToAccount.Items.Count

        ' One list row is 195 twips, and each list gets 60 twips more for its border; the form
        ' height is changed as a delta from its designed size.
        lLineSpacing = 195

        ' Change window height based on the number of items in the listboxes
        If lNrOfQuickPostings = 0 Then
            If lNrOfCustomers = 0 Then
                ' Do nothing
            Else
                If lNrOfCustomers > 12 Then
                    lMaxNrOfLines = 12
                Else
                    lMaxNrOfLines = lNrOfCustomers
                End If
                ' For example, with no quick postings and 5 customers, the form grows by (5-2)*195
                ' = 585 twips and the list becomes 5*195+60 = 1035 twips; more than 12 customers
                ' scroll inside a 12-row list.
                Me.Height = VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(Me.Height) + ((lMaxNrOfLines - 2) * lLineSpacing)))
                lstToAccount.Height = VB6.TwipsToPixelsY(CDbl((lMaxNrOfLines * lLineSpacing) + 60))
            End If
        ElseIf lNrOfQuickPostings > 12 Then
            ' The customer list is not moved or sized here, because it is empty and stays in
            ' place.
            If lNrOfCustomers = 0 Then
                ' List of quick postings will must be larger than 12 rows
                If lNrOfQuickPostings > 23 Then
                    ' List of quick postings needs more than 23 rows
                    lMaxNrOfLines = 23
                Else
                    lMaxNrOfLines = lNrOfQuickPostings
                End If
                ' The quick-posting list is capped at 23 rows; the label and customer list below
                ' it are pushed down by the same growth, so they stay under it.
                Me.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Height) + ((lMaxNrOfLines - 1) * lLineSpacing))
                lstQuickPostings.Height = VB6.TwipsToPixelsY(CDbl((lMaxNrOfLines * lLineSpacing) + 60))
                lblToAccount.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(lblToAccount.Top) + ((lMaxNrOfLines - 1) * lLineSpacing))
                lstToAccount.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(lstToAccount.Top) + ((lMaxNrOfLines - 1) * lLineSpacing))
            ElseIf lNrOfCustomers > 12 Then
                ' With both lists over 12 entries, each list is shown at 12 rows, and the form
                ' grows by 22 rows to hold both.
                Me.Height = VB6.TwipsToPixelsY((VB6.PixelsToTwipsY(Me.Height) + (22 * lLineSpacing)))
                lstQuickPostings.Height = VB6.TwipsToPixelsY(CDbl((12 * lLineSpacing) + 60))
                lblToAccount.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(lblToAccount.Top) + (11 * lLineSpacing))
                lstToAccount.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(lstToAccount.Top) + (11 * lLineSpacing))
                lstToAccount.Height = VB6.TwipsToPixelsY(CDbl((12 * lLineSpacing) + 60))
            Else
                ' For example, 15 quick postings and 4 customers stay 15 rows, since 15 is not
                ' over 20; the form grows (15+4-2)*195 = 3315 twips, and the customer controls
                ' move down 14*195 = 2730 twips.
                If lNrOfQuickPostings > (24 - lNrOfCustomers) Then
                    lNrOfQuickPostings = 24 - lNrOfCustomers
                End If
                Me.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Height) + ((lNrOfQuickPostings + lNrOfCustomers - 2) * lLineSpacing))
                lstQuickPostings.Height = VB6.TwipsToPixelsY(CDbl((lNrOfQuickPostings * lLineSpacing) + 60))
                lblToAccount.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(lblToAccount.Top) + ((lNrOfQuickPostings - 1) * lLineSpacing))
                lstToAccount.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(lstToAccount.Top) + ((lNrOfQuickPostings - 1) * lLineSpacing))
                lstToAccount.Height = VB6.TwipsToPixelsY(CDbl((lNrOfCustomers * lLineSpacing) + 60))
            End If
        Else
            If lNrOfCustomers = 0 Then
                Me.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Height) + ((lNrOfQuickPostings - 1) * lLineSpacing))
                lstQuickPostings.Height = VB6.TwipsToPixelsY(CDbl((lNrOfQuickPostings * lLineSpacing) + 60))
                lblToAccount.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(lblToAccount.Top) + ((lNrOfQuickPostings - 1) * lLineSpacing))
            Else
                ' the sum of the rows may not be > 24
                If lNrOfCustomers > (24 - lNrOfQuickPostings) Then
                    lNrOfCustomers = (24 - lNrOfQuickPostings)
                End If
                Me.Height = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Height) + ((lNrOfQuickPostings + lNrOfCustomers - 2) * lLineSpacing))
                lstQuickPostings.Height = VB6.TwipsToPixelsY(CDbl((lNrOfQuickPostings * lLineSpacing) + 60))
                lstToAccount.Height = VB6.TwipsToPixelsY(CDbl((lNrOfCustomers * lLineSpacing) + 60))
                lblToAccount.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(lblToAccount.Top) + ((lNrOfQuickPostings - 1) * lLineSpacing))
                lstToAccount.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(lstToAccount.Top) + ((lNrOfQuickPostings - 1) * lLineSpacing))
            End If
        End If

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        ' Cancel sets lAction to 0 and closes without calling TheChoiceIsMade.
        lAction = 0

        Me.Close()
    End Sub
	
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Call TheChoiceIsMade()
    End Sub
    Private Sub frmMATCH_DiffNew_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cancel is read and written back unchanged, so this handler never stops the form from
        ' closing.
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason
        ' changed 17.02.2009 The listboxes must be cleared when closing the form
        ' (Even if KILL button may have taken the form away)
        lstQuickPostings.Items.Clear()
        ' Customers adds items without clearing the lists first, so a reused instance would
        ' otherwise show the old entries twice.
        lstToAccount.Items.Clear()
        eventArgs.Cancel = Cancel
    End Sub
    Private Sub lstQuickPostings_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lstQuickPostings.KeyUp
        ' does not work on tabstop=false, so I had to implement keyup event - respond to & to keys
        If e.KeyCode = System.Windows.Forms.Keys.Return Then
            ' Clears the customer selection first, so only the quick posting is selected when the
            ' choice is taken.
            lstToAccount.SelectedIndex = -1
            Call TheChoiceIsMade()
            ' Not sure how to prevent default eventhandler from triggering 30.12.2013
            Exit Sub
        End If
    End Sub

    Private Sub lstQuickPostings_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstQuickPostings.SelectedIndexChanged
        ' Setting the other list to -1 fires that list's handler, which sees -1 and does nothing;
        ' this guard stops the two handlers from calling each other in a loop, and at most one
        ' list keeps a selection.
        If lstQuickPostings.SelectedIndex > -1 Then
            lstToAccount.SelectedIndex = -1
        End If
    End Sub
    Private Sub lstQuickPostings_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstQuickPostings.DoubleClick
        ' Double-click has the same effect as Enter: it clears the other list, then takes the
        ' choice.
        lstToAccount.SelectedIndex = -1
        Call TheChoiceIsMade()
    End Sub
    Private Sub lstToAccount_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstToAccount.SelectedIndexChanged
        If lstToAccount.SelectedIndex > -1 Then
            lstQuickPostings.SelectedIndex = -1
        End If
    End Sub
    Private Sub lstToAccount_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstToAccount.DoubleClick
        lstQuickPostings.SelectedIndex = -1
        Call TheChoiceIsMade()
    End Sub
End Class
