' An ActiveReports subreport that prints one block of free text with an optional label. The text
' comes either from its bound data source or from values the host sets through write-only
' properties before running. FetchData decides for each record which source to use, toggles the
' label's visibility and sets the text colour from the grey flag. NoData records an empty result,
' which callers read back through EmptyReport.
Option Compare Text

Imports DataDynamics.ActiveReports
Imports System.Runtime.InteropServices.Marshal

Public Class rp_Sub_Freetext
    Dim bReportFromDatabase As Boolean
    Dim sText As String
    Dim oInvoice As Invoice
    Dim bEmptyReport As Boolean
    ''' <summary>
    ''' Counts FetchData calls; only the first call (value 0) inspects the Label column, so later
    ''' database records always hide the label.
    ''' </summary>
    Dim nCounter As Double
    Dim sLabel As String
    Dim bShowLabel As Boolean
    Dim bGrey As Boolean

    Public Sub SetColorToGrey(ByVal b As Boolean)
        bGrey = b
    End Sub
    Private Sub rp_Sub_Freetext_NoData(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.NoData
        bEmptyReport = True
    End Sub

    Private Sub rp_Sub_Freetext_FetchData(ByVal sender As Object, ByVal eArgs As DataDynamics.ActiveReports.ActiveReport.FetchEventArgs) Handles MyBase.FetchData
        If bReportFromDatabase Then
            If nCounter = 0 Then
                ' Under Option Compare Text this match ignores case, so the Label field is read
                ' only when the query text names it in any casing.
                If InStr(Me.DataSource.sql, "Label") > 0 Then
                    If Not Me.Fields("Label").Value Is Nothing Then
                        If Me.Fields("Label").Value.ToString().Length > 0 Then
                            txtLabel.Visible = True
                        Else
                            txtLabel.Visible = False
                        End If
                    Else
                        txtLabel.Visible = False
                    End If
                Else
                    txtLabel.Visible = False
                End If
                ' Both database branches pass Freetext through
                ' vb_Utils.RetrieveIllegalCharactersInString before the bound textbox shows it.
                Me.Fields("Freetext").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields("Freetext").Value)
            Else
                txtLabel.Visible = False
                Me.Fields("Freetext").Value = vb_Utils.RetrieveIllegalCharactersInString(Me.Fields("Freetext").Value)
            End If
        Else
            ' In the non-database path the label shows only after the Label setter received a
            ' non-empty string.
            If bShowLabel Then
                txtLabel.Value = sLabel
            Else
                txtLabel.Value = ""
                txtLabel.Visible = False
            End If
            txtFreetext.Value = sText
        End If
        If bGrey Then
            txtFreetext.ForeColor = Color.Gray
        Else
            txtFreetext.ForeColor = Color.Black
        End If
        nCounter += 1
    End Sub

    Public Sub New()
        bGrey = False
        ' This call is required by the designer.
        InitializeComponent()
        bGrey = False

        ' Add any initialization after the InitializeComponent() call.
        bReportFromDatabase = True
        sText = ""
        nCounter = 0
        bShowLabel = False
    End Sub
   
    Public WriteOnly Property ReportFromDatabase() As Boolean
        Set(ByVal value As Boolean)
            bReportFromDatabase = value
        End Set
    End Property
    Public WriteOnly Property Label() As String
        Set(ByVal value As String)
            sLabel = value
            ' Once true, bShowLabel stays true even if a later empty label is assigned.
            If Not vb_Utils.EmptyString(sLabel) Then
                bShowLabel = True
            End If
        End Set
    End Property
    Public WriteOnly Property Text() As String
        Set(ByVal value As String)
            sText = value
        End Set
    End Property
    Public WriteOnly Property Invoice() As Invoice
        Set(ByVal value As Invoice)
            oInvoice = value
        End Set
    End Property

    Public ReadOnly Property EmptyReport() As Boolean
        Get
            EmptyReport = bEmptyReport
        End Get
    End Property

End Class
