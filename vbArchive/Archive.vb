' Copies a tree of files, batches, payments, invoices and freetexts into archive tables, and can
' then check opening balances for one special setting. It uses two database connections: one for
' every INSERT, UPDATE and DELETE inside a transaction, and one for lookups. Call
' InitiateAndConnect first, and set TableOwner and Special before copying. Then call
' CopyDataToArchiveDB, and end with CommitCopiedDataToArchiveDB or RollbackCopiedDataToArchiveDB;
' both close the connections. A payment that is already archived is updated instead of inserted,
' and its invoices and freetexts are deleted and written again. Any failure rolls back, closes
' both connections and re-raises error 22224.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports valdeNia

''' <summary>
''' Both DAL fields start as Nothing, so every query method needs InitiateAndConnect to have run
''' first, and again after any commit, rollback or error has closed the connections.
''' </summary>
Public Class Archive
	''' <summary>
	''' Holds one of the four constants below, set by InitiateAndConnect; TransformBoolean and
	''' TransformTableName switch on it to format literals and table names.
	''' </summary>
	Private iDatabase As Short
	''' <summary>
	''' Write connection: runs every INSERT, UPDATE and DELETE and holds the transaction; the
	''' commit, rollback and error paths close it and set it to Nothing.
	''' </summary>
	Private oMyArchiveDAL As valdeNia.DAL = Nothing
	''' <summary>
	''' Read connection: used only for the existence checks, the MAX queries and the balance
	''' lookups.
	''' </summary>
	Private oMyArchiveSelectDAL As valdeNia.DAL = Nothing
	' constants for DB
	Const MSAccess As Short = 0
	''' <summary>
	''' Oracle10 and SQLServer both render booleans as -1/0, while OracleOdin renders them as 1/0
	''' (see TransformBoolean).
	''' </summary>
	Const Oracle10 As Short = 1
	Const SQLServer As Short = 2
	Const OracleOdin As Short = 3
	' If the inserts are done by the database, set this true
	' Then we don't have to commit ourself
	Private bUpdateDone As Boolean

	' Version 3.3-----------------------------
	' Setting class properties
	' - Initiated from Config, via BabelExport or BabelCompare class
	Private sOwner As String
	''' <summary>
	''' Compared with one exact uppercase text after the copy loop; any other value, including
	''' empty, skips the balance step.
	''' </summary>
	Private sSpecial As String
	' NB - if we have called BeginTrans, then CopyDataToArchiveDB has called BeginTrans
	' or another archive or pelnovik process. Avoid ROLLBACK midway, only when the process error
	Private bBeginTransRun As Boolean
	' End Version 3.3 -----------------------------

	Public Function CopyDataToArchiveDB(ByRef oBabelFiles As BabelFiles, Optional ByRef bOnlyOCR As Boolean = False, Optional ByRef bOnlyAutogiro As Boolean = False, Optional ByRef bOnlyNoStructured As Boolean = False, Optional ByVal sCalledFrom As String = "") As Boolean

		Dim oBabelFile As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim oInvoice As Invoice
		Dim oFreetext As Freetext
		Dim oProfile As Profile

		Dim bUpdateBalances As Boolean
		Dim sMySQL As String
		' bBabelFileExists and bBatchExists keep their values across the payments of one file or
		' batch, so each header row is checked and inserted at most once; bInsertPayment picks
		' INSERT or UPDATE for the payment; bInsertOK holds the filter result.
		Dim bBabelFileExists, bBatchExists, bInsertPayment, bInsertOK As Boolean
		Dim sCompanyID As String

		' Any failure below jumps to CreateArchiveDBError, whether it comes from Err.Raise or from
		' Throw. That handler rolls back, closes both connections and re-raises.
		On Error GoTo CreateArchiveDBError

		bBabelFileExists = False
		bBatchExists = False

		' The flag is set before BeginTrans. The transaction opened here is ended only by
		' CommitCopiedDataToArchiveDB or RollbackCopiedDataToArchiveDB, never inside this method
		' on success.
		oMyArchiveDAL.TEST_UseCommitFromOutside = True
		' DO NOT ROLLBACK IF NO ERROR, WE MUST COMMIT FIRST
		oMyArchiveDAL.TEST_BeginTrans()
		' NB - if we have called BeginTrans, then CopyDataToArchiveDB has called BeginTrans
		' or another archive or pelnovik process. Avoid ROLLBACK midway, only when the process error
		bBeginTransRun = True

		' Rows are keyed by Company_ID plus the in-memory Index of file, batch, payment, invoice
		' and freetext, so copying the same objects again addresses the same rows.
		For Each oBabelFile In oBabelFiles

			' The profile supplies Company_ID, the first key column of every archive row written
			' below.
			oProfile = oBabelFile.VB_Profile

			' #########################################################################################
			' Loops thru all payments and insert into db-tables
			sCompanyID = Trim$(Str(oProfile.Company_ID))

			' Version 3.3 - Set BabelFile to be written only once
			bBabelFileExists = False
			' End V 3.3

			For Each oBatch In oBabelFile.Batches

				' Version 3.3 - Set each Batch to be written once!
				bBatchExists = False
				' End V 3.3

				For Each oPayment In oBatch.Payments

					' set bInsertOk to be false - only in those cases when insert statements (Babelfile, Batch, Payment) 
					' will be run
					bInsertOK = False
					' Payments are inserted by default; only finding an existing payment row below
					' switches this to an update.
					bInsertPayment = True
					' Filter on only OCR-payments ?
					If bOnlyOCR Then
						' The three filter flags are tested in order, so if several are True the
						' first wins. For example, bOnlyOCR and bOnlyNoStructured both True keeps
						' only OCR payments.
						If vb_Utils.IsOCR(oPayment.PayCode) Then
							bInsertOK = True
						Else
							bInsertOK = False
						End If
						' 17.07.2018 - filter on autogiro
					ElseIf bOnlyAutogiro Then
						' Autogiro filter: only payments whose PayCode vb_Utils.IsAutogiro accepts
						' are archived.
						If vb_Utils.IsAutogiro(oPayment.PayCode) Then
							bInsertOK = True
						Else
							bInsertOK = False
						End If
					ElseIf bOnlyNoStructured Then
						' No-structured filter keeps a payment only if its PayCode is neither OCR
						' nor autogiro. An OCR code is skipped, an autogiro code is skipped, any
						' other code is archived.
						If vb_Utils.IsOCR(oPayment.PayCode) Then
							bInsertOK = False
						Else
							' Creditnotes may be coded with an autogiro paycode,
							' must filter those out from the noStructured run
							If vb_Utils.IsAutogiro(oPayment.PayCode) Then
								bInsertOK = False
							Else
								bInsertOK = True
							End If
						End If
					Else
						' With no filter flag set, every payment is archived.
						bInsertOK = True
					End If

					' Lookup phase: the payment is searched first, because finding it proves its
					' file and batch rows exist and makes the two parent lookups unnecessary.
					If bInsertOK Then

						' Version 3.3
						' Check if the payment is already in the archive
						sMySQL = "SELECT Babelfile_ID FROM " & sOwner & "Payment WHERE Company_ID = " & sCompanyID
						' Same four-part key as the UPDATE and DELETE statements further down.
						sMySQL = sMySQL & " AND Babelfile_ID = " & oBabelFile.Index.ToString
						sMySQL = sMySQL & " AND Batch_ID = " & oBatch.Index.ToString
						sMySQL = sMySQL & " AND Payment_ID = " & oPayment.Index.ToString
						Dim bPaymentExists As Boolean = False
						' If Reader_Execute fails, the Throw goes to the error handler, which
						' rolls back everything copied so far.
						oMyArchiveSelectDAL.SQL = sMySQL
						If oMyArchiveSelectDAL.Reader_Execute Then
							If oMyArchiveSelectDAL.Reader_HasRows Then
								bPaymentExists = True
							Else
								bPaymentExists = False
							End If
						Else
							Throw New Exception(LRSCommon(45002) & oMyArchiveSelectDAL.ErrorMessage)
						End If

						' An existing payment marks both parents as present, so neither header
						' INSERT runs, and bInsertPayment = False selects the UPDATE branch.
						If bPaymentExists Then
							' BabelFile and Batch are then also in the archive, update the payment
							bBabelFileExists = True
							bBatchExists = True
							bInsertPayment = False
						ElseIf Not bBabelFileExists Then
							sMySQL = "SELECT Babelfile_ID FROM " & sOwner & "Babelfile WHERE Company_ID = " & sCompanyID
							sMySQL = sMySQL & " AND Babelfile_ID = " & oBabelFile.Index.ToString
							oMyArchiveSelectDAL.SQL = sMySQL
							If oMyArchiveSelectDAL.Reader_Execute Then
								If oMyArchiveSelectDAL.Reader_HasRows Then
									bBabelFileExists = True
								Else
									bBabelFileExists = False
								End If
								' The loop body is empty; it only advances the reader to its end
								' before the read connection gets its next statement.
								Do While oMyArchiveSelectDAL.Reader_ReadRecord
								Loop
							Else
								Throw New Exception(LRSCommon(45002) & oMyArchiveSelectDAL.ErrorMessage)
							End If
						End If
						' Batch lookup; it also runs after a file insert, because a file known to
						' exist may still lack this batch.
						If Not bBatchExists Then
							sMySQL = "SELECT Batch_ID FROM " & sOwner & "Batch WHERE Company_ID = " & sCompanyID
							sMySQL = sMySQL & " AND Babelfile_ID = " & oBabelFile.Index.ToString
							sMySQL = sMySQL & " AND Batch_ID = " & oBatch.Index.ToString
							oMyArchiveSelectDAL.SQL = sMySQL
							If oMyArchiveSelectDAL.Reader_Execute Then
								' With no rows the flag stays False, and the batch INSERT below
								' runs.
								If oMyArchiveSelectDAL.Reader_HasRows Then
									bBatchExists = True
								End If
								Do While oMyArchiveSelectDAL.Reader_ReadRecord
								Loop
							Else
								Throw New Exception(LRSCommon(45002) & oMyArchiveSelectDAL.ErrorMessage)
							End If
						End If
					End If

					' Write phase: file, then batch, then payment, so parent rows are written
					' before their children.
					If bInsertOK Then

						If Not bBabelFileExists Then
							With oBabelFile
								sMySQL = "INSERT INTO " & sOwner & "Babelfile(Company_ID, Babelfile_ID, FilenameIn, File_ID, "
								sMySQL = sMySQL & "Ident_Sender, Ident_Receiver, MON_TransferredAmount, MON_InvoiceAmount, "
								sMySQL = sMySQL & "DATE_Production, ImportFormat, "
								sMySQL = sMySQL & "EDI_MessageNo, "
								sMySQL = sMySQL & "Bank "
								sMySQL = sMySQL & ", Exported"
								sMySQL = sMySQL & ") "
								sMySQL = sMySQL & "VALUES(" & sCompanyID & ", " & .Index.ToString
								' Right keeps the last 100 characters of FilenameIn. A
								' 130-character path loses its first 30 and keeps the file name at
								' its end.
								sMySQL = sMySQL & ", '" & EscapeQuotes(Right(.FilenameIn, 100)) & "', '" & EscapeQuotes(.File_id) & "', '" & EscapeQuotes(.IDENT_Sender)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.IDENT_Receiver) & "', " & .MON_TransferredAmount.ToString
								sMySQL = sMySQL & ", " & .MON_InvoiceAmount.ToString
								' Str puts a leading space before non-negative numbers, and Trim$
								' removes it. For example, Str(5) gives " 5" and the SQL gets "5".
								sMySQL = sMySQL & ", '" & EscapeQuotes(.DATE_Production) & "', " & Trim$(Str(.ImportFormat))
								sMySQL = sMySQL & ", '" & EscapeQuotes(.EDI_MessageNo)
								sMySQL = sMySQL & "', " & Trim$(Str(.BankByCode))
								' Exported is written as the literal 1 for every database type
								' here, not through TransformBoolean.
								sMySQL = sMySQL & ", 1"
								sMySQL = sMySQL & ")"
							End With 'oBabelFile

							oMyArchiveDAL.SQL = sMySQL
							' The check pattern used after each write: a failed execute raises
							' 22224, and zero affected rows raises 22225. Both reach
							' CreateArchiveDBError and roll back the whole run.
							If oMyArchiveDAL.ExecuteNonQuery Then
								If oMyArchiveDAL.RecordsAffected > 0 Then
									bUpdateDone = True
								Else
									Err.Raise(22225, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
								End If
							Else
								Err.Raise(22224, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
							End If
							' Marked as written so the remaining payments of this file skip the
							' file INSERT.
							bBabelFileExists = True
						End If

						If Not bBatchExists Then
							With oBatch
								sMySQL = "INSERT INTO " & sOwner & "Batch(Company_ID, Babelfile_ID, Batch_ID, "
								sMySQL = sMySQL & "I_EnterpriseNo, "
								sMySQL = sMySQL & "I_Branch, DATE_Production, REF_Own, REF_Bank, "
								sMySQL = sMySQL & "MON_TransferredAmount, MON_InvoiceAmount) "
								sMySQL = sMySQL & "VALUES(" & sCompanyID & ", " & oBabelFile.Index.ToString
								sMySQL = sMySQL & ", " & .Index.ToString
								sMySQL = sMySQL & ", '" & EscapeQuotes(.I_EnterpriseNo)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.I_Branch) & "', '" & EscapeQuotes(.DATE_Production)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.REF_Own) & "', '" & EscapeQuotes(.REF_Bank)
								sMySQL = sMySQL & "', " & .MON_TransferredAmount.ToString & ", " & .MON_InvoiceAmount.ToString
								sMySQL = sMySQL & ")"
							End With 'oBatch

							oMyArchiveDAL.SQL = sMySQL
							If oMyArchiveDAL.ExecuteNonQuery Then
								If oMyArchiveDAL.RecordsAffected > 0 Then
									bUpdateDone = True
								Else
									Err.Raise(22225, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
								End If
							Else
								Err.Raise(22224, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
							End If
							' Marked as written so the remaining payments of this batch skip the
							' batch INSERT.
							bBatchExists = True
						End If

						' New payments are inserted with the full column list; existing ones take
						' the UPDATE branch, which touches only a few columns.
						If bInsertPayment Then
							With oPayment
								sMySQL = "INSERT INTO " & sOwner & "Payment(Company_ID, Babelfile_ID, Batch_ID, Payment_ID, "
								sMySQL = sMySQL & "REF_Own, REF_Bank1, REF_Bank2, "
								sMySQL = sMySQL & "E_Account, E_Name, "
								sMySQL = sMySQL & "E_Adr1, E_Adr2, E_Adr3, E_Zip, "
								sMySQL = sMySQL & "E_City, E_CountryCode, "
								sMySQL = sMySQL & "DATE_Payment, DATE_Value, "
								sMySQL = sMySQL & "PayCode, PayType, "
								sMySQL = sMySQL & "I_Account, I_Client, "
								sMySQL = sMySQL & "I_Name, I_Adr1, I_Adr2, I_Adr3, "
								sMySQL = sMySQL & "I_Zip, I_City, I_CountryCode, "
								sMySQL = sMySQL & "MON_TransferredAmount, MON_TransferCurrency, "
								sMySQL = sMySQL & "MON_LocalAmount, MON_LocalCurrency, MON_LocalExchRate, "
								sMySQL = sMySQL & "MON_AccountAmount, MON_AccountCurrency, MON_AccountExchRate, "
								sMySQL = sMySQL & "MON_InvoiceAmount, MON_InvoiceCurrency, "
								sMySQL = sMySQL & "MON_EuroAmount, MON_EuroExchRate, "
								sMySQL = sMySQL & "MON_OriginallyPaidAmount, MON_OriginallyPaidCurrency, "
								sMySQL = sMySQL & "MON_ChargesAmount, MON_ChargesCurrency, MON_ChargeMeDomestic, MON_ChargeMeAbroad, "
								sMySQL = sMySQL & "BANK_SWIFTCode, BANK_BranchNo, BANK_Name, "
								sMySQL = sMySQL & "BANK_Adr1, BANK_Adr2, BANK_Adr3, "
								sMySQL = sMySQL & "BANK_CountryCode, BANK_SWIFTCodeCorrBank, "
								sMySQL = sMySQL & "FilenameOut_ID, Exported, "
								sMySQL = sMySQL & "MATCH_Matched, Unique_PaymentID, "
								sMySQL = sMySQL & "Text_E_Statement, Text_I_Statement, "
								sMySQL = sMySQL & "Unique_ERPID, UserID, "
								sMySQL = sMySQL & "VoucherNo, VoucherType, HowMatched, "
								sMySQL = sMySQL & "ExtraD1, ExtraD2, ExtraI1"
								sMySQL = sMySQL & ") "
								sMySQL = sMySQL & "VALUES(" & sCompanyID & ", " & oBabelFile.Index.ToString
								sMySQL = sMySQL & ", " & oBatch.Index.ToString & ", " & .Index.ToString
								' ReplaceIllegalCharactersInString runs before EscapeQuotes, so
								' the quote doubling is applied to the final text that goes into
								' the literal.
								sMySQL = sMySQL & ", '" & EscapeQuotes(ReplaceIllegalCharactersInString(.REF_Own)) & "', '" & EscapeQuotes(ReplaceIllegalCharactersInString(.REF_Bank1))
								sMySQL = sMySQL & "', '" & EscapeQuotes(ReplaceIllegalCharactersInString(.REF_Bank2))
								sMySQL = sMySQL & "', '" & EscapeQuotes(.E_Account)
								' Names, addresses and cities are cut with Left to their first 35
								' characters after cleaning, so a 40-character name loses its last
								' 5.
								sMySQL = sMySQL & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.E_Name), 35))
								sMySQL = sMySQL & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.E_Adr1), 35)) & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.E_Adr2), 35))
								sMySQL = sMySQL & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.E_Adr3), 35)) & "', '" & EscapeQuotes(.E_Zip)
								sMySQL = sMySQL & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.E_City), 35)) & "', '" & EscapeQuotes(.E_CountryCode)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.DATE_Payment)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.DATE_Value)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.PayCode) & "', '" & EscapeQuotes(.PayType)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.I_Account)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.I_Client)
								sMySQL = sMySQL & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.I_Name), 35)) & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.I_Adr1), 35))
								sMySQL = sMySQL & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.I_Adr2), 35)) & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.I_Adr3), 35))
								sMySQL = sMySQL & "', '" & EscapeQuotes(.I_Zip) & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.I_City), 35))
								sMySQL = sMySQL & "', '" & EscapeQuotes(.I_CountryCode)
								sMySQL = sMySQL & "', " & .MON_TransferredAmount.ToString & ", '" & EscapeQuotes(.MON_TransferCurrency)
								' Exchange rates pass through ToString, which follows the current
								' culture, then have commas turned into dots. A rate shown as 8,5
								' becomes 8.5 in the SQL. Amount fields are written with plain
								' ToString.
								sMySQL = sMySQL & "', " & .MON_LocalAmount.ToString & ", '" & EscapeQuotes(.MON_LocalCurrency) & "', " & .MON_LocalExchRate.ToString.Replace(",", ".")
								sMySQL = sMySQL & ", " & .MON_AccountAmount.ToString & ", '" & EscapeQuotes(.MON_AccountCurrency) & "', " & .MON_AccountExchRate.ToString.Replace(",", ".")
								sMySQL = sMySQL & ", " & .MON_InvoiceAmount.ToString & ", '" & EscapeQuotes(.MON_InvoiceCurrency)
								sMySQL = sMySQL & "', " & .MON_EuroAmount.ToString & ", " & .MON_EuroExchRate.ToString.Replace(",", ".")
								sMySQL = sMySQL & ", " & .MON_OriginallyPaidAmount.ToString & ", '" & EscapeQuotes(.MON_OriginallyPaidCurrency)
								sMySQL = sMySQL & "', " & .MON_ChargesAmount.ToString & ", '" & EscapeQuotes(.MON_ChargesCurrency)
								' TransformBoolean renders the charge flags in the literal form
								' chosen by iDatabase.
								sMySQL = sMySQL & "', " & TransformBoolean(.MON_ChargeMeDomestic) & ", " & TransformBoolean(.MON_ChargeMeAbroad)
								sMySQL = sMySQL & ", '" & EscapeQuotes(.BANK_SWIFTCode)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.BANK_BranchNo) & "', '" & EscapeQuotes(ReplaceIllegalCharactersInString(.BANK_Name))
								sMySQL = sMySQL & "', '" & EscapeQuotes(ReplaceIllegalCharactersInString(.BANK_Adr1)) & "', '" & EscapeQuotes(ReplaceIllegalCharactersInString(.BANK_Adr2))
								sMySQL = sMySQL & "', '" & EscapeQuotes(ReplaceIllegalCharactersInString(.BANK_Adr3)) & "', '" & EscapeQuotes(.BANK_CountryCode)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.BANK_SWIFTCodeCorrBank)
								sMySQL = sMySQL & "', " & .VB_FilenameOut_ID.ToString
								' OCR and autogiro runs archive every payment as exported and
								' matched, whatever the payment object holds; other runs copy the
								' object's own Exported and MATCH_Matched.
								If bOnlyOCR Or bOnlyAutogiro Then
									sMySQL = sMySQL & ", " & TransformBoolean(True)
									sMySQL = sMySQL & ", " & Trim$(Str(valdeNia.BabelFiles.MatchStatus.Matched))
								Else
									sMySQL = sMySQL & ", " & TransformBoolean(.Exported)
									sMySQL = sMySQL & ", " & Trim$(Str(.MATCH_Matched))
								End If
								sMySQL = sMySQL & ", " & Trim$(Str(.Unique_PaymentID))
								sMySQL = sMySQL & ", '" & EscapeQuotes(ReplaceIllegalCharactersInString(.Text_E_Statement)) & "', '" & EscapeQuotes(ReplaceIllegalCharactersInString(.Text_I_Statement))
								sMySQL = sMySQL & "', '" & EscapeQuotes(.Unique_ERPID) & "', '" & EscapeQuotes(ReplaceIllegalCharactersInString(.UserID))
								sMySQL = sMySQL & "', '" & EscapeQuotes(.VoucherNo) & "', '" & EscapeQuotes(.VoucherType)
								' After trimming, HowMatched keeps its last 250 characters. Unlike
								' the UPDATE branch, line breaks are not removed here.
								sMySQL = sMySQL & "', '" & EscapeQuotes(Right(Trim$(ReplaceIllegalCharactersInString(.MATCH_HowMatched)), 250))
								sMySQL = sMySQL & "', '" & EscapeQuotes(.ExtraD1) & "', '" & EscapeQuotes(.ExtraD2) & "', '" & EscapeQuotes(.ExtraI1)
								' The closing quote ends the ExtraI1 literal started on the line
								' above.
								sMySQL = sMySQL & "')"
							End With 'oPayment

							oMyArchiveDAL.SQL = sMySQL
							If oMyArchiveDAL.ExecuteNonQuery Then
								If oMyArchiveDAL.RecordsAffected > 0 Then
									bUpdateDone = True
								Else
									Err.Raise(22225, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
								End If
							Else
								Err.Raise(22224, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
							End If
						Else
							' Payment already in the archive, update it
							With oPayment
								' The UPDATE refreshes only Match_Matched, MON_LocalExchRate,
								' E_Name, ExtraD1, Exported and HowMatched; every other archived
								' column keeps its earlier value.
								sMySQL = "UPDATE " & sOwner & "Payment SET Match_Matched = " & Trim$(Str(.MATCH_Matched))
								sMySQL = sMySQL & ", MON_LocalExchRate = " & .MON_LocalExchRate.ToString.Replace(",", ".")
								sMySQL = sMySQL & ", E_Name = '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.E_Name), 35))
								sMySQL = sMySQL & "', ExtraD1 = '" & EscapeQuotes(ReplaceIllegalCharactersInString(.ExtraD1))
								sMySQL = sMySQL & "', Exported = " & TransformBoolean(.Exported)
								' Carriage-return/line-feed pairs are removed after the
								' 250-character cut, so the stored value can be shorter than 250.
								sMySQL = sMySQL & ", HowMatched = '" & EscapeQuotes(Replace(Right(Trim$(ReplaceIllegalCharactersInString(.MATCH_HowMatched)), 250), vbCrLf, ""))
								sMySQL = sMySQL & "' WHERE Company_ID = " & sCompanyID
								sMySQL = sMySQL & " AND Babelfile_ID = " & oBabelFile.Index.ToString
								sMySQL = sMySQL & " AND Batch_ID = " & oBatch.Index.ToString
								sMySQL = sMySQL & " AND Payment_ID = " & .Index.ToString
							End With 'oPayment

							oMyArchiveDAL.SQL = sMySQL
							If oMyArchiveDAL.ExecuteNonQuery Then
								If oMyArchiveDAL.RecordsAffected > 0 Then
									bUpdateDone = True
								Else
									Err.Raise(22225, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
								End If
							Else
								Err.Raise(22224, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
							End If

							' Remove freetexts and invoices, they will be inserted again
							sMySQL = "DELETE FROM " & sOwner & TransformTableName("Freetext") & " WHERE Company_ID = " & oProfile.Company_ID.ToString & " AND BabelFile_ID = " & oBabelFile.Index.ToString & " AND Batch_ID = " & oBatch.Index.ToString & " AND Payment_ID = " & oPayment.Index.ToString
							oMyArchiveDAL.SQL = sMySQL
							If oMyArchiveDAL.ExecuteNonQuery Then
								' Deleting zero rows is not an error here: a payment may have had
								' no invoices or freetexts.
								If oMyArchiveDAL.RecordsAffected > 0 Then
									bUpdateDone = True
								End If
							Else
								Err.Raise(22224, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
							End If

							sMySQL = "DELETE FROM " & sOwner & "Invoice WHERE Company_ID = " & oProfile.Company_ID.ToString & " AND BabelFile_ID = " & oBabelFile.Index.ToString & " AND Batch_ID = " & oBatch.Index.ToString & " AND Payment_ID = " & oPayment.Index.ToString
							oMyArchiveDAL.SQL = sMySQL
							If oMyArchiveDAL.ExecuteNonQuery Then
								If oMyArchiveDAL.RecordsAffected > 0 Then
									bUpdateDone = True
								End If
							Else
								Err.Raise(22224, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
							End If
						End If

						' Loop thru invoices for each payment
						For Each oInvoice In oPayment.Invoices

							' Runs for new and for updated payments alike, since the update branch
							' has just deleted the old invoice rows.
							With oInvoice
								sMySQL = "INSERT INTO " & sOwner & "Invoice(Company_ID, Babelfile_ID, Batch_ID, Payment_ID, Invoice_ID, "
								sMySQL = sMySQL & "MON_InvoiceAmount, MON_TransferredAmount, MON_AccountAmount, MON_LocalAmount, "
								sMySQL = sMySQL & "REF_Own, REF_Bank, "
								sMySQL = sMySQL & "InvoiceNo, CustomerNo, Unique_Id, STATEBANK_Code, "
								sMySQL = sMySQL & "STATEBANK_Text, STATEBANK_DATE, MATCH_Original, "
								sMySQL = sMySQL & "MATCH_Final, MATCH_Matched, MyField, "
								sMySQL = sMySQL & "MATCH_Type, MATCH_ID, MATCH_PartlyPaid, "
								sMySQL = sMySQL & "MATCH_ClientNo, Extra1) "
								sMySQL = sMySQL & "VALUES(" & sCompanyID & ", " & oBabelFile.Index.ToString & ", " & oBatch.Index.ToString & ", " & oPayment.Index.ToString & ", " & oInvoice.Index.ToString
								sMySQL = sMySQL & ", " & .MON_InvoiceAmount.ToString & ", " & .MON_TransferredAmount.ToString
								sMySQL = sMySQL & ", " & .MON_AccountAmount.ToString & ", " & .MON_LocalAmount.ToString
								sMySQL = sMySQL & ", '" & EscapeQuotes(ReplaceIllegalCharactersInString(.REF_Own)) & "', '" & EscapeQuotes(ReplaceIllegalCharactersInString(.REF_Bank))
								' InvoiceNo is cut to its first 30 characters; CustomerNo is not
								' shortened.
								sMySQL = sMySQL & "', '" & EscapeQuotes(Left(ReplaceIllegalCharactersInString(.InvoiceNo), 30)) & "', '" & EscapeQuotes(ReplaceIllegalCharactersInString(.CustomerNo))
								sMySQL = sMySQL & "', '" & EscapeQuotes(.Unique_Id) & "', '" & EscapeQuotes(.STATEBANK_Code)
								sMySQL = sMySQL & "', '" & EscapeQuotes(.STATEBANK_Text) & "', '" & EscapeQuotes(.STATEBANK_DATE)
								sMySQL = sMySQL & "', " & TransformBoolean(.MATCH_Original)
								sMySQL = sMySQL & ", " & TransformBoolean(.MATCH_Final)
								' As for the payment row, OCR and autogiro runs force the
								' invoice's MATCH_Matched to true.
								If bOnlyOCR Or bOnlyAutogiro Then
									sMySQL = sMySQL & ", " & TransformBoolean(True)
								Else
									sMySQL = sMySQL & ", " & TransformBoolean(.MATCH_Matched)
								End If
								' Trim$(Str()) removes the leading space Str adds to a
								' non-negative match type.
								sMySQL = sMySQL & ", '" & EscapeQuotes(.MyField) & "', " & Trim$(Str(.MATCH_MatchType))
								sMySQL = sMySQL & ", '" & EscapeQuotes(.MATCH_ID)
								sMySQL = sMySQL & "', " & TransformBoolean(.MATCH_PartlyPaid)
								sMySQL = sMySQL & ", '" & EscapeQuotes(.MATCH_ClientNo) & "', '" & EscapeQuotes(.Extra1) & "'"
								sMySQL = sMySQL & ")"

							End With 'oInvoice

							oMyArchiveDAL.SQL = sMySQL

							If oMyArchiveDAL.ExecuteNonQuery Then
								If oMyArchiveDAL.RecordsAffected > 0 Then
									bUpdateDone = True
								Else
									Err.Raise(22225, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
								End If
							Else
								Err.Raise(22224, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
							End If

							' Each freetext is keyed under its invoice by the invoice Index and
							' its own Index.
							For Each oFreetext In oInvoice.Freetexts

								With oFreetext
									' The table name goes through TransformTableName so that it
									' matches the DELETE above on every database type.
									sMySQL = "INSERT INTO " & sOwner & TransformTableName("Freetext") & "(Company_ID, Babelfile_ID, Batch_ID, Payment_ID, "
									sMySQL = sMySQL & "Invoice_ID, Freetext_ID, Qualifier, XText) "
									sMySQL = sMySQL & "VALUES(" & sCompanyID & ", " & Trim$(Str(oBabelFile.Index))
									sMySQL = sMySQL & ", " & Trim$(Str(oBatch.Index)) & ", " & Trim$(Str(oPayment.Index))
									sMySQL = sMySQL & ", " & Trim$(Str(oInvoice.Index)) & ", " & Trim$(Str(.Index))
									sMySQL = sMySQL & ", " & Trim$(Str(.Qualifier))
									sMySQL = sMySQL & ", '" & EscapeQuotes(ReplaceIllegalCharactersInString(.Text))
									sMySQL = sMySQL & "')"
								End With 'oFreetext

								oMyArchiveDAL.SQL = sMySQL
								If oMyArchiveDAL.ExecuteNonQuery Then
									If oMyArchiveDAL.RecordsAffected > 0 Then
										bUpdateDone = True
									Else
										Err.Raise(22225, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
									End If
								Else
									Err.Raise(22224, "CopyDataToArchiveDB", oMyArchiveDAL.ErrorMessage & vbNewLine & vbNewLine & "SQL: " & sMySQL)
								End If

							Next 'oFreetext

						Next 'oInvoice
						' End Version 3.3
					End If

				Next 'oPayment

				' reset batchexists for next batch
				bBatchExists = False

			Next 'oBatch

			' reset babelfileexists for next babelfile
			bBabelFileExists = False

		Next 'oBabelFile

		'    Update balances for Miderel liv
		'    ------------------------------------
		If sSpecial = "MIDEREL LIV" Then
			' update balances for this company:
			bUpdateBalances = UpdateBalancesForMiderel(oBabelFiles)
		End If

		' The rows are still uncommitted at this point; the caller must follow with
		' CommitCopiedDataToArchiveDB or RollbackCopiedDataToArchiveDB.
		CopyDataToArchiveDB = True
		On Error GoTo 0
		Exit Function

' Error path for every raised or thrown error in the copy loop and the balance step.
CreateArchiveDBError:

		CopyDataToArchiveDB = False
		' The rollback also closes both connections and sets them to Nothing, so the two Close
		' blocks below find Nothing and are skipped.
		RollbackCopiedDataToArchiveDB()

		If Not oMyArchiveDAL Is Nothing Then
			oMyArchiveDAL.Close()
			oMyArchiveDAL = Nothing
		End If
		If Not oMyArchiveSelectDAL Is Nothing Then
			oMyArchiveSelectDAL.Close()
			oMyArchiveSelectDAL = Nothing
		End If

		' The last SQL text built is appended to the message when EmptyString reports it is not
		' empty, so the failing statement can be seen by the caller.
		If Not EmptyString(sMySQL) Then
			Err.Raise(22224, "CopyDataToArchiveDB", Err.Description & vbCrLf & "SQL: " & sMySQL)
		Else
			Err.Raise(22224, "CopyDataToArchiveDB", Err.Description)
		End If

	End Function
	''' <summary>
	''' When bCloseConnection is False both connections stay open, so more statements can run
	''' without a new InitiateAndConnect.
	''' </summary>
	Public Function CommitCopiedDataToArchiveDB(Optional ByVal bCloseConnection As Boolean = True) As Boolean

		' Version 3.3
		' NB - if we have called BeginTrans, then CopyDataToArchiveDB has called BeginTrans
		' or another archive or pelnovik process. Avoid ROLLBACK midway, only when the process error
		If bBeginTransRun Then
			' Commits only if CopyDataToArchiveDB opened a transaction; otherwise the method just
			' resets the flags and closes the connections.
			oMyArchiveDAL.TEST_CommitTrans()
		End If
		' Cleared so that a second Commit or Rollback call does not try to end the same
		' transaction again.
		bBeginTransRun = False

		bUpdateDone = False
		If bCloseConnection Then
			If Not oMyArchiveDAL Is Nothing Then
				oMyArchiveDAL.Close()
				oMyArchiveDAL = Nothing
			End If
			If Not oMyArchiveSelectDAL Is Nothing Then
				oMyArchiveSelectDAL.Close()
				oMyArchiveSelectDAL = Nothing
			End If
		End If

	End Function
	''' <summary>
	''' Unlike the commit, this always closes both connections, so InitiateAndConnect is needed
	''' before any further use.
	''' </summary>
	Public Function RollbackCopiedDataToArchiveDB() As Boolean
		' Version 3.3
		' NB - if we have called BeginTrans, then CopyDataToArchiveDB has called BeginTrans
		' or another archive or pelnovik process. Avoid ROLLBACK midway, only when the process error
		If bBeginTransRun Then
			' Rolls back only when a transaction was begun. A second call, such as the copy
			' handler running after the balance handler, finds bBeginTransRun False and only
			' closes.
			oMyArchiveDAL.TEST_Rollback()
		End If
		bBeginTransRun = False

		bUpdateDone = False
		If Not oMyArchiveDAL Is Nothing Then
			oMyArchiveDAL.Close()
			oMyArchiveDAL = Nothing
		End If
		If Not oMyArchiveSelectDAL Is Nothing Then
			oMyArchiveSelectDAL.Close()
			oMyArchiveSelectDAL = Nothing
		End If

	End Function
	Public WriteOnly Property ConnectionString() As String
		Set(ByVal Value As String)
			' Testmode

		End Set
	End Property
	' Set only property, Owner and version of PelnoVik-db
	Public WriteOnly Property TableOwner() As String
		Set(ByVal Value As String)
			' The owner text is joined directly in front of each table name, so it must carry its
			' own separator: "dbo." gives "dbo.Payment", while "dbo" would give "dboPayment".
			sOwner = Value
		End Set
	End Property
	' Set only property, special condition
	Public WriteOnly Property Special() As String
		Set(ByVal Value As String)
			' Read only by CopyDataToArchiveDB to decide whether the balance step runs after the
			' copy.
			sSpecial = Value
		End Set
	End Property
	''' <summary>
	''' Stores the database type and connects both DAL objects with TypeOfDB ArchiveDB and
	''' Company_ID 1. If either connection fails, the DAL's ErrorMessage is thrown.
	''' </summary>
	Public Function InitiateAndConnect(ByRef sConnectionString As String, ByRef iDatabaseType As Short) As Boolean

		iDatabase = iDatabaseType

		oMyArchiveDAL = New valdeNia.DAL
		' The archive database type is set before ConnectToDB, so the connection opened is the
		' archive one.
		oMyArchiveDAL.TypeOfDB = DAL.DatabaseType.ArchiveDB
		oMyArchiveDAL.Company_ID = 1
		If oMyArchiveDAL.ConnectToDB() = False Then
			Throw New Exception(oMyArchiveDAL.ErrorMessage)
		End If

		oMyArchiveDAL.TEST_UseCommitFromOutside = True

		' The second connection is created with the same settings and used only for reads.
		oMyArchiveSelectDAL = New valdeNia.DAL
		oMyArchiveSelectDAL.TypeOfDB = DAL.DatabaseType.ArchiveDB
		oMyArchiveSelectDAL.Company_ID = 1
		oMyArchiveSelectDAL.TEST_UseCommitFromOutside = True

		If oMyArchiveSelectDAL.ConnectToDB() = False Then
			Throw New Exception(oMyArchiveSelectDAL.ErrorMessage)
		End If

	End Function
	''' <summary>
	''' Returns the highest BabelFile_ID stored for the company. If the reader has no rows the
	''' result is 0, and a value Val cannot read as a number also gives 0.
	''' </summary>
	Public Function RetrievelastUsedBabelFile_ID(ByRef sCompanyID As String) As Integer
		Dim sMySelectSQL As String
		sMySelectSQL = "SELECT MAX(BabelFile_ID) AS BabelFile_ID FROM " & sOwner & "BabelFile WHERE Company_ID = " & sCompanyID
		' Find last BabelFile_ID
		oMyArchiveSelectDAL.SQL = sMySelectSQL
		' A failed read throws instead of returning a value, so callers never receive a default
		' number for a broken query.
		If oMyArchiveSelectDAL.Reader_Execute Then
			If oMyArchiveSelectDAL.Reader_HasRows Then
				Do While oMyArchiveSelectDAL.Reader_ReadRecord
					' The loop keeps the value of the last row read; MAX yields a single row.
					RetrievelastUsedBabelFile_ID = CLng(Val(oMyArchiveSelectDAL.Reader_GetString("BabelFile_ID", True)))
				Loop
			Else
				RetrievelastUsedBabelFile_ID = 0
			End If
		Else
			Throw New Exception(LRSCommon(45002) & oMyArchiveSelectDAL.ErrorMessage)
		End If

	End Function
	' ----------
	Private Sub Class_Initialize_Renamed()
		' initialize your class variables
		bUpdateDone = False
		' No transaction is open yet, so a commit or rollback before any copy does not call the
		' DAL.
		bBeginTransRun = False
		' An empty owner means the table names are used without a prefix.
		sOwner = ""

	End Sub
	''' <summary>
	''' Runs the field initialization before any property or method is used.
	''' </summary>
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	Private Sub Class_Terminate_Renamed()
		' release all memory
		If Not oMyArchiveDAL Is Nothing Then
			oMyArchiveDAL = Nothing
		End If
		If Not oMyArchiveSelectDAL Is Nothing Then
			oMyArchiveSelectDAL = Nothing
		End If
		iDatabase = -1
	End Sub
	''' <summary>
	''' Renders a boolean in the literal form of the current database type. For example, True is
	''' "True" for MSAccess, "-1" for Oracle10 and SQLServer, and "1" for OracleOdin; any unknown
	''' iDatabase value falls back to "True"/"False".
	''' </summary>
	Private Function TransformBoolean(ByRef bValue As Boolean) As String

		Select Case iDatabase
			Case MSAccess
				If bValue Then
					TransformBoolean = "True"
				Else
					TransformBoolean = "False"
				End If
			Case Oracle10
				If bValue Then
					TransformBoolean = "-1"
				Else
					TransformBoolean = "0"
				End If
			Case OracleOdin
				If bValue Then
					TransformBoolean = "1"
				Else
					TransformBoolean = "0"
				End If
			Case SQLServer
				If bValue Then
					TransformBoolean = "-1"
				Else
					TransformBoolean = "0"
				End If
			Case Else
				If bValue Then
					TransformBoolean = "True"
				Else
					TransformBoolean = "False"
				End If
		End Select

	End Function
	''' <summary>
	''' Only the name FREETEXT, compared case-insensitively, is changed, and only for SQLServer,
	''' where it becomes "Ftext". Any other name, or any other database type, is returned exactly as
	''' passed in.
	''' </summary>
	Private Function TransformTableName(ByRef sTableName As String) As String

		Select Case UCase(sTableName)
			Case "FREETEXT"
				Select Case iDatabase
					Case MSAccess
						TransformTableName = sTableName
					Case Oracle10
						TransformTableName = sTableName
					Case SQLServer
						' Because of name conflict with RDBMS function SQL Server 2008
						' Freetext() is a new Table Valued function
						TransformTableName = "Ftext"
					Case Else
						TransformTableName = sTableName
				End Select
			Case Else
				TransformTableName = sTableName
		End Select

	End Function
	''' <summary>
	''' Nothing is returned as an empty string, so the SQL still gets an empty literal ''. For
	''' example, O'Neil becomes O''Neil.
	''' </summary>
	Private Function EscapeQuotes(ByVal sValue As String) As String
		' Doubles single quotes so the value stays inside its SQL string literal
		If sValue Is Nothing Then
			Return ""
		End If
		Return sValue.Replace("'", "''")
	End Function
	''' <summary>
	''' Finds the earliest DATE_Payment over all payments and passes it to SybeVelUpdateBalance for
	''' company "1". If there are no payments, the sentinel is never lowered, no balance check runs,
	''' and the function returns True.
	''' </summary>
	Private Function UpdateBalancesForMiderel(ByRef oBabelFiles As BabelFiles) As Boolean
		' This function is made historically for a balancing-issue, but
		'   may be useful in other cases with balancing

		' There are two basic situations:
		' 1) Miderel Liv have earlier been processed in PelnoVik, and all/some balances have been
		'    calculated and set correct in the DB
		' 2) Miderel liv haven't been processed in PelnoVik before, except that the first IB-balance
		'    and firstdate is set in table IBSaldo.
		' Note that the dates in IBSaldo are coded as "one day before statementstarts".
		' example:
		' If statement on a Miderel liv-account starts 20101201, then the date in the IBSaldo-table
		' must be 20101130
		' #######################################
		' Several rules when using IBSaldo-table:
		' 1) If no rows for this companyno in the table, PelnoVik can't retrieve an IB balance.
		' 2) If IBSaldo-table is used, and contain correct data, PelnoVik should not update/change
		'    the table. This table will only be used to initiate balance-checking
		' #######################################

		' in all cases, find the first date.
		Dim oBabelFile As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment

		' Errors here, including those re-raised by SybeVelUpdateBalance, go to
		' UpdateBalancesForMiderel_Error.
		On Error GoTo UpdateBalancesForMiderel_Error

		Dim bStatus As Boolean = True
		' Starts above any real date so that the first payment date always replaces it.
		Dim sNewStartDate As String = "29990101"

		' Check all files, Batches, and Payments
		' set earliest date in sNewStartDate
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				For Each oPayment In oBatch.Payments
					' The dates are compared as strings, which follows date order only for
					' same-length year-first strings. For example, "20101201" is less than
					' "29990101".
					If oPayment.DATE_Payment < sNewStartDate Then
						sNewStartDate = oPayment.DATE_Payment
					End If
				Next
			Next
		Next

		' run update for ONE company at a time
		If sNewStartDate < "29990101" Then
			' The company ID is the literal "1", not the profile's Company_ID used in the copy
			' loop.
			bStatus = SybeVelUpdateBalance(sNewStartDate, "1")
		End If

		UpdateBalancesForMiderel = bStatus

		On Error GoTo 0
		Exit Function

' Error path reached after the copied rows are already written but not yet committed.
UpdateBalancesForMiderel_Error:

		UpdateBalancesForMiderel = False
		' Rolls back the whole copy, so a balance failure also discards all the archived rows.
		RollbackCopiedDataToArchiveDB()
		' Re-raised as 22224, so CopyDataToArchiveDB's handler also fails; its own rollback call
		' then finds no transaction open.
		Err.Raise(22224, "UpdateBalancesForMiderel", Err.Description)

	End Function
	''' <summary>
	''' Looks for an opening balance for the new data. It uses the latest Saldo row dated before the
	''' day before sStartDate; if there is none, it takes the IBSaldo row, which must be dated
	''' exactly one day before sStartDate. sStartDate is ByRef, so the caller sees the start date
	''' this method moves.
	''' </summary>
	Public Function SybeVelUpdateBalance(ByRef sStartDate As String, ByRef sCompanyID As String, Optional ByRef sErrorstringToReturn As String = "", Optional ByRef bCalledFromOutside As Boolean = False) As Boolean

		Dim sOldEndDate As String

		' With bCalledFromOutside True, failures return False and the message in
		' sErrorstringToReturn instead of raising.
		On Error GoTo CreateArchiveDBError

		Dim nIB As Double
		Dim dStartDate, dOldEndDate As Date
		Dim sMySelectSQL As String
		Dim dTemp As Date

		' Fetch EndDate from last run
		sMySelectSQL = "SELECT MAX(DATE_Payment) AS EndDate FROM " & sOwner & "Payment WHERE Company_ID = " & sCompanyID
		' Runs on the read connection, so it sees only rows committed or visible to that
		' connection.
		oMyArchiveSelectDAL.SQL = sMySelectSQL

		If oMyArchiveSelectDAL.Reader_Execute Then
			If oMyArchiveSelectDAL.Reader_HasRows Then
				Do While oMyArchiveSelectDAL.Reader_ReadRecord
					sOldEndDate = oMyArchiveSelectDAL.Reader_GetString("EndDate", True)
				Loop
			Else
				'Set EndDate to empty if null
				sOldEndDate = ""
			End If
		Else
			Throw New Exception(LRSCommon(45002) & oMyArchiveSelectDAL.ErrorMessage)
		End If

		' FromOADate(ToOADate ± 1) below moves a date by exactly one calendar day.
		dStartDate = StringToDate(sStartDate)
		dOldEndDate = StringToDate(sOldEndDate)

		' 03.02.2014 - Must take into consideration the possibility that somebody have
		' imported statements in PelnoVik as well.
		' Find UB from Saldo with a date before the first date of the new statements
		sMySelectSQL = "SELECT UB, Date FROM " & sOwner & "Saldo WHERE Date = (SELECT MAX(Date) FROM " & sOwner & "Saldo WHERE Date < '" & DateToString(System.DateTime.FromOADate(dStartDate.ToOADate - 1)) & "' AND Company_ID =  " & sCompanyID & ") AND Company_ID = " & sCompanyID
		' The subquery takes the latest Saldo date before the day before the start, and the outer
		' query fetches the UB of that date. For example, with a start of 2 March the cutoff is 1
		' March; if the latest earlier row is 25 February, that row's UB is used.
		oMyArchiveSelectDAL.SQL = sMySelectSQL

		If oMyArchiveSelectDAL.Reader_Execute Then
			If oMyArchiveSelectDAL.Reader_HasRows Then
				Do While oMyArchiveSelectDAL.Reader_ReadRecord
					sOldEndDate = oMyArchiveSelectDAL.Reader_GetString("Date", True)
					dTemp = StringToDate(oMyArchiveSelectDAL.Reader_GetString("Date", True))
					' New startdate is the day after the balance date
					dStartDate = System.DateTime.FromOADate(dTemp.ToOADate + 1)
					sStartDate = DateToString(dStartDate)
					' CDbl parses UB using the current culture's decimal separator.
					nIB = CDbl(oMyArchiveSelectDAL.Reader_GetString("UB", True))
				Loop
			Else
				' No balance found, use the initial balance from IBSaldo
				sMySelectSQL = "SELECT Date, UB FROM " & sOwner & "IBSaldo WHERE Company_ID = " & sCompanyID

				oMyArchiveSelectDAL.SQL = sMySelectSQL
				If oMyArchiveSelectDAL.Reader_Execute Then
					If oMyArchiveSelectDAL.Reader_HasRows Then
						Do While oMyArchiveSelectDAL.Reader_ReadRecord
							' If IBSaldo.Date correspond with statementstartdate -1,
							' then we have a correct IBSaldo and we may proceed
							If oMyArchiveSelectDAL.Reader_GetString("Date", True) = DateToString(System.DateTime.FromOADate(dStartDate.ToOADate - 1)) Then
								sStartDate = oMyArchiveSelectDAL.Reader_GetString("Date", True)
								nIB = CDbl(oMyArchiveSelectDAL.Reader_GetString("UB", True))
							Else
								' If not correct, set message and stop
								Err.Raise(7655, "SybeVelUpdateBalance", "PelnoVik is not able to retrieve a correct balance , because the initial balance set in the table IBSaldo doesn't correspond to the imported data." & vbNewLine & "The date stated in IBSaldo must be one day earlier than the first date on the imported file." & vbNewLine & "Date in IBSaldo: " & oMyArchiveSelectDAL.Reader_GetString("Date", True) & vbNewLine & "First date on importfile: " & DateToString(dStartDate))
							End If
						Loop
					Else
						' No IBSaldo row for the company means there is no opening balance at all,
						' which raises 7654.
						Err.Raise(7654, "SybeVelUpdateBalance", "PelnoVik is not able to retrieve a correct balance , because no initial balance is set in the table IBSaldo!")
					End If
				Else
					Throw New Exception(LRSCommon(45002) & oMyArchiveSelectDAL.ErrorMessage)
				End If
			End If
		Else
			Throw New Exception(LRSCommon(45002) & oMyArchiveSelectDAL.ErrorMessage)
		End If

		SybeVelUpdateBalance = True
		On Error GoTo 0
		Exit Function
' Error path for both the raised balance errors and the thrown read errors above.
CreateArchiveDBError:
		SybeVelUpdateBalance = False

		' Rolls back the archive transaction even when the error is returned rather than raised.
		RollbackCopiedDataToArchiveDB()

		If bCalledFromOutside Then
			sErrorstringToReturn = Err.Description
		Else
			' When not called from outside, the error is re-raised as 22224 for
			' UpdateBalancesForMiderel's handler.
			Err.Raise(22224, "SybeVelUpdateBalance", Err.Description)
		End If
	End Function

End Class
