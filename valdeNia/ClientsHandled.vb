Option Compare Text
Option Strict Off
Option Explicit On
Imports valdeNia.Files
Imports valdeNia.BabelFiles


''' <summary>
''' Clients handled in a run, listed once per file in a modal grid where the user confirms or
''' cancels.
''' </summary>
<System.Runtime.InteropServices.ProgId("ClientsHandled_NET.ClientsHandled")> Public Class ClientsHandled
	Implements System.Collections.IEnumerable
	
	'local variable to hold collection
	Private mCol As Collection
	
	Private mvarHeader As String
	
	Private bEmailSMTP As Boolean
	
	'local variable(s) to hold property value(s)
	'local copy
	Private sEmailReplyAdress As String
	'local copy
	Private sEmailDisplayName As String
	
	''' <summary>
	''' One form per instance, reused by every NotificationToSpread call. Each call clears the
	''' columns and rows of the one before.
	''' </summary>
	Private frmClientsHandled As New frmClientsHandled
	
	'local copy
	Private seMailSMTPHost As String
	
	'local copy
	Private sEmailSender As String
	
	Public Property Header() As String
		Get
			Header = mvarHeader
		End Get
		Set(ByVal Value As String)
			mvarHeader = Value
		End Set
	End Property
	
	Public WriteOnly Property EmailSMTP() As Object
		Set(ByVal Value As Object)
			' With Option Strict Off the Object is converted at run time. A value that cannot
			' become Boolean throws InvalidCastException.
			bEmailSMTP = Value
		End Set
	End Property
	
	Public WriteOnly Property EmailSMTPHost() As Object
		Set(ByVal Value As Object)
			seMailSMTPHost = Value
		End Set
	End Property
	
	Public WriteOnly Property EmailReplyAdress() As Object
		Set(ByVal Value As Object)
			sEmailReplyAdress = Value
		End Set
	End Property
	
	Public WriteOnly Property EmailDisplayName() As Object
		Set(ByVal Value As Object)
			sEmailDisplayName = Value
		End Set
	End Property
	
	Public WriteOnly Property EmailSender() As Object
		Set(ByVal Value As Object)
			' Trim turns Nothing into an empty string, while the other e-mail setters keep
			' Nothing.
			sEmailSender = Trim(Value)
		End Set
	End Property
	
	Default ReadOnly Property Item(ByVal vntIndexKey As Object) As ClientHandled
		Get
			'used when referencing an element in the collection
			'vntIndexKey contains either the Index or Key to the collection,
			'this is why it is declared as a Variant
			'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
			Item = mCol.Item(vntIndexKey)
		End Get
	End Property
	
	Public ReadOnly Property Count() As Integer
		Get
			'used when retrieving the number of elements in the
			'collection. Syntax: Debug.Print x.Count
			Count = mCol.Count
		End Get
	End Property
	
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return mCol.GetEnumerator
	End Function
	
	Public Function Start() As Boolean
		
		
		'-----------------------
		'Initialize
		'-----------------------
		Dim sWhereTo As String
		
		Start = True 'True return value => User has not pressed Cancel
		
		'Show on screen
		sWhereTo = "Screen"
		' Only the Screen pass sets the result. The Print and File passes run whatever the user
		' chose, and their results are ignored.
		Start = NotificationToSpread(sWhereTo)
		
		'Saved to Print
		sWhereTo = "Print"
		NotificationToSpread(sWhereTo)
		
		'Saved to File
		sWhereTo = "File"
		NotificationToSpread(sWhereTo)
		
		
	End Function
	Friend Function NotificationToSpread(ByRef sWhereTo As String) As Boolean
		
		Dim oClient As ClientHandled
		Dim sClientFromFile(0) As String
		
		Dim bAlreadyPrinted As Boolean
		Dim lCounter As Integer
		
        NotificationToSpread = True
        ' Seeds the search so it has an element to compare. A client whose File equals this seed
        ' counts as already listed.
        sClientFromFile(0) = "xxxxxx"
		
        frmClientsHandled.gridClientsHandled.ScrollBars = System.Windows.Forms.ScrollBars.Both
        frmClientsHandled.gridClientsHandled.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        ' Without the new-row placeholder, RowCount - 1 below is always the row just added.
        frmClientsHandled.gridClientsHandled.AllowUserToAddRows = False
        frmClientsHandled.gridClientsHandled.RowHeadersVisible = False
        frmClientsHandled.gridClientsHandled.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        frmClientsHandled.gridClientsHandled.RowTemplate.Height = 18
        frmClientsHandled.gridClientsHandled.BackgroundColor = System.Drawing.Color.White
        ' Selection colors match normal cells, so full-row selection shows no highlight.
        frmClientsHandled.gridClientsHandled.RowsDefaultCellStyle.SelectionBackColor = Color.White
        frmClientsHandled.gridClientsHandled.RowsDefaultCellStyle.SelectionForeColor = Color.Black
        frmClientsHandled.gridClientsHandled.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None

        'Settings for columns
        frmClientsHandled.gridClientsHandled.ReadOnly = True

        frmClientsHandled.gridClientsHandled.Rows.Clear()
        frmClientsHandled.gridClientsHandled.Columns.Clear()

        Dim column As New System.Windows.Forms.DataGridViewTextBoxColumn()
        column.HeaderText = LRS(40030)
        column.Width = WidthFromSpreadToGrid((6)) '5 characters +1 extra
        frmClientsHandled.gridClientsHandled.Columns.Add(column)

        column = New System.Windows.Forms.DataGridViewTextBoxColumn()
        column.HeaderText = LRS(40030)
        column.Width = WidthFromSpreadToGrid((10)) '9 characters +1 extra
        frmClientsHandled.gridClientsHandled.Columns.Add(column)

        column = New System.Windows.Forms.DataGridViewTextBoxColumn
        column.HeaderText = LRS(60061)
        column.Width = WidthFromSpreadToGrid((25)) '24 characters +1 extra
        frmClientsHandled.gridClientsHandled.Columns.Add(column)

		'Header
		frmClientsHandled.Text = mvarHeader
		
		For Each oClient In mCol
			
			If (oClient.ClientToScreen And sWhereTo = "Screen") Or (oClient.ClientToPrint And sWhereTo = "Print") Or (oClient.ClientToFile And sWhereTo = "File") Then
				bAlreadyPrinted = False
				For lCounter = 0 To UBound(sClientFromFile) Step 1
					' Option Compare Text makes this match ignore case, so files differing only in
					' case give one row. The first client met for a file wins.
					If sClientFromFile(lCounter) = oClient.File Then
						bAlreadyPrinted = True
						Exit For
					End If
				Next lCounter
				If Not bAlreadyPrinted Then
                    frmClientsHandled.gridClientsHandled.Rows.Add()
                    frmClientsHandled.gridClientsHandled.Rows(frmClientsHandled.gridClientsHandled.RowCount - 1).Cells(0).Value = oClient.Client
                    frmClientsHandled.gridClientsHandled.Rows(frmClientsHandled.gridClientsHandled.RowCount - 1).Cells(1).Value = oClient.ClientName
                    frmClientsHandled.gridClientsHandled.Rows(frmClientsHandled.gridClientsHandled.RowCount - 1).Cells(2).Value = oClient.File
                    ' Grows by one per new file. The search above is linear, so n files cost about
                    ' n²/2 comparisons.
                    ReDim Preserve sClientFromFile(UBound(sClientFromFile) + 1)
					sClientFromFile(UBound(sClientFromFile)) = oClient.File
				End If
			End If
		Next oClient

        ' Sorted by client once all rows are in, so row order does not follow mCol order.
        frmClientsHandled.gridClientsHandled.Sort(frmClientsHandled.gridClientsHandled.Columns(0), System.ComponentModel.ListSortDirection.Ascending)

        ' With no matching rows no dialog opens, and the result stays True.
        If frmClientsHandled.gridClientsHandled.RowCount > 0 Then
			
			'Selected =================================================================
			'Here you could ask user if what clientes Clients to print.
			
			If sWhereTo = "Screen" Then
				
				frmClientsHandled.cmdCancel.Text = LRS(55011)
                frmClientsHandled.cmdOK.Text = LRS(55012)
                frmClientsHandled.cmdPrint.Text = LRS(55003)
                frmClientsHandled.ShowDialog()
				' The user's choice on the form becomes Start's result.
				NotificationToSpread = frmClientsHandled.bClientsStatus
				frmClientsHandled.Close()
				
			Else
				If sWhereTo = "Print" Then
					
				Else
					If sWhereTo = "File" Then
					End If
				End If
			End If
			
			
		End If
		
	End Function
	
	Public Function Add(Optional ByRef sKey As String = "") As ClientHandled
		'create a new object
		Dim objNewMember As ClientHandled
		objNewMember = New ClientHandled
		
		'set the properties passed into the method
		If Len(sKey) = 0 Then
			mCol.Add(objNewMember)
		Else
			' The caller's key is used as given. An empty key adds without a key and leaves Index
			' unset, and a duplicate key throws.
			mCol.Add(objNewMember, sKey)
			
			objNewMember.Index = sKey
		End If
		
		'return the object created
		Add = objNewMember
		'UPGRADE_NOTE: Object objNewMember may not be destroyed until it is garbage collected.
		objNewMember = Nothing
		
	End Function
	
	Public Sub Remove(ByRef vntIndexKey As Object)
		'used when removing an element from the collection
		'vntIndexKey contains either the Index or Key, which is why
		'it is declared as a Variant
		'Syntax: x.Remove(xyz)
		
		
        mCol.Remove(vntIndexKey)
    End Sub
	
	Private Sub Class_Initialize_Renamed()
		'creates the collection when this class is created
        mCol = New Collection
	End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
	
	Private Sub Class_Terminate_Renamed()
		'destroys collection when this class is terminated
		'UPGRADE_NOTE: Object mCol may not be destroyed until it is garbage collected.
		mCol = Nothing
	End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
