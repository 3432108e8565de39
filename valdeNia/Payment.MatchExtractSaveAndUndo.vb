' Finds candidate invoice numbers in payment text with the pattern held in sInvoiceDescription and
' collects them in the shared aPossibleInvoiceNos table. Later, it either turns that table into
' proposed invoices or rolls the payment back to its original open items.
' MATCH_ExtractInvoiceNoNEW slides a pattern-wide window over each searched text and filters it
' through TestFixedChars, TestNumerics and TestCharacters. Each accepted number is written into a
' column together with the invoice's position, and InvoiceNoAlreadyFound keeps each
' number-and-position pair single. MATCH_SaveData builds invoices from the columns that carry an
' amount, or calls MATCH_Undo when row 1 of column 0 still holds "*". MATCH_Undo resets
' iStatusSplittedFreetext to 0, which decides which invoices the next extraction searches. Option
' Compare Text makes the plain string comparisons and InStr calls here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Linq
Imports valdeNia.BabelFiles

Partial Public Class Payment

#Region "Private variables"

    'Full description to invoice
#End Region

#Region "Match-functions"

    ''' <summary>
    ''' Appends each hit to aPossibleInvoiceNos. When sTextToSearch is non-empty, only that text is
    ''' searched, once, for the first eligible invoice. Otherwise each unmatched invoice's own
    ''' freetexts are searched in up to three rounds. iInvoiceIndex -1 covers every invoice; any
    ''' other value restricts the search to the invoice whose Index equals it.
    ''' </summary>
    Public Sub MATCH_ExtractInvoiceNoNEW(Optional ByRef sTextToSearch As String = "", Optional ByVal iInvoiceIndex As Integer = -1)
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sTmp As String
        Dim iLengthOfNumber As Short
        Dim iWrong As Object
        Dim iLength As Short
        Dim iStart As Integer
        Dim iEnd As Integer
        Dim iCounter As Integer
        Dim sInv As String
        Dim bOK As Boolean
        Dim iCounter1 As Integer
        Dim iCounter2 As Integer
        Dim bHasUnderscoreAtStart As Boolean
        Dim bHasUnderscoreAtEnd As Boolean
        Dim bStartControl As Boolean
        Dim bEndControl As Boolean
        Dim bKidInDescription As Boolean
        Dim iFreetextRound As Integer = 0
        Dim bFreetextIsMissing As Boolean = False
        Dim bAddInvoiceData As Boolean = True

        'Extract the possible invoiceno based upon the textual description

        'Extract kid from invoicenumber
        If Left(sInvoiceDescription, 3) = "KID" Then
            ' The prefix is stripped and every hit is flagged in row 16. The field itself is
            ' rewritten here and in the steps below, so later readers of sInvoiceDescription see
            ' the reduced pattern.
            bKidInDescription = True
            sInvoiceDescription = Mid(sInvoiceDescription, 4)
        Else
            bKidInDescription = False
        End If

        ' A leading @ sets bStartControl False, which drops any hit preceded by a digit; a
        ' trailing @ does the same for the character after the hit. Example: @####@ over " REF
        ' 123456 " rejects the window at start 6 because 5 follows it, and the windows at 7 and 8
        ' because a digit precedes them, so a longer digit run gives no four-digit candidate.
        If Left(sInvoiceDescription, 1) = "@" Then
            bStartControl = False
            sInvoiceDescription = Mid(sInvoiceDescription, 2)
        Else
            bStartControl = True
        End If
        If Right(sInvoiceDescription, 1) = "@" Then
            bEndControl = False
            sInvoiceDescription = Left(sInvoiceDescription, Len(sInvoiceDescription) - 1)
        Else
            bEndControl = True
        End If

        'Finds the length of wanted number
        iLength = Len(sInvoiceDescription) - iNoOfLeadingZeros

        'Finds the length of fixed digits ($ or #) in pattern invoicedescription
        iLengthOfNumber = Len(Replace(Replace(sInvoiceDescription, "#", "", , , CompareMethod.Text), "$", "", , , CompareMethod.Text))

        ' The window width is the pattern length less iNoOfLeadingZeros. iLengthOfNumber counts
        ' the characters other than # and $, measured before underscores become spaces, so any
        ' underscore sends the pattern into the fixed-character branch. Example: INV#### gives 3
        ' and uses that branch, while ###### gives 0.
        bHasUnderscoreAtStart = False
        bHasUnderscoreAtEnd = False
        ' An edge underscore becomes a blank so it lines up with the padding put around the
        ' searched text. Example, with no leading zeros: _#### becomes " ####", which matches "
        ' 1234" at the start of " 1234 PAID ", and the blank is removed before storing.
        If Left(sInvoiceDescription, 1) = "_" Then
            sInvoiceDescription = " " & Mid(sInvoiceDescription, 2)
            bHasUnderscoreAtStart = True
        End If
        If Right(sInvoiceDescription, 1) = "_" Then
            sInvoiceDescription = Left(sInvoiceDescription, Len(sInvoiceDescription) - 1) & " "
            bHasUnderscoreAtEnd = True
        End If

        If Me.Invoices.Count = 1 Then
            iCounter1 = iCounter1 + 1
        Else
            iCounter2 = iCounter2 + 1
        End If
        ' Round 1 joins the qualifier-1 freetexts untouched, round 2 joins them trimmed with
        ' nothing between, and round 3 joins them trimmed with single spaces. Joining without a
        ' separator lets lines "12" and "34" be read as "1234". Each round adds its own new hits.
        iFreetextRound = 1
        Do While iFreetextRound < 4  '10.02.2009 - endret fra < 3

            ' iCounter is the invoice's 1-based position in Invoices and is what row 1 stores. For
            ' a selected invoice it is replaced by that invoice's Index.
            iCounter = 0
            For Each oInvoice In Me.Invoices

                iCounter = iCounter + 1
                'or invoice selected to match manually
                If iInvoiceIndex = -1 Then
                    bAddInvoiceData = True
                Else
                    If oInvoice.Index = iInvoiceIndex Then
                        bAddInvoiceData = True
                        iCounter = CInt(oInvoice.Index)
                    Else
                        bAddInvoiceData = False
                    End If
                End If

                If bAddInvoiceData Then
                    If oInvoice.MATCH_Matched = False Then

                        'Tests if we are to look for freetext in all freetexts or if we only are looking through unstructured/free
                        If iStatusSplittedFreetext = 0 Or iStatusSplittedFreetext = 2 And oInvoice.MATCH_Original = False Then

                            ' In the test above, And binds tighter than Or. A status of 0 admits
                            ' every unmatched invoice, 2 admits only those not flagged
                            ' MATCH_Original, and any other value searches nothing.
                            sTmp = ""
                            If Not EmptyString(sTextToSearch) Then
                                sTmp = sTextToSearch
                                ' bFreetextIsMissing is set True when a caller text is supplied.
                                ' It then ends both loops after the first eligible invoice, so
                                ' that text is searched once.
                                bFreetextIsMissing = True
                            Else
                                bFreetextIsMissing = False
                            End If

                            'If the freetext from the payment haven't got any value, check the freetexts on the open invoice
                            If EmptyString(sTmp) Then ' changed 06.01.2006, to allow setoff, which will say AND Len(sTextToSearch) = 0 Then
                                ' sTmp is now the original text
                                For Each oFreetext In oInvoice.Freetexts
                                    If oFreetext.Qualifier = 1 Then
                                        If iFreetextRound = 3 Then
                                            ' Count covers the invoice's freetexts of every
                                            ' qualifier, so rounds 2 and 3 give an empty text here
                                            ' whenever the invoice holds exactly one freetext.
                                            If oInvoice.Freetexts.Count = 1 Then
                                                sTmp = ""
                                            Else
                                                If Not oFreetext.Text Is Nothing Then
                                                    If EmptyString(sTmp) Then
                                                        sTmp = oFreetext.Text.Trim()
                                                    Else
                                                        sTmp = sTmp & " " & oFreetext.Text.Trim()
                                                    End If
                                                End If
                                            End If
                                        ElseIf iFreetextRound = 2 Then
                                            If oInvoice.Freetexts.Count = 1 Then
                                                sTmp = ""
                                            Else
                                                If Not oFreetext.Text Is Nothing Then
                                                    sTmp = sTmp & oFreetext.Text.Trim()
                                                End If
                                            End If
                                        Else
                                            sTmp = sTmp & oFreetext.Text
                                        End If
                                    End If
                                Next oFreetext
                            End If
                            ' Qualifier-2 texts are used only when nothing was gathered above.
                            ' They are discarded whole when they begin with FRA:.
                            If EmptyString(sTmp) Then
                                For Each oFreetext In oInvoice.Freetexts
                                    If oFreetext.Qualifier = 2 Then
                                        sTmp = sTmp & oFreetext.Text
                                    End If
                                Next oFreetext
                                'Test if string starts with FRA
                                If UCase(Left(sTmp, 4)) = "FRA:" Then
                                    sTmp = ""
                                End If
                            End If

                            'Add a space after and before the text to search
                            'otherwise we get may not extract invoicenumbers at start and end of text
                            sTmp = " " & sTmp & " "
                            ' Stored numbers are therefore upper case, and TestCharacters sees
                            ' letters only in codes 65-90.
                            sTmp = UCase(sTmp)

                            ' Window starts run from 1 to iEnd - 1. Example: a padded text of 12
                            ' characters and a 7-character pattern give iEnd 7, so starts 1 to 6.
                            ' A text shorter than the pattern gives no window at all.
                            iEnd = Len(sTmp) - iLength + 2

                            ' With fixed characters, a window must match them literally and hold
                            ' digits under #; $ positions are not tested in this branch.
                            If iLengthOfNumber > 0 Then
                                'THE LENGTH > 0, and we have FIXED digits and characters in pattern
                                iStart = 1
                                Do While iStart < iEnd

                                    sInv = Mid(sTmp, iStart, iLength)

                                    If Len(sInv) = iLength Then
                                        If TestFixedChars(sInv, sInvoiceDescription) Then
                                            If TestNumerics(sInv, sInvoiceDescription) Then

                                                bOK = True

                                                ' ADDED 02.02.2005
                                                If bStartControl = False Then
                                                    ' Start 1 is the padding blank, and Mid rejects a
                                                    ' start of 0.
                                                    If iStart > 1 Then
                                                        ' wrong at start of number
                                                        iWrong = Mid(sTmp, iStart - 1, 1)
                                                        If vbIsNumeric(iWrong, "0123456789") Then
                                                            bOK = False
                                                        End If
                                                    End If
                                                End If
                                                ' ADDED 02.02.2005
                                                If bOK = True Then
                                                    If bEndControl = False Then
                                                        ' The strict test skips the last window, whose next
                                                        ' character is only the trailing padding blank.
                                                        If iStart + iLength < Len(sTmp) Then
                                                            ' wrong at end of number
                                                            iWrong = Mid(sTmp, iStart + iLength, 1)
                                                            If vbIsNumeric(iWrong, "0123456789") Then
                                                                bOK = False
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                                If bOK Then
                                                    'Remove the underscores
                                                    sInv = Replace(sInv, " ", "")
                                                    If Not InvoiceNoAlreadyFound(sInv, iCounter) Then
                                                        ' While row 1 of column 0 holds "*", the hit
                                                        ' overwrites the last existing column, and its row 1
                                                        ' then gets the counter, so later hits append. ReDim
                                                        ' Preserve can widen only the last dimension, which
                                                        ' is why columns are hits and the 31 rows are
                                                        ' fields.
                                                        If aPossibleInvoiceNos(1, 0) <> "*" Then
                                                            ReDim Preserve aPossibleInvoiceNos(30, UBound(aPossibleInvoiceNos, 2) + 1)
                                                        End If
                                                        aPossibleInvoiceNos(0, UBound(aPossibleInvoiceNos, 2)) = sInv
                                                        aPossibleInvoiceNos(1, UBound(aPossibleInvoiceNos, 2)) = ""
                                                        ' Str puts a leading blank before a non-negative
                                                        ' number; Trim removes it, giving the form
                                                        ' InvoiceNoAlreadyFound compares against.
                                                        aPossibleInvoiceNos(1, UBound(aPossibleInvoiceNos, 2)) = Trim(Str(iCounter))
                                                        aPossibleInvoiceNos(16, UBound(aPossibleInvoiceNos, 2)) = bKidInDescription
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    iStart = iStart + 1
                                Loop

                            Else

                                iStart = 1
                                Do While iStart < iEnd
                                    'THE LENGTH = 0, and we have no FIXED digits or characters in pattern

                                    sInv = Mid(sTmp, iStart, iLength)

                                    If Len(sInv) = iLength Then
                                        If TestNumerics(sInv, sInvoiceDescription) Then
                                            If TestCharacters(sInv, sInvoiceDescription) Then
                                                bOK = True

                                                ' ADDED 02.02.2005
                                                If bStartControl = False Then
                                                    If iStart > 1 Then
                                                        ' wrong at start of number
                                                        iWrong = Mid(sTmp, iStart - 1, 1)
                                                        If vbIsNumeric(iWrong, "0123456789") Then
                                                            bOK = False
                                                        End If
                                                    End If
                                                End If
                                                ' ADDED 02.02.2005
                                                If bOK = True Then
                                                    If bEndControl = False Then
                                                        If iStart + iLength < Len(sTmp) Then
                                                            ' wrong at end of number
                                                            iWrong = Mid(sTmp, iStart + iLength, 1)
                                                            If vbIsNumeric(iWrong, "0123456789") Then
                                                                bOK = False
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                If bOK Then
                                                    ' Sjekke om vi alt har funne dette fakturanumemret
                                                    If Not InvoiceNoAlreadyFound(sInv, iCounter) Then
                                                        If aPossibleInvoiceNos(1, 0) <> "*" Then
                                                            ReDim Preserve aPossibleInvoiceNos(30, UBound(aPossibleInvoiceNos, 2) + 1)
                                                        End If
                                                        If bHasUnderscoreAtStart Then
                                                            sInv = Mid(sInv, 2)
                                                        End If
                                                        If bHasUnderscoreAtEnd Then
                                                            sInv = Left(sInv, Len(sInv) - 1)
                                                        End If
                                                        aPossibleInvoiceNos(0, UBound(aPossibleInvoiceNos, 2)) = sInv
                                                        aPossibleInvoiceNos(1, UBound(aPossibleInvoiceNos, 2)) = ""
                                                        aPossibleInvoiceNos(1, UBound(aPossibleInvoiceNos, 2)) = Trim(Str(iCounter))
                                                        aPossibleInvoiceNos(16, UBound(aPossibleInvoiceNos, 2)) = bKidInDescription
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    iStart = iStart + 1
                                Loop

                            End If

                            If bFreetextIsMissing Then
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next oInvoice
            ' Rounds continue through round 3 unless a caller text ended the search after one
            ' pass.
            If bFreetextIsMissing Then
                Exit Do
            Else
                iFreetextRound = iFreetextRound + 1
            End If
        Loop

    End Sub
    ''' <summary>
    ''' Returns True when a column already holds the same number in row 0 and the same Trim(Str())
    ''' counter in row 1. The same number under another invoice position counts as new. A Nothing
    ''' array, or a last column index of 700 or more, gives False without scanning.
    ''' </summary>
    Private Function InvoiceNoAlreadyFound(ByRef sTmp As String, ByRef lInvoiceCounter As Integer) As Boolean
        Dim i As Integer
        Dim bReturnValue As Boolean

        bReturnValue = False

        If Not aPossibleInvoiceNos Is Nothing Then
            If UBound(aPossibleInvoiceNos, 2) < 700 Then
                For i = 0 To UBound(aPossibleInvoiceNos, 2)
                    If aPossibleInvoiceNos(0, i) = sTmp Then
                        If aPossibleInvoiceNos(1, i) = Trim(Str(lInvoiceCounter)) Then
                            bReturnValue = True
                            Exit For
                        End If
                    End If
                Next i
            End If
        Else
            bReturnValue = False
        End If

        Return bReturnValue

    End Function

    ''' <summary>
    ''' Counts the columns whose row 0 equals sInvoiceNo, whatever their invoice position, and
    ''' returns True at the second. Example: 10045 recorded for positions 1 and 3. GetUpperBound(1)
    ''' is the zero-based form of UBound(..., 2), with the same 700 limit as above.
    ''' </summary>
    Public Function MATCH_IsInvoiceFoundTwice(ByVal sInvoiceNo As String) As Boolean
        Dim bReturnValue As Boolean
        Dim lFoundCounter As Integer
        Dim l As Long

        bReturnValue = False
        lFoundCounter = 0

        If aPossibleInvoiceNos.GetUpperBound(1) < 700 Then
            For l = 0 To aPossibleInvoiceNos.GetUpperBound(1)
                If aPossibleInvoiceNos(0, CInt(l)) = sInvoiceNo Then
                    lFoundCounter = lFoundCounter + 1
                    If lFoundCounter = 2 Then
                        bReturnValue = True
                        Exit For
                    End If
                End If
            Next l
        End If

        Return bReturnValue

    End Function
    ''' <summary>
    ''' Replaces the payment's generated invoices with one new invoice per table column that has an
    ''' amount in row 3. It returns True, or False with sMATCH_ErrorText set. With no declared
    ''' return type, the result is an Object holding a Boolean.
    ''' </summary>
    Public Function MATCH_SaveData()
        Dim oInvoice As Invoice
        Dim i As Integer
        Dim oFreetext As Freetext

        ' Any runtime error jumps to erd. Removals and additions made before the failure stay in
        ' place.
        On Error GoTo erd

        If bMATCH_ErrorInValuta Then
            sMATCH_ErrorText = "Can't save the payment, because at least 1 of the open items is in a different currency than the payment."
            Return False
        End If

        ' The "*" marker leaves nothing to save, so the payment is undone instead.
        If aPossibleInvoiceNos(1, 0) <> "*" Then

            'First Remove all from previous time

            For i = Me.Invoices.Count To 1 Step -1
                ' Walking backwards keeps the indexes still to visit valid while Remove shifts
                ' later items down. Originals stay but stop being final; only invoices built below
                ' become final.
                oInvoice = Me.Invoices.Item(i)
                If oInvoice.MATCH_Original = False Then
                    Me.Invoices.Remove(i)
                Else
                    oInvoice.MATCH_Final = False
                End If
            Next i

            Dim bSetExtrdetailsCode As Boolean
            For i = 0 To UBound(aPossibleInvoiceNos, 2)
                ' A column without an amount in row 3 produces no invoice, even if it holds a
                ' number.
                If Len(aPossibleInvoiceNos(3, i)) > 0 Then

                    oInvoice = oInvoices.Add
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    ' Val reads the leading number with "." as decimal point whatever the culture,
                    ' so "1250.50" gives 1250.5 and "1250,50" gives 1250.
                    oInvoice.MON_InvoiceAmount = Val(aPossibleInvoiceNos(3, i))
                    ' The transferred amount is copied only when the payment's own invoice and
                    ' transferred amounts are equal; otherwise it is not set here.
                    If nMON_InvoiceAmount = nMON_TransferredAmount Then
                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    End If
                    oInvoice.InvoiceNo = aPossibleInvoiceNos(0, i)
                    If Len(aPossibleInvoiceNos(2, i)) > 0 Then
                        oInvoice.CustomerNo = aPossibleInvoiceNos(2, i)
                    Else
                        If Len(aPossibleInvoiceNos(12, i)) > 0 Then
                            oInvoice.CustomerNo = aPossibleInvoiceNos(12, i)
                        End If
                    End If
                    oInvoice.MON_DiscountAmount = Val(aPossibleInvoiceNos(17, i))
                    oInvoice.MATCH_ClientNo = aPossibleInvoiceNos(5, i)
                    oInvoice.MyField = aPossibleInvoiceNos(6, i)  'Customer_Name
                    oInvoice.Extra1 = aPossibleInvoiceNos(14, i) 'The_untouched_Invoicenumber when discovered
                    oInvoice.MATCH_ERPName = aPossibleInvoiceNos(15, i) 'Name in ERP-system
                    oInvoice.MyField2 = aPossibleInvoiceNos(18, i) 'Supplier_No
                    oInvoice.MyField3 = aPossibleInvoiceNos(19, i) 'DueDate
                    oInvoice.Dim1 = aPossibleInvoiceNos(20, i) 'department
                    oInvoice.Dim2 = aPossibleInvoiceNos(21, i) 'project
                    oInvoice.Dim3 = aPossibleInvoiceNos(22, i) 'product
                    oInvoice.Dim4 = aPossibleInvoiceNos(23, i) 'reserved
                    oInvoice.Dim5 = aPossibleInvoiceNos(24, i) 'reserved
                    oInvoice.Dim6 = aPossibleInvoiceNos(25, i) 'reserved
                    oInvoice.Dim7 = aPossibleInvoiceNos(26, i) 'reserved
                    oInvoice.Dim8 = aPossibleInvoiceNos(27, i) 'reserved
                    oInvoice.Dim9 = aPossibleInvoiceNos(28, i) 'reserved
                    oInvoice.Dim10 = aPossibleInvoiceNos(29, i) 'reserved
                    oInvoice.BackPaymentAccount = aPossibleInvoiceNos(30, i) 'reserved
                    'Determines the Statuscode based on currency and ERP MATCHING
                    'If ERP is available and is Partly Paid, the payment is to many invoices.
                    'If ERP is available and is Full Payment, the payment is to one invoice.

                    oInvoice.StatusCode = "02" 'Full Payment based on Amount
                    ' Option Compare Text also accepts "True" or "true" here.
                    If aPossibleInvoiceNos(13, i) = "TRUE" Then
                        oInvoice.MATCH_PartlyPaid = True
                    Else
                        oInvoice.MATCH_PartlyPaid = False
                    End If
                    ' MATCH_ID comes from the first non-empty cell among rows 9, 10, 8 and 12. Row
                    ' 9 gives MatchedOnInvoice, row 10 MatchedOnCustomer, row 8 MatchedOnGL and
                    ' row 12 alone MatchedOnSupplier. Under rows 9 and 10 the type is
                    ' MatchedOnSupplier instead when row 2 is empty and row 12 is filled. With
                    ' none of the four, neither MATCH_ID nor the type is set.
                    If Len(aPossibleInvoiceNos(9, i)) > 0 Then
                        oInvoice.MATCH_ID = aPossibleInvoiceNos(9, i)
                        If Len(aPossibleInvoiceNos(2, i)) > 0 Then
                            oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice
                        Else
                            If Len(aPossibleInvoiceNos(12, i)) > 0 Then
                                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier
                            Else
                                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice
                            End If
                        End If
                    Else
                        If Len(aPossibleInvoiceNos(10, i)) > 0 Then
                            'Found the invoice on customer, not on invoice!! ("Én" faktura for flere kunder)
                            'So we can't allow partly match anymore
                            oInvoice.MATCH_ID = aPossibleInvoiceNos(10, i)
                            If Len(aPossibleInvoiceNos(2, i)) > 0 Then
                                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                            Else
                                If Len(aPossibleInvoiceNos(12, i)) > 0 Then
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier
                                Else
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                End If
                            End If
                        Else
                            If Len(aPossibleInvoiceNos(8, i)) > 0 Then
                                oInvoice.MATCH_ID = aPossibleInvoiceNos(8, i)
                                oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                            Else
                                If Len(aPossibleInvoiceNos(12, i)) > 0 Then
                                    oInvoice.MATCH_ID = aPossibleInvoiceNos(12, i)
                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnSupplier
                                    bSetExtrdetailsCode = True
                                End If
                            End If
                        End If
                    End If
                    'Add the text in Match_ID to Freetext
                    If oInvoice.MATCH_PartlyPaid Then
                        ' Freetexts added here with qualifiers 3 and 4 are also scanned by the
                        ' Unique_Id loop below.
                        oFreetext = oInvoice.Freetexts.Add
                        oFreetext.Qualifier = 3
                        'XNET-32
                        oFreetext.Text = LRS(11501, aPossibleInvoiceNos(0, i))
                    End If
                    If Len(aPossibleInvoiceNos(7, i)) > 0 Then
                        oFreetext = oInvoice.Freetexts.Add
                        oFreetext.Qualifier = 4
                        oFreetext.Text = aPossibleInvoiceNos(7, i)
                    End If

                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.MATCH_Original = False
                    oInvoice.MATCH_Final = True

                    ' A column with no ID yields a final invoice that stays unmatched.
                    If EmptyString(oInvoice.MATCH_ID) = False Then
                        oInvoice.MATCH_Matched = True
                    Else
                        oInvoice.MATCH_Matched = False
                    End If

                    ' Do a trick to keep the unique_id from the invoice, but still correct a bug regarding unique_ID /uniqueId
                    ' Loop through all freetexts, take first that has more than 10 characters and which has 11 first that is numeric as unique_Id
                    For Each oFreetext In oInvoice.Freetexts
                        ' The loop stops at the first freetext whose first 11 characters pass
                        ' vbIsNumeric against the digits 0-9, and Unique_Id is set from them.
                        If Len(oFreetext.Text) > 10 Then
                            If vbIsNumeric(Left(oFreetext.Text, 11), "0123456789") Then
                                oInvoice.Unique_Id = Left(oFreetext.Text, 11)
                                Exit For
                            Else
                                ' do nothing
                            End If
                        End If
                    Next oFreetext

                End If
            Next i
            ' Set whenever the table had entries, even if no column carried an amount.
            eMATCH_Matched = BabelFiles.MatchStatus.ProposedMatched
        Else
            ' A False result from MATCH_Undo is raised as an error, which sends control to erd, so
            ' the function returns False.
            If MATCH_Undo() = False Then
                Err.Raise(Err.Number, Err.Source, Err.Description)
            End If
        End If

        Return True

erd:
        sMATCH_ErrorText = Err.Description

        Return False
    End Function
    ''' <summary>
    ''' Returns the payment to its pre-match state. Originals become final, unmatched open items
    ''' with no partial payment or discount; every other invoice is removed; and the status becomes
    ''' NotMatched. Status 0 lets the next MATCH_ExtractInvoiceNoNEW search all unmatched invoices,
    ''' originals included. It returns False only when a runtime error reaches erd.
    ''' </summary>
    Public Function MATCH_Undo() As Boolean
        Dim oInvoice As Invoice
        Dim i As Integer
        Dim bReturnValue As Boolean

        On Error GoTo erd

        bReturnValue = True

        For i = Me.Invoices.Count To 1 Step -1
            oInvoice = Me.Invoices.Item(i)
            If oInvoice.MATCH_Original Then
                oInvoice.MATCH_Final = True
                oInvoice.MATCH_Matched = False
                oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice
                oInvoice.MATCH_PartlyPaid = False
                oInvoice.MON_DiscountAmount = 0
            Else
                Me.Invoices.Remove(i)
            End If
        Next i

        'Reset iStatusSplittedFreetext => start matching once again
        iStatusSplittedFreetext = 0
        eMATCH_Matched = BabelFiles.MatchStatus.NotMatched

        Return bReturnValue

erd:
        Return False

    End Function
    ''' <summary>
    ''' Compares each pattern character other than $ and # with the character at the same position
    ''' in sTmp. A blank in sTmp is also accepted under _. The pattern is upper-cased in place
    ''' through ByRef. Example: INV-#### accepts INV-2041 but rejects "INV 2041" at position 4. A
    ''' sTmp shorter than the pattern fails at the first fixed position past its end, where Mid
    ''' returns an empty string.
    ''' </summary>
    Public Function TestFixedChars(ByRef sTmp As String, ByRef sInvoiceDescription As String) As Boolean
        Dim i As Integer
        Dim bTest As Boolean
        Dim sChar As String
        bTest = True
        i = 1
        sInvoiceDescription = UCase(sInvoiceDescription)
        Do While i < Len(sInvoiceDescription) + 1
            sChar = Mid(sInvoiceDescription, i, 1)
            If InStr("$#", sChar, CompareMethod.Text) = 0 Then
                If Mid(sTmp, i, 1) <> sChar Then
                    If Mid(sTmp, i, 1) = " " Then
                        If sChar = "_" Then
                            ' do nothing
                        Else
                            bTest = False
                            Exit Do
                        End If
                    Else
                        bTest = False
                        Exit Do
                    End If
                End If
            End If
            i = i + 1
        Loop
        TestFixedChars = bTest
    End Function
    ''' <summary>
    ''' Each # position within sTmp must hold a character IsNumeric accepts. A pattern without # passes
    ''' anything.
    ''' </summary>
    Public Function TestNumerics(ByRef sTmp As String, ByRef sInvoiceDescription As String) As Boolean
        Dim i As Integer
        Dim bTest As Boolean
        bTest = True
        ' A non-zero InStr position reads as True under Option Strict Off. The loop stops at the
        ' shorter string, so when iNoOfLeadingZeros shortens the window, pattern positions past
        ' its end go unchecked.
        If InStr(sInvoiceDescription, "#", CompareMethod.Text) Then
            i = 1
            Do While i < Len(sInvoiceDescription) + 1 And i < Len(sTmp) + 1
                If Mid(sInvoiceDescription, i, 1) = "#" Then
                    If Not IsNumeric(Mid(sTmp, i, 1)) Then
                        bTest = False
                        Exit Do
                    End If
                End If
                i = i + 1
            Loop
        End If
        TestNumerics = bTest
    End Function
    ''' <summary>
    ''' Each $ position within sTmp must be an ASCII digit or letter (codes 48-57, 65-90, 97-122). Spaces,
    ''' punctuation and accented letters fail. A pattern without $ passes anything.
    ''' </summary>
    Public Function TestCharacters(ByVal sTmp As String, ByVal sInvoiceDescription As String) As Boolean
        Dim i As Long
        Dim bTest As Boolean
        Dim iTmp As Integer
        bTest = True
        ' Same shape and length bound as TestNumerics, but judged by the Asc code. Example: under
        ' $$$, X9K passes, while X-K stops at position 2.
        If InStr(sInvoiceDescription, "$", CompareMethod.Text) Then
            i = 1
            Do While i < Len(sInvoiceDescription) + 1 And i < Len(sTmp) + 1
                If Mid(sInvoiceDescription, CInt(i), 1) = "$" Then
                    iTmp = Asc(Mid(sTmp, CInt(i), 1))
                    If ((iTmp > 47 And iTmp < 58) Or (iTmp > 64 And iTmp < 91) Or (iTmp > 96 And iTmp < 123)) Then
                        ' Numeric or alfanumeric, like it
                    Else
                        ' control item, not like it.
                        bTest = False
                        Exit Do
                    End If
                End If
                i = i + 1
            Loop
        End If
        TestCharacters = bTest
    End Function
#End Region

End Class
