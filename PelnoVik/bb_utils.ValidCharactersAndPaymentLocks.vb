' Filters text against a caller-chosen set of allowed characters, and manages per-payment locks
' and a company flag in the BBDB database. CheckForValidCharacters walks a string one character at
' a time. It keeps allowed characters, maps recognised accented codes to plain letters, turns all
' other characters into a space and trims the result. IsPaymentLocked both tests and takes a lock
' row in LockedPayments for the current Windows user, while IsPaymentLockedByAnotherUser only
' reads that table. Each database function opens its own DAL connection, closes it on success and
' on failure, and rethrows errors with its function name in front.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6.Support
Partial Module bb_utils

    'XNET 10.01.2012
    Public Function CheckForValidCharacters(ByVal sString As String, ByVal bAllowSmallChar As Boolean, ByVal bAllowCapitalizedChar As Boolean, ByVal bAllowNorwegianChar As Boolean, ByVal bAllowDigits As Boolean, Optional ByVal sOtherValidCharacters As String = "", Optional ByVal bAddAnEOnSpecialConversion As Boolean = False, Optional ByRef sIllegalCharactersReplaced As String = "", Optional ByRef bTransformXMLCharacters As Boolean = False) As String
        'Oppdatert fra IB_BB - All updates is done there.
        Dim sString2 As String = ""
        ' CheckForValidCharacters returns the filtered copy. sIllegalCharactersReplaced is ByRef
        ' and only ever appended to, so a caller reusing one variable across calls must clear it
        ' first. An empty input skips the loop and yields an empty string. Example with small and
        ' capital letters allowed but Norwegian letters not: code 198 followed by "ble!" gives
        ' "Able". Code 198 becomes "A", "!" becomes a space that the final Trim drops, and both
        ' rejected characters are added to sIllegalCharactersReplaced.
        Dim sLetter As String = ""
        ' Keeps the current character's code after the While block, so the replacement chain below
        ' tests the same value the allowance checks used.
        Dim nAsciViewNumber As Long
        Dim i, j As Long
        Dim bLegalChar As Boolean

        sString2 = "" 'Initialize the string holding the return value

        For i = 1 To Len(sString)
            ' Reset for each character; only an accepting rule inside the While block, or one of
            ' the XML codes below, sets it.
            bLegalChar = False
            ' While True serves as a breakable block rather than a loop: each rule that accepts
            ' the character leaves with Exit While, so later rules are skipped.
            While True
                sLetter = Mid$(sString, i, 1)
                ' For characters above 127, Asc gives a code in the current ANSI code page rather
                ' than a Unicode value, so every numeric range below is compared in that encoding.
                nAsciViewNumber = Asc(sLetter)
                If bAllowSmallChar Then
                    ' - Legal small letters;
                    If nAsciViewNumber > 96 And nAsciViewNumber < 123 Then ' small a-z
                        bLegalChar = True
                        Exit While
                    End If
                End If

                If bAllowCapitalizedChar Then
                    ' - Legal capitalized letters;
                    If nAsciViewNumber > 64 And nAsciViewNumber < 91 Then ' A-Z
                        bLegalChar = True
                        Exit While
                    End If
                End If

                If bAllowDigits Then
                    ' - Legal digits;
                    If nAsciViewNumber > 47 And nAsciViewNumber < 58 Then ' 0-9
                        bLegalChar = True
                        Exit While
                    End If
                End If

                ' These six codes are accepted only under bAllowNorwegianChar; when it is False
                ' the same codes reach the replacement chain and become a, o, a, A, O and A.
                If bAllowNorwegianChar Then 'ae, ao, aa, AE, AO, AA
                    ' - Legal Norwegian letters;
                    If nAsciViewNumber = 230 Then ' ae
                        bLegalChar = True
                        Exit While
                    ElseIf nAsciViewNumber = 248 Then ' oe
                        bLegalChar = True
                        Exit While
                    ElseIf nAsciViewNumber = 229 Then ' aa
                        bLegalChar = True
                        Exit While
                    ElseIf nAsciViewNumber = 198 Then ' AE
                        bLegalChar = True
                        Exit While
                    ElseIf nAsciViewNumber = 216 Then ' OE
                        bLegalChar = True
                        Exit While
                    ElseIf nAsciViewNumber = 197 Then ' AA
                        bLegalChar = True
                        Exit While
                    End If
                End If

                ' A space is accepted whatever the flags say, so inner spaces survive; only
                ' leading and trailing spaces are lost to the final Trim.
                If sLetter = Chr(32) Then ' add a space
                    bLegalChar = True
                    Exit While
                End If
                ' Each character of sOtherValidCharacters is one extra allowed character; an empty
                ' string adds none.
                For j = 1 To Len(sOtherValidCharacters)
                    If sLetter = Mid$(sOtherValidCharacters, j, 1) Then
                        bLegalChar = True
                        Exit For
                    End If
                Next j
                ' Needed: without it, a character rejected above would restart the While True
                ' block and loop forever on the same character.
                Exit While
            End While

            If bLegalChar Then
                sString2 = sString2 & sLetter
            Else
                ' With bTransformXMLCharacters set, the codes for ampersand, less-than,
                ' greater-than, double quote and single quote are appended unchanged and marked
                ' legal. They therefore skip the replacement chain and are not recorded in
                ' sIllegalCharactersReplaced.
                If bTransformXMLCharacters Then
                    If nAsciViewNumber = 38 Then
                        'I XML &  In XML &amp;
                        sString2 = sString2 & sLetter
                        bLegalChar = True
                    ElseIf nAsciViewNumber = 60 Then
                        'I XML <  In XML &lt;
                        sString2 = sString2 & sLetter
                        bLegalChar = True
                    ElseIf nAsciViewNumber = 62 Then
                        'I XML >  In XML &gt;
                        sString2 = sString2 & sLetter
                        bLegalChar = True

                    ElseIf nAsciViewNumber = 34 Then
                        'I XML "  In XML &quot;
                        sString2 = sString2 & sLetter
                        bLegalChar = True
                    ElseIf nAsciViewNumber = 39 Then
                        'I XML '  In XML &apos;
                        sString2 = sString2 & sLetter
                        bLegalChar = True
                    End If
                End If
                ' Replacement chain for rejected characters. Each branch appends exactly one
                ' character to the result and the rejected character to
                ' sIllegalCharactersReplaced. Before Trim, the result therefore has the input's
                ' length, and sIllegalCharactersReplaced grows by one per rejected character.
                If Not bLegalChar Then
                    ' The six Norwegian codes are tested first and map to their base vowel in the
                    ' same case.
                    If nAsciViewNumber = 230 Then
                        sString2 = sString2 & "a"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 248 Then
                        sString2 = sString2 & "o"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 229 Then
                        sString2 = sString2 & "a"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 198 Then
                        sString2 = sString2 & "A"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 216 Then
                        sString2 = sString2 & "O"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 197 Then
                        sString2 = sString2 & "A"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)

                    ElseIf nAsciViewNumber > 191 And nAsciViewNumber < 197 Then
                        ' - Legal Swedish letters;
                        If bAddAnEOnSpecialConversion Then
                            ' Codes 192 to 196 arrive here, and every path in this branch appends
                            ' "A".
                            If nAsciViewNumber > 194 And nAsciViewNumber < 197 Then
                                sString2 = sString2 & "A"
                                sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                            Else
                                sString2 = sString2 & "A"
                                sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                            End If
                        Else
                            sString2 = sString2 & "A"
                            sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                        End If
                    ElseIf nAsciViewNumber > 199 And nAsciViewNumber < 204 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "E"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber > 203 And nAsciViewNumber < 208 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "I"
                        ' Codes 200 to 203 have become "E" in the previous branch, and codes 204
                        ' to 207 become "I" here.
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber > 209 And nAsciViewNumber < 215 Then
                        ' - Legal French letters;
                        If bAddAnEOnSpecialConversion Then
                            ' Codes 210 to 214 become "O" on every path, whatever
                            ' bAddAnEOnSpecialConversion holds.
                            If nAsciViewNumber > 212 And nAsciViewNumber < 215 Then
                                sString2 = sString2 & "O"
                                sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                            Else
                                sString2 = sString2 & "O"
                                sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                            End If
                        Else
                            sString2 = sString2 & "O"
                            sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                        End If
                    ElseIf nAsciViewNumber > 216 And nAsciViewNumber < 221 Then
                        ' - Legal French letters;
                        If bAddAnEOnSpecialConversion Then
                            ' Codes 217 to 220 become "U" on every path, and code 221 becomes "Y"
                            ' in the next branch.
                            If nAsciViewNumber = 220 Then
                                sString2 = sString2 & "U"
                                sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                            Else
                                sString2 = sString2 & "U"
                                sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                            End If
                        Else
                            sString2 = sString2 & "U"
                            sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                        End If
                    ElseIf nAsciViewNumber = 221 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "Y"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)

                    ElseIf nAsciViewNumber > 223 And nAsciViewNumber < 229 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "a"
                        ' The lower-case ranges mirror the upper-case ones: 224 to 228 give "a",
                        ' 232 to 235 "e", 236 to 239 "i", 242 to 246 "o", 249 to 252 "u", and 253
                        ' and 255 "y".
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber > 231 And nAsciViewNumber < 236 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "e"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber > 235 And nAsciViewNumber < 240 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "i"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber > 241 And nAsciViewNumber < 247 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "o"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber > 248 And nAsciViewNumber < 253 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "u"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 253 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "y"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 138 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "S"
                        ' The codes below 192 are tested one by one: 138, 140, 142, 154, 156, 158
                        ' and 159 map to S, E, Z, s, e, z and Y.
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 140 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "E"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 142 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "Z"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 154 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "s"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 156 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "e"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 158 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "z"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 159 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "Y"                       ' Y Umlaut
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 199 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "C"                      ' C Cedilla
                        ' Codes 199, 209, 231 and 241 map to C, N, c and n.
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)

                    ElseIf nAsciViewNumber = 209 Then
                        ' - Legal Spanish letters;
                        sString2 = sString2 & "N"                      ' N Tilde
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 231 Then
                        ' - Legal French and Portugese letters;
                        sString2 = sString2 & "c"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    ElseIf nAsciViewNumber = 241 Then
                        ' - Legal Spanish letters;
                        sString2 = sString2 & "n"                      ' n Tilde
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)

                    ElseIf nAsciViewNumber = 255 Then
                        ' - Legal French letters;
                        sString2 = sString2 & "y"
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    Else
                        ' Every other rejected code becomes a space. This includes a plain letter
                        ' or digit whose flag is off, codes below 192 not listed above, and gap
                        ' codes such as 208, 215, 222, 223, 240, 247 and 254.
                        sString2 = sString2 & " "
                        sIllegalCharactersReplaced = sIllegalCharactersReplaced & Chr(nAsciViewNumber)
                    End If
                End If
            End If
        Next i 'loop until end of string
        ' Trim removes leading and trailing spaces, including spaces produced from rejected
        ' characters, so the returned string can be shorter than the input; inner spaces remain.
        Return sString2.Trim()
    End Function

    ''' <summary>
    ''' Checks and, if free, acquires the lock on the payment identified by the three indices under
    ''' Company_ID 1. Returns True when the existing lock row names a different BBUserID. Returns
    ''' False when the row names the current Windows user or a new row was just inserted for that
    ''' user. Because bReturnValue starts as True, a row that cannot be read or an insert that
    ''' reports failure also yields True.
    ''' </summary>
    Public Function IsPaymentLocked(ByRef lBabelFileIndex As Int32, ByRef lBatchIndex As Int32, ByRef lPaymentIndex As Int32, ByRef bManMatchFromERP As Boolean) As Boolean
        ' returns True if payment is locked by another user, False if it is locked by this user or has been locked now
        Dim dbProfile As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = True
        Dim sCompany_ID As String, sMachine_ID As String, sUserID As String

        Try

            sCompany_ID = "1"
            sMachine_ID = "0"
            ' The lock owner is the Windows user name from the environment, so two sessions under
            ' the same account share one lock.
            sUserID = Environ("Username")

            ' Each call opens its own connection; it is closed at the end on success, or in the
            ' Catch before the rethrow.
            dbProfile = New valdeNia.DAL
            dbProfile.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If dbProfile.ConnectToDB() = False Then
                Throw New System.Exception(dbProfile.ErrorMessage) '?
            End If

            ' The indices are integers written with ToString and need no quoting; Company_ID is
            ' fixed at 1 in this function.
            sSQL = "SELECT BBUserID FROM LockedPayments WHERE "
            sSQL = sSQL & "Company_ID=" & sCompany_ID & " AND "
            sSQL = sSQL & "BabelFileIndex=" & lBabelFileIndex.ToString & " AND "
            sSQL = sSQL & "BatchIndex=" & lBatchIndex.ToString & " AND "
            sSQL = sSQL & "PaymentIndex=" & lPaymentIndex.ToString

            dbProfile.SQL = sSQL

            If dbProfile.Reader_Execute Then
                If dbProfile.Reader_HasRows Then
                    'Payment locked
                    If dbProfile.Reader_ReadRecord Then
                        ' Only the first row read is compared. A matching owner means this user
                        ' already holds the lock, so the caller gets False and may proceed.
                        If dbProfile.Reader_GetString("BBUserID", True) = sUserID Then
                            bReturnValue = False
                        Else
                            bReturnValue = True
                        End If
                    End If
                Else
                    'Not locked yet, then lock it
                    sSQL = "INSERT INTO LockedPayments (Company_ID, BabelFileIndex, BatchIndex, PaymentIndex, MachineID, BBUserID, InDate, InTime) "
                    sSQL = sSQL & " VALUES("
                    sSQL = sSQL & sCompany_ID
                    ' Str puts a leading space before non-negative numbers, which Trim removes. In
                    ' the user name, single quotes are doubled so the name fits inside the SQL
                    ' string literal.
                    sSQL = sSQL & " ," & Trim(Str(lBabelFileIndex))
                    sSQL = sSQL & " ," & Trim(Str(lBatchIndex))
                    sSQL = sSQL & " ," & Trim(Str(lPaymentIndex))
                    sSQL = sSQL & " ,'" & sMachine_ID
                    sSQL = sSQL & "' ,'" & Replace(sUserID, "'", "''")
                    ' InDate is the year followed by month and day, each passed through LTrim to
                    ' drop Str's leading space and then through PadLeft with width 2 and "0".
                    sSQL = sSQL & "' ,'" & LTrim(Str(Year(Now))) & PadLeft(LTrim(Str(Month(Now))), 2, "0") & PadLeft(LTrim(Str(Microsoft.VisualBasic.Day(Now))), 2, "0")
                    ' InTime is the current time of day formatted with the VB6 pattern "HH:MM:SS".
                    sSQL = sSQL & "' ,'" & LTrim(VB6.Format(TimeOfDay, "HH:MM:SS"))
                    sSQL = sSQL & "')"

                    dbProfile.SQL = sSQL
                    ' Only a successful insert clears the default True; if ExecuteNonQuery reports
                    ' failure, the payment is reported as locked.
                    If dbProfile.ExecuteNonQuery() Then
                        bReturnValue = False
                    End If
                End If
            Else
                ' A failed SELECT raises the text of LRSCommon(45002) followed by the DAL's error
                ' message.
                Throw New System.Exception(LRSCommon(45002) & dbProfile.ErrorMessage)
            End If


        Catch ex As System.Exception

            ' Closes the connection before rethrowing. The new exception carries only the message
            ' with the function name in front, not the original exception.
            If Not dbProfile Is Nothing Then
                dbProfile.Close()
                dbProfile = Nothing
            End If

            Throw New Exception("Function: IsPaymentLocked" & vbCrLf & ex.Message)
        Finally

        End Try

        ' Reached only when no exception occurred, because the Catch always rethrows.
        If Not dbProfile Is Nothing Then
            dbProfile.Close()
            dbProfile = Nothing
        End If

        IsPaymentLocked = bReturnValue

    End Function

    ''' <summary>
    ''' Read-only companion to IsPaymentLocked that never inserts a lock. The query excludes rows
    ''' owned by the current Windows user, so any returned row means another user holds the lock and
    ''' yields True. No lock, or a lock held by this user, yields False.
    ''' </summary>
    Public Function IsPaymentLockedByAnotherUser(ByRef lBabelFileIndex As Int32, ByRef lBatchIndex As Int32, ByRef lPaymentIndex As Int32, ByRef bManMatchFromERP As Boolean) As Boolean
        ' returns false if payment is locked by this or no users, true if locked by other user

        Dim dbProfile As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = False
        Dim sCompany_ID As String = "", sUserID As String = ""

        Try

            sCompany_ID = "1"
            sUserID = Environ("Username")

            dbProfile = New valdeNia.DAL
            dbProfile.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If dbProfile.ConnectToDB() = False Then
                Throw New System.Exception(dbProfile.ErrorMessage) '?
            End If

            sSQL = "SELECT * FROM LockedPayments WHERE "
            sSQL = sSQL & "Company_ID=" & sCompany_ID & " AND "
            sSQL = sSQL & "BabelFileIndex=" & lBabelFileIndex.ToString & " AND "
            sSQL = sSQL & "BatchIndex=" & lBatchIndex.ToString & " AND "
            sSQL = sSQL & "PaymentIndex=" & lPaymentIndex.ToString & " AND "
            ' The inequality on BBUserID does the ownership test in SQL, with single quotes in the
            ' user name doubled as in IsPaymentLocked.
            sSQL = sSQL & "BBUserID<>'" & Replace(sUserID, "'", "''") & "'"

            dbProfile.SQL = sSQL

            If dbProfile.Reader_Execute Then
                If dbProfile.Reader_HasRows Then
                    'locked by anotheruser
                    bReturnValue = True

                Else
                    bReturnValue = False
                End If
            Else
                ' As in IsPaymentLocked, a failed SELECT is raised with the LRSCommon(45002) text
                ' in front of the DAL message.
                Throw New System.Exception(LRSCommon(45002) & dbProfile.ErrorMessage)
            End If


        Catch ex As Exception

            ' Closes the connection before rethrowing with the function name added to the message.
            If Not dbProfile Is Nothing Then
                dbProfile.Close()
                dbProfile = Nothing
            End If

            Throw New Exception("Function: IsPaymentLockedBuAnotherUser" & vbCrLf & ex.Message)
        Finally

        End Try

        ' Normal-path cleanup, reached only when no exception occurred.
        If Not dbProfile Is Nothing Then
            dbProfile.Close()
            dbProfile = Nothing
        End If

        IsPaymentLockedByAnotherUser = bReturnValue

    End Function
    ''' <summary>
    ''' Reads OmittedReportInProgress from the Company row for iCompany_ID. bReturnValue starts as
    ''' True, so a company with no row is reported as in progress. If several rows match, the value
    ''' of the last row read is returned.
    ''' </summary>
    Public Function IsFunctionPrintOmittedInProgress(ByRef iCompany_ID As Short) As Boolean
        Dim dbProfile As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = True

        Try

            dbProfile = New valdeNia.DAL
            dbProfile.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If dbProfile.ConnectToDB() = False Then
                Throw New System.Exception(dbProfile.ErrorMessage) '?
            End If

            sSQL = "SELECT OmittedReportInProgress FROM Company WHERE "
            sSQL = sSQL & "Company_ID = " & iCompany_ID.ToString

            dbProfile.SQL = sSQL

            If dbProfile.Reader_Execute Then
                While dbProfile.Reader_ReadRecord

                    ' CBool on the text accepts "True" or "False" and numeric text, where any
                    ' nonzero number gives True. Any other text raises an exception, which the
                    ' Catch wraps with the function name.
                    bReturnValue = CBool(dbProfile.Reader_GetString("OmittedReportInProgress", True))
                End While
            Else
                Throw New System.Exception(LRSCommon(45002) & dbProfile.ErrorMessage)
            End If


        Catch ex As Exception

            ' Closes the connection before the wrapped rethrow, so a failed read or conversion
            ' does not leave it open.
            If Not dbProfile Is Nothing Then
                dbProfile.Close()
                dbProfile = Nothing
            End If

            Throw New Exception("Function: IsFunctionPrintOmittedInProgress" & vbCrLf & ex.Message)
        Finally

        End Try

        ' Normal-path cleanup, reached only when the read and the conversion succeeded.
        If Not dbProfile Is Nothing Then
            dbProfile.Close()
            dbProfile = Nothing
        End If

        IsFunctionPrintOmittedInProgress = bReturnValue

    End Function

End Module
