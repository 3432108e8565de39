' Reads payment records of several import formats into the batch's Payments collection. Each pass
' of a loop adds one Payment, hands it the class-level file, profile, import format and status
' code plus the read-ahead line buffer, and stores the buffer Payment.Import gives back. Each
' reader sets sFormatType first, loops until its stop condition holds, and returns the leftover
' buffer to its caller. The Gouda readers then add balancing rows: each is copied from an imported
' payment, and its account and amounts are overwritten, the amount with a negated total, before
' the batch totals are added. Option Compare Text makes the string equality tests in this file
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Batch

	''' <summary>
	''' Imports payments until the stream and the line buffer are both exhausted, then returns the
	''' buffer. Any exception is rethrown as a new Exception whose message is "Function:
	''' ReadValrobexJDE_F2100_SE_DK_GL02b_Batch", a line break and the inner message, so the inner
	''' exception's type and stack are not carried along.
	''' </summary>
	Private Function ReadValrobexJDE_F2100_SE_DK_GL02b() As String
		Try

			'Function to read the bank elements of the newly formatted Valrobex GL02b-files
			'=======================================================================

			Dim oPayment As valdeNia.Payment
			Dim bFoundPayment As Boolean

			'Dette burde vært gjort med XMLTextReader
			'We only read fields from the stream and put into Payment objects

			bFoundPayment = False


			sFormatType = "ReadValrobexJDE_F2100"

			' Do ... Loop has no entry test, so at least one Payment is added even when the stream
			' is already at its end.
			Do
				oPayment = oPayments.Add("")
				oPayment.objFile = oFile
				oPayment.VB_Profile = oProfile
				oPayment.ImportFormat = iImportFormat
				oPayment.StatusCode = sStatusCode
				' Import receives the line already read ahead and returns the line still pending.
				' Keeping it in the shared buffer lets the next Payment, or the caller, start from
				' that line.
				sImportLineBuffer = oPayment.Import(sImportLineBuffer)
				bFoundPayment = True


				' Both parts must hold to stop. A leftover line at end of stream still gets its
				' own Payment on the next pass, and an empty buffer before end of stream keeps the
				' loop reading.
				If oFile.AtEndOfStream And vb_Utils.EmptyString(sImportLineBuffer) Then
					Exit Do
				End If

			Loop
			' Called once, after the loop, so the batch amount covers every payment added above.
			AddInvoiceAmountOnBatch()

			ReadValrobexJDE_F2100_SE_DK_GL02b = sImportLineBuffer

		Catch exThrown As Exception

			Throw New Exception("Function: ReadValrobexJDE_F2100_SE_DK_GL02b_Batch" & vbNewLine & exThrown.Message)

		End Try

	End Function
	''' <summary>
	''' Same loop as the F2100 reader; only the sFormatType value and the error-message prefix
	''' differ.
	''' </summary>
	Private Function ReadValrobexJDE_GL02b() As String
		Try

			'Function to read the bank elements of the newly formatted Valrobex GL02b-files
			'=======================================================================

			Dim oPayment As valdeNia.Payment
			Dim bFoundPayment As Boolean

			'Dette burde vært gjort med XMLTextReader
			'We only read fields from the stream and put into Payment objects

			bFoundPayment = False


			sFormatType = "ReadValrobexJDE_GL02b"

			Do
				oPayment = oPayments.Add("")
				oPayment.objFile = oFile
				oPayment.VB_Profile = oProfile
				oPayment.ImportFormat = iImportFormat
				oPayment.StatusCode = sStatusCode
				sImportLineBuffer = oPayment.Import(sImportLineBuffer)
				bFoundPayment = True


				If oFile.AtEndOfStream And vb_Utils.EmptyString(sImportLineBuffer) Then
					Exit Do
				End If

			Loop
			AddInvoiceAmountOnBatch()

			ReadValrobexJDE_GL02b = sImportLineBuffer

		Catch exThrown As Exception

			Throw New Exception("Function: ReadValrobexJDE_GL02b_Batch" & vbNewLine & exThrown.Message)

		End Try

	End Function
	''' <summary>
	''' Same loop again, with its own sFormatType value and error-message prefix.
	''' </summary>
	Private Function ReadValrobexJDE_HB01_H1() As String
		Try

			'Function to read the bank elements of the newly formatted Valrobex HB01 H1 NO innland (Buskerud) files
			'=======================================================================

			Dim oPayment As valdeNia.Payment
			Dim bFoundPayment As Boolean

			'Dette burde vært gjort med XMLTextReader
			'We only read fields from the stream and put into Payment objects

			bFoundPayment = False

			sFormatType = "ReadValrobexJDE_HB01_H1"

			Do
				oPayment = oPayments.Add("")
				oPayment.objFile = oFile
				oPayment.VB_Profile = oProfile
				oPayment.ImportFormat = iImportFormat
				oPayment.StatusCode = sStatusCode
				sImportLineBuffer = oPayment.Import(sImportLineBuffer)
				bFoundPayment = True

				If oFile.AtEndOfStream And vb_Utils.EmptyString(sImportLineBuffer) Then
					Exit Do
				End If
			Loop
			AddInvoiceAmountOnBatch()

			ReadValrobexJDE_HB01_H1 = sImportLineBuffer

		Catch exThrown As Exception

			Throw New Exception("Function: ReadValrobexJDE_HB01_H1_Batch" & vbNewLine & exThrown.Message)

		End Try

	End Function
	''' <summary>
	''' Same loop, but without a Try block, so exceptions from Import reach the caller unchanged.
	''' </summary>
	Private Function ReadValrobexJDE_Aditro() As String

		'Function to read the bank elements of the newly formatted Valrobex files
		'=======================================================================

		Dim oPayment As Payment
		Dim bFoundPayment As Boolean

		'Dette burde vært gjort med XMLTextReader
		'We only read fields from the stream and put into Payment objects

		bFoundPayment = False

		sFormatType = "ReadValrobexJDE_Aditro"

		Do
			oPayment = oPayments.Add("")
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			bFoundPayment = True

			If oFile.AtEndOfStream And vb_Utils.EmptyString(sImportLineBuffer) Then
				Exit Do
			End If
		Loop
		AddInvoiceAmountOnBatch()

		ReadValrobexJDE_Aditro = sImportLineBuffer

	End Function
	''' <summary>
	''' Identical to the Aditro reader apart from the sFormatType value.
	''' </summary>
	Private Function ReadValrobexJDE_IDIT() As String

		'Function to read the bank elements of the newly formatted Valrobex files
		'=======================================================================

		Dim oPayment As Payment
		Dim bFoundPayment As Boolean

		'Dette burde vært gjort med XMLTextReader
		'We only read fields from the stream and put into Payment objects

		bFoundPayment = False

		sFormatType = "ReadValrobexJDE_IDIT"

		Do
			oPayment = oPayments.Add("")
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			bFoundPayment = True

			If oFile.AtEndOfStream And vb_Utils.EmptyString(sImportLineBuffer) Then
				Exit Do
			End If
		Loop
		AddInvoiceAmountOnBatch()

		ReadValrobexJDE_IDIT = sImportLineBuffer

	End Function

	''' <summary>
	''' Imports all payments, then for one output variant adds a single extra row built from the
	''' last payment, and finally adds both invoice and transferred totals to the batch.
	''' </summary>
	Private Function ReadValrobexJDE_GoudaFaktura() As String

		'Function to read the bank elements of the newly formatted Valrobex files
		'=======================================================================

		Dim oPayment As Payment
		Dim bFoundPayment As Boolean
		Dim oPaymentTemp As Object

		'Dette burde vært gjort med XMLTextReader
		'We only read fields from the stream and put into Payment objects

		bFoundPayment = False

		sFormatType = "ReadValrobexJDE_GoudaFaktura"

		Do
			oPayment = oPayments.Add("")
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			bFoundPayment = True

			If oFile.AtEndOfStream And vb_Utils.EmptyString(sImportLineBuffer) Then
				Exit Do
			End If
		Loop

		' Only the NO innland output variant gets the extra row. It is cloned from the last
		' payment in the collection, which the loop above always creates.
		If iImportFormat = BabelFiles.FileType.JDE_GoudaFaktura_NO_Innland_Out Then
			oPaymentTemp = oPayments.Item(oPayments.Count)
			oPayment = oPayments.Add("")
			Call bb_utils.CopyPaymentObject(oPaymentTemp, oPayment, -1)
			oPaymentTemp = Nothing
			oPayment.VoucherType = "D"
			' The mapping runs while the clone still carries the copied prefix, ExtraD fields,
			' references and first invoice's supplier and invoice numbers. These are cleared only
			' afterwards, so moving the clears above this call would change the account returned.
			oPayment.E_Account = oPayment.EvtetroFaktura_Mapping("NO_A", oPayment.VoucherType, "Øreavrunding", oPayment.E_AccountPrefix, oPayment.Invoices(1).SupplierNo, oPayment.ExtraD1, oPayment.ExtraD2, oPayment.Invoices(1).InvoiceNo, oPayment.REF_Bank1, oPayment.REF_EndToEnd)
			' The amount comes from oCargo, not from the imported payments.
			oPayment.MON_InvoiceAmount = oCargo.MON_InvoiceAmount
			oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount

			' Invoices(1) must exist on the copied payment. Invoice and payment amounts are set
			' equal before the payment totals are recomputed.
			oPayment.Invoices(1).MON_InvoiceAmount = oPayment.MON_InvoiceAmount
			oPayment.Invoices(1).MON_TransferredAmount = oPayment.MON_InvoiceAmount
			oPayment.REF_EndToEnd = ""
			oPayment.E_AccountPrefix = ""
			oPayment.ExtraD2 = ""

			oPayment.AddInvoiceAmountOnPayment()
			oPayment.AddTransferredAmountOnPayment()

		End If

		' Transferred totals are added here too, since the extra row has transferred amounts set.
		AddInvoiceAmountOnBatch()
		AddTransferredAmountOnBatch()

		ReadValrobexJDE_GoudaFaktura = sImportLineBuffer

	End Function
	''' <summary>
	''' Imports all payments, then adds one total row per card purpose code found, each carrying the
	''' negated sum of that card's invoice amounts.
	''' </summary>
	Private Function ReadValrobexJDE_GoudaNets() As String

		Dim oPayment As Payment
		Dim bFoundPayment As Boolean
		Dim sEnhet As String = ""
		Dim dSumDankort, dSumVisa, dSumMaster, dSumAmex As Double
		Dim oPaymentDankort, oPaymentVisa, oPaymentMaster, oPaymentAmex As valdeNia.Payment
		Dim sMapping As String
		Dim bSumDankort, bSumVisa, bSumMaster, bSumAmex As Boolean
		Dim oPaymentTemp As Payment

		'Dette burde vært gjort med XMLTextReader
		'We only read fields from the stream and put into Payment objects

		Select Case iImportFormat
			Case BabelFiles.FileType.JDE_GoudaNets_DK_Out
				sEnhet = "DK"
			Case BabelFiles.FileType.JDE_GoudaNets_NO_Innland_Out
				sEnhet = "NO"
			Case BabelFiles.FileType.JDE_GoudaNets_SE_Out
				sEnhet = "SE"
		End Select

		bFoundPayment = False

		sFormatType = "ReadValrobexJDE_GoudaNets"

		Do
			oPayment = oPayments.Add("")
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			bFoundPayment = True

			If oFile.AtEndOfStream And vb_Utils.EmptyString(sImportLineBuffer) Then
				Exit Do
			End If
		Loop

		' Totals are gathered only after all lines are read, so each card total spans the whole
		' file.
		dSumDankort = 0
		dSumVisa = 0
		dSumMaster = 0
		dSumAmex = 0
		oPaymentDankort = Nothing
		oPaymentVisa = Nothing
		oPaymentMaster = Nothing
		oPaymentAmex = Nothing
		sMapping = ""
		bSumDankort = False
		bSumVisa = False
		bSumMaster = False
		bSumAmex = False
		oPaymentTemp = Nothing

		' Each payment is tested against all four purpose codes. The last matching payment of each
		' kind becomes the template for that kind's total row. Example: Visa rows of 100 and 250
		' give dSumVisa 350 and, below, a Visa total row of -350, so the Visa rows net to zero.
		For Each oPayment In Me.Payments
			If oPayment.PurposeCode.ToUpper() = "DANKORT" Then
				dSumDankort = dSumDankort + oPayment.MON_InvoiceAmount
				bSumDankort = True
				oPaymentDankort = oPayment
			End If
			If oPayment.PurposeCode.ToUpper() = "VISA" Then
				dSumVisa = dSumVisa + oPayment.MON_InvoiceAmount
				bSumVisa = True
				oPaymentVisa = oPayment
			End If
			If oPayment.PurposeCode.ToUpper() = "MASTERCARD" Then
				dSumMaster = dSumMaster + oPayment.MON_InvoiceAmount
				bSumMaster = True
				oPaymentMaster = oPayment
			End If
			If oPayment.PurposeCode.ToUpper() = "AMERICAN EXPRESS" Then
				dSumAmex = dSumAmex + oPayment.MON_InvoiceAmount
				bSumAmex = True
				oPaymentAmex = oPayment
			End If
		Next oPayment
		oPayment = Nothing

		' The flag, not the sum, decides, so a card type whose rows add up to 0 still gets a total
		' row of 0.
		If bSumDankort Then
			oPaymentTemp = oPaymentDankort
			oPayment = oPayments.Add("")
			Call bb_utils.CopyPaymentObject(oPaymentTemp, oPayment, -1)
			' The card name is set first because the mapping receives E_Account as input; its
			' result then replaces it.
			oPayment.E_Account = "Dankort"
			sMapping = oPayment.EvtetroNets_Mapping(sEnhet, oPayment.E_Account, oPayment.E_AccountPrefix, oPayment.ExtraD1, oPayment.ExtraD2, oPayment.REF_Bank1, oPayment.REF_EndToEnd, "Total")
			' Negated so that the total row offsets the summed rows.
			dSumDankort = dSumDankort * -1
			oPayment.E_Account = sMapping
			oPayment.MON_InvoiceAmount = dSumDankort
			oPayment.MON_TransferredAmount = dSumDankort
			oPayment.Invoices(1).MON_InvoiceAmount = dSumDankort
			oPayment.Invoices(1).MON_TransferredAmount = dSumDankort
			' Cleared only after the mapping, which still saw the copied reference.
			oPayment.REF_EndToEnd = ""
			oPayment.AddInvoiceAmountOnPayment()
			oPayment.AddTransferredAmountOnPayment()
		End If

		' Same steps for Visa. The total rows are always appended in the order Dankort, Visa,
		' MasterCard, American Express.
		If bSumVisa Then
			oPaymentTemp = oPaymentVisa
			oPayment = oPayments.Add("")
			Call bb_utils.CopyPaymentObject(oPaymentTemp, oPayment, -1)
			oPayment.E_Account = "Visa"
			sMapping = oPayment.EvtetroNets_Mapping(sEnhet, oPayment.E_Account, oPayment.E_AccountPrefix, oPayment.ExtraD1, oPayment.ExtraD2, oPayment.REF_Bank1, oPayment.REF_EndToEnd, "Total")
			dSumVisa = dSumVisa * -1
			oPayment.E_Account = sMapping
			oPayment.MON_InvoiceAmount = dSumVisa
			oPayment.MON_TransferredAmount = dSumVisa
			oPayment.Invoices(1).MON_InvoiceAmount = dSumVisa
			oPayment.Invoices(1).MON_TransferredAmount = dSumVisa
			oPayment.REF_EndToEnd = ""
			oPayment.AddInvoiceAmountOnPayment()
			oPayment.AddTransferredAmountOnPayment()
		End If

		If bSumMaster Then
			oPaymentTemp = oPaymentMaster
			oPayment = oPayments.Add("")
			Call bb_utils.CopyPaymentObject(oPaymentTemp, oPayment, -1)
			oPayment.E_Account = "MasterCard"
			sMapping = oPayment.EvtetroNets_Mapping(sEnhet, oPayment.E_Account, oPayment.E_AccountPrefix, oPayment.ExtraD1, oPayment.ExtraD2, oPayment.REF_Bank1, oPayment.REF_EndToEnd, "Total")
			dSumMaster = dSumMaster * -1
			oPayment.E_Account = sMapping
			oPayment.MON_InvoiceAmount = dSumMaster
			oPayment.MON_TransferredAmount = dSumMaster
			oPayment.Invoices(1).MON_InvoiceAmount = dSumMaster
			oPayment.Invoices(1).MON_TransferredAmount = dSumMaster
			oPayment.REF_EndToEnd = ""
			oPayment.AddInvoiceAmountOnPayment()
			oPayment.AddTransferredAmountOnPayment()
		End If

		If bSumAmex Then
			oPaymentTemp = oPaymentAmex
			oPayment = oPayments.Add("")
			Call bb_utils.CopyPaymentObject(oPaymentTemp, oPayment, -1)
			oPayment.E_Account = "American Express"
			sMapping = oPayment.EvtetroNets_Mapping(sEnhet, oPayment.E_Account, oPayment.E_AccountPrefix, oPayment.ExtraD1, oPayment.ExtraD2, oPayment.REF_Bank1, oPayment.REF_EndToEnd, "Total")
			dSumAmex = dSumAmex * -1
			oPayment.E_Account = sMapping
			oPayment.MON_InvoiceAmount = dSumAmex
			oPayment.MON_TransferredAmount = dSumAmex
			oPayment.Invoices(1).MON_InvoiceAmount = dSumAmex
			oPayment.Invoices(1).MON_TransferredAmount = dSumAmex
			oPayment.REF_EndToEnd = ""
			oPayment.AddInvoiceAmountOnPayment()
			oPayment.AddTransferredAmountOnPayment()
		End If

		' Runs after every total row is added, so both batch totals include them.
		AddInvoiceAmountOnBatch()
		AddTransferredAmountOnBatch()

		ReadValrobexJDE_GoudaNets = sImportLineBuffer

	End Function

	''' <summary>
	''' Imports payments one at a time and adds a balancing row each time a run of payments with the
	''' same date ends. The end of a run is detected from the date in the pending line or from an
	''' empty buffer.
	''' </summary>
	Private Function ReadValrobexJDE_GoudaFIKC5() As String

		'Function to read the bank elements of the newly formatted Valrobex files
		'=======================================================================

		Dim oPayment As Payment
		Dim bFoundPayment As Boolean
		Dim sMapping As String = ""
		Dim dSumGoudaFIKC5 As Double
		Dim oPaymentSum As valdeNia.Payment = Nothing

		bFoundPayment = False

		sFormatType = "ReadValrobexJDE_GoudaFIKC5"

		Do
			oPayment = oPayments.Add("")
			oPayment.objFile = oFile
			oPayment.VB_Profile = oProfile
			oPayment.ImportFormat = iImportFormat
			oPayment.StatusCode = sStatusCode
			sImportLineBuffer = oPayment.Import(sImportLineBuffer)
			bFoundPayment = True

			' Reset on every pass, so a balancing row is added only on a pass that closes a date
			' group.
			dSumGoudaFIKC5 = 0
			Dim oPaymentTemp As Payment = Nothing
			Dim sSumAccount As String = ""

			' Compares the payment's date with a date assembled from characters 6–9, 10–11 and
			' 12–13 of the pending line. A difference means the next line starts another date, so
			' the group just ended is summed.
			If oPayment.DATE_Payment <> Mid(sImportLineBuffer, 6, 4) & Mid(sImportLineBuffer, 10, 2) & Mid(sImportLineBuffer, 12, 2) Then
				dSumGoudaFIKC5 = SumGoudaFIKC5(oPayments, oPayment.DATE_Payment)
				oPaymentSum = oPayment
			End If

			' With no pending line the group is also closed. Mid of an empty string is empty, so
			' the test above normally fires as well, and this repeats the same sum.
			If sImportLineBuffer = "" Then
				dSumGoudaFIKC5 = SumGoudaFIKC5(oPayments, oPayment.DATE_Payment)
			End If

			' Only a nonzero total gets a row; a group netting to 0 gets none. Example: rows of
			' 100, 200 and -50 on one date give 250 and a balancing row of -250.
			If dSumGoudaFIKC5 <> 0 Then
				oPaymentTemp = oPayment
				oPayment = oPayments.Add("")
				Call bb_utils.CopyPaymentObject(oPaymentTemp, oPayment, -1)
				oPayment.E_Account = "Sum of all records in file"
				' sMapping is still empty here and is passed as the mapping's first argument; the
				' result becomes the row's account.
				sSumAccount = oPayment.EvtetroFIKC5_Mapping(sMapping, oPayment.E_Account, oPayment.E_AccountPrefix, oPayment.ExtraD1, oPayment.ExtraD2, oPayment.REF_Bank1, oPayment.REF_EndToEnd, oPayment.Invoices(1).InvoiceNo, "Sum of all records in file")
				dSumGoudaFIKC5 = dSumGoudaFIKC5 * -1
				oPayment.E_Account = sSumAccount
				oPayment.MON_InvoiceAmount = dSumGoudaFIKC5
				oPayment.MON_TransferredAmount = dSumGoudaFIKC5
				oPayment.Invoices(1).MON_InvoiceAmount = dSumGoudaFIKC5
				oPayment.Invoices(1).MON_TransferredAmount = dSumGoudaFIKC5
				oPayment.REF_EndToEnd = ""
				oPayment.AddInvoiceAmountOnPayment()
				oPayment.AddTransferredAmountOnPayment()
			End If

			' Unlike the other readers, any one condition ends the loop. The balancing row for the
			' last group is added above, before this check, so it is not lost. A pending line
			' whose characters 3–5 are "080" is left in the buffer for the caller.
			If oFile.AtEndOfStream Or vb_Utils.EmptyString(sImportLineBuffer) Or Mid(sImportLineBuffer, 3, 3) = "080" Then
				Exit Do
			End If
		Loop
		AddInvoiceAmountOnBatch()
		AddTransferredAmountOnBatch()

		ReadValrobexJDE_GoudaFIKC5 = sImportLineBuffer

	End Function
	''' <summary>
	''' Adds up MON_InvoiceAmount for every payment in the passed collection whose DATE_Payment
	''' equals the given date, compared as text under Option Compare Text. It returns 0 when none
	''' match, and only reads the collection.
	''' </summary>
	Private Function SumGoudaFIKC5(ByRef oPayments As Payments, ByVal sDATE_Payment As String) As Double
		Dim dSumGoudaFIKC5 As Double = 0
		Dim oPayment As Payment
		For Each oPayment In oPayments
			If oPayment.DATE_Payment = sDATE_Payment Then
				dSumGoudaFIKC5 = dSumGoudaFIKC5 + oPayment.MON_InvoiceAmount
			End If
		Next
		SumGoudaFIKC5 = dSumGoudaFIKC5
	End Function

End Class
