' Loads autobooking rules into a string matrix, checks that the final invoice matches of each
' payment add up, and reads or updates status fields in the FileSetup, BabelFile and Company
' tables. Autobooking rules come either from the Autobook tables of the BB database or from named
' queries against an ERP database. Both loaders use the same 21-position row layout, so callers
' can handle either source the same way. Each database function opens its own DAL connection, runs
' its SQL, and closes the connection on the normal path and in the Catch, where the error is
' rethrown with the function name added to its message. Text Compare makes every string comparison
' here case-insensitive, and Strict Off allows the implicit Boolean, number and string conversions
' used in several functions.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO

Partial Module bb_utils

    ''' <summary>
    ''' Returns a matrix where the first index (0 to 20) is the field and the second is the rule
    ''' row. Field positions are: 0 ClientNo, 1 SelectOnField, 2 ValueInField, 3 ToAccount, 4
    ''' BookText, 5 Type, 6 ProposeMatch, 7 Name, 8 AutoBook_ID, 9 AutoBookDetail_ID, 10 VATCode,
    ''' and 11 to 20 Dim1 to Dim10. When no rows are found, the array still has one column (index 0)
    ''' full of Nothing, so callers must check bAutoBookingExists rather than the array bounds.
    ''' </summary>
    Function GetAutobookingsArray(ByRef lCompanyNo As Integer, ByRef sClientNo As String, ByRef bAutoBookingExists As Boolean) As String(,)
        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim aAutobookArray(,) As String
        ' Starting at -1 puts the first record into column 0, which the initial ReDim already
        ' created. For example, three records give i = 0, 1, 2 and final bounds of (20, 2).
        Dim i As Integer = -1
        Dim nReturnValue As Boolean

        Try
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            nReturnValue = oDb.ConnectToDB
            If Not nReturnValue Then
                Throw New Exception(oDb.ErrorMessage)
            End If


            ' Allocating column 0 up front means a usable array is returned even when the query
            ' finds no rows.
            ReDim aAutobookArray(20, 0)

            ' The array positions do not follow this column order; VATCode is stored at position
            ' 10, after the two IDs.
            sMySQL = "Select C.ClientNo, D.SelectOnField, D.ValueInField, A.ToAccount, A.BookText, A.Type, A.ProposeMatch, A.Name, A.VATCode, D.AutoBook_ID, D.AutoBookDetail_ID, A.Dim1, A.Dim2, A.Dim3, A.Dim4, A.Dim5, A.Dim6, A.Dim7, A.Dim8, A.Dim9, A.Dim10 "
            ' The join links each detail row to its rule header through Client_ID and AutoBook_ID.
            ' A rule with several detail rows therefore produces several columns that repeat the
            ' header fields. Only active rules are read, sorted by name. Single quotes in the
            ' client number are doubled, and Trim removes the leading space that Str adds to a
            ' positive company number.
            sMySQL = sMySQL & "FROM Autobook A, AutoBookDetail D, Client C " & _
                "WHERE C.Company_ID = " & Trim$(Str(lCompanyNo)) & " AND C.ClientNo = '" & Replace(sClientNo, "'", "''") & "' AND A.Client_ID = C.Client_ID AND A.Company_ID = C.Company_ID AND A.Client_ID = D.Client_ID AND A.AutoBook_ID = D.AutoBook_ID AND A.Active = True ORDER BY A.Name"

            oDb.SQL = sMySQL

            If oDb.Reader_Execute(-1) Then
                If oDb.Reader_HasRows Then
                    bAutoBookingExists = True

                    Do While oDb.Reader_ReadRecord
                        i = i + 1
                        ' ReDim Preserve can only grow the last dimension, which is why rules are
                        ' stored along the second index and the 21 fields along the first.
                        ReDim Preserve aAutobookArray(20, i)
                        aAutobookArray(0, i) = oDb.Reader_GetString("ClientNo", True)
                        aAutobookArray(1, i) = oDb.Reader_GetString("SelectOnField", True)
                        aAutobookArray(2, i) = oDb.Reader_GetString("ValueInField", True)
                        aAutobookArray(3, i) = oDb.Reader_GetString("ToAccount", True)
                        aAutobookArray(4, i) = oDb.Reader_GetString("BookText", True)
                        aAutobookArray(5, i) = oDb.Reader_GetString("Type", True)
                        aAutobookArray(6, i) = oDb.Reader_GetString("ProposeMatch", True)
                        aAutobookArray(7, i) = oDb.Reader_GetString("Name", True)
                        ' Positions 8 and 9 keep the two IDs as text; GetAutobookingsArrayTelnoFen
                        ' fills these same positions with a record counter instead.
                        aAutobookArray(8, i) = oDb.Reader_GetString(("AutoBook_ID"), True)
                        aAutobookArray(9, i) = oDb.Reader_GetString(("AutoBookDetail_ID"), True)
                        aAutobookArray(10, i) = oDb.Reader_GetString("VATCode", True)
                        aAutobookArray(11, i) = oDb.Reader_GetString("Dim1", True)
                        aAutobookArray(12, i) = oDb.Reader_GetString("Dim2", True)
                        aAutobookArray(13, i) = oDb.Reader_GetString("Dim3", True)
                        aAutobookArray(14, i) = oDb.Reader_GetString("Dim4", True)
                        aAutobookArray(15, i) = oDb.Reader_GetString("Dim5", True)
                        aAutobookArray(16, i) = oDb.Reader_GetString("Dim6", True)
                        aAutobookArray(17, i) = oDb.Reader_GetString("Dim7", True)
                        aAutobookArray(18, i) = oDb.Reader_GetString("Dim8", True)
                        aAutobookArray(19, i) = oDb.Reader_GetString("Dim9", True)
                        aAutobookArray(20, i) = oDb.Reader_GetString("Dim10", True)
                    Loop
                Else
                    bAutoBookingExists = False
                End If
            Else
                ' A failed read raises this exception, which the Catch below turns into a closed
                ' connection and a rethrow.
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If
        Catch ex As Exception
            ' The connection is closed before rethrowing, so a failure never leaves it open. Only
            ' the caught exception's message is carried into the new exception, prefixed with the
            ' function name and a line break.
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: GetAutobookingsArray" & vbCrLf & ex.Message)
        End Try

        ' There is no Finally block, so the normal path closes the connection here.
        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        Return aAutobookArray

    End Function
    ''' <summary>
    ''' Builds rules in the same layout as GetAutobookingsArray, but from an ERP query selected by
    ''' name from the GetERPDBInfo results. Only positions 0 to 10 are filled; 11 to 20 stay
    ''' Nothing. When iImportFormat is 1139, the user is asked for a value and one extra I_Account
    ''' rule, using sI_Account, is appended. lCompanyNo selects both the ERP query set and the DAL
    ''' company, and oClient supplies the database profile.
    ''' </summary>
    Function GetAutobookingsArrayTelnoFen(lCompanyNo As Long, sClientNo As String, ByRef bAutoBookingExists As Boolean, iImportFormat As Integer, sI_Account As String, oClient As valdeNia.Client) As String(,)
        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = String.Empty
        Dim sam(,,) As String
        Dim aAutobookArray(,) As String
        Dim i As Long
        Dim i2 As Integer
        Dim bFreetext As Boolean, bAccount As Boolean, bValid As Boolean, bSeparator As Boolean
        Dim sTemp As String
        Dim nReturnValue As Boolean

        Try

            sam = GetERPDBInfo(lCompanyNo, 5, -1)

            ' Index 0 of the third dimension is not searched. If no entry is named DRADERA_MALGRUPPE,
            ' sMySQL stays String.Empty and that is what is set as the SQL below.
            For i = 1 To UBound(sam, 3)
                ' Under Text Compare this name match ignores case. Position 2 of the second index
                ' holds the query name and position 0 holds its SQL text.
                If sam(0, 2, i) = "DRADERA_MALGRUPPE" Then
                    sMySQL = sam(0, 0, i)
                    Exit For
                End If
            Next i

            ' This connection goes to the ERP database chosen by company and the client's profile,
            ' not to the BB database.
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
            oDb.Company_ID = lCompanyNo
            oDb.DBProfile_ID = oClient.DBProfile_ID
            nReturnValue = oDb.ConnectToDB
            If Not nReturnValue Then
                Throw New Exception(oDb.ErrorMessage)
            End If


            ReDim aAutobookArray(20, 0)

            oDb.SQL = sMySQL

            If oDb.Reader_Execute(-1) Then

                If oDb.Reader_HasRows Then
                    ' i2 is the output column, starting at -1 so the first accepted record lands
                    ' in column 0. i counts every record read, including skipped ones. For
                    ' example, if record 2 lacks a match ID, records 1 and 3 fill columns 0 and 1
                    ' with IDs "1" and "3".
                    i2 = -1
                    i = 0
                    bAutoBookingExists = True

                    Do While oDb.Reader_ReadRecord
                        ' The flags are reset for each record so the previous record's
                        ' classification cannot carry over.
                        bFreetext = False : bAccount = True : bValid = True : bSeparator = False
                        i = i + 1

                        ' A non-empty BBRET_MyField makes this a free-text rule, and the account
                        ' column is then ignored. Otherwise, a non-empty BBRET_Account is
                        ' required.
                        sTemp = oDb.Reader_GetString("BBRET_MyField", True)
                        If Not EmptyString(sTemp) Then
                            bFreetext = True
                        Else
                            sTemp = oDb.Reader_GetString("BBRET_Account", True)
                            If EmptyString(sTemp) Then
                                bAccount = False
                            End If
                        End If

                        ' Every accepted record also needs a non-empty BBRET_MatchID, which
                        ' becomes the target in position 3. A record that fails either test is
                        ' skipped but still counted in i.
                        sTemp = oDb.Reader_GetString("BBRET_MatchID", True)
                        If EmptyString(sTemp) Then
                            bAccount = False
                        End If


                        If bAccount Then
                            i2 = i2 + 1
                            ReDim Preserve aAutobookArray(20, i2)
                            aAutobookArray(0, i2) = sClientNo
                            If bFreetext Then
                                ' Free-text rules select on Freetext with the field value wrapped
                                ' in asterisks, so "ABC" becomes "*ABC*". Account rules select on
                                ' I_Account with the account number unchanged.
                                aAutobookArray(1, i2) = "Freetext"
                            Else
                                aAutobookArray(1, i2) = "I_Account"
                            End If

                            If bFreetext Then
                                aAutobookArray(2, i2) = "*" & oDb.Reader_GetString("BBRET_MyField", True) & "*"
                            Else
                                aAutobookArray(2, i2) = oDb.Reader_GetString("BBRET_Account", True)
                            End If
                            aAutobookArray(3, i2) = oDb.Reader_GetString("BBRET_MatchID", True)
                            aAutobookArray(4, i2) = ""
                            aAutobookArray(5, i2) = "1" 'Set to Outpayment
                            ' Strict Off lets the Boolean be stored in the string array, where it
                            ' becomes the text "False". In the same way, i becomes its decimal
                            ' text in positions 8 and 9.
                            aAutobookArray(6, i2) = False
                            If bFreetext Then
                                ' The display name in position 7 is the field value with a fixed
                                ' prefix, and the prefix differs between free-text and account
                                ' rules.
                                aAutobookArray(7, i2) = "Fritekst: " & oDb.Reader_GetString("BBRET_MyField", True)
                            Else
                                aAutobookArray(7, i2) = "Kontonr.: " & oDb.Reader_GetString("BBRET_Account", True)
                            End If
                            aAutobookArray(8, i2) = i
                            aAutobookArray(9, i2) = i
                            ' Positions 11 to 20 are not assigned, so ERP rows carry no dimension
                            ' values.
                            aAutobookArray(10, i2) = ""
                        End If


                    Loop

                Else
                    bAutoBookingExists = False
                    ' Resetting i2 means a rule added for format 1139 lands in column 0 when the
                    ' ERP query returned nothing.
                    i2 = -1

                End If

                ' let user add autobookaccount
                If iImportFormat = 1139 Then
                    ' If no DRADERA_VALIDMAAL entry exists, sMySQL keeps the DRADERA_MALGRUPPE
                    ' text found earlier.
                    For i = 1 To UBound(sam, 3)
                        If sam(0, 2, i) = "DRADERA_VALIDMAAL" Then
                            sMySQL = sam(0, 0, i)
                            Exit For
                        End If
                    Next i
                    ' Repeats until the entered value returns at least one row from the
                    ' DRADERA_VALIDMAAL query, or the entry is empty. InputBox returns an empty string
                    ' on Cancel, so Cancel also leaves the loop.
                    Do While (True)
                        ' Trim means an entry made only of spaces counts as empty and also ends
                        ' the loop.
                        sTemp = Trim(InputBox("Vennligst legg inn målgruppen som skal benyttes på alle posteringer i filen.", "MÅLGRUPPE"))
                        If Len(sTemp) = 0 Then
                            Exit Do
                        End If

                        ' The entry replaces the BB_MyText placeholder in the validation SQL, with
                        ' single quotes doubled; for example, O'Neil becomes O''Neil.
                        oDb.SQL = Replace(sMySQL, "BB_MyText", Replace(sTemp, "'", "''"))

                        If oDb.Reader_Execute(-1) Then

                            If oDb.Reader_HasRows Then
                                Exit Do
                            Else
                                ' When the value returns no rows, the user is told it is invalid
                                ' and the loop asks again.
                                MsgBox("Den angitte målgruppen er ikke gyldig.Forsøk på nytt eller opprett målgruppen.", MsgBoxStyle.OkOnly, "Feil i målgruppe")
                            End If
                        Else
                            ' A validation query that cannot execute leaves the loop by throwing,
                            ' and the Catch closes the connection.
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
                        End If
                    Loop

                    ' For format 1139 this rule is always appended after the loop, even when the
                    ' loop ended on an empty entry; in that case position 3 holds an empty string.
                    ' The fixed IDs 9999 and 1 do not follow the record counter used for the ERP
                    ' rows.
                    i2 = i2 + 1
                    bAutoBookingExists = True
                    ReDim Preserve aAutobookArray(20, i2)
                    aAutobookArray(0, i2) = sClientNo
                    aAutobookArray(1, i2) = "I_Account"
                    aAutobookArray(2, i2) = sI_Account
                    aAutobookArray(3, i2) = sTemp
                    aAutobookArray(4, i2) = ""
                    aAutobookArray(5, i2) = "1" 'Set to Outpayment
                    aAutobookArray(6, i2) = False
                    aAutobookArray(7, i2) = ""
                    aAutobookArray(8, i2) = "9999"
                    aAutobookArray(9, i2) = "1"
                    aAutobookArray(10, i2) = ""

                End If

            Else
                ' This branch belongs to the first query, the DRADERA_MALGRUPPE reader.
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: GetAutobookingArrayTelnoFen" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        Return aAutobookArray

    End Function

    ''' <summary>
    ''' Returns True only if, for every payment in every file and batch, the invoice amounts summed
    ''' over invoices with MATCH_Final set equal the target amount under IsEqualAmount. The target
    ''' is MON_OriginallyPaidAmount when MATCH_UseoriginalAmountInMatching is set, and the payment's
    ''' MON_InvoiceAmount otherwise. For example, a target of 1000 with final invoices of 600 and
    ''' 400 passes, while 600 and 300 (900) returns False. Non-final invoices are ignored, and empty
    ''' collections give True.
    ''' </summary>
    Function CheckForDifferenceInMatching(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim nTotalTransferredAmount As Double
        Dim nTotalInvoiceAmount As Double
        Dim nTotalMatchedAmountPayment As Double
        Dim bReturnValue As Boolean
        nTotalTransferredAmount = 0
        bReturnValue = True

        For Each oBabelFile In oBabelFiles
            nTotalTransferredAmount = 0
            nTotalInvoiceAmount = 0
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    nTotalTransferredAmount = nTotalTransferredAmount + oPayment.MON_TransferredAmount
                    nTotalInvoiceAmount = nTotalInvoiceAmount + oPayment.MON_InvoiceAmount
                    ' The matched sum is reset for each payment, so each payment is checked
                    ' against its own invoices only.
                    nTotalMatchedAmountPayment = 0
                    For Each oInvoice In oPayment.Invoices
                        If oInvoice.MATCH_Final = True Then
                            nTotalMatchedAmountPayment = nTotalMatchedAmountPayment + oInvoice.MON_InvoiceAmount
                        End If
                    Next oInvoice

                    If oPayment.MATCH_UseoriginalAmountInMatching = True Then
                        If IsEqualAmount(nTotalMatchedAmountPayment, oPayment.MON_OriginallyPaidAmount) Then
                            ' no action
                        Else
                            bReturnValue = False
                            ' Exit For leaves only the payment loop. The bReturnValue checks after
                            ' the payment and batch loops stop the outer loops at the first
                            ' mismatch.
                            Exit For
                        End If
                    Else
                        If IsEqualAmount(nTotalMatchedAmountPayment, oPayment.MON_InvoiceAmount) Then
                            'No action
                        Else
                            bReturnValue = False
                            Exit For
                        End If
                    End If
                Next oPayment
                If bReturnValue = False Then
                    Exit For
                End If
            Next oBatch
            If bReturnValue = False Then
                Exit For
            End If
        Next oBabelFile

        oInvoice = Nothing
        oPayment = Nothing
        oBatch = Nothing
        oBabelFile = Nothing

        CheckForDifferenceInMatching = bReturnValue

    End Function
    ''' <summary>
    ''' Same check as CheckForDifferenceInMatching, with two differences. A payment that uses the
    ''' original amount and is NotMatched is skipped. Amounts are compared with =, so an exact
    ''' Double match is required; for example, invoices of 0.1 and 0.2 do not equal a target of 0.3
    ''' under this test.
    ''' </summary>
    Function CheckForDifferenceInMatchingForNorreRix(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim nTotalTransferredAmount As Double
        Dim nTotalInvoiceAmount As Double
        Dim nTotalMatchedAmountPayment As Double
        Dim bReturnValue As Boolean
        nTotalTransferredAmount = 0
        bReturnValue = True

        For Each oBabelFile In oBabelFiles
            nTotalTransferredAmount = 0
            nTotalInvoiceAmount = 0
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    nTotalTransferredAmount = nTotalTransferredAmount + oPayment.MON_TransferredAmount
                    nTotalInvoiceAmount = nTotalInvoiceAmount + oPayment.MON_InvoiceAmount
                    nTotalMatchedAmountPayment = 0
                    For Each oInvoice In oPayment.Invoices
                        If oInvoice.MATCH_Final = True Then
                            nTotalMatchedAmountPayment = nTotalMatchedAmountPayment + oInvoice.MON_InvoiceAmount
                        End If
                    Next oInvoice

                    If oPayment.MATCH_UseoriginalAmountInMatching = True Then
                        ' The skip applies only when the original-amount flag is set; an unmatched
                        ' payment without the flag is still compared against its invoice amount.
                        If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched Then
                            'no check on the payment in this case.
                        Else
                            If nTotalMatchedAmountPayment = oPayment.MON_OriginallyPaidAmount Then
                                'No action
                            Else
                                bReturnValue = False
                                Exit For
                            End If
                        End If
                    Else
                        If nTotalMatchedAmountPayment = oPayment.MON_InvoiceAmount Then
                            'No action
                        Else
                            bReturnValue = False
                            Exit For
                        End If
                    End If
                Next oPayment
                If bReturnValue = False Then
                    Exit For
                End If
            Next oBatch
            If bReturnValue = False Then
                Exit For
            End If
        Next oBabelFile

        oInvoice = Nothing
        oPayment = Nothing
        oBatch = Nothing
        oBabelFile = Nothing

        CheckForDifferenceInMatchingForNorreRix = bReturnValue

    End Function
    ''' <summary>
    ''' Reads the FileSetup row for the company and setup and copies ErrorOnExit into iErrorOnExit.
    ''' Returns True only when SavedPaymentsExists reads "True" and at least one BabelFile row
    ''' exists for that setup and company. If no FileSetup row exists, iErrorOnExit is left
    ''' unchanged and the result is False.
    ''' </summary>
    Function DoesStoredPaymentsExists(ByRef iErrorOnExit As Short, ByRef iCompanyNo As Short, ByRef lFilesetup_ID As Integer) As Boolean

        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = False
        Dim sExitStatus As String = ""
        Dim nReturnValue As Boolean

        Try
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            nReturnValue = oDb.ConnectToDB
            If Not nReturnValue Then
                Throw New Exception(oDb.ErrorMessage)
            End If


            sMySQL = "Select SavedPaymentsExists, ErrorOnExit FROM FileSetup WHERE Company_ID = " & iCompanyNo.ToString & " AND FileSetup_ID = " & lFilesetup_ID.ToString

            oDb.SQL = sMySQL

            If oDb.Reader_Execute(-1) Then
                Do While oDb.Reader_ReadRecord
                    ' Added 16.06.2011
                    ' - New handling of errorreporting
                    sExitStatus = oDb.Reader_GetString("ErrorOnExit", True)
                    ' An empty value becomes 0. Otherwise CShort needs numeric text, and a failed
                    ' conversion ends up as the wrapped exception from the Catch.
                    If sExitStatus = "" Then
                        iErrorOnExit = 0
                    Else
                        iErrorOnExit = CShort(sExitStatus)
                    End If
                    ' - End of changes 16.06.2011
                    If oDb.Reader_GetString("SavedPaymentsExists", True) = "True" Then

                        ' This second query runs on the same DAL object inside the first read
                        ' loop. The unconditional Exit Do further down ensures the first reader is
                        ' not read again.
                        sMySQL = "SELECT COUNT(*) AS Occurance FROM BabelFile WHERE FileSetup_ID = " & Trim$(Str(lFilesetup_ID)) & " AND Company_ID = " & Trim$(Str(iCompanyNo))

                        oDb.SQL = sMySQL

                        If oDb.Reader_Execute(-1) Then
                            Do While oDb.Reader_ReadRecord
                                ' Val returns 0 for text that does not start with a number, so
                                ' such a count is treated as no stored files.
                                If Val(oDb.Reader_GetString("Occurance", True)) > 0 Then
                                    bReturnValue = True
                                End If
                                Exit Do
                            Loop
                        Else
                            Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
                        End If
                    End If
                    Exit Do
                Loop
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If
        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: DoesStoredPaymentsExists" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        DoesStoredPaymentsExists = bReturnValue

    End Function
    ''' <summary>
    ''' Runs three COUNT queries over final invoices joined to their payment by company, file, batch
    ''' and payment IDs. lTotalNumber counts all of them; for example, 10 final invoices, 7 of them
    ''' matched, give lTotalNumber 10 and lMatchedItems 7. If a query returns no row, its ByRef
    ''' output is left unchanged. The function returns True whenever no error occurs, and failures
    ''' are thrown.
    ''' </summary>
    Function CountMatchedItems(ByRef lCompanyNo As Integer, ByRef lTotalNumber As Integer, ByRef lMatchedItems As Integer, ByRef bPartlyOrProposedExists As Boolean) As Boolean

        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim nReturnValue As Boolean

        Try
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            nReturnValue = oDb.ConnectToDB
            If Not nReturnValue Then
                Throw New Exception(oDb.ErrorMessage)
            End If


            sMySQL = "SELECT COUNT(*) AS Occurance FROM Invoice I, Payment P WHERE I.Company_ID = P.Company_ID "
            sMySQL = sMySQL & "AND I.BabelFile_ID = P.BabelFile_ID AND I.Batch_ID = P.Batch_ID AND I.Payment_ID = P.Payment_ID "
            sMySQL = sMySQL & "AND I.MATCH_Final = True AND I.Company_ID = " & lCompanyNo.ToString
            oDb.SQL = sMySQL

            If oDb.Reader_Execute(-1) Then
                Do While oDb.Reader_ReadRecord
                    ' Val returns a Double, and Strict Off converts it implicitly to the Integer
                    ' argument.
                    lTotalNumber = Val(oDb.Reader_GetString("Occurance", True))
                    Exit Do
                Loop
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If
            sMySQL = "SELECT COUNT(*) AS OccuranceMatched FROM Invoice I, Payment P WHERE I.Company_ID = P.Company_ID "
            sMySQL = sMySQL & "AND I.BabelFile_ID = P.BabelFile_ID AND I.Batch_ID = P.Batch_ID AND I.Payment_ID = P.Payment_ID "
            sMySQL = sMySQL & "AND I.MATCH_Final = True AND I.MATCH_Matched = True AND I.Company_ID = " & lCompanyNo.ToString
            oDb.SQL = sMySQL

            If oDb.Reader_Execute(-1) Then
                Do While oDb.Reader_ReadRecord
                    ' This count adds invoice-level MATCH_Matched = True to the same filter as the
                    ' total.
                    lMatchedItems = Val(oDb.Reader_GetString("OccuranceMatched", True))
                    Exit Do
                Loop
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If

            sMySQL = "SELECT COUNT(*) AS OccuranceProposed FROM Invoice I, Payment P WHERE I.Company_ID = P.Company_ID "
            sMySQL = sMySQL & "AND I.BabelFile_ID = P.BabelFile_ID AND I.Batch_ID = P.Batch_ID AND I.Payment_ID = P.Payment_ID "
            sMySQL = sMySQL & "AND I.MATCH_Final = True AND I.Company_ID = " & Trim$(Str(lCompanyNo))
            ' Here the status is tested on the payment, not the invoice. The enum values are
            ' written into the SQL as plain numbers through Str and Trim.
            sMySQL = sMySQL & " AND (P.MATCH_Matched = " & Trim$(Str(BabelFiles.MatchStatus.ProposedMatched)) & " OR P.MATCH_Matched = " & Trim$(Str(BabelFiles.MatchStatus.PartlyMatched)) & ")"
            oDb.SQL = sMySQL

            If oDb.Reader_Execute(-1) Then
                Do While oDb.Reader_ReadRecord
                    If Val(oDb.Reader_GetString("OccuranceProposed", True)) > 0 Then
                        bPartlyOrProposedExists = True
                    Else
                        bPartlyOrProposedExists = False
                    End If
                    Exit Do
                Loop
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: CountMatchedItems" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        CountMatchedItems = True

    End Function
    ''' <summary>
    ''' Writes iStatus into FileSetup.ErrorOnExit, the field DoesStoredPaymentsExists reads back
    ''' into iErrorOnExit. Returns False when no row matches the company and setup ID.
    ''' </summary>
    Function UpdateProgressInBBDB(ByRef iStatus As Short, ByRef sFilesetup_ID As String, ByRef iCompany_ID As Short) As Boolean

        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = True
        Dim nReturnValue As Boolean

        Try
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            nReturnValue = oDb.ConnectToDB
            If Not nReturnValue Then
                Throw New Exception(oDb.ErrorMessage)
            End If


            sMySQL = "UPDATE FileSetup SET ErrorOnExit = " & iStatus.ToString
            ' Val followed by CLng turns the setup ID text into a whole number: "12abc" becomes
            ' 12, "12.7" becomes 13, and non-numeric text becomes 0, which matches no setup row.
            sMySQL = sMySQL & " WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & CLng(Val(sFilesetup_ID)).ToString

            oDb.SQL = sMySQL

            If oDb.ExecuteNonQuery Then
                If oDb.RecordsAffected = 0 Then
                    bReturnValue = False 'Function will return False if no records was found.
                Else
                    bReturnValue = True
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: UpdateProgressInBBDB" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        UpdateProgressInBBDB = bReturnValue

    End Function
    ''' <summary>
    ''' Writes the SavedPaymentsExists flag that DoesStoredPaymentsExists checks before counting
    ''' BabelFile rows. The setup ID is converted the same way as in UpdateProgressInBBDB. Returns
    ''' False when no row matches.
    ''' </summary>
    Function UpdateSavedPaymentsMark(ByRef iCompany_ID As Short, ByRef sFilesetup_ID As String, ByRef bPaymentsSaved As Boolean) As Boolean

        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = True
        Dim nReturnValue As Boolean

        Try
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            nReturnValue = oDb.ConnectToDB
            If Not nReturnValue Then
                Throw New Exception(oDb.ErrorMessage)
            End If


            sMySQL = "UPDATE FileSetup SET SavedPaymentsExists = " & Trim$(Str(bPaymentsSaved))
            sMySQL = sMySQL & " WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & CLng(Val(sFilesetup_ID)).ToString

            oDb.SQL = sMySQL

            If oDb.ExecuteNonQuery Then
                If oDb.RecordsAffected = 0 Then
                    bReturnValue = False 'Function will return False if no records was found.
                Else
                    bReturnValue = True
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: UpdateSavedPaymentsMark" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        UpdateSavedPaymentsMark = bReturnValue

    End Function
    ''' <summary>
    ''' Marks every not-yet-exported BabelFile row of the company as exported and stamps the current
    ''' date as eight digits in year, month, day order. Returns False when the company had no
    ''' unexported rows.
    ''' </summary>
    Function UpdateExportMark(ByRef iCompany_ID As Short) As Boolean

        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = True
        Dim nReturnValue As Boolean

        Try
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            nReturnValue = oDb.ConnectToDB
            If Not nReturnValue Then
                Throw New Exception(oDb.ErrorMessage)
            End If


            sMySQL = "UPDATE BabelFile SET Exported = " & Trim$(Str(True)) & ", ExportDate = '" & Format(Now(), "yyyyMMdd")
            sMySQL = sMySQL & "' WHERE Company_ID = " & iCompany_ID.ToString & " AND Exported = False"

            oDb.SQL = sMySQL

            If oDb.ExecuteNonQuery Then
                If oDb.RecordsAffected = 0 Then
                    bReturnValue = False 'Function will return False if no records was found.
                Else
                    bReturnValue = True
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: UpdateExportMark" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        UpdateExportMark = bReturnValue

    End Function
    ''' <summary>
    ''' Reads the ERPPaymentID stored on the company row; UpdateUniqueERPIDInfo writes this same
    ''' field. With no matching row the result is an empty string. If several rows match, the last
    ''' one read is returned.
    ''' </summary>
    Function FindUniqueERPIDInfo(ByRef iCompany_ID As Short) As String

        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim sReturnValue As String = ""
        Dim nReturnValue As Boolean

        Try
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            nReturnValue = oDb.ConnectToDB
            If Not nReturnValue Then
                Throw New Exception(oDb.ErrorMessage)
            End If


            sMySQL = "Select ERPPaymentID FROM Company "
            sMySQL = sMySQL & " WHERE Company_ID = " & iCompany_ID.ToString

            oDb.SQL = sMySQL

            If oDb.Reader_Execute(-1) Then
                Do While oDb.Reader_ReadRecord
                    sReturnValue = oDb.Reader_GetString("ERPPaymentID", True)
                Loop
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: FindUniqueERPIDInfo" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        FindUniqueERPIDInfo = sReturnValue

    End Function
    ''' <summary>
    ''' Stores sLastUsedID, with single quotes doubled, as the company's ERPPaymentID for
    ''' FindUniqueERPIDInfo to read later. Returns False when no Company row matches.
    ''' </summary>
    Function UpdateUniqueERPIDInfo(ByRef iCompany_ID As Short, ByRef sLastUsedID As String) As Boolean

        Dim oDb As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim bReturnValue As Boolean = True
        Dim nReturnValue As Boolean

        Try
            oDb = New valdeNia.DAL
            oDb.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            nReturnValue = oDb.ConnectToDB
            If Not nReturnValue Then
                Throw New Exception(oDb.ErrorMessage)
            End If

            sMySQL = "UPDATE Company SET ERPPaymentID = '" & Replace(sLastUsedID, "'", "''")
            sMySQL = sMySQL & "' WHERE Company_ID = " & iCompany_ID.ToString

            oDb.SQL = sMySQL

            If oDb.ExecuteNonQuery Then
                If oDb.RecordsAffected = 0 Then
                    bReturnValue = False 'Function will return False if no records was found.
                Else
                    bReturnValue = True
                End If
            Else
                Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDb.ErrorMessage)
            End If

        Catch ex As Exception
            If Not oDb Is Nothing Then
                oDb.Close()
                oDb = Nothing
            End If
            Throw New Exception("Function: UpdateUniqueERPIDInfo" & vbCrLf & ex.Message)
        End Try

        If Not oDb Is Nothing Then
            oDb.Close()
            oDb = Nothing
        End If

        UpdateUniqueERPIDInfo = bReturnValue

    End Function

End Module
