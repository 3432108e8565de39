' Pulls zip code, city and country code out of a payment's free-text address lines, and rewrites
' payment country codes between two-letter and three-letter forms using a Countrycodes.xml mapping
' file. It also reads configuration tables from the BBDB database (formats, swap files, manual
' menu items with their posting lines, omitted accounts, and two Match_Manual flags) into string
' arrays or Booleans for the caller. Every database reader opens its own valdeNia.DAL, closes it
' in both the Catch and the Finally block, and rethrows errors prefixed with the function name.
' RetrieveManualMenuItemLine expects a name in the "QOrder - Name" form that
' RetrieveManualMenuItem builds, and reads its item number from the first two characters. The
' array readers grow the record index in the last dimension, because ReDim Preserve can only
' resize that one.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Xml
Imports System.Text.RegularExpressions
Partial Module bb_utils

    ''' <summary>
    ''' Function used to test if we have a valid zip and city in the address array
    ''' The info is then only in the Zip and City fields
    ''' </summary>
    ''' <param name="oPayment">Payment object</param>
    ''' <param name="bCheckForCountryCode">Checks if last word in address is a country code</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function RetrieveZipAndCityFromTheAddress(ByRef oPayment As valdeNia.Payment, Optional ByRef bCheckForCountryCode As Boolean = True) As Boolean

        ' new 22.06.2006
        On Error GoTo RetrieveZipAndCityFromTheAddress_Err

        ' Returns True when E_Zip was already filled or a zip was found at the start of one
        ' address line. Any runtime error jumps to the handler at the end and returns False, and
        ' changes already made to oPayment are kept.
        Dim bZipFoundInAdress As Boolean = False
        Dim i As Short
        Dim iZipPos As Short
        Dim sAdress As String
        Dim bFoundZipInAdress As Boolean
        Dim sCountryCode As String

        ' 25.07.2007 - Some countries were converted to Norway before retrieval
        ' If last word in address3 = NO, put NO in Countrycode and change address3 to ""
        If bCheckForCountryCode Then
            ' Takes the last two characters of the trimmed E_Adr3, or fewer when the line is
            ' shorter. The string comparisons below are case sensitive, so only an uppercase NO
            ' qualifies.
            sCountryCode = Right(Trim(oPayment.E_Adr3), 2)
            If sCountryCode = "NO" Then
                ' Only when there is no digit in Mid(adr1,4,1)
                If Not vbIsNumeric(Mid(oPayment.E_Adr1, 4, 1), "0123456789") Then
                    ' E_Adr3 is cleared so the code is not read later as part of an address.
                    ' Because the line is now empty, the regex test below cannot match on this
                    ' path.
                    oPayment.E_CountryCode = sCountryCode
                    oPayment.E_Adr3 = ""
                End If
            End If
            ' When the two characters at the end of E_Adr3 differ from the stored code, they
            ' replace it only for SE, CH and DE. They are taken only when they form the last word
            ' of E_Adr3 on their own, and E_Adr3 is not cleared on this path.
            If sCountryCode <> oPayment.E_CountryCode And Regex.IsMatch(Trim(oPayment.E_Adr3), "(^|\s)[A-Z]{2}$") Then
                ' Changed 16.02.2010
                If oPayment.E_CountryCode = "SE" Or oPayment.E_CountryCode = "CH" Or oPayment.E_CountryCode = "DE" Then
                    ' Example: the stored code is DE and E_Adr3 is "1234 BERN CH". The last word
                    ' CH differs from DE and matches the pattern, so E_CountryCode becomes CH. A
                    ' stored code of NO or FR would be left as it is.
                    oPayment.E_CountryCode = sCountryCode
                End If
            End If
        End If

        ' Look for zip and city:
        ' -----------------------
        bFoundZipInAdress = False
        ' A zip that is already filled ends the search at once and the address lines are left
        ' untouched, even when E_City is empty.
        If EmptyString(oPayment.E_Zip) Then

            ' E_Adr3 is often used for these fields
            For iZipPos = 1 To 3
                ' changed 15.02.06
                If iZipPos = 1 Then
                    ' Lines are tried from E_Adr3 up to E_Adr1, and the first line that starts
                    ' with a zip wins.
                    sAdress = Trim(oPayment.E_Adr3)
                ElseIf iZipPos = 2 Then
                    sAdress = Trim(oPayment.E_Adr2)
                Else
                    sAdress = Trim(oPayment.E_Adr1)
                End If

                ' Each test checks a fixed character position with vbIsNumeric against an allowed
                ' character set. Digits, space and dash are allowed for the zip body, so a space
                ' after a four-digit zip can push i to 5 before trimming.
                If Not EmptyString(sAdress) Then
                    ' Zip first in the address, dash allowed inside the zipcode
                    If vbIsNumeric(Left$(sAdress, 4), "0123456789 -") Then
                        ' Check if the 5th char is also part of the zipcode
                        If vbIsNumeric(Mid$(sAdress, 5, 1), "0123456789 -") Then
                            If vbIsNumeric(Mid$(sAdress, 6, 1), "0123456789 -") Then
                                i = 6
                            Else
                                i = 5
                            End If
                        Else
                            i = 4
                        End If
                        ' Example: for "0150 OSLO", positions 1-4 are "0150", position 5 is a
                        ' space (allowed) and position 6 is "O" (not allowed), so i = 5. The zip
                        ' becomes Trim("0150 ") = "0150" and the city becomes Trim(Mid(6)) =
                        ' "OSLO".
                        oPayment.E_Zip = Trim$(Left$(sAdress, i))
                        If EmptyString(oPayment.E_City) Then
                            ' An existing city is never overwritten. In that case the text after
                            ' the zip is lost when the line is cleared below.
                            oPayment.E_City = Trim$(Mid$(sAdress, i + 1))
                        End If
                        bFoundZipInAdress = True
                    ElseIf vbIsNumeric(Mid$(sAdress, 4, 4), "0123456789 -") And Not vbIsNumeric(Mid$(sAdress, 3, 1), "0123456789") Then
                        ' Zip with a prefix of three characters, like S-123 45
                        If vbIsNumeric(Mid$(sAdress, 9, 1), "0123456789 -") Then
                            If vbIsNumeric(Mid$(sAdress, 10, 1), "0123456789 -") Then
                                i = 6
                            Else
                                i = 5
                            End If
                        Else
                            i = 4
                        End If
                        ' Example: for "SE-123 45 STOCKHOLM", position 3 is "-" (not a digit) and
                        ' positions 4-7 are "123 ". Position 9 is "5" and position 10 is a space,
                        ' so i = 6. The zip becomes Trim(Mid(4, 6)) = "123 45" and the city
                        ' becomes Trim(Mid(10)) = "STOCKHOLM".
                        oPayment.E_Zip = Trim$(Mid$(sAdress, 4, i))
                        If EmptyString(oPayment.E_City) Then
                            ' The city starts right after the three prefix characters plus the i
                            ' characters taken for the zip.
                            oPayment.E_City = Trim$(Mid$(sAdress, 3 + i + 1))
                        End If
                        bFoundZipInAdress = True
                    End If
                End If

                ' The address line that held the zip is blanked so zip and city live only in their
                ' own fields, and the loop stops so later lines are not examined.
                If bFoundZipInAdress Then
                    ' changed 13.06.06
                    If iZipPos = 1 Then
                        oPayment.E_Adr3 = ""
                    ElseIf iZipPos = 2 Then
                        oPayment.E_Adr2 = ""
                    Else
                        oPayment.E_Adr1 = ""
                    End If
                    Exit For
                End If

            Next iZipPos
            bZipFoundInAdress = bFoundZipInAdress

        Else
            bZipFoundInAdress = True
        End If

        ' The result is False only when E_Zip was empty and none of the three lines started with a
        ' zip.
        RetrieveZipAndCityFromTheAddress = bZipFoundInAdress

        ' new 22.06.2006
        On Error GoTo 0
        Exit Function

RetrieveZipAndCityFromTheAddress_Err:
        ' The error path returns False without resetting anything, so a partly updated payment can
        ' come back with False.
        RetrieveZipAndCityFromTheAddress = False


    End Function
    ''' <summary>
    ''' Builds a list of formats for a grid from the Format table ordered by Name. Each kept row
    ''' becomes one column of a 27 by n string array, where the first index is the field and the
    ''' second is the format. Nothing is returned when no row passes the filters.
    ''' </summary>
    Public Function ArrayFormat(ByRef bFromAccountingSystem As Boolean, ByRef sPaymentType As String, ByRef bIncludeSpecialFormats As Boolean, ByRef DnBNORTBI As Boolean) As String(,)
        ' Retrieves all formats names as an array to be used in grid
        ' Return the values from table Format as a 2-dimensional array
        '
        Dim sMySQL As String = ""
        Dim dt As valdeNia.DAL = Nothing
        Dim sFormatName As String = ""
        Dim iCounter As Integer = -1
        Dim FormatArray(,) As String = Nothing

        Try
            dt = New valdeNia.DAL
            dt.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not dt.ConnectToDB() Then
                Throw New System.Exception(dt.ErrorMessage)
            End If

            sMySQL = "Select * from Format order by Name"
            dt.SQL = sMySQL

            If dt.Reader_Execute() Then

                Do While dt.Reader_ReadRecord
                    ' A format passes the first filter when its FromAccountingSystem value equals
                    ' the argument, or its name contains OCR or CREMUL. When bFromAccountingSystem
                    ' is True, names containing BETFOR00/99, Telepay UNIX or SRI Access Retur also
                    ' pass, as does EnumID 999.
                    sFormatName = dt.Reader_GetString("Name")
                    ' changed 15.02.06
                    If bFromAccountingSystem = CBool(dt.Reader_GetString("FromAccountingSystem")) Or InStr(sFormatName, "OCR") > 0 Or InStr(sFormatName, "CREMUL") > 0 _
                        Or (bFromAccountingSystem And (InStr(sFormatName, "BETFOR00/99") > 0 Or InStr(sFormatName, "Telepay UNIX") > 0 Or InStr(sFormatName, "SRI Access Retur") > 0)) _
                        Or (bFromAccountingSystem And CInt(dt.Reader_GetString("EnumID")) = 999) Then
                        ' An empty sPaymentType keeps both directions. "out" keeps only rows whose
                        ' PaymentOut is true and "in" keeps only rows whose PaymentOut is false.
                        ' Any other text drops every row.
                        If sPaymentType = "" Or (sPaymentType = "out" And CBool(dt.Reader_GetString("PaymentOut"))) Or (sPaymentType = "in" And Not CBool(dt.Reader_GetString("PaymentOut"))) Then

                            ' Special Formats matter too
                            If bIncludeSpecialFormats Or CInt(dt.Reader_GetString("EnumID")) < 1000 Then
                                ' EnumID values of 1000 and above count as special formats and are
                                ' kept only when bIncludeSpecialFormats is set. When DnBNORTBI is
                                ' set, only rows flagged DnBNORTBI are kept.
                                If Not DnBNORTBI Or (DnBNORTBI And CBool(dt.Reader_GetString("DnBNORTBI"))) Then

                                    iCounter = iCounter + 1
                                    ' ReDim Preserve can only grow the last dimension, which is
                                    ' why the format index is the second subscript. Index 26 is
                                    ' allocated but never filled.
                                    ReDim Preserve FormatArray(26, iCounter)

                                    If CInt(dt.Reader_GetString("EnumID")) = 999 Then
                                        ' Rows with EnumID 999 show a localized text from LRS in
                                        ' upper case instead of their stored name.
                                        FormatArray(0, iCounter) = UCase(LRS(60122))
                                    Else
                                        FormatArray(0, iCounter) = dt.Reader_GetString("Name")
                                    End If
                                    FormatArray(1, iCounter) = dt.Reader_GetString("Format_ID")
                                    FormatArray(2, iCounter) = dt.Reader_GetString("InfoNewClient")
                                    FormatArray(3, iCounter) = dt.Reader_GetString("KeepBatch")
                                    FormatArray(4, iCounter) = dt.Reader_GetString("CtrlNegative")
                                    FormatArray(5, iCounter) = dt.Reader_GetString("CtrlZip")
                                    FormatArray(6, iCounter) = dt.Reader_GetString("CtrlAccount")
                                    FormatArray(7, iCounter) = dt.Reader_GetString("Country")
                                    FormatArray(8, iCounter) = dt.Reader_GetString("TextFileImp1")
                                    FormatArray(9, iCounter) = dt.Reader_GetString("TextFileImp2")
                                    FormatArray(10, iCounter) = dt.Reader_GetString("TextFileImp3")
                                    FormatArray(11, iCounter) = dt.Reader_GetString("EnumID")
                                    FormatArray(12, iCounter) = dt.Reader_GetString("FromAccountingSystem")
                                    FormatArray(13, iCounter) = dt.Reader_GetString("PaymentOut")
                                    ' Index 14 repeats the EnumID stored at index 11, so callers
                                    ' may read it from either slot.
                                    FormatArray(14, iCounter) = dt.Reader_GetString("EnumID")
                                    FormatArray(15, iCounter) = dt.Reader_GetString("LabelFileImp1")
                                    FormatArray(16, iCounter) = dt.Reader_GetString("LabelFileImp2")
                                    FormatArray(17, iCounter) = dt.Reader_GetString("LabelFileImp3")
                                    FormatArray(18, iCounter) = dt.Reader_GetString("TextFileExp1")
                                    FormatArray(19, iCounter) = dt.Reader_GetString("TextFileExp2")
                                    FormatArray(20, iCounter) = dt.Reader_GetString("TextFileExp3")
                                    FormatArray(21, iCounter) = dt.Reader_GetString("LabelFileExp1")
                                    FormatArray(22, iCounter) = dt.Reader_GetString("LabelFileExp2")
                                    FormatArray(23, iCounter) = dt.Reader_GetString("LabelFileExp3")
                                    FormatArray(24, iCounter) = dt.Reader_GetString("Version")
                                    FormatArray(25, iCounter) = dt.Reader_GetString("Type")

                                End If
                            End If
                        End If
                    End If
                Loop
            Else
                ' A failed reader execution is reported with the localized message from LRSCommon
                ' followed by the DAL's own error text.
                Throw New System.Exception(LRSCommon(45002) & dt.ErrorMessage)
            End If

        Catch ex As Exception
            ' The connection is closed here and the variable set to Nothing, so the Finally block
            ' does not close it a second time.
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If
            Throw New System.Exception("Function: ArrayFormat" & vbCrLf & ex.Message)

        Finally
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If

        End Try

        Return FormatArray

    End Function
    ''' <summary>
    ''' Reads the swap file definitions for one company, joined with Format to get each format's
    ''' EnumID, into a 10 by n array with the field as the first index. The ByRef flags tell the
    ''' caller whether any row came back and whether any row has SwapAuto off.
    ''' </summary>
    Public Function RestoreSwapFiles(ByRef sCompanyID As String, ByRef bEmptyArray As Boolean, ByRef bManualSwapsExists As Boolean) As String(,)
        '
        ' Retrieve all swapfiles from M/S-Access and return the values from table SwapFiles as a 2-dimensional array
        ' We are using the SwapFiles-table here also for bPayments
        Dim sMySQL As String = ""
        Dim dt As valdeNia.DAL = Nothing
        Dim aSwapFiles(,) As String = Nothing
        Dim i As Integer = -1

        Try

            ' Set default value
            bManualSwapsExists = False
            ' Flags are reset first so a caller never sees values left from an earlier call.
            bEmptyArray = True

            dt = New valdeNia.DAL
            dt.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not dt.ConnectToDB() Then
                Throw New System.Exception(dt.ErrorMessage)
            End If

            ' 07.05.2013
            ' added RemoveAtExport
            sMySQL = "SELECT S.Name, S.Filename, S.FormatID, S.AllowDiff, S.SwapAuto, S.DiffAccount, S.DiffAccountType, S.SQLName, F.EnumID, S.RemoveAtExport " & _
                    "FROM SwapFiles S, Format F " & _
                    "WHERE Company_ID = " & CLng(Val(sCompanyID)).ToString & " AND S.FormatID = F.Format_ID"
            ' Val followed by CLng turns the company ID text into a whole number, so text that is
            ' not numeric selects company 0.
            dt.SQL = sMySQL

            If dt.Reader_Execute() Then
                If dt.Reader_HasRows = True Then
                    Do While dt.Reader_ReadRecord
                        bEmptyArray = False
                        i = i + 1

                        ' Resize the array, keep current values
                        ReDim Preserve aSwapFiles(9, i)
                        aSwapFiles(0, i) = dt.Reader_GetString("Name")
                        aSwapFiles(1, i) = dt.Reader_GetString("Filename")
                        aSwapFiles(2, i) = dt.Reader_GetString("FormatID")
                        aSwapFiles(3, i) = dt.Reader_GetString("AllowDiff")
                        aSwapFiles(4, i) = dt.Reader_GetString("SwapAuto")
                        ' The check compares the text returned by the reader, so only a value that
                        ' reads exactly "False" marks a manual swap.
                        If aSwapFiles(4, i) = "False" Then
                            bManualSwapsExists = True
                        End If
                        aSwapFiles(5, i) = dt.Reader_GetString("DiffAccount")
                        aSwapFiles(6, i) = dt.Reader_GetString("DiffAccountType")
                        aSwapFiles(7, i) = dt.Reader_GetString("SQLName")
                        aSwapFiles(8, i) = dt.Reader_GetString("EnumID")
                        aSwapFiles(9, i) = dt.Reader_GetString("RemoveAtExport")
                    Loop
                Else
                    bEmptyArray = True
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & dt.ErrorMessage)
            End If

        Catch ex As Exception
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If
            ' The flags are reset before rethrowing, so the caller's variables show an empty
            ' result along with the exception.
            bEmptyArray = True
            bManualSwapsExists = False
            Throw New System.Exception("Function: RestoreSwapFiles" & vbCrLf & ex.Message)

        Finally
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If

        End Try


        Return aSwapFiles

    End Function
    ''' <summary>
    ''' Returns one string per manual menu item of the company, formatted as "QOrder - Name" and
    ''' sorted by QOrder. bEmptyArray reports whether any item was found, and the array is Nothing
    ''' when none were.
    ''' </summary>
    Public Function RetrieveManualMenuItem(ByRef sCompanyID As String, ByRef bEmptyArray As Boolean) As String()
        '
        ' Retrieve all manual menu items from M/S-Access, and return the values as an array
        Dim sMySQL As String = ""
        Dim dt As valdeNia.DAL = Nothing
        Dim aItems() As String = Nothing
        Dim iCounter As Integer = -1

        Try

            bEmptyArray = True

            dt = New valdeNia.DAL
            dt.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not dt.ConnectToDB() Then
                Throw New System.Exception(dt.ErrorMessage)
            End If
            sMySQL = "SELECT QOrder, Name FROM ManualMenuItem WHERE Company_ID = " & CLng(Val(sCompanyID)).ToString & " Order By QOrder"

            dt.SQL = sMySQL

            If dt.Reader_Execute() Then
                If dt.Reader_HasRows = True Then

                    Do While dt.Reader_ReadRecord
                        bEmptyArray = False
                        iCounter = iCounter + 1
                        ReDim Preserve aItems(iCounter)

                        ' RetrieveManualMenuItemLine reads the item number back from the first two
                        ' characters of this text.
                        aItems(iCounter) = dt.Reader_GetString("QOrder") & " - " & dt.Reader_GetString("Name")

                    Loop
                Else
                    bEmptyArray = True
                End If
            Else
                bEmptyArray = True
                Throw New System.Exception(LRSCommon(45002) & dt.ErrorMessage)
            End If

        Catch ex As Exception
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If
            Throw New System.Exception("Function: RetrieveManualMenuItem" & vbCrLf & ex.Message)

        Finally
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If

        End Try

        Return aItems

    End Function
    ''' <summary>
    ''' Loads the posting lines of one manual menu item into a three-dimensional array indexed by
    ''' field (0-3), line within a posting, and posting. sName must be in the "QOrder - Name" form
    ''' built by RetrieveManualMenuItem.
    ''' </summary>
    Public Function RetrieveManualMenuItemLine(ByRef sCompanyID As String, ByRef bEmptyArray As Boolean, ByRef sName As String) As String(,,)
        ' 
        Dim sMySQL As String = ""
        Dim dt As valdeNia.DAL = Nothing
        Dim aLines(,,) As String = Nothing
        Dim sQOrder As String
        Dim iLastPostingLine As Integer = -1
        Dim iNoOfPostingLines As Integer = -1
        Dim iMaxNoOfLines As Integer = -1
        Dim iLineCounter As Integer = -1
        Dim iPostingCounter As Integer = -1

        Try

            bEmptyArray = True

            dt = New valdeNia.DAL
            dt.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not dt.ConnectToDB() Then
                Throw New System.Exception(dt.ErrorMessage)
            End If

            ' Example: "3 - Bank" gives "3 " which trims to "3", and "12 - Bank" gives "12". A
            ' name shorter than two characters makes Substring throw, and the error is rethrown
            ' through the Catch block.
            sQOrder = sName.Substring(0, 2).Trim

            sMySQL = "SELECT Count(*) AS Occurance FROM (SELECT PostingLine FROM ManualMenuItemPostingLine " & _
                " WHERE Company_ID = 1 GROUP BY PostingLine) AS OK"
            dt.SQL = sMySQL
            If dt.Reader_Execute() Then
                If dt.Reader_HasRows = True Then
                    Do While dt.Reader_ReadRecord
                        ' The count value is not read here. Any returned row sets the
                        ' first-dimension upper bound to 3, which matches the four fields stored
                        ' at indexes 0 to 3.
                        iNoOfPostingLines = 3
                    Loop
                Else
                    bEmptyArray = True
                End If
            Else
                bEmptyArray = True
                Throw New System.Exception(LRSCommon(45002) & dt.ErrorMessage)
            End If

            ' Then check the maximum number of existing lines in each manualmenuitem
            sMySQL = "SELECT MAX(Antall) AS Occurance FROM (SELECT Count(*) AS Antall, ManualMenuItemID, PostingLine FROM ManualMenuItemPostingLine " & _
                "WHERE Company_ID = " & CLng(Val(sCompanyID)).ToString & " GROUP BY ManualMenuItemID, PostingLine) AS OK"
            dt.SQL = sMySQL
            If dt.Reader_Execute() Then
                If dt.Reader_HasRows = True Then
                    Do While dt.Reader_ReadRecord
                        ' The largest number of rows sharing one item and posting line sets the
                        ' second dimension. Example: if the largest group has 5 rows, the upper
                        ' bound is 4, so every posting gets slots 0 to 4.
                        iMaxNoOfLines = CInt(Val(dt.Reader_GetString("Occurance"))) - 1 ' Zero based
                    Loop
                Else
                    bEmptyArray = True
                End If
            Else
                bEmptyArray = True
                Throw New System.Exception(LRSCommon(45002) & dt.ErrorMessage)
            End If

            ' Rows are sorted by PostingLine so that all fields of one posting arrive together,
            ' which the grouping below relies on.
            sMySQL = "SELECT PostingLine, FieldName, FieldValue, FieldSource FROM ManualMenuItemPostingLine " & _
                "WHERE Company_ID = " & CLng(Val(sCompanyID)).ToString & " AND ManualMenuItemID = " & CLng(Val(sQOrder)).ToString & " Order By PostingLine ASC"
            dt.SQL = sMySQL

            If dt.Reader_Execute() Then
                If dt.Reader_HasRows = True Then

                    Do While dt.Reader_ReadRecord
                        bEmptyArray = False

                        ' A new PostingLine value opens the next slice in the last dimension and
                        ' restarts the line index at 0. The slice is grown with ReDim Preserve,
                        ' which allows only the last dimension to change.
                        If iLastPostingLine <> CInt(dt.Reader_GetString("PostingLine")) Then
                            iLastPostingLine = CInt(dt.Reader_GetString("PostingLine"))
                            iPostingCounter = iPostingCounter + 1
                            iLineCounter = 0
                            ' Resize the array, keep current values
                            ' 3 dimensions - Field, LineNo and Postingline
                            ReDim Preserve aLines(iNoOfPostingLines, iMaxNoOfLines, iPostingCounter)
                        Else
                            iLineCounter = iLineCounter + 1
                        End If
                        ' Example: rows with PostingLine 1, 1, 2 land at line/posting (0,0), (1,0)
                        ' and (0,1). Slots a posting does not use stay Nothing.
                        aLines(0, iLineCounter, iPostingCounter) = dt.Reader_GetString("PostingLine")
                        aLines(1, iLineCounter, iPostingCounter) = dt.Reader_GetString("FieldName")
                        aLines(2, iLineCounter, iPostingCounter) = dt.Reader_GetString("FieldValue")
                        aLines(3, iLineCounter, iPostingCounter) = dt.Reader_GetString("FieldSource")
                    Loop
                Else
                    bEmptyArray = True
                End If
            Else
                bEmptyArray = True
                Throw New System.Exception(LRSCommon(45002) & dt.ErrorMessage)
            End If

        Catch ex As Exception
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If
            Throw New System.Exception("Function: RetrieveManualMenuItem" & vbCrLf & ex.Message)

        Finally
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If

        End Try

        Return aLines

    End Function
    ''' <summary>
    ''' Reads the accounts that are omitted from bookings for one company into a 3 by n array
    ''' holding AccountNo, Automatic and After, with the account index last. The array is Nothing
    ''' and bEmptyArray is True when the company has none.
    ''' </summary>
    Public Function RestoreOmitAccounts(ByRef sCompanyID As String, ByRef bEmptyArray As Boolean) As String(,)
        '
        ' Retrieve all accounts that should be omitted for bookings from M/S-Access
        ' Return the values from table OmitAccounts as a 2-dimensional array
        Dim sMySQL As String = ""
        Dim dt As valdeNia.DAL = Nothing
        Dim sResult(,) As String = Nothing
        Dim iCounter As Integer = -1

        Try

            bEmptyArray = True

            dt = New valdeNia.DAL
            dt.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not dt.ConnectToDB() Then
                Throw New System.Exception(dt.ErrorMessage)
            End If

            sMySQL = "SELECT AccountNo, Automatic, After FROM OmitAccounts F WHERE Company_ID = " & CLng(Val(sCompanyID)).ToString

            dt.SQL = sMySQL

            If dt.Reader_Execute() Then
                If dt.Reader_HasRows = True Then

                    Do While dt.Reader_ReadRecord
                        bEmptyArray = False
                        iCounter = iCounter + 1

                        ' Resize the array, keep current values
                        ReDim Preserve sResult(2, iCounter)
                        ' Values are kept as the reader's strings, and callers convert the
                        ' Automatic and After columns themselves.
                        sResult(0, iCounter) = dt.Reader_GetString("AccountNo")
                        sResult(1, iCounter) = dt.Reader_GetString("Automatic")
                        sResult(2, iCounter) = dt.Reader_GetString("After")
                    Loop
                Else
                    bEmptyArray = True
                End If
            Else
                bEmptyArray = True
                Throw New System.Exception(LRSCommon(45002) & dt.ErrorMessage)
            End If

        Catch ex As Exception
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If
            Throw New System.Exception("Function: RestoreOmitAccounts" & vbCrLf & ex.Message)

        Finally
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If

        End Try

        Return sResult

    End Function

    ''' <summary>
    ''' Starts a command line and blocks until the process ends, while keeping the window's message
    ''' loop running. It returns the process exit code.
    ''' </summary>
    Public Function RunShell(ByRef cmdline As String) As Short
        ' Function to be used when we want to wait until the shell is finished executing
        Dim lTaskId As Integer
        Dim lTaskHwHandle As Integer
        Dim lExitStatus As Integer

        ' Shell returns the process ID, which OpenProcess turns into a handle with query rights so
        ' the exit code can be polled.
        lTaskId = Shell(cmdline, AppWinStyle.NormalFocus)
        lTaskHwHandle = OpenProcess(PROCESS_QUERY_INFORMATION, 0, lTaskId)
        Do
            ' GetExitCodeProcess fills lExitStatus through its ByRef argument on each pass.
            GetExitCodeProcess(lTaskHwHandle, lExitStatus)
            ' An exit code of 0 ends the wait at once. Any value other than STATUS_PENDING also
            ' ends the loop, through the Loop While test.
            If lExitStatus = 0 Then
                Exit Do
            Else
                ' DoEvents lets the user interface repaint and respond while the loop busy-waits.
                Application.DoEvents()
            End If
        Loop While lExitStatus = STATUS_PENDING
        ' The handle is released before returning, so repeated calls do not leak process handles.
        CloseHandle(lTaskHwHandle)
        RunShell = lExitStatus
    End Function

    ''' <summary>
    ''' Reads the ActivateStatistics flag of the company from Match_Manual. It returns False when no
    ''' row exists, and the last row wins when there are several.
    ''' </summary>
    Public Function CheckForStatistics(ByRef iCompany_ID As Short) As Boolean
        Dim sMySQL As String = ""
        Dim dt As valdeNia.DAL = Nothing
        Dim bReturnValue As Boolean = False

        Try

            dt = New valdeNia.DAL
            dt.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not dt.ConnectToDB() Then
                Throw New System.Exception(dt.ErrorMessage)
            End If

            sMySQL = "Select ActivateStatistics FROM Match_Manual WHERE Company_ID = " & iCompany_ID.ToString
            dt.SQL = sMySQL

            If dt.Reader_Execute() Then
                Do While dt.Reader_ReadRecord
                    ' CBool accepts the reader's text in forms such as "True", "False" or a
                    ' number. Other text throws and is rethrown with the function name.
                    bReturnValue = CBool(dt.Reader_GetString("ActivateStatistics"))
                Loop
            Else
                Throw New System.Exception(LRSCommon(45002) & dt.ErrorMessage)
            End If

        Catch ex As Exception
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If
            bReturnValue = False
            Throw New System.Exception("Function: CheckForStatistics" & vbCrLf & ex.Message)

        Finally
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If

        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Reads UseCommitTrans of the company from Match_Manual. Unlike CheckForStatistics, the
    ''' default is True, so a company without a row still uses commit.
    ''' </summary>
    Public Function UseCommit(ByRef iCompany_ID As Short) As Boolean
        Dim sMySQL As String = ""
        Dim dt As valdeNia.DAL = Nothing
        Dim bReturnValue As Boolean = True

        Try

            dt = New valdeNia.DAL
            dt.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB

            If Not dt.ConnectToDB() Then
                Throw New System.Exception(dt.ErrorMessage)
            End If

            sMySQL = "Select UseCommitTrans FROM Match_Manual WHERE Company_ID = " & iCompany_ID.ToString
            dt.SQL = sMySQL

            If dt.Reader_Execute() Then
                If dt.Reader_HasRows = True Then
                    Do While dt.Reader_ReadRecord
                        ' When several rows exist, the value of the last one read is returned.
                        bReturnValue = CBool(dt.Reader_GetString("UseCommitTrans"))
                    Loop
                Else
                    bReturnValue = True
                End If
            Else
                Throw New System.Exception(LRSCommon(45002) & dt.ErrorMessage)
            End If

        Catch ex As Exception
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If
            bReturnValue = True
            Throw New System.Exception("Function: UseCommit" & vbCrLf & ex.Message)

        Finally
            If Not dt Is Nothing Then
                dt.Close()
                dt = Nothing
            End If

        End Try

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Converts E_CountryCode and/or BANK_CountryCode on every payment of every batch, using the
    ''' country list in Countrycodes.xml. Type 1 converts three-letter codes to two-letter codes and
    ''' type 2 converts two-letter codes to three-letter codes, and any other type changes nothing.
    ''' It returns True whenever no exception is raised.
    ''' </summary>
    Public Function TransformCountryCodes(ByRef oBatches As valdeNia.Batches, ByRef bTransformE_Countrycode As Boolean, ByRef bTransformBankCountrycode As Boolean, ByRef iTypeOfConversion As Short) As Boolean

        Dim oXmlDoc As New XmlDocument
        Dim oNodelist As XmlNodeList = Nothing
        Dim oNode As XmlNode = Nothing
        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim sXPath As String
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment = Nothing
        Dim sAlpha As String

        Try

            oFs = New Scripting.FileSystemObject
            ' find controlfil relative to startup-path for .EXE:
            If RunTime() Then
                If Not oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\Countrycodes.xml") Then
                    Throw New System.Exception("TransformCountryCodes" & vbCrLf & "Kan ikke finne filen Countrycodes.xml, " & vbCrLf & "som benyttes til konvertering av landkoder.")
                Else
                    oXmlDoc.Load(My.Application.Info.DirectoryPath & "\Mapping\Countrycodes.xml")
                End If
            Else
                If Not oFs.FileExists("c:\Projects\PelnoVik\PelnoVikEXE\Mapping\Countrycodes.xml") Then
                    'We are in debug-modus, running in VB-environment
                    Throw New System.Exception("TransformCountryCodes" & vbCrLf & "Kan ikke finne filen Countrycodes.xml, " & vbCrLf & "som benyttes til konvertering av landkoder.")
                End If

                oXmlDoc.Load("c:\Projects\pelnovik\PelnoVikEXE\Mapping\Countrycodes.xml")
            End If

            ' An XML file without any countries/country elements skips all conversion and still
            ' returns True.
            oNodelist = oXmlDoc.SelectNodes("//countries/country")

            If oNodelist.Count > 0 Then
                Select Case iTypeOfConversion
                    Case 1
                        ' Always to 2 letters
                        For Each oBatch In oBatches
                            For Each oPayment In oBatch.Payments
                                If bTransformE_Countrycode Then
                                    If Not EmptyString(oPayment.E_CountryCode) Then
                                        ' Loop through list and find match on 3 letter
                                        ' If not found, raise error

                                        sXPath = ""
                                        ' Codes must already be in three-letter form. Example: a
                                        ' payment whose E_CountryCode is already NO finds no
                                        ' alpha3 match, so the whole call fails.
                                        sXPath = "//countries/country[alpha3 = '" & oPayment.E_CountryCode & "']"
                                        oNode = oXmlDoc.SelectSingleNode(sXPath)
                                        If oNode Is Nothing Then
                                            ' A missing receiver country code is treated as fatal,
                                            ' and conversion stops at this payment. Batches
                                            ' processed earlier keep their new codes.
                                            Throw New System.Exception("TransformCountryCodes" & vbCrLf & "Finner ikke landkoden " & oPayment.E_CountryCode & " i landkodemappingen." & vbCrLf & "Kontakt Fjordvik Data for ny landkodefil (\Mapping\Countrycodes.xml)")
                                        Else
                                            ' The alpha2 child of the matched country supplies the
                                            ' new code, and it is written only when it is exactly
                                            ' two characters long.
                                            sAlpha = oNode.SelectSingleNode("child::*[name()='alpha2']").InnerText
                                            If Not oNode Is Nothing Then
                                                If Len(sAlpha) = 2 Then
                                                    oPayment.E_CountryCode = sAlpha
                                                End If
                                                oNode = Nothing
                                            End If
                                        End If

                                    End If
                                End If
                                If bTransformBankCountrycode Then
                                    If Not EmptyString(oPayment.BANK_CountryCode) Then
                                        ' Loop through list and find match on 3 letter
                                        ' If not found, do nothing
                                        sXPath = ""
                                        sXPath = "//countries/country[alpha3 = '" & oPayment.BANK_CountryCode & "']"
                                        oNode = oXmlDoc.SelectSingleNode(sXPath)
                                        ' Unlike the receiver code, a bank country code with no
                                        ' match is left unchanged and processing continues.
                                        If Not oNode Is Nothing Then
                                            sAlpha = oNode.SelectSingleNode("child::*[name()='alpha2']").InnerText
                                            If Len(sAlpha) = 2 Then
                                                oPayment.BANK_CountryCode = sAlpha
                                            End If
                                            oNode = Nothing
                                        End If
                                    End If
                                End If
                            Next oPayment
                        Next oBatch

                    Case 2
                        ' Always to 3 letters
                        For Each oBatch In oBatches
                            For Each oPayment In oBatch.Payments
                                If bTransformE_Countrycode Then
                                    If Not EmptyString(oPayment.E_CountryCode) Then
                                        ' Loop through list and find match on 2 letter
                                        ' If not found, raise error

                                        sXPath = ""
                                        ' Example: with E_CountryCode NO, the country whose alpha2
                                        ' is NO is found and its alpha3 value replaces the code
                                        ' when that value has three characters.
                                        sXPath = "//countries/country[alpha2 = '" & oPayment.E_CountryCode & "']"
                                        oNode = oXmlDoc.SelectSingleNode(sXPath)
                                        If oNode Is Nothing Then
                                            Throw New System.Exception("TransformCountryCodes" & vbCrLf & "Finner ikke landkode for " & oPayment.E_CountryCode & vbCrLf & "Kontakt Fjordvik Data for ny landkodefil (\Mapping\Countrycodes.xml)")
                                        Else
                                            sAlpha = oNode.SelectSingleNode("child::*[name()='alpha3']").InnerText
                                            If Not oNode Is Nothing Then
                                                If Len(sAlpha) = 3 Then
                                                    oPayment.E_CountryCode = sAlpha
                                                End If
                                                oNode = Nothing
                                            End If
                                        End If

                                    End If
                                End If
                                If bTransformBankCountrycode Then
                                    If Not EmptyString(oPayment.BANK_CountryCode) Then
                                        ' Loop through list and find match on 2 letter
                                        ' If not found, do nothing
                                        sXPath = ""
                                        sXPath = "//countries/country[alpha2 = '" & oPayment.BANK_CountryCode & "']"
                                        oNode = oXmlDoc.SelectSingleNode(sXPath)
                                        If Not oNode Is Nothing Then
                                            ' A bank code is replaced only when the mapped alpha3
                                            ' value has exactly three characters, so a short or
                                            ' empty mapping entry leaves it as it was.
                                            sAlpha = oNode.SelectSingleNode("child::*[name()='alpha3']").InnerText
                                            If Len(sAlpha) = 3 Then
                                                oPayment.BANK_CountryCode = sAlpha
                                            End If
                                            oNode = Nothing
                                        End If
                                    End If
                                End If
                            Next oPayment
                        Next oBatch

                End Select

            End If

        Catch ex As Exception
            ' The exception carries the payment being processed when the error occurred, which is
            ' Nothing if loading the file failed before the loop.
            Throw New valdeNia.Payment.PaymentException("Function: TransformCountryCodes" & vbCrLf & ex.Message, ex, oPayment, "", "")

        Finally
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
            If Not oNodelist Is Nothing Then
                oNodelist = Nothing
            End If
            If Not oNode Is Nothing Then
                oNode = Nothing
            End If
            If Not oXmlDoc Is Nothing Then
                oXmlDoc = Nothing
            End If

        End Try

        ' The Boolean result carries no status, since every failure leaves the function as an
        ' exception instead.
        Return True

    End Function

End Module
