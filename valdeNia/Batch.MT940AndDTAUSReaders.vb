Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Imports System.Diagnostics.CodeAnalysis


Partial Public Class Batch
	
	
	Private Function ReadDTAUS() As String
		
		Dim oClient As Client
		Dim oPayment As Payment
		Dim lCounter As Object
		Dim bOK As Boolean
		Dim sOldPaymentLine As String
		Dim sPayCurrency As String
		Dim bFound As Boolean
		Dim sDateText As String = Mid(sImportLineBuffer, 96, 8)
        Dim dTemp As Date
		
		' DTAUS is untruth, since it has Creation DATE (TTMMJJ). We"ll not use this field
		If Len(Trim(sDateText)) = 8 Then
			' The creation date is read as day in 96-97, month in 98-99 and a four-digit year in
			' 100-103.
			dTemp = DateSerial(CInt(Mid(sImportLineBuffer, 100, 4)), CInt(Mid(sImportLineBuffer, 98, 2)), CInt(Mid(sImportLineBuffer, 96, 2)))
			
			' Accepted window runs from the production date to 15 days after it; OADate values
			' count in days, so adding 15 moves the limit 15 days.
			If dTemp < dDATE_Production Then
				'10021-020
				'The payment file is from %1.  Weekend or Bank Holidays exceeded.
				Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10021-020", DateToString(dTemp), DateToString(dDATE_Production), "", 0)
			ElseIf dTemp > Date.FromOADate(dDATE_Production.ToOADate + 15) Then 
				'10021-020
				'The payment file is from %1.
				Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10021-020", DateToString(dTemp), DateToString(dDATE_Production), "", 0)
			End If
		Else
			' Without a full eight-character date, every payment in this batch is dated with the
			' production date.
			dTemp = dDATE_Production
		End If
		
		' Position 128 of the A record chooses the currency, and with it which E-record field the
		' amount total is checked against.
		If Mid(sImportLineBuffer, 128, 1) = "1" Then
			sPayCurrency = "EUR"
		Else
			sPayCurrency = "DEM"
		End If
		
		bFound = False
		' The A record takes the first 128 characters, so only what follows it is passed on to
		' ReadDTAUSRecord.
		sImportLineBuffer = Mid(sImportLineBuffer, 129)
		Do While True
			sImportLineBuffer = ReadDTAUSRecord(oFile, sImportLineBuffer)

            ' Position 5 holds the record type; each C record becomes one payment.
            If Mid(sImportLineBuffer, 5, 1) = "C" Then
                'Add a payment
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                ' DTAUS is untruth, since it has Creation DATE (TTMMJJ).
                oPayment.DATE_Payment = DateToString(dTemp)
                ' Import consumes the C record and returns the buffer starting at the next record.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            ElseIf Mid(sImportLineBuffer, 1, 5) = "0128E" Then
                bFound = True
                Exit Do
            Else
                'Something is wrong
                '10024-020
                'Record type not expected ("C" expected).
                Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10024-020", "", "", "", 0)
            End If
            ' Besides the E record, the loop only ends at end of stream when the buffer is empty
            ' or "ERROR".
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If
        Loop
		
		If bFound Then
			
			'Check that data is OK
			'10030-020
			'Expected number of records is %2 not %1.
			If Not Payments.Count = Val(Mid(sImportLineBuffer, 11, 7)) Then
				Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10030-020", CStr(Payments.Count), CStr(Val(Mid(sImportLineBuffer, 11, 7))), "", 0)
			End If
			
			'Check the totals
			Dim nTotalAmount As Double
			Dim nTotalAccount As Double
			Dim nTotalCode As Double
			
			'Set initial values on control totals
			nTotalAmount = 0
			nTotalAccount = 0
			nTotalCode = 0
			
			' Account numbers and bank codes are summed as numbers to match the E-record control
			' sums; with accounts "1234" and "5678" the account total is 6912.
			For	Each oPayment In Payments
				nTotalAmount = nTotalAmount + oPayment.MON_InvoiceAmount
				nTotalAccount = nTotalAccount + Val(oPayment.E_Account)
				nTotalCode = nTotalCode + Val(oPayment.BANK_BranchNo)
			Next oPayment
			
			' EUR totals are in 65-77, other totals in 18-30, both 13 digits.
			If sPayCurrency = "EUR" Then
				If nTotalAmount <> Val(Mid(sImportLineBuffer, 65, 13)) Then
					'10031-020
					'The transfer file is corrupt.
					Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10031-020", Trim(Str(nTotalAmount)), Mid(sImportLineBuffer, 65, 13), "Total Amount", 0)
				End If
			Else
				If nTotalAmount <> Val(Mid(sImportLineBuffer, 18, 13)) Then
					'10031-020
					'The transfer file is corrupt.
					Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10031-020", Trim(Str(nTotalAmount)), Mid(sImportLineBuffer, 18, 13), "Total Amount", 0)
				End If
			End If
			
			' Account control sum, 17 digits in 31-47.
			If nTotalAccount <> Val(Mid(sImportLineBuffer, 31, 17)) Then
				'10031-020
				'The transfer file is corrupt.
				Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10031-020", Trim(Str(nTotalAccount)), Mid(sImportLineBuffer, 31, 17), "Totals of account", 0)
			End If
			
			' Bank code control sum, 17 digits in 48-64.
			If nTotalCode <> Val(Mid(sImportLineBuffer, 48, 17)) Then
				'10031-020
				'The transfer file is corrupt.
				Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10031-020", Trim(Str(nTotalCode)), Mid(sImportLineBuffer, 48, 17), "Totals of bank codes", 0)
			End If
			
			If sStatusCode = "00" Or StatusCode = "01" Then
				'Add the remittance amount
				bOK = AddInvoiceAmountOnBatch()
			Else
				'Add the invoice amount
				bOK = AddInvoiceAmountOnBatch()
				'Add the transferred amount
				bOK = AddTransferredAmountOnBatch()
			End If
			
			' Drops the 128-character E record and returns what follows, so the caller can go on
			' with the next batch in the same buffer.
			sImportLineBuffer = Mid(sImportLineBuffer, 129)
			ReadDTAUS = sImportLineBuffer
			
		Else
			'Something is wrong
			'10029-020
			'Record type "0128E" not found.
			Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10029-020", "", "", "", 0)
		End If
		
	End Function
	Private Function ReadMT940() As String
		
		Dim bFileCorrupt As Boolean
		'UPGRADE_WARNING: Couldn't resolve default property of object oPayment. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		Dim oPayment As Payment
		Dim bFirst As Boolean
		Dim bAddPayment As Boolean
		Dim bAddTransaction As Boolean
		Dim bOK As Boolean
		
		' Stays False until the first payment is added; after that a ":61:" or ":86:" ends the
		' batch and stays in the buffer for the caller.
		bFirst = False
		sFormatType = "MT940"
		
		'SWIFT - MT940
		'Find # (start of record), get invoice- and
		'creditnotenumbers, and invoice and vat amounts
		Do While True
			' Reset each pass so that only a ":61:" seen before any payment can add one.
			bAddPayment = False
			Select Case Left(sImportLineBuffer, 4)
				Case ":61:" 'Transactions details
					If bFirst Then
						bAddTransaction = False
						bAddPayment = False
						Exit Do
					Else
						bAddTransaction = False
						bAddPayment = True
					End If
				Case ":62F" 'closing balance
					bAddTransaction = False
					bAddPayment = False
					Exit Do
				Case ":62M" 'closing balance morn 'CHANGED 10/01/08
					bAddTransaction = False
					bAddPayment = False
					Exit Do
				' An ":86:" before any ":61:" has no transaction to belong to and is reported.
				Case ":86:" 'Transaction details. If not after a :61-rec, this is Additional Info for a header
					If bFirst Then
						bAddTransaction = False
						bAddPayment = False
						Exit Do
					Else
						'Something is wrong
						'10010-029
						'":86:"-field in wrong sequence.
						Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-029", "", "", "", 0)
					End If
            End Select


			If bAddTransaction Then
				sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, False)
			End If

            If bAddPayment Then
                'Add a payment
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                ' Account, bank reference and account currency come from the cargo and must be set
                ' before Import.
                oPayment.I_Account = oCargo.I_Account
                oPayment.REF_Bank2 = oCargo.REF
                oPayment.MON_AccountCurrency = oCargo.MONCurrency
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirst = True
            End If

            ' "ERROR" from Import ends the batch even before end of stream.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If


        Loop

        'Add the invoice amount
        bOK = AddInvoiceAmountOnBatch()

        'Add the transferred amount
        bOK = AddTransferredAmountOnBatch()

        ' Returns the record that stopped the loop, such as the closing balance or the next
        ' ":61:".
        ReadMT940 = sImportLineBuffer

    End Function


    Private Function ReadCorporate_Banking_Interbancario() As String

        'Corporate Banking Interbancario (Italy)

        Dim bFileCorrupt As Boolean
        'UPGRADE_WARNING: Couldn't resolve default property of object oPayment. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Dim oPayment As Payment
        Dim bFirst As Boolean
        Dim bAddPayment As Boolean
        Dim bAddTransaction As Boolean
        Dim bOK As Boolean

        ' Stays False until the first payment; a second " 62" then ends the batch.
        bFirst = False
        sFormatType = "Corporate Banking Interbancario"

        'Corporate Banking Interbancario (Italy)
        'Find the Payment Info-format (start of record), get the invoice amounts
        Do While True
            bAddPayment = False
            ' Record types are three characters with a leading space.
            Select Case Left(sImportLineBuffer, 3) ' Corr.Bnk.Info
                Case " 62"
                    If bFirst Then
                        bAddTransaction = False
                        bAddPayment = False
                        Exit Do
                    Else
                        bAddTransaction = False
                        bAddPayment = True
                    End If

                Case " 63"    'Corspndt Text
                    'Something is wrong
                    '10010-029
                    'Characters not allowed
                    Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-029", "", "", "", 0)

                ' The trailer ends the batch and is left in the buffer for the caller.
                Case " 64"    'Trailer record
                    bAddTransaction = False
                    bAddPayment = False
                    Exit Do
                Case Else
                    'Something is wrong
                    '10010-128
                    'Functional error
                    Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-128", "", "", "", 0)
            End Select

            If bAddTransaction Then
                sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, False)
            End If

            If bAddPayment Then
                'Add a payment
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                ' Unlike MT940, no bank reference is copied from the cargo here.
                oPayment.I_Account = oCargo.I_Account
                oPayment.MON_AccountCurrency = oCargo.MONCurrency
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirst = True
            End If

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If


        Loop

        'Add the invoice amount
        bOK = AddInvoiceAmountOnBatch()

        'Add the transferred amount
        bOK = AddTransferredAmountOnBatch()

        ReadCorporate_Banking_Interbancario = sImportLineBuffer

    End Function
    Private Function ReadMT940E_Valvoro(ByRef bBothCreditAndDebit As Boolean) As String

        Dim bFileCorrupt As Boolean
        'UPGRADE_WARNING: Couldn't resolve default property of object oPayment. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Dim oPayment As Payment
        Dim bFirst As Boolean
        Dim bAddPayment As Boolean
        Dim bAddTransaction As Boolean
        Dim bOK As Boolean

        ' Stays False until the first payment; a later ":61:" or ":86:" ends the batch.
        bFirst = False
        sFormatType = "MT940_Valvoro"


        Do While True
            bAddPayment = False
            Select Case Left(sImportLineBuffer, 4)
                Case ":61:"
                    If bFirst Then
                        bAddTransaction = False
                        bAddPayment = False
                        Exit Do
                    Else
                        bAddTransaction = False
                        bAddPayment = True
                    End If
                Case ":62F" ' closing balance
                    bAddTransaction = False
                    bAddPayment = False
                    Exit Do
                Case ":62M" ' closing balance morn
                    bAddTransaction = False
                    bAddPayment = False
                    Exit Do
                Case ":86:"
                    If bFirst Then
                        bAddTransaction = False
                        bAddPayment = False
                        Exit Do
                    Else
                        'Something is wrong
                        '10010-029
                        'Characters not allowed
                        Call BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-029", "", "", "", 0)
                    End If

                ' Besides the closing balance, the ":90C" and ":90D" summary records and the
                ' "-}{5" trailer also end the batch.
                Case Is = ":90C" 'Number of debit records  'CHANGED 10/01/08
                    bAddTransaction = False
                    bAddPayment = False
                    Exit Do
                Case Is = ":90D" 'Sum of debit entries Electronic records only  'CHANGED 10/01/08
                    bAddTransaction = False
                    bAddPayment = False
                    Exit Do
                   
                Case "-}{5"   'Trailer record
                    bAddTransaction = False
                    bAddPayment = False
                    Exit Do
            End Select

            If bAddTransaction Then
                sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, False)
            End If

            If bAddPayment Then
                'Add a payment
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.I_Account = oCargo.I_Account
                oPayment.REF_Bank2 = oCargo.REF
                oPayment.MON_AccountCurrency = oCargo.MONCurrency
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirst = True
            End If

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If

        Loop

        'Add the invoice amount
        bOK = AddInvoiceAmountOnBatch()

        'Add the transferred amount
        bOK = AddTransferredAmountOnBatch()

        ReadMT940E_Valvoro = sImportLineBuffer

    End Function


    Private Function ReadNavision_NorvoVia_Reskontro() As String

        Dim bFirst As Boolean = False
		'UPGRADE_WARNING: Couldn't resolve default property of object oPayment. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		Dim oPayment As Payment
		Dim bOK As Boolean
		
		sFormatType = "MitavioMediaExcel"
		
		Do
			' The first pass uses the record already in the buffer; later passes read a new record
			' before Import.
			If bFirst Then
				sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
			End If
			'Add a payment
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirst = True

			' The loop only ends at end of stream with an empty or "ERROR" buffer.
			If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If
        Loop
		
		'Add the invoice amount
		bOK = AddInvoiceAmountOnBatch()
		
		ReadNavision_NorvoVia_Reskontro = sImportLineBuffer
		
	End Function
    Private Function ReadBACS_for_Agresso() As String
        Dim bFirst As Boolean = False
        'UPGRADE_WARNING: Couldn't resolve default property of object oPayment. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Dim oPayment As Payment
        Dim bOK As Boolean

        sFormatType = "BACS for Agresso"


        ' Each Import returns the next record; the loop relies on it returning an empty string to
        ' stop, with no end-of-stream check.
        Do
            'Add a payment
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirst = True

            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If

        Loop

        'Add the invoice amount
        bOK = AddInvoiceAmountOnBatch()

        ReadBACS_for_Agresso = sImportLineBuffer

    End Function
    Private Function ReadElravia_Scotland() As String
        Dim bFirst As Boolean = False

        'UPGRADE_WARNING: Couldn't resolve default property of object oPayment. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        Dim oPayment As Payment
        Dim bOK As Boolean

        sFormatType = "Elravia_Scotland"
        ' Same loop as BACS: ends only when Import returns an empty string, and only the invoice
        ' amount is added.
        Do
            'Add a payment
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirst = True

            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If

        Loop

        'Add the invoice amount
        bOK = AddInvoiceAmountOnBatch()

        ReadElravia_Scotland = sImportLineBuffer

    End Function



End Class
