' Holds one free-text line with its index, qualifier, column, row and text, and moves it to and
' from the database's Freetext table. SaveData writes the index, qualifier and text as one row
' under the parent IDs the caller passes in; column and row are not stored. RetrieveData fills the
' same three fields from the current row of an open reader.
Option Compare Text
<System.Runtime.InteropServices.ProgId("Freetext_NET.Freetext")>  _
Public Class Freetext
	Private nIndex As Double 'used to retrieve Freetext- entries from database

	Private iQualifier As Short 'tgCodeQualifier
	Private iCol As Short 'tgColPos
	Private iRow As Short 'tgRowPos
	Private sText As String 'Varchar255/MEMO

	Public Property Index() As Double
		Get
			Index = nIndex
		End Get
		Set(ByVal Value As Double)
			nIndex = Value
		End Set
	End Property
	Public Property Text() As String
		Get
			Text = sText
		End Get
		Set(ByVal Value As String)
			sText = Value
		End Set
	End Property

	Public Property Qualifier() As Short
		Get
			Qualifier = iQualifier
		End Get
		Set(ByVal Value As Short)
			iQualifier = Value
		End Set
	End Property
	Public Property Col() As Short
		Get
			Col = iCol
		End Get
		Set(ByVal Value As Short)
			iCol = Value
		End Set
	End Property
	Public Property Row() As Short
		Get
			Row = iRow
		End Get
		Set(ByVal Value As Short)
			iRow = Value
		End Set
	End Property
	Public Function SaveData(ByVal bSQLServer As Boolean, ByRef myBBDBConnectionAccess As System.Data.OleDb.OleDbConnection, ByRef myBBDB_AccessCommand As System.Data.OleDb.OleDbCommand, ByRef bMatchedItemsOnly As Boolean, ByRef lBabelFile_ID As Integer, ByRef lBatch_ID As Integer, ByRef lPayment_ID As Integer, ByRef lInvoice_ID As Integer, ByRef lMyID As Integer, ByRef lCompany_ID As Integer, ByRef bUseCommitAgainstBBDB As Boolean) As Boolean
		Dim sSQL As String = ""
		Dim sError As String = ""

		On Error GoTo myERROR_Label
		sSQL = "INSERT INTO [Freetext](Company_ID, Babelfile_ID, Batch_ID, Payment_ID, "
		sSQL = sSQL & "Invoice_ID, Freetext_ID, XIndex, Qualifier, XText) "
		' Str puts a leading space before non-negative numbers, so Trim is needed, e.g. Str(42)
		' gives " 42" and the SQL gets "42".
		sSQL = sSQL & "VALUES(" & Trim(Str(lCompany_ID)) & ", " & Trim(Str(lBabelFile_ID))
		sSQL = sSQL & ", " & Trim(Str(lBatch_ID)) & ", " & Trim(Str(lPayment_ID))
		sSQL = sSQL & ", " & Trim(Str(lInvoice_ID)) & ", " & Trim(Str(lMyID))
		sSQL = sSQL & ", " & Trim(Str(nIndex)) & ", " & Trim(Str(iQualifier))
		' The text loses its CR and LF characters, goes through ReplaceIllegalCharactersInString,
		' and is then cut to 70 characters.
		sSQL = sSQL & ", '" & Left(ReplaceIllegalCharactersInString(Replace(Replace(sText, vbCr, ""), vbLf, ""), False), 70)
		sSQL = sSQL & "')"

		myBBDB_AccessCommand.CommandText = sSQL

		' Any affected-row count other than 1 raises 14000, which the active On Error handler
		' catches and re-raises as 999 with the SQL appended.
		If myBBDB_AccessCommand.ExecuteNonQuery <> 1 Then
			Err.Raise(14000, "Freetext", sError & vbCrLf & vbCrLf & "SQL: " & sSQL)
		Else
			SaveData = True
		End If
		Exit Function

myERROR_Label:
		Err.Raise(999, "Freetext", Err.Description & vbCrLf & vbCrLf & "SQL: " & sSQL)

	End Function
	Public Function RetrieveData(ByVal bSQLServer As Boolean, ByRef myBBDB_AccessFreetextReader As System.Data.OleDb.OleDbDataReader) As Boolean

		Try

			' Columns are read by position, so the query must return index, qualifier and text in
			' that order, with the first two as integers.
			nIndex = myBBDB_AccessFreetextReader.GetInt32(0)
			iQualifier = CShort(myBBDB_AccessFreetextReader.GetInt32(1))
			sText = RetrieveIllegalCharactersInString(myBBDB_AccessFreetextReader.GetString(2))

		Catch ex As Exception

			Throw New Exception(ex.Message, ex)

		Finally


		End Try

		Return True


	End Function
	Private Sub Class_Initialize_Renamed()
		' Qualifier is 1 unless a caller or RetrieveData sets it.
		iQualifier = 1

	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
End Class
