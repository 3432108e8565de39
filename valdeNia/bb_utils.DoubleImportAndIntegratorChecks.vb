' Repairs national characters in incoming text and keeps the ImportedFiles table in the BBDB
' database, which is used to detect a bank file being imported twice and to track files queued for
' backup; small helpers read license service codes, map month abbreviations and pick a GL account
' from a profile. Every database routine opens two DAL connections, reads through the first while
' writing through the second, and closes both on success and on error. A start-of-import call to
' CheckForDoubleImport inserts an in-progress row, and a later end-of-profile call marks that row
' succeeded or deletes it. Rows tagged by AddToImportedfiles stay until SwapFileBackup backs up
' their files and removes them. Option Compare Text makes plain string comparisons and Replace
' calls without an explicit compare argument case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module bb_utils

	' XNET 21.01.2012
	Public Function ConvertCharactersForNordeaeGateway_FI(ByVal sString As String) As String

		' Chr receives the hex string &H5B, which converts to code 0x5B ('['); this line and the
		' next five map the '[', '\', ']', '{', '|' and '}' positions, which 7-bit Nordic
		' character sets use for Ä, Ö, Å, ä, ö and å.
		sString = Replace(sString, Chr("&H5B"), "Ä")
		sString = Replace(sString, Chr("&H5C"), "Ö")
		sString = Replace(sString, Chr("&H5D"), "Å")
		sString = Replace(sString, Chr("&H7B"), "ä")
		sString = Replace(sString, Chr("&H7C"), "ö")
		sString = Replace(sString, Chr("&H7D"), "å")
		' CompareMethod.Binary is passed because under Option Compare Text the search would ignore
		' case, so Æ would also match æ and turn it into an uppercase Ä; with Binary, Æ becomes Ä
		' and the next line turns æ into ä.
		sString = Replace(sString, "Æ", "Ä", 1, -1, CompareMethod.Binary)
		sString = Replace(sString, "æ", "ä", 1, -1, CompareMethod.Binary)

		ConvertCharactersForNordeaeGateway_FI = sString

	End Function

	''' <summary>
	''' Turns UTF-8 byte pairs that were read as single ANSI characters (for example "Ã¦" for æ)
	''' back into one character, and folds letters the Norwegian set lacks into near equivalents.
	''' </summary>
	Public Function ConvertCharactersFromUTF8ToANSI_NO(ByVal sString As String) As String
		'XokNET 26.06.2019
		'UTF8 format is not supported for Miderel, and ANSI-NO doesn't support some chars

		sString = Replace(sString, "Ã¦", "æ")
		' Order matters: a plain ä already in the text becomes æ here, and only afterwards does
		' the "Ã¤" pair become ä, so ä survives only when it came from the two-byte form; ö/ø,
		' Ö/Ø, Ä/Æ, ü/u and è/é follow the same pattern.
		sString = Replace(sString, "ä", "æ", 1, -1, CompareMethod.Binary)
		sString = Replace(sString, "Ã¤", "ä")
		sString = Replace(sString, "Ã¸", "ø")
		sString = Replace(sString, "ö", "ø", 1, -1, CompareMethod.Binary)
		sString = Replace(sString, "Ã¶", "ö")
		sString = Replace(sString, "Ã¥", "å")
		sString = Replace(sString, "Ã˜", "Ø")
		sString = Replace(sString, "Ö", "Ø", 1, -1, CompareMethod.Binary)
		sString = Replace(sString, "Ã†", "Æ")
		sString = Replace(sString, "Ä", "Æ", 1, -1, CompareMethod.Binary)
		sString = Replace(sString, "Ã…", "Å")
		sString = Replace(sString, "é", "é", 1, -1, CompareMethod.Binary) 'chr(233)
		sString = Replace(sString, "è", "é", 1, -1, CompareMethod.Binary) 'chr(232)
		sString = Replace(sString, "ü", "u", 1, -1, CompareMethod.Binary)
		sString = Replace(sString, "Ã¼", "ü")
		sString = Replace(sString, "Ã©", "é")
		sString = Replace(sString, "Ã¨", "é")

		sString = Replace(sString, "Ã" & Chr(148), "Ô")
		sString = Replace(sString, "Ã«", "ë")
		sString = Replace(sString, "Ã–", "Ö")
		sString = Replace(sString, "Ã¡", "á")
		sString = Replace(sString, "Ã°", "ð")

		ConvertCharactersFromUTF8ToANSI_NO = sString
	End Function

	''' <summary>
	''' Returns True when no earlier row with this identifier and bank exists, and False when one
	''' does, after still inserting a new in-progress row and passing the newest earlier
	''' DateImported back through sDate; with bEndOfProfile set it instead settles the newest row
	''' and returns True.
	''' </summary>
	Public Function CheckForDoubleImport(ByRef iCompany_ID As Short, ByRef iFileSetup_ID As Short, ByRef sIdentifier As String, ByRef sBank As String, ByRef iFormat As Short, ByRef sFilename As String, ByRef bEndOfProfile As Boolean, ByRef bBBEndedSuccessfully As Boolean, ByRef sDate As String) As Boolean
		Dim oDb As DAL = Nothing
		Dim oDb2 As DAL = Nothing
		Dim sSQL As String = ""
		Dim bReturnValue As Boolean = True
		Dim nFileID As String = ""
		Dim X As Double = 0
		Dim dMaxFileID As Double
		Dim sDateImported As String = ""
		Dim iTmpCounter As String = CStr(0)

		Try

			' With an empty identifier no connection is opened and the function returns True.
			If Not EmptyString(sIdentifier) Then

				oDb = New DAL
				oDb.TypeOfDB = DAL.DatabaseType.BBDB
				If Not oDb.ConnectToDB() Then
					Throw New Exception(oDb.ErrorMessage)
				End If

				' A second connection is opened so that updates, inserts and deletes can run while
				' a reader on the first connection may still be open.
				oDb2 = New DAL
				oDb2.TypeOfDB = DAL.DatabaseType.BBDB
				If Not oDb2.ConnectToDB() Then
					Throw New Exception(oDb2.ErrorMessage)
				End If

				' The end-of-profile pass acts on the newest row for this identifier and bank,
				' which is the row the start pass inserts, so the pass with bEndOfProfile False
				' has to run first.
				If bEndOfProfile Then

					' Try to find File_ID for that file:
					sSQL = "SELECT * FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " AND Identifier = '" & Replace(sIdentifier, "'", "''") & "' AND Bank = '" & Replace(sBank, "'", "''") & "' ORDER BY DateImported DESC"

					oDb.SQL = sSQL
					If oDb.Reader_Execute Then
						' If no row matches, nothing is changed and the function still returns
						' True.
						If oDb.Reader_HasRows Then
							' Rows come newest first, so only the first row's File_ID is taken.
							Do While oDb.Reader_ReadRecord
								nFileID = oDb.Reader_GetString("File_ID")
								Exit Do
							Loop
							oDb.Reader_Close()
							If bBBEndedSuccessfully Then
								' Update record in ImportedFiles to Succeeded = True
								sSQL = "UPDATE ImportedFiles SET Succeeded = True WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " AND File_ID = " & nFileID & " AND Identifier = '" & Replace(sIdentifier, "'", "''") & "' AND Bank = '" & Replace(sBank, "'", "''") & "'"
								oDb2.SQL = sSQL
								If oDb2.ExecuteNonQuery Then
									' Any count other than exactly one affected row is turned into
									' an exception, which the catch block wraps with the function
									' name.
									If oDb2.RecordsAffected = 1 Then
										bReturnValue = True
									Else
										Throw New Exception("No records affected" & vbCrLf & oDb2.ErrorMessage)
									End If
								Else
									Throw New Exception(LRSCommon(45002) & vbCrLf & oDb2.ErrorMessage)
								End If
							Else
								'If bBBEndedSuccessfully = False then last depot has data from a file that crashed during handling.
								'then, delete this record in ImportedFiles.....
								sSQL = "DELETE FROM ImportedFiles WHERE Company_ID = " & Trim(Str(iCompany_ID)) & " AND FileSetup_ID = " & Trim(Str(iFileSetup_ID)) & " AND File_ID = " & nFileID & " AND Identifier = '" & Replace(sIdentifier, "'", "''") & "' AND Bank = '" & Replace(sBank, "'", "''") & "'"
								oDb2.SQL = sSQL
								If oDb2.ExecuteNonQuery Then
									If oDb2.RecordsAffected = 1 Then
										bReturnValue = True
									Else
										Throw New Exception("No records affected" & vbCrLf & oDb2.ErrorMessage)
									End If
								Else
									Throw New Exception(LRSCommon(45002) & vbCrLf & oDb2.ErrorMessage)
								End If
							End If
						End If
					Else
						Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
					End If

				Else

					' ************************************************
					' New 06.06.2006 because of serious performance issues:
					' Delete from ImportedFiles the oldest records for Company/Filesetup when there are more than 500
					sSQL = "SELECT COUNT(*) AS Occurance FROM ImportedFiles WHERE Company_ID = " & Trim$(Str(iCompany_ID)) & " AND FileSetup_ID = " & Trim(Str(iFileSetup_ID)) & " AND Bank = '" & Replace(sBank, "'", "''") & "'"
					oDb.SQL = sSQL
					If oDb.Reader_Execute() Then
						Do While oDb.Reader_ReadRecord
							X = CDbl(oDb.Reader_GetString("Occurance"))
						Loop
					Else
						Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
					End If

					' The count covers only rows of this bank, but the cut-off date lookup and the
					' delete below cover every bank of the company and file setup.
					If X > 500 Then
						sSQL = "SELECT DateImported FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " ORDER BY DateImported ASC"
						oDb.SQL = sSQL
						If oDb.Reader_Execute Then
							' The loop stops once 101 rows have been counted; because And
							' evaluates both sides, Reader_ReadRecord runs once more at that
							' point, so the reader then sits on the 102nd oldest row, whose
							' DateImported becomes the cut-off.
							While oDb.Reader_ReadRecord And CDbl(iTmpCounter) < 101
								iTmpCounter = CStr(CDbl(iTmpCounter) + 1)
							End While

							sDateImported = oDb.Reader_GetString("DateImported")

						Else
							Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
						End If

						sDateImported = oDb.Reader_GetString("DateImported")

						' Delete all older records
						sSQL = "DELETE FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " AND DateImported < '" & Replace(sDateImported, "'", "''") & "'"

						' DateImported is stored as a YYYYMMDD string, so the string comparison is
						' chronological, e.g. '20120115' < '20120201'; rows dated the same day as
						' the cut-off are kept.
						oDb2.SQL = sSQL
						If oDb2.ExecuteNonQuery Then
							'Do nothing
						Else
							Throw New Exception(LRSCommon(45002) & vbCrLf & oDb2.ErrorMessage)
						End If
					End If

					' *************************************

					' Find maxFileID
					sSQL = "SELECT MAX(File_ID) AS MaxFileID FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString
					' The new row's File_ID is this maximum plus one, e.g. a maximum of 41 gives
					' 42; the maximum covers all banks and identifiers of the company and file
					' setup.
					oDb.SQL = sSQL
					If oDb.Reader_Execute() Then
						Do While oDb.Reader_ReadRecord
							dMaxFileID = CDbl(oDb.Reader_GetString("MaxFileID"))
						Loop
					Else
						Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
					End If


					' Try to find File_ID for that file:
					sSQL = "SELECT * FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString & " AND Identifier = '" & Replace(sIdentifier, "'", "''") & "' AND Bank = '" & Replace(sBank, "'", "''") & "' ORDER BY DateImported DESC"

					oDb.SQL = sSQL
					' A matching row means the file was seen before: its newest DateImported goes
					' back through sDate, a new row is still inserted, and the function returns
					' False.
					If oDb.Reader_Execute Then
						If oDb.Reader_HasRows Then
							' Record already exists
							Do While oDb.Reader_ReadRecord
								sDate = oDb.Reader_GetString("DateImported")
								Exit Do
							Loop

							' New rows start with Succeeded False and InProgress True, today's
							' date as YYYYMMDD and time as hhmmss, and the Windows user name cut
							' to 40 characters with quotes doubled.
							sSQL = "INSERT INTO ImportedFiles (Company_ID, FileSetup_ID, File_ID, Identifier, Bank, Format, Name, DateImported, TimeImported, Succeeded, InProgress, bbUser) " _
							 & "VALUES(" & iCompany_ID.ToString & ", " & iFileSetup_ID.ToString & ", " & (dMaxFileID + 1).ToString & ", '" & Replace(sIdentifier, "'", "''") & "', '" & Replace(sBank, "'", "''") & "', " & iFormat.ToString & ", '" & Replace(sFilename, "'", "''") & "', '" & VB6.Format(Now, "YYYYMMDD") & "', '" & VB6.Format(Now, "hhmmss") & "', False, True, '" & Replace(Left(Environ("Username"), 40), "'", "''") & "')"

							oDb2.SQL = sSQL
							If oDb2.ExecuteNonQuery Then
								X = X + oDb2.RecordsAffected
							Else
								Throw New Exception(LRSCommon(45002) & vbCrLf & oDb2.ErrorMessage)
							End If
							bReturnValue = False  'Corrected 10.03.2009

						Else
							sSQL = "INSERT INTO ImportedFiles (Company_ID, FileSetup_ID, File_ID, Identifier, Bank, Format, Name, DateImported, TimeImported, Succeeded, InProgress, bbUser) " _
							 & "VALUES(" & Trim(Str(iCompany_ID)) & ", " & Trim(Str(iFileSetup_ID)) & ", " & Trim(Str(dMaxFileID + 1)) & ", '" & Replace(sIdentifier, "'", "''") & "', '" & Replace(sBank, "'", "''") & "', " & Trim(Str(iFormat)) & ", '" & Replace(sFilename, "'", "''") & "', '" & VB6.Format(Now, "YYYYMMDD") & "', '" & VB6.Format(Now, "hhmmss") & "', False, True, '" & Replace(Left(Environ("Username"), 40), "'", "''") & "')"

							oDb2.SQL = sSQL
							If oDb2.ExecuteNonQuery Then
								X = X + oDb2.RecordsAffected
							Else
								Throw New Exception(LRSCommon(45002) & vbCrLf & oDb2.ErrorMessage)
							End If
						End If
					Else
						Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
					End If

				End If
			End If

		Catch ex As Exception

			' Both connections are closed before the exception is rethrown with the function name
			' prepended; only the message of the inner exception is carried over.
			If oDb Is Nothing = False Then
				oDb.Close()
				oDb = Nothing
			End If
			If oDb2 Is Nothing = False Then
				oDb2.Close()
				oDb2 = Nothing
			End If

			Throw New Exception("Function: CheckForDoubleImport" & vbCrLf & ex.Message)

		End Try

		If oDb Is Nothing = False Then
			oDb.Close()
			oDb = Nothing
		End If
		If oDb2 Is Nothing = False Then
			oDb2.Close()
			oDb2 = Nothing
		End If

		CheckForDoubleImport = bReturnValue

	End Function
	''' <summary>
	''' Inserts an in-progress row whose identifier is the SWAPFILEREMOVEATEXPORT marker and whose
	''' bank is empty, recording the file name so that SwapFileBackup can later back up and remove
	''' it; the return value is True unless an exception is thrown.
	''' </summary>
	Public Function AddToImportedfiles(ByRef iCompany_ID As Short, ByRef iFileSetup_ID As Short, ByRef iFormat As Short, ByRef sFilename As String, ByRef sDate As String) As Boolean
		Dim oDb As DAL = Nothing
		Dim oDb2 As DAL = Nothing
		Dim sSQL As String = ""
		Dim bReturnValue As Boolean = True
		Dim nFileID As String = ""
		Dim X As Double = 0
		Dim dMaxFileID As Double
		Dim sDateImported As String = ""
		Dim iTmpCounter As String = CStr(0)

		Try

			oDb = New DAL
			oDb.TypeOfDB = DAL.DatabaseType.BBDB
			If Not oDb.ConnectToDB() Then
				Throw New Exception(oDb.ErrorMessage)
			End If

			oDb2 = New DAL
			oDb2.TypeOfDB = DAL.DatabaseType.BBDB
			If Not oDb2.ConnectToDB() Then
				Throw New Exception(oDb2.ErrorMessage)
			End If

			' Find maxFileID
			sSQL = "SELECT MAX(File_ID) AS MaxFileID FROM ImportedFiles WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & iFileSetup_ID.ToString
			oDb.SQL = sSQL
			If oDb.Reader_Execute() Then
				Do While oDb.Reader_ReadRecord
					dMaxFileID = CDbl(oDb.Reader_GetString("MaxFileID"))
				Loop
			Else
				Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
			End If


			' File_ID is the company and file setup maximum plus one, computed just above, as in
			' CheckForDoubleImport.
			sSQL = "INSERT INTO ImportedFiles (Company_ID, FileSetup_ID, File_ID, Identifier, Bank, Format, Name, DateImported, TimeImported, Succeeded, InProgress, bbUser) " _
			 & "VALUES(" & Trim(Str(iCompany_ID)) & ", " & Trim(Str(iFileSetup_ID)) & ", " & Trim(Str(dMaxFileID + 1)) & ", " _
			  & "'SWAPFILEREMOVEATEXPORT', ''," _
			  & Trim(Str(iFormat)) & ", " & "'" & Replace(sFilename, "'", "''") & "', '" & VB6.Format(Now, "YYYYMMDD") & "', '" & VB6.Format(Now, "hhmmss") _
			  & "', False, True, '" & Replace(Left(Environ("Username"), 40), "'", "''") & "')"

			oDb2.SQL = sSQL
			If oDb2.ExecuteNonQuery Then
				X = X + oDb2.RecordsAffected
			Else
				Throw New Exception(LRSCommon(45002) & vbCrLf & oDb2.ErrorMessage)
			End If

		Catch ex As Exception

			If oDb Is Nothing = False Then
				oDb.Close()
				oDb = Nothing
			End If
			If oDb2 Is Nothing = False Then
				oDb2.Close()
				oDb2 = Nothing
			End If

			Throw New Exception("Function: AddToImportedFiles" & vbCrLf & ex.Message)

		End Try

		If oDb Is Nothing = False Then
			oDb.Close()
			oDb = Nothing
		End If
		If oDb2 Is Nothing = False Then
			oDb2.Close()
			oDb2 = Nothing
		End If

		AddToImportedfiles = bReturnValue

	End Function
	''' <summary>
	''' Backs up every file recorded under the SWAPFILEREMOVEATEXPORT marker into sBackupFolder,
	''' deleting each original, then removes all marker rows; the result is that of the last
	''' CreateBackup call, or False when no marker row exists.
	''' </summary>
	Public Function SwapFileBackup(sBackupFolder As String) As Boolean
		Dim oDb As DAL = Nothing
		Dim oDb2 As DAL = Nothing
		Dim sSQL As String = ""
		Dim bReturnValue As Boolean = True
		Dim oTmpFile As BabelFileHandling = New BabelFileHandling
		Dim bxx As Boolean

		Try

			oDb = New DAL
			oDb.TypeOfDB = DAL.DatabaseType.BBDB
			If Not oDb.ConnectToDB() Then
				Throw New Exception(oDb.ErrorMessage)
			End If

			oDb2 = New DAL
			oDb2.TypeOfDB = DAL.DatabaseType.BBDB
			If Not oDb2.ConnectToDB() Then
				Throw New Exception(oDb2.ErrorMessage)
			End If

			' The query has no company or file setup filter, so marker rows of every company are
			' handled in one call.
			sSQL = "SELECT Name AS FileName FROM ImportedFiles WHERE Identifier = 'SWAPFILEREMOVEATEXPORT'"

			oDb.SQL = sSQL
			If oDb.Reader_Execute Then
				While oDb.Reader_ReadRecord

					' One BabelFileHandling object is reused; every property is set again for each
					' row before CreateBackup runs.
					oTmpFile.SourceFile = oDb.Reader_GetString("FileName")
					oTmpFile.BackupPath = sBackupFolder
					oTmpFile.DeleteOriginalFile = True
					oTmpFile.FilesetupID = 99
					oTmpFile.InOut = "I"
					oTmpFile.FilenameNo = 1
					oTmpFile.Client = "0"
					oTmpFile.BankAccounting = "S"
					bxx = oTmpFile.CreateBackup

				End While
			Else
				Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
			End If

			' The marker rows are deleted whatever the individual CreateBackup calls returned.
			sSQL = "DELETE FROM ImportedFiles WHERE Identifier = 'SWAPFILEREMOVEATEXPORT'"
			oDb2.SQL = sSQL
			If Not oDb2.ExecuteNonQuery Then
				Throw New Exception(LRSCommon(45002) & vbCrLf & oDb2.ErrorMessage)
			End If

		Catch ex As Exception

			If oDb Is Nothing = False Then
				oDb.Close()
				oDb = Nothing
			End If
			If oDb2 Is Nothing = False Then
				oDb2.Close()
				oDb2 = Nothing
			End If

			Throw New Exception("Function: SwapFileBackup" & vbCrLf & ex.Message)

		End Try

		If oDb Is Nothing = False Then
			oDb.Close()
			oDb = Nothing
		End If
		If oDb2 Is Nothing = False Then
			oDb2.Close()
			oDb2 = Nothing
		End If
		SwapFileBackup = bxx
	End Function

	''' <summary>
	''' Returns False without reading a license when no file exists at BB_LicensePath; otherwise
	''' True when "V" occurs anywhere in the available services.
	''' </summary>
	Public Function IsThisVismaIntegrator() As Boolean

		If Dir(BB_LicensePath) <> "" Then
			Dim oLicense As New License
			' InStr with Text compare finds the code anywhere in the service string regardless of
			' case, so any service code containing a V also counts.
			If InStr(oLicense.LicServicesAvailable, "V", CompareMethod.Text) = 0 Then
				IsThisVismaIntegrator = False
			Else
				IsThisVismaIntegrator = True
			End If
			oLicense = Nothing
		Else
			IsThisVismaIntegrator = False
		End If

	End Function

	Public Function IsThisSEBIntegrator() As Boolean
		Dim oLicense As New License
		If InStr(oLicense.LicServicesAvailable, "SEB", CompareMethod.Text) = 0 Then
			IsThisSEBIntegrator = False
		Else
			IsThisSEBIntegrator = True
		End If
		oLicense = Nothing
	End Function

	Public Function IsThisZENMETROIntegrator() As Boolean
		Dim oLicense As New License
		' A "DNBX" license also counts as a ZENMETRO integrator. The reverse check is done by
		' IsThisDNBXMLIntegrator.
		If InStr(oLicense.LicServicesAvailable, "T", CompareMethod.Text) = 0 And InStr(oLicense.LicServicesAvailable, "DNBX", CompareMethod.Text) = 0 Then
			' Reached only when neither "T" nor "DNBX" occurs anywhere in the service string,
			' compared without regard to case.
			IsThisZENMETROIntegrator = False
		Else
			IsThisZENMETROIntegrator = True
		End If
		oLicense = Nothing
	End Function

	Public Function IsThisDNBXMLIntegrator() As Boolean
		Dim oLicense As New License
		If InStr(oLicense.LicServicesAvailable, "DNBX", CompareMethod.Text) > 0 Then
			IsThisDNBXMLIntegrator = True
		Else
			IsThisDNBXMLIntegrator = False
		End If
		oLicense = Nothing
	End Function

	''' <summary>
	''' Accepts English three-letter month abbreviations plus the Norwegian spellings MAI, OKT and
	''' DES in any case, returning a two-digit month; anything else, including full names such as
	''' "January", returns an empty string.
	''' </summary>
	Public Function MonthFrom3Letters(ByVal sMonth As String) As String
		Dim sReturn As String = ""

		Select Case UCase(sMonth)
			Case "JAN"
				sReturn = "01"
			Case "FEB"
				sReturn = "02"
			Case "MAR"
				sReturn = "03"
			Case "APR"
				sReturn = "04"
			Case "MAY", "MAI"
				sReturn = "05"
			Case "JUN"
				sReturn = "06"
			Case "JUL"
				sReturn = "07"
			Case "AUG"
				sReturn = "08"
			Case "SEP"
				sReturn = "09"
			Case "OCT", "OKT"
				sReturn = "10"
			Case "NOV"
				sReturn = "11"
			Case "DEC", "DES"
				sReturn = "12"
		End Select

		Return sReturn
	End Function

	''' <summary>
	''' Returns the GL account of the first account, searching file setups, then clients, then
	''' accounts in order, whose currency equals sCurrency for SEK, EUR or USD, or is GBP for any
	''' other currency; returns an empty string when nothing matches. It also normalises the branch
	''' number passed by reference.
	''' </summary>
	Public Function TreatLormemexAutomotive(ByVal oProfile As Profile, ByRef sCurrency As String, ByRef sBranchNo As String, ByRef eBank_BranchType As BabelFiles.BankBranchType) As String
		Dim bX As Boolean
		Dim oAccount As Account
		Dim oClient As Client
		Dim oFilesetup As FileSetup
		Dim sReturnGLAccount As String = ""

		bX = False
		For Each oFilesetup In oProfile.FileSetups
			For Each oClient In oFilesetup.Clients
				For Each oAccount In oClient.Accounts
					' Under Option Compare Text these comparisons ignore case, so "sek" is treated
					' like "SEK".
					If sCurrency = "SEK" Or sCurrency = "EUR" Or sCurrency = "USD" Then
						If oAccount.CurrencyCode = sCurrency Then
							sReturnGLAccount = oAccount.GLAccount
							bX = True
							Exit For
						End If
					Else
						If oAccount.CurrencyCode = "GBP" Then
							sReturnGLAccount = oAccount.GLAccount
							bX = True
							Exit For
						End If
					End If
				Next oAccount
				' Exit For leaves only the innermost loop, so the flag carries the match out
				' through the client and file setup loops.
				If bX Then
					Exit For
				End If
			Next oClient
			If bX Then
				Exit For
			End If
		Next oFilesetup

		' Strip away leading //SC if present, to allow wrong registration by client :-(
		If Left(sBranchNo, 4) = "//SC" Then
			' The comparison above ignores case, so "//SC123456" or "//sc123456" both become
			' "123456", and the branch type is then set to sort code.
			sBranchNo = Mid(sBranchNo, 5)
			eBank_BranchType = BabelFiles.BankBranchType.SortCode
		End If

		Return sReturnGLAccount

	End Function

End Module
