' Turns matched payments held in a set of BabelFiles into output records. TreatNRXGLFile writes a
' pair of fixed-width GL lines for each final OCR-matched invoice, and it deletes its output file
' when no line was written. TreatAlbelio_OCRTP looks up 15-character OCR references in an ERP
' database and rewrites the matching payments and references using the accounts of client "99". It
' then exports the files through Start.ExportBabel and marks every file, batch, payment and
' invoice with status "02". TreatEvvanix adds a NEW or OLD suffix to each payment's REF_Own. Loop
' variables such as oClient, oFilesetup and oProfile are not declared in these functions, and the
' code relies on them keeping the item found when a loop is left early.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.FileIO
Imports Scripting
Imports System.IO
Imports System.Text.RegularExpressions

Partial Module TreatSpecial
	
	''' <summary>
	''' Returns True once all loops finish. Any error closes the output file and is raised again, so
	''' a caller never gets False back. sSpecial only switches on the forced matching of unmatched
	''' payments.
	''' </summary>
	Public Function TreatNRXGLFile(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef sGLFileFixed As String, ByRef bGLBank As Boolean, ByRef sSpecial As String) As Boolean

		Dim sMySQL As String 'Not used to SQL, but to put result from freetext together
		Dim fs As Scripting.FileSystemObject
		Dim a1 As Scripting.TextStream
		Dim nAmount As Double
		Dim sLine As String = ""
		Dim sFilenameOut As String
		'NB! Pass GL and not Bank for this client
        Dim sDay As String, sMonth As String, sYear As String, sLogicalID As String, sPhysicalID As String, sRULE As String
		Dim sInterestCode As String, sIO_Key As String, sSettlement_Type As String, sTransCode As String
		Dim lCustomerNumber As Integer
		Dim iBatchCounter As Short
		Dim bOKToPost, bExportoBabel As Boolean
		Dim lCounter As Integer
		Dim sOldAccountNo, sClientNo, sOldInvoiceNo As String
		Dim dMON_TransferredAmount As Double
		Dim sInvoiceNo As String
		Dim iFilenameOutNo, iFormat_ID As Short
		Dim sTretten As String
		Dim sOldI_Account As String
        Dim sGLAccount As String
        Dim iFilenameInNo, iFilenameOut_ID As Short
        Dim sEntityCode As String
        Dim sText As String

        ' Every failure jumps to errCode, including the missing-client error raised below, and the
        ' file is closed there before the error is raised again.
        On Error GoTo errCode

		TreatNRXGLFile = False

		fs = New Scripting.FileSystemObject

        ' The target name is sGLFileFixed with its date/time stamp replaced. Opening for
        ' appending, with create set to True, keeps lines already in the file and creates the file
        ' when it is absent. TristateFalse writes it as ASCII.
        sFilenameOut = vb_Utils.ReplaceDateTimeStamp(sGLFileFixed, False)
		a1 = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

		bExportoBabel = False
		sOldI_Account = ""
		sClientNo = ""
		sInvoiceNo = ""
		iFilenameInNo = -1
		dMON_TransferredAmount = 0
		For Each oBabelFile In oBabelFiles
			For Each oBatch In oBabelFile.Batches
				If oBatch.Payments.Count > 0 Then
					' The client lookup runs only when a batch's first payment has a different
					' I_Account from the previous batch. Consecutive batches for the same account
					' therefore reuse oClient and sGLAccount.
					If sOldI_Account <> oBatch.Payments.Item(1).I_Account Then
						' New bank/client
						sOldI_Account = oBatch.Payments.Item(1).I_Account
						oClient = Start.FindClient(oBabelFile.VB_Profile, oBabelFile.VB_FileSetupID, sOldI_Account, oBabelFile.FilenameIn, 1, False)
						iFilenameOut_ID = oBabelFile.VB_FileSetupID

						'YOU MUST 'SET' THE NAME OF THE ACCOUNT IN ACCOUNTS.LRS
						If oClient Is Nothing Then
							' FindClient gives Nothing when the account is not set up for any
							' client; error 15701 carries the account number and goes to errCode.
							Err.Raise(15701, "TreatNRXGLFile", LRS(15701, sOldI_Account, Nothing, Nothing))
						End If

						' The comparison is trimmed, so padding on either side does not block a
						' match. When no account matches, sGLAccount keeps the value from the
						' previous lookup.
						For Each oaccount In oClient.Accounts
							If VB.Trim(sOldI_Account) = VB.Trim(oaccount.Account) Then
								sGLAccount = VB.Trim(oaccount.GLAccount)
								Exit For
							End If
						Next oaccount

					End If

					For Each oPayment In oBatch.Payments

						' iBatchCounter counts freetexts over all invoices of one payment, not per
						' invoice. At most two freetexts in total are joined, and once the count
						' passes 2, every further freetext loop exits at once.
						iBatchCounter = 0
						'one line for each invoice/match
						sMySQL = ""
						' Only invoices flagged MATCH_Original add freetext to the payment
						' description.
						For Each oInvoice In oPayment.Invoices
							If oInvoice.MATCH_Original = True Then
								'secure that there is no none matched invoices,
								'there should not be, may be when no freetext
								'how could a match be original, but not any freetext?

								For Each oFreeText In oInvoice.Freetexts
									' The first freetext starts the text and the second is added
									' after a space: "ABC" and "DEF" give "ABC DEF". The payer
									' name is then put in front of it.
									iBatchCounter = iBatchCounter + 1
									If iBatchCounter = 1 Then
										sMySQL = VB.RTrim(oFreeText.Text)
									ElseIf iBatchCounter = 2 Then 
										sMySQL = sMySQL & " " & VB.RTrim(oFreeText.Text)
									Else
										'Max 24 characters
										Exit For
									End If
								Next oFreeText
							End If
						Next oInvoice
						'Maybe put name first, due to manual handling of freetexts
                        sMySQL = VB.Trim(oPayment.E_Name) & " " & sMySQL
                        ' Applies only for the NORSK_FENRATIA special. Payments still NotMatched
                        ' become Matched, and their final invoices become OCR matches with
                        ' MATCH_ID "9999", so the export loop below writes them as well.
                        If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched And sSpecial = "NORSK_FENRATIA" Then 'No match from earlier steps
                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Final = True Then
                                    oInvoice.MATCH_Matched = True 'True if matched today
                                    oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnOCR
                                    oInvoice.MATCH_ID = "9999"
                                End If
                            Next oInvoice
                        End If
						' Only invoices that are final, matched and of type MatchedOnOCR produce
						' output, and each one produces exactly two lines.
						For Each oInvoice In oPayment.Invoices
							If oInvoice.MATCH_Final Then
								'Export matched and closed items DebetCredit = 'C'
                                If oInvoice.MATCH_Matched Then
                                    If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnOCR Then
										'Export the found records to file
										'Do not build into one Freetext2() array,makes heading of two fields

										sTretten = sMySQL

										'Then we can add freetext from payment/invoice
										For Each oFreeText In oInvoice.Freetexts
											' Freetexts with Qualifier above 2 go in front of the
											' payment text, each ahead of the one before it. With
											' qualifiers 3 and then 4, the text reads "text4 text3
											' name freetext".
											If oFreeText.Qualifier > 2 Then
                                                sTretten = VB.RTrim(oFreeText.Text) & " " & sTretten
                                            End If
                                        Next oFreeText

                                        ' dMON_TransferredAmount sums every exported invoice
                                        ' amount across the whole run. bExportoBabel records that
                                        ' at least one line was written, which keeps the file from
                                        ' being deleted at the end.
                                        nAmount = oInvoice.MON_InvoiceAmount
                                        dMON_TransferredAmount = dMON_TransferredAmount + nAmount
										bExportoBabel = True

                                        sLine = ""

                                        sLine = sLine & vb_Utils.PadRight(sLogicalID, 12, " ")

                                        sLine = sLine & vb_Utils.PadRight(sDay, 2, " ")
                                        sLine = sLine & vb_Utils.PadRight(sMonth, 2, " ")
                                        sLine = sLine & vb_Utils.PadRight(sYear, 2, " ")

                                        ' The first line of the pair posts against the invoice's
                                        ' MATCH_ID in the 8-character account field, for example
                                        ' "9999" from the forced matching above. The second line
                                        ' posts against sGLAccount instead.
                                        sLine = sLine & vb_Utils.PadRight(oInvoice.MATCH_ID, 8, " ")
                                        sLine = sLine & vb_Utils.PadRight(sInvoiceNo, 8, " ")

                                        sLine = sLine & Space(8) 'INVOICE_REF
                                        sLine = sLine & Space(8) 'INVOICE_DATE
                                        sLine = sLine & Space(8) 'MATCH_Date

                                        ' Str puts a leading space before non-negative numbers, so
                                        ' Trim is needed before padding. For example, 1234 gives "
                                        ' 1234", then "1234", which is padded to 12.
                                        sLine = sLine & vb_Utils.PadRight((Trim(Str(lCustomerNumber))), 12, " ")
                                        sLine = sLine & Space(4) 'Customer_FiscalYear
                                        sLine = sLine & Space(4) 'Customer_FiscalPeriod
                                        sLine = sLine & "0 " 'Customer_Country
                                        sLine = sLine & "NOK" 'Currency CCY

                                        ' The first line carries the amount with its sign
                                        ' reversed. Take 250: Str and Trim give "250", which is
                                        ' left-padded with zeros to 15 and prefixed with "-",
                                        ' giving "-000000000000250". An amount of -250 gives
                                        ' "0000000000000250", and zero gives sixteen zeros.
                                        ' Fractions keep Str's decimal point, so 12.5 gives
                                        ' "-00000000000012.5".
                                        If nAmount > 0 Then
                                            sLine = sLine & "-" & vb_Utils.PadLeft(Trim(Str(nAmount)), 15, "0") 'amount in base equivalent Idx 35 BEQV
                                        ElseIf nAmount = 0 Then 'if ZERO do not add - sign
                                            sLine = sLine & vb_Utils.PadLeft(Trim(Str(nAmount)), 16, "0") 'amount in base equivalent Idx 35 BEQV
                                        Else
                                            sLine = sLine & vb_Utils.PadLeft(Trim(Str(nAmount * -1)), 16, "0") 'amount in base equivalent Idx 35 BEQV
                                        End If

                                        ' The same reversed-sign amount is written a second time,
                                        ' in the next 16-character field.
                                        If nAmount > 0 Then
                                            sLine = sLine & "-" & vb_Utils.PadLeft(Trim(Str(nAmount)), 15, "0") 'amount in base equivalent Idx 35 BEQV
                                        ElseIf nAmount = 0 Then 'if ZERO do not add - sign
                                            sLine = sLine & vb_Utils.PadLeft(Trim(Str(nAmount)), 16, "0") 'amount in base equivalent Idx 35 BEQV
                                        Else
                                            sLine = sLine & vb_Utils.PadLeft(Trim(Str(nAmount * -1)), 16, "0") 'amount in base equivalent Idx 35 BEQV
                                        End If
                                        sLine = sLine & Space(11) 'CURR_CONV_RATE
                                        sLine = sLine & "0000000000000000" 'CONV_RATE
                                        sLine = sLine & vb_Utils.PadRight(sTretten, 50, " ") 'Length is 50
                                        ' The value date comes from the batch's first payment, not
                                        ' from the current payment, so all lines of one batch
                                        ' carry the same date.
                                        sLine = sLine & oBatch.Payments.Item(1).DATE_Value
                                        sLine = sLine & sInterestCode 'Int_code
                                        sLine = sLine & vb_Utils.PadRight(Trim(Str(lCustomerNumber)), 8, " ")
                                        sLine = sLine & sIO_Key
                                        ' The 271 trailing spaces fill out the fixed-width record;
                                        ' both lines of a pair use this layout.
                                        sLine = sLine & Space(271)

                                        'save to file opened above
                                        a1.WriteLine(sLine)


                                        ' The second line has the same layout as the first, but it
                                        ' posts against the bank's GL account found for the
                                        ' batch's I_Account.
                                        sLine = ""
                                        sLine = sLine & vb_Utils.PadRight(sLogicalID, 12, " ")

                                        sLine = sLine & vb_Utils.PadRight(sDay, 2, " ")
                                        sLine = sLine & vb_Utils.PadRight(sMonth, 2, " ")
                                        sLine = sLine & vb_Utils.PadRight(sYear, 2, " ")

                                        sLine = sLine & vb_Utils.PadRight(sGLAccount, 8, " ")
                                        sLine = sLine & vb_Utils.PadRight(sInvoiceNo, 8, " ")

                                        sLine = sLine & Space(8) 'INVOICE_REF
                                        sLine = sLine & Space(8) 'INVOICE_DATE
                                        sLine = sLine & Space(8) 'MATCH_Date

                                        sLine = sLine & vb_Utils.PadRight(Trim(Str(lCustomerNumber)), 12, " ")
                                        sLine = sLine & Space(4) 'Customer_FiscalYear
                                        sLine = sLine & Space(4) 'Customer_FiscalPeriod
                                        sLine = sLine & "0 " 'Customer_Country
                                        sLine = sLine & "NOK" 'Currency CCY

                                        ' Here the amount keeps its own sign, which is the
                                        ' opposite of the first line, so the pair balances. An
                                        ' amount of 250 gives "0000000000000250", and -250 gives
                                        ' "-000000000000250".
                                        If nAmount < 0 Then
                                            sLine = sLine & "-" & vb_Utils.PadLeft(Trim(Str(nAmount * -1)), 15, "0") 'amount in base equivalent Idx 35 BEQV
                                        Else
                                            sLine = sLine & vb_Utils.PadLeft(Trim(Str(nAmount)), 16, "0") 'amount in base equivalent Idx 35 BEQV
                                        End If

                                        If nAmount < 0 Then
                                            sLine = sLine & "-" & vb_Utils.PadLeft(Trim(Str(nAmount * -1)), 15, "0") 'amount in base equivalent Idx 35 BEQV
                                        Else
                                            sLine = sLine & vb_Utils.PadLeft(Trim(Str(nAmount)), 16, "0") 'amount in base equivalent Idx 35 BEQV
                                        End If
                                        sLine = sLine & Space(11) 'CURR_CONV_RATE
                                        sLine = sLine & "0000000000000000" 'CONV_RATE
                                        sLine = sLine & vb_Utils.PadRight(sTretten, 50, " ") 'Length is 50

                                        sLine = sLine & oBatch.Payments.Item(1).DATE_Value

                                        sLine = sLine & sInterestCode 'Int_code
                                        sLine = sLine & vb_Utils.PadRight(Trim(Str(lCustomerNumber)), 8, " ")
                                        sLine = sLine & sIO_Key
                                        sLine = sLine & Space(271)

                                        'save to file opened above
                                        a1.WriteLine(sLine)

                                        ' Exported is set only after both lines are written. A
                                        ' payment with no qualifying invoice stays unexported.
                                        oPayment.Exported = True

                                    End If
                                End If '.MATCH_Matched Then
                            End If
                        Next oInvoice
                    Next oPayment
                End If
            Next oBatch
        Next oBabelFile
        ' The stream is closed before the possible Kill below, because an open file could not be
        ' deleted.
        If Not (a1 Is Nothing) Then
            a1.Close()
            a1 = Nothing
        End If
        If Not (fs Is Nothing) Then
            fs = Nothing
        End If

        'Destroy objects
        oaccount = Nothing
        oClient = Nothing

        'Delete the file when nothing was exported
        If bExportoBabel = False Then
            ' When no invoice qualified, the file is removed, even though it was opened for
            ' appending and may have existed before this call.
            Kill(sFilenameOut)
        End If

        ' Reached only after every file, batch and payment has been processed without error.
        TreatNRXGLFile = True

        On Error GoTo 0
        Exit Function
' Error path. It closes the stream so no handle stays open, then raises the same number and
' description again with this function as the source. A file that was partly written is kept.
errCode:
        If Not (a1 Is Nothing) Then
            a1.Close()
            a1 = Nothing
        End If
        If Not (fs Is Nothing) Then
            fs = Nothing
        End If
        Err.Raise(Err.Number, "TreatNRXGLFile", Err.Description)

    End Function
    ''' <summary>
    ''' Returns the result of Start.ExportBabel, or True when oBabelFiles is empty. Every failure is
    ''' thrown again as a new Exception whose message starts with the function name.
    ''' </summary>
    Public Function TreatAlbelio_OCRTP(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim oDAL As valdeNia.DAL = Nothing
        Dim sIndividualSQL As String = ""
        Dim sDocumentnumber As String
        Dim sPattern, sVoucherNo, sText As String
        Dim bReturnValue As Boolean = True
        Dim sSpecial As String = ""
        Dim iArrayIndex As Integer
        Dim bMatchLast As Boolean
        Dim aFilenameOut(,) As String
        Dim iFilenameInNo, iFilenameOut_ID As Short
        Dim iCompany_ID As Short
        Dim iDBProfile_ID As Integer
        Dim sKID_Number As String
        Dim sKID As String
        Dim aAgressoClientNoArrray(,) As String
        Dim iAgressoClientNoArrrayCounter, iAgressoClientNoArrrayUpperBound As Integer
        Dim sOldAgressoClientNo As String
        Dim bAgressoKontiNrOK As Boolean
        Dim ERPDB(,,) As String
        Dim iTempCounter As Integer
        Dim s As String

        Try

            ' For an empty collection, nothing runs at all, not even the database connection.
            If oBabelFiles.Count > 0 Then
                oDAL = New valdeNia.DAL
                oDAL.TypeOfMatching = valdeNia.DAL.MatchingType.Automatic
                oDAL.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB

                ' The connection is set up from the first file's profile company and DB profile 1.
                ' Later files use the same connection and SQL.
                oDAL.Company_ID = oBabelFiles.Item(1).VB_Profile.Company_ID.ToString
                oDAL.DBProfile_ID = 1
                If oDAL.ConnectToDB() = False Then
                    Throw New System.Exception(oDAL.ErrorMessage)
                End If

                ERPDB = bb_utils.GetERPDBInfo(oBabelFiles.Item(1).VB_Profile.Company_ID, 1, -1)

                ' Element (0,0,1) of the ERP info holds the SQL template; its BB_InvoiceIdentifier
                ' placeholder is replaced for each reference below.
                sIndividualSQL = ERPDB(0, 0, 1)

                For Each oBabelFile In oBabelFiles

                    oBabelFile.StatusCode = "00"


                    'Let us sign the clientNo in the Agresso-file.
                    bAgressoKontiNrOK = False
                    ' Searches every file setup of the profile for the client whose ClientNo is
                    ' "99". Exit For in both loops leaves oClient and oFilesetup pointing at that
                    ' client and its setup. The account table below and the export settings
                    ' further down rely on this.
                    For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                        For Each oClient In oFilesetup.Clients
                            If oClient.ClientNo = "99" Then
                                bAgressoKontiNrOK = True
                                Exit For
                            End If
                        Next oClient
                        If bAgressoKontiNrOK = True Then
                            Exit For
                        End If
                    Next oFilesetup

                    If bAgressoKontiNrOK = True Then
                        'We know the client Number, we will find the new Debet and creditaccounts from the account
                        iTempCounter = -1
                        ' Builds a two-row table from client 99's accounts, one column per
                        ' account: row 0 holds the trimmed GLResultsAccount and row 1 the trimmed
                        ' Account. ReDim Preserve can only grow the last dimension, which is why
                        ' the accounts run along the second index. With no accounts the upper
                        ' bound is -1, and every lookup fails.
                        For Each oaccount In oClient.Accounts
                            iTempCounter = iTempCounter + 1
                            ReDim Preserve aAgressoClientNoArrray(1, iTempCounter)
                            aAgressoClientNoArrray(0, iTempCounter) = Trim(oaccount.GLResultsAccount)
                            aAgressoClientNoArrray(1, iTempCounter) = Trim(oaccount.Account)
                        Next oaccount
                        iAgressoClientNoArrrayUpperBound = iTempCounter
                    Else
                        ' Without client 99, the whole run stops with a message asking for that
                        ' client to be created with its bank accounts and Agresso client numbers.
                        Throw New System.Exception("PelnoVik finner ikke klientnummer 99." & vbCrLf & "Denne klienten må opprettes, og det må legges inn informasjon om bankkonti med" & vbCrLf & "tilhørende Agresso klientnummer." & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                    End If

                    For Each oBatch In oBabelFile.Batches

                        oBatch.StatusCode = "00"

                        For Each oPayment In oBatch.Payments

                            oPayment.StatusCode = "00"

                            'OCR payments.
                            If vb_Utils.IsOCR(oPayment.PayCode) Then
                                ' Runs only for OCR pay codes. The trimmed Unique_Id must be
                                ' exactly 15 characters; invoices with any other length are left
                                ' unchanged.
                                For Each oInvoice In oPayment.Invoices
                                    sKID = Trim(oInvoice.Unique_Id)
                                    If Len(sKID) = 15 Then
                                        ' Mid from position 3 for 12 characters drops the first
                                        ' two characters and the last one, leaving characters 3 to
                                        ' 14.
                                        sKID_Number = Mid(sKID, 3, 12)

                                        'Find all documentnumbers belonging to this number
                                        oDAL.SQL = Replace(sIndividualSQL, "BB_InvoiceIdentifier", Replace(sKID_Number, "'", "''"), 1, -1, CompareMethod.Text)
                                        ' Single quotes in the key are doubled before it goes into
                                        ' the SQL text, and the placeholder is replaced
                                        ' everywhere, ignoring case. A failed query throws message
                                        ' 45002 followed by the DAL error.
                                        If oDAL.Reader_Execute(-1) Then
                                            Do While oDAL.Reader_ReadRecord
                                                'Each record returned contains all info for one field of another
                                                If oDAL.Reader_GetString("crappdebtcase_id", True) <> "" Then
                                                    ' Records with an empty crappdebtcase_id are
                                                    ' ignored. Every other record rewrites the payment:
                                                    ' pay code 301, the profile's company as receiver,
                                                    ' and a fixed value date of 19900101. When several
                                                    ' records qualify, later ones overwrite earlier
                                                    ' ones.
                                                    oPayment.PayCode = "301"
                                                    oPayment.E_Name = oBabelFile.VB_Profile.CompanyName
                                                    oPayment.E_Adr1 = oBabelFile.VB_Profile.CompanyAdr1
                                                    oPayment.E_Adr2 = oBabelFile.VB_Profile.CompanyAdr2
                                                    oPayment.E_Zip = oBabelFile.VB_Profile.CompanyZip
                                                    oPayment.E_City = oBabelFile.VB_Profile.CompanyCity
                                                    oPayment.DATE_Value = "19900101"
                                                    bAgressoKontiNrOK = False
                                                    ' A linear search of row 0 for crapp_agresso_id.
                                                    ' Exit For keeps the counter at the matching column,
                                                    ' so row 1 of that column supplies the new
                                                    ' E_Account. If nothing matches, the run aborts with
                                                    ' the agresso id and case number in the message.
                                                    For iAgressoClientNoArrrayCounter = 0 To iAgressoClientNoArrrayUpperBound
                                                        If aAgressoClientNoArrray(0, iAgressoClientNoArrrayCounter) = oDAL.Reader_GetString("crapp_agresso_id", True) Then
                                                            bAgressoKontiNrOK = True
                                                            Exit For
                                                        End If
                                                    Next iAgressoClientNoArrrayCounter
                                                    If bAgressoKontiNrOK Then
                                                        oPayment.E_Account = aAgressoClientNoArrray(1, iAgressoClientNoArrrayCounter)
                                                    Else
                                                        Throw New System.Exception("PelnoVik finner ikke nytt kontonummer for klient: " & oDAL.Reader_GetString("crapp_agresso_id", True) & vbCrLf & "Dette gjelder saksnummer: " & sKID_Number & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                                    End If

                                                    ' The incoming reference is kept in REF_Own before
                                                    ' Unique_Id is rebuilt.
                                                    oInvoice.REF_Own = Trim(oInvoice.Unique_Id)
                                                    oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                                                    oInvoice.StatusCode = "00"

                                                    ' The new reference is the agresso id left-padded to
                                                    ' 2 with zeros, then "9999", then the case id
                                                    ' left-padded to 8, and finally the digit from
                                                    ' AddCDV10digit. Agresso id 7 and case 12345 give
                                                    ' "07999900012345" plus that digit: 15 characters,
                                                    ' like the input.
                                                    oInvoice.Unique_Id = vb_Utils.PadLeft(oDAL.Reader_GetString("crapp_agresso_id", True), 2, "0") & "9999" & vb_Utils.PadLeft(oDAL.Reader_GetString("crappdebtcase_id", True), 8, "0")
                                                    'Add CDV10 on the end
                                                    oInvoice.Unique_Id = oInvoice.Unique_Id & vb_Utils.AddCDV10digit(oInvoice.Unique_Id)
                                                End If
                                            Loop
                                        Else
                                            Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & oDAL.ErrorMessage)
                                        End If
                                    End If
                                Next oInvoice
                            End If 'If vb_utils.IsOCR(oPayment.PayCode) Then
                        Next oPayment
                    Next oBatch

                    ' oProfile is not reset in this function. The filename numbers and the profile
                    ' are therefore taken from the first file only when oProfile is still Nothing
                    ' on entry. Batches(1).Payments(1) needs that file to have at least one batch
                    ' holding one payment.
                    If oProfile Is Nothing Then
                        iFilenameInNo = oBabelFile.VB_FilenameInNo
                        iFilenameOut_ID = oBabelFile.Batches(1).Payments(1).VB_FilenameOut_ID
                        oProfile = oBabelFile.VB_Profile
                    End If
                Next oBabelFile
                ' The parameter table for Start.ExportBabel has 20 rows and a single column for
                ' one output file; row 1 holds "4", the export format index.
                ReDim aFilenameOut(19, 0)

                aFilenameOut(0, 0) = Trim(Str(iFilenameOut_ID))
                aFilenameOut(1, 0) = "4" 'The index to exportformat
                aFilenameOut(2, 0) = "False"

                'Check if Custom1Value has 2 % or more
                If Len(oProfile.Custom1Value) - Len(Replace(oProfile.Custom1Value, "%", "")) > 1 Then
                    ' Taken when Custom1Value has at least two "%" signs. Removing the signs
                    ' shortens the string by their count, so two of them give a difference of 2,
                    ' and the date/time stamp is then replaced. Otherwise the trimmed value is
                    ' used as the filename unchanged.
                    aFilenameOut(3, 0) = vb_Utils.ReplaceDateTimeStamp(Trim(oProfile.Custom1Value), True)
                Else
                    aFilenameOut(3, 0) = Trim(oProfile.Custom1Value)
                End If
                aFilenameOut(4, 0) = "" 'client
                aFilenameOut(5, 0) = ""
                ' oFilesetup and oClient here are the setup and client 99 found while processing
                ' the last file.
                aFilenameOut(6, 0) = oFilesetup.OverWriteOut
                aFilenameOut(7, 0) = oFilesetup.WarningOut
                aFilenameOut(8, 0) = Trim(Str(iFilenameInNo))
                aFilenameOut(9, 0) = ""
                aFilenameOut(10, 0) = oProfile.CompanyNo
                aFilenameOut(11, 0) = ""
                aFilenameOut(12, 0) = ""
                aFilenameOut(13, 0) = oClient.Division
                aFilenameOut(14, 0) = ""
                aFilenameOut(15, 0) = ""
                aFilenameOut(16, 0) = ""
                aFilenameOut(17, 0) = oFilesetup.RemoveOldOut
                aFilenameOut(18, 0) = ""
                aFilenameOut(19, 0) = "True"

                ' The export result becomes the return value; the filter and the status update
                ' below run whatever it is.
                bReturnValue = Start.ExportBabel(aFilenameOut, oBabelFiles, False, "", False, Nothing, False, False, False, False)


                Start.TreatFilter(oBabelFiles, 2, True, Nothing, Nothing, Nothing)

                ' Every file, batch, payment and invoice is then stamped "02", replacing the "00"
                ' set during processing.
                For Each oBabelFile In oBabelFiles
                    oBabelFile.StatusCode = "02"
                    For Each oBatch In oBabelFile.Batches
                        oBatch.StatusCode = "02"
                        For Each oPayment In oBatch.Payments
                            oPayment.StatusCode = "02"
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.StatusCode = "02"
                            Next
                        Next
                    Next
                Next
            End If


        Catch ex As Exception

            ' The DAL is closed on both the error path and the normal path. Wrapping ex.Message
            ' with the function name means nested calls build up a chain of function names in the
            ' message.
            If Not oDAL Is Nothing Then
                oDAL.Close()
                oDAL = Nothing
            End If

            Throw New System.Exception("Function: TreatAlbelio_OCRTP" & vbCrLf & ex.Message)

        End Try

        If Not oDAL Is Nothing Then
            oDAL.Close()
            oDAL = Nothing
        End If

        Return bReturnValue

    End Function
	
    ''' <summary>
    ''' Returns True after a full pass. On any error, it jumps to the end label without setting the
    ''' result, so it returns False and payments already changed stay changed.
    ''' </summary>
    Public Function TreatEvvanix(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' Now we will split in two regarding correct name of REF_Own
        ' If the payment contains the given payer text, then we change REF_Own to "NEW", else "OLD"
        ' (take only first 25 characters of REF_Own)
        On Error GoTo errTreatEvvanix

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' REF_Own is cut to its first 25 characters, and shorter values are kept
                    ' whole. It then gets "&?NEW" when it contains the fixed payer text, otherwise
                    ' "&?OLD". A 30-character reference without the text becomes 25 characters
                    ' plus "&?OLD".
                    If InStr(oPayment.REF_Own, "SAMPLE BOOKS LTD, DNBNOR") > 0 Then
                        oPayment.REF_Own = Left(oPayment.REF_Own, 25) & "&?NEW"
                    Else
                        oPayment.REF_Own = Left(oPayment.REF_Own, 25) & "&?OLD"
                    End If
                Next oPayment
            Next
        Next
        TreatEvvanix = True
        Exit Function
errTreatEvvanix:
    End Function
End Module
