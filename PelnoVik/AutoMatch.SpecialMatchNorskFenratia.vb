' Resolves one incoming payment against customer and invoice rows in an ERP database using four
' named rules. Each rule fills a SQL template with values taken from the payment and reads
' candidate rows back through oMyERPDal. The name and account rules collect one column per unique
' customer in a 7-row string array and leave the choice among them to
' NorskFenratiaFindCorrectItem, without changing the payment themselves. The giver and KID rules
' first extract an invoice number from the payment's descriptions. When the returned rows are
' decisive enough, they write the customer number, invoice number and free text onto the invoices
' and set the payment's match status directly. Any exception, including the ones raised here when
' a query cannot run, ends in MATCH_Reset and a False result.
Option Strict Off
Option Explicit On
Imports System.Text.RegularExpressions
Imports Visma.Framework.Api.OData
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml.Serialization
Imports valdeNia

Partial Module AutoMatch

    ''' <summary>
    ''' Returns True when the rule named in sNameOfRule produced a match or a proposal. It returns
    ''' False for a rule name it does not know, for missing payer data, for no usable rows, or after
    ''' any exception. iArrayIndex is passed on to every Reader_Execute call made below.
    ''' </summary>
    Private Function SpecialMatch_NorskFenratia(ByVal oPayment As Payment, ByVal oClient As Client, ByVal aInvDesc(,) As String, ByVal aKIDDesc(,) As String, ByVal sMySQL As String, ByVal iDescriptionType As Integer, _
    ByVal sNameOfRule As String, ByVal bMatchOnSplittedFreetext As Boolean, ByVal lRounding As Long, _
    ByVal iIterations As Integer, ByVal bFreetextSplitted As Boolean, ByVal bUseAdjustments As Boolean, _
    ByVal aAdjustments As String(,), ByVal sDiscountAccount As String, ByVal lDiscountAccountType As Long, ByVal sDiscountText As String, _
    ByVal sSpecial As String, ByRef iArrayIndex As Integer) As Boolean

        ' This result is carried to the final assignment after the Try. The Exit Function paths
        ' bypass that assignment and return the function's own value, which is False unless it was
        ' set.
        Dim bMatchFound As Boolean
        Dim sSQL As String
        Dim sReturnedCustomerNo As String, sReturnedInvoiceNo As String, sReturnedMyField As String, sReturnedMatchID As String
        Dim sReturnedName As String, sReturnedZIP As String, sReturnedAdr2 As String
        ' Candidate tables use one column per unique customer. Row 0 holds the name, 1 the zip, 2
        ' adr2, 3 the invoice number, 4 MyField, 5 the match ID and 6 the customer number.
        ' aFolkeAccountArray is filled only by the account rule.
        Dim aAccountArray(,) As String, aFolkeAccountArray(,) As String
        Dim e As Long, i As Long
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bContinue As Boolean
        Dim sInvoiceGiverNo As String, sDBText As String, sBBText As String
        Dim iEndOfFirstName As Integer
        Dim bSame As Boolean, bSameGiver As Boolean
        Dim lFoundIndex As Long, lExactMatchesAdded As Long = 0
        Dim bAddData As Boolean
        Dim sFindInvoiceAmount As String, sName As String
        Dim sPayerName As String

        ' Highest used column of aAccountArray, or -1 while nothing is stored. The duplicate scans
        ' test for -1 first because the array is still Nothing then, and GetUpperBound on it would
        ' fail.
        Dim iExactMatches As Integer = -1
        ' Plays the same role for aFolkeAccountArray, with the same -1 meaning empty.
        Dim iFolkeExactMatches As Integer = -1
        Dim bAddToFolkeArray As Boolean
        Dim lFolkeExactMatchesAdded As Long = 0
        Dim lCount As Long

        Try
            Dim bAdd As Boolean
            ' Rule names are compared in upper case, so any casing of the four names works. Any
            ' other name matches no Case, so the function returns False without touching the
            ' database.
            Select Case UCase(sNameOfRule)

                ' In the name rule, the first pass keeps customers whose name, zip and address
                ' equal the payer's. If none qualify, a second pass over the same query offers
                ' every customer that passes the ExtraD3 filter.
                Case "FENRATIA_NAME"
                    'Different methods of trying to avstemme.  Soeker etter navn til nullstilles
                    'At least one of the items should be the same
                    ' -----------------------------------------
                    bMatchFound = False
                    ' Each placeholder is replaced case-insensitively (CompareMethod.Text) at
                    ' every occurrence (-1). Single quotes are doubled so that a value containing
                    ' an apostrophe stays one SQL string literal.
                    sSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(oPayment.MATCH_InvoiceNumber, "'", "''"), 1, -1, CompareMethod.Text)
                    ' With no second address line, the whole LIKE clause is cut out of the
                    ' template. This only works when the template contains that fragment character
                    ' for character, trailing space included; otherwise the BB_Adr2 placeholder
                    ' stays in the SQL.
                    If EmptyString(oPayment.E_Adr2) Then
                        '10/08-2021  - adr2 may be empty
                        sSQL = Replace(sSQL, "AND ps_adr2 LIKE SUBSTR('BB_Adr2', 1 ,4) + '%' ", vbNullString, 1, -1, CompareMethod.Text)
                    Else
                        sSQL = Replace(sSQL, "BB_Adr2", Replace(oPayment.E_Adr2, "'", "''"), 1, -1, CompareMethod.Text)
                    End If
                    ' An empty zip is treated the same way: the fragment holding 'BB_Zip' is
                    ' removed, so the template text must match it exactly for the clause to
                    ' disappear.
                    If EmptyString(oPayment.E_Zip) Then
                        '10/08-2021  - zip may be empty
                        sSQL = Replace(sSQL, "AND ps_adr2 LIKE SUBSTR('BB_Zip', 1, 4) + '%' ", vbNullString, 1, -1, CompareMethod.Text)
                    Else
                        sSQL = Replace(sSQL, "BB_Zip", Replace(oPayment.E_Zip, "'", "''"), 1, -1, CompareMethod.Text)
                    End If
                    ' The name rule needs a payer name. Without one it leaves at once, before any
                    ' query, and returns False.
                    If EmptyString(oPayment.E_Name) Then
                        bMatchFound = False
                        Exit Function
                    Else
                        sPayerName = Trim(oPayment.E_Name)
                    End If
                    ' The trimmed payer name goes into the SQL. The later BBRET_Name comparison
                    ' trims both sides again on its own.
                    sSQL = Replace(sSQL, "BB_Name", Replace(sPayerName, "'", "''"), 1, -1, CompareMethod.Text)
                    ' The amount is inserted with Str(), so its decimal separator is always a
                    ' period.
                    sSQL = Replace(sSQL, "BB_Amount", Trim$(Str(oPayment.MON_InvoiceAmount)), 1, -1, CompareMethod.Text)

                    ' First, check for EXACT match
                    lFoundIndex = -1
                    ' Counts the customers accepted by the exact pass. This count alone decides
                    ' whether the second pass runs.
                    lExactMatchesAdded = 0
                    oMyERPDal.SQL = sSQL
                    ' A failed execution throws below. The Catch at the end turns that into
                    ' MATCH_Reset and False instead of letting it reach the caller.
                    If oMyERPDal.Reader_Execute(iArrayIndex) Then
                        If oMyERPDal.Reader_HasRows Then

                            ' On each pass of the loop, the current row's values are read from
                            ' oMyERPDal's properties.
                            Do While oMyERPDal.Reader_ReadERPRecord
                                bAddData = False
                                ' When the payment's ExtraD3 is empty, every row qualifies. When
                                ' ExtraD3 holds anything, only rows whose MyField is exactly "M"
                                ' are kept, and in this pass MyField is compared without trimming.
                                If EmptyString(oPayment.ExtraD3) Then
                                    bAddData = True
                                Else
                                    If oMyERPDal.MyField = "M" Then
                                        bAddData = True
                                    End If
                                End If

                                If bAddData Then
                                    bContinue = True
                                    ' The template doubles as a switch: a field is compared only
                                    ' when its BBRET_ marker appears somewhere in the SQL text.
                                    ' Name, zip and adr2 must then equal the payer's values after
                                    ' both sides are trimmed, and one mismatch drops the row.
                                    If InStr(1, sSQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                        If oMyERPDal.Name.Trim = oPayment.E_Name.Trim Then
                                        Else
                                            bContinue = False
                                        End If
                                    End If
                                    If InStr(1, sSQL, "BBRET_ZIP", CompareMethod.Text) > 0 And bContinue Then
                                        If oMyERPDal.ZIP.Trim = oPayment.E_Zip.Trim Then
                                        Else
                                            bContinue = False
                                        End If
                                    End If
                                    If InStr(1, sSQL, "BBRET_Adr2", CompareMethod.Text) > 0 And bContinue Then
                                        If oMyERPDal.Adr2.Trim = oPayment.E_Adr2.Trim Then
                                        Else
                                            bContinue = False
                                        End If
                                    End If

                                    If bContinue Then
                                        'Add values but first run a check to see whether the customer is already on the list
                                        bAdd = True
                                        ' Rows whose customer number is already stored are
                                        ' skipped, so each column is one distinct customer. For
                                        ' example, rows for customers 100, 100 and 200 yield two
                                        ' columns.
                                        If iExactMatches = -1 Then
                                            bAdd = True
                                        Else
                                            For e = 0 To aAccountArray.GetUpperBound(1)
                                                If aAccountArray(6, e) = oMyERPDal.CustomerNo Then
                                                    bAdd = False
                                                End If
                                            Next e
                                        End If

                                        If bAdd Then
                                            'add details for unique customer
                                            iExactMatches = iExactMatches + 1
                                            ' Preserve can only resize the last dimension. That is
                                            ' why customers are columns and the seven fields are
                                            ' rows.
                                            ReDim Preserve aAccountArray(6, iExactMatches)
                                            aAccountArray(0, iExactMatches) = oMyERPDal.Name
                                            aAccountArray(1, iExactMatches) = oMyERPDal.ZIP
                                            aAccountArray(2, iExactMatches) = oMyERPDal.Adr2
                                            aAccountArray(3, iExactMatches) = oMyERPDal.InvoiceNo
                                            ' Row 4 stays Nothing when the row's MyField is empty.
                                            If Not EmptyString(oMyERPDal.MyField) Then
                                                aAccountArray(4, iExactMatches) = oMyERPDal.MyField
                                            End If
                                            aAccountArray(5, iExactMatches) = oMyERPDal.MatchID
                                            ' The customer number is the key that every duplicate
                                            ' scan compares, so it must always be filled for a
                                            ' stored column.
                                            aAccountArray(6, iExactMatches) = oMyERPDal.CustomerNo
                                            lExactMatchesAdded = lExactMatchesAdded + 1
                                        End If
                                    End If
                                End If 'If bAddData Then

                            Loop  'Loop through all proposals from the SQL
                        Else
                            'No match. Return false.
                            bMatchFound = False
                            ' No rows at all means the second pass, which reruns this same SQL, is
                            ' skipped and False is returned at once.
                            SpecialMatch_NorskFenratia = False
                            Exit Function
                        End If
                        ' The reader is closed before the second pass, which reopens it with the
                        ' same SQL.
                        oMyERPDal.Reader_Close()
                    Else
                        bMatchFound = False
                        Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                    End If

                    ' At least one customer passed the field comparisons.
                    ' NorskFenratiaFindCorrectItem receives the columns, their count and the text
                    ' describing this kind of match.
                    If lExactMatchesAdded > 0 Then
                        ' Some matches in our exact match; let the function sort the most likely out
                        bMatchFound = NorskFenratiaFindCorrectItem(aAccountArray, oPayment, lExactMatchesAdded, True, "Avstemt på identiske navn/adresse", False, "NORSK_FENRATIA")
                    Else
                        'Second try, all proposals from the SQL
                        lFoundIndex = -1
                        ' The second pass uses the same SQL but skips the BBRET_ field
                        ' comparisons, so every row passing the ExtraD3 filter becomes a
                        ' candidate. The counters start over, and aAccountArray is still Nothing
                        ' because this pass only runs when the exact pass stored nothing.
                        lExactMatchesAdded = 0
                        iExactMatches = -1
                        oMyERPDal.SQL = sSQL
                        If oMyERPDal.Reader_Execute(iArrayIndex) Then
                            If oMyERPDal.Reader_HasRows Then

                                Do While oMyERPDal.Reader_ReadERPRecord

                                    bAddData = False
                                    If EmptyString(oPayment.ExtraD3) Then
                                        bAddData = True
                                    Else
                                        ' Unlike the exact pass, MyField is trimmed here. A padded
                                        ' value such as "M " is therefore accepted in this pass
                                        ' only.
                                        If oMyERPDal.MyField.Trim = "M" Then
                                            bAddData = True
                                        End If
                                    End If

                                    'Run a check for unique customer numbers.
                                    bAdd = True
                                    ' Here the duplicate check runs before the ExtraD3 filter is
                                    ' applied. The outcome matches the exact pass, because a row
                                    ' is stored only when both allow it.
                                    If iExactMatches = -1 Then
                                        bAdd = True
                                    Else
                                        For e = 0 To aAccountArray.GetUpperBound(1)
                                            If aAccountArray(6, e) = oMyERPDal.CustomerNo Then
                                                bAdd = False
                                            End If
                                        Next e
                                    End If

                                    If bAdd Then
                                        If bAddData Then
                                            'add details for unique customer
                                            iExactMatches = iExactMatches + 1
                                            ReDim Preserve aAccountArray(6, iExactMatches)
                                            aAccountArray(0, iExactMatches) = oMyERPDal.Name
                                            aAccountArray(1, iExactMatches) = oMyERPDal.ZIP
                                            aAccountArray(2, iExactMatches) = oMyERPDal.Adr2
                                            aAccountArray(3, iExactMatches) = oMyERPDal.InvoiceNo
                                            If Not EmptyString(oMyERPDal.MyField) Then
                                                aAccountArray(4, iExactMatches) = oMyERPDal.MyField
                                            End If
                                            aAccountArray(5, iExactMatches) = oMyERPDal.MatchID
                                            aAccountArray(6, iExactMatches) = oMyERPDal.CustomerNo
                                            lExactMatchesAdded = lExactMatchesAdded + 1
                                        End If
                                    End If

                                Loop  'Loop through all proposals from the SQL
                            Else
                                ' Rows existed in the first run, so this branch is reached only if
                                ' the rerun returns none. The result stays False.
                                bMatchFound = False
                            End If
                        Else
                            bMatchFound = False
                            Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                        End If

                        ' The description passed here differs from the exact pass, so the outcome
                        ' shows which pass produced it. When no row survived the filter, nothing
                        ' is called and the result stays False.
                        If lExactMatchesAdded > 0 Then
                            ' Some matches; let the function sort the most likely out
                            bMatchFound = NorskFenratiaFindCorrectItem(aAccountArray, oPayment, lExactMatchesAdded, True, "Forslag på 4 første i navn/adresse", False, "NORSK_FENRATIA")
                        End If
                    End If

                ' The account rule looks up rows by the payer's account number. It prefers
                ' customers whose name starts with the same word as the payer's and falls back to
                ' all customers on the account.
                Case "FENRATIA_ACCOUNT"
                    'Based on account and last name
                    ' -----------------------------------------
                    bMatchFound = False
                    ' With no payer account there is nothing to look up, so the rule returns
                    ' False.
                    If Not EmptyString(oPayment.E_Account) Then
                        sSQL = Replace(sMySQL, "BB_AccountNo", Replace(oPayment.E_Account, "'", "''"), 1, -1, CompareMethod.Text)
                    Else
                        bMatchFound = False
                        Exit Function
                    End If

                    oMyERPDal.SQL = sSQL
                    ' A failed execution is thrown and ends in the Catch, as in the name and giver
                    ' rules.
                    If oMyERPDal.Reader_Execute(iArrayIndex) Then
                        lFoundIndex = -1
                        lExactMatchesAdded = 0
                        If oMyERPDal.Reader_HasRows Then
                            Do While oMyERPDal.Reader_ReadERPRecord

                                bAddData = False
                                If EmptyString(oPayment.ExtraD3) Then
                                    bAddData = True
                                Else
                                    If oMyERPDal.MyField.Trim = "M" Then
                                        bAddData = True
                                    End If
                                End If

                                If bAddData Then
                                    bContinue = True
                                    If InStr(1, sSQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                        'Compare the part left of the first space
                                        iEndOfFirstName = InStr(1, oMyERPDal.Name.Trim, " ", CompareMethod.Binary)
                                        ' Only the text before the first space of the trimmed name
                                        ' is compared. InStr gives the 1-based position of the
                                        ' space: for "Hansen Ola" it is 7, so Substring(0, 6)
                                        ' yields "Hansen". A position of 1 or 2, or no space at
                                        ' all (0), compares the whole trimmed name instead.
                                        If iEndOfFirstName > 2 Then
                                            sDBText = oMyERPDal.Name.Trim.Substring(0, iEndOfFirstName - 1)
                                        Else
                                            sDBText = oMyERPDal.Name.Trim
                                        End If
                                        ' The payer name is cut by the same rule, and the two
                                        ' results must be equal as plain strings.
                                        iEndOfFirstName = InStr(1, Trim(oPayment.E_Name), " ", CompareMethod.Binary)
                                        If iEndOfFirstName > 2 Then
                                            sBBText = oPayment.E_Name.Trim.Substring(0, iEndOfFirstName - 1)
                                        Else
                                            sBBText = oPayment.E_Name.Trim
                                        End If
                                        ' A mismatch keeps the row out of aAccountArray only; the
                                        ' row can still enter aFolkeAccountArray below.
                                        If sDBText = sBBText Then
                                        Else
                                            bContinue = False
                                        End If
                                    End If

                                    ' This repeats the ExtraD3 test that already admitted the row,
                                    ' so it is always True inside this block. Every filtered row
                                    ' therefore reaches the fallback list, whatever the first-word
                                    ' comparison said.
                                    bAddToFolkeArray = False
                                    If EmptyString(oPayment.ExtraD3) Then
                                        bAddToFolkeArray = True
                                    Else
                                        If oMyERPDal.MyField.Trim = "M" Then
                                            bAddToFolkeArray = True
                                        End If
                                    End If

                                    ' Rows that passed the first-word test are stored once per
                                    ' customer. They use the same column layout and duplicate
                                    ' check as the name rule.
                                    If bContinue Then
                                        bAdd = True
                                        If iExactMatches = -1 Then
                                            bAdd = True
                                        Else
                                            For e = 0 To aAccountArray.GetUpperBound(1)
                                                If aAccountArray(6, e) = oMyERPDal.CustomerNo Then
                                                    bAdd = False
                                                End If
                                            Next e
                                        End If
                                        If bAdd Then
                                            'add details for unique customer
                                            iExactMatches = iExactMatches + 1
                                            ReDim Preserve aAccountArray(6, iExactMatches)
                                            aAccountArray(0, iExactMatches) = oMyERPDal.Name
                                            aAccountArray(1, iExactMatches) = oMyERPDal.ZIP
                                            aAccountArray(2, iExactMatches) = oMyERPDal.Adr2
                                            aAccountArray(3, iExactMatches) = oMyERPDal.InvoiceNo
                                            If Not EmptyString(oMyERPDal.MyField) Then
                                                aAccountArray(4, iExactMatches) = oMyERPDal.MyField
                                            End If
                                            aAccountArray(5, iExactMatches) = oMyERPDal.MatchID
                                            aAccountArray(6, iExactMatches) = oMyERPDal.CustomerNo
                                            lExactMatchesAdded = lExactMatchesAdded + 1
                                        End If
                                    End If

                                    ' The fallback list has its own counter and its own duplicate
                                    ' scan, so one customer can appear in both lists.
                                    If bAddToFolkeArray Then
                                        bAdd = True
                                        If iFolkeExactMatches = -1 Then
                                            bAdd = True
                                        Else
                                            For e = 0 To aFolkeAccountArray.GetUpperBound(1)
                                                If aFolkeAccountArray(6, e) = oMyERPDal.CustomerNo Then
                                                    bAdd = False
                                                End If
                                            Next e
                                        End If
                                        If bAdd Then
                                            'add details for unique customer
                                            iFolkeExactMatches = iFolkeExactMatches + 1
                                            ReDim Preserve aFolkeAccountArray(6, iFolkeExactMatches)
                                            aFolkeAccountArray(0, iFolkeExactMatches) = oMyERPDal.Name
                                            aFolkeAccountArray(1, iFolkeExactMatches) = oMyERPDal.ZIP
                                            aFolkeAccountArray(2, iFolkeExactMatches) = oMyERPDal.Adr2
                                            aFolkeAccountArray(3, iFolkeExactMatches) = oMyERPDal.InvoiceNo
                                            If Not EmptyString(oMyERPDal.MyField) Then
                                                aFolkeAccountArray(4, iFolkeExactMatches) = oMyERPDal.MyField
                                            End If
                                            aFolkeAccountArray(5, iFolkeExactMatches) = oMyERPDal.MatchID
                                            aFolkeAccountArray(6, iFolkeExactMatches) = oMyERPDal.CustomerNo
                                            lFolkeExactMatchesAdded = lFolkeExactMatchesAdded + 1
                                        End If
                                    End If
                                End If 'If bAddData Then

                            Loop  'Loop through all proposals from the SQL

                            'Avstem forst basert på konto og etternavn
                            If lExactMatchesAdded > 0 Then
                                ' Customers whose first name word matched take priority. Only when
                                ' none matched are all account hits, one per customer, offered
                                ' instead. Both calls pass the same description and an empty last
                                ' argument, unlike the name rule.
                                bMatchFound = NorskFenratiaFindCorrectItem(aAccountArray, oPayment, CInt(lExactMatchesAdded), True, "Avstemt på konto og etternavn", False, "")
                            ElseIf lFolkeExactMatchesAdded > 0 Then
                                bMatchFound = NorskFenratiaFindCorrectItem(aFolkeAccountArray, oPayment, CInt(lFolkeExactMatchesAdded), True, "Avstemt på konto og etternavn", False, "")
                            End If
                        Else
                            bMatchFound = False
                        End If
                    Else
                        bMatchFound = False
                        Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                    End If

                ' The giver rule looks up the extracted invoice number together with the payer
                ' zip, then judges the returned rows by their amount.
                Case "FENRATIA_GIVER"
                    bMatchFound = False
                    ' Only payments with exactly one invoice are handled; otherwise the result
                    ' stays False.
                    If oPayment.Invoices.Count = 1 Then
                        'Det skal søkes på både Giver og beløp
                        For e = 1 To UBound(aInvDesc, 2) 'Possibly several Invoice info
                            If Len(aInvDesc(iDescriptionType, e)) > 0 Then
                                oPayment.MATCH_NoOfLeadingZeros = 0
                                oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, e)
                                oPayment.MATCH_ExtractInvoiceNo()
                            End If
                        Next e
                        ' Goes on only when the extraction yielded exactly one possible invoice
                        ' number, so the loop below makes a single pass.
                        If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                            For e = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                                'Strip leading zeros
                                sFindInvoiceAmount = oPayment.E_Zip
                                ' Leading zeros are stripped from the payer zip one at a time:
                                ' "00150" becomes "150", and an all-zero value such as "000"
                                ' becomes empty. The loop bound is fixed at the starting length,
                                ' which is enough to remove every character.
                                For i = 1 To Len(sFindInvoiceAmount)
                                    If Left(sFindInvoiceAmount, 1) = "0" Then
                                        sFindInvoiceAmount = Mid(sFindInvoiceAmount, 2)
                                    Else
                                        Exit For
                                    End If
                                Next i

                                ' BB_InvoiceIdentifier receives the extracted number and BB_Zip
                                ' the zero-stripped value. Any other placeholder in the template
                                ' is left as it is.
                                sSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(oPayment.MATCH_InvoiceNumber, "'", "''"), 1, -1, CompareMethod.Text)
                                sSQL = Replace(sSQL, "BB_Zip", Replace(sFindInvoiceAmount, "'", "''"), 1, -1, CompareMethod.Text)

                                oMyERPDal.SQL = sSQL
                                If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                    lFoundIndex = -1
                                    lExactMatchesAdded = 0
                                    If oMyERPDal.Reader_HasRows Then
                                        'We have one or more records
                                        bSame = False
                                        ' Per-query state: bSame means a row with the payment's
                                        ' amount has been kept, and bSameGiver means a second such
                                        ' row exists. i counts the rows read, and the sReturned
                                        ' values hold the data of the kept row.
                                        bSameGiver = False
                                        i = 0
                                        sReturnedCustomerNo = vbNullString
                                        sReturnedInvoiceNo = vbNullString
                                        sReturnedMyField = vbNullString
                                        sReturnedMatchID = vbNullString
                                        sReturnedName = vbNullString
                                        sReturnedZIP = vbNullString
                                        sReturnedAdr2 = vbNullString
                                        Do While oMyERPDal.Reader_ReadERPRecord
                                            i = i + 1
                                            ' The first row is always kept as a fallback, and it
                                            ' sets bSame only if its amount equals the payment's.
                                            ' A later row is considered only when its amount
                                            ' matches. If no match was kept yet, it replaces the
                                            ' fallback and sets bSame; otherwise bSameGiver is set
                                            ' and reading stops. For amounts 50, 100, 100 against
                                            ' a payment of 100: row 1 is kept, row 2 replaces it,
                                            ' and row 3 stops the loop.
                                            If oMyERPDal.Amount = oPayment.MON_InvoiceAmount Or i = 1 Then
                                                If bSame Then
                                                    'We have more than one match on amount
                                                    bSameGiver = True
                                                    Exit Do
                                                Else
                                                    If i = 1 Then
                                                        If oMyERPDal.Amount = oPayment.MON_InvoiceAmount Then
                                                            bSame = True
                                                        End If
                                                    Else
                                                        bSame = True
                                                    End If
                                                    lFoundIndex = e
                                                    sReturnedCustomerNo = oMyERPDal.CustomerNo
                                                    sReturnedInvoiceNo = oMyERPDal.InvoiceNo
                                                    sReturnedMyField = oMyERPDal.MyField
                                                    sReturnedMatchID = oMyERPDal.MatchID
                                                    sReturnedName = oMyERPDal.Name
                                                    sReturnedZIP = oMyERPDal.ZIP
                                                    ' The address is taken from Address here, not from
                                                    ' Adr2 as in the candidate arrays.
                                                    sReturnedAdr2 = oMyERPDal.Address
                                                End If
                                            End If
                                        Loop
                                        ' An amount match was found, so the payment's invoice is
                                        ' marked matched on GL with the kept customer number,
                                        ' trimmed.
                                        If bSame Then
                                            For Each oInvoice In oPayment.Invoices
                                                oInvoice.MATCH_Matched = True
                                                oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL
                                                oInvoice.CustomerNo = sReturnedCustomerNo.Trim
                                                ' Invoice number, MyField and match ID are filled
                                                ' only when the invoice has no number yet. MyField
                                                ' and MATCH_ID additionally need their BBRET_ marker
                                                ' in the template.
                                                If EmptyString(oInvoice.InvoiceNo) Then
                                                    oInvoice.InvoiceNo = sReturnedInvoiceNo
                                                    If InStr(1, sMySQL, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                        oInvoice.MyField = sReturnedMyField
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_MatchID", CompareMethod.Text) > 0 Then
                                                        oInvoice.MATCH_ID = sReturnedMatchID
                                                    End If
                                                End If
                                                ' add freetext:
                                                If bSameGiver Then
                                                    ' Two free texts are added: first the match
                                                    ' description, then the customer summary built
                                                    ' below.
                                                    oFreetext = oInvoice.Freetexts.Add()
                                                    oFreetext.Qualifier = 3
                                                    oFreetext.Text = "Forslagsavstemt på givernr./beløp"

                                                    ' The summary is the trimmed customer number,
                                                    ' followed by "-name", "-zip" and "-address" for
                                                    ' each value that is non-empty and whose BBRET_
                                                    ' marker the template contains, matched
                                                    ' case-insensitively. For example, customer 1234
                                                    ' with name "Hansen Ola", zip "0150" and no address
                                                    ' marker gives "1234-Hansen Ola-0150".
                                                    sName = sReturnedCustomerNo.Trim
                                                    If InStr(1, sMySQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                        If Not String.IsNullOrEmpty(sReturnedName) Then
                                                            sName = sName + "-" + sReturnedName.Trim
                                                        End If
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_Zip", CompareMethod.Text) > 0 Then
                                                        If Not String.IsNullOrEmpty(sReturnedZIP) Then
                                                            sName = sName + "-" + sReturnedZIP.Trim
                                                        End If
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_Adr2", CompareMethod.Text) > 0 Then
                                                        If Not String.IsNullOrEmpty(sReturnedAdr2) Then
                                                            sName = sName + "-" + sReturnedAdr2.Trim
                                                        End If
                                                    End If
                                                    oFreetext = oInvoice.Freetexts.Add()
                                                    oFreetext.Qualifier = 3
                                                    oFreetext.Text = sName
                                                Else
                                                    ' A single amount match gets the same two free
                                                    ' texts, with the wording for a direct match.
                                                    oFreetext = oInvoice.Freetexts.Add()
                                                    oFreetext.Qualifier = 3
                                                    oFreetext.Text = "Avstemt på givernr./beløp"
                                                    sName = sReturnedCustomerNo.Trim
                                                    If InStr(1, sMySQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                        If Not String.IsNullOrEmpty(sReturnedName) Then
                                                            sName = sName + "-" + sReturnedName.Trim
                                                        End If
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_Zip", CompareMethod.Text) > 0 Then
                                                        If Not String.IsNullOrEmpty(sReturnedZIP) Then
                                                            sName = sName + "-" + sReturnedZIP.Trim
                                                        End If
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_Adr2", CompareMethod.Text) > 0 Then
                                                        If Not String.IsNullOrEmpty(sReturnedAdr2) Then
                                                            sName = sName + "-" + sReturnedAdr2.Trim
                                                        End If
                                                    End If
                                                    oFreetext = oInvoice.Freetexts.Add()
                                                    oFreetext.Qualifier = 3
                                                    oFreetext.Text = sName
                                                End If
                                            Next
                                            ' Both outcomes set Matched. Only the recorded
                                            ' description tells a unique amount match apart from
                                            ' one where a second candidate with the same amount
                                            ' exists.
                                            If bSameGiver Then
                                                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                                                oPayment.MATCH_HowMatched = "Forslagsavstemt på givernr./beløp"
                                            Else
                                                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                                                oPayment.MATCH_HowMatched = "Avstemt på givernr./beløp"
                                            End If
                                            bMatchFound = True
                                            ' Leaves the For e loop, which only has one pass here.
                                            Exit For
                                        ElseIf i = 1 Then
                                            'We have the same customer, but the amount is not the same
                                            For Each oInvoice In oPayment.Invoices
                                                ' Exactly one row came back and its amount differs.
                                                ' Its data is applied, but the payment is only
                                                ' marked as a proposed match. The customer number is
                                                ' stored untrimmed on the invoice, while the summary
                                                ' below uses the trimmed value.
                                                oInvoice.MATCH_Matched = True
                                                oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL
                                                oInvoice.CustomerNo = sReturnedCustomerNo
                                                If EmptyString(oInvoice.InvoiceNo) Then
                                                    oInvoice.InvoiceNo = sReturnedInvoiceNo
                                                    If InStr(1, sMySQL, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                        oInvoice.MyField = sReturnedMyField
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_MatchID", CompareMethod.Text) > 0 Then
                                                        oInvoice.MATCH_ID = sReturnedMatchID
                                                    End If
                                                End If
                                                sName = sReturnedCustomerNo.Trim
                                                If InStr(1, sMySQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                    If Not String.IsNullOrEmpty(sReturnedName) Then
                                                        sName = sName + "-" + sReturnedName.Trim
                                                    End If
                                                End If
                                                If InStr(1, sMySQL, "BBRET_Zip", CompareMethod.Text) > 0 Then
                                                    If Not String.IsNullOrEmpty(sReturnedZIP) Then
                                                        sName = sName + "-" + sReturnedZIP.Trim
                                                    End If
                                                End If
                                                If InStr(1, sMySQL, "BBRET_Adr2", CompareMethod.Text) > 0 Then
                                                    If Not String.IsNullOrEmpty(sReturnedAdr2) Then
                                                        sName = sName + "-" + sReturnedAdr2.Trim
                                                    End If
                                                End If
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Qualifier = 3
                                                oFreetext.Text = sName
                                            Next
                                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched
                                            oPayment.MATCH_HowMatched = "Avstemt på givernr."
                                            bMatchFound = True

                                        Else
                                            ' Return what we have as a record to be manually matched
                                            For Each oInvoice In oPayment.Invoices
                                                ' Several rows came back and none had the payment's
                                                ' amount, so the first row's data is applied as the
                                                ' result.
                                                oInvoice.MATCH_Matched = True
                                                oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL
                                                oInvoice.CustomerNo = sReturnedCustomerNo
                                                If EmptyString(oInvoice.InvoiceNo) Then
                                                    oInvoice.InvoiceNo = sReturnedInvoiceNo
                                                    If InStr(1, sMySQL, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                        oInvoice.MyField = sReturnedMyField
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_MatchID", CompareMethod.Text) > 0 Then
                                                        oInvoice.MATCH_ID = sReturnedMatchID
                                                    End If
                                                End If
                                                ' These assignments repeat the ones just above;
                                                ' their net effect is that CustomerNo ends up
                                                ' trimmed.
                                                oInvoice.MATCH_Matched = True
                                                oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL
                                                oInvoice.CustomerNo = sReturnedCustomerNo.Trim
                                                If EmptyString(oInvoice.InvoiceNo) Then
                                                    oInvoice.InvoiceNo = sReturnedInvoiceNo
                                                    If InStr(1, sMySQL, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                        oInvoice.MyField = sReturnedMyField
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_MatchID", CompareMethod.Text) > 0 Then
                                                        oInvoice.MATCH_ID = sReturnedMatchID
                                                    End If
                                                End If
                                                sName = sReturnedCustomerNo.Trim
                                                If InStr(1, sMySQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                    If Not String.IsNullOrEmpty(sReturnedName) Then
                                                        sName = sName + "-" + sReturnedName.Trim
                                                    End If
                                                End If
                                                If InStr(1, sMySQL, "BBRET_Zip", CompareMethod.Text) > 0 Then
                                                    If Not String.IsNullOrEmpty(sReturnedZIP) Then
                                                        sName = sName + "-" + sReturnedZIP.Trim
                                                    End If
                                                End If
                                                If InStr(1, sMySQL, "BBRET_Adr2", CompareMethod.Text) > 0 Then
                                                    If Not String.IsNullOrEmpty(sReturnedAdr2) Then
                                                        sName = sName + "-" + sReturnedAdr2.Trim
                                                    End If
                                                End If
                                                oFreetext = oInvoice.Freetexts.Add()
                                                oFreetext.Qualifier = 3
                                                oFreetext.Text = sName
                                            Next
                                            ' This several-row case sets Matched with a proposal
                                            ' description, whereas the single-row case above sets
                                            ' ProposedMatched.
                                            oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                                            oPayment.MATCH_HowMatched = "Forslagsavstemt på givernr."
                                            bMatchFound = True

                                        End If
                                    Else
                                        ' No records found
                                        bMatchFound = False

                                    End If 'If oMyERPDal.Reader_HasRows Then

                                Else
                                    bMatchFound = False
                                    ' This exception is handled by the Catch at the end, which
                                    ' resets the payment and returns False.
                                    Throw New Exception(LRSCommon(45002) & oMyERPDal.ErrorMessage)
                                End If 'If oMyERPDal.Reader_Execute(iArrayIndex) Then

                            Next e
                        End If 'If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                    End If  'If oPayment.Invoices.Count = 1 Then

                ' The KID rule checks the extracted number against each configured KID layout,
                ' then looks up the part of it that the layout selects.
                Case "FENRATIA_KID"
                    'Check for one invoice, and a special length KID
                    If oPayment.Invoices.Count = 1 Then
                        ' Extracts the invoice number the same way as the giver rule, reading
                        ' aInvDesc from column 1 onward.
                        For e = 1 To UBound(aInvDesc, 2) 'Possibly several Invoice info
                            If Len(aInvDesc(iDescriptionType, e)) > 0 Then
                                oPayment.MATCH_NoOfLeadingZeros = 0
                                oPayment.MATCH_InvoiceDescription = aInvDesc(iDescriptionType, e)
                                oPayment.MATCH_ExtractInvoiceNo()
                            End If
                        Next e
                        If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                            ' Without KID layouts there is nothing to check against, so the result
                            ' stays False. bMatchFound keeps its initial False because this branch
                            ' never clears it.
                            If Not Array_IsEmpty(aKIDDesc) Then
                                For e = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                                    'Check all aKIDDesc
                                    sInvoiceGiverNo = oPayment.MATCH_InvoiceNumber

                                    ' Each column of aKIDDesc is one layout. Row 0 is the required
                                    ' length, rows 5 and 6 are the start and length of the part to
                                    ' look up, and row 7 is the check-digit rule (10 or 11). Val
                                    ' turns a non-numeric entry into 0.
                                    For i = 0 To UBound(aKIDDesc, 2)
                                        bContinue = True
                                        ' A length mismatch rejects the layout. The check-digit
                                        ' test below still runs but cannot bring the layout back.
                                        If Len(sInvoiceGiverNo) = Val(aKIDDesc(0, i)) Then
                                            'Check lengths of the GiverField
                                        Else
                                            bContinue = False
                                        End If
                                        ' A rule value other than 10 or 11 skips the check-digit
                                        ' test entirely.
                                        If Val(aKIDDesc(7, i)) = 10 Then
                                            If Not IsModulus10(sInvoiceGiverNo) = True Then
                                                bContinue = False
                                            End If
                                        ElseIf Val(aKIDDesc(7, i)) = 11 Then
                                            If Not IsModulus11(sInvoiceGiverNo) = True Then
                                                bContinue = False
                                            End If
                                        End If

                                        If bContinue Then

                                            ' Mid takes the configured slice of the number: with
                                            ' start 1 and length 6, "1234567890" gives "123456". A
                                            ' start beyond the end of the string gives an empty
                                            ' identifier.
                                            sSQL = Replace(sMySQL, "BB_InvoiceIdentifier", Replace(Mid(sInvoiceGiverNo, CInt(Val(aKIDDesc(5, CInt(i)))), CInt(Val(aKIDDesc(6, CInt(i))))), "'", "''"), 1, -1, CompareMethod.Text)
                                            oMyERPDal.SQL = sSQL
                                            ' Here a failed execution is not thrown. lCount stays
                                            ' 0, this layout gives no match, and the next layout
                                            ' is tried.
                                            If oMyERPDal.Reader_Execute(iArrayIndex) Then
                                                lFoundIndex = -1
                                                lExactMatchesAdded = 0
                                                If oMyERPDal.Reader_HasRows Then
                                                    bSame = False
                                                    bSameGiver = False
                                                    lCount = 0
                                                    sReturnedCustomerNo = vbNullString
                                                    sReturnedInvoiceNo = vbNullString
                                                    sReturnedMyField = vbNullString
                                                    sReturnedMatchID = vbNullString
                                                    sReturnedName = vbNullString
                                                    sReturnedZIP = vbNullString
                                                    sReturnedAdr2 = vbNullString
                                                    Do While oMyERPDal.Reader_ReadERPRecord
                                                        lCount = lCount + 1
                                                        ' Only a unique hit counts. The first row is kept,
                                                        ' and a second row sets lCount back to 0 and stops
                                                        ' reading, so an ambiguous identifier matches
                                                        ' nothing.
                                                        If lCount = 1 Then
                                                            sReturnedCustomerNo = oMyERPDal.CustomerNo
                                                            sReturnedInvoiceNo = oMyERPDal.InvoiceNo
                                                            sReturnedMyField = oMyERPDal.MyField
                                                            sReturnedMatchID = oMyERPDal.MatchID
                                                            sReturnedName = oMyERPDal.Name
                                                            sReturnedZIP = oMyERPDal.ZIP
                                                            sReturnedAdr2 = oMyERPDal.Address
                                                        Else
                                                            lCount = 0
                                                            Exit Do
                                                        End If
                                                    Loop
                                                End If
                                            End If

                                            ' Exactly one row came back, so the invoice is matched
                                            ' to it and the search over layouts ends.
                                            If lCount = 1 Then
                                                'Match Invoice
                                                For Each oInvoice In oPayment.Invoices
                                                    oInvoice.MATCH_Matched = True
                                                    oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL
                                                    oInvoice.CustomerNo = sReturnedCustomerNo
                                                    ' Unlike the giver rule, the invoice number is
                                                    ' overwritten even when the invoice already had one.
                                                    oInvoice.InvoiceNo = sReturnedInvoiceNo
                                                    If InStr(1, sMySQL, "BBRET_MyField", CompareMethod.Text) > 0 Then
                                                        oInvoice.MyField = sReturnedMyField
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_MatchID", CompareMethod.Text) > 0 Then
                                                        oInvoice.MATCH_ID = sReturnedMatchID
                                                    End If
                                                    ' The summary is built from untrimmed values, in the
                                                    ' same order as in the giver rule, and is added only
                                                    ' when it is non-empty.
                                                    sName = sReturnedCustomerNo
                                                    If InStr(1, sMySQL, "BBRET_Name", CompareMethod.Text) > 0 Then
                                                        If Not EmptyString(sReturnedName) Then
                                                            sName = sName + "-" + sReturnedName
                                                        End If
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_Zip", CompareMethod.Text) > 0 Then
                                                        If Not EmptyString(sReturnedZIP) Then
                                                            sName = sName + "-" + sReturnedZIP
                                                        End If
                                                    End If
                                                    If InStr(1, sMySQL, "BBRET_Adr2", CompareMethod.Text) > 0 Then
                                                        If Not EmptyString(sReturnedAdr2) Then
                                                            sName = sName + "-" + sReturnedAdr2
                                                        End If
                                                    End If
                                                    If Not EmptyString(sName) Then
                                                        oFreetext = oInvoice.Freetexts.Add()
                                                        oFreetext.Qualifier = 3
                                                        oFreetext.Text = sName
                                                    End If

                                                Next
                                                If oPayment.Invoices.Count > 1 Then
                                                    oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                                                    oPayment.MATCH_HowMatched = "Forslagsavstemt på KID"
                                                Else
                                                    oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                                                    oPayment.MATCH_HowMatched = "Avstemt på KID"
                                                End If
                                                oPayment.MATCH_Reset()
                                                bMatchFound = True
                                                ' Exits only the For i loop over layouts. The outer
                                                ' For e loop then ends, because it runs just once.
                                                Exit For
                                            End If

                                        End If 'If bContinue Then
                                    Next i

                                Next e
                            End If
                        End If 'If oPayment.MATCH_PossibleNumberOfInvoices = 1 Then
                    End If  'If oPayment.Invoices.Count = 1 Then

            End Select

        Catch ex As Exception

            ' Every exception from the branches above ends here. The payment's match state is
            ' reset and False is returned, so these errors are not passed on to the caller.
            oPayment.MATCH_Reset()
            bMatchFound = False
        End Try
        ' Reached after any branch completes normally and after the Catch. The early Exit Function
        ' paths skip this line.
        SpecialMatch_NorskFenratia = bMatchFound
    End Function


End Module
