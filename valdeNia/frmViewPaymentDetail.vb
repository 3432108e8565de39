' Shows the public properties of one Batch, Payment or Invoice object as Name/Value rows in
' GridPaymentDetail, read at run time through reflection. A caller first hands the object to the
' form with PassBatch, PassPayment or PassInvoice and then calls the matching Fill_ method, which
' reads the field set earlier. Each Fill_ method rebuilds the grid through gridViewDetailConstruct
' and adds rows through gridViewDetailMakeRow. The print button sends whatever the grid holds to
' DGVPrinter.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Windows.Forms

Imports DGVPrinterHelper

Public Class frmViewPaymentDetail
    Inherits System.Windows.Forms.Form

    Dim oBabelFiles As BabelFiles
    Dim oBatch As Batch
    Dim oPayment As Payment
    Dim oInvoice As Invoice


    ''' <summary>
    ''' Runs on form load and only applies the form styling and captions; the grid content comes
    ''' from a later Fill_ call.
    ''' </summary>
    Private Sub frmViewPaymentDetail_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        FormvbStyle(Me, "dollar.jpg", 500, 110)
        FormLRSCaptions(Me)
    End Sub
    Public Sub SetBabelFilesInViewPayment(ByRef NewVal As BabelFiles)
        oBabelFiles = NewVal
    End Sub

    Public Sub PassBatch(ByVal obj As Batch)
        oBatch = obj
    End Sub
    Public Sub PassPayment(ByVal obj As Payment)
        oPayment = obj
    End Sub
    Public Sub PassInvoice(ByVal obj As Invoice)
        oInvoice = obj
    End Sub

    ''' <summary>
    ''' PassBatch must be called first, because GetValue reads each instance property from oBatch
    ''' and cannot read from a Nothing target.
    ''' </summary>
    Public Sub Fill_gridBatchDetail()

        Dim sTmp As Object
        Dim props() As System.Reflection.PropertyInfo = GetType(Batch).GetProperties()
        gridViewDetailConstruct(GridPaymentDetail)

        For Each prop As System.Reflection.PropertyInfo In props
            ' An indexed property needs index arguments to be read, so it gets an "<array>" row
            ' without reading its value; such rows skip the MATCH/VB_ name filter below.
            If prop.GetIndexParameters().Length = 0 Then
                ' Property names beginning with MATCH or VB_ get no row, in any letter case
                ' because both sides are upper-cased, so "MatchId" is skipped.
                If UCase(Microsoft.VisualBasic.Left(prop.Name, 5)) <> "MATCH" And UCase(Microsoft.VisualBasic.Left(prop.Name, 3)) <> "VB_" Then
                    ' Value of Property in *this* instance 
                    sTmp = prop.GetValue(oBatch, Nothing)
                    ' Null values are shown as "<Nothing>", since calling ToString on them would
                    ' fail.
                    If sTmp Is Nothing Then
                        gridViewDetailMakeRow(GridPaymentDetail, prop.Name, prop.PropertyType.ToString, "<Nothing>")
                    Else
                        gridViewDetailMakeRow(GridPaymentDetail, prop.Name, prop.PropertyType.ToString, sTmp.ToString)
                    End If
                End If
            Else
                gridViewDetailMakeRow(GridPaymentDetail, prop.Name, prop.PropertyType.ToString, "<array>")
            End If
            prop = Nothing
        Next
        ' Selects the second row, so the object type must yield at least two rows or this index
        ' throws.
        Me.GridPaymentDetail.Rows(1).Selected = True

    End Sub
    ''' <summary>
    ''' Same steps as Fill_gridBatchDetail, reading from oPayment, which PassPayment must set first.
    ''' </summary>
    Public Sub Fill_gridPaymentDetail()

        Dim sTmp As Object
        Dim props() As System.Reflection.PropertyInfo = GetType(Payment).GetProperties()
        gridViewDetailConstruct(GridPaymentDetail)

        For Each prop As System.Reflection.PropertyInfo In props
            If prop.GetIndexParameters().Length = 0 Then
                If UCase(Microsoft.VisualBasic.Left(prop.Name, 5)) <> "MATCH" And UCase(Microsoft.VisualBasic.Left(prop.Name, 3)) <> "VB_" Then
                    ' Value of Property in *this* instance 
                    sTmp = prop.GetValue(oPayment, Nothing)
                    If sTmp Is Nothing Then
                        gridViewDetailMakeRow(GridPaymentDetail, prop.Name, prop.PropertyType.ToString, "<Nothing>")
                    Else
                        gridViewDetailMakeRow(GridPaymentDetail, prop.Name, prop.PropertyType.ToString, sTmp.ToString)
                    End If
                End If
            Else
                gridViewDetailMakeRow(GridPaymentDetail, prop.Name, prop.PropertyType.ToString, "<array>")
            End If
            prop = Nothing
        Next
        Me.GridPaymentDetail.Rows(1).Selected = True

    End Sub
    ''' <summary>
    ''' Same steps as Fill_gridBatchDetail, reading from oInvoice, which PassInvoice must set first.
    ''' </summary>
    Public Sub Fill_gridInvoiceDetail()

        Dim sTmp As Object
        Dim props() As System.Reflection.PropertyInfo = GetType(Invoice).GetProperties()
        gridViewDetailConstruct(GridPaymentDetail)

        For Each prop As System.Reflection.PropertyInfo In props
            If prop.GetIndexParameters().Length = 0 Then
                If UCase(Microsoft.VisualBasic.Left(prop.Name, 5)) <> "MATCH" And UCase(Microsoft.VisualBasic.Left(prop.Name, 3)) <> "VB_" Then
                    ' Value of Property in *this* instance 
                    sTmp = prop.GetValue(oInvoice, Nothing)
                    If sTmp Is Nothing Then
                        gridViewDetailMakeRow(GridPaymentDetail, prop.Name, prop.PropertyType.ToString, "<Nothing>")
                    Else
                        gridViewDetailMakeRow(GridPaymentDetail, prop.Name, prop.PropertyType.ToString, sTmp.ToString)
                    End If
                End If
            Else
                gridViewDetailMakeRow(GridPaymentDetail, prop.Name, prop.PropertyType.ToString, "<array>")
            End If
            prop = Nothing
        Next
        Me.GridPaymentDetail.Rows(1).Selected = True

    End Sub

    ''' <summary>
    ''' sType is received but not written; only the name and value go into the two columns built by
    ''' gridViewDetailConstruct.
    ''' </summary>
    Private Sub gridViewDetailMakeRow(ByVal grid As DataGridView, ByVal sName As String, ByVal sType As String, ByVal sValue As String)
        With grid
            .Rows.Add()
            ' Because AllowUserToAddRows is False there is no blank new-row placeholder, so
            ' RowCount - 1 is the row just added.
            .Rows(.RowCount - 1).Cells(0).Value = sName ' Field.Name 
            .Rows(.RowCount - 1).Cells(1).Value = sValue 'Field.Value 
        End With
    End Sub
    ''' <summary>
    ''' Called at the start of every fill so that the grid never keeps rows from an earlier object.
    ''' </summary>
    Private Sub gridViewDetailConstruct(ByVal grid As DataGridView)
        ' ------------ 1 ------------- 
        ' Set default properties 

        Dim col0 As DataGridViewTextBoxColumn
        With grid
            ' Removing all columns also drops existing rows, so the grid starts empty before the
            ' two columns are added again.
            .Columns.Clear()
            .ScrollBars = ScrollBars.Both
            ' Needed so that gridViewDetailMakeRow can address the last row as the one it just
            ' added.
            .AllowUserToAddRows = False
            .RowHeadersVisible = False
            .RowHeadersWidth = 60
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            .BorderStyle = BorderStyle.None
            .RowTemplate.Height = 18
            .BackgroundColor = Color.White
            .CellBorderStyle = DataGridViewCellBorderStyle.Single
            .RowsDefaultCellStyle.SelectionBackColor = Color.LightBlue
            .AutoSize = False
            .ReadOnly = True
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            ' Define columns: 
            col0 = New DataGridViewTextBoxColumn
            col0.HeaderText = "Name"
            col0.Width = 200
            .Columns.Add(col0)

            col0 = New DataGridViewTextBoxColumn
            col0.HeaderText = "Value"
            col0.Width = 400
            .Columns.Add(col0)

        End With

    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.Close()
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        ' Declared As Object under Option Strict Off, so the member names below are bound late and
        ' a wrong name fails only when the button is clicked.
        Dim MyPrinter As Object = New DGVPrinter

        With MyPrinter
            .Title = LRS(60002)
            .SubTitle = Me.Text
            .SubTitleFormatFlags = StringFormatFlags.LineLimit Or StringFormatFlags.NoClip
            .PageNumbers = True
            .PageNumberInHeader = False
            .PorportionalColumns = True
            .HeaderCellAlignment = StringAlignment.Near
            .Footer = "PelnoVik - Northwind Systems AS"
            .FooterSpacing = 15
            ' Prints the grid exactly as the last Fill_ call left it.
            .PrintDataGridView(GridPaymentDetail)
        End With
    End Sub
End Class
