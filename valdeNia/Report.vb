' Holds the settings of one report and a numbered collection of them. A Report starts with
' defaults set in its constructor, and Load then overwrites them from one row of an OleDb reader,
' reading the columns by position. After reading, Load forces some flags for particular report
' numbers. Reports wraps a VB Collection and gives each member a string key made from the count
' plus one, and it writes the matching number into the member's Index. A typical order is: create
' a Reports, call Add or VB_AddWithObject, then call Load on the returned Report.
Option Strict Off
Option Explicit On
<System.Runtime.InteropServices.ProgId("Report_NET.Report")> Public Class Report
	' Reports table in Accessfil

	Private nIndex As Double
	Private iReportNO As Short
	Private bPreview, bPrinter, bAskForPrinter, bEMail As Boolean
	Private sEMailAdresses As String
	Private sExportType As String
	Private sExportFilename As String
	Private iBreakLevel As Short
	Private iTotalLevel As Short
	Private iDetailLevel As Short
	Private sHeading As String
	Private sBitmapFilename As String
	Private sPrinterName As String
	Private bLongDate As Boolean
	Private sReportName As String
	Private sReportSQL As String
	Private iReportSort As Integer
	Private iReportWhen As Integer
	Private bIncludeOCR As Boolean
	Private bReportOnDatabase As Boolean
	Private bSaveBeforeReport As Boolean
	Private bSpecialReport As Boolean
	Private bClientReport As Boolean
	Private bActivateSpecialSQL As Boolean

	Public Property Index() As Double
		Get
			Index = nIndex
		End Get
		Set(ByVal Value As Double)
			nIndex = Value
		End Set
	End Property
	Public Property EMail() As Boolean
		Get
			EMail = bEMail
		End Get
		Set(ByVal Value As Boolean)
			bEMail = Value
		End Set
	End Property
	Public Property EMailAdresses() As String
		Get
			EMailAdresses = sEMailAdresses
		End Get
		Set(ByVal Value As String)
			sEMailAdresses = Value
		End Set
	End Property
	Public Property Printer() As Boolean
		Get
			Printer = bPrinter
		End Get
		Set(ByVal Value As Boolean)
			bPrinter = Value
		End Set
	End Property
	Public Property LongDate() As Boolean
		Get
			LongDate = bLongDate
		End Get
		Set(ByVal Value As Boolean)
			bLongDate = Value
		End Set
	End Property
	Public Property AskForPrinter() As Boolean
		Get
			AskForPrinter = bAskForPrinter
		End Get
		Set(ByVal Value As Boolean)
			bAskForPrinter = Value
		End Set
	End Property
	Public Property Preview() As Boolean
		Get
			Preview = bPreview
		End Get
		Set(ByVal Value As Boolean)
			bPreview = Value
		End Set
	End Property
	Public Property BitmapFilename() As String
		Get
			BitmapFilename = sBitmapFilename
		End Get
		Set(ByVal Value As String)
			sBitmapFilename = Value
		End Set
	End Property
	Public Property PrinterName() As String
		Get
			PrinterName = sPrinterName
		End Get
		Set(ByVal Value As String)
			sPrinterName = Value
		End Set
	End Property
	Public Property Heading() As String
		Get
			Heading = sHeading
		End Get
		Set(ByVal Value As String)
			sHeading = Value
		End Set
	End Property
	Public Property ExportType() As String
		Get
			ExportType = sExportType
		End Get
		Set(ByVal Value As String)
			sExportType = Value
		End Set
	End Property
	Public Property ExportFilename() As String
		Get
			ExportFilename = sExportFilename
		End Get
		Set(ByVal Value As String)
			sExportFilename = Value
		End Set
	End Property
	Public Property ReportNo() As Short
		Get
			ReportNo = iReportNO
		End Get
		Set(ByVal Value As Short)
			iReportNO = Value
		End Set
	End Property
	Public Property DetailLevel() As Short
		Get
			DetailLevel = iDetailLevel
		End Get
		Set(ByVal Value As Short)
			iDetailLevel = Value
		End Set
	End Property
	Public Property TotalLevel() As Short
		Get
			TotalLevel = iTotalLevel
		End Get
		Set(ByVal Value As Short)
			iTotalLevel = Value
		End Set
	End Property
	Public Property BreakLevel() As Short
		Get
			BreakLevel = iBreakLevel
		End Get
		Set(ByVal Value As Short)
			iBreakLevel = Value
		End Set
	End Property
	Public Property ReportName() As String
		Get
			ReportName = sReportName
		End Get
		Set(ByVal Value As String)
			sReportName = Value
		End Set
	End Property
	Public Property ReportSQL() As String
		Get
			ReportSQL = sReportSQL
		End Get
		Set(ByVal Value As String)
			sReportSQL = Value
		End Set
	End Property
	Public Property ReportSort() As Integer
		Get
			ReportSort = iReportSort
		End Get
		Set(ByVal Value As Integer)
			iReportSort = Value
		End Set
	End Property
	Public Property ReportWhen() As Integer
		Get
			ReportWhen = iReportWhen
		End Get
		Set(ByVal Value As Integer)
			iReportWhen = Value
		End Set
	End Property
	Public Property IncludeOCR() As Boolean
		Get
			IncludeOCR = bIncludeOCR
		End Get
		Set(ByVal Value As Boolean)
			bIncludeOCR = Value
		End Set
	End Property
	Public Property ReportOnDatabase() As Boolean
		Get
			ReportOnDatabase = bReportOnDatabase
		End Get
		Set(ByVal Value As Boolean)
			bReportOnDatabase = Value
		End Set
	End Property
	Public Property SaveBeforeReport() As Boolean
		Get
			SaveBeforeReport = bSaveBeforeReport
		End Get
		Set(ByVal Value As Boolean)
			bSaveBeforeReport = Value
		End Set
	End Property
	Public Property SpecialReport() As Boolean
		Get
			SpecialReport = bSpecialReport
		End Get
		Set(ByVal Value As Boolean)
			bSpecialReport = Value
		End Set
	End Property
	Public Property ClientReport() As Boolean
		Get
			ClientReport = bClientReport
		End Get
		Set(ByVal Value As Boolean)
			bClientReport = Value
		End Set
	End Property
	Public Property ActivateSpecialSQL() As Boolean
		Get
			ActivateSpecialSQL = bActivateSpecialSQL
		End Get
		Set(ByVal Value As Boolean)
			bActivateSpecialSQL = Value
		End Set
	End Property
	''' <summary>
	''' Defaults used when Load finds a null column. Preview, printer, ask-for-printer and
	''' report-on-database start True. The other flags start False, numbers start at 0 and strings
	''' start empty.
	''' </summary>
	Private Sub Class_Initialize_Renamed()
		' Set defaults
		iReportNO = 0
		bPreview = True
		bPrinter = True
		bAskForPrinter = True
		bEMail = False
		sExportType = ""
		sExportFilename = ""
		iBreakLevel = 0
		iTotalLevel = 0
		iDetailLevel = 0
		sHeading = ""
		sBitmapFilename = ""
		sPrinterName = ""
		bLongDate = False
		sReportName = ""
		sReportSQL = ""
		iReportSort = 0
		iReportWhen = 0
		bIncludeOCR = False
		bReportOnDatabase = True
		bSaveBeforeReport = False
		bSpecialReport = False
		bClientReport = False
		sEMailAdresses = ""
		bActivateSpecialSQL = False
	End Sub
	Public Sub New()
		MyBase.New()
		' Defaults must be in place before any Load, because Load leaves a field unchanged when
		' its column is null.
		Class_Initialize_Renamed()
	End Sub
	''' <summary>
	''' Reads columns 1 to 25 of the reader's current row by ordinal, so the query's column order
	''' must match these positions exactly. Column 0 is not read. A null numeric or text column
	''' keeps the field's previous value. That is the default on a fresh object, but on a second
	''' Load of the same object it is the value from the first row.
	''' </summary>
	Public Function Load(ByRef iCompanyNo As Short, ByRef myBBDB_AccessReportsReader As System.Data.OleDb.OleDbDataReader) As Boolean

		' GetInt32 is assigned to a Short under Option Strict Off. A stored value outside
		' -32768..32767 raises an overflow here instead of being truncated.
		If Not myBBDB_AccessReportsReader.IsDBNull(1) Then iReportNO = myBBDB_AccessReportsReader.GetInt32(1)
		' Boolean columns are read without a null check. Columns 2-5, 14, 17 and 20-23, plus
		' column 25 below, must never be null, or GetBoolean throws.
		bPreview = myBBDB_AccessReportsReader.GetBoolean(2)
		bPrinter = myBBDB_AccessReportsReader.GetBoolean(3)
		bAskForPrinter = myBBDB_AccessReportsReader.GetBoolean(4)
		bEMail = myBBDB_AccessReportsReader.GetBoolean(5)
		' The export type and, further on, the e-mail addresses are trimmed. Heading, bitmap,
		' printer name, report name and SQL are stored as read.
		If Not myBBDB_AccessReportsReader.IsDBNull(6) Then sExportType = Trim(myBBDB_AccessReportsReader.GetString(6))
		If Not myBBDB_AccessReportsReader.IsDBNull(7) Then
			' The raw export filename is not stored. Only the result of
			' RetrieveIllegalCharactersInString is kept.
			sExportFilename = RetrieveIllegalCharactersInString(myBBDB_AccessReportsReader.GetString(7))
		End If
		If Not myBBDB_AccessReportsReader.IsDBNull(8) Then iBreakLevel = myBBDB_AccessReportsReader.GetInt32(8)
		If Not myBBDB_AccessReportsReader.IsDBNull(9) Then iTotalLevel = myBBDB_AccessReportsReader.GetInt32(9)
		If Not myBBDB_AccessReportsReader.IsDBNull(10) Then iDetailLevel = myBBDB_AccessReportsReader.GetInt32(10)
		If Not myBBDB_AccessReportsReader.IsDBNull(11) Then sHeading = myBBDB_AccessReportsReader.GetString(11)
		If Not myBBDB_AccessReportsReader.IsDBNull(12) Then sBitmapFilename = myBBDB_AccessReportsReader.GetString(12)
		If Not myBBDB_AccessReportsReader.IsDBNull(13) Then sPrinterName = myBBDB_AccessReportsReader.GetString(13)
		bLongDate = myBBDB_AccessReportsReader.GetBoolean(14)
		If Not myBBDB_AccessReportsReader.IsDBNull(15) Then sReportName = myBBDB_AccessReportsReader.GetString(15)
		If Not myBBDB_AccessReportsReader.IsDBNull(16) Then sReportSQL = myBBDB_AccessReportsReader.GetString(16)
		bIncludeOCR = myBBDB_AccessReportsReader.GetBoolean(17)
		If Not myBBDB_AccessReportsReader.IsDBNull(18) Then iReportSort = myBBDB_AccessReportsReader.GetInt32(18)
		If Not myBBDB_AccessReportsReader.IsDBNull(19) Then iReportWhen = myBBDB_AccessReportsReader.GetInt32(19)
		bReportOnDatabase = myBBDB_AccessReportsReader.GetBoolean(20)
		bSaveBeforeReport = myBBDB_AccessReportsReader.GetBoolean(21)
		bSpecialReport = myBBDB_AccessReportsReader.GetBoolean(22)
		bClientReport = myBBDB_AccessReportsReader.GetBoolean(23)
		If Not myBBDB_AccessReportsReader.IsDBNull(24) Then sEMailAdresses = Trim(myBBDB_AccessReportsReader.GetString(24))
		' "ActivateSpecialSQL"
		bActivateSpecialSQL = myBBDB_AccessReportsReader.GetBoolean(25)

		' Report > 900 i rdoReports = all reports from file . ODBC.... !!!

		Select Case iReportNO
			' These overrides run after the row is read, so they win over columns 20 and 21. For
			' example, report 912 always ends with ReportOnDatabase and SaveBeforeReport set to
			' False, whatever the table holds.
			Case 12, 510, 512 ' General List
				bReportOnDatabase = True
				bSaveBeforeReport = True
			Case 912, 990
				bReportOnDatabase = False
				bSaveBeforeReport = False
		End Select

		' Only turns OCR on. For reports 4, 5, 12, 505, 510 and 512, a False in column 17 is
		' replaced by True. For every other report number, the column value stands.
		If iReportNO = 4 Or iReportNO = 5 Or iReportNO = 12 Or iReportNO = 505 Or iReportNO = 510 Or iReportNO = 512 Then bIncludeOCR = True

		' Always returns True. A bad row shows up as an exception from the reader, not as a False
		' result.
		Load = True

	End Function
End Class
<System.Runtime.InteropServices.ProgId("Reports_NET.Reports")> Public Class Reports
	Implements System.Collections.IEnumerable
	'Local variable to hold the collection
	Private mCol As Collection

	''' <summary>
	''' The sKey passed in is ignored and overwritten, because it is ByRef, so the caller's variable
	''' receives the generated key. Str puts a leading space before non-negative numbers. With an
	''' empty collection, the key becomes " 1" and Index becomes 1.
	''' </summary>
	Public Function Add(Optional ByRef sKey As String = "") As Report
		'Define local variables
		Dim objNewMember As Report

		'create a new object
		objNewMember = New Report

		'Create unique Index
		sKey = Str(mCol.Count + 1)

		'Check for missing Key value; if missing, KeyInsert Key to use when adding objects to the collection.
		If Len(sKey) = 0 Then
			' Not reached from here, because Str never returns an empty string, so every member
			' added by Add gets a key.
			mCol.Add(objNewMember)
		Else
			mCol.Add(objNewMember, sKey)
			' CDbl ignores the leading space, so the key " 3" gives Index 3.
			objNewMember.Index = CDbl(sKey)
		End If

		'return the object created
		Add = objNewMember
		' Only clears the local variable. The caller still holds the object through the return
		' value.
		objNewMember = Nothing

	End Function

	''' <summary>
	''' A number passed here is a 1-based position, and a string is a key. Keys carry Str's leading
	''' space, so Item(" 2") finds the member keyed " 2" but Item("2") does not.
	''' </summary>
	Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As Report
		Get
			'Used when referencing an element in the collection.
			'vntIndexKey contains either the Index or Key to the collection,
			'this is why it is declared as a Variant
			'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
			Item = mCol.Item(vntIndexKey)
		End Get
	End Property

	''' <summary>
	''' The current number of members. Add and VB_AddWithObject base the next key on this value.
	''' </summary>
	Public ReadOnly Property Count() As Integer
		Get
			'used when retrieving the number of elements in the
			'collection.
			'Syntax: Debug.Print x.Count
			Count = mCol.Count()
		End Get
	End Property

	''' <summary>
	''' Hands out the Collection's own enumerator, so a For Each over Reports yields the Report
	''' objects in insertion order.
	''' </summary>
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		GetEnumerator = mCol.GetEnumerator
	End Function

	''' <summary>
	''' After a removal, the remaining members shift down in position, but the Index values already
	''' stored on the Report objects do not change.
	''' </summary>
	Public Sub Remove(ByRef vntIndexKey As Object)
		'used when removing an element from the collection.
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
		mCol = Nothing
	End Sub

	''' <summary>
	''' Adds a Report that was built elsewhere, using the same key scheme as Add. It overwrites
	''' whatever Index the object already had, and it returns the same object it was given.
	''' </summary>
	Public Function VB_AddWithObject(ByVal oExistingReport As Report) As Report
		Dim sKey As String = Str(mCol.Count + 1)

		' The key is again Str of count plus one. With two members already present, the new key is
		' " 3".
		mCol.Add(oExistingReport, sKey)
		oExistingReport.Index = CDbl(sKey)
		VB_AddWithObject = oExistingReport

	End Function
End Class
