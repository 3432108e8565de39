' Parses Payment data from two import formats: MT101 tagged lines read through oFile, and
' semicolon-delimited wage rows read from an Excel sheet. Each reader starts with the current line
' already in sImportLineBuffer. It fills the payment's fields and invoices, then returns the line
' it stopped on so the caller can start the next payment with it. In MT101, header values kept on
' oCargo by earlier transactions are copied into each later transaction. Option Compare Text makes
' the tag and code comparisons below case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.Xml.Serialization
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class Payment

    'Added for I_Account

    'Added for BANK-Swift codes

    '- --------------------------------------------------------------------------------------------------------
    'The following functions are added to Payment-class to be able to read payments with the different
    '  implemented formats.
    '- --------------------------------------------------------------------------------------------------------

	Private Function ReadMT101() As String

		' Reads one MT101 transaction. The loop dispatches on the first four characters of the
		' buffered line, and bGetCargo decides at the bottom whether the next line is read.
		' Branches that already read ahead leave it False so the line now in the buffer is
		' dispatched next.
		Dim oInvoice As Invoice
		Dim oFreetext As Freetext
		Dim lAddInvoiceAmountOnPayment As Boolean
		Dim bGetI_Account As Boolean
		Dim bGetCargo As Boolean

		'New AmountSet
		Dim bNewInvoiceAmount As Boolean

		sFormatType = "MT101"

		Do While True

			bGetCargo = False
			lAddInvoiceAmountOnPayment = False
			bGetI_Account = False

			If Mid(sImportLineBuffer, 1, 4) = ":20:" Then
				bGetCargo = True
				lAddInvoiceAmountOnPayment = False

			ElseIf Mid(sImportLineBuffer, 1, 4) = ":21R" Or Mid(sImportLineBuffer, 1, 4) = ":21:" Then
				' bNewInvoiceAmount is set once an amount (:32B) or remittance text (:70:) has
				' been taken, so a further :21 line starts the next transaction; exiting leaves
				' that line in the buffer to be returned.
				If bNewInvoiceAmount Then
					Exit Do
				End If
				' Ordering account, ordering bank BIC and execution date come from oCargo, where
				' :50H, :52A and :30: store them, so transactions after the first inherit these
				' header values.
				sI_Account = oCargo.I_Account
				sBANK_I_SWIFTCode = oCargo.BANK_I_SWIFTCode
				dDate_Payment = StringToDate(oCargo.DATE_Payment)
				If Mid(sImportLineBuffer, 1, 4) = ":21:" Then
					sREF_Own = Mid(sImportLineBuffer, 5)

				End If
				' When the reference is still empty, for example on a :21R line, the reference
				' held in oCargo is used.
				If EmptyString(sREF_Own) Then
					sREF_Own = oCargo.REF
				End If
				sPayType = "D"
				bGetCargo = True

				lAddInvoiceAmountOnPayment = False
				bGetI_Account = True
				bNewInvoiceAmount = False

			ElseIf Mid(sImportLineBuffer, 1, 4) = ":23E" Then
				' Column 6 skips the five-character tag with its colon, so ':23E:OTHR/SALY' yields
				' 'OTHR/SALY'; CORT and unlisted codes leave the fields unchanged.
				Select Case Mid(sImportLineBuffer, 6)
					Case "CHQB"
						eCheque = BabelFiles.ChequeType.SendToReceiver
						sE_Account = ""
					Case "URGP"
                        bPriority = True
                    Case "OTHR/SALY" 'Salary payment
                        sPayType = "S"
                        sPayCode = "203"
                    Case "OTHR/BACS"
                        sPayType = "M"
                        sPayCode = "150"
                    Case "OTHR/DMST" 'Domestic transfer
                        sPayType = "D"
                        sPayCode = "150"
                    Case "CORT" ' Bank to bank payment.
                End Select
				bGetCargo = True
				lAddInvoiceAmountOnPayment = False
				bGetI_Account = False


			ElseIf Mid(sImportLineBuffer, 1, 4) = ":30:" Then
				' The six-digit YYMMDD value gets a '20' prefix to form an eight-digit date,
				' stored on oCargo so later transactions share it.
				oCargo.DATE_Payment = "20" & Mid(sImportLineBuffer, 5, 6)
				dDate_Payment = StringToDate(oCargo.DATE_Payment)
				bGetCargo = True
				lAddInvoiceAmountOnPayment = False
				bGetI_Account = False

			ElseIf Mid(sImportLineBuffer, 1, 4) = ":32B" Then

				' ':32B:' is five characters, so the currency is columns 6 to 8 and the amount
				' starts at column 9 with a comma decimal separator, e.g. ':32B:EUR1500,25' gives
				' EUR and amount text '1500,25'.
				sMON_InvoiceCurrency = Mid(sImportLineBuffer, 6, 3)

                sMON_TransferCurrency = sMON_InvoiceCurrency

                nMON_InvoiceAmount = ConvertToAmount(Mid(sImportLineBuffer, 9), "", ",", True, False)
                nMON_TransferredAmount = nMON_InvoiceAmount

                ' Each amount line creates one invoice carrying the current own reference, which
                ' must already be set by a :21 line to be copied.
                oInvoice = oInvoices.Add("")
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.REF_Own = sREF_Own
                oInvoice.ImportFormat = iImportFormat


                bGetCargo = True
				lAddInvoiceAmountOnPayment = False
				bGetI_Account = False

				bNewInvoiceAmount = True

			ElseIf Mid(sImportLineBuffer, 1, 4) = ":50H" Then
				' The account follows ':50H:', is stripped of unwanted characters and kept on
				' oCargo so later :21 lines restore it.
				oCargo.I_Account = Trim(Mid(sImportLineBuffer, 6))
				'NB! Clean up I_Account to avoid erros such as "NO-1111111111"
				oCargo.I_Account = CheckForValidCharacters(oCargo.I_Account, False, True, False, True, "", False, "", False)
				sI_Account = oCargo.I_Account
				' The line after the :50H account is read here and not stored; the bottom of the
				' loop then reads the next tag line.
				sImportLineBuffer = ReadGenericRecord(oFile, False)
				bGetCargo = True
				lAddInvoiceAmountOnPayment = False
				bGetI_Account = True

            ElseIf Mid(sImportLineBuffer, 1, 4) = ":52A" Then

                ' Stored on oCargo too so later transactions inherit the ordering bank; its
                ' country is compared with the beneficiary bank after the loop.
                sBANK_I_SWIFTCode = Trim(Mid(sImportLineBuffer, 6))
                oCargo.BANK_I_SWIFTCode = Trim(Mid(sImportLineBuffer, 6))
                bGetCargo = True
                lAddInvoiceAmountOnPayment = False
                bGetI_Account = False


            ElseIf Mid(sImportLineBuffer, 1, 4) = ":57A" Then

                sBANK_SWIFTCode = Mid(sImportLineBuffer, 6)
                eBANK_BranchType = BabelFiles.BankBranchType.SWIFT

                bGetCargo = True


            ElseIf Mid(sImportLineBuffer, 1, 4) = ":57C" Then

                ' Slashes are removed before the two-letter prefix is checked, so '//SC123456'
                ' becomes 'SC123456', giving a sort code type and branch number '123456'; an
                ' unknown prefix keeps the full text and leaves the branch type unchanged.
                sBANK_BranchNo = Mid(sImportLineBuffer, 6)
                sBANK_BranchNo = sBANK_BranchNo.Replace("/", "")
                Select Case Left(sBANK_BranchNo, 2)
                    Case "SC" ' Sort code
                        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                        sBANK_BranchNo = Mid(sBANK_BranchNo, 3)
                    Case "FW" ' Fedwire
                        eBANK_BranchType = BabelFiles.BankBranchType.Fedwire
                        sBANK_BranchNo = Mid(sBANK_BranchNo, 3)
                    Case "BL" ' German bankleitzahl
                        eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                        sBANK_BranchNo = Mid(sBANK_BranchNo, 3)
                End Select

                bGetCargo = True

            ElseIf Mid(sImportLineBuffer, 1, 4) = ":59:" Then

                ' A slash right after ':59:' means the account is on this line and the name on the
                ' next; otherwise there is no account and this line holds the name.
                If Left(sImportLineBuffer, 5) = ":59:/" Then
                    sE_Account = Trim(Replace(Mid(sImportLineBuffer, 5), "/", "", , , CompareMethod.Text))
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                    sE_Name = Trim(sImportLineBuffer)

                Else
                    sE_Account = ""
                    sE_Name = Trim(Mid(sImportLineBuffer, 5))
                End If

                sImportLineBuffer = ReadGenericRecord(oFile, False)
                sE_Adr1 = sImportLineBuffer
                sImportLineBuffer = ReadGenericRecord(oFile, False)
                If sPayType = "D" And IsNumeric(Left(sImportLineBuffer, 4)) Then
                    sE_Zip = Left(sImportLineBuffer, 4)
                    sE_Adr2 = Trim(Mid(sImportLineBuffer, 5))
                Else
                    sE_Adr2 = Trim(sImportLineBuffer)
                End If
                sImportLineBuffer = ReadGenericRecord(oFile, False)
                ' The fourth line is optional: if it starts with ':' it is already the next tag,
                ' so no further read is done and it is dispatched on the next pass.
                If Left(sImportLineBuffer, 1) = ":" Then
                    bGetCargo = False
                Else
                    sE_Adr3 = sImportLineBuffer
                    bGetCargo = True
                End If

            ElseIf Mid(sImportLineBuffer, 1, 4) = ":70:" Then

                ' Needs an invoice created by an earlier :32B in this call; the text after ':70:'
                ' is the first freetext, and each following line without a leading ':' adds
                ' another.
                oFreetext = oInvoice.Freetexts.Add("")
                oFreetext.Text = Mid(sImportLineBuffer, 5)

				sImportLineBuffer = ReadGenericRecord(oFile, False)

				Do While Left(sImportLineBuffer, 1) <> ":" And Not oFile.AtEndOfStream
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = sImportLineBuffer
					sImportLineBuffer = ReadGenericRecord(oFile, False)
                Loop


                ' The buffer already holds the line after the text, so no read is done; setting
                ' bNewInvoiceAmount lets a following :21 close this transaction.
                bGetCargo = False
                lAddInvoiceAmountOnPayment = False
                bGetI_Account = False
                bNewInvoiceAmount = True

			ElseIf Mid(sImportLineBuffer, 1, 4) = ":71A" Then

                ' SHA and any unrecognised code charge only domestic costs to the payer, OUR
                ' charges both, BEN neither.
                Select Case Mid(sImportLineBuffer, 6)
                    Case "SHA"
                        bMON_ChargeMeAbroad = False
                        bMON_ChargeMeDomestic = True
                    Case "OUR"
                        bMON_ChargeMeAbroad = True
                        bMON_ChargeMeDomestic = True
                    Case "BEN"
                        bMON_ChargeMeAbroad = False
                        bMON_ChargeMeDomestic = False
                    Case Else
                        bMON_ChargeMeAbroad = False
                        bMON_ChargeMeDomestic = True
                End Select
                bGetCargo = True

            ElseIf Mid(sImportLineBuffer, 1, 4) = "-}" Then
                'File terminator
                sImportLineBuffer = ""
                ' The terminator is cleared, so an empty string is returned instead of the
                ' terminator line.
                Exit Do
            Else
                'Unknown tag in record
                BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)
            End If

            ' At end of stream the loop stops without another pass, so a :70: line still in the
            ' buffer is stored as freetext first.
            If oFile.AtEndOfStream Then
                If Mid(sImportLineBuffer, 1, 4) = ":70:" Then
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = Mid(sImportLineBuffer, 5)
                    sImportLineBuffer = ""
                End If
                Exit Do
            End If

            ' After :21 or :50H set the ordering account, the account and own reference select the
            ' output file id, but only when a profile is in use.
            If bGetI_Account Then
                If bProfileInUse Then
                    'Find profile to use when writing to Outfile
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)

                End If
            End If


            If bGetCargo Then
                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If

        Loop

        ' Characters 5 and 6 of a BIC are its country code; when the two banks' countries differ,
        ' the payment becomes international ('I'), overriding D, S or M set earlier.
        sBANK_AccountCountryCode = Mid(sBANK_I_SWIFTCode, 5, 2)
        sBANK_CountryCode = Mid(sBANK_SWIFTCode, 5, 2)

        If sBANK_AccountCountryCode <> sBANK_CountryCode Then
            sPayType = "I"
        End If

		' Returns the :21 or :21R line that opened the next transaction, an empty string after the
		' terminator, or the line held at end of stream.
		ReadMT101 = sImportLineBuffer

	End Function


    Private Function ReadRalvadorWages() As String

        ' Builds one payment from a semicolon-delimited row: field 1 is name and own reference, 2
        ' account, 3 beneficiary bank BIC, 4 currency, 5 address, 6 country code.
        Dim oInvoice As Invoice
        Dim lAddInvoiceAmountOnPayment As Boolean
        Dim bContinue As Boolean
        Dim bGetI_Account As Boolean


        ' The payment date is today's year, month and day, so no time part is kept.
        dDate_Payment = DateSerial(Year(Date.Today), Month(Date.Today), Microsoft.VisualBasic.DateAndTime.Day(Date.Today))
        sFormatType = "RalvadorWages"

        sI_Account = oCargo.I_Account

        sMON_TransferCurrency = xDelim(sImportLineBuffer, ";", 4, "", "", "")
        sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ";", 4, "", "", "")
        sE_Name = xDelim(sImportLineBuffer, ";", 1, "", "", "")
        ' Hyphens are removed from the account; an empty account makes the payment a cheque sent
        ' to the receiver with pay code 160.
        sE_Account = Replace(xDelim(sImportLineBuffer, ";", 2, "", "", ""), "-", "")

        If Len(Trim(sE_Account)) = 0 Then
            sPayCode = "160"
            eCheque = BabelFiles.ChequeType.SendToReceiver
        End If

        sPayType = "I"

        sBANK_SWIFTCode = xDelim(sImportLineBuffer, ";", 3, "", "", "")

        sREF_Own = xDelim(sImportLineBuffer, ";", 1, "", "", "")
        sE_Adr1 = xDelim(sImportLineBuffer, ";", 5, "", "", "")
        sE_CountryCode = xDelim(sImportLineBuffer, ";", 6, "", "", "")


        bGetI_Account = True
        bContinue = True


        ' The ordering account comes from oCargo and, when a profile is in use, selects the output
        ' file id.
        If bGetI_Account Then
            If bProfileInUse Then
                'Find profile to use when writing to Outfile
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)

            End If
        End If


        ' bContinue is always True here, so an invoice is always created; the value Invoice.Import
        ' returns replaces the buffer.
        If bContinue Then
            oInvoice = oInvoices.Add("")

            oInvoice.objXLSheet = oXLWSheet
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
            lAddInvoiceAmountOnPayment = True
        End If


        If EmptyString(xDelim(sImportLineBuffer, ";", 1, "", "", "")) Then

            sE_Adr2 = xDelim(sImportLineBuffer, ";", 5, "", "", "")
            sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 7, 99999999)
            If EmptyString(xDelim(sImportLineBuffer, ";", 1, "", "", "")) Then
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 7, 99999999)
                sE_Adr3 = xDelim(sImportLineBuffer, ";", 5, "", "", "") & " " & sE_CountryCode
                ' When that row too has an empty first field, one more row is read so the buffer
                ' moves past it.
                If EmptyString(xDelim(sImportLineBuffer, ";", 1, "", "", "")) Then
                    sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 7, 99999999)
                End If
            Else
                sE_Adr3 = sE_CountryCode
            End If
        End If
        AddInvoiceAmountOnPayment()

        ' The returned row is the first one not used as this payment's address continuation.
        ReadRalvadorWages = sImportLineBuffer
    End Function
End Class
