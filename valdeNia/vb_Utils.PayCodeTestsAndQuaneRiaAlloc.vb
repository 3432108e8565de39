' Provides shared helpers for path cleanup, reference and text transformations, pay-code
' classification, and building a posting allocation table from a payment's matched invoices.
' Option Compare Text makes every string =, <, > and Select Case in the module case-insensitive,
' and the pay-code range tests compare strings, not numbers. The classifiers stand alone, except
' that IsKIDPayment combines IsOCR and IsAutogiro. EmptyString is the blank test that several
' routines reuse. QuaneRiaCreateAllocArray makes three passes over one array it builds itself: it
' groups final invoices into rows, checks the grouped sums for negative or excessive postings,
' then, when exporting, tries to move negative rows onto a positive row. It reports problems
' through its ByRef error arguments.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Partial Module vb_Utils
    '*****
	

    '*****
    Private Function UnqualifyPath(ByRef sPath As String) As String
        ' Removes at most one trailing backslash, so "C:\Temp\\" becomes "C:\Temp\" and "C:\"
        ' becomes "C:". An empty string is returned unchanged, and the ByRef argument is never
        ' modified.
        If Len(sPath) > 0 Then
            If Right(sPath, 1) = "\" Then
                UnqualifyPath = Left(sPath, Len(sPath) - 1)
            Else
                UnqualifyPath = sPath
            End If
        Else
            UnqualifyPath = sPath
        End If


    End Function

    '*****
    Public Function getlongpath(ByVal CmdLineIn As String)
        'Convert a shortPath (muligens med korte filnavn) til
        ' et longpath
        Dim lRet As Integer
        ' The function is declared without a return type, so under Option Strict Off it returns an
        ' Object holding a String: either the expanded path or the input with its quotes removed.
        Dim sShortPath As String
        Dim sLongPath As String
        Dim lBufferLen As Integer
        '
        If CmdLineIn <> "" Then
            ' One leading and one trailing quote, single or double, are stripped independently, so
            ' a path wrapped in double quotes loses both, and a path with only an opening quote
            ' loses just that one.
            If Left(CmdLineIn, 1) = "'" Or Left(CmdLineIn, 1) = """" Then
                CmdLineIn = Right(CmdLineIn, Len(CmdLineIn) - 1)
            End If
            If Right(CmdLineIn, 1) = "'" Or Right(CmdLineIn, 1) = """" Then
                CmdLineIn = Left(CmdLineIn, Len(CmdLineIn) - 1)
            End If
        End If
        '
        sLongPath = Space(260)
        'Fyll ut med nullkarakter (Define as null-terminated (ASCIIZ) strings)
        sShortPath = CmdLineIn & Chr(0)
        ' GetLongPathName takes the buffer size in characters. The Space fill gives it a writable
        ' buffer of 260 characters, the usual Windows path limit.
        lBufferLen = Len(sLongPath)
        lRet = GetLongPathName(sShortPath, sLongPath, lBufferLen)
        '

        If lRet > 0 Then
            ' When the buffer is too small, GetLongPathName returns the size it needs including
            ' the terminating null, which is larger than the buffer. The buffer is then rebuilt at
            ' exactly that size and the call is repeated with the same input.
            If lRet > Len(sLongPath) Then
                sLongPath = Space(lRet)
                sShortPath = CmdLineIn & Chr(0)
                lBufferLen = Len(sLongPath)
                lRet = GetLongPathName(sShortPath, sLongPath, lBufferLen)
            End If
            ' On success the return value is the length without the terminator. If the call fails,
            ' the input path is returned.
            sLongPath = Trim(Left(sLongPath, lRet))
        Else
            ' A zero return means the call failed, for example for a path that does not exist, so
            ' the caller gets the input with its quotes already removed.
            sLongPath = CmdLineIn
        End If
        '
        getlongpath = sLongPath
        '
    End Function

    '*****
    Public Function TransformDnBNORReference(ByRef sREF As String) As String
        '--All payments for ZenmeTro NOR (sender)are handled here.
        'From  VB6 1.1.2001 form bbviewbabelfiles

        On Error GoTo ERR_TransformDnBNORReference

        ' Nothing and whitespace-only references return an empty string, and the caller's variable
        ' is left untouched in that case.
        If EmptyString(sREF) Then
            TransformDnBNORReference = ""
        Else

            Dim iS93010 As Short

            ' Because sREF is ByRef, the caller's variable changes too: it comes back upper-cased
            ' and, when it starts with a letter, with that letter replaced.
            sREF = UCase(sREF)
            iS93010 = Asc(Left(sREF, 1))

            ' ASCII 65 to 90 is A to Z. The letter becomes the last digit of its code minus 4: A
            ' is 65, giving 61 and "1"; B gives "2"; C gives "3"; Z is 90, giving 86 and "6". Str
            ' puts a leading space before positive numbers, hence the Trim before Right.
            If iS93010 > 64 And iS93010 < 91 Then

                '-First digit will be '3' if inpayment before 21.1.2001. After this date it will be A - C
                sREF = Right(Trim(Str(iS93010 - 4)), 1) & Mid(sREF, 2)

            End If

            TransformDnBNORReference = sREF

        End If

        On Error GoTo 0
        Exit Function

ERR_TransformDnBNORReference:

        ' Any runtime error is raised again with the same number and description, but with this
        ' function's name as the source.
        Err.Raise(Err.Number(), "TransformDnBNORReference", Err.Description)

    End Function

    ''' <summary>
    ''' Nothing counts as empty, and so does a string made only of whitespace, because String.Trim
    ''' removes all leading and trailing white-space characters.
    ''' </summary>
    Public Function EmptyString(ByVal sString As String) As Boolean

        If sString Is Nothing Then
            EmptyString = True
        Else
            If sString.Trim.Length = 0 Then
                EmptyString = True
            Else
                EmptyString = False
            End If
        End If

    End Function
    ''' <summary>
    ''' Blank text and the word NULL in any letter case count as empty, so "null" and "  " give
    ''' True. " NULL " with surrounding spaces does not match the word test, because only the length
    ''' check trims.
    ''' </summary>
    Public Function EmptyOrNullString(ByRef sString As String) As Boolean

        If Len(Trim(sString)) = 0 Or UCase(sString) = "NULL" Then
            EmptyOrNullString = True
        Else
            EmptyOrNullString = False
        End If

    End Function
    ''' <summary>
    ''' Uses an absolute tolerance, so 100.004 and 100.0 are equal while 1.02 and 1.00 are not.
    ''' Math.Abs makes the argument order irrelevant.
    ''' </summary>
    Public Function IsEqualAmount(ByRef d1 As Double, ByRef d2 As Double) As Boolean

        If Math.Abs(d1 - d2) < 0.01 Then  'Differs less than 1 cent/ore
            IsEqualAmount = True
        Else
            IsEqualAmount = False
        End If

    End Function

    ''' <summary>
    ''' Both bounds are string comparisons, so "510" through "520" give True. A shorter code such as
    ''' "51" also gives True, because it sorts between "509" and "521".
    ''' </summary>
    Public Function IsOCR(ByRef sPayCode As String) As Boolean

        If sPayCode > "509" And sPayCode < "521" Then
            IsOCR = True
        Else
            IsOCR = False
        End If

    End Function
    ''' <summary>
    ''' Only these six exact codes give True; a code with surrounding spaces does not match.
    ''' IsOutgoingKIDPayment accepts the same six.
    ''' </summary>
    Public Function IsFIK(ByRef sPayCode As String) As Boolean

        Dim bx As Boolean
        bx = False

        Select Case sPayCode

            Case "304", "311", "315", "371", "373", "375"
                bx = True
            Case Else
                bx = False
        End Select

        IsFIK = bx

    End Function
    ''' <summary>
    ''' A string range that accepts "611" through "616"; "610" and "617" themselves are excluded.
    ''' </summary>
    Public Function IsAutogiro(ByRef sPayCode As String) As Boolean

        If sPayCode > "610" And sPayCode < "617" Then
            IsAutogiro = True
        Else
            IsAutogiro = False
        End If

    End Function
    ''' <summary>
    ''' True for any code that IsOCR or IsAutogiro accepts, or for exactly "180"; the order of the
    ''' tests does not change the result.
    ''' </summary>
    Public Function IsKIDPayment(ByRef sPayCode As String) As Boolean

        If IsOCR(sPayCode) Then
            IsKIDPayment = True
        ElseIf IsAutogiro(sPayCode) Then
            IsKIDPayment = True
        ElseIf sPayCode = "180" Then
            IsKIDPayment = True  'Reg.61
        Else
            IsKIDPayment = False
        End If

    End Function


    ''' <summary>
    ''' Accepts thirteen fixed codes in four Case groups: 301 to 303, the six codes IsFIK accepts,
    ''' 331 and 332, and 341 and 344.
    ''' </summary>
    Public Function IsOutgoingKIDPayment(ByRef sPayCode As String) As Boolean

        Dim bx As Boolean
        bx = False
        'OCR Utbetalinger (Grp.2)
        Select Case sPayCode
            Case "301", "302", "303"
                bx = True
            Case "304", "311", "315", "371", "373", "375"
                bx = True
            Case "331", "332"
                bx = True
            Case "341", "344"
                bx = True
            Case Else
                bx = False
        End Select
        '
        IsOutgoingKIDPayment = bx
        '
    End Function
    ''' <summary>
    ''' Val reads the leading number, so "301" gives True and "510" gives False. An empty or
    ''' non-numeric code reads as 0 and also gives True.
    ''' </summary>
    Public Function IsOutgoingPayment(ByRef sPayCode As String) As Boolean

        Dim bx As Boolean
        bx = False

        If Val(sPayCode) < 500 Then
            IsOutgoingPayment = True
        Else
            IsOutgoingPayment = False
        End If


    End Function

    ''' <summary>
    ''' A payment counts as structured unless some invoice has both InvoiceNo and Unique_Id blank.
    ''' The first such invoice ends the loop early, and a payment with no invoices returns True.
    ''' </summary>
    Public Function IsStructuredPayment(ByRef oPayment As Payment) As Boolean

        Dim oInvoice As Invoice
        Dim bStructuredPayment As Boolean

        bStructuredPayment = True
        For Each oInvoice In oPayment.Invoices
            If EmptyString(oInvoice.InvoiceNo) Then
                If EmptyString(oInvoice.Unique_Id) Then
                    bStructuredPayment = False
                    Exit For
                End If
            End If
        Next oInvoice
        IsStructuredPayment = bStructuredPayment

    End Function


    ''' <summary>
    ''' A string range that accepts "331" through "360", with both bounds excluded.
    ''' </summary>
    Public Function IsSwedishDomesticPayType(ByRef sPayCode As String) As Boolean

        If sPayCode > "330" And sPayCode < "361" Then
            IsSwedishDomesticPayType = True
        Else
            IsSwedishDomesticPayType = False
        End If

    End Function


    ''' <summary>
    ''' With bExternal, single and double quotes are deleted, which cannot be undone. Otherwise '
    ''' becomes ^ and " becomes ~, which RetrieveIllegalCharactersInString maps back; for example
    ''' it's becomes it^s internally and its externally. Nothing returns an empty string.
    ''' </summary>
    Public Function ReplaceIllegalCharactersInString(ByRef sString As String, Optional ByRef bExternal As Boolean = False) As String

        If Not sString Is Nothing Then
            ReplaceIllegalCharactersInString = sString
            If bExternal Then
                ReplaceIllegalCharactersInString = Replace(ReplaceIllegalCharactersInString, "'", "", , , vbTextCompare)
            Else
                ReplaceIllegalCharactersInString = Replace(ReplaceIllegalCharactersInString, "'", "^", , , vbTextCompare)
            End If

            If bExternal Then

                ReplaceIllegalCharactersInString = Replace(ReplaceIllegalCharactersInString, Chr(34), "", , , vbTextCompare)
            Else
                ReplaceIllegalCharactersInString = Replace(ReplaceIllegalCharactersInString, Chr(34), "~", , , vbTextCompare)

            End If
        Else
            ReplaceIllegalCharactersInString = ""
        End If

    End Function

    ''' <summary>
    ''' Reverses the internal encoding of ReplaceIllegalCharactersInString. A ^ or ~ that was
    ''' already in the text before encoding is also turned into a quote. Blank input, including
    ''' spaces only, returns an empty string.
    ''' </summary>
    Public Function RetrieveIllegalCharactersInString(ByRef sString As String) As String

        If EmptyString(sString) Then
            RetrieveIllegalCharactersInString = ""
        Else
            RetrieveIllegalCharactersInString = sString
            RetrieveIllegalCharactersInString = Replace(RetrieveIllegalCharactersInString, "^", "'", , , vbTextCompare)
            RetrieveIllegalCharactersInString = Replace(RetrieveIllegalCharactersInString, "~", Chr(34), , , vbTextCompare)

            ' 25.07.2018 - can´t remove this, we must look for parts of the shortformed strings
            ' Added 14.01.2011 (to take care of changes in InvoiceData.InvoiceNo
            RetrieveIllegalCharactersInString = Replace(RetrieveIllegalCharactersInString, "@£Q", "'", , , vbTextCompare)
            ' The three-character markers contain neither ^ nor ~, so both encodings can appear in
            ' the same string and still be restored.
            RetrieveIllegalCharactersInString = Replace(RetrieveIllegalCharactersInString, "£@Q", Chr(34), , , vbTextCompare)

        End If

    End Function
    ''' <summary>
    ''' Returns a String array indexed as (column, row). Each row groups final non-zero invoices
    ''' that share CustomerNo, MATCH_ClientNo, the xDelim field 1 of MyField and the code. Columns:
    ''' 0 client, 1 field 1, 2 customer, 3 summed non-GL amount, 4 amount counted only for
    ''' MatchedOnInvoice, 5 error flag, 6 copy of column 4, 8 code. Amounts are in hundredths, as
    ''' the /100 in the messages shows. iErrorType ends with the last type assigned.
    ''' </summary>
    Public Function QuaneRiaCreateAllocArray(ByRef oPayment As Payment, ByRef sErrorMessage As String, ByRef bCalledFromAutoMatch As Boolean, ByRef bCalledFromManualMatch As Boolean, ByRef bCalledFromExport As Boolean, ByRef oMyERPConnection As DAL, ByVal sSGValidateCurrencySQL As String, Optional ByRef bErrorExists As Boolean = False, Optional ByRef iErrorType As Short = 0, Optional ByRef sNegativeClient As String = "") As String(,)

        Dim oInvoice As Invoice
        Dim iaArray(,) As String
        Dim iCounter, iInvoiceCounter As Short
        Dim bNewClient, bPayWithNoDate, bFoundCreditAccount As Boolean
        Dim sClientList As String
        Dim sTempArray(,) As String
        Dim nAlloc, nCurrentAmount As Double
        Dim bNegativeOnAutomatch, bNegativeAcct As Boolean
        Dim iLowestInvoicePosition As Short
        Dim sAccountCode, sCurrentAccountCode As String
        Dim sMATCH_ClientNo, sCustomerNo As String
        Dim sShortCurrentCurr As String
        Dim sAccountType, sClosestDate As String
        Dim dGLAmount As Double 'XNET - 07.03.2013
        Dim sCode As String

        Try

            ' The array starts with one empty row and the counter at -1, so the first new group
            ' raises the counter to 0 and the ReDim Preserve reuses that row. The empty row never
            ' matches as an existing group, because its column 8 is empty while sCode is always
            ' "001" or a non-blank value.
            iInvoiceCounter = -1
            ReDim iaArray(8, 0)

            dGLAmount = 0

            '##############################################################
            '###  Fakturasjekk can post the invoice amount for the first
            '###  Account after the A-account. If the number of credittransactions
            '###  is more than one, we have to post all credittransactions
            '###  before we post the next account (after the A-account)
            '##############################################################

            sErrorMessage = ""
            bErrorExists = False

            bNegativeAcct = False

            'XNET - 07.03.2013 - 201478/0002
            If bCalledFromManualMatch Then
                ' bNegativeOnAutomatch is set only for manual matching. In the Catch it decides
                ' whether the error is raised again or returned in sErrorMessage.
                bNegativeOnAutomatch = True
            End If

            '#############################
            'CONTROL PART 1
            '#############################

            For Each oInvoice In oPayment.Invoices
                'To keep it easy, we allow postings both on payments from Autopay and from OCR on
                ' accounts without a payment-agreement.
                '

                'XNET 20.10.2012
                If bCalledFromManualMatch Then
                    ' Only manual matching reports final zero-amount invoices, as error type 6.
                    ' The If just below skips such invoices in every mode, so they never reach the
                    ' array.
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MON_InvoiceAmount = 0 Then
                            sErrorMessage = sErrorMessage & "Kan ikke postere nullbeløp - Klient: " & oInvoice.MATCH_ClientNo & "  Engasjement: " & oInvoice.CustomerNo
                            If Not EmptyString(oInvoice.InvoiceNo) Then
                                sErrorMessage = sErrorMessage & "  Faktura: " & oInvoice.InvoiceNo & vbNewLine
                            Else
                                sErrorMessage = sErrorMessage & vbNewLine
                            End If
                            bErrorExists = True
                            iErrorType = 6 'Error type number six means we try to post a NOK 0,00 amount
                        End If
                    End If

                End If

                If oInvoice.MATCH_Final Then
                    If Not oInvoice.MON_InvoiceAmount = 0 Then
                        sCode = ""
                        ' A blank xDelim(MyField, "-", 3) value defaults the code to "001". An
                        ' invoice without an explicit code therefore joins the same group as one
                        ' with "001".
                        If EmptyString(xDelim(oInvoice.MyField, "-", 3)) Then
                            sCode = "001"
                        Else
                            sCode = Trim(xDelim(oInvoice.MyField, "-", 3))
                        End If

                        bNewClient = True
                        ' Searches the existing groups in order, and all four keys must match. On
                        ' a hit, Exit For leaves iCounter on that row, which the Else branch and
                        ' the negative check below then use.
                        For iCounter = 0 To UBound(iaArray, 2)
                            If oInvoice.CustomerNo = iaArray(2, iCounter) Then
                                If oInvoice.MATCH_ClientNo = iaArray(0, iCounter) Then
                                    If xDelim(oInvoice.MyField, "-", 1) = iaArray(1, iCounter) Then
                                        If sCode = iaArray(8, iCounter) Then
                                            bNewClient = False
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        If bNewClient Then
                            iInvoiceCounter = iInvoiceCounter + 1
                            ' ReDim Preserve can only grow the last dimension, which is why rows
                            ' are the second index.
                            ReDim Preserve iaArray(8, iInvoiceCounter)
                            iaArray(0, iInvoiceCounter) = oInvoice.MATCH_ClientNo
                            iaArray(1, iInvoiceCounter) = xDelim(oInvoice.MyField, "-", 1)
                            iaArray(2, iInvoiceCounter) = oInvoice.CustomerNo
                            iaArray(8, iInvoiceCounter) = sCode

                            'Alloc depends on what kind of transactions we are posting:
                            ' - If we are auto- or manually matching a payment against one or more invoices, we post the
                            '  amounts on it's own A-accounts. We also post the same amounts against the guarantee-
                            '  accounts (in column 4 of the array).
                            ' - When we automatch payments against guarantee-account we only post to the
                            '  guarantee-accounts (in column 4 and 5 of the array).

                            'XNET - 28.10.2013
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice Or oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnCustomer Then
                                ' Error type 5 applies to invoice or customer matches whose field
                                ' 1 is blank or does not start with "0", unless the trimmed
                                ' CustomerNo begins with seven 9s. It is checked only when a group
                                ' is created.
                                If EmptyString(xDelim(oInvoice.MyField, "-", 1)) Or Left(Trim(xDelim(oInvoice.MyField, "-", 1)), 1) <> "0" Then
                                    'Post for all customers with a size of invoices >= 0, post for customers < 9999999 even
                                    ' if length = 1 - 6 characters
                                    If Left(Trim(oInvoice.CustomerNo), 7) <> "9999999" Then
                                        sErrorMessage = sErrorMessage & "Ingen avtaletype (001,002 ...) angitt - Klient: " & iaArray(0, iInvoiceCounter) & "   Engasjement: " & iaArray(2, iInvoiceCounter) & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine
                                        bErrorExists = True
                                        iErrorType = 5 'Error type number five means that MyField does not start with 001,002 or 003
                                        iaArray(5, iInvoiceCounter) = "5"
                                    End If
                                End If
                            End If

                            ' GL matches add only to dGLAmount and leave columns 3 and 4 at zero.
                            ' Other matches put their amount in column 3, and in column 4 only for
                            ' MatchedOnInvoice. For example, a MatchedOnCustomer invoice of 50000
                            ' gives column 3 " 50000" and column 4 "0".
                            If Not oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then 'XNET - 07.03.2013 - 201478/0002
                                iaArray(3, iInvoiceCounter) = Str(oInvoice.MON_InvoiceAmount)
                                If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice Then
                                    iaArray(4, iInvoiceCounter) = Str(oInvoice.MON_InvoiceAmount)
                                Else
                                    iaArray(4, iInvoiceCounter) = "0"
                                End If

                            Else
                                dGLAmount = dGLAmount + oInvoice.MON_InvoiceAmount  'XNET - 07.03.2013 - 201478/0002
                                iaArray(3, iInvoiceCounter) = "0"
                                iaArray(4, iInvoiceCounter) = "0"

                            End If

                        Else
                            'Alloc depends on what kind of transactions we are posting:
                            ' - If we are auto- or manually matching a payment against one or more invoices, we post the
                            '  amounts on it's own A-accounts. We also post the same amounts against the guarantee-
                            '  accounts (in column 4 of the array).
                            ' - When we automatch payments against guarantee-account we only post to the
                            '  guarantee-accounts (in column 4 and 5 of the array).

                            'XNET - 07.03.2013 - 201478/0002
                            If Not oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                                ' For an existing group, amounts are added to the stored text
                                ' through Val and written back with Str. Two MatchedOnInvoice
                                ' invoices of 30000 and -10000 therefore end with " 20000" in
                                ' columns 3 and 4.
                                iaArray(3, iCounter) = Str(oInvoice.MON_InvoiceAmount + Val(iaArray(3, iCounter)))
                                If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoice Then
                                    iaArray(4, iCounter) = Str(oInvoice.MON_InvoiceAmount + Val(iaArray(4, iCounter)))

                                Else
                                    iaArray(4, iCounter) = Trim(Str(0 + Val(iaArray(4, iCounter))))
                                End If
                            Else
                                dGLAmount = dGLAmount + oInvoice.MON_InvoiceAmount
                            End If
                        End If

                        ' A negative customer match is error type 1 and flags the group row: the
                        ' new row, or the row the search left in iCounter. A later "2" from part 2
                        ' can overwrite this flag.
                        If oInvoice.MATCH_Matched Then
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnCustomer Then
                                If oInvoice.MON_InvoiceAmount < 0 Then
                                    If bNegativeOnAutomatch Then
                                        sErrorMessage = sErrorMessage & "Negativ A-konto - Klient: " & oInvoice.MATCH_ClientNo & "   Engasjement: " & oInvoice.CustomerNo & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine
                                        bErrorExists = True
                                        iErrorType = 1
                                        iaArray(5, If(bNewClient, iInvoiceCounter, iCounter)) = "1"
                                    Else
                                        sErrorMessage = sErrorMessage & "Negativ A-konto - Klient: " & oInvoice.MATCH_ClientNo & "   Engasjement: " & oInvoice.CustomerNo & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine
                                        bErrorExists = True
                                        iErrorType = 1
                                        iaArray(5, If(bNewClient, iInvoiceCounter, iCounter)) = "1"
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next oInvoice

            '#############################
            'END CONTROL PART 1
            '#############################

            '#############################
            'CONTROL PART 2
            '#############################

            'First check if sum of postings to in accounts is greater than sum of postings
            ' from in accounts
            nAlloc = 0
            sAccountCode = ""
            sCurrentAccountCode = ""
            ReDim sTempArray(1, 0)
            ' Sums column 4 per client number into sTempArray, so credits and invoices of one
            ' client offset each other across customers and codes. Row 0 seeds the list; each
            ' later row adds to its client's entry or appends a new one.
            For iCounter = 0 To UBound(iaArray, 2)
                bNewClient = True
                If iCounter = 0 Then
                    sTempArray(0, 0) = iaArray(0, 0)
                    sTempArray(1, 0) = iaArray(4, 0)
                    bNewClient = False
                Else
                    For iInvoiceCounter = 0 To sTempArray.GetUpperBound(1)
                        If iaArray(0, iCounter) = sTempArray(0, iInvoiceCounter) Then
                            sTempArray(1, iInvoiceCounter) = (Val(sTempArray(1, iInvoiceCounter)) + Val(iaArray(4, iCounter))).ToString()
                            bNewClient = False
                        End If
                    Next iInvoiceCounter
                End If
                If bNewClient Then
                    'Adding new cooperative number to the list
                    iInvoiceCounter = sTempArray.GetUpperBound(1) + 1
                    ReDim Preserve sTempArray(1, iInvoiceCounter)
                    sTempArray(0, iInvoiceCounter) = iaArray(0, iCounter)
                    sTempArray(1, iInvoiceCounter) = iaArray(4, iCounter)
                End If

            Next iCounter

            sNegativeClient = ""
            ' A client total below -0.1 is error type 2. When several clients are negative,
            ' sNegativeClient keeps the last one found. Example: rows of 40000 and -50000 for one
            ' client total -10000, shown as -100 after division by 100.
            For iCounter = 0 To sTempArray.GetUpperBound(1)
                If Val(sTempArray(1, iCounter)) < -0.1 Then

                    sErrorMessage = sErrorMessage & vbNewLine & "Kreditnota tilhører annen kunde - Kunde: " & sTempArray(0, iCounter) & "   Beløp: " & VB6.Format(Val(sTempArray(1, iCounter)) / 100, "##,##0.00") & vbNewLine
                    iErrorType = 2  'Negative postings in Incoming Account
                    bErrorExists = True
                    bNegativeAcct = True
                    sNegativeClient = sTempArray(0, iCounter)
                End If
            Next

            'Second, check for negative amounts at individual basis
            For iCounter = 0 To UBound(iaArray, 2)
                ' A negative column 4 sets flag "2", replacing any earlier "1" or "5". Column 6
                ' receives the column 4 amount so the redistribution below can find the positive
                ' rows.
                If Val(iaArray(4, iCounter)) < -0.1 Then
                    iaArray(5, iCounter) = "2"
                    iErrorType = 2
                    bErrorExists = True
                    bNegativeAcct = True
                End If
                nAlloc = nAlloc + Val(iaArray(4, iCounter))
                iaArray(6, iCounter) = iaArray(4, iCounter) 'Place amount into the currency column
            Next iCounter
            ' Error 3 applies when credits outweigh invoices overall. Otherwise, only for
            ' automatic matching, error 4 applies when invoice postings plus GL postings exceed
            ' the payment amount by more than 0.0001: postings of 60000 plus GL 5000 against a
            ' payment of 64000 give error 4. Because this is an ElseIf, error 4 is not tested once
            ' error 3 applies.
            If nAlloc < -0.01 Then
                sErrorMessage = sErrorMessage & "Summen av posterte kreditnotaer er større enn summen av posterte fakturaer."
                iErrorType = 3
                bErrorExists = True
            ElseIf nAlloc + dGLAmount > oPayment.MON_InvoiceAmount + 0.0001 And bCalledFromAutoMatch Then
                'XNET - 07.03.2013 - 201478/0002 added dGLAmount
                sErrorMessage = sErrorMessage & "Sum av posterte fakturaer er større en inbetalt beløp." & vbNewLine & "Dette vil medføre en negative postering på observasjonskonto, noe som ikke er lovlig."
                bErrorExists = True
                iErrorType = 4 'Negative payments in noninkoming account
            End If

            '#############################
            'END CONTROL PART 2
            '#############################

            '#############################
            'CONTROL PART 3
            '#############################
            If EmptyString(oPayment.MON_InvoiceCurrency) Then
                ' A blank payment currency is taken as NOK.
                sShortCurrentCurr = "NOK"
            Else
                sShortCurrentCurr = oPayment.MON_InvoiceCurrency.Trim
            End If

            'Negative amounts on accounts will be postet on row no. 2 if the Payment included
            'other accounts (without negative amounts) with a greater amount than the
            'negative account(s). We only allow negative postings on maximum 1 account (row 2).

            If bErrorExists And bNegativeAcct Then 'XOKNET 
                ' Redistribution runs only outside automatic matching, and only when part 2 found
                ' a negative client total or a negative row.
                If Not bCalledFromAutoMatch Then 'XNET - 11.10.2013 - Removed automatching from fix.

                    For iCounter = 0 To UBound(iaArray, 2)
                        If iaArray(5, iCounter) = "2" Then
                            ' For each row flagged "2", the credit is made positive and the other
                            ' positive rows are walked in order. Each row not larger than the
                            ' remaining credit is subtracted from it, and the first row larger
                            ' than the remainder is chosen. Example: a credit of -30000 against
                            ' rows of 20000 and 50000 leaves 10000 after the first row, so the
                            ' 50000 row is chosen.
                            nCurrentAmount = Val(iaArray(4, iCounter)) * -1
                            iLowestInvoicePosition = -1
                            For iInvoiceCounter = 0 To UBound(iaArray, 2)
                                If Val(iaArray(6, iInvoiceCounter)) > 0 Then 'XOKNET 15.03.2012
                                    If iCounter <> iInvoiceCounter Then
                                        If Val(iaArray(6, iInvoiceCounter)) > nCurrentAmount Then
                                            iLowestInvoicePosition = iInvoiceCounter
                                            Exit For
                                        Else
                                            nCurrentAmount = nCurrentAmount - Val(iaArray(6, iInvoiceCounter))
                                        End If
                                    End If
                                End If
                            Next iInvoiceCounter
                            ' Only when exporting is NorreRixAddInvoice called for the credit row
                            ' and the chosen row, first with 1 and then with 2, passing the same
                            ' sAccountType to both; the flag is then cleared. Outside export the
                            ' flag stays set. When no row is large enough, the credit message is
                            ' appended again.
                            If iLowestInvoicePosition > -1 Then
                                If bCalledFromExport Then
                                    'Transfer the amount to the credittransaction and the maximum amount to the A-account
                                    sAccountType = ""
                                    bFoundCreditAccount = NorreRixAddInvoice(oPayment, iaArray, iCounter, iLowestInvoicePosition, 1, sAccountType)
                                    bFoundCreditAccount = NorreRixAddInvoice(oPayment, iaArray, iCounter, iLowestInvoicePosition, 2, sAccountType)
                                    iaArray(5, iCounter) = ""
                                End If
                            Else
                                sErrorMessage = sErrorMessage & "Summen av posterte kreditnotaer er større enn summen av posterte fakturaer."
                            End If
                        End If
                    Next iCounter

                End If
            End If

            ' Only for manual matching, the collected messages get a heading followed by a blank
            ' line.
            If Not EmptyString(sErrorMessage) Then
                If bCalledFromManualMatch Then
                    sErrorMessage = "Det ble funnet ugyldige posteringer:" & vbNewLine & vbNewLine & sErrorMessage
                End If
            End If

            If bCalledFromExport Then

                For iCounter = 0 To UBound(iaArray, 2)

                    ' Flags "1" and "2" come from parts 1 and 2. A "2" cleared above during export
                    ' no longer qualifies here.
                    If iaArray(5, iCounter) = "1" Or iaArray(5, iCounter) = "2" Or iaArray(5, iCounter) = "3" Then

                        If bCalledFromExport Then
                            'Already allocated, only unmatched invoices are posted here
                        Else
                            ' This branch downgrades a fully matched payment to PartlyMatched and
                            ' reopens, as OpenInvoice, each final non-zero invoice whose customer,
                            ' client and field 1 equal the flagged row. The code in column 8 is
                            ' not compared.
                            If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                                oPayment.MATCH_Matched = BabelFiles.MatchStatus.PartlyMatched
                                'Unmatch all invoices matching the account and clientno
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_Final Then
                                        If Not oInvoice.MON_InvoiceAmount = 0 Then
                                            If oInvoice.CustomerNo = iaArray(2, iCounter) Then
                                                If oInvoice.MATCH_ClientNo = iaArray(0, iCounter) Then
                                                    If xDelim(oInvoice.MyField, "-", 1) = iaArray(1, iCounter) Then
                                                        'Unmatch all invoice that matches accountno and clientno
                                                        oInvoice.MATCH_Matched = False
                                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.OpenInvoice
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Next oInvoice
                            End If
                        End If
                    End If
                Next iCounter

            End If

            '#############################
            'END CONTROL PART 3
            '#############################


        Catch ex As Exception
            ' For manual matching the error is raised again with this function as its source.
            ' Otherwise its text replaces all collected messages, and the array built so far is
            ' still returned.
            If bNegativeOnAutomatch Then
                Err.Raise(Err.Number(), "QuaneRiaCreateAllocArray", Err.Description)
            Else
                sErrorMessage = "En uventet feil oppstod i rutinen QuaneRiaCreateAllocArray: " & vbNewLine & ex.Message
            End If

        End Try

        ' The caller receives the array as it stands after all three parts, including the column 5
        ' flags and any NorreRixAddInvoice calls.
        QuaneRiaCreateAllocArray = VB6.CopyArray(iaArray)

    End Function
End Module
