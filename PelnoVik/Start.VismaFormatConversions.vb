Option Strict Off
Option Explicit On
Imports vb = Microsoft.VisualBasic
Imports System.Xml.XPath
Imports System.Security.Cryptography.X509Certificates
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Channels

Partial Module Start
	'New function 10.05.2018
	' Will convert from vismaversion to lrs_ ID
	Private Function Visma_ConvertImportFormatID(ByVal lCXid As Long) As Long
		' Maps an integration format code to the converter's format ID. Unsupported codes, known
		' or unknown, show a message and return -99, so callers never receive -1.
		Dim lReturnValue As Long
		Dim sTheFormat As String
		sTheFormat = ""

		' Code 0 maps to 996, the autodetect entry. Every code without a converter ID is set to -1
		' here.
		Select Case lCXid
			Case 0
				sTheFormat = "Autodetect"
				lReturnValue = 996
			Case 1000 '/* NO: Telepay */
				sTheFormat = "Telepay 2.01 (NO)"
				lReturnValue = 33
			Case 1001 '/* BBS OCR*/
				sTheFormat = "BBS OCR"
				lReturnValue = 1
			Case 1002 '/* SE: Bankgirot (BankID)*/
				sTheFormat = "Bankgirot (SE)"
				lReturnValue = -1
			Case 1003 '/* SE: Plusgirot (PlusID)*/
				sTheFormat = "PlusGirot (SE)"
				lReturnValue = -1
			Case 1005 '/* FI: OCR OP*/
				sTheFormat = "Finnish formats OCR"
				lReturnValue = -1
			Case 1016 '/*DK: PBS BS - Betalingsservice */
				sTheFormat = "BS PBS (DK)"
				lReturnValue = -1
			Case 1021 '/* SE: SEB SISU*/
				sTheFormat = "SISU SEB (SE)"
				lReturnValue = 107
			Case 1025 '/* SE: Plusgirot innbetalinger */
				sTheFormat = "PlusGirot Innbetalinger (SE)"
				lReturnValue = -1
			Case 1026 '/* SE: BGMax Swedbank*/
				sTheFormat = "BGMax Innbetalinger (SE)"
				lReturnValue = 74
			Case 1027 '/* SE: Total IN */
				sTheFormat = "Total IN innbetalinger (SE)"
				lReturnValue = 105
			Case 1028 '/* DK BS PBS (Fasttransactions)*/
				sTheFormat = "PBS_FIKAdvis - Indbetalingskort adivsering(DK)"
				lReturnValue = 41
			Case 1031 '/* SE: Autogiro */
				sTheFormat = "Autogiro (SE)"
				lReturnValue = 72
			Case 1034 '/* DK: eFaktura */
				sTheFormat = "eFaktura"
				lReturnValue = -1
			Case 99999 '/* Cremul (Script)*/
				sTheFormat = "Cremul Read EDIFACT (Script)"
				lReturnValue = 501
			Case Else
				' Unknown codes take a generic resource text only so the warning below has a name
				' to show.
				sTheFormat = LRS(35237) '-1 Not supported", bruker bare denne for å ha noe å referere til
				lReturnValue = -1
		End Select

		' -1 is only an internal marker. It is replaced by -99 after the user has been told, so
		' the run is not stopped here and the caller decides what to do with -99.
		If lReturnValue = -1 Then
			MsgBox(LRS(35195, sTheFormat) & vbCrLf & LRS(35196), MsgBoxStyle.Information, "Visma_ConvertImportFormatID")
			lReturnValue = -99
		End If

		Visma_ConvertImportFormatID = lReturnValue

	End Function

	' Will take the sFileType-parameter from bbconfig (and later BBdatabase), and based on that run the
	' coorect code to find filtype.
	' From 10.05.2018
	Private Function VISMA_DetectTypeOfImportFile(ByVal sFileType As String, ByVal sFilename As String) As String
		' Returns the detected type as text, e.g. "1" for format 33. Every result is 1, 2, 3 or 5,
		' and any other format raises an error instead of returning.
		Dim lReturnValue As Integer

		' Val reads leading digits, so "33" and "33 " both match 33. Empty or non-numeric text
		' gives 0 and falls to Case Else. A fractional value such as "33.5" matches no case.
		Select Case Val(sFileType)
			Case 1 ' Telepay 2
				lReturnValue = 2
			Case 10 ' LD
				lReturnValue = 1
			Case 33 ' Telepay2.01
				lReturnValue = 1
			Case 41 ' FI/NO Kredittkort(BBS)
				lReturnValue = 2
			Case 72 ' Autogiro
				lReturnValue = 3
			Case 74 ' BGMax - Innbetalinger
				lReturnValue = 2
			Case 90, 91 '/* BBS */
				lReturnValue = 1
			Case 96 ' Telegiro (inn)
				lReturnValue = 5
			Case 110 ' OCR til Kreditinnbetalinger
				lReturnValue = 2
			Case 109 ' OCR til Kreditinnbetalinger
				lReturnValue = 1
			Case 95
				lReturnValue = 5
			Case 94 ' Pg Innbetalinger Swedbank (And others?)
				lReturnValue = 2
			Case 93 ' PBS
				lReturnValue = 1
			Case 105 ' ISO20022 CustomerDirectDebitInitiationV02, but renamed?
				lReturnValue = 2
			Case 104 ' ISO20022 CustomerCreditTransferInitiationV02, but renamed?
				lReturnValue = 1
			Case 107 ' ISO20022 CustomerCreditTransferInitiationV02, but renamed?
				lReturnValue = 1
			Case 111 ' Santander, ISO20022 CustomerCreditTransferInitiationV02, but renamed?
				lReturnValue = 1
			Case 114 ' Pain.002 BGMax outg (1021)
				lReturnValue = 1
			Case 501 ' Cremul, tegi EDIFACT-formater via Script
				lReturnValue = 2
			Case Else
				lReturnValue = -1
		End Select

		' Err.Raise leaves the function, so the return below is only reached with a known type.
		' The message tells the user the run ends.
		If lReturnValue = -1 Then
			Err.Raise(35278, "VISMA_DetectTypeOfImportFile", LRS(35278, Trim(sFileType), sFilename) & vbCrLf & vbCrLf & "Visma Payment (PelnoVik) terminates.")
		End If

		Return lReturnValue.ToString
	End Function


	' Will take a sStringId (from vismaversjonen) and convert into new LRS_id:
	Private Function Visma_ConvertParameterToLRSID(ByRef sStringId As String) As String
		' Maps a parameter name to its text-resource ID, returned as a string. The argument is
		' never changed here despite ByRef.
		Dim sReturnValue As String

		Select Case sStringId

			Case "pmtBank" ' 1 = Bank
				sReturnValue = "35018"
			Case "pmtBankCustomerNo" ' 2 = Kundenr
				sReturnValue = "35019"
			Case "pmtDivision" ' 3 = Avdelingsnr.
				sReturnValue = "35020"
			Case "pmtOperatorNo" ' 4 = Operatørnr
				sReturnValue = "35021"
			Case "pmtPassword" ' 5 = Passord
				sReturnValue = "35022"
			Case "pmtDaySequence" ' 6 = Daglig løpenr.
				sReturnValue = "35023"
			Case "pmtBundling" '  7 = Bunting;1 Samlet-2 Bilagsvis-3 Oppdragsvis
				sReturnValue = "35024"
			Case "pmtSeparateCommission" '8 = Skill ut provisjon
				sReturnValue = "35025"
			Case "pmtSeparateControlSequence" '9 = Skill ut kontrolltrans.
				sReturnValue = "35026"
			Case "pmtExtraBundleField" 'A= Spesielle extra posteringsfelt
				sReturnValue = "35027"
			Case "pmtChequeSwiftCode" 'B = Swift code for utbet.bank ?skal ikke benyttes?
				sReturnValue = "35028"
			Case "pmtChequeSwiftNotification" ' C = Melding til mottaker (Cheque) //Skal ikke benyttes?
				sReturnValue = "35029"
			Case "pmtPaymentFixedText" 'D  = Fast tekst for transtype
				sReturnValue = "35030"
			Case "pmtTelepay1" ' E = Telepay 1 format
				sReturnValue = "35031"
			Case "pmtConvertMassTransfer" 'F = Konverter mass-overføring
				sReturnValue = "35032"
			Case "pmtConvertToMassTransfer" 'G = Konverteringskode mass-overføring
				sReturnValue = "35033"
			Case "pmtMassTransferFixedText" 'H = Fast tekst mass-overføring
				sReturnValue = "35034"
			Case "pmtWriteBankName" 'I = Skriv oppdragsgivers bank
				sReturnValue = "35035"
			Case "pmtFTPProdId" 'J = FTP prodid
				sReturnValue = "35036"
			Case "pmtValidate" 'K = Validering
				sReturnValue = "35037"
			Case "pmtBankpmtInformationText" 'L = Fast tekst oppdragsbeskrivelse //skal ikke benyttes.
				sReturnValue = "35038"
			Case "pmtInformationDate" 'M = Betalte posteringer dato //spesielt for Zenmetro DK
				sReturnValue = "35039"
			Case "pmtCreditMemoDays" 'N = Kreditnota dager
				sReturnValue = "35040"
			Case "pmtAccountCurrency" 'O = Kontovalutakode
				sReturnValue = "35041"
			Case "pmtAllowNegativeValue" 'P = Tillat negativ verdi på avsender //feks. aksert kredittfaktura
				sReturnValue = "35042"
			Case "pmtAllowForeignPayment" 'Q = Tillat utenlandsbetaling
				sReturnValue = "35043"
			Case "pmtSwiftChequeCheques" 'R = Cheques //bruker ikke her.
				sReturnValue = "35044"
			Case "pmtSwiftChequeNonCheques"
				sReturnValue = "35045"
			Case "pmtValidSwiftCurrency"
				sReturnValue = "35046"
			Case "pmtConvertIBANToAcc"
				sReturnValue = "35047"
			Case "pmtValidateLenSAccount1"
				sReturnValue = "35048"
			Case "pmtMergeTransactions"
				sReturnValue = "35049"
			Case "pmtMergeSeparator"
				sReturnValue = "35050"
			Case "pmtCustomerNo"
				sReturnValue = "35051"
			Case "pmtAgreementNo"
				sReturnValue = "35052"
			Case "pmtShipmentNo"
				sReturnValue = "35053"
			Case "pmtComissionNo"
				sReturnValue = "35054"
			Case "pmtAlwaysMessageIfNoCID"
				sReturnValue = "35055"
			Case "pmtWriteAvtaleGiro"
				sReturnValue = "35056"
			Case "pmtNotificationType"
				sReturnValue = "35057"
			Case "pmtWriteAutoGiro"
				sReturnValue = "35058"
			Case "pmtAutoGiroNoAuthority"
				sReturnValue = "35059"
			Case "pmtReadWriteSameFileAutoGiro"
				sReturnValue = "35060"
			Case "pmtForeignRefTxt"
				sReturnValue = "35061"    'Not used here; used in vbOCRPayment only
			Case "pmtOverwriteForeignRefTxt"
				sReturnValue = "35062"    'Not used here; used in vbOCRPayment only
			Case "pmtMessageTxt"
				sReturnValue = "35063"
			Case "pmtMODCode"
				sReturnValue = "35064"
			Case "pmtTypeOfCIDChange"
				sReturnValue = "35065"
			Case "pmtNewCommissionAccount"
				sReturnValue = "35066"
			Case "pmtOldCommissionAccount"
				sReturnValue = "35067"
			Case "pmtWriteDirRem"
				sReturnValue = "35068"
			Case "pmtBundleChar"
				sReturnValue = "35069"
			Case "pmtUseDate"
				sReturnValue = "35070"
			Case "pmtDataSender"
				sReturnValue = "35071"
			Case "pmtContact"
				sReturnValue = "35072"
			Case "pmtPhone"
				sReturnValue = "35073"
			Case "pmtUseOwnRefWhenBundling"
				sReturnValue = "35074"
			Case "pmtWriteBundleSpesification"
				sReturnValue = "35075"
			Case "pmtMessageType"
				sReturnValue = "35076"
			Case "pmtMessageTypeCID"
				sReturnValue = "35077"
			Case "pmtMessageTypeCheque"
				sReturnValue = "35078"
			Case "pmtUseAlternateSendersName"
				sReturnValue = "35079"
			Case "pmtNoteToSender"
				sReturnValue = "35080"
			Case "pmtChequeRecipient"
				sReturnValue = "35081"
			Case "pmtChequeDeliveryPlace"
				sReturnValue = "35082"
			Case "pmtChequeExpensesInkl"
				sReturnValue = "35083"
			Case "pmtChequeCrossing"
				sReturnValue = "35084"
			Case "pmtOwnRef"
				sReturnValue = "35085"
			Case "pmtFIKSpecial"
				sReturnValue = "35086"
			Case "pmtSHBSpecial"
				sReturnValue = "35087"
			Case "pmtSorting"
				sReturnValue = "35088"
			Case "pmtDateBundling" ' added 06.10.2016
				sReturnValue = "35089"
			Case "pmtWriteOwnref2"
				sReturnValue = "35090"
			Case "filterSISUBankGirot"
				sReturnValue = "35091"
			' An empty name gives the marker "DONOTUSE" rather than a resource ID, so callers must
			' check for it before treating the result as a number. Nothing also lands here, since
			' VB compares Nothing equal to "".
			Case "" ' 1.12.2016
				sReturnValue = "DONOTUSE"
			' Any other name gets the single fallback resource 35096, so a misspelt name is not
			' reported here.
			Case Else
				sReturnValue = "35096"

		End Select

		Return sReturnValue

	End Function
End Module
