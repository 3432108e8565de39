' Maps a query's result columns to reader positions, reads field values as text, and tidies up the
' readers and commands of the DAL class. PopulateQueryArray looks for each expected BBRET_ column
' alias on the active reader and stores that column's ordinal in one column of aReturnValues,
' picked by iYIndex. GetReaderItemAsString then takes such an ordinal and returns the field as a
' string, with typed defaults for NULL. Every branch depends on eProviderType: WCF uses readerWCF,
' and every other provider uses the ADO.NET readerERP. Reader_MarkThisRow and
' Reader_UseMarkedPayment save and restore the current BBRET values as a pair.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports System.Linq
Imports valdeNia.BabelFiles
Imports System.StringComparer
Imports System.Data.Common
Imports System.ServiceModel

Partial Public Class DAL


#Region "Variables and Properties for the DAL class"

    'This variable (class, because DAL is now decided to be a class) will contain MS SQL , ODBC and OLEDB connections
    ' in the beginning, only a MS SQL DB connection and SELECT

    'Use only ONE of the commands at any time.
    ' DANGER--------- NOTE ----------
    ' When you have started  a Transaction on a command, you CANNOT use another command until the Transaction is Closed (Commited or Rollbacked)
    'Transactionobjects, for use together with SQLCommands, and instance of Transaction class

    Private eTypeOfDB As DatabaseType = DatabaseType.BBDB

    'Connectionproperties
    'Providertype, MsSQL or ODBC

    'My variable for easier use of the SQLStatement used in SQLSelect / Select

    Private bReader_HasRows As Boolean = False

    ''' <summary>
    ''' These two TEST_ flags only get their defaults here; neither is read anywhere in this file.
    ''' </summary>
    Private TEST_bUseCommitFromOutside As Boolean = False
    Private TEST_bTransactionSet As Boolean = False

    'Variables used for ErrorHandling;
    Private sErrorMessage As String = ""
    ''' <summary>
    ''' Error state shared across the class. GetReaderItemAsString checks bShowErrorMessage to
    ''' decide between showing a message box and storing the text in sErrorMessage for the caller.
    ''' </summary>
    Private lErrorNumber As Long = 0
    Private bShowErrorMessage As Boolean = False

    'Possible valuesfor eMatchingtype is
    ' FindCustomerTable - searches in Customer table
    ' But - also possible that MatchingType is BBRet_Dim1
    '       This will not be used anywhere else but in the SQL-statement;
    '       BBRET_Dim1 must be a userdefined field, type Boolean;
    Private eMatchingType As MatchingType = MatchingType.Not_Specified
    ''' <summary>
    ''' Set to zero here and not used by the methods in this file.
    ''' </summary>
    Private iFieldType As Integer = 0

    ''' <summary>
    ''' When True, PopulateQueryArray and GetReaderItemAsString show modal debug message boxes,
    ''' which halts processing until someone clicks them.
    ''' </summary>
    Private bDebug As Boolean = False
    Private bThisIsOracle As Boolean = False

    Private sNameOfSearch As String = ""

    'Companyname and CompanyCode, for use with use of a companySys-table;
    Private sCompanyName As String = ""
    Private sCompanyCode As String = ""

#End Region

    'Which fields are in the array

    'BabelReturnFields


    ' These values are "helpervariables"

    'The following variables are used when marking match and amount in a query


    Public Sub New()
        ' Resets the connection settings to empty, with no timeout and test mode off, so a new
        ' instance holds no leftover connection or SQL text.
        sERPConnectionString = ""
        ' OleDb is the default provider, so PopulateQueryArray and Reader_Close take their non-WCF
        ' branch until eProviderType is changed to WCF.
        eProviderType = ProviderType.OleDb
        sERPUID = ""
        sERPPWD = ""
        iConnectionTimeOut = 0
        bTestMode = False
        sMySQL = ""
        bReader_HasRows = False
        ' -1 means no column of aReturnValues is selected yet. A caller must set iYIndex to a
        ' valid index before PopulateQueryArray runs, or the first array write throws.
        iYIndex = -1
    End Sub

#Region "PopulateQueryArray"
    ''' <summary>
    ''' Fills column iYIndex of aReturnValues with reader ordinals for the BBRET_ aliases that
    ''' appear in the current result set. Example: for "SELECT Kunde AS BBRET_CustomerNo, Belop AS
    ''' BBRET_Amount", slot 2 gets 0 and slot 4 gets 1. A slot whose alias is missing is not touched
    ''' and keeps whatever it held before. The reader has to be open with its schema available
    ''' before this runs.
    ''' </summary>
    Private Sub PopulateQueryArray()

        Try

            If bDebug Then MsgBox("QWQW - I runtinen PopulateQuerArray")

            ' Slot 0 is a flag rather than an ordinal. It starts at "1" for each query, and other
            ' code changes it when the row is marked as matched.
            aReturnValues(0, iYIndex) = CStr(1)                             'Will be changed if the row is marked as matched for Autotrans

            ' The WCF and ERP branches test the same aliases in the same order and write to the
            ' same slots. A new return field must be added to both branches, or one provider will
            ' never fill its slot.
            If eProviderType = ProviderType.WCF Then
                ' The existence check runs before GetOrdinal because a select list that leaves out
                ' an alias should just leave its slot empty. Calling GetOrdinal on a missing name
                ' would throw and end the method.
                If WCF_ColumnExist(readerWCF, "BBRET_ClientNo") Then aReturnValues(1, iYIndex) = readerWCF.GetOrdinal("BBRET_ClientNo")
                If bDebug Then MsgBox("QWQW - Lagt inn ClientNo i arrayen.")

                If WCF_ColumnExist(readerWCF, "BBRET_CustomerNo") Then aReturnValues(2, iYIndex) = readerWCF.GetOrdinal("BBRET_CustomerNo")
                If WCF_ColumnExist(readerWCF, "BBRET_InvoiceNo") Then aReturnValues(3, iYIndex) = readerWCF.GetOrdinal("BBRET_InvoiceNo")
                If WCF_ColumnExist(readerWCF, "BBRET_Amount") Then aReturnValues(4, iYIndex) = readerWCF.GetOrdinal("BBRET_Amount")
                If WCF_ColumnExist(readerWCF, "BBRET_Currency") Then aReturnValues(5, iYIndex) = readerWCF.GetOrdinal("BBRET_Currency")
                If WCF_ColumnExist(readerWCF, "BBRET_MatchID") Then aReturnValues(6, iYIndex) = readerWCF.GetOrdinal("BBRET_MatchID")
                If WCF_ColumnExist(readerWCF, "BBRET_MyField") Then aReturnValues(7, iYIndex) = readerWCF.GetOrdinal("BBRET_MyField")
                ' Named constants and literal numbers are both used as slot indices. Each alias
                ' must keep its slot, since GetReaderItemAsString callers read values back by
                ' these same positions.
                If WCF_ColumnExist(readerWCF, "BBRET_MyField2") Then aReturnValues(constBBRET_MyField2, iYIndex) = readerWCF.GetOrdinal("BBRET_MyField2")
                If WCF_ColumnExist(readerWCF, "BBRET_MyField3") Then aReturnValues(constBBRET_MyField3, iYIndex) = readerWCF.GetOrdinal("BBRET_MyField3")
                If WCF_ColumnExist(readerWCF, "BBRET_Dim1") Then aReturnValues(constBBRET_Dim1, iYIndex) = readerWCF.GetOrdinal("BBRET_Dim1")
                If WCF_ColumnExist(readerWCF, "BBRET_Dim2") Then aReturnValues(constBBRET_Dim2, iYIndex) = readerWCF.GetOrdinal("BBRET_Dim2")
                If WCF_ColumnExist(readerWCF, "BBRET_Dim3") Then aReturnValues(31, iYIndex) = readerWCF.GetOrdinal("BBRET_Dim3")
                If WCF_ColumnExist(readerWCF, "BBRET_Dim4") Then aReturnValues(constBBRET_Dim4, iYIndex) = readerWCF.GetOrdinal("BBRET_Dim4")
                If WCF_ColumnExist(readerWCF, "BBRET_Dim5") Then aReturnValues(constBBRET_Dim5, iYIndex) = readerWCF.GetOrdinal("BBRET_Dim5")
                If WCF_ColumnExist(readerWCF, "BBRET_Dim6") Then aReturnValues(constBBRET_Dim6, iYIndex) = readerWCF.GetOrdinal("BBRET_Dim6")
                If WCF_ColumnExist(readerWCF, "BBRET_Dim7") Then aReturnValues(constBBRET_Dim7, iYIndex) = readerWCF.GetOrdinal("BBRET_Dim7")
                If WCF_ColumnExist(readerWCF, "BBRET_Dim8") Then aReturnValues(constBBRET_Dim8, iYIndex) = readerWCF.GetOrdinal("BBRET_Dim8")
                If WCF_ColumnExist(readerWCF, "BBRET_Dim9") Then aReturnValues(constBBRET_Dim9, iYIndex) = readerWCF.GetOrdinal("BBRET_Dim9")
                If WCF_ColumnExist(readerWCF, "BBRET_Dim10") Then aReturnValues(constBBRET_Dim10, iYIndex) = readerWCF.GetOrdinal("BBRET_Dim10")

                If WCF_ColumnExist(readerWCF, "BBRET_Name") Then aReturnValues(8, iYIndex) = readerWCF.GetOrdinal("BBRET_Name")
                If WCF_ColumnExist(readerWCF, "BBRET_Address") Then aReturnValues(9, iYIndex) = readerWCF.GetOrdinal("BBRET_Address")
                If WCF_ColumnExist(readerWCF, "BBRET_Adr2") Then aReturnValues(constBBRET_Address2, iYIndex) = readerWCF.GetOrdinal("BBRET_Adr2")
                If WCF_ColumnExist(readerWCF, "BBRET_ZIP") Then aReturnValues(11, iYIndex) = readerWCF.GetOrdinal("BBRET_ZIP")
                If WCF_ColumnExist(readerWCF, "BBRET_Freetext") Then aReturnValues(12, iYIndex) = readerWCF.GetOrdinal("BBRET_Freetext")
                If WCF_ColumnExist(readerWCF, "BBRET_DiscountAmount") Then aReturnValues(13, iYIndex) = readerWCF.GetOrdinal("BBRET_DiscountAmount")
                If WCF_ColumnExist(readerWCF, "BBRET_DiscountDate") Then aReturnValues(14, iYIndex) = readerWCF.GetOrdinal("BBRET_DiscountDate")
                If WCF_ColumnExist(readerWCF, "BBRET_AKontoID") Then aReturnValues(15, iYIndex) = readerWCF.GetOrdinal("BBRET_AKontoID")
                If WCF_ColumnExist(readerWCF, "BBRET_GLID") Then aReturnValues(constBBRET_GLID, iYIndex) = readerWCF.GetOrdinal("BBRET_GLID")
                If WCF_ColumnExist(readerWCF, "BBRET_VATCode") Then aReturnValues(constBBRET_VATCode, iYIndex) = readerWCF.GetOrdinal("BBRET_VATCode")
                If WCF_ColumnExist(readerWCF, "BBRET_String1") Then aReturnValues(21, iYIndex) = readerWCF.GetOrdinal("BBRET_String1")
                If WCF_ColumnExist(readerWCF, "BBRET_String2") Then aReturnValues(22, iYIndex) = readerWCF.GetOrdinal("BBRET_String2")
                If WCF_ColumnExist(readerWCF, "BBRET_String3") Then aReturnValues(constBBRET_String3, iYIndex) = readerWCF.GetOrdinal("BBRET_String3")

                If WCF_ColumnExist(readerWCF, "BBRET_Double1") Then aReturnValues(constBBRET_Double1, iYIndex) = readerWCF.GetOrdinal("BBRET_Double1")
                If WCF_ColumnExist(readerWCF, "BBRET_Double2") Then aReturnValues(constBBRET_Double2, iYIndex) = readerWCF.GetOrdinal("BBRET_Double2")
                If WCF_ColumnExist(readerWCF, "BBRET_Date1") Then aReturnValues(constBBRET_Date1, iYIndex) = readerWCF.GetOrdinal("BBRET_Date1")
            Else
                ' Same mapping as above, using the DbDataReader check. This branch works for SQL
                ' Server, ODBC and OleDb readers alike, because all of them derive from
                ' DbDataReader.
                If ColumnExist(readerERP, "BBRET_ClientNo") Then aReturnValues(1, iYIndex) = readerERP.GetOrdinal("BBRET_ClientNo")
                If bDebug Then MsgBox("QWQW - Lagt inn ClientNo i arrayen.")

                If ColumnExist(readerERP, "BBRET_CustomerNo") Then aReturnValues(2, iYIndex) = readerERP.GetOrdinal("BBRET_CustomerNo")
                If ColumnExist(readerERP, "BBRET_InvoiceNo") Then aReturnValues(3, iYIndex) = readerERP.GetOrdinal("BBRET_InvoiceNo")
                If ColumnExist(readerERP, "BBRET_Amount") Then aReturnValues(4, iYIndex) = readerERP.GetOrdinal("BBRET_Amount")
                If ColumnExist(readerERP, "BBRET_Currency") Then aReturnValues(5, iYIndex) = readerERP.GetOrdinal("BBRET_Currency")
                If ColumnExist(readerERP, "BBRET_MatchID") Then aReturnValues(6, iYIndex) = readerERP.GetOrdinal("BBRET_MatchID")
                If ColumnExist(readerERP, "BBRET_MyField") Then aReturnValues(7, iYIndex) = readerERP.GetOrdinal("BBRET_MyField")
                If ColumnExist(readerERP, "BBRET_MyField2") Then aReturnValues(constBBRET_MyField2, iYIndex) = readerERP.GetOrdinal("BBRET_MyField2")
                If ColumnExist(readerERP, "BBRET_MyField3") Then aReturnValues(constBBRET_MyField3, iYIndex) = readerERP.GetOrdinal("BBRET_MyField3")
                If ColumnExist(readerERP, "BBRET_Dim1") Then aReturnValues(constBBRET_Dim1, iYIndex) = readerERP.GetOrdinal("BBRET_Dim1")
                If ColumnExist(readerERP, "BBRET_Dim2") Then aReturnValues(constBBRET_Dim2, iYIndex) = readerERP.GetOrdinal("BBRET_Dim2")
                If ColumnExist(readerERP, "BBRET_Dim3") Then aReturnValues(31, iYIndex) = readerERP.GetOrdinal("BBRET_Dim3")
                If ColumnExist(readerERP, "BBRET_Dim4") Then aReturnValues(constBBRET_Dim4, iYIndex) = readerERP.GetOrdinal("BBRET_Dim4")
                If ColumnExist(readerERP, "BBRET_Dim5") Then aReturnValues(constBBRET_Dim5, iYIndex) = readerERP.GetOrdinal("BBRET_Dim5")
                If ColumnExist(readerERP, "BBRET_Dim6") Then aReturnValues(constBBRET_Dim6, iYIndex) = readerERP.GetOrdinal("BBRET_Dim6")
                If ColumnExist(readerERP, "BBRET_Dim7") Then aReturnValues(constBBRET_Dim7, iYIndex) = readerERP.GetOrdinal("BBRET_Dim7")
                If ColumnExist(readerERP, "BBRET_Dim8") Then aReturnValues(constBBRET_Dim8, iYIndex) = readerERP.GetOrdinal("BBRET_Dim8")
                If ColumnExist(readerERP, "BBRET_Dim9") Then aReturnValues(constBBRET_Dim9, iYIndex) = readerERP.GetOrdinal("BBRET_Dim9")
                If ColumnExist(readerERP, "BBRET_Dim10") Then aReturnValues(constBBRET_Dim10, iYIndex) = readerERP.GetOrdinal("BBRET_Dim10")

                If ColumnExist(readerERP, "BBRET_Name") Then aReturnValues(8, iYIndex) = readerERP.GetOrdinal("BBRET_Name")
                If ColumnExist(readerERP, "BBRET_Address") Then aReturnValues(9, iYIndex) = readerERP.GetOrdinal("BBRET_Address")
                If ColumnExist(readerERP, "BBRET_Adr2") Then aReturnValues(constBBRET_Address2, iYIndex) = readerERP.GetOrdinal("BBRET_Adr2")
                If ColumnExist(readerERP, "BBRET_ZIP") Then aReturnValues(11, iYIndex) = readerERP.GetOrdinal("BBRET_ZIP")
                If ColumnExist(readerERP, "BBRET_Freetext") Then aReturnValues(12, iYIndex) = readerERP.GetOrdinal("BBRET_Freetext")
                If ColumnExist(readerERP, "BBRET_DiscountAmount") Then aReturnValues(13, iYIndex) = readerERP.GetOrdinal("BBRET_DiscountAmount")
                If ColumnExist(readerERP, "BBRET_DiscountDate") Then aReturnValues(14, iYIndex) = readerERP.GetOrdinal("BBRET_DiscountDate")
                If ColumnExist(readerERP, "BBRET_AKontoID") Then aReturnValues(15, iYIndex) = readerERP.GetOrdinal("BBRET_AKontoID")
                If ColumnExist(readerERP, "BBRET_GLID") Then aReturnValues(constBBRET_GLID, iYIndex) = readerERP.GetOrdinal("BBRET_GLID")
                If ColumnExist(readerERP, "BBRET_VATCode") Then aReturnValues(constBBRET_VATCode, iYIndex) = readerERP.GetOrdinal("BBRET_VATCode")
                If ColumnExist(readerERP, "BBRET_String1") Then aReturnValues(21, iYIndex) = readerERP.GetOrdinal("BBRET_String1")
                If ColumnExist(readerERP, "BBRET_String2") Then aReturnValues(22, iYIndex) = readerERP.GetOrdinal("BBRET_String2")
                If ColumnExist(readerERP, "BBRET_String3") Then aReturnValues(constBBRET_String3, iYIndex) = readerERP.GetOrdinal("BBRET_String3")

                If ColumnExist(readerERP, "BBRET_Double1") Then aReturnValues(constBBRET_Double1, iYIndex) = readerERP.GetOrdinal("BBRET_Double1")
                If ColumnExist(readerERP, "BBRET_Double2") Then aReturnValues(constBBRET_Double2, iYIndex) = readerERP.GetOrdinal("BBRET_Double2")
                If ColumnExist(readerERP, "BBRET_Date1") Then aReturnValues(constBBRET_Date1, iYIndex) = readerERP.GetOrdinal("BBRET_Date1")
            End If

        Catch ex As Exception
            ' Any failure, such as an index outside the array, is raised again as a VB error under
            ' this method's name. The message also carries the last sTemp_InvoiceNo and
            ' nTemp_Amount to help locate the data.
            Err.Raise(11105, "DAL.PopulateQueryArray", "Message: " & ex.Message & vbCrLf & "sTemp_InvoiceNo: " & sTemp_InvoiceNo & " nTemp_Amount: " & nTemp_Amount.ToString)
        End Try

    End Sub
#End Region
    ''' <summary>
    ''' Scans every column name in order and compares without regard to case under the current
    ''' culture. It stops at the first match, so duplicate aliases count once.
    ''' </summary>
    Private Function ColumnExist(ByVal reader As DbDataReader, ByVal columnName As String) As Boolean
        Dim i As Integer

        Try
            ' A reader with no columns skips the loop and returns False.
            For i = 0 To reader.FieldCount - 1 Step 1
                If reader.GetName(i).Equals(columnName, StringComparison.CurrentCultureIgnoreCase) Then
                    ColumnExist = True
                    Exit Function
                End If
            Next i
            ColumnExist = False
        Catch ex As Exception
            ' Returns False on any exception, such as a reader that is already closed, so callers
            ' treat an unreadable schema as if the column were absent.
            ColumnExist = False
        End Try
    End Function
    ''' <summary>
    ''' Does the same linear, case-insensitive scan as ColumnExist, but on the WCF reader type,
    ''' which is not a DbDataReader.
    ''' </summary>
    Private Function WCF_ColumnExist(ByVal readerWCF As ReaderWCF, ByVal columnName As String) As Boolean
        Dim i As Integer

        Try
            For i = 0 To readerWCF.FieldCount - 1 Step 1
                If readerWCF.GetName(i).Equals(columnName, StringComparison.CurrentCultureIgnoreCase) Then
                    WCF_ColumnExist = True
                    Exit Function
                End If
            Next i
            WCF_ColumnExist = False
        Catch ex As Exception
            WCF_ColumnExist = False
        End Try
    End Function

#Region "Errorhandling"

#Region "Help-routines in the final class"
    ''' <summary>
    ''' Ends the current read and resets the row counter so the next query starts from zero.
    ''' </summary>
    Public Sub Reader_Close()

        ' The WCF reader is only released here, with no close call. The ADO.NET path closes the
        ' reader first and then disposes the command it came from.
        If eProviderType = ProviderType.WCF Then
            readerWCF = Nothing
        Else
            ' The IsClosed check lets this run safely after a reader has already been closed
            ' elsewhere, and setting the field to Nothing makes the next IsNot Nothing test skip
            ' it.
            If readerERP IsNot Nothing Then
                If Not readerERP.IsClosed Then
                    readerERP.Close()
                End If
                readerERP = Nothing
            End If
            ' The command is disposed only after its reader has been closed above, because that
            ' command owns the reader.
            If readerCommand IsNot Nothing Then
                readerCommand.Dispose()
                readerCommand = Nothing
            End If
        End If
        ' The counter is reset on both provider paths, even if no reader was open.
        iRecordCounter = 0
    End Sub

    ''' <summary>
    ''' Disposes the shared command and transaction. The fields still point at the disposed objects
    ''' afterwards, so they have to be assigned new instances before they are used again.
    ''' </summary>
    Public Sub Command_Close()
        'Get rid of my sqlCommand and sqlTransaction
        If Not myCommand Is Nothing Then
            myCommand.Dispose()
        End If
        ' Disposing a transaction that has not been committed rolls it back. Call this only after
        ' Commit if the work should be kept.
        If Not MyTrans Is Nothing Then
            MyTrans.Dispose()
        End If
    End Sub
#End Region

#Region "Special - Mark this row. Used when doing matching for automatic transactions"
    ''' <summary>
    ''' Copies every current BBRET value into its matching Marked variable, so a candidate row found
    ''' while matching for automatic transactions survives later reads. Strings and dates are
    ''' immutable or value types, so the copy does not change when the current values are
    ''' overwritten.
    ''' </summary>
    Public Sub Reader_MarkThisRow()

        'Store values in marked variables
        sMarked_CustomerNo = sBBRET_CustomerNo
        sMarked_ClientNo = sBBRET_ClientNo
        sMarked_InvoiceNo = sBBRET_InvoiceNo
        nMarked_Amount = nBBRET_Amount
        sMarked_Currency = sBBRET_Currency
        sMarked_MatchID = sBBRET_MatchID
        sMarked_MyField = sBBRET_MyField
        sMarked_MyField2 = sBBRET_MyField2
        sMarked_MyField3 = sBBRET_MyField3
        sMarked_Dim1 = sBBRET_Dim1
        sMarked_Dim2 = sBBRET_Dim2
        sMarked_Dim3 = sBBRET_Dim3
        sMarked_Dim4 = sBBRET_Dim4
        sMarked_Dim5 = sBBRET_Dim5
        sMarked_Dim6 = sBBRET_Dim6
        sMarked_Dim7 = sBBRET_Dim7
        sMarked_Dim8 = sBBRET_Dim8
        sMarked_Dim9 = sBBRET_Dim9
        sMarked_Dim10 = sBBRET_Dim10

        sMarked_Name = sBBRET_Name
        sMarked_Address = sBBRET_Address
        sMarked_Address2 = sBBRET_Address2
        sMarked_ZIP = sBBRET_ZIP
        sMarked_Freetext = sBBRET_Freetext
        nMarked_DiscountAmount = nBBRET_DiscountAmount
        sMarked_DiscountDate = sBBRET_DiscountDate
        sMarked_AKontoID = sBBRET_AKontoID
        sMarked_GLID = sBBRET_GLID
        sMarked_VATCode = sBBRET_VATCode
        sMarked_String1 = sBBRET_String1
        sMarked_String2 = sBBRET_String2
        sMarked_String3 = sBBRET_String3
        nMarked_Double1 = nBBRET_Double1
        nMarked_Double2 = nBBRET_Double2
        dMarked_Date1 = dBBRET_Date1

    End Sub
    ''' <summary>
    ''' The reverse of Reader_MarkThisRow, which puts the snapshot back into the current BBRET
    ''' values. If nothing was marked first, the current values receive whatever the Marked
    ''' variables held before. Any field added to one of these two methods has to be added to the
    ''' other as well.
    ''' </summary>
    Public Sub Reader_UseMarkedPayment()

        'Store marked variables in current data
        sBBRET_CustomerNo = sMarked_CustomerNo
        sBBRET_ClientNo = sMarked_ClientNo
        sBBRET_InvoiceNo = sMarked_InvoiceNo
        nBBRET_Amount = nMarked_Amount
        sBBRET_Currency = sMarked_Currency
        sBBRET_MatchID = sMarked_MatchID
        sBBRET_MyField = sMarked_MyField
        sBBRET_MyField2 = sMarked_MyField2
        sBBRET_MyField3 = sMarked_MyField3
        sBBRET_Dim1 = sMarked_Dim1
        sBBRET_Dim2 = sMarked_Dim2
        sBBRET_Dim3 = sMarked_Dim3
        sBBRET_Dim4 = sMarked_Dim4
        sBBRET_Dim5 = sMarked_Dim5
        sBBRET_Dim6 = sMarked_Dim6
        sBBRET_Dim7 = sMarked_Dim7
        sBBRET_Dim8 = sMarked_Dim8
        sBBRET_Dim9 = sMarked_Dim9
        sBBRET_Dim10 = sMarked_Dim10

        sBBRET_Name = sMarked_Name
        sBBRET_Address = sMarked_Address
        sBBRET_Address2 = sMarked_Address2
        sBBRET_ZIP = sMarked_ZIP
        sBBRET_Freetext = sMarked_Freetext
        nBBRET_DiscountAmount = nMarked_DiscountAmount
        sBBRET_DiscountDate = sMarked_DiscountDate
        sBBRET_AKontoID = sMarked_AKontoID
        sBBRET_GLID = sMarked_GLID
        sBBRET_VATCode = sMarked_VATCode
        sBBRET_String1 = sMarked_String1
        sBBRET_String2 = sMarked_String2
        sBBRET_String3 = sMarked_String3
        nBBRET_Double1 = nMarked_Double1
        nBBRET_Double2 = nMarked_Double2
        dBBRET_Date1 = dMarked_Date1

    End Sub
#End Region



#End Region

#Region "Get value as String from thereader"

    ''' <summary>
    ''' Returns field iFieldNo of any DbDataReader as a string. GetFieldType first turns the
    ''' provider's type name into one of the numeric codes handled below. Those codes then choose
    ''' the typed getter, or the default text when the field is NULL.
    ''' </summary>
    Public Function GetReaderItemAsString(ByVal Reader As DbDataReader, ByVal iFieldNo As Integer) As String
        Dim sReturnString As String
        Dim sSQLDBTypeName As String
        Dim iSqlDbTypeNumber As Integer = 0

        Try
            If bDebug Then MsgBox("QWQW - I funksjonen GetReaderItemAsString")

            ' A negative number means the column was not found when the mapping was built, so an
            ' empty string comes back without touching the reader.
            If iFieldNo > -1 Then
                sSQLDBTypeName = Reader.GetDataTypeName(iFieldNo)
                iSqlDbTypeNumber = GetFieldType(sSQLDBTypeName)

                ' NULL fields are checked before any typed getter runs, because those getters
                ' throw on NULL. Numeric types give "0" and Boolean gives "False", so callers can
                ' parse the result without a NULL check. Example: a NULL decimal amount returns
                ' "0", while a NULL text or date field returns "".
                If Reader.IsDBNull(iFieldNo) Then
                    Select Case iSqlDbTypeNumber

                        Case 11, 12, 13, 14, 15, 22 'Integer, Double, Int16, Decimal, Int64, Byte
                            sReturnString = "0"

                        Case 21 'Boolean
                            sReturnString = "False"
                        Case Else
                            sReturnString = ""
                    End Select
                Else
                    ' Each code calls the getter that fits the column's type. Any code not listed
                    ' here raises an exception, which the Catch below handles.
                    Select Case iSqlDbTypeNumber

                        Case 1  'String
                            sReturnString = Reader.GetString(iFieldNo)
                        Case 22 '  'Byte
                            sReturnString = Reader.GetByte(iFieldNo).ToString
                        Case 13 '  'Int16
                            sReturnString = Reader.GetInt16(iFieldNo).ToString
                        Case 11  'Integer
                            sReturnString = Reader.GetInt32(iFieldNo).ToString
                        Case 15  'Int64
                            sReturnString = Reader.GetInt64(iFieldNo).ToString
                        Case 12  'Double
                            ' ToString formats with the current culture, so under a culture with a
                            ' decimal comma 1234.5 becomes "1234,5". Code parsing the result has
                            ' to use the same culture.
                            sReturnString = Reader.GetDouble(iFieldNo).ToString
                        Case 14  'Decimal
                            sReturnString = Reader.GetDecimal(iFieldNo).ToString
                        Case 21 'Boolean
                            If Reader.GetBoolean(iFieldNo) = True Then
                                sReturnString = "True"
                            Else
                                sReturnString = "False"
                            End If
                        Case 31 'DateTime
                            ' Date text follows the current culture's short date and long time
                            ' patterns.
                            sReturnString = Reader.GetDateTime(iFieldNo).ToString

                        ' For columns reported as Variant, GetValue returns the boxed value, and
                        ' its own ToString decides the text.
                        Case 41  'Object, mapped from Variant
                            sReturnString = Reader.GetValue(iFieldNo).ToString

                        Case Else
                            'Unexpected SqlDbType
                            ' Must fix Pelnovik
                            ' Only allow 9 types:
                            '       String, Byte, Int16, Int32, Int64, Double, Decimal, Boolean and DateTime
                            Throw New Exception(LRS(70008, iSqlDbTypeNumber.ToString) & vbCrLf & vbCrLf & LRS(10016))
                    End Select
                End If
            Else
                'Return empty string, field is not in the array
                sReturnString = ""
                ' This early return skips the type lookup entirely.
                Return sReturnString
            End If
        Catch ex As Exception
            ' When bShowErrorMessage is True, the error goes to the user in a critical message box
            ' and nothing is written to sErrorMessage.
            If bShowErrorMessage = True Then
                MsgBox(ex.Message, MsgBoxStyle.Critical, LRS(70007))
                ' Shown, the field stays empty and the read goes on: the SQL screens show the rest.
            Else
                ' Otherwise the localized error text, the exception message and the current SQL
                ' (sMySQL) are kept in sErrorMessage for the caller to read, and the field comes
                ' back as an empty string.
                sErrorMessage = LRS(70007) & ex.Message & vbCrLf & vbCrLf & "SQL:" & sMySQL
                sReturnString = ""
                Return sReturnString
            End If
        End Try

        ' This is the normal exit after a non-NULL or NULL value has been converted above.
        Return sReturnString

    End Function
#End Region

End Class
