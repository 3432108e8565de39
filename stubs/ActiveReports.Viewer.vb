' Stand-in for the preview control of the ActiveReports engine (DataDynamics.ActiveReports.Viewer
' and .Toolbar, not to be had here): a WinForms control with a tool bar over a read-only text box
' that shows the stand-in Document one page at a time. Its own tools print and turn the pages; a
' click on any tool is handed to ToolClick.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Namespace DataDynamics.ActiveReports.Toolbar

    Public Class Tool
        Public Property Id As Integer
        Public Property Caption As String = ""
        Public Property ToolTip As String = ""
        Public Property ImageIndex As Integer = -1
        Public Property ButtonStyle As Integer
        Public Property Enabled As Boolean = True
    End Class

    Public Class Button
        Inherits Tool
    End Class

    Public Class Separator
        Inherits Tool
    End Class

    Public Class ToolClickEventArgs
        Inherits EventArgs

        Public ReadOnly Property Tool As Tool

        Public Sub New(ByVal oTool As Tool)
            Tool = oTool
        End Sub
    End Class

    ''' <summary>The tools of a tool bar; each change is shown at once.</summary>
    Public Class ToolsCollection
        Inherits System.Collections.ObjectModel.Collection(Of Tool)

        Friend Event Changed()

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As Tool)
            MyBase.InsertItem(index, item)
            RaiseEvent Changed()
        End Sub

        Protected Overrides Sub RemoveItem(ByVal index As Integer)
            MyBase.RemoveItem(index)
            RaiseEvent Changed()
        End Sub

        Protected Overrides Sub SetItem(ByVal index As Integer, ByVal item As Tool)
            MyBase.SetItem(index, item)
            RaiseEvent Changed()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            RaiseEvent Changed()
        End Sub
    End Class

End Namespace

Namespace DataDynamics.ActiveReports.Viewer

    Public Enum DisplayUnits
        Inches
    End Enum

    Public Enum ViewType
        Normal
    End Enum

    Public Class ReportViewSettings
        Public Property CurrentPage As Integer
        Public Property DisplayUnits As DisplayUnits
        Public Property MultiplePageCols As Integer
        Public Property MultiplePageRows As Integer
        Public Property ViewType As ViewType
    End Class

    Public Class TableOfContentsSettings
        Public Property Text As String = ""
        Public Property Width As Integer
    End Class

    ''' <summary>The viewer's tool bar: its tools, the images they show and its font.</summary>
    Public Class ViewerToolbar
        Friend ReadOnly Strip As New ToolStrip
        Public ReadOnly Property Images As New ImageList
        Public ReadOnly Property Tools As New Global.DataDynamics.ActiveReports.Toolbar.ToolsCollection

        Public Property Font As Font
            Get
                Return Strip.Font
            End Get
            Set(ByVal value As Font)
                Strip.Font = value
            End Set
        End Property
    End Class

    Public Class Viewer
        Inherits UserControl

        ' The viewer's own tools.
        Private Const iToolFirst As Integer = 1
        Private Const iToolPrint As Integer = 2
        Private Const iToolPrevious As Integer = 3
        Private Const iToolNext As Integer = 4

        Private oDocument As Global.DataDynamics.ActiveReports.Document.Document
        Private ReadOnly oText As New System.Windows.Forms.TextBox

        Public Event ToolClick(ByVal sender As Object, ByVal e As Global.DataDynamics.ActiveReports.Toolbar.ToolClickEventArgs)

        ''' <summary>
        ''' Of these settings, only CurrentPage and the tool bar are read in this stub, and
        ''' TabTitleLength is only stored; in the ActiveReports viewer they change what the viewer
        ''' shows.
        ''' </summary>
        Public ReadOnly Property ReportViewer As New ReportViewSettings
        Public ReadOnly Property TableOfContents As New TableOfContentsSettings
        Public ReadOnly Property Toolbar As New ViewerToolbar
        Public Property TabTitleLength As Integer

        ''' <summary>
        ''' This stub shows each page as plain text in a read-only text box and starts with only
        ''' four tools of its own, whereas the ActiveReports viewer draws the rendered pages and has
        ''' a fuller default tool bar with zoom and find.
        ''' </summary>
        Public Sub New()
            oText.Multiline = True
            oText.ReadOnly = True
            oText.ScrollBars = ScrollBars.Both
            oText.WordWrap = False
            oText.Font = New Font(FontFamily.GenericMonospace, 9)
            oText.Dock = DockStyle.Fill
            Toolbar.Strip.Dock = DockStyle.Top
            Toolbar.Strip.ImageList = Toolbar.Images
            Controls.Add(oText)
            Controls.Add(Toolbar.Strip)
            AddHandler Toolbar.Tools.Changed, AddressOf ShowTools
            Toolbar.Tools.Add(New Global.DataDynamics.ActiveReports.Toolbar.Button With {.Id = iToolFirst, .Caption = "|<", .ToolTip = "First page"})
            Toolbar.Tools.Add(New Global.DataDynamics.ActiveReports.Toolbar.Separator)
            Toolbar.Tools.Add(New Global.DataDynamics.ActiveReports.Toolbar.Button With {.Id = iToolPrint, .Caption = "Print", .ToolTip = "Print"})
            Toolbar.Tools.Add(New Global.DataDynamics.ActiveReports.Toolbar.Button With {.Id = iToolPrevious, .Caption = "<", .ToolTip = "Previous page"})
            Toolbar.Tools.Add(New Global.DataDynamics.ActiveReports.Toolbar.Button With {.Id = iToolNext, .Caption = ">", .ToolTip = "Next page"})
        End Sub

        Public Property Document As Global.DataDynamics.ActiveReports.Document.Document
            Get
                Return oDocument
            End Get
            Set(ByVal value As Global.DataDynamics.ActiveReports.Document.Document)
                oDocument = value
                ReportViewer.CurrentPage = 0
                ShowPage()
            End Set
        End Property

        Private Sub ShowPage()
            If oDocument Is Nothing OrElse oDocument.Pages.Count = 0 Then
                oText.Text = ""
            Else
                ReportViewer.CurrentPage = Math.Max(0, Math.Min(ReportViewer.CurrentPage, oDocument.Pages.Count - 1))
                oText.Text = String.Join(vbCrLf, oDocument.Pages(ReportViewer.CurrentPage).Lines)
            End If
        End Sub

        ' Builds the tool strip again from Toolbar.Tools.
        Private Sub ShowTools()
            Toolbar.Strip.Items.Clear()
            For Each oTool As Global.DataDynamics.ActiveReports.Toolbar.Tool In Toolbar.Tools
                If TypeOf oTool Is Global.DataDynamics.ActiveReports.Toolbar.Separator Then
                    Toolbar.Strip.Items.Add(New ToolStripSeparator)
                Else
                    ' A tool with neither caption nor image shows its tool tip.
                    Dim oItem As New ToolStripButton(If(oTool.Caption = "" AndAlso oTool.ImageIndex < 0, oTool.ToolTip, oTool.Caption)) With {.ToolTipText = oTool.ToolTip, .Enabled = oTool.Enabled, .Tag = oTool}
                    If oTool.ImageIndex >= 0 Then oItem.ImageIndex = oTool.ImageIndex
                    AddHandler oItem.Click, AddressOf Tool_Click
                    Toolbar.Strip.Items.Add(oItem)
                End If
            Next
        End Sub

        Private Sub Tool_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim oTool As Global.DataDynamics.ActiveReports.Toolbar.Tool = CType(sender, ToolStripItem).Tag
            Select Case oTool.Id
                Case iToolFirst
                    ReportViewer.CurrentPage = 0
                    ShowPage()
                Case iToolPrint
                    If Not oDocument Is Nothing Then oDocument.Print(True, False, False)
                Case iToolPrevious
                    ReportViewer.CurrentPage = ReportViewer.CurrentPage - 1
                    ShowPage()
                Case iToolNext
                    ReportViewer.CurrentPage = ReportViewer.CurrentPage + 1
                    ShowPage()
            End Select
            RaiseEvent ToolClick(Me, New Global.DataDynamics.ActiveReports.Toolbar.ToolClickEventArgs(oTool))
        End Sub
    End Class

End Namespace
