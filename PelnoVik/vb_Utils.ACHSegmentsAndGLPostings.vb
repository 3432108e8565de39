Option Strict Off
Option Explicit On

Partial Module vb_Utils
    ''' <summary>
    ''' Results come back only through the ByRef arguments; the function value is never set. The
    ''' first field of each line in ACH_Map_REF.sdv, read from the application folder, is compared
    ''' with the qualifier, and the second field of the first match goes to sCode. A missing file or
    ''' no match leaves sCode as passed in. Any runtime error clears both sREF and sCode.
    ''' </summary>
    Function ACH_Interpret_REF(ByVal sImportLineBuffer As String, ByRef sCode As String, ByRef sREF As String)
        Dim sREFTest As String
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim sMapFile As String

        On Error GoTo errACH_Interpret_REF
        ' The + 5 skips "\REF" and the one separator after it. Example: "\REF*IV*12345\..." gives
        ' qualifier "IV" and sREF "12345". If "\REF" is absent, InStr is 0 and the text from the
        ' fifth character is used instead.
        sREFTest = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "\REF") + 5)
        If InStr(sREFTest, "*") > 0 Then
            sREFTest = Left(sREFTest, InStr(sREFTest, "*") - 1)
        End If
        If Not EmptyString(sREFTest) Then
            ' find code;
            oFs = New Scripting.FileSystemObject
            sMapFile = My.Application.Info.DirectoryPath & "\" & "ACH_Map_REF.sdv"
            If oFs.FileExists(sMapFile) Then
                oFile = oFs.OpenTextFile(sMapFile, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)

                Do While Not oFile.AtEndOfStream
                    sLine = oFile.ReadLine
                    If sREFTest = xDelim(sLine, ";", 1) Then
                        sCode = xDelim(sLine, ";", 2)
                        Exit Do
                    End If
                Loop
                oFile.Close()
            End If
            oFile = Nothing
            oFs = Nothing
            'Get NewREF
            sREFTest = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "\REF") + 5)
            sREF = Mid(sREFTest, InStr(sREFTest, "*") + 1)
            'Remove rest after \ or *, if any
            If InStr(sREF, "\") > 0 Then
                sREF = Left(sREF, InStr(sREF, "\") - 1)
            End If
            If InStr(sREF, "*") > 0 Then
                sREF = Left(sREF, InStr(sREF, "*") - 1)
            End If
            ' An empty value after the qualifier, as in "\REF*IV**12345", falls back to the text
            ' after "**", giving "12345".
            If EmptyString(sREF) Then
                sREF = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "\REF") + 5)
                'Remove rest after \, if any
                If InStr(sREF, "\") > 0 Then
                    sREF = Left(sREF, InStr(sREF, "\") - 1)
                End If
                If InStr(sREF, "**") > 0 Then
                    sREF = Mid(sREF, InStr(sREF, "**") + 2)
                End If
            End If
        Else
            sREF = sREFTest
        End If

        Exit Function

errACH_Interpret_REF:
        sREF = ""
        sCode = ""

    End Function
    ''' <summary>
    ''' After "NTE*", the qualifier and text come in one of three layouts: "ABC*text", "ABC[text",
    ''' or a fixed three-character qualifier followed directly by the text. The qualifier is looked
    ''' up in ACH_Map_NTE.sdv the same way as in ACH_Interpret_REF. Any runtime error clears both
    ''' outputs.
    ''' </summary>
    Function ACH_Interpret_NTE(ByVal sImportLineBuffer As String, ByRef sCode As String, ByRef sText As String)
        Dim NewText As String
        Dim sREFTest As String
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim sMapFile As String

        On Error GoTo errACH_Interpret_NTE
        sREFTest = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "NTE*") + 4)
        If InStr(sREFTest, "*") > 0 Then
            sREFTest = Left(sREFTest, InStr(sREFTest, "*") - 1)
            'Remove *
            NewText = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "NTE*") + 4)
            sText = Mid(NewText, InStr(NewText, "*") + 1)
            If InStr(sText, "\") > 0 Then
                sText = Left(sText, InStr(sText, "\") - 1)
            End If
            If InStr(sText, "*") > 0 Then
                sText = Left(sText, InStr(sText, "*") - 1)
            End If
        Else
            If InStr(sREFTest, "[") > 0 Then
                sREFTest = Left(sREFTest, InStr(sREFTest, "[") - 1)
                NewText = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "NTE*") + 4)
                ' May start with[
                sText = Mid(NewText, InStr(NewText, "[") + 1)
                If InStr(sText, "\") > 0 Then
                    sText = Left(sText, InStr(sText, "\") - 1)
                End If
                If InStr(sText, "[") > 0 Then
                    sText = Left(sText, InStr(sText, "[") - 1)
                End If
            Else
                ' Example: "NTE*ABCsome text\..." gives qualifier "ABC" and text "some text".
                sREFTest = Left(sREFTest, 3)
                NewText = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "NTE*") + 4)
                sText = Mid(NewText, 4)
                If InStr(sText, "\") > 0 Then
                    sText = Left(sText, InStr(sText, "\") - 1)
                End If
            End If
        End If
        If Not EmptyString(sREFTest) Then
            ' find code in document
            oFs = New Scripting.FileSystemObject
            sMapFile = My.Application.Info.DirectoryPath & "\" & "ACH_Map_NTE.sdv"
            If oFs.FileExists(sMapFile) Then
                oFile = oFs.OpenTextFile(sMapFile, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)

                Do While Not oFile.AtEndOfStream
                    sLine = oFile.ReadLine
                    If sREFTest = xDelim(sLine, ";", 1) Then
                        sCode = xDelim(sLine, ";", 2)
                        Exit Do
                    End If
                Loop
                oFile.Close()
            End If
            oFile = Nothing
            oFs = Nothing
        Else
            sText = sREFTest
        End If

        Exit Function

errACH_Interpret_NTE:
        sCode = ""
        sText = ""

    End Function

    Function ACH_Interpret_DTM(ByVal sImportLineBuffer As String, ByRef sCode As String, ByRef sText As String)
        Dim sREFTest As String
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim sMapFile As String

        On Error GoTo errACH_Interpret_DTM
        sREFTest = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "DTM*") + 4)
        ' Without a second '*', Left gets a length of -1 and raises, so both outputs end up empty
        ' through the handler.
        sREFTest = Left(sREFTest, InStr(sREFTest, "*") - 1)

        If Not EmptyString(sREFTest) Then
            ' find code;
            oFs = New Scripting.FileSystemObject
            sMapFile = My.Application.Info.DirectoryPath & "\" & "ACH_Map_DTM.sdv"
            If oFs.FileExists(sMapFile) Then
                oFile = oFs.OpenTextFile(sMapFile, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)

                Do While Not oFile.AtEndOfStream
                    sLine = oFile.ReadLine
                    ' Leading zeros are stripped before comparing, so qualifier "007" matches key
                    ' "7". Keys in ACH_Map_DTM.sdv therefore only match when written without
                    ' leading zeros.
                    Do While True
                        If Left(sREFTest, 1) = "0" Then
                            sREFTest = Mid(sREFTest, 2)
                        Else
                            Exit Do
                        End If
                    Loop
                    If sREFTest = xDelim(sLine, ";", 1) Then
                        sCode = "Date - " & xDelim(sLine, ";", 2)
                        Exit Do
                    End If
                Loop
                oFile.Close()
            End If
            oFile = Nothing
            oFs = Nothing
            'Get NewTEXT
            sREFTest = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "DTM*") + 4)
            sText = Mid(sREFTest, InStr(sREFTest, "*") + 1)
            'Remove rest after \ or *, if any
            If InStr(sText, "\") > 0 Then
                sText = Left(sText, InStr(sText, "\") - 1)
            End If
            If InStr(sText, "*") > 0 Then
                sText = Left(sText, InStr(sText, "*") - 1)
            End If
        Else
            sText = sREFTest
        End If

        Exit Function

errACH_Interpret_DTM:
        sText = ""
        sCode = ""

    End Function

    ''' <summary>
    ''' Reads ADX*&lt;amount&gt;*&lt;code&gt;*...: the first field is returned in sAmount and the
    ''' second is looked up in ACH_Map_ADX.sdv.
    ''' </summary>
    Function ACH_Interpret_ADX(ByVal sImportLineBuffer As String, ByRef sCode As String, ByRef sAmount As String, ByRef sText As String)
        Dim sREFTest As String
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim sMapFile As String

        On Error GoTo errACH_Interpret_ADX
        'ADX*07105*USD*2300000
        sREFTest = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "ADX*") + 4)
        sREFTest = Mid(sREFTest, InStr(sREFTest, "*") + 1)
        If InStr(sREFTest, "*") > 0 Then
            sREFTest = Left(sREFTest, InStr(sREFTest, "*") - 1)
        End If

        'Remove rest after \
        If InStr(sREFTest, "\") Then
            sREFTest = Left(sREFTest, InStr(sREFTest, "\") - 1)
        End If
        ' Only one leading zero is removed, unlike the DTM lookup. "01" matches key "1", but "001"
        ' is looked up as "01".
        If Left(sREFTest, 1) = "0" Then
            sREFTest = Mid(sREFTest, 2)
        End If

        If Not EmptyString(sREFTest) Then
            ' find code;
            oFs = New Scripting.FileSystemObject
            sMapFile = My.Application.Info.DirectoryPath & "\" & "ACH_Map_ADX.sdv"
            If oFs.FileExists(sMapFile) Then
                oFile = oFs.OpenTextFile(sMapFile, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)

                Do While Not oFile.AtEndOfStream
                    sLine = oFile.ReadLine
                    If sREFTest = xDelim(sLine, ";", 1) Then
                        sCode = xDelim(sLine, ";", 2)
                        Exit Do
                    End If
                Loop
                oFile.Close()
            End If
            oFile = Nothing
            oFs = Nothing
        End If
        'Get Amount
        sREFTest = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "ADX*") + 4)
        sAmount = Left(sREFTest, InStr(sREFTest, "*") - 1)

        'Get Text
        sREFTest = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "ADX*"))
        'Remove rest after \
        If InStr(sREFTest, "\") > 0 Then
            ' The text is counted from "ADX*" itself, so four or more '*' means at least four
            ' fields after the tag; the last field becomes sText. Example: "ADX*100*01*USD*note"
            ' gives "note". With fewer fields, sText keeps the value passed in.
            sREFTest = Left(sREFTest, InStr(sREFTest, "\") - 1)
        End If
        'Remove eventual Code
        If Len(sREFTest) - Len(Replace(sREFTest, "*", "")) >= 4 Then
            '<code>*<Amount>*<currency>*<text>
            sText = Mid(sREFTest, InStrRev(sREFTest, "*") + 1)
        End If

        Exit Function

errACH_Interpret_ADX:
        ' With Option Strict Off, the 0 is stored as the string "0", so sAmount is "0" after an
        ' error, while sText is not reset.
        sAmount = 0
        sCode = ""

    End Function
    ''' <summary>
    ''' sCharactersToRemove is a set of single characters, not a sequence to match. Example:
    ''' ("00-123", "0-") returns "123". An empty set returns the string unchanged, and neither
    ''' argument is modified despite ByRef.
    ''' </summary>
    Public Function RemoveLeadingCharacters(ByRef sString As String, ByRef sCharactersToRemove As String) As String
        'This Function removes leading charactes, or charactersets in a string, using list of characters
        Dim bRemoveLetter As Boolean
        Dim i As Integer
        Dim N As Integer
        Dim sReturnString As String

        sReturnString = sString

        For i = 1 To Len(sString) Step 1
            bRemoveLetter = False
            For N = 1 To Len(sCharactersToRemove) Step 1
                'Check if the leading Letter is in the string sCharactersToRemove
                If Left(sReturnString, 1) = Mid(sCharactersToRemove, N, 1) Then
                    bRemoveLetter = True
                    Exit For
                End If
            Next N
            If bRemoveLetter Then
                'Remove the Leading Letter
                sReturnString = Mid(sReturnString, 2)
            Else
                'No more leading letters to remove, then we are finished
                Exit For
            End If
        Next i
        'Return result
        RemoveLeadingCharacters = sReturnString

    End Function
    ''' <summary>
    ''' Tries three layouts in turn: eleven characters, 6-5 with a hyphen, and 6 space 5. Returns
    ''' the first candidate that passes CheckBirthnumber_NO, with spaces and hyphens removed, or ""
    ''' if none does. It overwrites oPayment.MATCH_InvoiceDescription and calls MATCH_Reset after
    ''' each layout.
    ''' </summary>
    Function ExtractBirthNumber(ByRef oPayment As valdeNia.Payment) As String
        Dim i As Short
        Dim bFound As Boolean
        Dim scustno As String

        bFound = False
        scustno = ""

        oPayment.MATCH_InvoiceDescription = "###########"
        oPayment.MATCH_ExtractInvoiceNo()
        For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices
            scustno = Replace(oPayment.MATCH_InvoiceNumber, " ", "")
            If CheckBirthnumber_NO(scustno) Then
                bFound = True
                Exit For
            Else
                oPayment.MATCH_NextInvoice()
            End If
        Next i
        oPayment.MATCH_Reset()

        If Not bFound Then
            oPayment.MATCH_InvoiceDescription = "######-#####"
            oPayment.MATCH_ExtractInvoiceNo()
            For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                scustno = Replace(Replace(oPayment.MATCH_InvoiceNumber, "-", ""), " ", "")
                If CheckBirthnumber_NO(scustno) Then
                    bFound = True
                    Exit For
                Else
                    oPayment.MATCH_NextInvoice()
                End If
            Next i
            oPayment.MATCH_Reset()
        End If

        If Not bFound Then
            oPayment.MATCH_InvoiceDescription = "###### #####"
            oPayment.MATCH_ExtractInvoiceNo()
            For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                scustno = Replace(oPayment.MATCH_InvoiceNumber, " ", "")
                If CheckBirthnumber_NO(scustno) Then
                    bFound = True
                    Exit For
                Else
                    oPayment.MATCH_NextInvoice()
                End If
            Next i
            oPayment.MATCH_Reset()
        End If

        ' scustno still holds the last rejected candidate when nothing passed, so bFound, not
        ' scustno, decides the result.
        If bFound Then
            ExtractBirthNumber = scustno
        Else
            ExtractBirthNumber = ""
        End If

    End Function
    ''' <summary>
    ''' Checks only that the first two digits are at most 31, the next two at most 12, and
    ''' IsModulusBirthnumberNO. Length and lower bounds are not checked. Val returns 0 for text not
    ''' starting with a digit, so that passes the range tests. D-numbers, which add 4 to the first
    ''' digit, fail the day test.
    ''' </summary>
    Function CheckBirthnumber_NO(ByRef sNo As String) As Boolean
        CheckBirthnumber_NO = True
        ' kun kontrollere birthdate og modulus
        ' first 2 digits <= 31;
        If Val(Left$(sNo, 2)) > 31 Then
            CheckBirthnumber_NO = False
        End If
        ' second 2 digits <= 12
        If Val(Mid(sNo, 3, 2)) > 12 Then
            CheckBirthnumber_NO = False
        End If
        ' check modulus;
        If Not IsModulusBirthnumberNO(sNo) Then
            CheckBirthnumber_NO = False
        End If

    End Function
    ''' <summary>
    ''' The input is pixels and the result twips, scaled by the current horizontal screen
    ''' resolution: at 96 DPI, 100 pixels become 1500.
    ''' </summary>
    Public Function WidthFromSpreadToGrid(ByVal iIn As Integer) As Integer

        ' The Spread in UNIX isn't equal the ordinary grid.
        ' This function converts from Grid width to Spread Width;
        WidthFromSpreadToGrid = Microsoft.VisualBasic.Compatibility.VB6.Support.PixelsToTwipsX(iIn)

    End Function
    ''' <summary>
    ''' Besides digits, it also removes whitespace, including line breaks, and hyphens. Inside a
    ''' character class, \b means backspace, not a word boundary. A null input makes Regex.Replace
    ''' throw.
    ''' </summary>
    Public Function CleanInputAlphabet(ByVal str As String) As String

        'Removes numbers from input strings
        Return System.Text.RegularExpressions.Regex.Replace(str, "[0-9\b\s-]", "")

    End Function
    ''' <summary>
    ''' Only ASCII letters are removed, so æ, ø, å and other accented letters stay in the result.
    ''' </summary>
    Public Function CleanInputNumber(ByVal str As String) As String

        'Removes alpha from input strings
        Return System.Text.RegularExpressions.Regex.Replace(str, "[a-zA-Z\b\s-.]", "")

    End Function
    ''' <summary>
    ''' Returns True when there is no final matched GL posting. Otherwise the GL postings are tied
    ''' to the final exact-matched invoices. None gives False. Exactly one copies its InvoiceNo onto
    ''' every GL posting. Several require every GL posting to carry an InvoiceNo already. Any
    ''' runtime error returns False.
    ''' </summary>
    Public Function TreatVelvirelGLPostings(ByVal oPayment As valdeNia.Payment, ByVal bCalledFromManualmatching As Boolean, ByRef sErrorText As String) As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim iGLItems As Integer, iMatchedItems As Integer
        Dim sHBArray As String
        Dim bReturnValue As Boolean
        ' a) G/L postings ((Invoices collection one invoice/G/L posting):
        ' Add up all matched positive amounts on G/L, and replace
        ' the amount on the G/L with this amount;
        ' Also; remov from G/L-posting;
        ' If more than one G/L postings thrien we can not treat the
        ' payment, and pass back false to the calling function;

        On Error GoTo errTreatVelvirelGLPostings

        bReturnValue = False
        iGLItems = 0
        For Each oInvoice In oPayment.Invoices
            If oInvoice.MATCH_Final Then
                If oInvoice.MATCH_Matched Then
                    If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                        iGLItems = iGLItems + 1
                    End If
                End If
            End If
        Next oInvoice

        If iGLItems > 0 Then
            ' This is set before the outcome is known, so ExtraD1 stays "GL" even when False is
            ' returned.
            oPayment.ExtraD1 = "GL"
            iMatchedItems = 0
            For Each oInvoice In oPayment.Invoices
                If oInvoice.MATCH_Final Then
                    If oInvoice.MATCH_Matched Then
                        If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedExact Then
                            ' Holds the last exact-matched invoice number; it is only used when
                            ' exactly one was counted.
                            sHBArray = oInvoice.InvoiceNo
                            iMatchedItems = iMatchedItems + 1
                        End If
                    End If
                End If
            Next oInvoice
            If iMatchedItems = 0 Then
                sErrorText = "Det er ført minst en hovedbokspost, men det er ingen fakturaer å koble den mot."
                bReturnValue = False
            ElseIf iMatchedItems = 1 Then
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                                oInvoice.InvoiceNo = sHBArray
                            End If
                        End If
                    End If
                Next oInvoice
                bReturnValue = True
            Else
                bReturnValue = True
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                                With oInvoice
                                    If EmptyString(.InvoiceNo) Then
                                        bReturnValue = False
                                        sErrorText = "Det er ført minst en hovedbokspost og flere fakturaer." & vbCrLf & "Du må angi hvilken faktura den skal krysses mot."
                                        ' The first GL posting without an InvoiceNo decides the
                                        ' result; the remaining ones are not examined.
                                        Exit For
                                    End If
                                End With
                            End If
                        End If
                    End If
                Next oInvoice
            End If
        Else
            bReturnValue = True
        End If

        TreatVelvirelGLPostings = bReturnValue
        Exit Function

errTreatVelvirelGLPostings:
        TreatVelvirelGLPostings = False

    End Function
    ' New 20.04.2009
    Public Function TreatGardavexGLPostings(ByVal oPayment As valdeNia.Payment, ByVal bAddExtraInformation As Boolean) As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim arMatchedPosts(,) As String
        Dim bInitFirstDime As Boolean
        Dim iCountOfMatchedPosts As Long
        Dim bReturnValue As Boolean
        ' Added 23/05/2007
        ' Gardavex ØKH;
        ' OK with multiple postings;
        ' a) G/L postings ((Invoices collection one invoice/G/L posting):
        ' Add up all matched GL positive amounts vs the negative GL-amount
        ' For each matched GL amount there will be ONE negative amount and
        ' at least ONE positive amount on the other side in the account;
        ' So we put the amounts in an array, and count thru the array
        ' one time, and nets out the negative amounts of the positive amounts
        ' Also; remove from G/L-posting
        ' Difference against AKT8080; we know POST ID's on each Invoice, and GL;

        On Error GoTo errTreatGardavexGLPostings

        bReturnValue = True

        bInitFirstDime = False
        For Each oInvoice In oPayment.Invoices
            If oInvoice.MATCH_Final Then
                ' Unlike TreatVelvirelGLPostings, MATCH_Matched is not checked here; MATCH_Final
                ' and the match type are enough.
                If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGL Then
                    If Not bInitFirstDime Then
                        iCountOfMatchedPosts = 0
                        ' ReDim Preserve can only resize the last dimension, so each GL posting is
                        ' a column (second index) and the four fields are rows: 0 invoice Index, 1
                        ' amount, 2 match id and amount, 3 amount still to net out.
                        ReDim Preserve arMatchedPosts(3, 0)
                        bInitFirstDime = True
                    Else
                        ' Increase array with one;
                        iCountOfMatchedPosts = UBound(arMatchedPosts, 2) + 1
                        ReDim Preserve arMatchedPosts(3, iCountOfMatchedPosts)
                    End If
                    ' Str always writes a period as decimal separator and a leading space for
                    ' non-negative values, hence Trim$. Val reads the period back regardless of
                    ' regional settings, so the amounts round-trip as text.
                    arMatchedPosts(0, iCountOfMatchedPosts) = Trim$(Str(oInvoice.Index))
                    ' Always store positive amounts in 2th dimension;
                    arMatchedPosts(1, iCountOfMatchedPosts) = Trim$(Str(oInvoice.MON_InvoiceAmount))
                    ' copy amounts to 4th dimension, used when netting out negative and positive amounts;
                    arMatchedPosts(3, iCountOfMatchedPosts) = arMatchedPosts(1, iCountOfMatchedPosts)

                End If
            End If
        Next oInvoice

        ' With no final GL-matched invoice there is nothing to net, and True is returned.
        If bInitFirstDime Then
            'Then there are lines added to the array
            'We must now go all through the array, and at the backside of
            'the each negative amount, append all positive amounts that will
            'nett out the negative amount (BackStaffAlgorithm);
            'Then continue with next negative amount, and so on until all amounts are utilised

            iCountOfMatchedPosts = 0
            For Each oInvoice In oPayment.Invoices
                If oInvoice.MATCH_Final Then
                    If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedExact Then
                        ' Remaining GL amounts are negative. Example: remaining -300 with exact
                        ' invoices 100 then 250. First, 300 <= 100 fails, so Case 2 leaves -200 on
                        ' this posting. Then 200 <= 250 holds, so Case 1 zeroes it and moves to
                        ' the next posting. A remaining amount above -0.000001 is always taken
                        ' whole by Case 1.
                        If Val(arMatchedPosts(3, iCountOfMatchedPosts)) * -1 <= oInvoice.MON_InvoiceAmount Or Val(arMatchedPosts(3, iCountOfMatchedPosts)) > -0.000001 Then
                            ' Case 1;
                            ' Amount to utligise from GL is smaller than, or equal to, the
                            ' amount left from each GL amount; Or the payment has a negative
                            ' amount - then just utilize the amount fully;
                            ' add to extra info in invoice:
                            If bAddExtraInformation Then
                                oInvoice.Extra1 = oInvoice.Extra1 & arMatchedPosts(0, iCountOfMatchedPosts) & "&" & arMatchedPosts(3, iCountOfMatchedPosts)
                            End If
                            'Stores MATCH_ID from each Invoice this GL-posting is to be utilised for:
                            ' and IF this GL-posting is to be utilised for several invoices
                            ' then the same applies to the amounts;
                            ' If several Invoices are matched to one lineitem on a GLaccount, then we
                            ' store MatchID and Amount(Net Amount), separeted ny &
                            arMatchedPosts(2, iCountOfMatchedPosts) = oInvoice.MATCH_ID & "&" & arMatchedPosts(3, iCountOfMatchedPosts)
                            'utilise already nettet out amount;
                            arMatchedPosts(3, iCountOfMatchedPosts) = "0"
                            ' Look at eventually new entry to utilize;
                            iCountOfMatchedPosts = iCountOfMatchedPosts + 1
                        Else
                            ' Case 2
                            ' Amount to utligise from GL is larger than the amount left from GL in posting
                            ' add to extra info in invoice, AND CALCULATE THE REST THAT IS LEFT, and use that invoice for matching
                            ' Net out all from this postingsnumber (not amount on this invoice);
                            If bAddExtraInformation Then
                                oInvoice.Extra1 = oInvoice.Extra1 & arMatchedPosts(0, iCountOfMatchedPosts) & "&" & Trim$(Str(oInvoice.MON_InvoiceAmount * -1)) & "&"
                            End If
                            arMatchedPosts(2, iCountOfMatchedPosts) = oInvoice.MATCH_ID & "&" & Trim$(Str(oInvoice.MON_InvoiceAmount)) & "&"
                            ' dec amount left from this GL-transaction (amount) with the amount actually utilized (the amount on this invoice)
                            arMatchedPosts(3, iCountOfMatchedPosts) = Trim$(Str(Val(arMatchedPosts(3, iCountOfMatchedPosts)) + oInvoice.MON_InvoiceAmount))
                        End If
                        ' Stops once every GL posting is used up, because reading the next column
                        ' past UBound would raise and end in the handler with False. Exact-matched
                        ' invoices after this point are not examined.
                        If iCountOfMatchedPosts > UBound(arMatchedPosts, 2) Then
                            Exit For
                        End If
                    End If
                End If
            Next oInvoice
            ' test that we have decreased the amount left to utilize, to 0 for each line;
            For iCountOfMatchedPosts = 0 To UBound(arMatchedPosts, 2)
                ' Every GL posting must be netted to zero. With remaining -300 and a single
                ' invoice of 100, -200 is left and this check fails.
                If Not IsEqualAmount(0, Val(arMatchedPosts(3, iCountOfMatchedPosts))) Then
                    bReturnValue = False
                    ' This function's own On Error handler catches the raise, so it lands at
                    ' errTreatGardavexGLPostings and the function returns False.
                    Err.Raise(25312, "TreatGardavexGLPostings", "Ugyldig postering" & vbCrLf & "Det totalt postert hovedboksbeløpet er høyere en posterte fakturabeløp." & vbCrLf & "Betalers navn: " & oPayment.E_Name & vbCrLf & "Beløp: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",") & vbCrLf & "Referanse: " & oPayment.REF_Bank1)
                End If
            Next iCountOfMatchedPosts

        End If
        TreatGardavexGLPostings = bReturnValue
        Exit Function

errTreatGardavexGLPostings:
        TreatGardavexGLPostings = False

    End Function

End Module
