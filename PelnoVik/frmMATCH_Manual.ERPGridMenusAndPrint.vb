' Reads values from the current ERP grid row or the current payment by field name, handles the ERP
' grid's context-menu actions, and prints the form as a bitmap. The lookups and menu actions all
' act on the row in gridERP_row, except the post-adding menu, which uses the grid's current row.
' The menu actions hand their work to UpdateSpreads, which gets a column, a row, amounts and a tag
' that depends on sSpecial. Printing needs a strict order: show the print text box, capture the
' form into frmBitMap, then print, because the PrintPage handler draws only that stored bitmap.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports System.Windows.Forms

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    'Bitmap for Print memory
    Private Function GetValueFromGridERP(ByVal sColumnName As String, ByVal sInputValue As String) As String
        ' Returns Value raised from the ERP grid on a column
        Dim sReturnValue As String

        ' The field name is uppercased, so matching ignores case; a name with no case here returns
        ' an empty string. Cell values are converted to String implicitly because Option Strict is
        ' Off.
        Select Case sColumnName.ToUpper
            Case "AKONTOID"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_aKontoID).Value
            Case "AMOUNTDEBIT"
                ' The debit amount is the cell text with a minus sign in front, so a cell holding
                ' 150 gives "-150".
                sReturnValue = "-" & gridERP.Rows(gridERP_row).Cells(lCol_Amount).Value
            Case "AMOUNTCREDIT"
                'Check if it is a number
                If vbIsNumeric(sInputValue, "") Then
                    ' A numeric input less than ColumnCount is used as a column index into
                    ' the current row. Any other input falls back to the amount column.
                    If Not CInt(sInputValue) >= gridERP.ColumnCount Then 'Use column value
                        sReturnValue = gridERP.Rows(gridERP_row).Cells(CInt(sInputValue)).Value
                    Else
                        sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Amount).Value
                    End If
                Else
                    'Not numeric
                    sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Amount).Value
                End If
            Case "CURRENCY"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Currency).Value
            Case "CUSTOMERNO"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_CustomerNo).Value
            Case "DIM1"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Dim1).Value
            Case "DIM2"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Dim2).Value
            Case "DIM3"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Dim3).Value
            Case "DIM4"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Dim4).Value
            Case "DIM5"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Dim5).Value
            Case "DIM6"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Dim6).Value
            Case "DIM7"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Dim7).Value
            Case "DIM8"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Dim8).Value
            Case "DIM9"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Dim9).Value
            Case "DIM10"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_Dim10).Value
            Case "DISCOUNTAMOUNT"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_DiscountAmount).Value
            Case "EXTERNALCLIENTNO"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_ExternalClientNo).Value
            Case "INVOICENO"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value
            Case "MATCHID"
                ' Only the exact input "BB_CustomerNo" redirects MATCHID to the customer number;
                ' any other input reads the match ID column.
                Select Case sInputValue
                    Case "BB_CustomerNo"
                        sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_CustomerNo).Value
                    Case Else
                        sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_MatchID).Value
                End Select
            Case "MYFIELD"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_MyField).Value
            Case "MYFIELD2"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_MyField2).Value
            Case "MYFIELD3"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_MyField3).Value
            Case "NAME"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_ARName).Value
            Case "VENDORNO"
                sReturnValue = gridERP.Rows(gridERP_row).Cells(lCol_VendorNo).Value
            ' The input acts as a template in which placeholder tokens are replaced by values from
            ' the current row, e.g. "Ref BB_InvoiceNo" with invoice 1001 becomes "Ref 1001"; text
            ' without tokens is returned unchanged.
            Case "FREETEXT"
                ' Special with possibility for freetext;
                sReturnValue = sInputValue
                ' or existing values
                If sReturnValue.IndexOf("BB_CustomerNo", 0, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    sReturnValue = Replace(sReturnValue, "BB_CustomerNo", gridERP.Rows(gridERP_row).Cells(lCol_CustomerNo).Value, , , CompareMethod.Text)
                End If
                ' Unlike the customer-number check above, this check and the two after it use
                ' IndexOf without a comparison option, so they match the token's casing exactly,
                ' while the Replace itself ignores case.
                If sReturnValue.IndexOf("BB_InvoiceNo") > -1 Then
                    sReturnValue = Replace(sReturnValue, "BB_InvoiceNo", gridERP.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value, , , CompareMethod.Text)
                End If
                If sReturnValue.IndexOf("BB_ClientNo") > -1 Then
                    sReturnValue = Replace(sReturnValue, "BB_ClientNo", gridERP.Rows(gridERP_row).Cells(lCol_ExternalClientNo).Value, , , CompareMethod.Text)
                End If
                If sReturnValue.IndexOf("BB_Name") > -1 Then
                    sReturnValue = Replace(sReturnValue, "BB_Name", gridERP.Rows(gridERP_row).Cells(lCol_ARName).Value, , , CompareMethod.Text)
                End If

            Case Else
                sReturnValue = String.Empty

        End Select

        GetValueFromGridERP = sReturnValue

    End Function
    ''' <summary>
    ''' Returns a field of the current payment as text, keyed on the uppercased field name; unknown
    ''' names give an empty string.
    ''' </summary>
    Private Function GetValueFromPayment(ByVal sPaymentField As String) As String

        Select Case sPaymentField.ToUpper

            Case "AMOUNTDEBIT"
                ' The payment amount is stored in hundredths, so it is divided by 100 before
                ' formatting, and any dot in the result becomes a comma. Debit and credit give the
                ' same unsigned text here, unlike the grid lookup, which prefixes debit with a
                ' minus.
                GetValueFromPayment = Replace(ConvertFromAmountToString(oPayment.MON_InvoiceAmount / 100, "", ""), ".", ",")
            Case "AMOUNTCREDIT"
                GetValueFromPayment = Replace(ConvertFromAmountToString(oPayment.MON_InvoiceAmount / 100, "", ""), ".", ",")
            Case "CURRENCY"
                GetValueFromPayment = oPayment.MON_InvoiceCurrency
            Case "FREETEXT"
                ' The length test uses the trimmed notification text, but the cut is taken from
                ' the untrimmed text, limited to BtnSeekFree7 characters; every occurrence of
                ' BtnNote and BtnDeleteLine is then removed.
                If txtNotification.Text.Trim.Length > BtnSeekFree7 Then
                    GetValueFromPayment = Replace(Replace(txtNotification.Text.Substring(0, BtnSeekFree7), BtnNote, ""), BtnDeleteLine, "")
                Else
                    GetValueFromPayment = Replace(Replace(txtNotification.Text.Trim, BtnNote, ""), BtnDeleteLine, "")
                End If
            Case "NAME"
                ' bUseUltimateInfo picks the ultimate party's name instead of the ordinary name.
                If bUseUltimateInfo Then
                    GetValueFromPayment = oPayment.UltimateE_Name
                Else
                    GetValueFromPayment = oPayment.E_Name
                End If
            Case Else
                GetValueFromPayment = String.Empty

        End Select

    End Function
    ''' <summary>
    ''' Splits the selected ERP row so that only the amount matched so far is used, passing
    ''' UpdateSpreads a column, an amount and a tag chosen by sSpecial.
    ''' </summary>
    Public Sub mnuPartPaymentgridERP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPartPaymentgridERP.Click
        ' Make Partial payment
        Dim nSumDebit As Double
        Dim nSumCredit As Double
        Dim sKID As String = String.Empty

        ' For this special, the handler only copies the row's invoice number into row 1 of the
        ' matched grid, as both invoice and match ID, when that grid has more than three rows and
        ' the invoice column index is above 0; it then exits without calling UpdateSpreads.
        If sSpecial = "PRIRARA" Then
            If gridMatched.RowCount > 3 Then
                If lCol_InvoiceNo > 0 Then
                    ' set originalinvoice into blankline
                    gridMatched.Rows(1).Cells(lColMatchedInvoice).Value = gridERP.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value
                    gridMatched.Rows(1).Cells(lColMatchedMatchID).Value = gridERP.Rows(gridERP_row).Cells(lCol_InvoiceNo).Value
                End If
            End If
            Exit Sub
        End If

        nSumDebit = TotalDebit() ' summen av det som er avstemt pr nå
        nSumCredit = TotalCredit()

        ' Compares the row amount with the net matched amount (debit minus credit). Example:
        ' amount 1000, debit 600, credit 0 gives 400 > 0, so the first branch passes 600 with the
        ' PARTPAY tag; amount 500 against the same 600 gives the second branch.
        If CDbl(gridERP.Rows(gridERP_row).Cells(lCol_Amount).Value) - (nSumDebit - nSumCredit) > 0 Then
            If sSpecial = "BELSATRA" Then
                UpdateSpreads(lCol_Restbelop, gridERP_row, gridERP.Rows(gridERP_row).Cells(lCol_DiscountAmount).Value, gridERP.Rows(gridERP_row).Cells(lCol_DiscountAmount).Value, False, "Avdrag", False, False, "", 0, "", "")
            ElseIf sSpecial = "GARDAVEX" Then
                UpdateSpreads(lCol_DiscountAmount, gridERP_row, gridERP.Rows(gridERP_row).Cells(lCol_DiscountAmount).Value, gridERP.Rows(gridERP_row).Cells(lCol_DiscountAmount).Value, False, "Avdrag", False, False, "", 0, "", "")
            Else
                'XNET 23.01.2013
                UpdateSpreads(lCol_Amount, gridERP_row, nSumDebit - nSumCredit, gridERP.Rows(gridERP_row).Cells(lCol_Amount).Value, False, "", False, False, "PARTPAY", 0, "", "")
            End If
        Else
            ' In this branch the default case passes no PARTPAY tag, while SOLVETRO_INNBETALINGER
            ' still does; BELSATRA passes the remaining-amount cell instead of the discount cell
            ' used in the first branch.
            If sSpecial = "BELSATRA" Then
                UpdateSpreads(lCol_Restbelop, gridERP_row, gridERP.Rows(gridERP_row).Cells(lCol_Restbelop).Value, gridERP.Rows(gridERP_row).Cells(lCol_DiscountAmount).Value, False, "Avdrag", False, False, "", 0, "", "")
            ElseIf sSpecial = "GARDAVEX" Then
                UpdateSpreads(lCol_DiscountAmount, gridERP_row, gridERP.Rows(gridERP_row).Cells(lCol_DiscountAmount).Value, gridERP.Rows(gridERP_row).Cells(lCol_DiscountAmount).Value, False, "Avdrag", False, False, "", 0, "", "")
            Else
                If sSpecial = "SOLVETRO_INNBETALINGER" Then
                    ' 06.12.2018
                    'Must set PartPay also here (XNET)
                    UpdateSpreads(lCol_Amount, gridERP_row, nSumDebit - nSumCredit, gridERP.Rows(gridERP_row).Cells(lCol_Amount).Value, False, "", False, False, "PARTPAY", 0, "", "")
                Else
                    'XNET 23.01.2013
                    UpdateSpreads(lCol_Amount, gridERP_row, nSumDebit - nSumCredit, gridERP.Rows(gridERP_row).Cells(lCol_Amount).Value, False, "", False, False, "", 0, "", "")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Matches the selected ERP row through UpdateSpreads with column 1 and zero amounts; BELSATRA
    ''' also passes the "SaksKID" tag.
    ''' </summary>
    Public Sub mnuMatchItemgridERP_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuMatchItemgridERP.Click
        If sSpecial = "BELSATRA" Then
            UpdateSpreads(1, gridERP_row, 0, 0, False, "SaksKID", False, False, "", 0, "", "")
        Else
            UpdateSpreads(1, gridERP_row, 0, 0, False, "", False, False, "", 0, "", "")
        End If

        'XOKNET-394
        If bJumpToNextFromSetup Then
            ' When the setup asks to move on automatically, MatchItem runs only once debit and
            ' credit balance within 0.001, which absorbs floating-point rounding.
            If Math.Abs(TotalDebit() - TotalCredit()) < 0.001 Then
                'Kall oppdatering av sumfelt for kreditsiden og vis avstemmingsstatus
                MatchItem(False)
            End If

        End If


    End Sub

    Public Sub mnuAddRTVPost_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuAddRTVPost.Click
        ' The flag is raised only for the length of this UpdateSpreads call, so that it can tell
        ' the call came from the right-click menu; it is cleared right after.
        bEvdarelAddRTVPostCalledWithRightClick = True
        UpdateSpreads(0, gridERP.CurrentRow.Index, 0, 0, False, "", False, False, "", 0, "", "")
        bEvdarelAddRTVPostCalledWithRightClick = False
    End Sub

    ''' <summary>
    ''' Prints this form through frmPrint.
    ''' </summary>
    Private Sub mnuPrintForm_Click()
        ' print the form
        frmPrint(Me)
    End Sub

    Public Sub frmPrint(ByRef thisForm As Form)
        'Copy contents of the form to a bitmap and print it
        ' NB Also Screen-copys if colours that exceed bitcolorsettings, since copied
        ' as a bitmap!

        On Error GoTo errPrint

        ' The print text box must be shown before the capture so that the notification text is
        ' part of the bitmap.
        ShowtxtNotificationForPrint()

        ' Any earlier bitmap is disposed before being replaced, so repeated prints do not keep old
        ' images in memory.
        If frmBitMap IsNot Nothing Then frmBitMap.Dispose()
        ' The bitmap has the form's full outer size, and the whole form is drawn into it.
        frmBitMap = New Bitmap(Width, Height)
        'Making a DeepCopy of Form to BitMap
        Me.DrawToBitmap(frmBitMap, New Rectangle(0, 0, Width, Height))

        'Setting the PageOrientation to Landscape
        PrintDocument1.DefaultPageSettings.Landscape = True

        'Execute print
        PrintDocument1.Print()

        ' The print text box is hidden again after printing, so the form looks as it did before.
        HidetxtNotificationForPrint()
        Exit Sub

' On any error the print text box is still hidden, a localized message is shown, and the cursor is
' reset to the default.
errPrint:
        HidetxtNotificationForPrint()
        MsgBox(LRS(19715, "Print form", Nothing, Nothing), MsgBoxStyle.Exclamation)
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Draws the stored bitmap at the page origin at its own size, without scaling, and reports a
    ''' single page.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles PrintDocument1.PrintPage
        'the procedure will draw the image to fit on the paper
        Dim g As Graphics = e.Graphics
        g.DrawImage(frmBitMap, 0, 0)
        g.Dispose()
        e.HasMorePages = False
    End Sub
    ''' <summary>
    ''' Places the print text box at a fixed size and position and fills it with the current
    ''' notification text, for use during the capture in frmPrint.
    ''' </summary>
    Private Sub ShowtxtNotificationForPrint()

        Dim fPoint As New System.Drawing.PointF
        fPoint.X = 0.0F
        fPoint.Y = 0.45F

        txtNotificationForPrint.Enabled = True
        txtNotificationForPrint.Visible = True
        txtNotificationForPrint.Size = New System.Drawing.Size(308, 185)
        txtNotificationForPrint.Location = New System.Drawing.Point(4, 133)
        txtNotificationForPrint.Text = txtNotification.Text
    End Sub
    ''' <summary>
    ''' Hides and disables the print text box and clears its text, undoing
    ''' ShowtxtNotificationForPrint.
    ''' </summary>
    Private Sub HidetxtNotificationForPrint()

        txtNotificationForPrint.Enabled = False
        txtNotificationForPrint.Visible = False
        txtNotificationForPrint.Text = ""

    End Sub


End Class
