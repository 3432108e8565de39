' Helpers for payment matching. One method writes a matching note to a single payment row through
' OleDb; the others parse the payment's free text. FindAmountInText reads a signed amount around a
' separator position and returns a type digit followed by the amount in hundredths. FindLinetype
' uses the line numbers where invoices were found to work out how many lines belong above and
' below each invoice, and CheckAllLines confirms a guessed offset across every invoice.
' SplitOnFreetext takes those before and after counts and builds one new invoice for each found
' invoice, copying that invoice's share of the free text.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Partial Public Class Payment
    ''' <summary>
    ''' Sets Match_Note on the Payment row identified by the three IDs. It returns True only when
    ''' exactly one row changed. On any failure it closes the connection, fills sMATCH_ErrorText
    ''' from LRS texts and returns bReturnValue, which keeps its default False.
    ''' </summary>
    Public Function Match_SaveNote(ByVal sTxt As String, ByVal lBabelFile_ID As Long, ByRef lBatch_ID As Long, ByRef lPayment_ID As Long) As Boolean
        Dim sError As String
        Dim bReturnValue As Boolean
        Dim sMySQL As String
        Dim myOLEDBConn As New OleDbConnection
        Dim myOLEDBCommand As OleDbCommand = Nothing
        Dim sConnectionString As String = ""
        Dim bUseSQLServer As Boolean

        ' Every failure below jumps to errorMatch_Save, including the Err.Raise for a wrong row
        ' count, so cleanup and error text are built in one place.
        On Error GoTo errorMatch_Save

        bUseSQLServer = bb_utils.BB_UseSQLServer()
        sConnectionString = bb_utils.FindBBConnectionString(True)

        myOLEDBConn = New OleDbConnection(sConnectionString)
        myOLEDBConn.Open()
        myOLEDBCommand = myOLEDBConn.CreateCommand()
        myOLEDBCommand.CommandType = CommandType.Text
        myOLEDBCommand.Connection = myOLEDBConn

        ' The IDs are concatenated into the SQL. Str puts a leading space before non-negative
        ' numbers and Trim$ removes it, so 42 becomes "42", not " 42". Only the note goes through
        ' a parameter, bound by position to the single ? placeholder, so quotes in the note need
        ' no escaping.
        sMySQL = "UPDATE Payment SET Match_Note = ? WHERE BabelFile_ID = " & Trim$(Str(lBabelFile_ID)) & " AND Batch_ID = " & Trim$(Str(lBatch_ID)) & " AND Payment_ID = " & Trim$(Str(lPayment_ID))
        myOLEDBCommand.CommandText = sMySQL
        ' If turns Nothing into an empty string, so the placeholder always gets a value.
        myOLEDBCommand.Parameters.AddWithValue("Match_Note", If(sTxt, ""))

        ' Both zero rows (no such payment) and several rows count as failure. Raising 14000 goes
        ' to the handler, which reports this method's name as the source because the number is not
        ' 999.
        If myOLEDBCommand.ExecuteNonQuery() <> 1 Then
            Err.Raise(14000, "Payment.Match_SaveNote", sError & vbCrLf & vbCrLf & "SQL: " & sMySQL)
        End If

        ' Normal-path cleanup; the handler repeats it.
        If Not myOLEDBCommand Is Nothing Then
            myOLEDBCommand.Dispose()
            myOLEDBCommand = Nothing
        End If
        myOLEDBConn.Close()
        myOLEDBConn.Dispose()
        myOLEDBConn = Nothing

        Match_SaveNote = True

        Exit Function

' The connection object exists from its declaration, so Close and Dispose here still run when the
' failure came before Open.
errorMatch_Save:
        If Not myOLEDBCommand Is Nothing Then
            myOLEDBCommand.Dispose()
            myOLEDBCommand = Nothing
        End If
        myOLEDBConn.Close()
        myOLEDBConn.Dispose()
        myOLEDBConn = Nothing

        sMATCH_ErrorText = LRS(14001, LRS(14010)) & vbCrLf & vbCrLf
        ' Error 999 keeps the Source given by whoever raised it. Any other number, including 14000
        ' raised above, is reported as coming from this method.
        If Err.Number = 999 Then
            sMATCH_ErrorText = sMATCH_ErrorText & LRS(14002) & Err.Source & vbCrLf
        Else
            sMATCH_ErrorText = sMATCH_ErrorText & LRS(14002) & "Payment.Match_SaveNote" & vbCrLf
        End If
        sMATCH_ErrorText = sMATCH_ErrorText & LRS(14003) & Err.Description

        Match_SaveNote = bReturnValue

    End Function
    ''' <summary>
    ''' Reads the number around iPosition, normally the decimal separator: digits to its left form
    ''' the integer part and digits to its right the decimals. The result is a type digit followed
    ''' by the amount in hundredths. The digit is 2 for a minus sign or for KREDIT or KR.NOTA in the
    ''' text, 1 for DEBET or FAKTURA, otherwise 0. The result is "ERROR" when the value cannot be
    ''' used.
    ''' </summary>
    Private Function FindAmountInText(ByRef sText As String, ByRef sCharacter As String, ByRef iPosition As Short) As String
        Dim iCharacterCounter As Short
        Dim iDecimalsCounter As Short
        Dim iCounterOnOff As Short
        Dim sTest As String
        Dim sTempAmount As String = ""

        On Error GoTo errFindAmountInText

        ' Will find amounts in a text:
        ' - Will find integers to the left of the decimalsign and
        '   to the right of the decimalsign, and make a total amount
        iCounterOnOff = 0
        ' iCharacterCounter steps left from iPosition - 1 and iDecimalsCounter steps right.
        ' iCounterOnOff is 0 while reading the integer part, 1 while reading decimals and 2 when
        ' done.
        iCharacterCounter = 1
        iDecimalsCounter = 0
        Do Until iCounterOnOff = 2
            ' In state 0 iDecimalsCounter is 0, so this reads leftwards. Once state 1 starts,
            ' iCharacterCounter is 0, so it reads at iPosition + iDecimalsCounter.
            sTest = Mid$(sText, iPosition - iCharacterCounter + iDecimalsCounter, 1)
            If IsNumeric(sTest) Then
                If iCounterOnOff = 0 Then
                    ' Digits found going left are prepended, so they keep their order in the text.
                    sTempAmount = sTest & sTempAmount
                    iCharacterCounter = iCharacterCounter + 1
                Else
                    sTempAmount = sTempAmount & sTest
                    iDecimalsCounter = iDecimalsCounter + 1
                End If
            Else
                Select Case sTest
                    ' Dots and commas are skipped on both sides. Example: "1.234,50" with
                    ' iPosition on the comma reads 4, 3, 2, skips the dot, reads 1, and gives 1234
                    ' and 50.
                    Case ".", ","
                        If iCounterOnOff = 0 Then
                            iCharacterCounter = iCharacterCounter + 1
                        Else
                            iDecimalsCounter = iDecimalsCounter + 1
                        End If
                    ' A minus goes to the front and ends the current part. When it ends the
                    ' integer part, iDecimalsCounter is still 0, so the next read is iPosition
                    ' itself, which is skipped if it is a dot or comma. Example: "-50.5 " gives
                    ' -505.
                    Case "-"
                        sTempAmount = "-" & sTempAmount
                        If iCounterOnOff = 0 Then
                            iCharacterCounter = 0
                        End If
                        iCounterOnOff = iCounterOnOff + 1
                    ' Any other character ends the current part; this includes the empty string
                    ' Mid$ returns past the end of the text. Leaving state 0 this way sets
                    ' iDecimalsCounter to 1, so decimals start at iPosition + 1.
                    Case Else
                        If iCounterOnOff = 0 Then
                            iCharacterCounter = 0
                            iDecimalsCounter = 1
                        End If
                        iCounterOnOff = iCounterOnOff + 1
                End Select
            End If
        Loop
        ' iDecimalsCounter ends one above the count of decimal digits read, and the padding brings
        ' the value to two decimals. 0 or 1 means no decimals, so 00 is added; 2 means one
        ' decimal, so 0 is added; 3 means two, so nothing is added. Example: "sum 123,45 kr" reads
        ' 12345 with the counter at 3.
        If iDecimalsCounter < 2 Then
            sTempAmount = sTempAmount & "00"
        ElseIf iDecimalsCounter = 2 Then
            sTempAmount = sTempAmount & "0"
        End If
        If Left(sTempAmount, 1) = "-" Then
            ' For a negative value, the digits after the minus pass through
            ' RemoveLeadingCharacters with "0" before the sign is turned into the type digit.
            sTempAmount = "-" & RemoveLeadingCharacters(Mid(sTempAmount, 2), "0")
        End If
        ' A minus sign wins over the keywords and becomes type digit 2. Without one, the keywords
        ' are tested in this order, so text holding both DEBET and KREDIT gets 1. Example: 12345
        ' with no keyword becomes 012345.
        If Left(sTempAmount, 1) = "-" Then
            sTempAmount = "2" & Mid(sTempAmount, 2)
        Else
            If InStr(1, UCase(sText), "DEBET") Then
                sTempAmount = "1" & sTempAmount
            Else
                If InStr(1, UCase(sText), "FAKTURA") Then
                    sTempAmount = "1" & sTempAmount
                Else
                    If InStr(1, UCase(sText), "KREDIT") Then
                        sTempAmount = "2" & sTempAmount
                    Else
                        If InStr(1, UCase(sText), "KR.NOTA") Then
                            sTempAmount = "2" & sTempAmount
                        Else
                            sTempAmount = "0" & sTempAmount
                        End If
                    End If
                End If
            End If
        End If
        ' The result becomes ERROR if it is longer than 12 characters including the type digit, or
        ' if more than two decimal places were read (counter above 3).
        If Len(sTempAmount) > 12 Then
            sTempAmount = "ERROR"
        Else
            If iDecimalsCounter > 3 Then
                sTempAmount = "ERROR"
            ElseIf Not RunTime() Then
                If Left(sTempAmount, 2) = "0-" Then
                    sTempAmount = "ERROR"
                    FindAmountInText = "ERROR"
                    Exit Function
                ElseIf CDbl(sTempAmount) = 0 Then
                End If
            Else
                If CDbl(sTempAmount) = 0 Then
                End If
            End If
        End If

        FindAmountInText = sTempAmount

        Exit Function

' Any runtime error returns ERROR instead of being passed to the caller.
errFindAmountInText:
        FindAmountInText = "ERROR"
        Exit Function

    End Function
    ''' <summary>
    ''' Row 0 of aInvoices is read as the 1-based free text line where each invoice, one per column,
    ''' was found; these lines must be evenly spaced. The return value is the count of free text
    ''' lines beyond iLinesPerInvoice times the invoice count (0, 1 or 2), or 99 when spacing,
    ''' counts or line lengths don't fit. The layout goes back through iLinesBefore and iLinesAfter,
    ''' the lines taken above and below each invoice's own line.
    ''' </summary>
    Private Function FindLinetype(ByRef aInvoices(,) As Integer, ByRef oInvoice As valdeNia.Invoice, ByRef iLinesPerInvoice As Short, ByRef iLinesBefore As Short, ByRef iLinesAfter As Short) As Short
        ' Returns: Linetype
        ' 0: Invoice and freetext above (else Remittance info)
        ' 1: Invoice and freetext below
        ' 2: Invoice and Freetext above and below
        ' 99: Can't find type
        ' ------------------------------------------------------
        Dim i As Integer
        Dim iFirstLine As Short
        Dim iLastLine As Short
        Dim iTempLinesBefore As Short
        Dim iTempLinesAfter As Short
        Dim bLinesPerInvoiceConsistent As Boolean

        On Error GoTo ErrorFindLinetype

        bLinesPerInvoiceConsistent = True
        iFirstLine = aInvoices(0, 0)
        iLastLine = aInvoices(0, 1)
        iLinesPerInvoice = iLastLine - iFirstLine

        ' Test that linesperinvoice is the same on all invoices in this payment
        For i = 1 To UBound(aInvoices, 2) Step 1
            ' Every pair of consecutive invoices must be exactly iLinesPerInvoice apart; a single
            ' different gap gives 99.
            If aInvoices(0, i) - aInvoices(0, i - 1) <> iLinesPerInvoice Then
                bLinesPerInvoiceConsistent = False
                Exit For
            End If
        Next i

        If Not bLinesPerInvoiceConsistent Then
            FindLinetype = 99
            Exit Function
        End If

        ' General, check difference between number of freetext lines and (iLinesPerInvoice * Number of invoices)

        Select Case oInvoice.Freetexts.Count - (iLinesPerInvoice * (UBound(aInvoices, 2) + 1))

            Case 0

                ' Ok, number of lines is divisible with the number of invoices

                FindLinetype = 0
                iLinesBefore = iFirstLine - 1
                iLinesAfter = iLinesPerInvoice - iFirstLine

            ' One surplus line. The sub-branches use the first invoice's position to decide how
            ' many lines above it belong to it. Only 99 overrides the returned 1.
            Case 1

                ' Difference of 1 line

                FindLinetype = 1

                ' With one line per invoice, only the invoice line itself is taken.
                If iLinesPerInvoice = 1 Then
                    iLinesBefore = 0
                    iLinesAfter = 0
                    iTempLinesBefore = iFirstLine - 1
                    iTempLinesAfter = oInvoice.Freetexts.Count - aInvoices(0, UBound(aInvoices, 2))
                ElseIf iFirstLine = 1 Then
                    iLinesBefore = 0
                    iLinesAfter = iLastLine - iFirstLine
                    iTempLinesBefore = 0
                    iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                ElseIf iFirstLine = 2 Then
                    If Len(Trim(oInvoice.Freetexts(1).Text)) = Len(Trim(oInvoice.Freetexts(aInvoices(0, 1) - 1).Text)) Then
                        ' Possibly LineType 2
                        ' -----------------------
                        If CheckAllLines(aInvoices, oInvoice, -1) Then
                            ' LineType 2
                            iLinesBefore = 1
                            iLinesAfter = (iLastLine - iFirstLine) - iLinesBefore - 1
                            iTempLinesBefore = 0
                            iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                        Else
                            ' Mixed LineTypes in this array of invoices
                            FindLinetype = 99
                            Exit Function
                        End If
                    ElseIf Len(Trim(oInvoice.Freetexts(3).Text)) = Len(Trim(oInvoice.Freetexts(aInvoices(0, 1) + 1).Text)) Then
                        ' Possibly LineType 0
                        ' -----------------------
                        If CheckAllLines(aInvoices, oInvoice, +1) Then
                            ' Linetype 0: Invoice and freetext above
                            iLinesBefore = 0
                            iLinesAfter = (iLastLine - iFirstLine) - 1
                            iTempLinesBefore = 1
                            iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                        Else
                            ' Mixed LineTypes in this array of invoices
                            FindLinetype = 99
                            Exit Function
                        End If
                    End If
                ElseIf iFirstLine = 3 And iLinesPerInvoice > 2 Then
                    If Len(oInvoice.Freetexts(1)) = Len(oInvoice.Freetexts(aInvoices(0, 1) - 2)) Then
                        ' LineType 2
                        If CheckAllLines(aInvoices, oInvoice, -2) Then
                            iLinesBefore = 2
                            iLinesAfter = (iLastLine - iFirstLine) - iLinesBefore - 1
                            iTempLinesBefore = 0
                            iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                        Else
                            ' Mixed LineTypes in this array of invoices
                            FindLinetype = 99
                            Exit Function
                        End If
                    ElseIf Len(oInvoice.Freetexts(2)) = Len(oInvoice.Freetexts(aInvoices(0, 1) - 1)) Then
                        ' LineType 2
                        If CheckAllLines(aInvoices, oInvoice, -1) Then
                            iLinesBefore = 1
                            iLinesAfter = (iLastLine - iFirstLine) - iLinesBefore - 1
                            iTempLinesBefore = 1
                            iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                        Else
                            ' Mixed LineTypes in this array of invoices
                            FindLinetype = 99
                            Exit Function
                        End If
                    ElseIf Len(oInvoice.Freetexts(4)) = Len(oInvoice.Freetexts(aInvoices(0, 1) + 1)) Then
                        ' LineType 0
                        If CheckAllLines(aInvoices, oInvoice, +1) Then
                            iLinesBefore = 0
                            iLinesAfter = (iLastLine - iFirstLine) - 1
                            iTempLinesBefore = 2
                            iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                        Else
                            ' Mixed LineTypes in this array of invoices
                            FindLinetype = 99
                            Exit Function
                        End If
                    End If
                Else
                    ' Can't find which type, error
                    FindLinetype = 99
                    Exit Function
                End If

            Case 2

                ' 2 Extra Freetext lines totally
                ' ------------------------------
                ' Examples:
                ' - 2 freetextlines above or below the invoice (LineType 0, 1 or 2)
                ' - 1 freetextline above and below the invoice (LineType 2)

                FindLinetype = 2

                If iLinesPerInvoice = 1 Then
                    iLinesBefore = 0
                    iLinesAfter = 0
                    iTempLinesBefore = iFirstLine - 1
                    iTempLinesAfter = oInvoice.Freetexts.Count - aInvoices(0, UBound(aInvoices, 2))
                ElseIf iFirstLine = 1 Then
                    iLinesBefore = 0
                    iLinesAfter = (iLastLine - iFirstLine) - 1
                    iTempLinesBefore = 0
                    iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                ElseIf iFirstLine = 2 Then
                    If Len(oInvoice.Freetexts(1)) = Len(oInvoice.Freetexts(aInvoices(0, 1) - 1)) Then
                        ' LineType 2
                        If CheckAllLines(aInvoices, oInvoice, -1) Then
                            iLinesBefore = 1
                            iLinesAfter = (iLastLine - iFirstLine) - iLinesBefore - 1
                            iTempLinesBefore = 0
                            iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                        Else
                            ' Mixed LineTypes in this array of invoices
                            FindLinetype = 99
                            Exit Function
                        End If
                    ElseIf Len(oInvoice.Freetexts(3)) = Len(oInvoice.Freetexts(aInvoices(0, 1) + 1)) Then
                        ' LineType 0
                        If CheckAllLines(aInvoices, oInvoice, +1) Then
                            iLinesBefore = 0
                            iLinesAfter = (iLastLine - iFirstLine) - 1
                            iTempLinesBefore = 1
                            iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                        Else
                            ' Mixed LineTypes in this array of invoices
                            FindLinetype = 99
                            Exit Function
                        End If
                    End If

                ElseIf iFirstLine = 3 And aInvoices(0, 0) > 2 Then

                    If Len(Trim$(oInvoice.Freetexts(1).Text)) = Len(Trim$(oInvoice.Freetexts(aInvoices(0, 1) - 2).Text)) And aInvoices(0, 0) <> 3 Then
                        ' LineType 2
                        If CheckAllLines(aInvoices, oInvoice, -2) Then
                            iLinesBefore = 2
                            iLinesAfter = (iLastLine - iFirstLine) - iLinesBefore - 1
                            iTempLinesBefore = 0
                            iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                        Else
                            ' Mixed LineTypes in this array of invoices
                            FindLinetype = 99
                            Exit Function
                        End If
                    ElseIf Len(Trim$(oInvoice.Freetexts(2).Text)) = Len(Trim$(oInvoice.Freetexts(aInvoices(0, 1) - 1).Text)) And aInvoices(0, 0) <> 4 Then
                        ' LineType 2
                        If CheckAllLines(aInvoices, oInvoice, -1) Then
                            iLinesBefore = 1
                            iLinesAfter = (iLastLine - iFirstLine) - iLinesBefore - 1
                            iTempLinesBefore = 1
                            iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                        Else
                            ' Mixed LineTypes in this array of invoices
                            FindLinetype = 99
                            Exit Function
                        End If
                    ElseIf Len(Trim$(oInvoice.Freetexts(4).Text)) = Len(Trim$(oInvoice.Freetexts(aInvoices(0, 1) + 1).Text)) Then
                        ' LineType 0
                        If CheckAllLines(aInvoices, oInvoice, +1) Then
                            iLinesBefore = 0
                            iLinesAfter = (iLastLine - iFirstLine) - 1
                            iTempLinesBefore = 2
                            iTempLinesAfter = oInvoice.Freetexts.Count - (aInvoices(0, UBound(aInvoices, 2)) + iLinesAfter)
                        Else
                            ' Mixed LineTypes in this array of invoices
                            FindLinetype = 99
                            Exit Function
                        End If
                    End If
                Else
                    ' Can't find which type, error
                    FindLinetype = 99
                    Exit Function
                End If

            ' Three or more surplus lines, or fewer lines than the blocks need (a negative
            ' difference), cannot be placed.
            Case Else
                FindLinetype = 99

        End Select

        Exit Function

' Any runtime error, for instance an index past the free texts or the array, is reported as 99.
ErrorFindLinetype:
        FindLinetype = 99

    End Function
    ''' <summary>
    ''' Confirms a guessed layout: for each pair of consecutive invoices, the free texts
    ''' iLineToCheck lines away from their invoice lines must have the same untrimmed length. It
    ''' returns True when all pairs match, including a single invoice where no pair exists. It
    ''' returns False on the first mismatch or if reading a line raises an error.
    ''' </summary>
    Private Function CheckAllLines(ByRef aInvoices(,) As Integer, ByRef oInvoice As valdeNia.Invoice, ByRef iLineToCheck As Short) As Boolean
        Dim i As Integer
        Dim bCheckAllLines As Boolean

        On Error GoTo CheckAllLines_Error

        bCheckAllLines = True

        For i = 1 To UBound(aInvoices, 2) Step 1
            If Len(oInvoice.Freetexts(aInvoices(0, i - 1) + iLineToCheck).Text) <> Len(oInvoice.Freetexts(aInvoices(0, i) + iLineToCheck).Text) Then
                bCheckAllLines = False
                Exit For
            End If
        Next i

        CheckAllLines = bCheckAllLines

        Exit Function

CheckAllLines_Error:
        CheckAllLines = False
        Exit Function

    End Function
    ''' <summary>
    ''' Adds one invoice to Me.Invoices for each column of aInvoices, copying format, profile and
    ''' references from the original. Each takes the qualifier 1 free texts in its window:
    ''' iLinesBefore lines above its line, the line itself, and iLinesAfter lines below. Returns
    ''' True when every invoice was built; invoices added before a failure stay in the collection.
    ''' </summary>
    Private Function SplitOnFreetext(ByRef aInvoices(,) As Integer, ByRef oInvoiceOriginal As valdeNia.Invoice, ByRef iLinesBefore As Short, ByRef iLinesAfter As Short) As Boolean

        Dim iCounter As Integer
        Dim oInvoiceLocal As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim oNewFreetext As valdeNia.Freetext
        Dim iOriginalInvoicelineCounter As Short

        On Error GoTo ERR_SplitOnFreetext

        iOriginalInvoicelineCounter = 0
        For iCounter = 0 To UBound(aInvoices, 2)
            ' Add new invoice into current payment
            oInvoiceLocal = Me.Invoices.Add()
            oInvoiceLocal.ImportFormat = oInvoiceOriginal.ImportFormat
            oInvoiceLocal.VB_Profile = oInvoiceOriginal.VB_Profile
            ' The split invoices start out unmatched.
            oInvoiceLocal.MATCH_Original = False
            oInvoiceLocal.MATCH_Final = False
            oInvoiceLocal.MATCH_Matched = False
            ' Set invoiceamount to amount of current invoice
            oInvoiceLocal.MON_TransferredAmount = aInvoices(2, iCounter)
            oInvoiceLocal.MON_InvoiceAmount = aInvoices(2, iCounter)
            oInvoiceLocal.REF_Bank = oInvoiceOriginal.REF_Bank
            oInvoiceLocal.REF_Own = oInvoiceOriginal.REF_Own
            ' State bank code and text are copied only when sPayType is I.
            If sPayType = "I" Then
                oInvoiceLocal.STATEBANK_Code = oInvoiceOriginal.STATEBANK_Code
                oInvoiceLocal.STATEBANK_Text = oInvoiceOriginal.STATEBANK_Text
            End If

            ' Loop through all freetextlines before, and add them
            ' ----------------------------------------------------
            Do While iOriginalInvoicelineCounter <> aInvoices(0, iCounter)
                iOriginalInvoicelineCounter = iOriginalInvoicelineCounter + 1
                ' Lines before the invoice are copied only within iLinesBefore of the invoice
                ' line. The invoice line itself also passes this test.
                If aInvoices(0, iCounter) - iLinesBefore <= iOriginalInvoicelineCounter Then
                    oFreetext = oInvoiceOriginal.Freetexts(iOriginalInvoicelineCounter)
                    ' Only qualifier 1 lines become free text on the new invoice; all others are
                    ' dropped.
                    If oFreetext.Qualifier = 1 Then
                        oNewFreetext = oInvoiceLocal.Freetexts.Add
                        oNewFreetext.Qualifier = 1
                        oNewFreetext.Text = oFreetext.Text
                    Else
                        ' Ignore invoice or REMIT info
                    End If
                End If
            Loop

            ' Loop through later(appended) freetextlines
            ' ------------------------------------------
            If iOriginalInvoicelineCounter > aInvoices(0, iCounter) + iLinesAfter Then
                ' This means there is overlapping between this invoice and the next one
                ' Stop processing. This kind of overlapping should never occur.
                ' Return false to tell calling procedure to ignore overlapped lines
                SplitOnFreetext = False
                Exit Function
            End If
            ' Takes the lines after the invoice line up to iLinesAfter, leaving the counter at the
            ' end of this window for the next invoice.
            Do While iOriginalInvoicelineCounter <> aInvoices(0, iCounter) + iLinesAfter
                iOriginalInvoicelineCounter = iOriginalInvoicelineCounter + 1
                oFreetext = oInvoiceOriginal.Freetexts(iOriginalInvoicelineCounter)
                If oFreetext.Qualifier = 1 Then
                    oNewFreetext = oInvoiceLocal.Freetexts.Add
                    oNewFreetext.Qualifier = 1
                    oNewFreetext.Text = oFreetext.Text
                Else
                    ' Ignore invoice or REMIT info
                End If
            Loop

        Next iCounter

        SplitOnFreetext = True

        Exit Function

' Any runtime error, such as reading a free text past the end, returns False.
ERR_SplitOnFreetext:
        SplitOnFreetext = False
        Exit Function

    End Function

End Class
