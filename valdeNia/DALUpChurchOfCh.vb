' Wraps a shared database access object so callers can run a query, step through its rows and read
' fields without caring whether data comes from an ADO.NET connection or from a WCF reader.
' Reader_Execute must run first: it resets the read-state flags and either sends the query to a
' per-company WCF handler or opens readerERP on ConnERP. Reader_ReadRecord then advances one row
' at a time, and the Reader_Get functions read the current row from whichever reader eProviderType
' selects. ExecuteNonQuery runs statements on a reused command, either in its own transaction or
' in one managed through the TEST_ transaction methods.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class DAL
#Region "Declarations"
	' To hold parameters

	' Module specific error

	' Added 10.08.2020
	' Added 08.09.2020

#End Region

	''' <summary>
	''' A positive iArrayIndex is copied into iYIndex, while zero or a negative value becomes -1.
	''' Returns True unless an exception is caught, so a WCF company that matches no case still
	''' reports success.
	''' </summary>
	Public Function Reader_Execute(Optional ByRef iArrayIndex As Integer = -1) As Boolean
		Dim sSearchName As String
		Dim iPos As Short
		Dim bResult As Boolean

		' Default sql
		Dim sLocalSQL As String = ""

		Reader_Execute = True
		iRecordCounter = 0
		If iArrayIndex > 0 Then
			iYIndex = iArrayIndex
		Else
			iYIndex = -1
		End If
		Try

			If eProviderType = ProviderType.WCF Then
				' New 10.02.2020
				Dim iPos1 As String
				' The WCF path works from SQL, while the database path below runs sMySQL.
				iPos1 = InStr(SQL, "-")

				sSearchName = sNameOfSearch

				sLocalSQL = SQL

				' Sjekk/overstyr sCompanyName
				If sCompanyName = "" Then
					If InStr(sERPConnectionString, ";Company=") > 0 Then
						' The 9 skipped characters are the length of ";Company=", and everything
						' after it up to the end of the string becomes the name. For example,
						' "Server=s;Company=ABC" gives "ABC".
						sCompanyName = Mid(sERPConnectionString, InStr(sERPConnectionString, ";Company=") + 9)
					End If
				End If

				' Sjekk/overstyr 28.02.2022
				If sERPPWD = "" Then
					If InStr(sERPConnectionString, "PWD=") > 0 Then
						' Only the text between "PWD=" and the next semicolon is kept. If there is
						' no later semicolon, the rest of the string is used.
						sERPPWD = Mid(sERPConnectionString, InStr(sERPConnectionString, "PWD=") + 4)
						If InStr(sERPPWD, ";") > 0 Then
							sERPPWD = Left(sERPPWD, InStr(sERPPWD, ";") - 1)
						End If
					End If
				End If

				' Added 08.09.2020 - To avoid that the If - else - if.... must be quite long - to avoid stack overflow!
				Dim sTmp As String = sCompanyName
				' Any company name containing Cyverio is routed like ZalriTec. Option Compare
				' Text makes both this InStr and the Select Case below case-insensitive.
				If InStr(sTmp, "Cyverio") > 0 Then sTmp = "Cyverio"
				' Each branch except the demo one clears the read-state flags before calling its
				' handler. Some handlers also receive sTmp, so they see the normalised company
				' name rather than sCompanyName.
				Select Case sTmp
					Case "VB_DEMO"
						DAL_WCF_Matching_VB_Demo.RunWCF_VB_Demo(sSearchName)
					Case "EvriTor_BCNY"
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0
						RunWCF_EvriTor_BCNY(sSearchName, sLocalSQL)
					Case "EvriTor AS"
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0
						RunWCF_EvriTor(sSearchName, sLocalSQL)
					Case "EvriTor US", "ECom USA"
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0
						RunWCF_EvriTorUS(sSearchName, sLocalSQL)
					Case "ZalriTec", "Cyverio"
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0
						RunWCF_XLedger(sSearchName, sLocalSQL)
					Case "ZENRITEC PRITATO_AB", "ZENRITEC", "ZENRITEC_NO", "ZENRITEC_SE", "ZENRITEC Danmark AS", "ZENRITEC Denmark AS", "ZENRITEC_NL", "ZENRITEC_PL", "ZENRITEC_DK", "ZENRITEC_FI"
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0
						RunWCF_ZENRITEC(sSearchName, sLocalSQL, sTmp)
					Case "SYVOZA", "SYVOZA_NO", "SYVOZA_SE", "SYVOZA_SF"
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0
						RunWCF_Syvoza(sSearchName, sLocalSQL, sTmp)
					Case "GARRALIX"
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0
						RunWCF_GARRALIXTorsaVex(sSearchName, sLocalSQL, sTmp)
					Case "Pelbevia"
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0
						RunWCF_Pelbevia(sSearchName, sLocalSQL, sTmp)
					Case "EvdeMex", "EVDEMEX_ORDREDATABASE"
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0
						RunWCF_Evdemex(sSearchName, sLocalSQL, sTmp)
					Case "SOLVETRO"
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0
						RunWCF_Naviga(sSearchName, sLocalSQL, sTmp)
					' An unknown company only resets the flags, so no WCF reader is produced and
					' later reads have nothing new to return.
					Case Else
						bReader_HasRows = False
						bFirstRecordRead = False
						bLastRecordRead = False
						lNumberOfRecordsRead = 0

				End Select

			Else

				' The previous reader is closed first so that the connection is free for the new
				' command.
				If Not (readerERP Is Nothing) Then
					If Not readerERP.IsClosed Then
						readerERP.Close()
					End If
				End If
				sErrorMessage = ""
				oException = Nothing
				lErrorNumber = 0

				iPos = 0
				' After a reconnect a fresh command is bound to the new connection. Otherwise the
				' existing readerCommand is reused and only its text changes.
				If ConnERP.State = ConnectionState.Closed Then
					ConnectToDB()
					readerCommand = ConnERP.CreateCommand()
					If iConnectionTimeOut <> 0 Then
						readerCommand.CommandTimeout = iConnectionTimeOut
					End If
					readerCommand.CommandType = CommandType.Text
					readerCommand.Connection = ConnERP

				End If

				bReader_HasRows = False
				bFirstRecordRead = False
				bLastRecordRead = False
				lNumberOfRecordsRead = 0

				If readerCommand Is Nothing Then
					readerCommand = ConnERP.CreateCommand()
					If iConnectionTimeOut <> 0 Then
						readerCommand.CommandTimeout = iConnectionTimeOut
					End If
					readerCommand.CommandType = CommandType.Text
					readerCommand.Connection = ConnERP
				End If
				readerCommand.CommandText = sMySQL
				' 02.05.2013
				' For some reason readerERP = readerCommand.... doesn't work for one customer.
				' Works every where else with Localization set to ERPDB, but not there.
				' Therefor we check to see if we run from V4.
				' Myabe too many oledb-objects in loose processes not terminated???
				If eTypeOfDB = DatabaseType.ERPDB And Not RunTime() Then
					' With an OLE DB Jet connection string in this mode, no query is executed and
					' HasRows stays False. readerERP still points at the reader that was closed
					' above.
					If Not sERPConnectionString.Contains("Provider=Microsoft.Jet.OLEDB.4.0") Then
						readerERP = readerCommand.ExecuteReader
						' Set hvert fall HasRows to TRUE if rows from reader
						If readerERP.HasRows Then bReader_HasRows = True
					Else
						bReader_HasRows = False
					End If
				Else
					readerERP = readerCommand.ExecuteReader
					' Set hvert fall HasRows to TRUE if rows from reader
					If readerERP.HasRows Then bReader_HasRows = True
				End If
			End If
		Catch ex As System.Exception
			' With bShowErrorMessage the error is only shown, so sErrorMessage and oException keep
			' the empty values set earlier. Otherwise the message, with the failing SQL appended,
			' is stored for the caller.
			If bShowErrorMessage Then
				MsgBox(ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL, MsgBoxStyle.Critical, LRS(70007))
			Else
				If ex.InnerException Is Nothing Then
					sErrorMessage = ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL
				Else
					If ex.InnerException.StackTrace Is Nothing Then
						sErrorMessage = ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL
					Else
						sErrorMessage = ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL & vbCrLf & "Inner Exception: " & ex.InnerException.StackTrace
					End If
				End If
				oException = ex
			End If
			Reader_Execute = False
		Finally

		End Try

	End Function
	' Added 11.11.2020;
	Public Sub TEST_BeginTrans()
		' Under WCF the TEST_ transaction methods do nothing.
		If eProviderType = ProviderType.WCF Then
			' Very temp - skip errors!
		Else
			MyTrans = ConnERP.BeginTransaction()
		End If

	End Sub
	' Added 11.11.2020
	Public Sub TEST_CommitTrans()
		If eProviderType = ProviderType.WCF Then
			' Very temp - skip errors!
		Else
			' Clearing TEST_bTransactionSet makes the next ExecuteNonQuery attach MyTrans to the
			' command again.
			MyTrans.Commit()
			TEST_bTransactionSet = False
		End If

	End Sub
	' Added 12.02.2020;
	Public Sub TEST_Rollback()
		If eProviderType = ProviderType.WCF Then
			' Very temp - skip errors!
		Else
			MyTrans.Rollback()
			TEST_bTransactionSet = False
		End If

	End Sub
	''' <summary>
	''' If ConnERP is Nothing, no statement runs but the function still returns True with
	''' iRecordsAffected at 0.
	''' </summary>
	Public Function ExecuteNonQuery() As Boolean
		Dim iNoOfRecords As Integer = 0

		Try
			sErrorMessage = ""
			oException = Nothing
			iRecordsAffected = 0
			lErrorNumber = 0

			If ConnERP IsNot Nothing Then
				If ConnERP.State = ConnectionState.Closed Then
					ConnectToDB()
				End If

				' The command is created once and then reused. Its Transaction is only set again
				' further down.
				If myCommand Is Nothing Then
					myCommand = ConnERP.CreateCommand()
					myCommand.Connection = ConnERP
					If iConnectionTimeOut <> 0 Then
						myCommand.CommandTimeout = iConnectionTimeOut
					End If
					myCommand.CommandType = CommandType.Text
					If Not TEST_bUseCommitFromOutside Then
						myCommand.Transaction = MyTrans
					End If

				End If

				myCommand.CommandText = sMySQL
				' Clear Paramaters
				myCommand.Parameters.Clear()

				' New Code to use parameter arrays, added 13.08.2009
				' Load the parameter array into the SqlCommand object
				If Not IsNothing(cmdParms) Then
					' The same parameter objects are cleared from the command after execution,
					' which lets cmdParms be added again on the next call.
					For Each objParameter As System.Data.Common.DbParameter In cmdParms
						myCommand.Parameters.Add(objParameter)
					Next objParameter
				End If

				If Not TEST_bUseCommitFromOutside Then
					' In self-managed mode every call gets its own transaction, committed on
					' success and then set to Nothing.
					MyTrans = ConnERP.BeginTransaction()
					myCommand.Transaction = MyTrans
				Else
					' With outside commit, MyTrans is attached only on the first call after a
					' commit or rollback. Later calls keep the transaction already set on the
					' reused command.
					If Not TEST_bTransactionSet Then
						myCommand.Transaction = MyTrans
						TEST_bTransactionSet = True
					End If
				End If

				iNoOfRecords = myCommand.ExecuteNonQuery()
				iRecordsAffected = iNoOfRecords
				' Clear Paramaters
				myCommand.Parameters.Clear()

				' Commit if ok!
				If Not TEST_bUseCommitFromOutside Then
					MyTrans.Commit()
					MyTrans = Nothing
				End If
			End If
			ExecuteNonQuery = True

		Catch ex As Data.Common.DbException
			' The rollback happens only when this method owns the transaction. An outside
			' transaction is left for TEST_Rollback.
			If Not TEST_bUseCommitFromOutside AndAlso MyTrans IsNot Nothing Then
				MyTrans.Rollback()
			End If
			iRecordsAffected = 0
			If bShowErrorMessage Then
				MsgBox(ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL, MsgBoxStyle.Critical, LRS(70007))
			Else
				sErrorMessage = "Databasefeil: " & ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL
				oException = ex
				' Only database exceptions supply an error code. The general handler below leaves
				' lErrorNumber at 0.
				lErrorNumber = ex.ErrorCode
			End If
			ExecuteNonQuery = False
		Catch ex As System.Exception
			If Not TEST_bUseCommitFromOutside AndAlso MyTrans IsNot Nothing Then
				MyTrans.Rollback()
			End If
			iRecordsAffected = 0
			If bShowErrorMessage Then
				MsgBox(ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL, MsgBoxStyle.Critical, LRS(70007))
			Else
				sErrorMessage = ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL
				oException = ex
			End If
			ExecuteNonQuery = False
		Finally

		End Try
	End Function

	''' <summary>
	''' A missing column returns an empty string and, when RunTime() is false, shows a debug message
	''' box. Any exception is re-raised as error 11101 with the field name, so the "False" assigned
	''' in the handler is never returned.
	''' </summary>
	Public Function Reader_GetString(sFieldName As String, Optional ByVal bTrim As Boolean = True) As String
		Dim iIndexOfColumn As Integer = -1, sReturnString As String

		sReturnString = ""
		Try
			If eProviderType = ProviderType.WCF Then
				' Check if we managed to get a field with the correct name:
				' For every new field added, I guees we should hard-code them in reader_execute???
				If ColumnWCFExist(readerWCF, sFieldName) Then
					iIndexOfColumn = readerWCF.GetOrdinal(sFieldName)
					sReturnString = GetWCFReaderItemAsString(readerWCF, sFieldName)
				Else
					If Not RunTime() Then
						MsgBox("Variabelen " & sFieldName & " finnes ikke i tabellen." & vbCrLf & "Husk at funksjonen er case-sensitiv", MsgBoxStyle.Critical, "DEBUG INFO")
					End If
				End If
			Else
				If ColumnExist(readerERP, sFieldName) Then
					iIndexOfColumn = readerERP.GetOrdinal(sFieldName)
					sReturnString = GetReaderItemAsString(readerERP, iIndexOfColumn)
				Else
					If Not RunTime() Then
						MsgBox("Variabelen " & sFieldName & " finnes ikke i tabellen." & vbCrLf & "Husk at funksjonen er case-sensitiv", MsgBoxStyle.Critical, "DEBUG INFO")
					End If
				End If
			End If
			' Trim returnstring if bTrim is true
			If bTrim = True Then
				sReturnString = sReturnString.Trim()
			End If
		Catch
			sReturnString = CStr(False)
			Err.Raise(11101, "DAL.Reader_GetString", "Error getting string!" & vbCrLf & "sFieldName: " & sFieldName)
		End Try

		Reader_GetString = sReturnString

	End Function
	Public Function Reader_GetField(iFieldNo As Integer) As String
		Dim sColumnName As String = ""

		' Get Fieldname and sett it in sColumnName
		If eProviderType = ProviderType.WCF Then
			' The WCF reader is read by column name, so the ordinal is first turned into that
			' name.
			sColumnName = readerWCF.GetName(iFieldNo)
			Reader_GetField = GetWCFReaderItemAsString(readerWCF, sColumnName)
		Else
			Reader_GetField = GetReaderItemAsString(readerERP, iFieldNo)
		End If


	End Function
	Public Function Reader_GetFieldName(iFieldNo As Integer) As String

		If eProviderType = ProviderType.WCF Then
			' New code 28.02.2022
			Reader_GetFieldName = readerWCF.GetName(iFieldNo)
		Else
			Reader_GetFieldName = readerERP.GetName(iFieldNo)
		End If

	End Function
	Public Function Reader_GetFieldType(iFieldNo As Integer) As String
		' Response as according to DBTYPE enumeration vbDataTypes in VBRUN
		' in Microsoft.VisualBasic.VariantType enumeration

		Try
			' For the database reader a result without rows yields 0, which becomes "0" because
			' the function returns a String. The WCF reader is always asked.
			If eProviderType = ProviderType.WCF OrElse readerERP.HasRows Then

				If eProviderType = ProviderType.WCF Then
					Reader_GetFieldType = GetWCFFieldType(readerWCF.GetDataTypeName(iFieldNo))
				Else
					Reader_GetFieldType = GetFieldType(readerERP.GetDataTypeName(iFieldNo))
				End If

			Else
				Reader_GetFieldType = 0
			End If
		Catch
			Err.Raise(11102, "DAL.Reader_GetFieldType", "Error retrieving fieldtype!" & vbCrLf & "iFieldNo: " & iFieldNo.ToString)
		End Try


	End Function
	Public Function Reader_ReadRecord() As Boolean
		Dim bReturnValue As Boolean = False

		Try
			If bDebug Then
				MsgBox("QWQW - I Reader_ReadRecord.")
			End If
			If eProviderType = ProviderType.WCF Then
				If Not (readerWCF Is Nothing) Then
					' The loop body runs at most once because of Exit While, so each call advances
					' one row. It returns False when the reader is Nothing or has no more rows.
					While readerWCF.Read()
						If bDebug Then
							MsgBox("QWQW - Har kjørt readerWCF.Read.")
						End If
						' Added 10.08.2020
						bFirstRecordRead = True
						bReturnValue = True
						lNumberOfRecordsRead = lNumberOfRecordsRead + 1
						Exit While
					End While
				Else
					bReturnValue = False
				End If

			Else
				If Not (readerERP Is Nothing) Then

					While readerERP.Read()
						If bDebug Then
							MsgBox("QWQW - Har kjørt readerERP.Read.")
						End If
						' Added 10.08.2020
						bFirstRecordRead = True
						bReturnValue = True
						lNumberOfRecordsRead = lNumberOfRecordsRead + 1
						Exit While
					End While
				Else
					bReturnValue = False
				End If
			End If
			Reader_ReadRecord = bReturnValue

		Catch ex As System.Exception
			If bDebug Then
				MsgBox("QWQW - Feil i Reader_ReadRecord: " & ex.Message)
			End If
			' The error text includes how many rows had already been read, which shows where in
			' the result the failure happened.
			Err.Raise(11103, "DAL.Reader_ReadRecord", "Errormessage: " & ex.Message & vbCrLf & "lNumberOfRecordsRead: " & lNumberOfRecordsRead.ToString)
		End Try

	End Function

End Class
