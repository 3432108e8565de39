' Lets the user pick which import profile groups to use, given a profile array that callers supply
' through SetProfileArray before the form loads. On load the form sets its captions and style and
' builds a three-column grid. It then queries the database for profile groups of non-export
' profiles and adds one row per group. In the array, column 3 holds a group ID and column 5 a
' "True"/"False" flag; groups without a "True" entry are shown grayed and cannot be checked. OK
' rewrites the flags from the checked rows, after which callers read DialogResult and
' GetProfileArray.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Friend Class frmVisma_SelectImportProfiles
    Inherits System.Windows.Forms.Form

#Region "API declarations"
    ''' <summary>
    ''' Passed through ColorTranslator.FromOle to gray out the names of rows whose check box is
    ''' read-only.
    ''' </summary>
    Private Const vbLightGray As Integer = &H808080
    Private Const vbGray As Integer = &HC0C0C0
    Private Declare Function DestroyCaret Lib "user32" () As Integer
#End Region

#Region "Properties and variables"
    ''' <summary>
    ''' Set to True by OK and to False by a confirmed Cancel; stays False if neither runs, and is
    ''' exposed through DialogResult.
    ''' </summary>
    Dim bContinue As Boolean
    ''' <summary>
    ''' Second dimension indexes profiles; SpreadFill and cmdOK only use column 3 (group ID) and
    ''' column 5 (selection flag as text).
    ''' </summary>
    Dim aProfileArray(,) As String
#End Region

    Private Sub frmVisma_SelectImportProfiles_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Call FormLRSCaptions(Me)
        Call FormVismaStyle(Me, "", 650)

        cmdOK.Enabled = True

        ' SpreadHeaders must run first, because SpreadFill builds each row with CreateCells, which
        ' takes its cells from the grid's columns.
        Call SpreadHeaders()
        Call SpreadFill()

    End Sub
    Private Sub SpreadHeaders()
        With gridProfiles
            ' Layout properties are only applied while the grid has no columns yet.
            .Rows.Clear()

            'Spreads grid properties are set here

            If .ColumnCount = 0 Then
                .ScrollBars = ScrollBars.Vertical
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .AllowUserToAddRows = False
                .RowHeadersVisible = False
                .BorderStyle = BorderStyle.FixedSingle
                .RowTemplate.Height = 18
                .BackgroundColor = Color.White
                .RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue
                .CellBorderStyle = DataGridViewCellBorderStyle.Single
                .ReadOnly = False
            End If

            'Add a check column and two text columns
            Dim oCol = New DataGridViewCheckBoxColumn
            With oCol
                .FlatStyle = FlatStyle.Standard
                .CellTemplate = New DataGridViewCheckBoxCell
                With .CellTemplate.Style
                    .BackColor = Color.Beige
                End With
                .Width = WidthFromSpreadToGrid(2)
                ' These values are what cmdOK compares against True when reading which rows are
                ' checked.
                .TrueValue = True
                .FalseValue = False
            End With
            .Columns.Add(oCol)

            'First text column has the profilegroup name
            Dim oTextCol = New DataGridViewTextBoxColumn
            With oTextCol
                .Width = WidthFromSpreadToGrid(24)
                .HeaderText = LRS(35017)
            End With
            .Columns.Add(oTextCol)


            'Last column is hidden and holds the ProfileGroupID
            oTextCol = New DataGridViewTextBoxColumn
            With oTextCol
                .Visible = False
            End With
            .Columns.Add(oTextCol)


        End With

    End Sub
    Private Sub SpreadFill()
        Dim oDal As valdeNia.DAL = Nothing

        Dim sSQL As String
        Dim sUID, sPWD, sBBDatabase, sSystemDatabase, sInstance As String
        Dim sEnterprise As String
        Dim sProfileName As String
        Dim iProfileGroupID As Short
        Dim bFoundMatch As Boolean
        Dim y As Short

        Dim oCmdLine As New VismaCommandLine
        Dim nFirstRow As Short = 0
        Dim nSelectedRows As Short = 0

        ' Any failure, such as the query, the ID conversion or UBound on an array never set, jumps
        ' to ErrorHandler, which closes the connection and raises error 30018.
        On Error GoTo ErrorHandler

        ' Fetch credentials from the VismaCommandLine-object
        sSystemDatabase = oCmdLine.SystemDatabase
        sBBDatabase = oCmdLine.BBDatabase
        sUID = oCmdLine.UID
        sPWD = oCmdLine.PWD
        sInstance = oCmdLine.Instance

        oCmdLine = Nothing

        ' GROUP BY gives one row per profile group that has at least one non-export profile with a
        ' matching format, sorted by name and then ID; the database name is inserted directly into
        ' the SQL text.
        sSQL = "SELECT P.ProfileGroupId, G.Name "
        sSQL = sSQL & "FROM " & sBBDatabase & ".dbo.bbProfile P, " & sBBDatabase & ".dbo.bbFormat F, " & sBBDatabase & ".dbo.bbProfileGroup G "
        sSQL = sSQL & "WHERE P.Export = 'False' AND P.FormatId = F.FormatID AND P.ProfileGroupID = G.ProfileGroupID "
        sSQL = sSQL & "GROUP BY G.Name, P.ProfileGroupId ORDER BY G.Name, P.ProfileGroupId"

        ' sEnterprise describes the current stage and becomes part of the error text if a later
        ' step fails.
        sEnterprise = "Starts ConnectToVismaBusinessDB"
        oDal = Start.ConnectToVismaBusinessDB(False, sEnterprise, True, "")

        oDal.SQL = sSQL

        ' Initiate integervariable with value -1 since if we sent 0 to DAL-layer
        ' this would trigger a runtimeoverflowexception 0 ==> ushort
        If oDal.Reader_Execute(-1) Then

            If oDal.Reader_HasRows Then
                With gridProfiles
                    .Rows.Clear()
                    Do While oDal.Reader_ReadRecord

                        ' A non-numeric ID or one above 32767 raises an error here and ends the
                        ' fill through ErrorHandler.
                        iProfileGroupID = CShort(oDal.Reader_GetString("ProfileGroupID", True))
                        sProfileName = oDal.Reader_GetString("Name", True)
                        bFoundMatch = False

                        ' Check whether the profilegroup is among the selected profiles
                        For y = 0 To UBound(aProfileArray, 2)
                            If aProfileArray(3, y) = iProfileGroupID And aProfileArray(5, y) = "True" Then
                                bFoundMatch = True
                                Exit For
                            End If
                        Next y

                        Dim oRow As DataGridViewRow = New DataGridViewRow
                        oRow.CreateCells(gridProfiles)
                        ' Every row starts unchecked; rows without a match get a read-only check
                        ' cell and gray text.
                        oRow.Cells(0).Value = False
                        If Not bFoundMatch Then
                            oRow.Cells(0).ReadOnly = True
                        Else
                            'First row selected in connected
                            If nFirstRow = 0 Then
                                nFirstRow = CShort(.RowCount)
                            End If
                            nSelectedRows = nSelectedRows + 1 'All rows selected in connected
                        End If
                        oRow.Cells(1).Value = oDal.Reader_GetString("Name", True)
                        oRow.Cells(1).ReadOnly = True
                        If Not bFoundMatch Then
                            oRow.Cells(1).Style.ForeColor = System.Drawing.ColorTranslator.FromOle(vbLightGray)
                        End If
                        oRow.Cells(2).Value = oDal.Reader_GetString("ProfileGroupID", True)
                        .Rows.Add(oRow)

                    Loop
                    'Make the only row that has a match checked
                    If nSelectedRows = 1 Then
                        .Rows(nFirstRow).Selected = True
                        .Rows(nFirstRow).Cells(0).Value = True
                    End If
                End With

            End If
        End If

        sEnterprise = "Closing Visma database"
        oDal.Close()
        oDal = Nothing

        Exit Sub

ErrorHandler:
        If Not oDal Is Nothing Then
            oDal.Close()
        End If
        oDal = Nothing
        ' The error is raised again with this form's source, the stage text, and the original
        ' number and description.
        If Not Err() Is Nothing Then
            Err.Raise(30018, "frmVisma_SelectImportProfiles.SpreadFill", sEnterprise & vbNewLine & Trim(Str(Err.Number)) + ": " + Err.Description)
        Else
            Err.Raise(30018, "frmVisma_SelectImportProfiles.SpreadFill", sEnterprise)
        End If

    End Sub
    ''' <summary>
    ''' Stores the caller's array through VB6.CopyArray. It must be called before the form loads,
    ''' because SpreadFill reads the array.
    ''' </summary>
    Sub SetProfileArray(ByRef aP As String(,))

        aProfileArray = CType(VB6.CopyArray(aP), String(,))

    End Sub
    ''' <summary>
    ''' Returns the array as cmdOK left it, with column 5 reflecting the checked rows.
    ''' </summary>
    Function GetProfileArray() As String(,)

        GetProfileArray = CType(VB6.CopyArray(Me.aProfileArray), String(,))

    End Function
    ''' <summary>
    ''' True after OK; False after a confirmed Cancel or if neither button completed.
    ''' </summary>
    Function DialogResult() As Boolean

        DialogResult = bContinue

    End Function

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim MsgBoxRes As MsgBoxResult

        ' Answering No leaves the form open and bContinue unchanged.
        MsgBoxRes = MsgBox(LRS(35135), MsgBoxStyle.YesNo, "Visma Payment (Pelnovik)")

        If MsgBoxRes = MsgBoxResult.Yes Then
            Me.Hide()
            bContinue = False
        End If

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim i As Short
        Dim y As Short
        Dim o As Short
        Dim bDontChangeProfiles As Boolean
        Dim bSelected As Boolean

        bDontChangeProfiles = False
        bContinue = True
        bSelected = False
        Me.Hide()

        'Reset all selections in the array
        For i = 0 To UBound(aProfileArray, 2)
            aProfileArray(5, i) = "False"
        Next i

        With Me.gridProfiles
            o = 0
            For i = 0 To .RowCount - 1
                If .Rows(i).Cells(0).Value = True Then
                    bSelected = True
                Else
                    bSelected = False
                End If
                If bSelected = True Then
                    'Find this profile in the array, flag it as selected
                    o = CShort(.Rows(i).Cells(2).Value)
                    For y = 0 To UBound(aProfileArray, 2)
                        If aProfileArray(3, y) = o Then
                            aProfileArray(5, y) = "True"
                        End If
                    Next y
                End If
            Next i
        End With 'gridProfiles

        bContinue = True

    End Sub

End Class
