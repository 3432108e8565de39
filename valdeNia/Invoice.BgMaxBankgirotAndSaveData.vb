' Parses fixed-position records from bank payment files into the current Invoice's amounts,
' references and free-text lines, and writes the finished invoice as one row of the Invoice table
' followed by its free texts. Each Read function starts with the class field sImportLineBuffer
' already holding a record of this invoice. It consumes the records that belong here, pulling each
' next one from oFile through ReadRecords, and returns the first record it did not consume. The
' caller therefore receives a line that belongs to whatever comes next. SaveData inserts the
' invoice row first and then asks each free text to save itself under the same file, batch,
' payment and invoice ids.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports ERPDBConnectionNamespace
Imports valdeNia.Constants
Imports valdeNia.DataAccess

Partial Public Class Invoice


    ''' <summary>
    ''' Consumes records "01" and "25" until a record of type "26", "27" or "29", or a second "01",
    ''' which is left unread for the next invoice. Only one "01" is taken per call, so each invoice
    ''' gets exactly one amount record.
    ''' </summary>
    Private Function ReadAvprickning() As String

        ' AVPRICKNING
        Dim sTxt As String
        Dim bInvoiceMultiLines As Boolean
        Dim nLinesWithInvoiceInfo As Short
        Dim bInvoiceSubNegative As Boolean
        Dim oFreetext As Freetext
        ' 15.04.2013
        Dim bx As Boolean

        bx = False

        ' bx marks whether the current record was consumed. The next record is fetched at the
        ' bottom of the loop only when it is True, so a record that ends the invoice stays in
        ' sImportLineBuffer.
        Do
            bx = False
            sTxt = Mid$(sImportLineBuffer, 1, 2)
            Select Case sTxt
                Case "01"
                    ' A second "01" starts the next invoice; leaving the loop without reading
                    ' keeps it in the buffer for the caller.
                    If bInvoiceMultiLines = True Then
                        bx = False
                        Exit Do
                    End If

                    ' Amounts
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 54, 12))
                    If Mid$(sImportLineBuffer, 66, 1) = "-" Then
                        nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                    End If
                    ' Both amounts are set to the same value and both flags are raised, so
                    ' SaveData writes them as explicitly set.
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    bAmountSetInvoice = True
                    bAmountSetTransferred = True

                    ' Add Freetext if char's
                    If Not EmptyString(Mid$(sImportLineBuffer, 29, 25)) Then
                        oFreetext = oFreetexts.Add()
                        oFreetext.Text = Mid$(sImportLineBuffer, 29, 25)
                    End If
                    bx = True
                    bInvoiceMultiLines = True

                Case "25"
                    ' Add Freetext if char's
                    If Not EmptyString(Mid$(sImportLineBuffer, 23, 40)) Then
                        oFreetext = oFreetexts.Add
                        oFreetext.Text = Mid$(sImportLineBuffer, 23, 40)
                        If Not EmptyString(Mid$(sImportLineBuffer, 63)) Then
                            oFreetext = oFreetexts.Add
                            oFreetext.Text = Mid$(sImportLineBuffer, 63)
                        End If
                    End If
                    bx = True

                ' "26" and "27" records end the invoice without being consumed.
                Case "26", "27"
                    ' Wrong sequence - payment to foreign account
                    Exit Do

                Case "29"
                    '  In the place we are, we stop reading, we may read the rest
                    '  if we make sure this is the end of the file
                    Exit Do

            End Select

            If bx Then
                sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile)
            End If
        Loop

        ' Returns the unconsumed record, which becomes the caller's current line.
        ReadAvprickning = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Collects one invoice from BgMax records. A "20" or "21" record gives a reference and amount,
    ''' positive for "20" and negated for "21". A "22" or "23" record gives a reference and amount,
    ''' negated for "23". Any "25" records add information text. A second "20"/"21", or a
    ''' "20"/"21"/"22"/"23" after a "22"/"23", ends the invoice unread, as do "15", "26", "27" and
    ''' "29".
    ''' </summary>
    Private Function ReadBgMax() As String

        ' Read infotext and put into oFreetexts.Add
        '----------------------------------------------
        Dim sTxt As String
        Dim bInvoiceMultiLines As Boolean
        Dim bInfotextPostedOnInvoice As Boolean
        ' Used both as a number and as a truth value; -1 after a "22"/"23" record makes the tests
        ' below see it as set.
        Dim nLinesWithInvoiceInfo As Double
        Dim bInvoiceSubNegative As Boolean
        Dim oFreetext As Freetext
        Dim bInfotextExists As Boolean
        Dim sInfotext As String
        Dim bx As Boolean

        bx = False

        Do
            bx = False
            sTxt = Mid$(sImportLineBuffer, 1, 2)
            Select Case sTxt

                Case "15"

                    '  In the place we are, we stop reading, we may read the rest
                    '  if we make sure this is the end of the file

                    Exit Do

                Case "20"
                    ' Header for a group of FI's
                    If bInvoiceMultiLines Or nLinesWithInvoiceInfo Then
                        bx = False
                        Exit Do
                    Else
                        bInvoiceMultiLines = True
                        ' For sREF_Bank "2", "3" or "4", the 25-character field at position 13
                        ' becomes sUnique_Id and a free-text line at once. Otherwise it is held in
                        ' sInfotext and added only after the loop, after any "25" texts.
                        If sREF_Bank = "2" Or sREF_Bank = "3" Or sREF_Bank = "4" Then
                            sUnique_Id = Trim$(Mid$(sImportLineBuffer, 13, 25))
                            oFreetext = oFreetexts.Add()
                            oFreetext.Text = Mid$(sImportLineBuffer, 13, 25)
                        Else
                            If Not EmptyString(Mid$(sImportLineBuffer, 13, 25)) Then
                                sInfotext = Trim$(Mid$(sImportLineBuffer, 13, 25))
                                bInfotextExists = True
                            End If
                        End If
                        ' The amount is 18 characters at position 38. Both invoice and transferred
                        ' amounts get it, but unlike ReadAvprickning no amount-set flags are
                        ' raised here.
                        nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 38, 18))
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        bx = True
                    End If

                Case "21"

                    ' sikt/fullmakt - 16.03.2017
                    ' Header for a group of FI's
                    If bInvoiceMultiLines Or nLinesWithInvoiceInfo Then
                        bx = False
                        Exit Do
                    Else
                        bInvoiceMultiLines = True
                        bInfotextExists = False
                        If sREF_Bank = "2" Or sREF_Bank = "3" Or sREF_Bank = "4" Then
                            sUnique_Id = Trim$(Mid$(sImportLineBuffer, 13, 25))
                            oFreetext = oFreetexts.Add()
                            oFreetext.Text = Mid$(sImportLineBuffer, 13, 25)
                        Else
                            If Not EmptyString(Mid$(sImportLineBuffer, 13, 25)) Then
                                sInfotext = Trim$(Mid$(sImportLineBuffer, 13, 25))
                                bInfotextExists = True
                            End If
                        End If
                        ' Same as record "20", but the amount is negated.
                        nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 38, 18)) * -1
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        bx = True
                    End If

                Case "22"

                    '----------------------- start 07.01.2013 NEW
                    If nLinesWithInvoiceInfo <> 0 Then
                        bx = False
                        Exit Do
                    Else
                        ' The reference is cleared first, so a blank field at position 13 leaves
                        ' sUnique_Id empty rather than keeping the header's value.
                        sUnique_Id = vbNullString
                        If Not EmptyString(Mid$(sImportLineBuffer, 13, 25)) Then
                            sUnique_Id = Trim$(Mid$(sImportLineBuffer, 13, 25))
                            oFreetext = oFreetexts.Add()
                            oFreetext.Text = Mid$(sImportLineBuffer, 13, 25)
                        End If
                        ' An all-zero amount field leaves the amounts from a preceding "20"/"21"
                        ' untouched; record "23" instead sets them to zero.
                        If Mid$(sImportLineBuffer, 38, 18) <> "000000000000000000" Then
                            nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 38, 18))
                            nMON_TransferredAmount = nMON_InvoiceAmount
                            Dim tmp As String
                            tmp = Mid$(sImportLineBuffer, 38, 18)
                            ' Formats the amount as text with two decimals. For example
                            ' "000000000000012345" is stripped to "12345" and becomes "123,45",
                            ' giving a line of the form LRS(60060) & ":  123,45 / ".
                            sInfotext = RemoveLeadingCharacters(tmp, "0")
                            sInfotext = Left$(sInfotext, Len(sInfotext) - 2) & "," & VB.Right(sInfotext, 2)
                            ' oFreetext still points at the last free text added in this call, so
                            ' the amount text overwrites that line's text (one from an earlier
                            ' record); a new line is added when none was added yet or when this
                            ' record added the reference.
                            If oFreetext Is Nothing OrElse Not EmptyString(sUnique_Id) Then
                                oFreetext = oFreetexts.Add()
                            End If
                            oFreetext.Text = LRS(60060) & ":  " & sInfotext & " / "
                        Else
                        End If
                        ' Clearing the flag drops any pending infotext from a "20"/"21" read
                        ' earlier in this call; sInfotext now holds the amount text instead and is
                        ' not added again after the loop.
                        bInfotextExists = False
                        ' Must set to minus
                        nLinesWithInvoiceInfo = -1
                    End If
                    bx = True
                    '----------------------- end 07.01.2013 NEW

                Case "23"
                    '----------------------- start 07.01.2013 NEW
                    If nLinesWithInvoiceInfo <> 0 Then
                        bx = False
                        Exit Do
                    Else
                        sUnique_Id = vbNullString
                        If Not EmptyString(Mid$(sImportLineBuffer, 13, 25)) Then
                            sUnique_Id = Trim$(Mid$(sImportLineBuffer, 13, 25))
                            oFreetext = oFreetexts.Add()
                            oFreetext.Text = Mid$(sImportLineBuffer, 13, 25)
                        End If
                        If Mid$(sImportLineBuffer, 38, 18) <> "000000000000000000" Then
                            ' Negated like record "21". For example "000000000000012345" yields
                            ' -12345 and the text "-123,45".
                            nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 38, 18)) * -1
                            nMON_TransferredAmount = nMON_InvoiceAmount
                            Dim tmp As String
                            tmp = Mid$(sImportLineBuffer, 38, 18)
                            sInfotext = RemoveLeadingCharacters(tmp, "0")
                            sInfotext = "-" & Left$(sInfotext, Len(sInfotext) - 2) & "," & VB.Right(sInfotext, 2)
                            ' As in record 22, the amount text overwrites the last free text added
                            ' in this call, or goes into a new one when there is none or this
                            ' record added the reference.
                            If oFreetext Is Nothing OrElse Not EmptyString(sUnique_Id) Then
                                oFreetext = oFreetexts.Add()
                            End If
                            oFreetext.Text = LRS(60060) & ":  " & sInfotext & " / "
                        Else
                            ' An all-zero "23" explicitly zeroes both amounts, overriding any
                            ' header amount.
                            nMON_InvoiceAmount = 0
                            nMON_TransferredAmount = nMON_InvoiceAmount
                        End If
                        bInfotextExists = False
                        ' Must set to minus
                        nLinesWithInvoiceInfo = -1
                    End If
                    bx = True
                    '----------------------- end 07.01.2013 NEW

                Case "25"

                    ' Addfreetext
                    If Not EmptyString(Mid$(sImportLineBuffer, 3, 50)) Then
                        oFreetext = oFreetexts.Add
                        oFreetext.Text = Mid$(sImportLineBuffer, 3, 40)
                        If Not EmptyString(Mid$(sImportLineBuffer, 43, 10)) Then
                            oFreetext = oFreetexts.Add
                            oFreetext.Text = RTrim(Mid$(sImportLineBuffer, 43, 10))
                        End If
                    End If
                    bx = True

                ' As in ReadAvprickning, foreign-account records end the invoice unread.
                Case "26", "27"
                    ' Wrong sequence - payment to foreign account
                    Exit Do

                Case "29"
                    '  In the place we are, we stop reading, we may read the rest
                    '  if we make sure this is the end of the file

                    Exit Do

            End Select

            If bx Then
                sImportLineBuffer = ReadRecords.ReadLeverantorsbetalningarRecord(oFile)
            End If
        Loop

        ' We have previously used .REF_Own for fetching Infotext. But REF_Own is those
        'lines on the top of this class was used/checked against Invoice-id's
        '   by monopoly-invoice.
        If bInfotextExists Then
            oFreetext = oFreetexts.Add()
            oFreetext.Text = sInfotext
            bInfotextExists = False
        End If

        ReadBgMax = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Handles a single OCR record and reads no further, returning the same line it was given.
    ''' </summary>
    Private Function ReadOCR_Bankgirot() As String
        Dim sAmountString As String
        Dim oFreeText As Freetext

        ' The amount is 13 characters at position 28. A non-digit in the last place marks a signed
        ' amount, which TranslateSignedAmount decodes; otherwise Val reads it as an unsigned
        ' number.
        sAmountString = Mid$(sImportLineBuffer, 28, 13)

        If Not vbIsNumeric(VB.Right$(sAmountString, 1), "0123456789") Then
            nMON_InvoiceAmount = TranslateSignedAmount(sAmountString, BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.OCR_Bankgirot)
        Else
            nMON_InvoiceAmount = Val(sAmountString)
        End If
        nMON_TransferredAmount = nMON_InvoiceAmount
        bAmountSetInvoice = True
        bAmountSetTransferred = True
        ' With PayCode "601" the 25-character reference at position 3 is stored only as a "KID: "
        ' free-text line. For any other code it goes only to sUnique_Id and no free text is added.
        If oCargo.PayCode = "601" Then
            ' Bankgiro
            oFreeText = oFreetexts.Add
            oFreeText.Text = "KID: " & Trim$(Mid$(sImportLineBuffer, 3, 25))
        Else
            ' Plusgiro
            sUnique_Id = Trim$(Mid$(sImportLineBuffer, 3, 25))
        End If

        ReadOCR_Bankgirot = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads 940 records keyed by their first eight characters. "940SWI02" supplies the amount and
    ''' "940SWI04" adds text; any other key ends the invoice unread.
    ''' </summary>
    Private Function ReadDnBTBUKIncoming() As String
        Dim sTxt As String
        Dim bInvoiceMultiLines As Boolean
        Dim bInvoiceSubNegative As Boolean
        Dim sLine As String
        Dim oFreetext As Freetext
        Dim bContinue As Boolean

        Do

            'Fetched by response on UDLESG - KORTTILS.940 and UDLESG - STATS.940
            'First line will give us the amount and the second line provides the reference
            sTxt = Left$(sImportLineBuffer, 8)

            Select Case sTxt

                Case "940SWI02"

                    ' bInvoiceMultiLines is set after every consumed record. A "940SWI02"
                    ' therefore ends the invoice whenever anything has already been read, so the
                    ' amount record must come first.
                    If bInvoiceMultiLines Then
                        Exit Do
                    Else
                        ' The amount is 15 characters at position 104. Only bAmountSetInvoice is
                        ' raised; the transferred flag is left as it was.
                        nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 104, 15))

                        nMON_TransferredAmount = nMON_InvoiceAmount
                        bAmountSetInvoice = True
                    End If
                Case "940SWI04"

                    ' Addfreetext
                    sLine = Mid$(sImportLineBuffer, 91, 65)
                    If Len(sLine) > 0 Then
                        oFreetext = oFreetexts.Add
                        oFreetext.Text = PadRight(Left$(sLine, 32), 40, " ")
                        If Len(Trim$(Mid$(sLine, 33))) > 0 Then
                            oFreetext = oFreetexts.Add
                            oFreetext.Text = PadRight(Mid$(sLine, 33), 40, " ")
                        End If
                    End If
                Case Else

                    Exit Do
            End Select

            '  Set switch
            bInvoiceMultiLines = True

            ' The next record is always fetched after a consumed one; the loop leaves only through
            ' Exit Do, with the unread record in the buffer.
            sImportLineBuffer = ReadRecords.ReadDnBTBUKIncomingRecord(oFile)

        Loop

        ReadDnBTBUKIncoming = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads 940 records that carry no amount. A leading "940SWI02" is consumed, any later one ends
    ''' the invoice, and each "940SWI07" adds its 40 characters from position 91 as a free-text line
    ''' without any blank check.
    ''' </summary>
    Private Function ReadDnBTBWK() As String

        Dim sTxt As String
        Dim bInvoiceMultiLines As Boolean
        Dim bInvoiceSubNegative As Boolean
        Dim sLine As String
        Dim oFreetext As Freetext
        Dim bContinue As Boolean

        Do

            'Fetched by response on NEG_BT - KORTTILS.940 and NEG_BT - STATS.940

            sTxt = Left$(sImportLineBuffer, 8)

            Select Case sTxt

                Case "940SWI02"

                    ' No money in this file
                    If bInvoiceMultiLines Then
                        Exit Do
                    End If
                Case "940SWI07"

                    ' Addfreetext
                    sLine = Mid$(sImportLineBuffer, 91, 40)
                    oFreetext = oFreetexts.Add
                    oFreetext.Text = sLine

                Case Else

                    Exit Do
            End Select

            '  Set switch
            bInvoiceMultiLines = True

            sImportLineBuffer = ReadRecords.ReadDnBTBWKRecord(oFile)

        Loop

        ReadDnBTBWK = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Writes this invoice as one row built as a literal INSERT statement, then saves each free
    ''' text. Returns False when a free text reports failure and True otherwise; any error is raised
    ''' as number 999.
    ''' </summary>
    Public Function SaveData(ByVal bSQLServer As Boolean, ByRef myBBDBConnectionAccess As OleDbConnection, ByRef myBBDB_AccessCommand As OleDbCommand, ByRef bMatchedItemsOnly As Boolean, ByRef lBabelFile_ID As Integer, ByRef lBatch_ID As Integer, ByRef lPayment_ID As Integer, ByRef lMyID As Integer, ByRef bUseCommitAgainstBBDB As Boolean) As Boolean
        Dim sErrorString As String
        Dim sMySQL As String
        Dim lCounter As Integer
        Dim oFreetext As Freetext

        On Error GoTo ERR_SaveData

        sMySQL = "INSERT INTO Invoice(Company_ID, Babelfile_ID, Batch_ID, Payment_ID, "
        sMySQL = sMySQL & "Invoice_ID, StatusCode, Cancel, "
        sMySQL = sMySQL & "MON_DiscountAmount, MON_InvoiceAmount, MON_TransferredAmount, MON_AccountAmount, MON_LocalAmount, "
        sMySQL = sMySQL & "AmountSetTransferred, AmountSetInvoice, REF_Own, REF_Bank, "
        sMySQL = sMySQL & "InvoiceNo, CustomerNo, Unique_Id, STATEBANK_Code, "
        sMySQL = sMySQL & "STATEBANK_Text, STATEBANK_DATE, Extra1, MATCH_Original, "
        sMySQL = sMySQL & "MATCH_Final, MATCH_Matched, MyField, "
        sMySQL = sMySQL & "MATCH_Type, MATCH_ID, MATCH_ClientNo, MATCH_VATCode, MATCH_PartlyPaid, MATCH_ERPName, "
        sMySQL = sMySQL & "MON_CurrencyAmount, MON_Currency, Dim1, Dim2, Dim3, Dim4, Dim5, Dim6, Dim7, Dim8, Dim9, Dim10, MyField2, MyField3, "
        sMySQL = sMySQL & "BackPayment, BackPaymentAccount) "
        ' Without a profile, Company_ID 1 is used; the free texts below get "1" as well, so
        ' invoice and texts stay consistent.
        If oProfile Is Nothing Then
            sMySQL = sMySQL & "VALUES(1, " & Trim(Str(lBabelFile_ID))
        Else
            sMySQL = sMySQL & "VALUES(" & Trim(Str(oProfile.Company_ID)) & ", " & Trim(Str(lBabelFile_ID))
        End If
        sMySQL = sMySQL & ", " & Trim(Str(lBatch_ID)) & ", " & Trim(Str(lPayment_ID)) & ", " & Trim(Str(lMyID))
        ' On SQL Server, Boolean flags are written as CInt values, -1 or 0. For the other database
        ' they are written as the text that Str produces for the flag.
        If bSQLServer Then
            sMySQL = sMySQL & ", '" & Replace(sStatusCode, "'", "''") & "', " & CStr(CInt(bCancel))
        Else
            sMySQL = sMySQL & ", '" & Replace(sStatusCode, "'", "''") & "', " & Str(bCancel)
        End If
        ' Str always uses a period as decimal separator whatever the locale, and puts a leading
        ' space before non-negative numbers, which Trim removes.
        sMySQL = sMySQL & ", " & Trim(Str(nMON_DiscountAmount)) & ", " & Trim(Str(nMON_InvoiceAmount)) & ", " & Trim(Str(nMON_TransferredAmount))
        sMySQL = sMySQL & ", " & Trim(Str(nMON_AccountAmount)) & ", " & Trim(Str(nMON_LocalAmount))
        If bSQLServer Then
            sMySQL = sMySQL & ", " & CStr(CInt(bAmountSetTransferred)) & ", " & CStr(CInt(bAmountSetInvoice))
        Else
            sMySQL = sMySQL & ", " & Str(bAmountSetTransferred) & ", " & Str(bAmountSetInvoice)
        End If
        ' Text values are quoted with single quotes doubled. The reference and number fields also
        ' pass through ReplaceIllegalCharactersInString and are cut to 50, 30 or 60 characters.
        sMySQL = sMySQL & ", '" & Left(ReplaceIllegalCharactersInString(sREF_Own, False), 50) & "', '" & Left(ReplaceIllegalCharactersInString(sREF_Bank, False), 50)
        sMySQL = sMySQL & "', '" & Left(ReplaceIllegalCharactersInString(sInvoiceNo, False), 30) & "', '" & Left(ReplaceIllegalCharactersInString(sCustomerNo, False), 60)
        sMySQL = sMySQL & "', '" & Replace(Left(sUnique_Id, 30), "'", "''") & "', '" & Replace(Left(sSTATEBANK_Code, 5), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(sSTATEBANK_Text, "'", "''") & "', '" & Replace(sSTATEBANK_DATE, "'", "''")
        If bSQLServer Then
            sMySQL = sMySQL & "', '" & Replace(sExtra1, "'", "''") & "', " & CStr(CInt(bMATCH_Original))
            sMySQL = sMySQL & ", " & CStr(CInt(bMATCH_Final)) & ", " & CStr(CInt(bMATCH_Matched))
        Else
            sMySQL = sMySQL & "', '" & Replace(sExtra1, "'", "''") & "', " & Str(bMATCH_Original)
            sMySQL = sMySQL & ", " & Str(bMATCH_Final) & ", " & Str(bMATCH_Matched)
        End If
        ' The match type enumeration is written as its numeric value.
        sMySQL = sMySQL & ", '" & Replace(sMyField, "'", "''") & "', " & Trim(Str(CDbl(eMATCH_Type)))
        If bSQLServer Then
            sMySQL = sMySQL & ", '" & Replace(sMATCH_ID, "'", "''") & "', '" & Replace(sMATCH_ClientNo, "'", "''") & "', '" & Replace(sMATCH_VATCode, "'", "''") & "', " & CStr(CInt(bMATCH_PartlyPaid))
        Else
            sMySQL = sMySQL & ", '" & Replace(sMATCH_ID, "'", "''") & "', '" & Replace(sMATCH_ClientNo, "'", "''") & "', '" & Replace(sMATCH_VATCode, "'", "''") & "', " & Str(bMATCH_PartlyPaid)
        End If
        sMySQL = sMySQL & ", '" & Left(ReplaceIllegalCharactersInString(sMATCH_ERPName, False), 255) & "'"
        sMySQL = sMySQL & ", " & Trim(Str(nMON_CurrencyAmount))
        sMySQL = sMySQL & ", '" & Replace(sMON_Currency, "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sDim1, 20), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sDim2, 20), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sDim3, 20), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sDim4, 20), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sDim5, 20), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sDim6, 20), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sDim7, 20), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sDim8, 20), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sDim9, 20), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sDim10, 20), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sMyField2, 50), "'", "''")
        sMySQL = sMySQL & "', '" & Replace(Left(sMyField3, 50), "'", "''")
        If bSQLServer Then
            sMySQL = sMySQL & "', " & CStr(CInt(bBackPayment)) & ", '" & Replace(Left(sBackPaymentAccount, 35), "'", "''")
        Else
            sMySQL = sMySQL & "', " & Str(bBackPayment) & ", '" & Replace(Left(sBackPaymentAccount, 35), "'", "''")
        End If
        sMySQL = sMySQL & "')"

        ' The statement runs on the caller's command object, so it shares the caller's connection
        ' and any transaction the caller set on that command.
        myBBDB_AccessCommand.CommandText = sMySQL
        ' Anything other than exactly one inserted row raises error 14000. Because the handler is
        ' active, it arrives at ERR_SaveData and is re-raised as 999 with the SQL appended.
        If myBBDB_AccessCommand.ExecuteNonQuery() <> 1 Then
            Err.Raise(14000, "Invoice", sErrorString & vbCrLf & vbCrLf & "SQL: " & sMySQL)
        End If

        ' Each free text is saved with its 1-based position as lCounter and with lMyID as its
        ' invoice id. The loop stops at the first save returning False, whose result then becomes
        ' this function's result.
        lCounter = 0
        If Me.Freetexts.Count > 0 Then
            For Each oFreetext In Me.Freetexts
                lCounter = lCounter + 1
                If oProfile Is Nothing Then
                    SaveData = oFreetext.SaveData(bSQLServer, myBBDBConnectionAccess, myBBDB_AccessCommand, bMatchedItemsOnly, lBabelFile_ID, lBatch_ID, lPayment_ID, lMyID, lCounter, "1", bUseCommitAgainstBBDB)
                Else
                    SaveData = oFreetext.SaveData(bSQLServer, myBBDBConnectionAccess, myBBDB_AccessCommand, bMatchedItemsOnly, lBabelFile_ID, lBatch_ID, lPayment_ID, lMyID, lCounter, oProfile.Company_ID, bUseCommitAgainstBBDB)
                End If
                If Not SaveData Then
                    Exit For
                End If
            Next oFreetext
        Else
            ' An invoice without free texts counts as saved once its own row is in.
            SaveData = True
        End If

        Exit Function

' Errors already numbered 999, such as those from a nested SaveData, pass through unchanged. Any
' other error is wrapped as 999 with this statement's SQL, so callers only need to handle the one
' number.
ERR_SaveData:
        If Err.Number = 999 Then
            Err.Raise(Err.Number, Err.Source, Err.Description)
        Else
            Err.Raise(999, "Invoice", Err.Description & vbCrLf & vbCrLf & "SQL: " & sMySQL)
        End If

    End Function
    End Class
