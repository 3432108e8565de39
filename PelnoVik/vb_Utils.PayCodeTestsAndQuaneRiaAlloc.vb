' Provides path helpers, blank-string tests, pay-code classifiers, quote escaping for stored text,
' and an allocation routine that groups a payment's matched invoices. The pay-code tests compare
' three-character codes either as strings or through Val, and IsKIDPayment combines two of them.
' QuaneRiaCreateAllocArray walks the invoices once to build a string array with one column per
' group. It then totals that array per client to find net credits, reports problems through its
' ByRef error arguments, and, outside automatch, looks for a positive group to pair with each
' negative one. EmptyString is the blank test used throughout.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.VisualBasic.Compatibility
Partial Module vb_Utils

    ''' <summary>
    ''' Adds a trailing backslash only when one is missing, so "C:\Temp" becomes "C:\Temp\" and
    ''' "C:\Temp\" stays as it is; an empty path stays empty rather than becoming "\".
    ''' </summary>
    Private Function QualifyPath(ByRef sPath As String) As String
        If Len(sPath) > 0 Then
            If Right(sPath, 1) <> "\" Then
                QualifyPath = sPath & "\"
            Else
                QualifyPath = sPath
            End If
        Else
            QualifyPath = ""
        End If
    End Function

    ''' <summary>
    ''' Mirror of QualifyPath: drops exactly one trailing backslash, so "C:\Temp\" becomes
    ''' "C:\Temp", while empty or already unqualified paths come back unchanged.
    ''' </summary>
    Private Function UnqualifyPath(ByRef sPath As String) As String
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

    ''' <summary>
    ''' Strips one wrapping quote from each end, then asks the Win32 GetLongPathName call for the
    ''' long form of the path; if that call returns 0, the unquoted input is returned as is. The
    ''' return type is not declared, so callers receive an Object holding a String.
    ''' </summary>
    Public Function getlongpath(ByVal CmdLineIn As String)
        Dim sBuffer As String, lReturn As Integer
        If CmdLineIn <> "" Then
            ' A single quote or a double quote is removed independently at each end, so an input
            ' like 'C:\x" loses both of its outer characters.
            If Left(CmdLineIn, 1) = "'" Or Left(CmdLineIn, 1) = Chr(34) Then
                CmdLineIn = Right(CmdLineIn, Len(CmdLineIn) - 1)
            End If
            If Right(CmdLineIn, 1) = "'" Or Right(CmdLineIn, 1) = Chr(34) Then
                CmdLineIn = Left(CmdLineIn, Len(CmdLineIn) - 1)
            End If
        End If
        ' The first attempt uses a buffer HELP_POPUPID characters long; a longer result is handled
        ' by the retry below.
        sBuffer = Space$(HELP_POPUPID)
        lReturn = GetLongPathName(CmdLineIn & vbNullChar, sBuffer, Len(sBuffer))
        If lReturn > 0 Then
            ' When the buffer is too small, GetLongPathName returns the size it needs instead of
            ' the length it copied, so the buffer is grown to that size and the call is repeated.
            If lReturn > Len(sBuffer) Then
                sBuffer = Space$(lReturn)
                lReturn = GetLongPathName(CmdLineIn & vbNullChar, sBuffer, Len(sBuffer))
            End If
            ' Only the first lReturn characters hold the path; the rest of the space-filled buffer
            ' is discarded.
            sBuffer = Trim(Left$(sBuffer, lReturn))
        Else
            sBuffer = CmdLineIn
        End If
        getlongpath = sBuffer
    End Function


    ''' <summary>
    ''' Rewrites a reference whose first character is a letter into a digit, for example "a123"
    ''' becomes "A123", Asc 65 minus 4 is 61, its last digit is "1", and the result is "1123".
    ''' Because sREF is ByRef, the caller's variable is also uppercased and replaced.
    ''' </summary>
    Public Function TransformDnBNORReference(ByRef sREF As String) As String
        Dim iAsc As Short
        Dim sNewRef As String

        On Error GoTo ERR_Transform

        If EmptyString(sREF) Then
            TransformDnBNORReference = ""
            Exit Function
        End If

        sREF = UCase(sREF)
        iAsc = Asc(Left(sREF, 1))
        ' Only A to Z (codes 65 to 90) are rewritten; Str adds a leading space for positive
        ' numbers, so Trim is needed before Right takes the final digit, which makes "Z" (90 - 4 =
        ' 86) become "6".
        If iAsc > 64 And iAsc < 91 Then
            sNewRef = Right(Trim(Str(iAsc - 4)), 1) & Mid(sREF, 2)
            sREF = sNewRef
        End If

        TransformDnBNORReference = sREF

        On Error GoTo 0
        Exit Function

ERR_Transform:

        ' Rethrows any failure with this function's name as the source, so callers see the error
        ' rather than a partial result.
        Err.Raise(Err.Number, "TransformDnBNORReference", Err.Description)


    End Function
    ''' <summary>
    ''' Treats Nothing and strings made only of whitespace as empty, so "   " returns True.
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
    ''' Like EmptyString, but the word NULL in any letter case also counts as empty; the NULL
    ''' comparison is made on the untrimmed value, so " null" with a leading space returns False.
    ''' </summary>
    Public Function EmptyOrNullString(ByRef sString As String) As Boolean
        If Len(Trim(sString)) = 0 Or UCase(sString) = "NULL" Then
            EmptyOrNullString = True
        Else
            EmptyOrNullString = False
        End If
    End Function
    ''' <summary>
    ''' Two amounts count as equal when they differ by less than one hundredth, for example 1.004
    ''' and 1.0 are equal while 1.02 and 1.0 are not.
    ''' </summary>
    Public Function IsEqualAmount(ByRef d1 As Double, ByRef d2 As Double) As Boolean
        If Math.Abs(d1 - d2) < 0.01 Then
            IsEqualAmount = True
        Else
            IsEqualAmount = False
        End If
    End Function

    ''' <summary>
    ''' Uses string comparison, so for three-digit codes only "510" through "520" return True, for
    ''' example "515" is True and "521" is False.
    ''' </summary>
    Public Function IsOCR(ByRef sPayCode As String) As Boolean
        If sPayCode > "509" And sPayCode < "521" Then
            IsOCR = True
        Else
            IsOCR = False
        End If

    End Function

    ''' <summary>
    ''' True only for the six listed codes; any other value, including an empty one, returns False.
    ''' </summary>
    Public Function IsFIK(ByRef sPayCode As String) As Boolean
        IsFIK = False
        Select Case sPayCode
            Case "304", "311", "315", "371", "373", "375"
                IsFIK = True
            Case Else
                IsFIK = False
        End Select

    End Function

    ''' <summary>
    ''' String range test: among three-digit codes, only "611" through "616" qualify.
    ''' </summary>
    Public Function IsAutogiro(ByRef sPayCode As String) As Boolean
        If sPayCode > "610" And sPayCode < "617" Then
            IsAutogiro = True
        Else
            IsAutogiro = False
        End If
    End Function

    ''' <summary>
    ''' A code qualifies if it is in the IsOCR range, in the IsAutogiro range, or equals "180".
    ''' </summary>
    Public Function IsKIDPayment(ByRef sPayCode As String) As Boolean
        If IsOCR(sPayCode) Then
            IsKIDPayment = True
        ElseIf IsAutogiro(sPayCode) Then
            IsKIDPayment = True
            'VIPPS
        ElseIf sPayCode = "180" Then
            IsKIDPayment = True
        Else
            IsKIDPayment = False
        End If
    End Function

    ''' <summary>
    ''' Accepts 301 to 304, 331, 332, 341 and 344, together with the same six codes that IsFIK
    ''' accepts.
    ''' </summary>
    Public Function IsOutgoingKIDPayment(ByRef sPayCode As String) As Boolean

        IsOutgoingKIDPayment = False
        Select Case sPayCode
            Case "301", "302", "303" '301, 302 and 303
                IsOutgoingKIDPayment = True
            Case "304", "311", "315", "371", "373", "375"
                IsOutgoingKIDPayment = True
            Case "331", "332"
                IsOutgoingKIDPayment = True
            Case "341", "344"
                IsOutgoingKIDPayment = True
            Case Else
                IsOutgoingKIDPayment = False
        End Select

    End Function

    ''' <summary>
    ''' Uses Val, so any code below 500 counts as outgoing; an empty or non-numeric code gives Val 0
    ''' and is therefore outgoing as well.
    ''' </summary>
    Public Function IsOutgoingPayment(ByRef sPayCode As String) As Boolean

        IsOutgoingPayment = False
        If Val(sPayCode) < 500 Then
            IsOutgoingPayment = True
        End If
    End Function


    ''' <summary>
    ''' A payment stays structured unless one invoice has both InvoiceNo and Unique_Id blank; a
    ''' payment with no invoices returns True.
    ''' </summary>
    Public Function IsStructuredPayment(ByRef oPayment As valdeNia.Payment) As Boolean
        Dim oInvoice As valdeNia.Invoice

        IsStructuredPayment = True

        For Each oInvoice In oPayment.Invoices
            If EmptyString(oInvoice.InvoiceNo) Then
                If EmptyString(oInvoice.Unique_Id) Then
                    IsStructuredPayment = False
                    Exit For
                End If
            End If
        Next
    End Function
    ''' <summary>
    ''' String range test: among three-digit codes, "331" through "360" qualify.
    ''' </summary>
    Public Function IsSwedishDomesticPayType(ByRef sPayCode As String) As Boolean

        If sPayCode > "330" And sPayCode < "361" Then
            IsSwedishDomesticPayType = True
        Else
            IsSwedishDomesticPayType = False
        End If
    End Function

    ''' <summary>
    ''' In internal mode apostrophes become ^ and double quotes become ~, which
    ''' RetrieveIllegalCharactersInString later reverses; in external mode both characters are
    ''' simply deleted. A Nothing input returns an empty string.
    ''' </summary>
    Public Function ReplaceIllegalCharactersInString(ByRef sString As String, Optional ByRef bExternal As Boolean = False) As String
        If Not sString Is Nothing Then
            ReplaceIllegalCharactersInString = sString

            ' XNET 13.10.2010
            ' Remove all illegal characters (as given in the import-interface
            ' Replace ' with ^   MUST be first
            ' Replace " with ~
            ' External: remove ' and " instead

            If bExternal Then
                ReplaceIllegalCharactersInString = Replace(ReplaceIllegalCharactersInString, "'", "", , , vbBinaryCompare)
            Else
                ReplaceIllegalCharactersInString = Replace(ReplaceIllegalCharactersInString, "'", "^", , , vbBinaryCompare)
            End If
            If bExternal Then
                ReplaceIllegalCharactersInString = Replace(ReplaceIllegalCharactersInString, Chr(34), "", , , vbBinaryCompare)
            Else
                ReplaceIllegalCharactersInString = Replace(ReplaceIllegalCharactersInString, Chr(34), "~", , , vbBinaryCompare)
            End If

        Else
            ReplaceIllegalCharactersInString = ""
        End If
    End Function
    ''' <summary>
    ''' Turns ^ back into an apostrophe and ~ back into a double quote, so a ^ or ~ that was in the
    ''' text before escaping also comes back as a quote. It also maps the two three-character
    ''' markers to the same quotes, and it returns "" for blank input.
    ''' </summary>
    Public Function RetrieveIllegalCharactersInString(ByRef sString As String) As String
        If EmptyString(sString) Then
            RetrieveIllegalCharactersInString = ""
        Else
            RetrieveIllegalCharactersInString = sString
            RetrieveIllegalCharactersInString = Replace(RetrieveIllegalCharactersInString, "^", "'", , , vbBinaryCompare)
            RetrieveIllegalCharactersInString = Replace(RetrieveIllegalCharactersInString, "~", Chr(34), , , vbBinaryCompare)
            RetrieveIllegalCharactersInString = Replace(RetrieveIllegalCharactersInString, "@£Q", "'", , , vbBinaryCompare)
            RetrieveIllegalCharactersInString = Replace(RetrieveIllegalCharactersInString, "£@Q", Chr(34), , , vbBinaryCompare)
        End If

    End Function

    ''' <summary>
    ''' Returns a 9-row string array with one column per group of final, nonzero invoices that share
    ''' a customer, client, the first MyField part and an agreement. Rows are used as follows: 0
    ''' client, 1 MyField part, 2 customer, 3 non-Unique_Id sum, 4 KID-matched sum, 5 error flag, 6
    ''' copy of row 4, 8 agreement. Errors accumulate in sErrorMessage, and iErrorType keeps the
    ''' last code that was set.
    ''' </summary>
    Public Function QuaneRiaCreateAllocArray(ByRef oPayment As valdeNia.Payment, ByRef sErrorMessage As String, ByRef bCalledFromAutoMatch As Boolean, _
    ByRef bCalledFromManualMatch As Boolean, ByRef bCalledFromExport As Boolean, ByRef oMyERPConnection As valdeNia.DAL, ByVal sSGValidateCurrencySQL As String, Optional ByRef bErrorExists As Boolean = False, Optional ByRef iErrorType As Short = 0, Optional ByRef sNegativeClient As String = "") As String(,)
        Dim oInvoice As valdeNia.Invoice
        Dim bAddNewClient As Boolean
        Dim iClient, i, i2, i3, iFirstCreditNote, icurrentclient As Short
        Dim sClientArray(,) As String
        Dim sCustomerArray(,) As String
        Dim bNegativeClientExists, bClientFound As Boolean
        Dim sAgreement, sMerknad, sOldMerknad, sVB6Function As String
        Dim dClientSumAmount, dNOKSum As Double
        Dim bMatchOK As Boolean
        Dim sMessage As String
        Dim lRecordCount As Integer
        Dim dSumWaiting As Double
        Dim bCheckAgreement As Boolean
        Dim oERPConnection As valdeNia.DAL
        Dim sCurrency As String
        Dim sReference As String

        ''''Bruk av iErrorType
        ''''1 = Negativ A-konto
        ''''2 = Kreditnota tilhører annen kunde enn registrert
        ''''6 = Beløp = 0
        ''''0 = Ingen feil
        ''''Lagt inn 12.03.2007
        Try
            ' iClient starts at -1 so that the first new group fills the pre-allocated column 0.
            ' That column can never be matched while still blank, because the agreement it would
            ' be compared with is never blank.
            iClient = -1
            ReDim sClientArray(8, 0)
            dSumWaiting = 0
            sErrorMessage = ""
            bErrorExists = False
            bNegativeClientExists = False
            ' XokNET 09.01.2013 - check which function that called this function
            ' Set SILENT errors options when called from automatch
            If bCalledFromManualMatch Then
                ' Display popup-messages in the calling functions
                bCheckAgreement = True
            End If

            For Each oInvoice In oPayment.Invoices
                If bCalledFromManualMatch Then
                    ' In manual matching, a final invoice with amount 0 is reported as error type
                    ' 6; such invoices are then left out of grouping by the amount test below.
                    If oInvoice.MATCH_Final = True And oInvoice.MON_InvoiceAmount = 0 Then
                        sErrorMessage = sErrorMessage & "Kan ikke postere nullbeløp - Klient: " & oInvoice.MATCH_ClientNo & "  Engasjement: " & oInvoice.CustomerNo
                        If EmptyString(oInvoice.InvoiceNo) Then
                            sErrorMessage = sErrorMessage & vbNewLine
                        Else
                            sErrorMessage = sErrorMessage & "  Faktura: " & oInvoice.InvoiceNo & vbNewLine
                        End If
                        bErrorExists = True
                        iErrorType = 6
                    End If
                End If

                ' Must check for aggreement each time
                If oInvoice.MATCH_Final = True And oInvoice.MON_InvoiceAmount <> 0 Then
                    sAgreement = ""
                    ' A blank agreement defaults to "001", and a nonblank one is trimmed before it
                    ' is used as part of the group key.
                    sAgreement = xDelim(oInvoice.MyField, "-", 3)  'Agreement
                    If EmptyString(sAgreement) Then
                        sAgreement = "001"
                    Else
                        sAgreement = Trim(xDelim(oInvoice.MyField, "-", 3))  'Agreement
                    End If

                    'Check if client is stored before
                    bAddNewClient = True
                    ' After Exit For, i still points at the matching column, and the Else branch
                    ' below adds into that column. When nothing matches, a new column is added
                    ' and i is set to it, so the checks below flag that column.
                    For i = 0 To UBound(sClientArray, 2) Step 1
                        If oInvoice.CustomerNo = sClientArray(2, i) Then
                            If oInvoice.MATCH_ClientNo = sClientArray(0, i) Then
                                If xDelim(oInvoice.MyField, "-", 1) = sClientArray(1, i) Then
                                    If sAgreement = sClientArray(8, i) Then ' same agreementtype
                                        bAddNewClient = False
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next i
                    ' Opens a new group column. The column copies the key fields, and i is set to
                    ' point at it so the negative-account check below flags this column.
                    If bAddNewClient Then
                        iClient = iClient + 1 'New client
                        ReDim Preserve sClientArray(8, iClient)
                        sClientArray(0, iClient) = oInvoice.MATCH_ClientNo
                        sClientArray(1, iClient) = xDelim(oInvoice.MyField, "-", 1)
                        sClientArray(2, iClient) = oInvoice.CustomerNo
                        sClientArray(8, iClient) = sAgreement
                        i = iClient
                        ' For KID or account matches whose first MyField part is blank or does not
                        ' start with "0", error type 5 is raised and the column is flagged "5";
                        ' customer numbers whose first seven characters are 9999999 are exempt.
                        If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnKID Or oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnAccount Then
                            'If KID = Blank (Bankgirot asks for payments without structureinformation), or KID is given, but not stated as a structured No
                            If EmptyString(xDelim(oInvoice.MyField, "-", 1)) Or Left(Trim(xDelim(oInvoice.MyField, "-", 1)), 1) <> "0" Then
                                ' lagt inn enkel speiing for kunnr = 9999999 (konvertering av gam pers.konto)  11.07.
                                If Left(Trim(oInvoice.CustomerNo), 7) <> "9999999" Then
                                    ' Amounts are stored in hundredths, so they are divided by 100
                                    ' for display; for example 12345 is shown as 123.45.
                                    sErrorMessage = sErrorMessage & "Ingen avtaletype (001,002 ...) angitt - Klient: " & sClientArray(0, iClient) & "   Engasjement: " & sClientArray(2, iClient) & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine
                                    bErrorExists = True
                                    iErrorType = 5
                                    sClientArray(5, iClient) = "5"
                                End If
                            End If
                        End If
                        ' Amounts matched on Unique_Id do not enter any group total; they build up
                        ' in dSumWaiting, which is used only in the overpayment check further
                        ' down.
                        If oInvoice.MATCH_MatchType <> valdeNia.BabelFiles.MatchType.MatchedOnUnique_Id Then
                            sClientArray(3, iClient) = Str(oInvoice.MON_InvoiceAmount)
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnKID Then
                                sClientArray(4, iClient) = Str(oInvoice.MON_InvoiceAmount)
                            Else
                                sClientArray(4, iClient) = "0"
                            End If
                        Else
                            dSumWaiting = dSumWaiting + oInvoice.MON_InvoiceAmount
                            sClientArray(3, iClient) = "0"
                            sClientArray(4, iClient) = "0"
                        End If
                    Else
                        If oInvoice.MATCH_MatchType <> valdeNia.BabelFiles.MatchType.MatchedOnUnique_Id Then
                            ' Running totals are kept as strings: Str writes the sum and Val reads
                            ' it back on the next invoice for the same group.
                            sClientArray(3, i) = Str(oInvoice.MON_InvoiceAmount + Val(sClientArray(3, i)))
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnKID Then
                                sClientArray(4, i) = Str(oInvoice.MON_InvoiceAmount + Val(sClientArray(4, i)))
                            Else
                                sClientArray(4, i) = Trim(Str(0 + Val(sClientArray(4, i))))
                            End If
                        Else
                            dSumWaiting = dSumWaiting + oInvoice.MON_InvoiceAmount
                        End If
                    End If
                    ' A negative amount matched on account is flagged in the group column as error
                    ' type 1.
                    If oInvoice.MATCH_Matched = True And oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnAccount Then
                        If oInvoice.MON_InvoiceAmount < 0 Then
                            If bCheckAgreement Then
                                sErrorMessage = sErrorMessage & "Negativ A-konto - Klient: " & oInvoice.MATCH_ClientNo & "   Engasjement: " & oInvoice.CustomerNo & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine
                                bErrorExists = True
                                iErrorType = 1
                                sClientArray(5, i) = "1"
                            Else
                                sErrorMessage = sErrorMessage & "Negativ A-konto - Klient: " & oInvoice.MATCH_ClientNo & "   Engasjement: " & oInvoice.CustomerNo & "   Beløp: " & VB6.Format(oInvoice.MON_InvoiceAmount / 100, "##,##0.00") & vbNewLine
                                bErrorExists = True
                                iErrorType = 1
                                sClientArray(5, i) = "1"
                            End If
                        End If
                    End If
                End If
            Next oInvoice

            dClientSumAmount = 0
            sOldMerknad = ""
            sMessage = ""

            '30 Agreementtypes per customer '
            ReDim sCustomerArray(1, 0)
            ' Folds the groups into per-client totals of row 4, whatever the customer or
            ' agreement. For example, client A with groups of 500 and -800 gets a total of -300.
            For i2 = 0 To UBound(sClientArray, 2) Step 1
                bAddNewClient = True
                If i2 = 0 Then
                    ' Column 0 seeds the customer array, which was created with one empty column.
                    sCustomerArray(0, 0) = sClientArray(0, 0)
                    sCustomerArray(1, 0) = sClientArray(4, 0)
                    bAddNewClient = False
                Else
                    For i3 = 0 To sCustomerArray.GetUpperBound(1) Step 1
                        If sClientArray(0, i2) = sCustomerArray(0, i3) Then
                            ' Adds the group's KID sum to the running total of any client entry
                            ' with the same number.
                            sCustomerArray(1, i3) = (Val(sCustomerArray(1, i3)) + Val(sClientArray(4, i2))).ToString
                            bAddNewClient = False
                        End If
                    Next i3
                End If
                If bAddNewClient Then
                    i3 = sCustomerArray.GetUpperBound(1) + 1
                    ReDim Preserve sCustomerArray(1, i3)
                    sCustomerArray(0, i3) = sClientArray(0, i2)
                    sCustomerArray(1, i3) = sClientArray(4, i2)
                End If
            Next i2

            sNegativeClient = ""
            For i2 = 0 To sCustomerArray.GetUpperBound(1) Step 1
                ' A client total below -0.1 means error type 2; if several clients are negative,
                ' sNegativeClient ends up holding the last one.
                If Val(sCustomerArray(1, i2)) < -0.1 Then
                    sErrorMessage = sErrorMessage & vbNewLine & "Kreditnota tilhører annen kunde - Kunde: " & sCustomerArray(0, i2) & "   Beløp: " & VB6.Format(Val(sCustomerArray(1, i2)) / 100, "##,##0.00") & vbNewLine
                    iErrorType = 2
                    bErrorExists = True
                    bNegativeClientExists = True
                    sNegativeClient = sCustomerArray(0, i2)
                End If
            Next i2

            '30 Agreementtypes per customer
            For i2 = 0 To UBound(sClientArray, 2) Step 1
                ' Each individual group with a negative KID sum is also flagged "2", even when its
                ' client's total is positive.
                If Val(sClientArray(4, i2)) < -0.1 Then
                    sClientArray(5, i2) = "2"
                    iErrorType = 2
                    bErrorExists = True
                    bNegativeClientExists = True
                End If
                dClientSumAmount = dClientSumAmount + Val(sClientArray(4, i2))
                ' Row 6 holds a copy of each group's KID sum, which the pairing step below reads
                ' as the amount that group has available.
                sClientArray(6, i2) = sClientArray(4, i2)
            Next i2

            ' A net negative total across all groups gives error type 3. Otherwise, in automatch
            ' only, group totals plus waiting amounts that exceed the payment amount give error
            ' type 4.
            If dClientSumAmount < -0.01 Then
                sErrorMessage = sErrorMessage & "Summen av posterte kreditnotaer er større enn summen av posterte fakturaer."
                iErrorType = 3
                bErrorExists = True
            ElseIf dClientSumAmount + dSumWaiting > oPayment.MON_InvoiceAmount + 0.0001 And bCalledFromAutoMatch Then
                sErrorMessage = sErrorMessage & "Sum av posterte fakturaer er større en inbetalt beløp." & vbNewLine & "Dette vil medføre en negative postering på observasjonskonto, noe som ikke er lovlig."
                bErrorExists = True
                iErrorType = 4
            End If

            ' A blank currency on the payment defaults to NOK.
            If EmptyString(oPayment.MON_InvoiceCurrency) Then
                sCurrency = "NOK"
            Else
                sCurrency = oPayment.MON_InvoiceCurrency.Trim
            End If

            If bErrorExists And bNegativeClientExists Then
                'Errors are:
                '1 - An inpayment is posted on obs-account
                '2 - Creditnotes is used from different clients than the clients with inpayments

                ' XOKNET 09.01.2013
                ' XNET 12.01.2012 - if called from automatch, skip adding anything, this will force next step for the payment=seek for rules
                ' Do not debit accounts, let saldobalanse take care of it
                If bCalledFromAutoMatch Then
                Else

                    ' For each negative group, scans the other groups with a positive row 6 in
                    ' order. The remaining credit is reduced by each amount that is too small, and
                    ' the first group that exceeds what is left is chosen. For example, a credit
                    ' of -300 with positives 100 and 250 reduces to 200 after the 100, and the 250
                    ' group is chosen.
                    For i2 = 0 To UBound(sClientArray, 2) Step 1
                        If sClientArray(5, i2) = "2" Then
                            'Find the available amount
                            'Still 30 different agreementtypes per customer.
                            '1) Reduce the sum with every client
                            '2) if heading with negativ amount , find the first inpayment with equal or higher amount than the negative amount
                            dNOKSum = Val(sClientArray(4, i2)) * (-1)
                            ' -1 means no positive group was found to cover the credit, which
                            ' leads to the message below.
                            iFirstCreditNote = -1
                            For i = 0 To UBound(sClientArray, 2) Step 1
                                If Val(sClientArray(6, i)) > 0 Then
                                    If i2 <> i Then
                                        If Val(sClientArray(6, i)) > dNOKSum Then
                                            iFirstCreditNote = i
                                            Exit For
                                        Else
                                            dNOKSum = dNOKSum - Val(sClientArray(6, i))
                                        End If
                                    End If
                                End If
                            Next i
                            If iFirstCreditNote > -1 Then
                                'Write the line to the invoice array
                                If bCalledFromExport Then

                                    sMerknad = ""

                                    ' Called twice, with 1 and then 2 as the fourth argument, for
                                    ' the negative group and its chosen partner; the negative
                                    ' group's flag is then cleared.
                                    bMatchOK = NorreRixAddInvoice(oPayment, sClientArray, i2, iFirstCreditNote, 1, sMerknad)
                                    bMatchOK = NorreRixAddInvoice(oPayment, sClientArray, i2, iFirstCreditNote, 2, sMerknad)
                                    'Mark the clients sClientarray(5,i2) = "2" as resolved
                                    sClientArray(5, i2) = ""
                                End If
                            Else
                                ' Reached when the positive groups together cannot cover this
                                ' credit.
                                sErrorMessage = sErrorMessage & "Summen av posterte kreditnotaer er større enn summen av posterte fakturaer."
                            End If
                        End If
                    Next i2

                End If

            End If
            ' Only manual matching adds the heading line, because that caller shows the message to
            ' the user.
            If Not EmptyString(sErrorMessage) Then
                If bCalledFromManualMatch Then
                    sErrorMessage = "Det ble funnet ugyldige posteringer:" & vbNewLine & vbNewLine & sErrorMessage
                End If
            End If

            If bCalledFromExport Then
                For i = 0 To UBound(sClientArray, 2) Step 1
                    If sClientArray(5, i) = "1" Or sClientArray(5, i) = "2" Or sClientArray(5, i) = "3" Then
                        If Not bCalledFromExport Then
                            If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Manual Then
                                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_Final = True And oInvoice.MON_InvoiceAmount <> 0 Then
                                        'Find letter and invoiceno
                                        If oInvoice.CustomerNo = sClientArray(2, i) Then
                                            If oInvoice.MATCH_ClientNo = sClientArray(0, i) Then
                                                If xDelim(oInvoice.MyField, "-", 1) = sClientArray(1, i) Then
                                                    oInvoice.MATCH_Matched = False
                                                    oInvoice.MATCH_MatchType = -1
                                                End If
                                            End If
                                        End If
                                    End If
                                Next oInvoice
                            End If
                        End If
                    End If
                Next i
            End If
        Catch exceptionError As Exception

            ' In manual matching the exception is raised again; in other cases the text replaces
            ' any messages collected so far, and the array built up to that point is still
            ' returned.
            If bCheckAgreement Then
                'Do not display any error message, just raise the error
                Err.Raise(Err.Number, "QuaneRiaCreateAllocArray", Err.Description)
            Else
                sErrorMessage = "En uventet feil oppstod i rutinen QuaneRiaCreateAllocArray: " & vbNewLine & exceptionError.Message
            End If

        End Try

        ' Callers receive a copy of the array made by VB6.CopyArray; with no qualifying invoices
        ' it holds only the blank column 0.
        Return VB6.CopyArray(sClientArray)

    End Function

End Module
