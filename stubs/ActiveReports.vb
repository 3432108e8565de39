' Stand-in for the ActiveReports report engine (DataDynamics.ActiveReports, not to be had here). A
' renderer is not rebuilt: this runs a report's own code (ReportStart, DataInitialize, FetchData,
' the sections' Format events) over its data source, computes the summary fields the designer asks
' for, and records what each printed section shows as lines of text in a plain Document.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Data
Imports System.Drawing

Namespace DataDynamics.ActiveReports

    Public Enum BorderLineStyle
        None
        Solid
    End Enum

    Public Enum GroupKeepTogether
        None
        FirstDetail
        All
    End Enum

    ''' <summary>
    ''' ActiveReports also offers After and BeforeAfter here; this stub has only None and Before,
    ''' and only Before is acted on, in Run.
    ''' </summary>
    Public Enum NewPage
        None
        Before
    End Enum

    Public Enum ShapeType
        Rectangle
        RoundRect
    End Enum

    Public Enum LineStyle
        Solid
    End Enum

    Public Enum SummaryType
        None
        SubTotal
        GrandTotal
        PageTotal
        PageCount
    End Enum

    ''' <summary>
    ''' ActiveReports also has functions such as Avg, Min, Max and the variance and deviation ones;
    ''' this stub knows only these four, and Summary.Result gives the count for Count and DCount and
    ''' the sum for every other function.
    ''' </summary>
    Public Enum SummaryFunc
        Sum
        Count
        DSum
        DCount
    End Enum

    ''' <summary>
    ''' ActiveReports also has All for a total that runs over the whole report; this stub lacks it,
    ''' and Summary resets a running total only when its group starts.
    ''' </summary>
    Public Enum SummaryRunning
        None
        Group
    End Enum

    Public Enum FieldTypeEnum
        None
    End Enum

    Public Class Border
        Public Property TopColor As Color
        Public Property TopStyle As BorderLineStyle
        Public Property BottomColor As Color
        Public Property BottomStyle As BorderLineStyle
        Public Property LeftColor As Color
        Public Property LeftStyle As BorderLineStyle
        Public Property RightColor As Color
        Public Property RightStyle As BorderLineStyle
    End Class

    ''' <summary>A control of a section; sizes and positions are in inches.</summary>
    Public MustInherit Class ARControl
        Implements System.ComponentModel.ISupportInitialize

        Public Property Name As String
        Public Property Left As Single
        Public Property Top As Single
        Public Property Width As Single
        Public Property Height As Single
        Public Property Visible As Boolean = True
        Public Property DataField As String = ""
        Public Property Tag As Object

        Public Property Location As PointF
            Get
                Return New PointF(Left, Top)
            End Get
            Set(ByVal value As PointF)
                Left = value.X
                Top = value.Y
            End Set
        End Property

        Public Property Size As SizeF
            Get
                Return New SizeF(Width, Height)
            End Get
            Set(ByVal value As SizeF)
                Width = value.Width
                Height = value.Height
            End Set
        End Property

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>A control that shows text: setting Value shows it through OutputFormat, setting Text shows the text itself.</summary>
    Public MustInherit Class TextControl
        Inherits ARControl

        Private sText As String = ""
        Private oValue As Object

        Public Property Style As String = ""
        Public Property OutputFormat As String = ""
        Public Property Font As Font
        Public Property ForeColor As Color
        Public Property BackColor As Color
        Public ReadOnly Property Border As New Border
        Public Property CanGrow As Boolean = True
        Public Property CanShrink As Boolean
        Public Property MultiLine As Boolean
        Public Property HyperLink As String

        Public Property Text As String
            Get
                Return sText
            End Get
            Set(ByVal value As String)
                sText = If(value, "")
                oValue = value
            End Set
        End Property

        Public Property Value As Object
            Get
                Return oValue
            End Get
            Set(ByVal value As Object)
                oValue = value
                sText = FormatValue(value)
            End Set
        End Property

        Private Function FormatValue(ByVal value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then
                Return ""
            ElseIf Not String.IsNullOrEmpty(OutputFormat) AndAlso (TypeOf value Is Date OrElse (IsNumeric(value) AndAlso Not TypeOf value Is String)) Then
                Return Microsoft.VisualBasic.Strings.Format(value, OutputFormat)
            Else
                Return Convert.ToString(value)
            End If
        End Function

        ''' <summary>What the control shows when its section is printed.</summary>
        Friend Overridable Function Display(ByVal oReport As ActiveReport) As String
            Return sText
        End Function
    End Class

    Public Class Label
        Inherits TextControl
    End Class

    Public Class TextBox
        Inherits TextControl

        Public Property SummaryType As SummaryType
        Public Property SummaryFunc As SummaryFunc
        Public Property SummaryGroup As String = ""
        Public Property SummaryRunning As SummaryRunning
        Public Property DistinctField As String = ""
    End Class

    ''' <summary>Shows the run time and page numbers through FormatString, e.g. "Page {PageNumber} of {PageCount}".</summary>
    Public Class ReportInfo
        Inherits TextControl

        Public Property FormatString As String = ""

        Friend Overrides Function Display(ByVal oReport As ActiveReport) As String
            Return oReport.ExpandInfo(FormatString)
        End Function
    End Class

    Public Class Line
        Inherits ARControl

        Public Property X1 As Single
        Public Property X2 As Single
        Public Property Y1 As Single
        Public Property Y2 As Single
        Public Property LineWeight As Single
    End Class

    Public Class Shape
        Inherits ARControl

        Public Property Style As ShapeType
        Public Property RoundingRadius As Single
        Public Property BackColor As Color
        Public Property LineStyle As LineStyle
        Public ReadOnly Property Border As New Border
    End Class

    ''' <summary>Runs its Report when its section is printed; the report's lines go in at this place.</summary>
    Public Class SubReport
        Inherits ARControl

        Public Property Report As ActiveReport
        Public Property ReportName As String
        Public Property CloseBorder As Boolean
    End Class

    Public Class Field
        Public Property Name As String
        Public Property Value As Object
        Public Property DefaultValue As String
        Public Property FieldType As FieldTypeEnum
        ''' <summary>
        ''' This stub keeps Formula but never evaluates it, so a field holds only the value that its
        ''' data or code sets; in ActiveReports, the formula gives a calculated field its value.
        ''' </summary>
        Public Property Formula As String
        Public Property Tag As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal sName As String)
            Name = sName
        End Sub
    End Class

    ''' <summary>The report's fields by name, any case. A name not added yet is added when it is asked for.</summary>
    Public Class FieldCollection
        Private ReadOnly aFields As New Dictionary(Of String, Field)(StringComparer.OrdinalIgnoreCase)

        Public Function Add(ByVal sName As String) As Field
            If Not aFields.ContainsKey(sName) Then
                aFields.Add(sName, New Field(sName))
            End If
            Return aFields(sName)
        End Function

        Public Sub Add(ByVal oField As Field)
            aFields(oField.Name) = oField
        End Sub

        Default Public ReadOnly Property Item(ByVal sName As String) As Field
            Get
                Return Add(sName)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return aFields.Count
            End Get
        End Property

        Friend Function Contains(ByVal sName As String) As Boolean
            Return aFields.ContainsKey(sName)
        End Function

        Friend Function SaveValues() As Dictionary(Of Field, Object)
            Dim aValues As New Dictionary(Of Field, Object)
            For Each oField As Field In aFields.Values
                aValues(oField) = oField.Value
            Next
            Return aValues
        End Function

        Friend Sub RestoreValues(ByVal aValues As Dictionary(Of Field, Object))
            For Each oPair As KeyValuePair(Of Field, Object) In aValues
                oPair.Key.Value = oPair.Value
            Next
        End Sub
    End Class

    ''' <summary>
    ''' In this stub, Height, CanGrow, CanShrink, KeepTogether and BackColor are kept but never
    ''' read, so page breaks depend only on line counts; in ActiveReports, these properties govern a
    ''' section's size and whether it is kept on one page.
    ''' </summary>
    Public MustInherit Class Section
        Public Property Name As String
        Public Property Height As Single
        Public Property Visible As Boolean = True
        Public Property CanGrow As Boolean = True
        Public Property CanShrink As Boolean
        Public Property KeepTogether As Boolean
        Public Property BackColor As Color
        Public ReadOnly Property Controls As New List(Of ARControl)

        Public Event Format(ByVal sender As Object, ByVal e As EventArgs)
        Public Event BeforePrint(ByVal sender As Object, ByVal e As EventArgs)
        Public Event AfterPrint(ByVal sender As Object, ByVal e As EventArgs)

        Friend Sub OnFormat()
            RaiseEvent Format(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnBeforePrint()
            RaiseEvent BeforePrint(Me, EventArgs.Empty)
        End Sub

        Friend Sub OnAfterPrint()
            RaiseEvent AfterPrint(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class PageHeader
        Inherits Section
    End Class

    Public Class PageFooter
        Inherits Section
    End Class

    Public Class Detail
        Inherits Section

        Public Property ColumnSpacing As Single
    End Class

    ''' <summary>Starts a group each time the value of its DataField changes (once, without a DataField).</summary>
    Public Class GroupHeader
        Inherits Section

        Public Property DataField As String = ""
        Public Property NewPage As NewPage
        Public Property GroupKeepTogether As GroupKeepTogether
    End Class

    Public Class GroupFooter
        Inherits Section
    End Class

    Public Class Margins
        Public Property Top As Single = 1
        Public Property Bottom As Single = 1
        Public Property Left As Single = 1
        Public Property Right As Single = 1
    End Class

    Public Class PageSettings
        Public Property DefaultPaperSize As Boolean
        Public Property DefaultPaperSource As Boolean
        Public ReadOnly Property Margins As New Margins
        Public Property Orientation As Global.DataDynamics.ActiveReports.Document.PageOrientation
        Public Property PaperHeight As Single = 11
        Public Property PaperWidth As Single = 8.5
    End Class

    ''' <summary>
    ''' A report. Run raises ReportStart and DataInitialize, then fetches the records (from DataSource,
    ''' or through FetchData alone when there is none) and prints the sections for each one into Document.
    ''' </summary>
    Public Class ActiveReport
        Inherits System.ComponentModel.Component
        Implements System.ComponentModel.ISupportInitialize

        Public Class FetchEventArgs
            Inherits EventArgs

            Public Property EOF As Boolean
        End Class

        ' A printed text column is 1/12 inch; a line is 1/6 inch.
        Private Const nCharsPerInch As Single = 12
        Private Const nLinesPerInch As Single = 6
        ' Stands for the page count until the last page is known.
        Private ReadOnly sPageCountMark As String = ChrW(&HFFFC)

        Public Event ReportStart(ByVal sender As Object, ByVal e As EventArgs)
        Public Event DataInitialize(ByVal sender As Object, ByVal e As EventArgs)
        Public Event FetchData(ByVal sender As Object, ByVal eArgs As FetchEventArgs)
        Public Event NoData(ByVal sender As Object, ByVal e As EventArgs)
        Public Event ReportEnd(ByVal sender As Object, ByVal e As EventArgs)

        Public Property DataSource As Object
        Public Property MasterReport As Boolean
        Public Property PrintWidth As Single
        ''' <summary>
        ''' This stub never runs report script, so only handlers compiled with the program react to
        ''' the events; ActiveReports runs the script in this language.
        ''' </summary>
        Public Property ScriptLanguage As String
        Public ReadOnly Property Fields As New FieldCollection
        Public ReadOnly Property CalculatedFields As New FieldCollection
        Public ReadOnly Property Sections As New List(Of Section)
        Public ReadOnly Property StyleSheet As New List(Of Global.DDCssLib.StyleSheetRule)
        Public ReadOnly Property PageSettings As New PageSettings
        Public Property Document As New Global.DataDynamics.ActiveReports.Document.Document("ARNet Document")

        Private bCancel As Boolean
        Private bAsSubReport As Boolean
        Private aNames() As String
        Private aRows As List(Of Object())
        Private iRow As Integer
        Private iFetch As Integer
        Private dRunDateTime As Date
        Private oPage As Global.DataDynamics.ActiveReports.Document.Page
        Private iBodyStart As Integer
        Private iLinesPerPage As Integer
        Private oPageHeader As Section
        Private oPageFooter As Section
        Private aSummaries As List(Of Summary)

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub

        ''' <summary>Stops the run; what is printed so far stays in Document.</summary>
        Public Sub Cancel()
            bCancel = True
        End Sub

        ''' <summary>
        ''' This stub lays out text lines instead of the graphics that ActiveReports renders: a page
        ''' holds 6 lines for each inch of paper height less the margins, with a floor of 20 lines.
        ''' For example, Letter portrait gives (11 - 1 - 1) * 6 = 54 lines.
        ''' </summary>
        Public Sub Run()
            Dim aHeaders As New List(Of GroupHeader)
            Dim aFooters As New List(Of GroupFooter)
            Dim oDetail As Section = Nothing
            Dim aKeys() As String = Nothing
            Dim aLastKeys() As String = Nothing
            Dim aLastValues As Dictionary(Of Field, Object) = Nothing
            Dim aCurrentValues As Dictionary(Of Field, Object)
            Dim bFirst As Boolean = True
            Dim iLevel As Integer
            Dim i As Integer

            bCancel = False
            iRow = 0
            iFetch = 0
            oPage = Nothing
            Document.Pages.Clear()
            dRunDateTime = Now
            oPageHeader = Nothing
            oPageFooter = Nothing
            For Each oSection As Section In Sections
                If TypeOf oSection Is PageHeader Then
                    oPageHeader = oSection
                ElseIf TypeOf oSection Is PageFooter Then
                    oPageFooter = oSection
                ElseIf TypeOf oSection Is GroupHeader Then
                    aHeaders.Add(oSection)
                ElseIf TypeOf oSection Is GroupFooter Then
                    ' Footers follow the detail innermost first.
                    aFooters.Insert(0, oSection)
                Else
                    oDetail = oSection
                End If
            Next
            If bAsSubReport Then
                oPageHeader = Nothing
                oPageFooter = Nothing
                iLinesPerPage = Integer.MaxValue
            Else
                With PageSettings
                    iLinesPerPage = Math.Max(20, CInt(((If(.Orientation = Global.DataDynamics.ActiveReports.Document.PageOrientation.Landscape, .PaperWidth, .PaperHeight)) - .Margins.Top - .Margins.Bottom) * nLinesPerInch))
                End With
            End If
            aSummaries = New List(Of Summary)
            For Each oSection As Section In Sections
                For Each oControl As ARControl In oSection.Controls
                    If TypeOf oControl Is TextBox AndAlso CType(oControl, TextBox).SummaryType <> SummaryType.None Then
                        aSummaries.Add(New Summary(CType(oControl, TextBox)))
                    End If
                Next
            Next

            RaiseEvent ReportStart(Me, EventArgs.Empty)
            If bCancel Then Exit Sub
            LoadData()
            RaiseEvent DataInitialize(Me, EventArgs.Empty)
            If bCancel Then Exit Sub

            Do
                Dim bEOF As Boolean = Fetch()
                If bCancel Then Exit Sub
                If bEOF Then
                    If bFirst Then
                        RaiseEvent NoData(Me, EventArgs.Empty)
                        If bCancel Then Exit Sub
                    End If
                    Exit Do
                End If

                ReDim aKeys(aHeaders.Count - 1)
                iLevel = aHeaders.Count
                For i = aHeaders.Count - 1 To 0 Step -1
                    aKeys(i) = If(aHeaders(i).DataField = "", "", Convert.ToString(DataValue(aHeaders(i).DataField)))
                    If bFirst OrElse aKeys(i) <> aLastKeys(i) Then
                        iLevel = i
                    End If
                Next

                If bFirst Then
                    StartPage()
                ElseIf iLevel < aHeaders.Count Then
                    ' The footers of the groups that end show the last record of the group.
                    aCurrentValues = Fields.SaveValues()
                    Fields.RestoreValues(aLastValues)
                    For i = aHeaders.Count - 1 To iLevel Step -1
                        If i < aFooters.Count Then PrintSection(aFooters(i))
                    Next
                    Fields.RestoreValues(aCurrentValues)
                End If
                If bCancel Then Exit Sub

                For i = iLevel To aHeaders.Count - 1
                    For Each oSummary As Summary In aSummaries
                        oSummary.GroupStarts(aHeaders(i).Name)
                    Next
                    If aHeaders(i).NewPage = NewPage.Before AndAlso oPage.Lines.Count > iBodyStart Then
                        NextPage()
                    End If
                    PrintSection(aHeaders(i))
                Next
                For Each oSummary As Summary In aSummaries
                    oSummary.Add(Me)
                Next
                If Not oDetail Is Nothing Then PrintSection(oDetail)
                If bCancel Then Exit Sub

                aLastKeys = aKeys
                aLastValues = Fields.SaveValues()
                bFirst = False
            Loop

            If bFirst Then
                StartPage()
            Else
                Fields.RestoreValues(aLastValues)
                For i = aHeaders.Count - 1 To 0 Step -1
                    If i < aFooters.Count Then PrintSection(aFooters(i))
                Next
            End If
            If bCancel Then Exit Sub
            EndPage()
            For Each oDone As Global.DataDynamics.ActiveReports.Document.Page In Document.Pages
                For i = 0 To oDone.Lines.Count - 1
                    oDone.Lines(i) = oDone.Lines(i).Replace(sPageCountMark, Document.Pages.Count.ToString())
                Next
                For Each aCells() As String In oDone.Rows
                    For i = 0 To aCells.Length - 1
                        aCells(i) = aCells(i).Replace(sPageCountMark, Document.Pages.Count.ToString())
                    Next
                Next
            Next

            RaiseEvent ReportEnd(Me, EventArgs.Empty)
        End Sub

        ' Reads the whole data source into rows; without a data source FetchData alone gives the records.
        Private Sub LoadData()
            Dim oTable As DataTable = Nothing
            Dim i As Integer

            aRows = Nothing
            If DataSource Is Nothing Then
                Exit Sub
            ElseIf TypeOf DataSource Is Global.DataDynamics.ActiveReports.DataSources.OleDBDataSource Then
                aRows = CType(DataSource, Global.DataDynamics.ActiveReports.DataSources.OleDBDataSource).ReadRows(aNames)
            ElseIf TypeOf DataSource Is DataTable Then
                oTable = DataSource
            ElseIf TypeOf DataSource Is DataView Then
                oTable = CType(DataSource, DataView).ToTable()
            ElseIf TypeOf DataSource Is DataSet Then
                oTable = CType(DataSource, DataSet).Tables(0)
            Else
                Throw New ArgumentException("DataSource of type " & DataSource.GetType().Name & " can't be read")
            End If
            If Not oTable Is Nothing Then
                ReDim aNames(oTable.Columns.Count - 1)
                For i = 0 To aNames.Length - 1
                    aNames(i) = oTable.Columns(i).ColumnName
                Next
                aRows = New List(Of Object())
                For Each oRow As DataRow In oTable.Rows
                    aRows.Add(oRow.ItemArray)
                Next
            End If
            For i = 0 To aNames.Length - 1
                If Not aNames(i) Is Nothing Then Fields.Add(aNames(i))
            Next
        End Sub

        ' Moves to the next record and raises FetchData; True when there is none.
        Private Function Fetch() As Boolean
            Dim eArgs As New FetchEventArgs
            Dim i As Integer

            If aRows Is Nothing Then
                ' Unbound: the first record is there unless FetchData says EOF; later ones only when it says so.
                eArgs.EOF = (iFetch > 0)
            ElseIf iRow < aRows.Count Then
                For i = 0 To aNames.Length - 1
                    If Not aNames(i) Is Nothing Then Fields(aNames(i)).Value = aRows(iRow)(i)
                Next
                iRow = iRow + 1
                eArgs.EOF = False
            Else
                eArgs.EOF = True
            End If
            iFetch = iFetch + 1
            RaiseEvent FetchData(Me, eArgs)
            Return eArgs.EOF
        End Function

        ''' <summary>The value of a DataField: a field's name, or "= A + B - C" over fields.</summary>
        Friend Function DataValue(ByVal sDataField As String) As Object
            Dim sExpression As String
            Dim nTotal As Decimal = 0
            Dim nSign As Integer = 1
            Dim sTerm As String
            Dim oValue As Object

            If Not sDataField.TrimStart().StartsWith("=") Then
                Return If(Fields.Contains(sDataField), Fields(sDataField).Value, Nothing)
            End If
            sExpression = sDataField.TrimStart().Substring(1).Replace("-", " - ").Replace("+", " + ")
            For Each sTerm In sExpression.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                If sTerm = "+" Then
                    nSign = 1
                ElseIf sTerm = "-" Then
                    nSign = -1
                Else
                    If IsNumeric(sTerm) Then
                        oValue = sTerm
                    Else
                        oValue = Fields(sTerm).Value
                    End If
                    If Not oValue Is Nothing AndAlso Not IsDBNull(oValue) Then
                        nTotal = nTotal + nSign * CDec(oValue)
                    End If
                End If
            Next
            Return nTotal
        End Function

        ''' <summary>Fills a ReportInfo's FormatString: {RunDateTime:format}, {PageNumber}, {PageCount}.</summary>
        Friend Function ExpandInfo(ByVal sFormat As String) As String
            Dim iPage As Integer = Document.Pages.Count
            Return System.Text.RegularExpressions.Regex.Replace(sFormat, "\{(\w+)(?::([^}]*))?\}",
                Function(m As System.Text.RegularExpressions.Match) As String
                    Select Case m.Groups(1).Value
                        Case "RunDateTime"
                            Return dRunDateTime.ToString(If(m.Groups(2).Value = "", "G", m.Groups(2).Value))
                        Case "PageNumber"
                            Return iPage.ToString()
                        Case "PageCount"
                            Return sPageCountMark
                        Case Else
                            Return m.Value
                    End Select
                End Function)
        End Function

        Private Sub StartPage()
            oPage = New Global.DataDynamics.ActiveReports.Document.Page
            Document.Pages.Add(oPage)
            For Each oSummary As Summary In aSummaries
                oSummary.PageStarts()
            Next
            If Not oPageHeader Is Nothing Then PrintSection(oPageHeader)
            iBodyStart = oPage.Lines.Count
        End Sub

        Private Sub EndPage()
            If Not oPageFooter Is Nothing Then PrintSection(oPageFooter)
        End Sub

        Private Sub NextPage()
            EndPage()
            StartPage()
        End Sub

        ' Binds the section's controls to the fields and summaries, raises its events and writes what it shows.
        Private Sub PrintSection(ByVal oSection As Section)
            Dim oPrinted As New Global.DataDynamics.ActiveReports.Document.Page
            Dim bPageSection As Boolean = (oSection Is oPageHeader OrElse oSection Is oPageFooter)

            For Each oControl As ARControl In oSection.Controls
                If TypeOf oControl Is TextControl AndAlso Not String.IsNullOrEmpty(oControl.DataField) Then
                    If oControl.DataField.TrimStart().StartsWith("=") OrElse Fields.Contains(oControl.DataField) Then
                        CType(oControl, TextControl).Value = DataValue(oControl.DataField)
                    End If
                End If
            Next
            For Each oSummary As Summary In aSummaries
                If oSection.Controls.Contains(oSummary.Control) Then
                    If oSummary.Control.SummaryType = SummaryType.PageCount Then
                        oSummary.Control.Text = sPageCountMark
                    Else
                        oSummary.Control.Value = oSummary.Result
                    End If
                End If
            Next
            oSection.OnFormat()
            If bCancel OrElse Not oSection.Visible Then Exit Sub
            oSection.OnBeforePrint()
            Render(oSection, oPrinted)
            If Not bPageSection AndAlso oPage.Lines.Count > iBodyStart AndAlso oPage.Lines.Count + oPrinted.Lines.Count > iLinesPerPage - 2 Then
                NextPage()
            End If
            oPage.Lines.AddRange(oPrinted.Lines)
            oPage.Rows.AddRange(oPrinted.Rows)
            oSection.OnAfterPrint()
        End Sub

        ' Lays out the visible text of a section: controls at about the same height make one row,
        ' each placed at its column; a subreport's lines follow its row, indented to its place.
        Private Sub Render(ByVal oSection As Section, ByVal oPrinted As Global.DataDynamics.ActiveReports.Document.Page)
            Dim aControls As New List(Of ARControl)
            Dim i As Integer = 0

            For Each oControl As ARControl In oSection.Controls
                ' Lines and shapes are left out of the printed text in this stub, whereas
                ' ActiveReports draws them on the page.
                If oControl.Visible AndAlso (TypeOf oControl Is TextControl OrElse TypeOf oControl Is SubReport) Then
                    aControls.Add(oControl)
                End If
            Next
            aControls.Sort(Function(a As ARControl, b As ARControl) If(a.Top = b.Top, a.Left.CompareTo(b.Left), a.Top.CompareTo(b.Top)))

            Do While i < aControls.Count
                Dim nRowTop As Single = aControls(i).Top
                Dim aRow As New List(Of ARControl)
                Do While i < aControls.Count AndAlso aControls(i).Top < nRowTop + 0.1
                    aRow.Add(aControls(i))
                    i = i + 1
                Loop
                aRow.Sort(Function(a As ARControl, b As ARControl) a.Left.CompareTo(b.Left))

                Dim aLines As New List(Of System.Text.StringBuilder)
                Dim aCells As New List(Of String)
                Dim aSubs As New List(Of SubReport)
                For Each oControl As ARControl In aRow
                    If TypeOf oControl Is SubReport Then
                        aSubs.Add(oControl)
                        Continue For
                    End If
                    Dim sText As String = CType(oControl, TextControl).Display(Me)
                    ' This stub reads a control's Style only for text-align, and the report's
                    ' StyleSheet not at all; ActiveReports applies the whole style, fonts and
                    ' colours included.
                    Dim sStyle As String = CType(oControl, TextControl).Style.Replace(" ", "").ToLowerInvariant()
                    Dim aParts() As String = sText.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(CChar(vbLf))
                    aCells.Add(sText)
                    If sText = "" Then Continue For
                    For k As Integer = 0 To aParts.Length - 1
                        Dim iColumn As Integer = CInt(oControl.Left * nCharsPerInch)
                        Dim iWidth As Integer = CInt(oControl.Width * nCharsPerInch)
                        If sStyle.Contains("text-align:right") Then
                            iColumn = Math.Max(iColumn, iColumn + iWidth - aParts(k).Length)
                        ElseIf sStyle.Contains("text-align:center") Then
                            iColumn = Math.Max(iColumn, iColumn + (iWidth - aParts(k).Length) \ 2)
                        End If
                        If aLines.Count <= k Then aLines.Add(New System.Text.StringBuilder)
                        If aLines(k).Length > 0 AndAlso aLines(k).Length >= iColumn Then
                            aLines(k).Append(" "c)
                        Else
                            aLines(k).Append(" "c, iColumn - aLines(k).Length)
                        End If
                        aLines(k).Append(aParts(k))
                    Next
                Next
                If aLines.Count > 0 Then
                    For Each oLine As System.Text.StringBuilder In aLines
                        oPrinted.Lines.Add(oLine.ToString().TrimEnd())
                    Next
                    oPrinted.Rows.Add(aCells.ToArray())
                End If
                For Each oSub As SubReport In aSubs
                    If Not oSub.Report Is Nothing Then
                        Dim sIndent As New String(" "c, CInt(oSub.Left * nCharsPerInch))
                        oSub.Report.bAsSubReport = True
                        oSub.Report.Run()
                        For Each oSubPage As Global.DataDynamics.ActiveReports.Document.Page In oSub.Report.Document.Pages
                            For Each sLine As String In oSubPage.Lines
                                oPrinted.Lines.Add(If(sLine = "", "", sIndent & sLine))
                            Next
                            oPrinted.Rows.AddRange(oSubPage.Rows)
                        Next
                    End If
                Next
            Loop
        End Sub

        ''' <summary>One summary TextBox: sums or counts its DataField over the records of its group, page or report.</summary>
        Private Class Summary
            Public ReadOnly Control As TextBox
            Private nSum As Decimal
            Private iCount As Integer
            Private ReadOnly aSeen As New HashSet(Of String)

            Public Sub New(ByVal oControl As TextBox)
                Control = oControl
            End Sub

            Public Sub GroupStarts(ByVal sGroup As String)
                If String.Equals(Control.SummaryGroup, sGroup, StringComparison.OrdinalIgnoreCase) AndAlso (Control.SummaryType = SummaryType.SubTotal OrElse Control.SummaryRunning = SummaryRunning.Group) Then
                    Reset()
                End If
            End Sub

            Public Sub PageStarts()
                If Control.SummaryType = SummaryType.PageTotal AndAlso Control.SummaryRunning = SummaryRunning.None Then
                    Reset()
                End If
            End Sub

            Private Sub Reset()
                nSum = 0
                iCount = 0
                aSeen.Clear()
            End Sub

            Public Sub Add(ByVal oReport As ActiveReport)
                Dim oValue As Object = If(String.IsNullOrEmpty(Control.DataField), Nothing, oReport.DataValue(Control.DataField))
                Dim sDistinct As String = If(String.IsNullOrEmpty(Control.DistinctField), Control.DataField, Control.DistinctField)

                If Control.SummaryFunc = SummaryFunc.DSum OrElse Control.SummaryFunc = SummaryFunc.DCount Then
                    ' Distinct functions count each value of DistinctField once.
                    If Not aSeen.Add(Convert.ToString(oReport.DataValue(sDistinct))) Then Exit Sub
                End If
                If Control.SummaryFunc = SummaryFunc.DCount Then
                    iCount = iCount + 1
                ElseIf Not oValue Is Nothing AndAlso Not IsDBNull(oValue) Then
                    iCount = iCount + 1
                    If IsNumeric(oValue) Then nSum = nSum + CDec(oValue)
                End If
            End Sub

            Public ReadOnly Property Result As Object
                Get
                    If Control.SummaryFunc = SummaryFunc.Count OrElse Control.SummaryFunc = SummaryFunc.DCount Then
                        Return iCount
                    End If
                    Return nSum
                End Get
            End Property
        End Class
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.DataSources

    ''' <summary>An SQL query over an OLE DB connection, read through the program's Jet stand-in (stubs/Jet).</summary>
    Public Class OleDBDataSource
        Public Property ConnectionString As String = ""
        Public Property SQL As String = ""

        ' The column names (Nothing for a repeated name) and the rows.
        Friend Function ReadRows(ByRef aNames() As String) As List(Of Object())
            Dim oFactory As System.Data.Common.DbProviderFactory = JetStandIn.JetFactory.Instance
            Dim aRows As New List(Of Object())
            Dim aSeen As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Dim i As Integer

            Using oConnection As System.Data.Common.DbConnection = oFactory.CreateConnection()
                oConnection.ConnectionString = ConnectionString
                oConnection.Open()
                Using oCommand As System.Data.Common.DbCommand = oConnection.CreateCommand()
                    oCommand.CommandText = SQL
                    Using oReader As System.Data.Common.DbDataReader = oCommand.ExecuteReader()
                        ReDim aNames(oReader.FieldCount - 1)
                        For i = 0 To oReader.FieldCount - 1
                            If aSeen.Add(oReader.GetName(i)) Then aNames(i) = oReader.GetName(i)
                        Next
                        Do While oReader.Read()
                            Dim aValues(oReader.FieldCount - 1) As Object
                            oReader.GetValues(aValues)
                            aRows.Add(aValues)
                        Loop
                    End Using
                End Using
            End Using
            Return aRows
        End Function
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Document

    Public Enum PageOrientation
        [Default]
        Portrait
        Landscape
    End Enum

    Public Class Printer
        Public Property PrinterName As String = ""
    End Class

    ''' <summary>A printed page: its lines of text, and the texts of its controls row by row.</summary>
    Public Class Page
        Public ReadOnly Property Lines As New List(Of String)
        Public ReadOnly Property Rows As New List(Of String())
    End Class

    ''' <summary>What a report printed, page by page, as text.</summary>
    Public Class Document
        Public Property Name As String
        Public ReadOnly Property Pages As New List(Of Page)
        Public ReadOnly Property Printer As New Printer

        Public Sub New(ByVal sName As String)
            Name = sName
        End Sub

        ''' <summary>Lets go of the printed pages.</summary>
        Public Sub Dispose()
            Pages.Clear()
        End Sub

        ''' <summary>Prints the pages as plain text on the printer named in Printer, or the default one.</summary>
        Public Function Print(ByVal bShowPrintDialog As Boolean, ByVal bShowPrintProgressDialog As Boolean, ByVal bUsePrintingThread As Boolean) As Boolean
            Dim iPage As Integer = 0

            Using oPrint As New System.Drawing.Printing.PrintDocument
                oPrint.DocumentName = Name
                If Not String.IsNullOrEmpty(Printer.PrinterName) Then
                    oPrint.PrinterSettings.PrinterName = Printer.PrinterName
                End If
                If Not bShowPrintProgressDialog Then
                    oPrint.PrintController = New System.Drawing.Printing.StandardPrintController
                End If
                If bShowPrintDialog Then
                    Using oDialog As New System.Windows.Forms.PrintDialog
                        oDialog.Document = oPrint
                        If oDialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
                    End Using
                End If
                AddHandler oPrint.PrintPage,
                    Sub(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
                        DrawPage(e.Graphics, e.MarginBounds, iPage)
                        iPage = iPage + 1
                        e.HasMorePages = iPage < Pages.Count
                    End Sub
                If Pages.Count > 0 Then oPrint.Print()
            End Using
            Return True
        End Function

        ''' <summary>Draws one page's lines in a fixed-pitch font from the top left of the bounds.</summary>
        Friend Sub DrawPage(ByVal oGraphics As System.Drawing.Graphics, ByVal oBounds As System.Drawing.Rectangle, ByVal iPage As Integer)
            Using oFont As New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 8)
                Dim nY As Single = oBounds.Top
                For Each sLine As String In Pages(iPage).Lines
                    oGraphics.DrawString(sLine, oFont, System.Drawing.Brushes.Black, oBounds.Left, nY)
                    nY = nY + oFont.GetHeight(oGraphics)
                Next
            End Using
        End Sub

        ''' <summary>All pages as text, pages parted by the delimiter.</summary>
        Friend Function ToText(ByVal sPageDelimiter As String, ByVal bSuppressEmptyLines As Boolean) As String
            Dim oText As New System.Text.StringBuilder
            For i As Integer = 0 To Pages.Count - 1
                If i > 0 Then oText.Append(sPageDelimiter)
                For Each sLine As String In Pages(i).Lines
                    If Not (bSuppressEmptyLines AndAlso sLine.Trim() = "") Then
                        oText.Append(sLine).Append(vbCrLf)
                    End If
                Next
            Next
            Return oText.ToString()
        End Function
    End Class

End Namespace
