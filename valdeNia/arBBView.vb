' Shows a report document in a form built around the viewer control ARView, and adds export
' buttons and a close button to its toolbar. The caller passes the report object with SetDocument
' and may call SetPageOrientation_ToLandscape. Both only store state that the Load handler reads,
' so they must be called before the form is shown. On load the handler attaches the document,
' resizes the form for landscape, trims the toolbar and appends buttons whose Ids the ToolClick
' handler maps to the export methods. Each export method asks for a file name through the shared
' save dialog and writes the viewer's document in one format.
Option Compare Text
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports DataDynamics.ActiveReports.Viewer
Imports DataDynamics.ActiveReports.Toolbar
Imports DataDynamics.ActiveReports.Export.Pdf
Imports DataDynamics.ActiveReports.Export.Rtf
Imports DataDynamics.ActiveReports.Export.Html
Imports DataDynamics.ActiveReports.Export.Xls
Imports DataDynamics.ActiveReports.Export.Text
Imports DataDynamics.ActiveReports.Export.Tiff
Imports DataDynamics.ActiveReports

Public Class arBBView
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Held as Object, so rp.Document in the Load handler is resolved at run time; whatever is
    ''' passed must expose a Document property, or Load fails when it runs.
    ''' </summary>
    Private rp As Object
    Private bLandscape As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Only stores the reference. The viewer receives the document when the form loads, so calling
    ''' this after the form is shown does not change what is displayed.
    ''' </summary>
    Friend Sub SetDocument(ByVal o As Object)

        Me.rp = o

    End Sub

    ''' <summary>
    ''' Like SetDocument, this only takes effect if it is called before the form loads.
    ''' </summary>
    Friend Sub SetPageOrientation_ToLandscape()
        bLandscape = True
    End Sub

    Private Sub arView_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cmdTool As New DataDynamics.ActiveReports.Toolbar.Button
        Dim sepToolBar As New Separator
        Dim bmp As System.Drawing.Image
        Dim ils As ImageList

        ' Get the ImageList reference
        ils = ARView.Toolbar.Images

        '18.01.2010 - Added next ARView.Document line
        ARView.Document = rp.Document

        With Me
            .AutoScroll = True
            .AutoSize = True
            ' Landscape makes the form 1380 by 785 and the viewer 1300 by 785, so the form is 80
            ' pixels wider than the viewer. Portrait keeps the designer sizes, although AutoSize
            ' set above can still grow the form.
            If bLandscape Then
                Dim NewSize As New Size
                NewSize.Width = 1380
                NewSize.Height = 785
                Me.Size = NewSize

                NewSize.Width = 1300
                NewSize.Height = 785
                ARView.Size = NewSize
            End If

            ' Clear the captions of two tools near the end of the toolbar
            ARView.Toolbar.Tools(ARView.Toolbar.Tools.Count - 3).Caption = ""
            ' Captions are cleared before the removals below, so Count - 3 and Count - 4 refer to
            ' positions in the full toolbar; doing this afterwards would hit different tools.
            ARView.Toolbar.Tools(ARView.Toolbar.Tools.Count - 4).Caption = ""

            ' Remove the first two tools from the toolbar
            ARView.Toolbar.Tools.RemoveAt(1)
            ' Index 1 is removed before index 0 so that both of the first two tools go. With tools
            ' A, B, C, RemoveAt(1) drops B and RemoveAt(0) then drops A, while the reverse order
            ' would drop A and then C.
            ARView.Toolbar.Tools.RemoveAt(0)

            ' add a separator
            sepToolBar.Enabled = True
            sepToolBar.Id = 201
            ' Inserting at Count places the separator after every remaining built-in tool, so the
            ' new buttons follow it.
            ARView.Toolbar.Tools.Insert(ARView.Toolbar.Tools.Count, sepToolBar)
            sepToolBar = Nothing

            bmp = My.Resources.PDFFile_8
            ' Each image is added to the ImageList just before its button is set up, so ImageIndex
            ' = Count - 1 picks that image. For example, with 20 images already in the list, the
            ' PDF image becomes index 20. Setting the index before adding the image would point at
            ' the previous image.
            ils.Images.Add(bmp)

            ' add an export to PDF button
            cmdTool.ImageIndex = ils.Images.Count - 1
            ' Ids 101 to 107 are the values arView_ToolClick switches on, so a changed Id here
            ' needs the same change there.
            cmdTool.Id = 101
            cmdTool.ButtonStyle = 2
            cmdTool.Caption = "&PDF"
            cmdTool.ToolTip = "Export To PDF"
            ARView.Toolbar.Tools.Add(cmdTool)
            bmp = Nothing
            cmdTool = Nothing

            bmp = My.Resources.HTML
            ils.Images.Add(bmp)

            cmdTool = New DataDynamics.ActiveReports.Toolbar.Button()
            cmdTool.ImageIndex = ils.Images.Count - 1
            cmdTool.Id = 102
            cmdTool.ButtonStyle = 2
            cmdTool.Caption = "&HTML"
            cmdTool.ToolTip = "Export To HTML"
            ARView.Toolbar.Tools.Add(cmdTool)
            bmp = Nothing
            cmdTool = Nothing


            bmp = My.Resources.MSWord
            ils.Images.Add(bmp)

            cmdTool = New DataDynamics.ActiveReports.Toolbar.Button()
            cmdTool.ImageIndex = ils.Images.Count - 1
            cmdTool.Id = 103
            cmdTool.ButtonStyle = 2
            cmdTool.Caption = "&RTF"
            cmdTool.ToolTip = "Export To RTF"
            ARView.Toolbar.Tools.Add(cmdTool)
            bmp = Nothing
            cmdTool = Nothing


            bmp = My.Resources.MSExcel
            ils.Images.Add(bmp)

            cmdTool = New DataDynamics.ActiveReports.Toolbar.Button()
            cmdTool.ImageIndex = ils.Images.Count - 1
            cmdTool.Id = 104
            cmdTool.ButtonStyle = 2
            cmdTool.Caption = "&Excel"
            cmdTool.ToolTip = "Export To Excel"
            ARView.Toolbar.Tools.Add(cmdTool)
            bmp = Nothing
            cmdTool = Nothing

            bmp = My.Resources.Text
            ils.Images.Add(bmp)

            cmdTool = New DataDynamics.ActiveReports.Toolbar.Button()
            cmdTool.ImageIndex = ils.Images.Count - 1
            cmdTool.Id = 105
            cmdTool.ButtonStyle = 2
            cmdTool.Caption = "&Text"
            cmdTool.ToolTip = "Export To Text"
            ARView.Toolbar.Tools.Add(cmdTool)
            bmp = Nothing
            cmdTool = Nothing

            bmp = My.Resources.Tiff
            ils.Images.Add(bmp)

            cmdTool = New DataDynamics.ActiveReports.Toolbar.Button()
            cmdTool.ImageIndex = ils.Images.Count - 1
            cmdTool.Id = 106
            cmdTool.ButtonStyle = 2
            cmdTool.Caption = "T&IFF"
            cmdTool.ToolTip = "Export To Tiff"
            ARView.Toolbar.Tools.Add(cmdTool)

            bmp = My.Resources.DOOREXI1
            ils.Images.Add(bmp)

            ' add a close button
            cmdTool = New DataDynamics.ActiveReports.Toolbar.Button()
            cmdTool.ImageIndex = ils.Images.Count - 1
            cmdTool.Id = 107
            cmdTool.ButtonStyle = 2
            cmdTool.Caption = ""
            ' The tooltip text comes from LRS with every ampersand removed, so a mnemonic marker
            ' does not show up literally. The button has no caption, only its image.
            cmdTool.ToolTip = Replace(LRS(55007, Nothing, Nothing, Nothing), "&", "")
            ARView.Toolbar.Tools.Add(cmdTool)
            bmp = Nothing
            cmdTool = Nothing

        End With
    End Sub
    Private Sub arView_ToolClick(ByVal sender As Object, ByVal e As DataDynamics.ActiveReports.Toolbar.ToolClickEventArgs) Handles ARView.ToolClick
        ' Built-in viewer tools and the separator carry other Ids, and this handler takes no
        ' action for them.
        Select Case e.Tool.Id

            Case 107 '"E&nd"
                tbEnd()

            Case 101 'PDF
                tbPDFExport()

            Case 102 'HTML
                tbHTMLExport()

            Case 103 'RTF
                tbRTFExport()

            Case 104 'Excel
                tbExcelExport()

            Case 105 'Text
                tbTextExport()

            Case 106 'TIFF
                tbTIFFExport()

        End Select
    End Sub
    Private Sub tbEnd()

        ' Closing a form shown modally keeps the form and its document alive for the caller to show
        ' again or dispose.
        Me.Close()

    End Sub
    Private Sub tbPDFExport()
        Dim p As New PdfExport

        p = New PdfExport()

        ' Clearing FileName before ShowDialog means a cancelled dialog leaves it empty, so nothing
        ' is exported; the dialog's result itself is not checked. The dialog is shared by all the
        ' exports, so each one resets Filter and DefaultExt.
        dlgFileNameSave.FileName = ""
        dlgFileNameSave.Filter = "Portable Document Format (*.pdf)|*.pdf"
        ' DefaultExt is appended when the user types a name with no extension.
        dlgFileNameSave.DefaultExt = ".pdf"
        dlgFileNameSave.ShowDialog()
        If dlgFileNameSave.FileName <> "" Then

            ' Writes the document currently in the viewer, which is the one assigned on load. An
            ' exception from Export is not caught here and propagates to the ToolClick handler.
            p.Export(ARView.Document, dlgFileNameSave.FileName)
        End If

        p = Nothing
    End Sub
    ''' <summary>
    ''' Same steps as tbPDFExport, using the HTML filter with .htm as the default extension.
    ''' </summary>
    Private Sub tbHTMLExport()
        Dim h As New HtmlExport

        h = New HtmlExport()

        dlgFileNameSave.FileName = ""
        dlgFileNameSave.Filter = "HTML Format (*.htm)|*.htm"
        dlgFileNameSave.DefaultExt = ".htm"
        dlgFileNameSave.ShowDialog()
        If dlgFileNameSave.FileName <> "" Then

            h.Export(ARView.Document, dlgFileNameSave.FileName)
        End If
        h = Nothing
    End Sub
    ''' <summary>
    ''' Same steps as tbPDFExport, using the RTF filter and extension.
    ''' </summary>
    Private Sub tbRTFExport()
        Dim RTF As New RtfExport

        RTF = New RtfExport()

        dlgFileNameSave.FileName = ""
        dlgFileNameSave.Filter = "Richt Text Format (*.rtf)|*.rtf"
        dlgFileNameSave.DefaultExt = ".rtf"
        dlgFileNameSave.ShowDialog()
        If dlgFileNameSave.FileName <> "" Then

            RTF.Export(ARView.Document, dlgFileNameSave.FileName)
        End If
        RTF = Nothing
    End Sub
    ''' <summary>
    ''' Same steps as tbPDFExport, using the .xls filter and extension.
    ''' </summary>
    Private Sub tbExcelExport()
        Dim Xls As New XlsExport

        Xls = New XlsExport()

        dlgFileNameSave.FileName = ""
        dlgFileNameSave.Filter = "Microsoft Excel Format (*.xls)|*.xls"
        dlgFileNameSave.DefaultExt = ".xls"
        dlgFileNameSave.ShowDialog()
        If dlgFileNameSave.FileName <> "" Then
            Xls.Export(ARView.Document, dlgFileNameSave.FileName)
        End If
        Xls = Nothing
    End Sub
    ''' <summary>
    ''' Same steps as tbPDFExport, using the plain text filter and .txt.
    ''' </summary>
    Private Sub tbTextExport()

        Dim Txt As New TextExport

        Txt = New TextExport

        dlgFileNameSave.FileName = ""
        dlgFileNameSave.Filter = "Text Format (*.txt)|*.txt"
        dlgFileNameSave.DefaultExt = ".txt"
        dlgFileNameSave.ShowDialog()
        If dlgFileNameSave.FileName <> "" Then

            Txt.Export(ARView.Document, dlgFileNameSave.FileName)
        End If
        Txt = Nothing

    End Sub
    ''' <summary>
    ''' Same steps as tbPDFExport, using the TIFF filter and .tif.
    ''' </summary>
    Private Sub tbTIFFExport()

        Dim Tif As New TiffExport

        Tif = New TiffExport

        dlgFileNameSave.FileName = ""
        dlgFileNameSave.Filter = "Tagged Image File Format  (*.tif)|*.tif"
        dlgFileNameSave.DefaultExt = ".tif"
        dlgFileNameSave.ShowDialog()
        If dlgFileNameSave.FileName <> "" Then

            Tif.Export(ARView.Document, dlgFileNameSave.FileName)
        End If
        Tif = Nothing

    End Sub
End Class
