' Lists every payment from the collection passed to SetBabelFiles and lets the user edit the free
' text on each payment's first invoice. SetBabelFiles must run before the form loads, because Load
' walks the files, batches and payments to fill lstPayments. Load also builds aIndexes, which maps
' each list row to the three indexes of its payment. Each selection change first writes txtText
' back into the payment shown before, then loads the newly chosen one, so the three index fields
' always name the payment on screen. cmdContinue runs that same save before hiding the form.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmEvtafenTreasury
	Inherits System.Windows.Forms.Form
	
    ''' <summary>
    ''' Three rows with one column per list row, in list order: row 0 holds the file index, row 1
    ''' the batch index and row 2 the payment index.
    ''' </summary>
    Dim aIndexes(,) As Long
    Dim oBabelFiles As valdeNia.BabelFiles
    Dim oBabelFile As valdeNia.BabelFile
    Dim oBatch As valdeNia.Batch
    Dim oPayment As valdeNia.Payment
    Dim oFreetext As valdeNia.Freetext
	
	''' <summary>
	''' These three fields give the index path of the payment whose text is in txtText. While
	''' nBabelFileIndex is still 0, nothing has been shown yet and the save step is skipped.
	''' </summary>
	Dim nBabelFileIndex As Integer
	Dim nBatchIndex As Integer
	Dim nPaymentIndex As Integer    'Unique within Client
	
    Dim bLoaded As Boolean
    ''' <summary>
    ''' Reuses the selection handler to store txtText into the payment on screen before the form is
    ''' hidden.
    ''' </summary>
    Private Sub cmdContinue_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdContinue.Click
        'Lagre endret melding til mottaker
        lstPayments_SelectedIndexChanged(lstPayments, New System.EventArgs())
        Me.Hide()

    End Sub
    Private Sub frmEvtafenTreasury_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim i, j As Integer

        bLoaded = False
        Dim aTempArray(,) As Object
        ReDim aTempArray(0, 0)
        ' Must be two-dimmensional

        ' Fill listbox
        lstPayments.Items.Clear()
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    With lstPayments
                        .Items.Add( _
                        vb_Utils.PadRight(Trim(oPayment.I_Account), 20, " ") & " " & _
                        vb_Utils.PadRight(Trim(oPayment.E_Account), 25, " ") & " " & _
                        vb_Utils.PadRight(Trim(oPayment.E_Name), 20, " ") & " " & oPayment.MON_InvoiceCurrency & " " & _
                        vb_Utils.PadLeft(VB6.Format(oPayment.MON_InvoiceAmount / 100, "##,###,#0.00"), 15, " "))
                    End With

                    ' UBound of the first dimension is 0 only before the first payment, while the
                    ' array is still (0,0). After that it is 2, so the second dimension grows by
                    ' one column per payment; for example, the third payment lands in column 2.
                    If UBound(aTempArray, 1) Then
                        '- Resize without losing data
                        ReDim Preserve aTempArray(2, UBound(aTempArray, 2) + 1)
                    Else
                        '- First time
                        ReDim aTempArray(2, 0)
                    End If

                    aTempArray(0, UBound(aTempArray, 2)) = oBabelFile.Index
                    aTempArray(1, UBound(aTempArray, 2)) = oBatch.Index
                    aTempArray(2, UBound(aTempArray, 2)) = oPayment.Index

                Next oPayment
            Next oBatch
        Next oBabelFile

        ' Copies the collected columns into the Long array that the selection handler reads.
        ReDim aIndexes(UBound(aTempArray, 1), UBound(aTempArray, 2))
        For i = 0 To UBound(aTempArray, 1)
            For j = 0 To UBound(aTempArray, 2)
                aIndexes(i, j) = aTempArray(i, j)
            Next j
        Next i

        ' point to the first in list
        lstPayments.SelectedIndex = 0

        bLoaded = True

    End Sub
    Private Sub lstPayments_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstPayments.SelectedIndexChanged
		Dim sTxt As String
		
		Dim l As Short
		Dim j As Short

        ' The text is stored in up to four Freetexts of 35 characters each. An 80-character text
        ' becomes pieces of 35, 35 and 10 characters, and anything past character 140 is not kept.
        sTxt = Trim(Me.txtText.Text)
		If nBabelFileIndex > 0 Then
			' Item 1 is removed Count times, which empties the first invoice's Freetexts so the
			' new pieces fully replace the old ones.
			l = oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts.Count
			For j = 1 To l
				oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts.Remove((1))
			Next j
            oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts.Add()
            oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts(1).Text = VB.Left(sTxt, 35)
            If Len(sTxt) > 35 Then
                oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts.Add()
                oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts(2).Text = VB.Mid(sTxt, 36, 35)
            End If
            If Len(sTxt) > 70 Then
                oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts.Add()
                oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts(3).Text = VB.Mid(sTxt, 71, 35)
            End If
            If Len(sTxt) > 105 Then
                oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts.Add()
                oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts(4).Text = VB.Mid(sTxt, 106, 35)
            End If

        End If

        ' find and update the specified payment
        nBabelFileIndex = CInt(aIndexes(0, lstPayments.SelectedIndex))
        nBatchIndex = CInt(aIndexes(1, lstPayments.SelectedIndex))
        nPaymentIndex = CInt(aIndexes(2, lstPayments.SelectedIndex))




        ' The stored Freetexts are joined with no separator, so a text split on save comes back as
        ' the same trimmed string.
        Me.txtText.Text = ""
        For Each oFreetext In oBabelFiles.Item(nBabelFileIndex).Batches.Item(nbatchindex).Payments.Item(nPaymentIndex).Invoices.Item(1).Freetexts
            Me.txtText.Text = Me.txtText.Text & oFreetext.Text
        Next oFreetext

        ' Places the caret after the loaded text.
        Me.txtText.SelectionStart = Len(Trim(Me.txtText.Text)) + 1

    End Sub
	
	''' <summary>
	''' Keeps the caller's collection by reference, so every text edit lands in the caller's payment
	''' objects. The New object created first is replaced at once.
	''' </summary>
	Friend Function SetBabelFiles(ByRef oImportObj As valdeNia.BabelFiles) As Boolean
		
		oBabelFiles = New valdeNia.BabelFiles
        oBabelFiles = oImportObj

	End Function
End Class
