' Reads and writes per-company setup in the BBDB database: manual-menu posting-line rules, omitted
' accounts, the statistics and commit-transaction flags, and label captions. It also converts
' payment country codes between two- and three-letter forms using an XML mapping, finds a file
' setup's single debit account, and runs a shell command until it ends.
' RetrieveManualMenuItemLine, RestoreOmitAccounts, CheckForStatistics and UseCommit each open
' their own DAL connection, run their queries in order on it, close it on success and on failure,
' and rethrow errors with the function name in front. UpdateLabels works on a connection the
' caller passes in, and RetrieveLabels does too unless it is given none; RetrieveLabels reads back
' the same label ids that UpdateLabels writes. String ids placed into SQL text pass through
' ToSqlInteger first, and Option Compare Text makes string comparisons in the module
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.Xml

Partial Module bb_utils

	''' <summary>
	''' Turns an id string into integer SQL literal text by trimming it, parsing it as a Long with
	''' an optional leading sign under the invariant culture, and printing it back, so " -042 "
	''' becomes "-42". Empty or non-numeric text throws FormatException, and values beyond the Long
	''' range throw OverflowException; the callers' Catch blocks wrap either one.
	''' </summary>
	Private Function ToSqlInteger(ByVal sValue As String) As String
		Return Long.Parse(Trim(sValue), Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowTrailingWhite, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
	End Function

	'38-Replace FINNES- Manual menu Enable Disable - Activates Functions
	Function RetrieveManualMenuItemLine(ByRef sCompanyID As String, ByRef bEmptyArray As Boolean, ByRef sName As String) As String(,,)
		'38-Replace FINNES- Manual menu Enable Disable - Activates Functions
		Dim oMyDal As DAL = Nothing
		' Returns the posting-line match rules of one manual menu item as a three-dimensional
		' string array indexed by column (0 PostingLine, 1 FieldName, 2 FieldValue, 3
		' FieldSource), then row within a posting line, then posting-line group. Two sizing
		' queries run before the fill query, all on the same connection. bEmptyArray stays True
		' and the result stays Nothing unless the fill query stores a row, so callers test the
		' flag before indexing.
		Dim sMySQLServer As String = ""

		' Groups are added along the last dimension because ReDim Preserve can only resize the
		' last dimension; the first two bounds are fixed before the fill loop starts.
		Dim aMatchLine As String(,,) = Nothing
		'amatchline(0,0,0) = PostingLine
		'amatchline(1,0,0) = FieldName
		'amatchline(2,0,0) = FieldValue
		'amatchline(3,0,0) = FieldSource

		Dim sLastPostingLine As Integer = -1
		' Upper bound of the column dimension; it is set to 3 below, so indices 0 to 3 hold the
		' four selected columns.
		Dim iNoOfPostingLine As Integer = -1
		' Upper bound of the row dimension: one less than the largest row count of any
		' (ManualMenuItemID, PostingLine) pair of the company.
		Dim iNoOfMatchLine As Integer = -1
		Dim iNoOfMatchValues As Integer = -1
		' Row index within the current group and the group index; both start at -1, so the first
		' fill row opens group 0 at row 0.
		Dim iSekvnrMatchLine As Integer = -1
		Dim iSekvnrDynmiskRound As Integer = -1

		Try

			bEmptyArray = True

			oMyDal = New DAL()
			oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

			If Not oMyDal.ConnectToDB() Then
				Throw New Exception(oMyDal.ErrorMessage)
			End If

			Dim sManualMenu As String
			' The item id is the first two characters of sName, trimmed, so "7 Payments" gives "7"
			' and "12Bank" gives "12". A name shorter than two characters makes Substring throw,
			' and a non-numeric prefix makes ToSqlInteger throw below.
			sManualMenu = sName.Substring(0, 2).Trim

			'-------------First run to find significant values
			'Find NoOfPostingLine
			sMySQLServer = "SELECT Count(*) AS Occurance FROM (SELECT PostingLine FROM ManualMenuItemPostingLine  WHERE Company_ID = 1 GROUP BY PostingLine) AS OK"

			' Count(*) over a subquery always returns one row, so when this query succeeds
			' iNoOfPostingLine becomes 3. The counted value itself is never read.
			oMyDal.SQL = sMySQLServer
			If oMyDal.Reader_Execute() Then
				If oMyDal.Reader_HasRows = True Then

					Do While oMyDal.Reader_ReadRecord

						iNoOfPostingLine = 3


					Loop
				Else
					bEmptyArray = True
				End If
			Else
				' 45002: Something went wrong when
				bEmptyArray = True
				' LRSCommon(45002) supplies the leading error text and the DAL message follows it;
				' the Catch below then adds the function name in front.
				Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
			End If

			'Find NoOfMatchLine 
			sMySQLServer = "SELECT MAX(Antall) AS Occurance FROM (SELECT Count(*) AS Antall, ManualMenuItemID, PostingLine FROM ManualMenuItemPostingLine WHERE Company_ID = " & ToSqlInteger(sCompanyID) & " GROUP BY ManualMenuItemID, PostingLine) AS OK"
			oMyDal.SQL = sMySQLServer

			If oMyDal.Reader_Execute() Then
				If oMyDal.Reader_HasRows = True Then

					Do While oMyDal.Reader_ReadRecord

						' MAX over the grouped subquery yields one row, so this runs once. Val
						' returns 0 for empty or null text. A maximum of 3 rows gives bound 2
						' (rows 0 to 2), and no data gives -1.
						iNoOfMatchLine = CInt(Val(oMyDal.Reader_GetString("Occurance", True))) - 1
					Loop
				Else
					bEmptyArray = True
				End If
			Else
				' 45002: Something went wrong when 
				bEmptyArray = True
				Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
			End If

			'Filling the array
			sMySQLServer = "SELECT PostingLine, FieldName, FieldValue, FieldSource FROM ManualMenuItemPostingLine WHERE Company_ID = " & ToSqlInteger(sCompanyID) & " AND ManualMenuItemID = " & ToSqlInteger(sManualMenu) & " Order By PostingLine ASC"
			' The fill query is limited to the chosen item and ordered by PostingLine, so all rows
			' of one posting line arrive together; rows within a posting line keep the database's
			' order.
			oMyDal.SQL = sMySQLServer

			If oMyDal.Reader_Execute() Then
				If oMyDal.Reader_HasRows = True Then

					Do While oMyDal.Reader_ReadRecord

						' A new PostingLine value starts a new group: the group index rises, the
						' row index resets to 0, and the array grows by one group. For example,
						' PostingLine values 1, 1, 2 are stored at (column, 0, 0), (column, 1, 0)
						' and (column, 0, 1). CInt throws if the PostingLine text is not numeric.
						If sLastPostingLine <> CInt(oMyDal.Reader_GetString("PostingLine", True)) Then
							sLastPostingLine = CInt(oMyDal.Reader_GetString("PostingLine", True))
							iSekvnrDynmiskRound += 1
							iSekvnrMatchLine = 0

							' Preserve keeps earlier groups. Every group fits in the row bound,
							' because that bound is the maximum over all items of the same company
							' and this query reads a subset of those rows.
							ReDim Preserve aMatchLine(iNoOfPostingLine, iNoOfMatchLine, iSekvnrDynmiskRound)

						Else
							iSekvnrMatchLine += 1
						End If

						' This is set on every stored row, so any row at all clears the empty
						' flag; the True assignments matter only when no row is stored.
						bEmptyArray = False

						' All four values are stored in the reader's string form, PostingLine
						' included.
						aMatchLine(0, iSekvnrMatchLine, iSekvnrDynmiskRound) = oMyDal.Reader_GetString("PostingLine", True)
						aMatchLine(1, iSekvnrMatchLine, iSekvnrDynmiskRound) = oMyDal.Reader_GetString("FieldName", True)
						aMatchLine(2, iSekvnrMatchLine, iSekvnrDynmiskRound) = oMyDal.Reader_GetString("FieldValue", True)
						aMatchLine(3, iSekvnrMatchLine, iSekvnrDynmiskRound) = oMyDal.Reader_GetString("FieldSource", True)
					Loop
				Else
					bEmptyArray = True
				End If
			Else
				' 45002: Something went wrong when 
				bEmptyArray = True
				Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
			End If

		Catch ex As Exception

			' On failure the connection is closed here and the error is rethrown carrying only the
			' original message, prefixed by the function name; no array is returned.
			If Not oMyDal Is Nothing Then
				oMyDal.Close()
				oMyDal = Nothing
			End If

			Throw New Exception("Function: RetrieveManualMenuItem" & vbCrLf & ex.Message)
		End Try

		' The success path closes the connection after the Try block, so each path releases it
		' once.
		If Not oMyDal Is Nothing Then
			oMyDal.Close()
			oMyDal = Nothing
		End If


		Return aMatchLine
	End Function
	'---------------------------------------
	' Name:        RestoreOmitAccounts
	' Description: Retrieve the values of each Omitted Account in the current setup
	' 
	'   
	'---------------------------------------------------------
	Function RestoreOmitAccounts(ByRef sCompanyID As String, ByRef bEmptyArray As Boolean) As String(,)

		' Returns every omitted-account row of the company as a two-dimensional array indexed
		' (column, row): 0 AccountNo, 1 Automatic, 2 After, all as strings. With no rows the
		' result is Nothing and bEmptyArray stays True.
		Dim oMyDal As DAL = Nothing
		Dim sMySQLServer As String = ""
		Dim aOmitAccount(,) As String = Nothing
		Dim iCounter As Integer = -1

		Try

			bEmptyArray = True

			oMyDal = New DAL()
			oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

			If Not oMyDal.ConnectToDB() Then
				Throw New Exception(oMyDal.ErrorMessage)
			End If

			'New code 12.02.2014-
			sMySQLServer = "SELECT AccountNo, Automatic, After FROM OmitAccounts F WHERE Company_ID = " & ToSqlInteger(sCompanyID)

			oMyDal.SQL = sMySQLServer
			If oMyDal.Reader_Execute() Then

				If oMyDal.Reader_HasRows() Then

					Do While oMyDal.Reader_ReadRecord()
						bEmptyArray = False
						iCounter = iCounter + 1
						' The row index is the last dimension, so ReDim Preserve can add one row
						' per record; after the third record the bounds are (2, 2).
						ReDim Preserve aOmitAccount(2, iCounter)

						aOmitAccount(0, iCounter) = oMyDal.Reader_GetString("AccountNo", True)
						aOmitAccount(1, iCounter) = oMyDal.Reader_GetString("Automatic", True)
						aOmitAccount(2, iCounter) = oMyDal.Reader_GetString("After", True)
					Loop
				Else
					bEmptyArray = True
				End If
			Else
				' 45002: Something went wrong when
				bEmptyArray = True
				Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
			End If

		Catch ex As Exception
			If Not oMyDal Is Nothing Then
				oMyDal.Close()
				oMyDal = Nothing
			End If
			Throw New Exception("Function: RestoreOmitAccounts" & vbCrLf & ex.Message)

		End Try

		If Not oMyDal Is Nothing Then
			oMyDal.Close()
			oMyDal = Nothing
		End If

		' Assigning to the function name sets the return value; reaching this line means the query
		' succeeded.
		RestoreOmitAccounts = aOmitAccount
	End Function

	''' <summary>
	''' Starts cmdline with Shell, opens the process by its id for query access, and polls its exit
	''' code until the code is 0 or anything other than STATUS_PENDING. Application.DoEvents runs
	''' between polls so the window keeps handling messages. The handle is then closed and the last
	''' exit code is returned.
	''' </summary>
	Function RunShell(ByRef cmdline As String) As Short
		Dim hProcess As Integer
		Dim iProcessId As Integer = Shell(cmdline, AppWinStyle.NormalFocus)
		hProcess = OpenProcess(PROCESS_QUERY_INFORMATION, 0, iProcessId)
		Dim iExitCode As Integer
		Do
			GetExitCodeProcess(hProcess, iExitCode)
			If iExitCode = 0 Then
				Exit Do
			End If
			Application.DoEvents()
		Loop While iExitCode = STATUS_PENDING
		CloseHandle(hProcess)
		' CShort throws OverflowException for exit codes outside -32768 to 32767.
		RunShell = CShort(iExitCode)
	End Function

	''' <summary>
	''' Reads the ActivateStatistics flag from Match_Manual for the company. If several rows match,
	''' the last one read wins, and with no rows the result is False. CBool accepts "True"/"False"
	''' or numeric text such as "1" or "0"; any other text throws and is rewrapped with the function
	''' name.
	''' </summary>
	Public Function CheckForStatistics(ByRef iCompany_ID As Short) As Boolean
		Dim oMyDal As DAL = Nothing
		Dim sCheckString As String = ""
		Dim bResult As Boolean = False

		Try
			oMyDal = New DAL()
			oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

			If Not oMyDal.ConnectToDB() Then
				Throw New Exception(oMyDal.ErrorMessage)
			End If

			' iCompany_ID is a Short, so its ToString is always plain integer text.
			sCheckString = "Select ActivateStatistics FROM Match_Manual WHERE Company_ID = " & iCompany_ID.ToString

			oMyDal.SQL = sCheckString
			If oMyDal.Reader_Execute() Then
				Do While oMyDal.Reader_ReadRecord
					bResult = CBool(oMyDal.Reader_GetString("ActivateStatistics", True))
				Loop
			Else
				' 45002: Something went wrong when 
				Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
			End If

		Catch ex As Exception

			If Not oMyDal Is Nothing Then
				oMyDal.Close()
				oMyDal = Nothing
			End If

			bResult = False
			Throw New Exception("Function: CheckForStatistics" & vbCrLf & ex.Message)
		End Try

		If Not oMyDal Is Nothing Then
			oMyDal.Close()
			oMyDal = Nothing
		End If

		Return bResult

	End Function

	''' <summary>
	''' Follows the same pattern as CheckForStatistics for the UseCommitTrans column, but defaults
	''' to True: a company with no Match_Manual row uses commit transactions.
	''' </summary>
	Public Function UseCommit(ByRef iCompany_ID As Short) As Boolean
		Dim oMyDal As DAL = Nothing
		Dim sCheckString As String = ""
		Dim bResult As Boolean = True

		Try
			oMyDal = New DAL()
			oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

			If Not oMyDal.ConnectToDB() Then
				Throw New Exception(oMyDal.ErrorMessage)
			End If

			sCheckString = "Select UseCommitTrans FROM Match_Manual WHERE Company_ID = " & iCompany_ID.ToString

			oMyDal.SQL = sCheckString
			If oMyDal.Reader_Execute() Then
				If oMyDal.Reader_HasRows Then
					Do While oMyDal.Reader_ReadRecord
						bResult = CBool(oMyDal.Reader_GetString("UseCommitTrans", True))
					Loop
				Else
					bResult = True
				End If
			Else
				' 45002: Something went wrong when 
				Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
			End If

		Catch ex As Exception

			If Not oMyDal Is Nothing Then
				oMyDal.Close()
				oMyDal = Nothing
			End If

			bResult = True
			Throw New Exception("Function: UseCommit" & vbCrLf & ex.Message)
		End Try

		If Not oMyDal Is Nothing Then
			oMyDal.Close()
			oMyDal = Nothing
		End If

		Return bResult

	End Function

	'----------------------------------------------------
	' Name:        TransformCountryCodes
	' Description: Transforms Countrycodes, so that all countrycodes in Payments and Collections
	'              objects is set to either 2 or 3 pos accuracy
	' Parameters:  oBatches:     The collection with Payments/Collections
	'              bTransform:   We don't do it if settingsoption is FALSE
	'              iType:   1 = Convert to 2 pos, 2 = Convert to 3 pos
	' Returns:     True
	'----------------------------------------------------
	Function TransformCountryCodes(ByRef oBatches As Batches, ByRef bTransformE_Countrycode As Boolean, ByRef bTransformBankCountrycode As Boolean, ByRef iTypeOfConversion As Short) As Boolean
		' Rewrites E_CountryCode and BANK_CountryCode of every payment in every batch between
		' three-letter and two-letter codes, using the alpha2 and alpha3 children of the country
		' elements in Countrycodes.xml. iTypeOfConversion 1 maps alpha3 to alpha2, 2 maps alpha2
		' to alpha3, and any other value changes nothing; each Boolean flag switches one field on.
		' The method returns True or throws a PaymentException.
		Dim oXmlDoc As System.Xml.XmlDocument
		Dim oXmlNodeList As XmlNodeList = Nothing
		Dim oXmlNode As XmlNode = Nothing
		Dim sXPath As String
		Dim oFs As Scripting.FileSystemObject
		Dim sNewCode As String
		Dim oBatch As valdeNia.Batch
		Dim oPayment As valdeNia.Payment = Nothing

		Try

			oXmlDoc = New System.Xml.XmlDocument
			oFs = New Scripting.FileSystemObject

			' When RunTime() is true the mapping is read from the Mapping folder beside the
			' executable, otherwise from a fixed path. A missing file throws before any payment is
			' touched.
			If RunTime() Then
				If Not oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\Countrycodes.xml") Then
					Throw New System.Exception("TransformCountryCodes" & vbCrLf & "Kan ikke finne filen Countrycodes.xml, " & vbCrLf & "som benyttes til konvertering av landkoder.")
				Else
					oXmlDoc.Load(My.Application.Info.DirectoryPath & "\Mapping\Countrycodes.xml")
				End If
			Else
				If Not oFs.FileExists("c:\Projects\PelnoVik\PelnoVikEXE\Mapping\Countrycodes.xml") Then
					Throw New System.Exception("TransformCountryCodes" & vbCrLf & "Kan ikke finne filen Countrycodes.xml, " & vbCrLf & "som benyttes til konvertering av landkoder.")
				Else
					oXmlDoc.Load("c:\Projects\pelnovik\PelnoVikEXE\Mapping\Countrycodes.xml")
				End If
			End If

			'Find all countries
			oXmlNodeList = oXmlDoc.SelectNodes("//countries/country")

			' With no country elements nothing is converted, and the method still returns True.
			If oXmlNodeList.Count > 0 Then

				Select Case iTypeOfConversion
					Case 1

						For Each oBatch In oBatches
							For Each oPayment In oBatch.Payments
								If bTransformE_Countrycode Then
									If Not EmptyString(oPayment.E_CountryCode) Then
										sXPath = ""
										' The code is placed inside an XPath literal, and XPath
										' comparison is case-sensitive, so the code must match the
										' mapping's spelling exactly. For example, a country with
										' alpha3 'NOR' and alpha2 'NO' turns E_CountryCode "NOR"
										' into "NO".
										sXPath = "//countries/country[alpha3 = '" & oPayment.E_CountryCode & "']"
										oXmlNode = oXmlDoc.SelectSingleNode(sXPath)

										' An E_CountryCode missing from the mapping stops the
										' whole conversion with an exception; payments converted
										' before it keep their new codes.
										If oXmlNode Is Nothing Then
											Throw New System.Exception("TransformCountryCodes" & vbCrLf & "Finner ikke landkoden " & oPayment.E_CountryCode & " i landkodemappingen." & vbCrLf & "Kontakt Fabrikam for ny landkodefil (\Mapping\Countrycodes.xml)")
										Else
											' A matched country without an alpha2 child makes
											' InnerText throw a NullReferenceException, which the
											' Catch wraps like any other error.
											sNewCode = oXmlNode.SelectSingleNode("child::*[name()='alpha2']").InnerText
											If oXmlNode IsNot Nothing Then
												'Make sure it is 2 pos
												If Len(sNewCode) = 2 Then
													' The new code is applied only if it has exactly two
													' characters; otherwise the old code stays.
													oPayment.E_CountryCode = sNewCode
												End If
												oXmlNode = Nothing
											End If
										End If
									End If
								End If
								' The bank country code is handled more leniently: a code missing
								' from the mapping is left as it is instead of throwing.
								If bTransformBankCountrycode Then
									If Not EmptyString(oPayment.BANK_CountryCode) Then
										sXPath = ""
										sXPath = "//countries/country[alpha3 = '" & oPayment.BANK_CountryCode & "']"
										oXmlNode = oXmlDoc.SelectSingleNode(sXPath)

										If Not oXmlNode Is Nothing Then
											sNewCode = oXmlNode.SelectSingleNode("child::*[name()='alpha2']").InnerText
											'Make sure it is 2 pos
											If Len(sNewCode) = 2 Then
												oPayment.BANK_CountryCode = sNewCode
											End If
											oXmlNode = Nothing
										End If
									End If
								End If
							Next
						Next

					' Mirrors case 1 with alpha2 and alpha3 swapped; only three-character results
					' are applied.
					Case 2

						For Each oBatch In oBatches
							For Each oPayment In oBatch.Payments
								If bTransformE_Countrycode Then
									If Not EmptyString(oPayment.E_CountryCode) Then
										sXPath = ""
										sXPath = "//countries/country[alpha2 = '" & oPayment.E_CountryCode & "']"
										oXmlNode = oXmlDoc.SelectSingleNode(sXPath)

										If oXmlNode Is Nothing Then
											Throw New System.Exception("TransformCountryCodes" & vbCrLf & "Finner ikke landkode for " & oPayment.E_CountryCode & vbCrLf & "Kontakt Fabrikam for ny landkodefil (\Mapping\Countrycodes.xml)")
										Else
											sNewCode = oXmlNode.SelectSingleNode("child::*[name()='alpha3']").InnerText
											If Not oXmlNode Is Nothing Then
												'Make sure it is 3 pos
												If Len(sNewCode) = 3 Then
													oPayment.E_CountryCode = sNewCode
												End If
												oXmlNode = Nothing
											End If
										End If
									End If
								End If
								If bTransformBankCountrycode Then
									If Not EmptyString(oPayment.BANK_CountryCode) Then
										sXPath = ""
										sXPath = "//countries/country[alpha2 = '" & oPayment.BANK_CountryCode & "']"
										oXmlNode = oXmlDoc.SelectSingleNode(sXPath)

										If Not oXmlNode Is Nothing Then
											sNewCode = oXmlNode.SelectSingleNode("child::*[name()='alpha3']").InnerText
											'Make sure it is 3 pos
											If Len(sNewCode) = 3 Then
												oPayment.BANK_CountryCode = sNewCode
											End If
											oXmlNode = Nothing
										End If
									End If
								End If
							Next
						Next

				End Select
			End If

		Catch ex As Exception

			' oPayment holds the payment being processed when the error arose, or Nothing if the
			' failure came before the loop, so the PaymentException carries the record that
			' failed.
			Throw New Payment.PaymentException("Function: TransformCountryCodes" & vbCrLf & ex.Message, ex, oPayment, "", "")

		Finally
			oFs = Nothing
			oXmlNodeList = Nothing
			oXmlNode = Nothing
			oXmlDoc = Nothing

		End Try

		TransformCountryCodes = True

	End Function

	'------------------------------------------------------
	'Name:			UpdateLabels
	'Purpose:		Creates  the label table in BB
	'Paramaters:	oMyDal
	'				sCompany_id
	'Returns:		Boolean
	'Revisons:		20100125
	Function UpdateLabels(ByRef oMyDal As DAL, ByVal sCompany_ID As String) As Boolean

		' Inserts 27 rows into Labels for the company on the caller's open DAL. Ids 1 to 14 pair
		' an LRS id with its current LRSCommon text; ids 15 to 27 use the loop number as the id,
		' with fixed names MyField to MyField3 and Dim1 to Dim10. The method checks for no
		' existing rows and opens no transaction of its own, so each call inserts all 27 again,
		' and rows inserted before an error are not undone here.
		Dim sMySQL As String
		Dim bReturnValue As Boolean = False

		Dim sLRS_ID As String = Nothing, sLabel As String = Nothing
		Dim i As Integer

		Try
			' The loop index only sets the insert order; the stored id is what links each label to
			' its parameter in RetrieveLabels.
			For i = 1 To 27
				Select Case i
					Case 1
						sLRS_ID = "41001"
						sLabel = LRSCommon(41001)
					Case 2
						sLRS_ID = "41002"
						sLabel = LRSCommon(41002)
					Case 3
						sLRS_ID = "41011"
						sLabel = LRSCommon(41011)
					Case 4
						sLRS_ID = "41008"
						sLabel = LRSCommon(41008)
					Case 5
						sLRS_ID = "41005"
						sLabel = LRSCommon(41005)
					Case 6
						sLRS_ID = "41006"
						sLabel = LRSCommon(41006)
					Case 7
						sLRS_ID = "41007"
						sLabel = LRSCommon(41007)
					Case 8
						sLRS_ID = "41009"
						sLabel = LRSCommon(41009)
					Case 9
						sLRS_ID = "41012"
						sLabel = LRSCommon(41012)
					Case 10
						sLRS_ID = "41010"
						sLabel = LRSCommon(41010)
					Case 11
						sLRS_ID = "41023"
						sLabel = LRSCommon(41023)
					Case 12
						sLRS_ID = "41024"
						sLabel = LRSCommon(41024)
					Case 13
						sLRS_ID = "41020"
						sLabel = LRSCommon(41020)
					Case 14
						sLRS_ID = "41025"
						sLabel = LRSCommon(41025)
					Case 15
						sLRS_ID = "15"
						sLabel = "MyField"
					Case 16
						sLRS_ID = "16"
						sLabel = "MyField2"
					Case 17
						sLRS_ID = "17"
						sLabel = "MyField3"
					Case 18
						sLRS_ID = "18"
						sLabel = "Dim1"
					Case 19
						sLRS_ID = "19"
						sLabel = "Dim2"
					Case 20
						sLRS_ID = "20"
						sLabel = "Dim3"
					Case 21
						sLRS_ID = "21"
						sLabel = "Dim4"
					Case 22
						sLRS_ID = "22"
						sLabel = "Dim5"
					Case 23
						sLRS_ID = "23"
						sLabel = "Dim6"
					Case 24
						sLRS_ID = "24"
						sLabel = "Dim7"
					Case 25
						sLRS_ID = "25"
						sLabel = "Dim8"
					Case 26
						sLRS_ID = "26"
						sLabel = "Dim9"
					Case 27
						sLRS_ID = "27"
						sLabel = "Dim10"
				End Select

				sMySQL = String.Empty
				sMySQL = "INSERT INTO Labels(Company_ID, Label_LRSId, Label) VALUES("
				' The company id is normalized by ToSqlInteger, and single quotes in the label are
				' doubled for the SQL literal, so Customer's becomes 'Customer''s'. sLRS_ID is
				' always one of the fixed numeric strings above.
				sMySQL = sMySQL & ToSqlInteger(sCompany_ID) & ", " & sLRS_ID & ", '" & Replace(sLabel, "'", "''") & "')"

				oMyDal.SQL = sMySQL

				' The affected-row count is not checked; only an exception stops the loop.
				oMyDal.ExecuteNonQuery()
			Next i

			bReturnValue = True

		Catch e As Exception
			bReturnValue = False
			' A failure reaches the caller as an exception carrying only the original message, so
			' the method either returns True or throws.
			Throw New Exception(e.Message)
		End Try

		Return bReturnValue

	End Function

	'----------------------------------------------------------------
	'Name:			RetrieveLabels
	'Parameters:	oMyDal - DataAccessLayer
	'				sCompany_id
	'				and a LOT of other Labels
	'Returns:		Boolean
	'Purposes:		Return the label values by reading from the Labels table
	'				in the DB.
	'----------------------------------------------------------------
	Public Function RetrieveLabels(ByRef oMyDal As DAL, ByVal sCompany_ID As String, ByRef sCustomerNo As String, ByRef sInvoiceNo As String, ByRef sExternalClientNumber As String, ByRef sVendroNo As String, ByRef sCurrency As String, ByRef sExchangeRate As String, ByRef sGeneralLedger As String, ByRef sVoucherNo As String, ByRef sName As String, ByRef sFreetext As String, ByRef sCurrencyAmount As String, ByRef sCurrency2 As String, ByRef sDiscount As String, ByRef sBackPayment As String, ByRef sMyField As String, ByRef sMyField2 As String, ByRef sMyField3 As String, ByRef sDim1 As String, ByRef sDim2 As String, ByRef sDim3 As String, ByRef sDim4 As String, ByRef sDim5 As String, ByRef sDim6 As String, ByRef sDim7 As String, ByRef sDim8 As String, ByRef sDim9 As String, ByRef sDim10 As String) As Boolean
		' Fills the ByRef label parameters from the company's Labels rows, matching each
		' Label_LRSId to the ids UpdateLabels writes. A parameter whose id has no row keeps
		' whatever the caller passed in, and unknown ids are ignored. When oMyDal is Nothing, the
		' method opens its own connection, closes it again and leaves the caller's variable as
		' Nothing; a DAL supplied by the caller is left open.
		Dim sMySQL As String
		Dim bReturnValue As Boolean = False
		' Records whether this method owns the connection, so that on success or failure it closes
		' only a connection it opened itself.
		Dim bOKToCloseDB As Boolean = False
		Try
			If oMyDal Is Nothing Then
				oMyDal = New DAL()
				bOKToCloseDB = True
				oMyDal.TypeOfDB = DAL.DatabaseType.BBDB

				If Not oMyDal.ConnectToDB() Then
					Throw New System.Exception(oMyDal.ErrorMessage)
				End If
			End If

			sMySQL = "SELECT Label_LRSId, Label FROM Labels WHERE Company_ID = " & ToSqlInteger(sCompany_ID)
			oMyDal.SQL = sMySQL
			' The Boolean from Reader_Execute is not checked; the HasRows test below decides
			' whether any label is read.
			oMyDal.Reader_Execute()

			If oMyDal.Reader_HasRows Then

				Do While oMyDal.Reader_ReadRecord

					' Label_LRSId is compared as exact text, so "015" would not match "15".
					Select Case oMyDal.Reader_GetString("Label_LRSId", True)

						Case "41001"
							sCustomerNo = oMyDal.Reader_GetString("Label", True)

						Case "41002"
							sInvoiceNo = oMyDal.Reader_GetString("Label", True)

						Case "41011"
							sExternalClientNumber = oMyDal.Reader_GetString("Label", True)

						Case "41008"
							sVendroNo = oMyDal.Reader_GetString("Label", True)

						Case "41005"
							sCurrency = oMyDal.Reader_GetString("Label", True)

						Case "41006"
							sExchangeRate = oMyDal.Reader_GetString("Label", True)

						Case "41007"
							sGeneralLedger = oMyDal.Reader_GetString("Label", True)

						Case "41009"
							sVoucherNo = oMyDal.Reader_GetString("Label", True)

						Case "41012"
							sName = oMyDal.Reader_GetString("Label", True)

						Case "41010"
							sFreetext = oMyDal.Reader_GetString("Label", True)

						Case "41023"
							sCurrencyAmount = oMyDal.Reader_GetString("Label", True)

						Case "41024"
							sCurrency2 = oMyDal.Reader_GetString("Label", True)

						Case "41020"
							sDiscount = oMyDal.Reader_GetString("Label", True)
						Case "41025"
							sBackPayment = oMyDal.Reader_GetString("Label", True)
						Case "15"
							sMyField = oMyDal.Reader_GetString("Label", True)
						Case "16"
							sMyField2 = oMyDal.Reader_GetString("Label", True)
						Case "17"
							sMyField3 = oMyDal.Reader_GetString("Label", True)

						Case "18"
							sDim1 = oMyDal.Reader_GetString("Label", True)
							' Only Dim1 gets a fallback: an empty stored label becomes "Dim1",
							' while the other dimensions keep empty text.
							If sDim1 = "" Then  ' to be consistent I set it to DIM1 if no payments registerd yet
								sDim1 = "Dim1"
							End If
						Case "19"
							sDim2 = oMyDal.Reader_GetString("Label", True)
						Case "20"
							sDim3 = oMyDal.Reader_GetString("Label", True)
						Case "21"
							sDim4 = oMyDal.Reader_GetString("Label", True)
						Case "22"
							sDim5 = oMyDal.Reader_GetString("Label", True)
						Case "23"
							sDim6 = oMyDal.Reader_GetString("Label", True)
						Case "24"
							sDim7 = oMyDal.Reader_GetString("Label", True)
						Case "25"
							sDim8 = oMyDal.Reader_GetString("Label", True)
						Case "26"
							sDim9 = oMyDal.Reader_GetString("Label", True)
						Case "27"
							sDim10 = oMyDal.Reader_GetString("Label", True)
					End Select
				Loop
			End If

			If bOKToCloseDB Then
				oMyDal.Close()
				oMyDal = Nothing
			End If

			bReturnValue = True

		Catch e As Exception
			bReturnValue = False
			If bOKToCloseDB AndAlso Not oMyDal Is Nothing Then
				oMyDal.Close()
				oMyDal = Nothing
			End If
			Throw New Exception(e.Message)
		End Try

		Return bReturnValue

	End Function

	''' <summary>
	''' Returns the trimmed debit account of the single client in the file setup whose FileSetup_ID
	''' equals iFileSetup_ID, or "" when no setup matches. The setup must have exactly one client,
	''' otherwise error 11012 (no client) or 11013 (several) is raised. With exactly one account
	''' that account is returned. With no account, error 11011 is raised, and with several, "" is
	''' returned, unless bAskForAccount is True, in which case the user is prompted instead.
	''' </summary>
	Function FindDebitAccountInSetup(ByRef oProfile As Profile, ByRef iFileSetup_ID As Short, ByRef sFormat As String, Optional ByVal bAskForAccount As Boolean = False) As String

		Dim oFilesetup As valdeNia.FileSetup = Nothing
		Dim oClient As valdeNia.Client = Nothing
		Dim oAccount As valdeNia.Account = Nothing

		Dim sDebitAccount As String = ""

		' Every Err.Raise below lands in the handler at the end, which re-raises the same number
		' and description with the source changed to the function name.
		On Error GoTo ERR_FindDebitAccountInSetup
		FindDebitAccountInSetup = ""

		For Each oFilesetup In oProfile.FileSetups
			If oFilesetup.FileSetup_ID = iFileSetup_ID Then
				'OK, found the correct FileSetup
				'Find Ourdebitaccount
				'Should only be one client
				If oFilesetup.Clients.Count = 0 Then
					Err.Raise(11012, sFormat, LRS(11011) & LRS(11012))
				ElseIf oFilesetup.Clients.Count > 1 Then
					Err.Raise(11013, sFormat, LRS(11011) & LRS(11013))
				End If

				For Each oClient In oFilesetup.Clients

					If bAskForAccount And (oClient.Accounts.Count = 0 Or oClient.Accounts.Count > 1) Then
						If bAskForAccount Then
							Do While True
								' Answers longer than three characters are accepted. An empty
								' answer, which is also what Cancel returns, makes the function
								' return "", and one to three characters prompt again. For
								' example, "123" repeats the prompt and "1234" is returned.
								sDebitAccount = InputBox(LRSCommon(64051), LRSCommon(64052))
								If Len(sDebitAccount) > 3 Then
									Exit Do
								ElseIf Len(sDebitAccount) = 0 Then
									Exit Function
								End If
							Loop
						End If
					Else
						If oClient.Accounts.Count = 0 Then
							Err.Raise(11011, sFormat, LRS(11011) & LRS(11014))
						ElseIf oClient.Accounts.Count > 1 Then
							FindDebitAccountInSetup = ""
							Exit Function
						End If
						' Only the first account is read; the checks above ensure there is exactly
						' one at this point.
						For Each oAccount In oClient.Accounts
							sDebitAccount = Trim(oAccount.Account)
							Exit For
						Next oAccount

					End If

					If Not EmptyString(sDebitAccount) Then
						Exit For
					End If
				Next oClient
			End If
			' The outer loop stops at the first setup that yields an account, so with duplicate
			' FileSetup_IDs a setup that yields "" lets later ones be tried.
			If Not EmptyString(sDebitAccount) Then
				Exit For
			End If
		Next oFilesetup

		oAccount = Nothing
		oClient = Nothing
		oFilesetup = Nothing
		FindDebitAccountInSetup = sDebitAccount

		Exit Function
' Releases the references and re-raises; the sFormat source used by the raises above is replaced
' by the function name here.
ERR_FindDebitAccountInSetup:
		oAccount = Nothing
		oClient = Nothing
		oFilesetup = Nothing
		Err.Raise(Err.Number, "FindDebitAccountInSetup", Err.Description)
	End Function


End Module
