' Checks whether the matched invoice amounts agree with their payments, and reads or writes the
' database marks for saved payments, error-on-exit progress, export state, the last ERP payment ID
' and matched-item counts. Each database function opens its own DAL connection to BBDB and runs
' its SQL statements one at a time. It closes the connection on both the success path and the
' failure path, and rethrows any failure with the function's name in front of the message.
' DoesStoredPaymentsExists reads the ErrorOnExit and SavedPaymentsExists columns that
' UpdateProgressInBBDB and UpdateSavedPaymentsMark write, and FindUniqueERPIDInfo reads back what
' UpdateUniqueERPIDInfo stores. FindNextSubfieldMT940 does no database work; it picks a search
' position from the two-digit subfield number at the start of a text.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports valdeNia
Partial Module bb_utils

    ''' <summary>
    ''' Returns True only when, for every payment in every file, the sum of its invoices marked
    ''' MATCH_Final equals the payment's target amount as judged by IsEqualAmount. The target is
    ''' MON_OriginallyPaidAmount when MATCH_UseoriginalAmountInMatching is set, and
    ''' MON_InvoiceAmount otherwise. Empty collections give True. Example: final invoices of 100 and
    ''' 50 plus a non-final one of 30 sum to 150, which passes against a payment MON_InvoiceAmount
    ''' of 150.
    ''' </summary>
    Function CheckForDifferenceInMatching(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim bReturnValue As Boolean
        Dim nTransAmount As Double
        Dim nInvoiceAmount As Double
        Dim nMatchedAmount As Double

        bReturnValue = True

        For Each oBabelFile In oBabelFiles
            nTransAmount = 0
            nInvoiceAmount = 0
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    nTransAmount = nTransAmount + oPayment.MON_TransferredAmount
                    nInvoiceAmount = nInvoiceAmount + oPayment.MON_InvoiceAmount
                    ' Reset for each payment so that a payment is compared only with its own
                    ' invoices.
                    nMatchedAmount = 0
                    For Each oInvoice In oPayment.Invoices
                        ' Invoices not marked final are left out of the sum.
                        If oInvoice.MATCH_Final Then
                            nMatchedAmount = nMatchedAmount + oInvoice.MON_InvoiceAmount
                        End If
                    Next oInvoice
                    If oPayment.MATCH_UseoriginalAmountInMatching Then
                        If Not IsEqualAmount(nMatchedAmount, oPayment.MON_OriginallyPaidAmount) Then
                            bReturnValue = False
                            ' Exit For here leaves only the payment loop; the bReturnValue checks
                            ' after the batch and file loops carry the stop outward, so the first
                            ' mismatch ends the whole scan.
                            Exit For
                        End If
                    Else
                        If Not IsEqualAmount(nMatchedAmount, oPayment.MON_InvoiceAmount) Then
                            bReturnValue = False
                            Exit For
                        End If
                    End If

                Next oPayment
                If Not bReturnValue Then
                    Exit For
                End If
            Next oBatch
            If Not bReturnValue Then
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
    ''' Runs the same scan as CheckForDifferenceInMatching with two differences. Amounts are
    ''' compared with direct equality instead of IsEqualAmount. When the original amount is to be
    ''' used, a payment whose MATCH_Matched is already Matched is not checked at all. oBabelFiles is
    ''' passed ByRef but only read here.
    ''' </summary>
    Function CheckForDifferenceInMatchingForNorreRix(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim bReturnValue As Boolean
        Dim nTransAmount As Double
        Dim nInvoiceAmount As Double
        Dim nMatchedAmount As Double

        bReturnValue = True

        For Each oBabelFile In oBabelFiles
            nTransAmount = 0
            nInvoiceAmount = 0
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    nTransAmount = nTransAmount + oPayment.MON_TransferredAmount
                    nInvoiceAmount = nInvoiceAmount + oPayment.MON_InvoiceAmount
                    nMatchedAmount = 0
                    For Each oInvoice In oPayment.Invoices
                        If oInvoice.MATCH_Final Then
                            nMatchedAmount = nMatchedAmount + oInvoice.MON_InvoiceAmount
                        End If
                    Next oInvoice
                    If oPayment.MATCH_UseoriginalAmountInMatching Then
                        ' Skipping the comparison means an already matched payment counts as
                        ' agreeing whatever its final invoices sum to.
                        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                            ' XNET 07.05.2013, here it never happens that amount is matched before matching like this
                        Else
                            ' Plain equality on Double values, with no tolerance applied.
                            If Not (nMatchedAmount = oPayment.MON_OriginallyPaidAmount) Then
                                bReturnValue = False
                                Exit For
                            End If
                        End If
                    Else
                        If Not (nMatchedAmount = oPayment.MON_InvoiceAmount) Then
                            bReturnValue = False
                            Exit For
                        End If
                    End If

                Next oPayment
                If Not bReturnValue Then
                    Exit For
                End If
            Next oBatch
            If Not bReturnValue Then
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
    ''' Returns True only when the FileSetup row for the company and file setup has
    ''' SavedPaymentsExists read as the text "True" and at least one BabelFile row exists for that
    ''' pair. It also sets iErrorOnExit from the same row: an empty ErrorOnExit gives 0, and any
    ''' other text goes through CShort, so a non-numeric value raises an error that is rethrown.
    ''' With no FileSetup row the result is False and iErrorOnExit keeps the caller's value.
    ''' </summary>
    Function DoesStoredPaymentsExists(ByRef iErrorOnExit As Short, ByRef iCompanyNo As Short, ByRef lFilesetup_ID As Integer) As Boolean

        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = False
        Dim sTemp As String = ""

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If
            '+++++++++++++++++++++++++++++++++++++++++++++


            ' Is there a flag in Filesetup that says that stored payments exist
            '********************************************
            sSQL = "Select SavedPaymentsExists, ErrorOnExit FROM FileSetup WHERE Company_ID = " & iCompanyNo.ToString & " AND FileSetup_ID = " & lFilesetup_ID.ToString
            oMyDal.SQL = sSQL
            ' Only the first returned row is used; the Exit Do at the end of the loop body stops
            ' after one record.
            If oMyDal.Reader_Execute() Then
                Do While oMyDal.Reader_ReadRecord

                    sTemp = oMyDal.Reader_GetString("ErrorOnExit", True)
                    If sTemp = "" Then
                        iErrorOnExit = 0
                    Else
                        iErrorOnExit = CShort(sTemp)
                    End If

                    If oMyDal.Reader_GetString("SavedPaymentsExists", True) = "True" Then
                        '*************************************************************
                        ' First of all, Is there any saved payments on that fileset
                        ' Only check one record
                        '*************************************************************
                        sSQL = "SELECT COUNT(*) AS Occurance FROM BabelFile WHERE FileSetup_ID = " & Trim(Str(lFilesetup_ID)) & " AND Company_ID = " & Trim(Str(iCompanyNo))
                        ' The same DAL object is given a new query while the outer loop is on its
                        ' first record; the outer loop exits right after, so it never reads a
                        ' second record.
                        oMyDal.SQL = sSQL
                        If oMyDal.Reader_Execute() Then
                            Do While oMyDal.Reader_ReadRecord
                                ' Val turns the count text into a number, and any count above zero
                                ' sets the result.
                                If Val(oMyDal.Reader_GetString("Occurance", True)) > 0 Then
                                    ' At least one BabelFile exists
                                    '**********************************************
                                    bReturnValue = True
                                End If
                                Exit Do
                            Loop 'Loop til end of file
                        Else
                            ' The text from LRSCommon(45002) is put in front of the DAL error
                            ' message.
                            Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                        End If

                    Else
                        ' Flag in FileSetup not set
                        ' Return False
                    End If
                    Exit Do
                Loop 'Loop til end of file
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


            '+++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception

            ' On failure the connection is closed here before rethrowing; on success the block
            ' after End Try closes it. Both check for Nothing, so a connection that was never
            ' created is skipped.
            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            ' The new exception carries only the message text, with the function name and a line
            ' break in front, and does not keep the original exception as an inner exception.
            Throw New Exception("Function: DoesStoredPaymentsExists" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        DoesStoredPaymentsExists = bReturnValue


    End Function
    ''' <summary>
    ''' Fills three ByRef outputs for one company and returns True whenever all three queries run;
    ''' any failure is thrown rather than returned as False. lTotalNumber counts final invoices that
    ''' join to their payment on company, file, batch and payment IDs. lMatchedItems counts those
    ''' that also have I.MATCH_Matched = True. bPartlyOrProposedExists is set when any such
    ''' invoice's payment has the Proposed or Manually status. If a query returns no row, that
    ''' output keeps its incoming value.
    ''' </summary>
    Function CountMatchedItems(ByRef lCompanyNo As Integer, ByRef lTotalNumber As Integer, ByRef lMatchedItems As Integer, ByRef bPartlyOrProposedExists As Boolean) As Boolean

        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If
            '+++++++++++++++++++++++++++++++++++++++++++++


            'Count total number of items
            'Any files on CompanyID
            sSQL = "SELECT COUNT(*) AS Occurance FROM Invoice I, Payment P WHERE I.Company_ID = P.Company_ID "
            sSQL = sSQL & "AND I.BabelFile_ID = P.BabelFile_ID AND I.Batch_ID = P.Batch_ID AND I.Payment_ID = P.Payment_ID "
            sSQL = sSQL & "AND I.MATCH_Final = True AND I.Company_ID = " & lCompanyNo.ToString

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                Do While oMyDal.Reader_ReadRecord
                    ' Val returns a Double; Option Strict Off lets it be assigned to the Integer
                    ' output by implicit conversion.
                    lTotalNumber = Val(oMyDal.Reader_GetString("Occurance", True))
                    Exit Do
                Loop ' Loop til end of file
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            'Count total number of Matched items

            'Any files on CompanyID
            sSQL = "SELECT COUNT(*) AS OccuranceMatched FROM Invoice I, Payment P WHERE I.Company_ID = P.Company_ID "
            sSQL = sSQL & "AND I.BabelFile_ID = P.BabelFile_ID AND I.Batch_ID = P.Batch_ID AND I.Payment_ID = P.Payment_ID "
            ' This count compares the invoice-level MATCH_Matched with True, while the next query
            ' compares the payment-level MATCH_Matched with MatchStatus numbers.
            sSQL = sSQL & "AND I.MATCH_Final = True AND I.MATCH_Matched = True AND I.Company_ID = " & lCompanyNo.ToString

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                Do While oMyDal.Reader_ReadRecord
                    lMatchedItems = Val(oMyDal.Reader_GetString("OccuranceMatched", True))
                    Exit Do
                Loop ' Loop til end of file
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If
            'See if there are any partly Matched items
            'Count total number of partly Matched items

            'Any files on CompanyID
            sSQL = "SELECT COUNT(*) AS OccuranceProposed FROM Invoice I, Payment P WHERE I.Company_ID = P.Company_ID "
            sSQL = sSQL & "AND I.BabelFile_ID = P.BabelFile_ID AND I.Batch_ID = P.Batch_ID AND I.Payment_ID = P.Payment_ID "
            sSQL = sSQL & "AND I.MATCH_Final = True AND I.Company_ID = " & Trim(Str(lCompanyNo))
            ' The two enum members are written into the SQL as their numeric values through Str
            ' and Trim.
            sSQL = sSQL & " AND (P.MATCH_Matched = " & Trim(Str(BabelFiles.MatchStatus.Proposed)) & " OR P.MATCH_Matched = " & Trim(Str(BabelFiles.MatchStatus.Manually)) & ")"

            oMyDal.SQL = sSQL
            If oMyDal.Reader_Execute() Then
                Do While oMyDal.Reader_ReadRecord
                    ' True when at least one counted row exists.
                    If Val(oMyDal.Reader_GetString("OccuranceProposed", True)) > 0 Then
                        bPartlyOrProposedExists = True
                    Else
                        bPartlyOrProposedExists = False
                    End If
                    Exit Do
                Loop ' Loop til end of file
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


            '+++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: CountMatchedItems" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        CountMatchedItems = True

    End Function
    ''' <summary>
    ''' Writes iStatus into FileSetup.ErrorOnExit for the given company and file setup, the column
    ''' DoesStoredPaymentsExists reads back. Returns False when the UPDATE touched no row, for
    ''' example when that FileSetup_ID does not exist for the company. Database errors are thrown.
    ''' </summary>
    Function UpdateProgressInBBDB(ByRef iStatus As Short, ByRef sFilesetup_ID As String, ByRef iCompany_ID As Short) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = True


        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            sSQL = "UPDATE FileSetup SET ErrorOnExit = " & iStatus.ToString
            ' sFilesetup_ID arrives as text and is turned into a number with Val, which reads
            ' leading digits and stops at the first non-numeric character: "12" gives 12, "12a"
            ' gives 12 and "abc" gives 0.
            sSQL = sSQL & " WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & Val(sFilesetup_ID).ToString

            oMyDal.SQL = sSQL

            If oMyDal.ExecuteNonQuery Then
                ' RecordsAffected separates a statement that ran but matched nothing from one that
                ' failed, which throws instead.
                If oMyDal.RecordsAffected = 0 Then
                    bReturnValue = False
                Else
                    bReturnValue = True
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


            '+++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: UpdateProgressInBBDB" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        UpdateProgressInBBDB = bReturnValue

    End Function
    ''' <summary>
    ''' Sets FileSetup.SavedPaymentsExists for the company and file setup. DoesStoredPaymentsExists
    ''' checks this flag before it looks for stored BabelFile rows. Returns False when no row
    ''' matched and True otherwise.
    ''' </summary>
    Function UpdateSavedPaymentsMark(ByRef iCompany_ID As Short, ByRef sFilesetup_ID As String, ByRef bPaymentsSaved As Boolean) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = True


        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' The Boolean goes into the SQL unquoted, as the trimmed text from Str.
            sSQL = "UPDATE FileSetup SET SavedPaymentsExists = " & Trim(Str(bPaymentsSaved))
            sSQL = sSQL & " WHERE Company_ID = " & iCompany_ID.ToString & " AND FileSetup_ID = " & Val(sFilesetup_ID).ToString

            oMyDal.SQL = sSQL

            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected = 0 Then
                    bReturnValue = False
                Else
                    bReturnValue = True
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


            '+++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: UpdateSavedPaymentsMark" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        UpdateSavedPaymentsMark = bReturnValue

    End Function
    ''' <summary>
    ''' Marks every BabelFile row of the company that has Exported = False as exported and stamps
    ''' today's date in ExportDate. Returns False when no unexported row was found. Database errors
    ''' are thrown.
    ''' </summary>
    Function UpdateExportMark(ByRef iCompany_ID As Short) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = True


        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' The date is formatted as yyyyMMdd and quoted, so it is stored as eight characters of
            ' text: year, then month, then day.
            sSQL = "UPDATE BabelFile SET Exported = " & Trim(Str(True)) & ", ExportDate = '" & Format(Now(), "yyyyMMdd")
            ' The Exported = False filter leaves files that were already exported, and their
            ' earlier ExportDate, unchanged.
            sSQL = sSQL & "' WHERE Company_ID = " & iCompany_ID.ToString & " AND Exported = False"

            oMyDal.SQL = sSQL

            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected = 0 Then
                    bReturnValue = False
                Else
                    bReturnValue = True
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


            '+++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: UpdateExportMark" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        UpdateExportMark = bReturnValue

    End Function
    ''' <summary>
    ''' Returns the ERPPaymentID text stored on the company row, as saved by UpdateUniqueERPIDInfo,
    ''' or an empty string when no row is found.
    ''' </summary>
    Function FindUniqueERPIDInfo(ByRef iCompany_ID As Short) As String

        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim sLastUsedID As String = ""

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            '*************************************************************
            ' Get LastERPIDused from Company
            '*************************************************************
            sSQL = "Select ERPPaymentID FROM Company "
            sSQL = sSQL & " WHERE Company_ID = " & iCompany_ID.ToString

            oMyDal.SQL = sSQL

            If oMyDal.Reader_Execute() Then
                ' The loop has no Exit Do, so if several rows came back, the last one read wins.
                Do While oMyDal.Reader_ReadRecord
                    sLastUsedID = oMyDal.Reader_GetString("ERPPaymentID", True)
                Loop 'Loop til end of file
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


            '+++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: FindUniqueERPIDInfo" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        FindUniqueERPIDInfo = sLastUsedID

    End Function
    ''' <summary>
    ''' Stores sLastUsedID as the company's ERPPaymentID and returns False when no company row
    ''' matched.
    ''' </summary>
    Function UpdateUniqueERPIDInfo(ByRef iCompany_ID As Short, ByRef sLastUsedID As String) As Boolean
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim bReturnValue As Boolean = True

        Try

            oMyDal = New valdeNia.DAL
            oMyDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oMyDal.ConnectToDB() Then
                Throw New Exception(oMyDal.ErrorMessage)
            End If

            ' Single quotes in the ID are doubled so the value stays inside the SQL string
            ' literal; for example, AB'C is written as 'AB''C'.
            sSQL = "UPDATE Company SET ERPPaymentID = '" & Replace(sLastUsedID, "'", "''")
            sSQL = sSQL & "' WHERE Company_ID = " & iCompany_ID.ToString

            oMyDal.SQL = sSQL

            If oMyDal.ExecuteNonQuery Then
                If oMyDal.RecordsAffected = 0 Then
                    bReturnValue = False
                Else
                    bReturnValue = True
                End If
            Else
                Throw New Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
            End If


            '+++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception

            If Not oMyDal Is Nothing Then
                oMyDal.Close()
                oMyDal = Nothing
            End If
            Throw New Exception("Function: UpdateUniqueERPIDInfo" & vbCrLf & ex.Message)

        End Try

        If Not oMyDal Is Nothing Then
            oMyDal.Close()
            oMyDal = Nothing
        End If

        UpdateUniqueERPIDInfo = bReturnValue

    End Function
    ''' <summary>
    ''' Takes text that begins with a two-digit subfield number from 20 to 34 and sets iPos to a
    ''' start position for that number. It then returns the result of LocalFindNextSubfieldMT940
    ''' called with that position and two marker strings such as " 21" and " 30". Both parameters
    ''' are ByRef, so the caller gets back sTxt with a '#' removed and the iPos chosen here, even
    ''' when -1 is returned. A text too short for the position gives -1, and a number outside 20 to
    ''' 34 matches no Case, so the function returns 0.
    ''' </summary>
    Function FindNextSubfieldMT940(ByRef sTxt As String, ByRef iPos As Short) As Short
        ' Any runtime error in the body, including one raised inside LocalFindNextSubfieldMT940,
        ' jumps to NotFound and returns -1.
        On Error GoTo NotFound

        ' remove firste # or ##
        '******************************
        If VB.Left(sTxt, 1) = "#" Then
            sTxt = VB.Mid(sTxt, 2)
        Else
            If VB.Mid(sTxt, 2, 1) = "#" Then
                sTxt = VB.Left(sTxt, 1) & VB.Mid(sTxt, 3)
            End If
        End If
        ' The two characters left at the start after that removal select the case.
        Dim sChar As String = VB.Left(sTxt, 2)
        Select Case sChar
            Case "20"
                ' The guard below needs at least iPos + 2 characters, so with 27 the text must be
                ' 29 or more characters long. Cases 20 to 28 each pass the next number up as the
                ' first marker and " 30" as the second.
                iPos = 27 'Was 29, XNET - 27.05.2014 (new subfield at pos 21-23 (3 pos))
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 21", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If

            Case "21"
                iPos = 27 'Was 20, XNET - 27.05.2014 (New first)
                ' Den 16 koder =, add 3 to all
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 22", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If
            Case "22"
                iPos = 27 'Was 22, XNET - 27.05.2014
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 23", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If
            Case "23"
                iPos = 27 'Was 24, XNET - 27.05.2014
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 24", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If
            Case "24"
                iPos = 27 'Was 26, XNET - 27.05.2014
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 25", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If
            Case "25"
                iPos = 27 'Was 18, XNET - 13.02.2015 - Back change, dreadfull changes in DSF...
                ' Den 6 koder X, add 2 to all
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 26", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If
            Case "26"
                iPos = 27 'Was 20, XNET - 27.05.2014
                ' Den 7 koder =, add 3 to all
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 27", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If
            Case "27"
                iPos = 27 'Was 12, XNET - 13.02.2015 - Back change, dreadfull changes in DSF...
                ' Den 33 kode +, add 2 to all
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 28", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If
            Case "28"
                iPos = 27 'Was 18, XNET - 13.02.2015 - Back change, dreadfull changes in DSF...
                ' Den 31 kode C, add 2 to all
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 29", " 30")
                Else
                    FindNextSubfieldMT940 = -1
                End If
            Case "29"
                iPos = 27 'Was 20, XNET 27.05.2014
                ' Den 14 koder =, add 3 to all
                If Len(sTxt) > iPos + 1 Then
                    ' Case 29 passes " 30" first and an empty string as the second marker, as do
                    ' cases 30 and 31 and the long-text branch of 33.
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 30", "")
                Else
                    FindNextSubfieldMT940 = -1
                End If
            Case "30"
                ' Cases 30 and 31 use the shorter start positions 15 and 20, so they search only
                ' in texts of at least 17 and 22 characters.
                iPos = 15 'Was 60, Finnes ikke XNET - 13.02.2015 - Back change, dreadfull changes in DSF...
                ' Den 3 kode // for landkode. ikke med i subfeltkoden

                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 31", "")

                Else
                    FindNextSubfieldMT940 = -1
                End If
            Case "31"
                iPos = 20
                ' Den 2 kode // //for ukentlig. ikke med i subfeltkoden
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 32", "")
                Else
                    ' For 31, a text too short for the start position but longer than two
                    ' characters is taken whole: its full length is returned without a search, so
                    ' a 10-character text returns 10.
                    If Len(sTxt) > 2 Then
                        FindNextSubfieldMT940 = Len(sTxt)
                    Else
                        FindNextSubfieldMT940 = -1
                    End If
                End If
            Case "32"
                ' Find any former code in sTxt between CCY and "//32C293," 
                iPos = 27 'Was 6, New , 13.02.2014, XNET - 27.05.2014
                ' XNET 20.11.2014, seems that all countries does not follow code
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 33", " 34")
                Else
                    If Len(sTxt) > 2 Then
                        ' For 32, a short text is searched from its own length instead, with " 33"
                        ' and " 34" as the markers.
                        FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, Len(sTxt), " 33", " 34")
                    Else
                        FindNextSubfieldMT940 = -1
                    End If
                End If
            Case "33"
                iPos = 27 'Was 0, New , 13.02.2014, XNET - 27.05.2014
                ' XNET 20.11.2014, seems that all countries does not follow code
                If Len(sTxt) > iPos + 1 Then
                    FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, iPos, " 34", "")
                Else
                    If Len(sTxt) > 2 Then
                        ' For 33, the short-text search passes " 33" and " 34", while the
                        ' long-text branch passes " 34" alone.
                        FindNextSubfieldMT940 = LocalFindNextSubfieldMT940(sTxt, Len(sTxt), " 33", " 34")
                    Else
                        FindNextSubfieldMT940 = -1
                    End If
                End If
            Case "34"
                ' For 34 the full remaining length is returned without a search, and iPos keeps
                ' the value the caller passed in.
                FindNextSubfieldMT940 = Len(sTxt)
        End Select

        Exit Function
NotFound:
        ' Reached only through the On Error jump.
        FindNextSubfieldMT940 = -1
    End Function
End Module
