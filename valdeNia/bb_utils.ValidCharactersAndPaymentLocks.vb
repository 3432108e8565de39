' Filters strings down to a caller-chosen set of characters, and reads or writes payment locks and
' a company flag in the BB database through the DAL class. CheckForValidCharacters walks the input
' one character at a time. It keeps allowed characters, maps known accented codes to plain
' letters, turns any other character into a space, and reports every replaced character through a
' ByRef string. Each database function opens its own DAL connection, builds SQL text, runs it, and
' closes the connection on both success and failure, rethrowing errors with the function name
' prepended. IsPaymentLocked both tests and claims a lock, while IsPaymentLockedByAnotherUser only
' tests.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports System.ServiceModel
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Security.AccessControl
Imports sys = System
Imports BabelExportToERP
Imports System.Security.Permissions
Imports Microsoft.VisualBasic.Compatibility

Partial Module bb_utils
	Private a As X509Certificate2
	Private c As X509Certificate2Collection

	''' <summary>
	''' Returns sString with only allowed characters kept; the flags select ASCII lowercase,
	''' uppercase, digits and six extra codes, and sOtherValidCharacters adds individual characters.
	''' Replaced characters are appended to whatever sIllegalCharactersReplaced already holds, so
	''' the caller should pass it empty to get only this call's replacements.
	''' </summary>
	Public Function CheckForValidCharacters(ByVal sString As String, ByVal bAllowSmallChar As Boolean, ByVal bAllowCapitalizedChar As Boolean, ByVal bAllowNorwegianChar As Boolean, ByVal bAllowDigits As Boolean, ByVal sOtherValidCharacters As String, Optional ByVal bAddAnEOnSpecialConversion As Boolean = False, Optional ByRef sIllegalCharactersReplaced As String = "", Optional ByRef bTransformXMLCharacters As Boolean = False) As String
		Dim sReturnString As String = ""
		Dim iAsciiValue As Long
		Dim sTmpCharacter As String = ""
		Dim bCharValid As Boolean
		Dim iTemplLen As Long
		Dim nn As Long
		Dim ii As Long
		sReturnString = ""

		' An empty or Nothing input has length 0, so the loop is skipped and the result is "".
		iTemplLen = Len(sString)

		For nn = 1 To iTemplLen
			bCharValid = False
			' The Do block is never repeated: every path ends in Exit Do or the GoTo, so it only
			' serves as a block that the first matching rule can leave early.
			Do
				sTmpCharacter = Mid(sString, nn, 1)
				' Asc gives the code in the current ANSI code page, so the numeric tests below
				' depend on that code page for characters above 127.
				iAsciiValue = Asc(sTmpCharacter)

				If bAllowSmallChar Then
					' The bounds make each range inclusive; for example, with lowercase allowed,
					' "a" through "z" pass and "{" does not.
					If iAsciiValue > Asc("a") - 1 And iAsciiValue < Asc("z") + 1 Then
						bCharValid = True
						Exit Do
					End If
				End If
				If bAllowCapitalizedChar Then
					If iAsciiValue > Asc("A") - 1 And iAsciiValue < Asc("Z") + 1 Then
						bCharValid = True
						Exit Do
					End If
				End If
				If bAllowDigits Then
					If iAsciiValue > Asc("0") - 1 And iAsciiValue < Asc("9") + 1 Then
						bCharValid = True
						Exit Do
					End If
				End If
				' These six codes are kept only when the flag is set; otherwise they fall through
				' and are mapped to "a", "o", "A" or "O" further down.
				If bAllowNorwegianChar Then
					If iAsciiValue = 230 Then
						bCharValid = True
						Exit Do
					End If
					If iAsciiValue = 248 Then
						bCharValid = True
						Exit Do
					End If
					If iAsciiValue = 229 Then
						bCharValid = True
						Exit Do
					End If
					If iAsciiValue = 198 Then
						bCharValid = True
						Exit Do
					End If
					If iAsciiValue = 216 Then
						bCharValid = True
						Exit Do
					End If
					If iAsciiValue = 197 Then
						bCharValid = True
						Exit Do
					End If
				End If

				' A space is always accepted, whatever the flags say.
				If sTmpCharacter = " " Then
					bCharValid = True
					Exit Do
				End If
				For ii = 1 To Len(sOtherValidCharacters)
					' Under Option Compare Text this comparison ignores case, so listing "x" in
					' sOtherValidCharacters also admits "X".
					If sTmpCharacter = Mid(sOtherValidCharacters, ii, 1) Then
						bCharValid = True
						' The jump leaves both the For and the Do at once, landing on the label
						' with bCharValid already True.
						GoTo bCharIsValidNow
					End If
				Next ii
				' Reaching this point means no rule matched, so the character stays invalid.
				Exit Do
			Loop
bCharIsValidNow:
			If bCharValid Then
				sReturnString = sReturnString & sTmpCharacter
			Else

				' With the flag set, these five markup characters are copied through unchanged
				' instead of being replaced.
				If bTransformXMLCharacters = True Then
					If iAsciiValue = Asc("&") Then
						sReturnString = sReturnString & sTmpCharacter
						bCharValid = True
					ElseIf iAsciiValue = Asc("<") Then
						sReturnString = sReturnString & sTmpCharacter
						bCharValid = True
					ElseIf iAsciiValue = Asc(">") Then
						sReturnString = sReturnString & sTmpCharacter
						bCharValid = True
					ElseIf iAsciiValue = Asc(Chr(34)) Then
						sReturnString = sReturnString & sTmpCharacter
						bCharValid = True
					ElseIf iAsciiValue = Asc("'") Then
						sReturnString = sReturnString & sTmpCharacter
						bCharValid = True
					End If
				End If

				If Not bCharValid Then
					If iAsciiValue = 230 Then
						sReturnString = sReturnString & "a"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 248 Then
						sReturnString = sReturnString & "o"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 229 Then
						sReturnString = sReturnString & "a"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 198 Then
						sReturnString = sReturnString & "A"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 216 Then
						sReturnString = sReturnString & "O"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 197 Then
						sReturnString = sReturnString & "A"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue > 191 And iAsciiValue < 197 Then
						If bAddAnEOnSpecialConversion Then
							If iAsciiValue > 194 And iAsciiValue < 197 Then
								sReturnString = sReturnString & "A"
								sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
							Else
								sReturnString = sReturnString & "A"
								sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
							End If
						Else
							sReturnString = sReturnString & "A"
							sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
						End If
					ElseIf iAsciiValue > 199 And iAsciiValue < 204 Then
						sReturnString = sReturnString & "E"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue > 203 And iAsciiValue < 208 Then
						sReturnString = sReturnString & "I"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue > 209 And iAsciiValue < 215 Then
						If bAddAnEOnSpecialConversion Then
							If iAsciiValue > 212 And iAsciiValue < 215 Then
								sReturnString = sReturnString & "O"
								sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
							Else
								sReturnString = sReturnString & "O"
								sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
							End If
						Else
							sReturnString = sReturnString & "O"
							sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
						End If
					ElseIf iAsciiValue > 216 And iAsciiValue < 221 Then
						If bAddAnEOnSpecialConversion Then
							If iAsciiValue = 220 Then
								sReturnString = sReturnString & "U"
								sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
							Else
								sReturnString = sReturnString & "U"
								sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
							End If
						Else
							sReturnString = sReturnString & "U"
							sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
						End If
					ElseIf iAsciiValue = 221 Then
						sReturnString = sReturnString & "Y"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue > 223 And iAsciiValue < 229 Then
						sReturnString = sReturnString & "a"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue > 231 And iAsciiValue < 236 Then
						sReturnString = sReturnString & "e"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue > 235 And iAsciiValue < 240 Then
						sReturnString = sReturnString & "i"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue > 241 And iAsciiValue < 247 Then
						sReturnString = sReturnString & "o"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue > 248 And iAsciiValue < 253 Then
						sReturnString = sReturnString & "u"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 253 Then
						sReturnString = sReturnString & "y"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 138 Then
						sReturnString = sReturnString & "S"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 140 Then
						sReturnString = sReturnString & "E"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 142 Then
						sReturnString = sReturnString & "Z"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 154 Then
						sReturnString = sReturnString & "s"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 156 Then
						sReturnString = sReturnString & "e"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 158 Then
						sReturnString = sReturnString & "z"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 159 Then
						sReturnString = sReturnString & "Y"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 199 Then
						sReturnString = sReturnString & "C"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 209 Then
						sReturnString = sReturnString & "N"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 231 Then
						sReturnString = sReturnString & "c"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 241 Then
						sReturnString = sReturnString & "n"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					ElseIf iAsciiValue = 255 Then
						sReturnString = sReturnString & "y"
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					Else
						sReturnString = sReturnString & " "
						sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(iAsciiValue)
					End If
				End If
			End If
		Next nn
		' The trim removes spaces at both ends, including spaces produced by replacement. Example
		' with lowercase, uppercase and digits allowed: "-Ab-1" becomes " Ab 1", then "Ab 1", and
		' "--" is appended to sIllegalCharactersReplaced.
		CheckForValidCharacters = Trim(sReturnString)

	End Function

	''' <summary>
	''' Returns True when the payment is already locked by another user, and False when this user
	''' holds the lock, either found or just inserted. The return stays True if the insert reports
	''' failure, or if rows were reported but none could be read.
	''' </summary>
	Public Function IsPaymentLocked(ByRef lBabelFileIndex As Integer, ByRef lBatchIndex As Integer, ByRef lPaymentIndex As Integer, ByRef bManMatchFromERP As Boolean) As Boolean
		Dim oDb As DAL = Nothing
		Dim sMySQL As String = ""
		Dim bCanLock As Boolean = True

		Try

			Dim sMachineID As String
			sMachineID = "1"

			Dim sBBUserPCID As String
			sBBUserPCID = "0"

			Dim sBBUserID As String
			' The lock owner is identified by the Username environment variable, not by an
			' application login.
			sBBUserID = Environ("Username")

			oDb = New DAL()
			oDb.TypeOfDB = DAL.DatabaseType.BBDB
			If Not oDb.ConnectToDB() Then
				Throw New Exception(oDb.ErrorMessage)
			End If

			' Company_ID is always 1 here, and the integer indexes are inserted as plain numbers.
			sMySQL = "SELECT BBUserID FROM LockedPayments WHERE "
			sMySQL = sMySQL & "Company_ID=" & sMachineID & " AND "
			sMySQL = sMySQL & "BabelFileIndex=" & lBabelFileIndex.ToString & " AND "
			sMySQL = sMySQL & "BatchIndex=" & lBatchIndex.ToString & " AND "
			sMySQL = sMySQL & "PaymentIndex=" & lPaymentIndex.ToString

			oDb.SQL = sMySQL

			If oDb.Reader_Execute() Then
				If oDb.Reader_HasRows Then
					If oDb.Reader_ReadRecord Then
						' The record already exists, check if it is locked by this user
						If oDb.Reader_GetString("BBUserID") = sBBUserID Then
							' Option Compare Text makes this comparison ignore case, so a user
							' name stored with different casing still counts as this user.
							bCanLock = False
						Else
							bCanLock = True
						End If
					End If
				Else
					' No existing row means the payment is free, so this user claims it by
					' inserting a lock row. The value "0" goes into the MachineID column.
					sMySQL = "INSERT INTO LockedPayments (Company_ID, BabelFileIndex, BatchIndex, PaymentIndex, MachineID, BBUserID, InDate, InTime) "

					sMySQL = sMySQL & " VALUES("
					sMySQL = sMySQL & sMachineID

					' Str puts a leading space before non-negative numbers, which Trim removes.
					sMySQL = sMySQL & " ," & Trim(Str((lBabelFileIndex)))
					sMySQL = sMySQL & " ," & Trim(Str((lBatchIndex)))
					sMySQL = sMySQL & " ," & Trim(Str((lPaymentIndex)))

					sMySQL = sMySQL & " ,'" & sBBUserPCID
					' Single quotes in the user name are doubled so the name stays one SQL string
					' literal.
					sMySQL = sMySQL & "' ,'" & Replace(sBBUserID, "'", "''")
					' InDate is stored as text: the year, then the month and day each padded to
					' two digits, so month 3 becomes "03".
					sMySQL = sMySQL & "' ,'" & LTrim(Str(Year(Now))) & PadLeft(LTrim(Str(Month(Now))), 2, "0") & PadLeft(LTrim(Str(DateAndTime.Day(Now))), 2, "0")
					sMySQL = sMySQL & "' ,'" & LTrim(VB6.Format(TimeOfDay, "HH:MM:SS"))
					sMySQL = sMySQL & "')"

					oDb.SQL = sMySQL

					' Only a successful insert counts as this user now holding the lock.
					If oDb.ExecuteNonQuery Then
						bCanLock = False
					End If
				End If
			Else
				Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
			End If

		Catch ex As Exception
			' On any failure the connection is closed before rethrowing, so no DAL object is left
			' open.
			If Not oDb Is Nothing Then
				oDb.Close()
				oDb = Nothing
			End If
			Throw New Exception("Function: IsPaymentLocked" & vbCrLf & ex.Message)
		End Try

		If Not oDb Is Nothing Then
			oDb.Close()
			oDb = Nothing
		End If

		' The success path closes the connection above before returning the flag.
		IsPaymentLocked = bCanLock

	End Function

	''' <summary>
	''' Read-only check that never inserts: it returns True when any lock row exists for the same
	''' company and indexes under a different BBUserID.
	''' </summary>
	Public Function IsPaymentLockedByAnotherUser(ByRef lBabelFileIndex As Integer, ByRef lBatchIndex As Integer, ByRef lPaymentIndex As Integer, ByRef bManMatchFromERP As Boolean) As Boolean
		Dim oDb As DAL = Nothing
		Dim sMySQL As String = ""
		Dim sMachineID As String = ""
		Dim sBBUserID As String = ""
		Dim bIsLocked As Boolean = False

		Try

			sMachineID = "1"

			sBBUserID = Environ("Username")

			oDb = New DAL()
			oDb.TypeOfDB = DAL.DatabaseType.BBDB
			If Not oDb.ConnectToDB() Then
				Throw New Exception(oDb.ErrorMessage)
			End If

			sMySQL = "SELECT * FROM LockedPayments WHERE "
			sMySQL = sMySQL & "Company_ID=" & sMachineID & " AND "
			sMySQL = sMySQL & "BabelFileIndex=" & lBabelFileIndex.ToString & " AND "
			sMySQL = sMySQL & "BatchIndex=" & lBatchIndex.ToString & " AND "
			sMySQL = sMySQL & "PaymentIndex=" & lPaymentIndex.ToString & " AND "
			' Rows owned by the current user are excluded in SQL, so a lock held by this user
			' yields False.
			sMySQL = sMySQL & "BBUserID<>'" & Replace(sBBUserID, "'", "''") & "'"

			oDb.SQL = sMySQL

			If oDb.Reader_Execute() Then
				' The row content is not read; the presence of any row is enough.
				If oDb.Reader_HasRows Then
					bIsLocked = True
				Else
					bIsLocked = False
				End If
			Else
				Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
			End If

		Catch ex As Exception
			If Not oDb Is Nothing Then
				oDb.Close()
				oDb = Nothing
			End If
			Throw New Exception("Function: IsPaymentLockedBuAnotherUser" & vbCrLf & ex.Message)
		End Try

		If Not oDb Is Nothing Then
			oDb.Close()
			oDb = Nothing
		End If

		IsPaymentLockedByAnotherUser = bIsLocked

	End Function

	''' <summary>
	''' Returns the OmittedReportInProgress value of the given company, converted to Boolean.
	''' </summary>
	Public Function IsFunctionPrintOmittedInProgress(ByRef iCompany_ID As Short) As Boolean
		Dim oDb As DAL = Nothing
		Dim sMySQL As String = ""
		' The default is True, so a company with no row is reported as in progress.
		Dim bInProgress As Boolean = True

		Try

			oDb = New DAL()
			oDb.TypeOfDB = DAL.DatabaseType.BBDB
			If Not oDb.ConnectToDB() Then
				Throw New Exception(oDb.ErrorMessage)
			End If

			sMySQL = "SELECT OmittedReportInProgress FROM Company WHERE "
			sMySQL = sMySQL & "Company_ID = " & iCompany_ID.ToString

			oDb.SQL = sMySQL

			If oDb.Reader_Execute() Then
				' If several rows come back, the last one read decides the result.
				Do While oDb.Reader_ReadRecord
					' With Option Strict Off the string is converted implicitly to Boolean; a
					' value that cannot be converted throws, and the Catch below rethrows that
					' error with the function name.
					bInProgress = oDb.Reader_GetString("OmittedReportInProgress")
				Loop
			Else
				Throw New Exception(LRSCommon(45002) & oDb.ErrorMessage)
			End If

		Catch ex As Exception
			If Not oDb Is Nothing Then
				oDb.Close()
				oDb = Nothing
			End If
			Throw New Exception("Function: IsFunctionPrintOmittedInProgress" & vbCrLf & ex.Message)
		End Try

		If Not oDb Is Nothing Then
			oDb.Close()
			oDb = Nothing
		End If

		Return bInProgress

	End Function


End Module
