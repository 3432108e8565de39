' Reads one ISO 20022 pain.001 payment-information block into this batch. Batch-level values (own
' reference, execution date, debtor account, debtor BIC, pay type and pay code) are first written
' to oCargo. Each credit-transfer transaction then becomes a Payment that is given this cargo,
' file, profile, import format and status code, and parses its own node. After all transactions,
' the batch amount helpers run.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Public Class Batch

	Friend Function ReadPain001(ByRef nodBatch As XmlNode, ByVal nsMgr As XmlNamespaceManager, ByVal sFileNameIn As String) As Boolean

		Dim oPayment As Payment
		Dim nodTransactionDetails As XmlNodeList
		Dim nodTransactionDetail As XmlNode
		Dim nodInvoices As XmlNodeList
		Dim nodInvoice As XmlNode
		Dim oInvoice As Invoice
		Dim sAccountNo As String
		Dim sName As String
		Dim sSWIFT As String
		Dim dTransactionAmount As Double
		Dim dateValue1 As Date
		Dim dateValue2 As Date
		Dim bContinue As Boolean = True
		Dim oFreeText As Freetext

		Dim sPayType As String
		Dim sInstrPrty As String
		Dim sAmount As String

		Try

			'*************************************************
			' Set the values of each Payment object
			'*************************************************

			sREF_Own = bb_utils.GetInnerText(nodBatch, "ISO:PmtInfId", nsMgr)
			oCargo.REF = sREF_Own

			' The ISO yyyy-MM-dd date has its hyphens removed, giving an eight-digit yyyyMMdd
			' string.
			oCargo.DATE_Payment = bb_utils.GetInnerText(nodBatch, "ISO:ReqdExctnDt", nsMgr).Replace("-", "")

			oCargo.I_Account = bb_utils.GetInnerText(nodBatch, "ISO:DbtrAcct/ISO:Id/ISO:IBAN", nsMgr)
			' Falls back to the non-IBAN account id when the IBAN element is missing or empty.
			If vb_Utils.EmptyString(oCargo.I_Account) = True Then oCargo.I_Account = bb_utils.GetInnerText(nodBatch, "ISO:DbtrAcct/ISO:Id/ISO:Othr/ISO:Id", nsMgr)
			oCargo.BANK_I_SWIFTCode = bb_utils.GetInnerText(nodBatch, "ISO:DbtrAgt/ISO:FinInstnId/ISO:BIC", nsMgr)
			sPayType = bb_utils.GetInnerText(nodBatch, "ISO:PmtTpInf/ISO:LclInstrm/ISO:Cd", nsMgr)
			' Only IN, SEPA, SDCL and CII map to "I". Any other code, including an empty one,
			' gives "D".
			Select Case sPayType
				Case "DO"
					oCargo.PayType = "D"
				Case "IN", "SEPA", "SDCL", "CII"
					oCargo.PayType = "I"
				Case "NURG"
					oCargo.PayType = "D"
				Case Else
					oCargo.PayType = "D"

			End Select

			sInstrPrty = bb_utils.GetInnerText(nodBatch, "ISO:PmtTpInf/ISO:SvcLvl/ISO:Cd", nsMgr)
			If sInstrPrty = "SEPA" Then
			End If

			' sPayType is reused here for the payment method. PayCode is 175 only for TRF with
			' service level URGP, and 150 otherwise.
			sPayType = bb_utils.GetInnerText(nodBatch, "ISO:PmtMtd", nsMgr)
			Select Case sPayType
				Case "TRF"
					If sInstrPrty = "URGP" Then
						oCargo.PayCode = "175"
					Else
						oCargo.PayCode = "150"
					End If
				Case Else
					oCargo.PayCode = "150"

			End Select

			nodTransactionDetails = nodBatch.SelectNodes("ISO:CdtTrfTxInf", nsMgr)
			' With zero transactions, no payments are added, the totals are not recomputed and the
			' function returns True.
			If nodTransactionDetails.Count > 0 Then

				For Each nodTransactionDetail In nodTransactionDetails

					'Add a new payment object
					oPayment = oPayments.Add("")
					oPayment.objFile = oFile
					If bProfileInUse = True Then
						oPayment.VB_Profile = oProfile
					End If
					oPayment.VB_ProfileInUse = bProfileInUse
					oPayment.Cargo = oCargo
					oPayment.ImportFormat = iImportFormat
					oPayment.StatusCode = sStatusCode

					' bContinue is overwritten on each pass, so the returned value reflects only
					' the last transaction.
					bContinue = oPayment.ReadPain001(nodTransactionDetail, nsMgr, sFileNameIn, sAmount)

				Next nodTransactionDetail
				AddInvoiceAmountOnBatch()
				AddTransferredAmountOnBatch()

			End If

			ReadPain001 = bContinue

		Catch ex As Exception

			' Messages already prefixed with BBBBB are rethrown as they are, so the context is
			' added only once.
			If Left(ex.Message, 5) = "BBBBB" Then
				Throw New Exception(ex.Message)
			Else
				Throw New Exception("BBBBBFunction: ReadPain001_Batch" & vbCrLf & ex.Message & vbCrLf & LRS(11044, sFileNameIn, sAmount, vb_Utils.ConvertFromAmountToString(MON_InvoiceAmount, " ", ",")))
			End If

		Finally

			If Not nodTransactionDetails Is Nothing Then
				nodTransactionDetails = Nothing
			End If

			If Not nodTransactionDetail Is Nothing Then
				nodTransactionDetail = Nothing
			End If

			If Not nodInvoices Is Nothing Then
				nodInvoices = Nothing
			End If

			If Not nodInvoice Is Nothing Then
				nodInvoice = Nothing
			End If

		End Try

	End Function
End Class
