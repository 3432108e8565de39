' Parses the header record of one payment, in either the FentaNor or the MELVEDEX import format,
' from the shared buffer sImportLineBuffer into this Payment's beneficiary, date, account,
' currency and reference fields. Option Compare Text makes every = and <> string test in this file
' case-insensitive, so record types, the "S" priority flag and country codes match in any case.
' Once a record type matches, the first Invoice in oInvoices is created if missing and given the
' open file, profile, format and status code. It is then handed the current line, and the line it
' returns becomes the new buffer. Both readers then call AddInvoiceAmountOnPayment and return that
' buffer.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment



    ''' <summary>
    ''' Reads one FentaNor payment from the buffered line: 008 and 009 are comma-delimited records,
    ''' 003 is fixed-width.
    ''' </summary>
    Private Function ReadFentaNor() As String

        Dim bExitSub As Boolean
        Dim bEOFReached As Boolean
        Dim bReturnValue, bMatchOK As Boolean
        Dim sDateString As String
        Dim sTmp1 As String
        Dim sTmp2 As String
        Dim oInvoice As Invoice

        bExitSub = False

        ' The loop makes at most one effective pass: a matched record sets bExitSub after the
        ' invoice import, and an unrecognised record leaves through Exit Do with the buffer
        ' unchanged.
        Do While Not bExitSub

            bReturnValue = False
            bMatchOK = False

            ' Record 008: fields are taken by 1-based index from the comma-delimited line, field 1
            ' being the record type.
            If xDelim(sImportLineBuffer, ",", 1, """", "", "") = "008" Then 'New format from August 2000 (only DKK)

                sPayType = "D"
                sPayCode = "150"
                sFormatType = "FentaNor"

                sE_Name = xDelim(sImportLineBuffer, ",", 2, """", "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, ",", 3, """", "", "")
                sE_Adr2 = xDelim(sImportLineBuffer, ",", 4, """", "", "")
                ' Field 5 holds postcode and city together: the first four characters are the
                ' postcode and the city starts at character 6, so "1234 Town" gives "1234" and
                ' "Town".
                sE_Zip = Left(xDelim(sImportLineBuffer, ",", 5, """", "", ""), 4)
                sE_City = Mid(xDelim(sImportLineBuffer, ",", 5, """", "", ""), 6)
                sE_Account = xDelim(sImportLineBuffer, ",", 8, """", "", "")
                sDateString = xDelim(sImportLineBuffer, ",", 9, """", "", "")
                ' An empty date falls back to today; building it through DateSerial from Year,
                ' Month and Day of Now drops the time of day.
                If Len(sDateString) = 0 Then
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
                Else
                    ' The date is read as yyyy?mm?dd with one-character separators, e.g.
                    ' "2000-08-15" gives year 2000, month 8, day 15; a non-numeric part makes CInt
                    ' throw.
                    dDate_Payment = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 6, 2)), CInt(Right(sDateString, 2)))
                End If
                ' Only the last 14 characters of field 10 are kept, so longer values lose their
                ' leading characters.
                sI_Account = Right(xDelim(sImportLineBuffer, ",", 10, """", "", ""), 14)
                sMON_InvoiceCurrency = "DKK"

                sREF_Own = Trim(xDelim(sImportLineBuffer, ",", 14, """", "", ""))
                ' Priority is only ever switched on here; with any other value bPriority keeps
                ' whatever it held before.
                If xDelim(sImportLineBuffer, ",", 15, """", "", "") = "S" Then
                    bPriority = True
                End If
                bReturnValue = True
                bMatchOK = True

            ElseIf xDelim(sImportLineBuffer, ",", 1, """", "", "") = "009" Then
                sPayType = "D"
                sPayCode = "301"
                sFormatType = "FentaNor"

                sE_Name = xDelim(sImportLineBuffer, ",", 2, """", "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, ",", 3, """", "", "")
                sE_Adr2 = xDelim(sImportLineBuffer, ",", 4, """", "", "")
                sE_Zip = Left(xDelim(sImportLineBuffer, ",", 5, """", "", ""), 4)
                sE_City = Mid(xDelim(sImportLineBuffer, ",", 5, """", "", ""), 6)
                ' Record 009 has the date in field 7 and sI_Account in field 8, two positions
                ' earlier than in 008.
                sDateString = xDelim(sImportLineBuffer, ",", 7, """", "", "")
                If Len(sDateString) = 0 Then
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
                Else
                    dDate_Payment = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 6, 2)), CInt(Right(sDateString, 2)))
                End If
                sI_Account = Right(xDelim(sImportLineBuffer, ",", 8, """", "", ""), 14)
                sMON_InvoiceCurrency = "DKK"
                ' Field 13 fills both sE_Account and sREF_Own.
                sE_Account = Trim(xDelim(sImportLineBuffer, ",", 13, """", "", ""))
                sREF_Own = Trim(xDelim(sImportLineBuffer, ",", 13, """", "", ""))
                bReturnValue = True
                bMatchOK = True

            ElseIf Left(sImportLineBuffer, 3) = "003" Then
                sPayType = "S"
                sPayCode = "203"
                sFormatType = "FentaNor"

                ' Record 003 is fixed-width: Mid takes 1-based start positions and returns an
                ' empty or shortened string when the line ends before the field.
                sE_Name = Mid(sImportLineBuffer, 78, 35)
                sE_Account = Mid(sImportLineBuffer, 64, 14)
                sDateString = Mid(sImportLineBuffer, 12, 10)
                ' The date slice is empty only when the line is shorter than 12 characters; a
                ' partial slice still goes through CInt.
                If Len(sDateString) = 0 Then
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
                Else
                    dDate_Payment = DateSerial(CInt(Left(sDateString, 4)), CInt(Mid(sDateString, 6, 2)), CInt(Right(sDateString, 2)))
                End If
                sI_Account = Mid(sImportLineBuffer, 53, 11)
                sMON_InvoiceCurrency = "DKK"
                sREF_Own = Mid(sImportLineBuffer, 4, 9)

                bReturnValue = True
                bMatchOK = True

            End If

            If bEOFReached Then

                Do While Not oFile.AtEndOfStream
                    oFile.SkipLine()
                Loop

                sImportLineBuffer = "ERROR"

                Exit Do
            Else
                If bMatchOK Then
                    If bProfileInUse Then
                        ' When a profile is active, sI_Account and sREF_Own decide iFilenameOut_ID
                        ' through CheckAccountNo.
                        iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                    End If
                    ' The payment's invoice lines go into the first Invoice object; one is created
                    ' only if the collection is empty.
                    If oInvoices.Count = 0 Then
                        'Add a invoices-object first
                        oInvoice = oInvoices.Add("")
                    Else
                        oInvoice = oInvoices.Item(1)
                    End If

                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.StatusCode = sStatusCode
                    ' Import receives the header line just parsed, and its return value becomes
                    ' the buffer that this function hands back to its caller.
                    sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                    'x Don't read a new line
                    bExitSub = True
                    bReturnValue = True
                Else
                    ' Unrecognised record: no invoice is touched and the buffer is returned as it
                    ' was.
                    Exit Do
                End If
            End If

        Loop

        ' Runs on both the matched and the unmatched path.
        AddInvoiceAmountOnPayment()
        Return sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one MELVEDEX payment; only record type 010 is recognised.
    ''' </summary>
    Private Function ReadMELVEDEX() As String
        Dim bExitSub As Boolean
        Dim bEOFReached As Boolean
        Dim bReturnValue, bMatchOK As Boolean
        Dim sDateString As String
        Dim sTmp1 As String
        Dim sTmp2 As String
        Dim oInvoice As Invoice

        bExitSub = False

        Do While Not bExitSub

            bReturnValue = False
            bMatchOK = False

            ' Only a field 1 of 010 is parsed; any other value falls through to the Exit Do path
            ' below.
            Select Case xDelim(sImportLineBuffer, ",", 1, """", "", "")

                Case "010"

                    sPayType = "D"
                    sFormatType = "MELVEDEX"

                    sE_Name = xDelim(sImportLineBuffer, ",", 2, """", "", "")
                    sE_Adr1 = xDelim(sImportLineBuffer, ",", 3, """", "", "")
                    sE_CountryCode = xDelim(sImportLineBuffer, ",", 7, """", "", "")
                    If sE_CountryCode <> "DK" And sE_CountryCode <> "NO" Then
                        sE_Adr2 = Replace(xDelim(sImportLineBuffer, ",", 5, """", "", ""), " ", "", , , CompareMethod.Text)
                        sE_Adr3 = Replace(xDelim(sImportLineBuffer, ",", 6, """", "", ""), " ", "", , , CompareMethod.Text)
                    Else
                        sE_Zip = Replace(xDelim(sImportLineBuffer, ",", 5, """", "", ""), " ", "", , , CompareMethod.Text)
                        sE_City = Replace(xDelim(sImportLineBuffer, ",", 6, """", "", ""), " ", "", , , CompareMethod.Text)
                    End If
                    ' Dots, hyphens and spaces are removed from the account, e.g. "1234-56.789 0"
                    ' becomes "1234567890".
                    sE_Account = Replace(Replace(Replace(xDelim(sImportLineBuffer, ",", 8, """", "", ""), ".", "", , , CompareMethod.Text), "-", "", , , CompareMethod.Text), " ", "", , , CompareMethod.Text)
                    ' The cleaned account length picks the pay code: up to 8 characters gives 150,
                    ' 9 or more gives 151; "1234567890" has 10, so 151.
                    If Len(sE_Account) < 9 Then
                        sPayCode = "150"
                    Else
                        sPayCode = "151"
                    End If
                    ' For SE accounts starting with 8 the fifth character is dropped after the pay
                    ' code has already been chosen, e.g. "812345678" becomes "81235678".
                    If sE_CountryCode = "SE" Then
                        If Left(sE_Account, 1) = "8" Then
                            sE_Account = Left(sE_Account, 4) & Mid(sE_Account, 6)
                        End If
                    End If
                    sDateString = xDelim(sImportLineBuffer, ",", 9, """", "", "")
                    If Len(sDateString) = 0 Then
                        dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
                    Else
                        ' The date is yymmdd with the century fixed to 20, e.g. "240315" gives
                        ' year 2024, month 3, day 15; Right assumes exactly six characters.
                        dDate_Payment = DateSerial(CInt("20" & Left(sDateString, 2)), CInt(Mid(sDateString, 3, 2)), CInt(Right(sDateString, 2)))
                    End If
                    ' Any occurrence of ",MELVEDEX SCAND." inside field 12 is removed, ignoring
                    ' case.
                    sI_Account = Replace(xDelim(sImportLineBuffer, ",", 12, """", "", ""), ",MELVEDEX SCAND.", "", , , CompareMethod.Text)
                    ' The currency is taken from the file, not fixed to DKK as in FentaNor.
                    sMON_InvoiceCurrency = xDelim(sImportLineBuffer, ",", 11, """", "", "") 'EUR also allowed
                    sREF_Own = Trim(xDelim(sImportLineBuffer, ",", 13, """", "", ""))
                    sText_E_Statement = "MELVEDEX Scandinavia"
                    sBANK_SWIFTCode = Trim(xDelim(sImportLineBuffer, ",", 17, """", "", ""))

                    bReturnValue = True
                    bMatchOK = True

            End Select

            If bEOFReached Then

                Do While Not oFile.AtEndOfStream
                    oFile.SkipLine()
                Loop

                sImportLineBuffer = "ERROR"

                Exit Do
            Else
                ' After a 010 record the hand-off matches ReadFentaNor: profile check, first
                ' Invoice object, then Import supplies the next buffer.
                If bMatchOK Then
                    If bProfileInUse Then
                        iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                    End If
                    If oInvoices.Count = 0 Then
                        'Add a invoices-object first
                        oInvoice = oInvoices.Add("")
                    Else
                        oInvoice = oInvoices.Item(1)
                    End If

                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.StatusCode = sStatusCode
                    sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                    'x Don't read a new line
                    bExitSub = True
                    bReturnValue = True
                Else
                    ' A record other than 010 leaves the buffer as it was.
                    Exit Do
                End If
            End If

        Loop

        ' Called on both paths, as in ReadFentaNor.
        AddInvoiceAmountOnPayment()
        Return sImportLineBuffer

    End Function

End Class
