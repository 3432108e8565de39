' Helpers for payment file handling. One function maps a status reason code to a two-digit Telepay
' error code. Another rescales a currency rate between unit 1 and unit 100. One moves a leading
' zip code and city out of a payment's address lines. The rest read company, format, swap-file and
' menu settings from the BBDB database. Each database function opens its own DAL connection, runs
' one query, reads the rows with Reader_ReadRecord, closes the connection on both the success and
' the error path, and rethrows any error with the function name prefixed; no state is shared
' between calls.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Module bb_utils

    ''' <summary>
    ''' Returns a two-digit Telepay error code for a status reason code and may also set
    ''' sStatusText, which is ByRef so the caller receives the text. With Option Compare Text, every
    ''' string comparison here ignores case.
    ''' </summary>
    Public Function ISOtoTelepayErrorCodes(ByVal sISOErrorCode As String, Optional ByRef sStatusText As String = "", Optional ByVal iImportformat As BabelFiles.FileType = BabelFiles.FileType.Unknown) As String
        Dim sERR As String
        If iImportformat = BabelFiles.FileType.Pain002 Or iImportformat = BabelFiles.FileType.Pain002_Rejected Then
            sERR = "01" ' Basis
        Else
            sERR = "02" ' Lavest mulig informasjonsniv/ no information
        End If
        ' Any code starting with "DS" maps to "83" whatever follows, e.g. "DS0A" gives "83". A
        ' code shorter than two characters makes Substring throw, and no Catch exists in this
        ' function to absorb it.
        If sISOErrorCode.Substring(0, 2) = "DS" Then
            sERR = "83"
        Else
            'Avslagskode    Forklaring    Telepay feilkode   Telepay feiltekst
            Select Case sISOErrorCode.ToUpper
                Case "AC02", "AC05", "AC13"
                    sERR = "20" 'Ugyldig identitetsnummer for Debitor
                Case "AC03", "AC04", "AC06", "AC07", "AC12", "AC14"
                    sERR = "19" 'Ugyldig kontonummer for kreditor
                Case "ACSP"
                    sERR = "01" 'Ihht. Avtale/Meldingstypespesifikasjoner
                Case "AG02", "AG03", "FF07"
                    sERR = "82" 'Feil transaksjonstype
                Case "AG04", "AG05", "AG06", "BE09", "BE10", "BE11"
                    sERR = "44" 'ugyldig landkode
                Case "AG08"
                    sERR = "28" 'Ihht. Avtale/Meldingsspesifikasjoner
                Case "AM01", "AM06"
                    sERR = "12" 'Negativt beløp
                Case "AM02", "AM04", "AM07", "AM09", "AM12", "AM13", "AM14", "AM15", "AM16", "AM17"
                    sERR = "42" 'Ihht. Avtale/Meldingsspesifikasjoner
                Case "AM03", "AC09", "AC10", "AM11", "CURR"
                    sERR = "35" 'Ugyldig valutakode
                Case "AM05", "DU01", "DU02", "DUPL"
                    sERR = "90" 'Duplisert overført fil
                Case "AM10"
                    sERR = "87" 'Ikke utbetaling av aksjelån i fondsreg.
                Case "AM18", "AM19", "AM20"
                    sERR = "89" 'Dagsgrense overskredet
                Case "BE04", "BE07", "BE08", "BE21", "BE22"
                    sERR = "34" 'Ihht. Avtale/Meldingsspesifikasjoner
                Case "BE16", "BE17", "BE18"
                    sERR = "10" 'Avsendende bank kan ikke behandle meldingen
                    ' Only BE16 to BE18 keep a status text the caller already supplied; FF01 and
                    ' FF02 below always overwrite it.
                    If EmptyString(sStatusText) Then
                        sStatusText = "Debtor or Ultimate Debtor identification code missing or invalid"
                    End If
                Case "BE19"
                    sERR = "38" 'Mangler tekst / Melding
                Case "CH07"
                    sERR = "85" ' P.g.a. årsstengning / Systemfeil
                Case "DT01", "DT02", "DT03", "DT04", "DT05"
                    sERR = "21" 'Ugyldig utførelsesdato
                Case "DT06" 'Non Processing Day
                    sERR = "01" 'Ihht. Avtale/Meldingstypespesifikasjoner
                Case "DU04", "DU05"
                    sERR = "80" ' Feil filformat
                Case "FF01"
                    sERR = "85" 'Invalid file format
                    ' The caller's status text is replaced here even when one was passed in.
                    sStatusText = "Invalid file format - Syntax error"
                Case "FF02"
                    sERR = "93" 'Invalid file format
                    sStatusText = "Did not pass XSD validation, see comments in pain.002 file</AddtlInf>"
                ' For these narrative codes the result depends on the free text: it is
                ' upper-cased, stripped of spaces and compared with fixed phrases. For example,
                ' "KID Ref Required" becomes "KIDREFREQUIRED" and gives "18". An empty or
                ' unmatched text falls through to "85".
                Case "NARR", "99"
                    If sStatusText.ToUpper.Replace(" ", "") = "DT01xExecutionDateOutsideSpecifiedInterval".ToUpper Then
                        sERR = "21"
                    ElseIf sStatusText.ToUpper.Replace(" ", "") = "ChequeOrderIncorrect".ToUpper Then
                        sERR = "37" 'Sjekk ordrefeil
                    ElseIf sStatusText.ToUpper.Replace(" ", "") = "KIDRefRequired".ToUpper Then
                        sERR = "18"
                    ElseIf sStatusText.ToUpper.Replace(" ", "") = "CreditorAccountrequiresOCR/StructuredCreditorReference.".ToUpper Then
                        sERR = "18"
                    ElseIf sStatusText.ToUpper.Replace(" ", "") = "PY01UnknownBICinroutingtable".ToUpper Then
                        sERR = "45" 'Ihht. Avtale/Meldingsspesifikasjoner
                    Else
                        sERR = "85"
                    End If
                ' Select Case stops at the first matching Case, so "RR09" returns "17" here, not
                ' "41"; moving cases changes results.
                Case "RR09"
                    sERR = "17" 'Ugyldige reservasjons/nøkkelopplysninger
                Case "RC01", "RC02", "RC03", "RC05", "RC06", "RC07"
                    sERR = "45" 'Ihht. Avtale/Meldingsspesifikasjoner
                Case "RC04", "AC08", "RC08", "RC09", "RC10"
                    sERR = "46" 'Ugyldig clearing kode for kreditor
                Case "RJCT"
                    sERR = "00" 'Ukjent
                Case "RR01", "RR02", "RR03", "RR04", "RR06", "RR07", "RR09", "RR12"
                    sERR = "41" 'ihht. Avtale/Meldingsspesifikasjoner
                Case "RR05"
                    sERR = "43" 'Ugyldig navn eller adresse for kreditor
                ' Any code not listed, including an empty string of length two or more, maps to
                ' "85".
                Case Else
                    sERR = "85"
            End Select
        End If
        ISOtoTelepayErrorCodes = sERR
    End Function
    ''' <summary>
    ''' Rescales a rate in two steps. The input is first reduced to unit 1 using iInUnit and then
    ''' raised to iOutUnit. dInRate is ByRef and is changed in place, so the caller's variable holds
    ''' the unit-1 value afterwards. When a unit is neither 1 nor 100 (e.g. the default 0), USD,
    ''' EUR, GBP and CAD are treated as unit 1 and any other currency as unit 100. Example: 315 with
    ''' iInUnit 100 and iOutUnit 1 becomes 3.15.
    ''' </summary>
    Public Function CalculateCurrencyUnits(ByRef dInRate As Double, ByRef sCurrencyISO As String, ByRef iOutUnit As Short, Optional ByRef iInUnit As Short = 0) As Double
        'Val Cur    Unit          Example
        '---------------------------------------------
        'USD = 1    will store: 3.15 as 315 (2 dec)
        ' 116.00 NOK
        'AUD = 100  will store: 0.015 as 15 (2 dec)
        ' 001.50 AUD

        'dInRate will always be unit = 1
        If iInUnit = 100 Then
            ' Any field which is formatted in unit 100 must be reduced
            '   before further calculation
            dInRate = dInRate / 100
        ElseIf iInUnit = 1 Then
            ' do nothing
            dInRate = dInRate
        Else
            ' iInUnit not 100 or 1, try other
            ' We don't know the unit of the variable,
            ' if EUR, USD and (GBP) then dInRate are (sometimes) formatted in unit 1
            ' if any other currency, then dInRate must be divided by 100.
            ' to get unit 1
            ' and
            ' also any transaction currency to other currency must be mult by 100
            If sCurrencyISO <> "USD" And sCurrencyISO <> "EUR" And sCurrencyISO <> "GBP" And sCurrencyISO <> "CAD" Then
                ' any transaction currency to other currency
                dInRate = dInRate / 100
            End If

        End If

        ' Example: a unit-1 rate of 3.15 with iOutUnit 100 returns 315.
        If iOutUnit = 100 Then
            Return dInRate * 100
        ElseIf iOutUnit = 1 Then
            Return dInRate
        Else
            ' Mirrors the input rule, so with both units unknown a "SEK" rate of 1500 is divided
            ' to 15 and multiplied back to 1500. The currency test ignores case under Option
            ' Compare Text.
            If sCurrencyISO <> "USD" And sCurrencyISO <> "EUR" And sCurrencyISO <> "GBP" And sCurrencyISO <> "CAD" Then ' any transaction currency to other currency
                Return dInRate * 100
            Else
                Return dInRate
            End If
        End If

    End Function

    ''' <summary>
    ''' Reads the ExportOnlyMatchedPayments flag of one company. If no row matches, the result is
    ''' False. If several rows match, the last one read wins. The column text goes through CBool, so
    ''' a value CBool cannot convert raises an error that is rethrown below.
    ''' </summary>
    Public Function ExportOnlyMatchedPayments(ByRef iCompany_ID As Short) As Boolean

        Dim oBB_DB As DAL = Nothing
        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = False

        Try
            oBB_DB = New DAL
            oBB_DB.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oBB_DB.ConnectToDB() Then
                Throw New Exception(oBB_DB.ErrorMessage)
            End If

            ' The Short id is inserted into the SQL as its numeric text, e.g. company 3 gives
            ' "WHERE Company_ID = 3".
            sMySQL = "SELECT ExportOnlyMatchedPayments" & " FROM Company" & " WHERE Company_ID = " & iCompany_ID.ToString
            oBB_DB.SQL = sMySQL

            If oBB_DB.Reader_Execute() Then
                Do While oBB_DB.Reader_ReadRecord

                    bReturnValue = CBool(oBB_DB.Reader_GetString("ExportOnlyMatchedPayments", True))

                Loop
            Else
                'Couldn't retrieve table data
                Throw New Exception(LRSCommon(45002) & oBB_DB.ErrorMessage)
            End If
        Catch ex As System.Exception
            ' Closes the connection before rethrowing, so a failed query does not leave it open.
            If Not oBB_DB Is Nothing Then
                oBB_DB.Close()
                oBB_DB = Nothing
            End If
            ' The original message is kept and the function name is prepended on a separate line.
            Throw New Exception("Function: ExportOnlyMatchedPayments" & vbCrLf & ex.Message)
        End Try
        ' Closes the connection on the normal path, which the Try block does not do itself.
        If Not oBB_DB Is Nothing Then
            oBB_DB.Close()
            oBB_DB = Nothing
        End If
        ExportOnlyMatchedPayments = bReturnValue

    End Function

    ''' <summary>
    ''' Fills E_Zip and, if empty, E_City from the first address line that starts with a zip
    ''' pattern. Lines are tried in the order E_Adr3, E_Adr2, E_Adr1. The line used is then cleared.
    ''' Returns True if a zip already existed or was found, and False if none matched or an error
    ''' occurred.
    ''' </summary>
    Public Function RetrieveZipAndCityFromTheAddress(ByRef oPayment As Payment, Optional ByRef bCheckForCountryCode As Boolean = True) As Boolean
        ' Any runtime error, e.g. a Nothing payment, jumps to the label and returns False. Fields
        ' already changed stay changed.
        On Error GoTo ErrorRetrieveZipAndCityFromTheAddress
        Dim bRetrieved As Boolean = False
        Dim iNumberOfDigitsInZipCode As Short
        Dim i As Short
        Dim sAdrTextField As String
        Dim bEndOfCode As Boolean

        ' A zip that is already set is kept, and the address lines are left untouched.
        If EmptyString(oPayment.E_Zip) Then
            bEndOfCode = False
            For i = 1 To 3
                If i = 1 Then
                    sAdrTextField = Trim(oPayment.E_Adr3)
                ElseIf i = 2 Then
                    sAdrTextField = Trim(oPayment.E_Adr2)
                Else
                    sAdrTextField = Trim(oPayment.E_Adr1)
                End If
                If Not EmptyString(sAdrTextField) Then
                    ' First pattern: the line starts with four characters from the set digits,
                    ' space and hyphen. Positions 5 and 6 are then tested to allow zips of 5 or 6
                    ' characters.
                    If vbIsNumeric(Left$(sAdrTextField, 4), "0123456789 -") Then
                        ' 1234SOMETHING
                        If vbIsNumeric(Mid$(sAdrTextField, 5, 1), "0123456789 -") Then
                            If vbIsNumeric(Mid$(sAdrTextField, 6, 1), "0123456789 -") Then
                                iNumberOfDigitsInZipCode = 6
                            Else
                                ' Example: for "0150 OSLO", position 5 is a space, which is in the
                                ' allowed set, and position 6 "O" is not. That gives 5. Trim turns
                                ' zip "0150 " into "0150", and the city becomes "OSLO".
                                iNumberOfDigitsInZipCode = 5
                            End If
                        Else
                            iNumberOfDigitsInZipCode = 4
                        End If
                        oPayment.E_Zip = Trim(Left$(sAdrTextField, iNumberOfDigitsInZipCode))
                        If EmptyString(oPayment.E_City) Then
                            oPayment.E_City = Trim(Mid$(sAdrTextField, iNumberOfDigitsInZipCode + 1))
                        End If
                        bRetrieved = True
                    Else
                        ' Second pattern, a country prefix: positions 4 to 7 fit the set, and
                        ' position 3 is not a digit. Space and hyphen are excluded from this test,
                        ' so "DK-" passes it.
                        If vbIsNumeric(Mid$(sAdrTextField, 4, 4), "0123456789 -") And Not vbIsNumeric(Mid$(sAdrTextField, 3, 1), "0123456789") Then
                            ' DK-1234SOMETHING
                            If vbIsNumeric(Mid$(sAdrTextField, 8, 1), "0123456789 -") Then
                                If vbIsNumeric(Mid$(sAdrTextField, 9, 1), "0123456789 -") Then
                                    iNumberOfDigitsInZipCode = 6
                                Else
                                    ' Example: for "DK-1234 KOBENHAVN", positions 8 and 9 are " "
                                    ' and "K", which gives 5. The zip is Trim(Mid(s, 4, 5)) =
                                    ' "1234", and the city starts at 3 + 5 + 1 = 9, giving
                                    ' "KOBENHAVN".
                                    iNumberOfDigitsInZipCode = 5
                                End If
                            Else
                                iNumberOfDigitsInZipCode = 4
                            End If
                            oPayment.E_Zip = Trim(Mid$(sAdrTextField, 4, iNumberOfDigitsInZipCode))
                            If EmptyString(oPayment.E_City) Then
                                oPayment.E_City = Trim(Mid$(sAdrTextField, 3 + iNumberOfDigitsInZipCode + 1))
                            End If
                            bRetrieved = True
                        End If
                    End If
                    ' Clears only the line the zip came from. Exit For then leaves the remaining
                    ' lines unread, so at most one line is consumed.
                    If bRetrieved Then
                        If i = 1 Then
                            oPayment.E_Adr3 = ""
                        ElseIf i = 2 Then
                            oPayment.E_Adr2 = ""
                        Else
                            oPayment.E_Adr1 = ""
                        End If

                        Exit For
                    End If
                End If
            Next i

        Else
            ' zip assigned other places
            bRetrieved = True

        End If

        RetrieveZipAndCityFromTheAddress = bRetrieved

        ' Turns the handler off and leaves before the label, so the error code only runs after a
        ' failure.
        On Error GoTo 0
        Exit Function

ErrorRetrieveZipAndCityFromTheAddress:
        RetrieveZipAndCityFromTheAddress = False

    End Function
    ''' <summary>
    ''' Returns the Format rows, ordered by name, that pass four filters in turn. Each kept row
    ''' becomes one column of a 2-D array: the first index picks the field and the second picks the
    ''' format. ReDim Preserve can only grow the last dimension, which is why the layout is this way
    ''' round. If no row passes, the result is Nothing.
    ''' </summary>
    Public Function ArrayFormat(ByRef bFromAccountingSystem As Boolean, ByRef sPaymentType As String, ByRef bIncludeSpecialFormats As Boolean, ByRef DnBNORTBI As Boolean) As String(,)
        Dim oMyDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim iCounter As Integer = -1
        Dim aFormatArray(,) As String = Nothing
        Dim sName As String = ""

        Try

            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sMySQL = "Select * from Format order by Name"
            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute() Then

                Do While oMyDal.Reader_ReadRecord
                    'Add only formats

                    sName = oMyDal.Reader_GetString("Name", True)

                    ' A row passes if its FromAccountingSystem flag equals the argument, or if its
                    ' name contains OCR or CREMUL. When bFromAccountingSystem is True, the listed
                    ' names or EnumID 999 also pass. VB's Or does not short-circuit, so CBool and
                    ' CInt run on every row, and a non-convertible value throws even when an
                    ' earlier test already succeeded. InStr ignores case under Option Compare
                    ' Text.
                    If (bFromAccountingSystem = CBool(oMyDal.Reader_GetString("FromAccountingSystem", True))) _
                    Or InStr(sName, "OCR") > 0 Or InStr(sName, "CREMUL") > 0 Or _
                       (bFromAccountingSystem And (InStr(sName, "BETFOR00/99") > 0 Or InStr(sName, "Telepay UNIX") > 0 Or InStr(sName, "SRI Access Retur") > 0)) Or _
                       (bFromAccountingSystem And CInt(oMyDal.Reader_GetString("EnumID", True)) = 999) Then

                        ' An empty sPaymentType accepts both directions, "out" needs PaymentOut
                        ' True, and "in" needs it False. Any other value rejects every row.
                        If (sPaymentType = "" Or (sPaymentType = "out" And CBool(oMyDal.Reader_GetString("PaymentOut", True))) Or (sPaymentType = "in" And Not CBool(oMyDal.Reader_GetString("PaymentOut", True)))) Then

                            ' EnumIDs of 1000 and above are kept only when bIncludeSpecialFormats
                            ' is True.
                            If bIncludeSpecialFormats Or CInt(oMyDal.Reader_GetString("EnumID", True)) < 1000 Then
                                ' When DnBNORTBI is True, only rows whose own DnBNORTBI flag is
                                ' True are kept; when it is False, this filter lets all rows
                                ' through.
                                If Not DnBNORTBI Or (DnBNORTBI And CBool(oMyDal.Reader_GetString("DnBNORTBI", True))) Then
                                    iCounter = iCounter + 1
                                    ' Grows the array by one column for each kept row. Field
                                    ' indexes 0 to 25 are filled below, and index 11 and index 14
                                    ' both hold EnumID.
                                    ReDim Preserve aFormatArray(26, iCounter)
                                    ' Rows with EnumID 999 show an upper-cased localized label
                                    ' instead of their stored Name.
                                    If CInt(oMyDal.Reader_GetString("EnumID", True)) = 999 Then
                                        aFormatArray(0, iCounter) = UCase(LRS(60122))
                                    Else
                                        aFormatArray(0, iCounter) = oMyDal.Reader_GetString("Name", True)
                                    End If
                                    aFormatArray(1, iCounter) = oMyDal.Reader_GetString("Format_ID", True)
                                    aFormatArray(2, iCounter) = oMyDal.Reader_GetString("InfoNewClient", True)
                                    aFormatArray(3, iCounter) = oMyDal.Reader_GetString("KeepBatch", True)
                                    aFormatArray(4, iCounter) = oMyDal.Reader_GetString("CtrlNegative", True)
                                    aFormatArray(5, iCounter) = oMyDal.Reader_GetString("CtrlZip", True)
                                    aFormatArray(6, iCounter) = oMyDal.Reader_GetString("CtrlAccount", True)
                                    aFormatArray(7, iCounter) = oMyDal.Reader_GetString("Country", True)
                                    aFormatArray(8, iCounter) = oMyDal.Reader_GetString("TextFileImp1", True)
                                    aFormatArray(9, iCounter) = oMyDal.Reader_GetString("TextFileImp2", True)
                                    aFormatArray(10, iCounter) = oMyDal.Reader_GetString("TextFileImp3", True)
                                    aFormatArray(11, iCounter) = oMyDal.Reader_GetString("EnumID", True)
                                    aFormatArray(12, iCounter) = oMyDal.Reader_GetString("FromAccountingSystem", True)
                                    aFormatArray(13, iCounter) = oMyDal.Reader_GetString("PaymentOut", True)
                                    aFormatArray(14, iCounter) = oMyDal.Reader_GetString("EnumID", True)
                                    aFormatArray(15, iCounter) = oMyDal.Reader_GetString("LabelFileImp1", True)
                                    aFormatArray(16, iCounter) = oMyDal.Reader_GetString("LabelFileImp2", True)
                                    aFormatArray(17, iCounter) = oMyDal.Reader_GetString("LabelFileImp3", True)
                                    aFormatArray(18, iCounter) = oMyDal.Reader_GetString("TextFileExp1", True)
                                    aFormatArray(19, iCounter) = oMyDal.Reader_GetString("TextFileExp2", True)
                                    aFormatArray(20, iCounter) = oMyDal.Reader_GetString("TextFileExp3", True)
                                    aFormatArray(21, iCounter) = oMyDal.Reader_GetString("LabelFileExp1", True)
                                    aFormatArray(22, iCounter) = oMyDal.Reader_GetString("LabelFileExp2", True)
                                    aFormatArray(23, iCounter) = oMyDal.Reader_GetString("LabelFileExp3", True)
                                    aFormatArray(24, iCounter) = oMyDal.Reader_GetString("Version", True)
                                    aFormatArray(25, iCounter) = oMyDal.Reader_GetString("Type", True)

                                End If
                            End If
                        End If
                    End If
                Loop
            Else 'Couldn't retrieve table data
                ' A failed query raises an error that the Catch below wraps again, so the message
                ' carries both texts.
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


        Catch ex As System.Exception
            ' Closes the connection before the wrapped error is rethrown.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: ArrayFormat" & vbCrLf & ex.Message)

        End Try

        ' Normal path: closes the connection after all rows have been read.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        ' Return the array
        ArrayFormat = aFormatArray
        Exit Function


    End Function
    Public Function RestoreSwapFiles(ByRef sCompanyID As String, ByRef bEmptyArray As Boolean, ByRef bManualSwapsExists As Boolean) As String(,)
        ' Help procedure for SwapFiles
        ' Returns an array containing SwapFiles. Second dimension is the row, first dimension:
        ' 0 - Name
        ' 1 - Filename
        ' 2 - FormatID
        ' 3 - AllowDiff
        ' 4 - SwapAuto
        ' 5 - DiffAccount
        ' 6 - DiffAccounType
        ' 7 - SQLName
        ' 8 - FormatEnumID
        ' 9 - RemoveAtExport
        Dim oMyDal As DAL = Nothing
        ' The column layout matches the list above. The array is filled column by column, so the
        ' row number is the second index.
        Dim sMySQL As String = ""
        Dim aSwapFileTypes(,) As String = Nothing
        Dim iCounter As Integer = -1

        Try

            ' Both out flags start in their empty state, so the caller sees them set even if the
            ' query fails before any row is read.
            bManualSwapsExists = False
            bEmptyArray = True

            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' Joins SwapFiles to Format to pick up the format's EnumID for index 8. CLng throws on
            ' a non-numeric company id, and that error is wrapped by the Catch. Swap files whose
            ' FormatID has no Format row are not returned.
            sMySQL = "SELECT S.Name, S.Filename, S.FormatID, S.AllowDiff, S.SwapAuto, S.DiffAccount, S.DiffAccountType, S.SQLName, F.EnumID, S.RemoveAtExport" & " FROM SwapFiles S, Format F" & " WHERE Company_ID = " & CLng(sCompanyID).ToString & " AND S.FormatID = F.Format_ID"
            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute() Then

                If oMyDal.Reader_HasRows Then
                    Do While oMyDal.Reader_ReadRecord

                        bEmptyArray = False

                        iCounter = iCounter + 1
                        ' Adds one column per row; indexes 0 to 9 follow the listed layout.
                        ReDim Preserve aSwapFileTypes(9, iCounter)
                        aSwapFileTypes(0, iCounter) = oMyDal.Reader_GetString("Name", True)
                        aSwapFileTypes(1, iCounter) = oMyDal.Reader_GetString("Filename", True)
                        aSwapFileTypes(2, iCounter) = oMyDal.Reader_GetString("FormatID", True)
                        aSwapFileTypes(3, iCounter) = oMyDal.Reader_GetString("AllowDiff", True)
                        aSwapFileTypes(4, iCounter) = oMyDal.Reader_GetString("SwapAuto", True)
                        ' Only the text "False" (any case, under Option Compare Text) counts as a
                        ' manual swap; one such row is enough to set the flag.
                        If aSwapFileTypes(4, iCounter) = "False" Then
                            bManualSwapsExists = True
                        End If
                        aSwapFileTypes(5, iCounter) = oMyDal.Reader_GetString("DiffAccount", True)
                        aSwapFileTypes(6, iCounter) = oMyDal.Reader_GetString("DiffAccountType", True)
                        aSwapFileTypes(7, iCounter) = oMyDal.Reader_GetString("SQLName", True)
                        aSwapFileTypes(8, iCounter) = oMyDal.Reader_GetString("EnumID", True)
                        aSwapFileTypes(9, iCounter) = oMyDal.Reader_GetString("RemoveAtExport", True)

                    Loop
                Else
                    ' With no rows, the returned array stays Nothing and bEmptyArray is True.
                    bEmptyArray = True
                End If
            Else 'Couldn't retrieve table data
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As System.Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            ' Resets both out flags before rethrowing, so they never report rows from a failed
            ' call.
            bEmptyArray = True
            bManualSwapsExists = False
            Throw New Exception("Function: RestoreSwapFiles" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
        ' Returns Nothing when no swap files exist; callers should test bEmptyArray before
        ' indexing.
        RestoreSwapFiles = aSwapFileTypes

        Exit Function


    End Function

    ''' <summary>
    ''' Returns the company's manual menu items in QOrder order. Each entry is "QOrder - Name", e.g.
    ''' QOrder 3 and Name "Export" give "3 - Export". The array is Nothing and bEmptyArray is True
    ''' when there are none.
    ''' </summary>
    Public Function RetrieveManualMenuItem(ByRef sCompanyID As String, ByRef bEmptyArray As Boolean) As String()
        ' Help procedure for ManualMenuItem
        ' Returns an array containing MenuItems
        Dim oMyDal As DAL = Nothing
        Dim sMySQL As String = ""
        Dim sArray() As String = Nothing
        Dim iCounter As Integer = -1

        Try

            bEmptyArray = True

            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' CLng converts the text id first, so a value such as "12" is queried as 12, and
            ' non-numeric text throws into the Catch below.
            sMySQL = "SELECT QOrder, Name" & " FROM ManualMenuItem" & " WHERE Company_ID = " & CLng(sCompanyID).ToString & " Order By QOrder"
            oMyDal.SQL = sMySQL

            If oMyDal.Reader_Execute() Then

                If oMyDal.Reader_HasRows Then
                    Do While oMyDal.Reader_ReadRecord
                        bEmptyArray = False

                        iCounter = iCounter + 1
                        ' Grows the one-dimensional array by one slot per row read, keeping the
                        ' earlier entries.
                        ReDim Preserve sArray(iCounter)
                        sArray(iCounter) = oMyDal.Reader_GetString("QOrder", True) & " - " & oMyDal.Reader_GetString("Name", True)

                    Loop
                Else
                    bEmptyArray = True
                End If
            Else 'Couldn't retrieve table data
                ' Marks the result empty before throwing, so the flag is already set when the
                ' error reaches the caller.
                bEmptyArray = True
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If

        Catch ex As System.Exception

            ' Closes the connection before the wrapped error leaves the function.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: RetrieveManualMenuItem" & vbCrLf & ex.Message)
        End Try

        ' Normal path: closes the connection after all menu items have been read.
        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If
        RetrieveManualMenuItem = sArray

        Exit Function

    End Function


End Module
