' Rewrites parsed payment data before export and provides two wildcard string helpers: one matches
' values against * and ? filters, the other builds a file name from a wildcard path.
' TreatStructured and TreatTelepayWrongStructure both walk the BabelFiles, BabelFile, Batch,
' Payment, Invoice tree. Both read their settings from the output file setup, found by looking up
' the FileSetupOut of the setup passed in. They change InvoiceNo, Unique_Id and Freetexts in
' place, so anything already changed stays changed even when an error makes them return False.
Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module Start

    ''' <summary>
    ''' Builds a path from the output path's folder and file name, with the "*" replaced by the
    ''' matching characters of the input file name. If the asterisk comes before the last dot it
    ''' stands in the name part; otherwise it stands in the extension.
    ''' </summary>
    Private Function ReplaceAsterix(ByRef sFilenamePathOut As String, ByRef sFilenamePathIn As String) As String

        ' Folder keeps its trailing backslash, so the parts can be joined directly; a path without
        ' a backslash gives an empty folder and the whole string as the name.
        Dim sFilePath As String = Left(sFilenamePathOut, InStrRev(sFilenamePathOut, "\"))
        Dim sFilename As String = Right(sFilenamePathOut, Len(sFilenamePathOut) - InStrRev(sFilenamePathOut, "\"))
        ' Only the file name of the input path is used as the source of the characters.
        Dim sFilenameMask As String = Right(sFilenamePathIn, Len(sFilenamePathIn) - InStrRev(sFilenamePathIn, "\"))
        Dim sNewFilename As String = ""
        Dim iExtCharacterPos As Short = CShort(InStrRev(sFilename, "."))
        Dim iAsterixPos As Short = CShort(InStr(1, sFilename, "*"))
        Dim iLastPartLength As Short
        Dim iMidStart As Short
        Dim iMidLength As Short

        ' A file name with no dot gives an extension position of 0, so it always takes the Else
        ' branch.
        If iAsterixPos < iExtCharacterPos Then
            ' Something before asterix
            ' First, find length of lastpart(extent)
            iMidStart = iAsterixPos - 1
            iLastPartLength = CShort(iExtCharacterPos - iAsterixPos) - 1
            iMidLength = InStrRev(sFilenameMask, ".") - iExtCharacterPos + 1
            ' Example: out "C:\o\AB*.txt", in "C:\i\ABC123.dat". Here the asterisk is at 3 and the
            ' dot at 4, so the prefix is 2 characters. The mid length is 7-4+1=4, giving
            ' Mid(mask,3,4)="C123". The result is "C:\o\ABC123.txt".
            sNewFilename = sFilePath & Left(sFilename, iMidStart) & Mid(sFilenameMask, iMidStart + 1, iMidLength) & Right(sFilename, Len(sFilename) - iExtCharacterPos + 1)

        Else
            ' Something after asterix
            ' first find length of lastpart(extent)
            iMidStart = iAsterixPos - iExtCharacterPos - 1
            iLastPartLength = Len(sFilename) - iAsterixPos
            iMidLength = Len(sFilenameMask) - InStrRev(sFilenameMask, ".") - iMidStart - iLastPartLength
            ' Example: out "C:\o\REP.D*", in "C:\i\PAY.D0412". iMidStart=6-4-1=1,
            ' iLastPartLength=0 and iMidLength=9-4-1-0=4. This gives "REP.D" & Mid(mask,6,4) =
            ' "C:\o\REP.D0412".
            sNewFilename = sFilePath & Left(sFilename, iExtCharacterPos + iMidStart) & Mid(sFilenameMask, Len(sFilenameMask) - iMidLength - iLastPartLength + 1, iMidLength) & Right(sFilename, iLastPartLength)

        End If

        ReplaceAsterix = sNewFilename

    End Function
    ''' <summary>
    ''' Fills InvoiceNo from each invoice's free text using the marker texts of the output file
    ''' setup. In any payment where some invoice yields nothing, the payment is turned back into
    ''' plain free text. Returns True unless a runtime error occurs.
    ''' </summary>
    Public Function TreatStructured(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short, Optional ByRef sSpecial As String = "") As Boolean

        On Error GoTo ERR_Renamed

        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim sStart, sEnd As String
        Dim iStart, iEnd As Short
        Dim bNumberFound As Boolean
        Dim sFreeText As String

        ' Only for this special value: prefix the first free text of each invoice in "D" payments
        ' before any marker search runs.
        If sSpecial = "IXNERIX AGRI" Then
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.PayType = "D" Then
                            For Each oInvoice In oPayment.Invoices
                                For Each oFreeText In oInvoice.Freetexts
                                    ' Truncation to 40 characters cuts the end of the original
                                    ' text, not the prefix; only the first free text is changed.
                                    oFreeText.Text = Left("Faktura:" & oFreeText.Text, 40)
                                    Exit For
                                Next oFreeText
                            Next oInvoice
                        End If
                    Next
                Next
            Next
        End If

        ' sStart/iStart are the main marker and the offset after it; sEnd/iEnd are the second
        ' marker and its offset. "<BLANK>" in either means the whole text is the number.
        If Not EmptyString(oBabelFiles.VB_Profile.FileSetups(oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID).FileSetupOut).StructText) Then
            sStart = Trim(oBabelFiles.VB_Profile.FileSetups(oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID).FileSetupOut).StructText)
            iStart = oBabelFiles.VB_Profile.FileSetups(oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID).FileSetupOut).StructInvoicePos
            sEnd = Trim(oBabelFiles.VB_Profile.FileSetups(oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID).FileSetupOut).StructTextNegative)
            iEnd = oBabelFiles.VB_Profile.FileSetups(oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID).FileSetupOut).StructInvoicePosNegative
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' bNumberFound decides whether the payment keeps its structured data;
                            ' a failed invoice ends the loop for the rest of the payment.
                            bNumberFound = False

                            'XNET 14.12.2012
                            If EmptyString(oInvoice.Unique_Id) Then
                                ' An invoice with no KID and no free text counts as found, with
                                ' number "0".
                                If oInvoice.Freetexts.Count = 0 Then
                                    oInvoice.InvoiceNo = "0"
                                    bNumberFound = True
                                End If
                            End If
                            ' A KID alone counts as found, but the "<BLANK>" branch below can set
                            ' the flag back to False.
                            If Not EmptyString(oInvoice.Unique_Id) Then
                                bNumberFound = True
                            End If

                            For Each oFreeText In oInvoice.Freetexts
                                If UCase(sStart) = "<BLANK>" Then
                                    If EmptyString(oFreeText.Text) Then
                                        oInvoice.InvoiceNo = "0"
                                        bNumberFound = True
                                    Else
                                        'XNET 30.11.2011 - To avoid referances suchs ".....KID: 0017390572011" to be treated as Invoicenumbers, the followin]ng code have been added
                                        If Len(Trim(oFreeText.Text)) - Len(Replace(Trim(oFreeText.Text), " ", "")) > 1 Then
                                            bNumberFound = False
                                        ElseIf Len(Trim(oFreeText.Text)) > 25 Then
                                            bNumberFound = False
                                        Else
                                            'XNET 24.04.2013
                                            If oInvoice.Freetexts.Count > 1 Then
                                                bNumberFound = False
                                            Else
                                                'XokNET 08.01.2012 - Added Trim
                                                oInvoice.InvoiceNo = Trim(oFreeText.Text)
                                                bNumberFound = True
                                            End If
                                        End If
                                    End If
                                    ' With "<BLANK>" only the first free text line is ever
                                    ' examined.
                                    Exit For
                                ElseIf InStr(oFreeText.Text, sStart) > 0 Then
                                    ' Example: text "Faktura: 12345", marker "Faktura:", iStart 0.
                                    ' Mid starts at 1+8+0=9, giving " 12345", trimmed to "12345".
                                    ' With iStart 1 the space is skipped before trimming.
                                    oInvoice.InvoiceNo = Trim$(Mid$(oFreeText.Text, InStr(oFreeText.Text, sStart) + Len(sStart) + iStart))
                                    bNumberFound = True
                                    Exit For
                                ElseIf UCase(sEnd) = "<BLANK>" Then
                                    oInvoice.InvoiceNo = Trim(oFreeText.Text)
                                    bNumberFound = True
                                    Exit For
                                ElseIf Not EmptyString(sEnd) Then
                                    ' new - check also for last structure
                                    If InStr(oFreeText.Text, sEnd) > 0 Then
                                        oInvoice.InvoiceNo = Trim$(Mid$(oFreeText.Text, InStr(oFreeText.Text, sEnd) + Len(sEnd) + iEnd))
                                        bNumberFound = True
                                        Exit For
                                    End If
                                End If
                            Next oFreeText
                            ' Invoices after this one keep whatever InvoiceNo they had; the block
                            ' below then rewrites all of them.
                            If Not bNumberFound Then
                                ' nothing found in this invoice, skip others
                                Exit For
                            End If
                        Next oInvoice

                        'XNET - 23.04.2013 - Added this sub If-sentence wrapped around the following For/Next loop
                        If Len(UCase(sStart)) > 0 Then
                            ' After an early exit this flag is still False, so every invoice of
                            ' the payment is reset, including those already given a number.
                            If bNumberFound = False Then

                                For Each oInvoice In oPayment.Invoices
                                    ' Clearing the number and moving the KID into text makes the
                                    ' payment purely unstructured.
                                    oInvoice.InvoiceNo = ""

                                    'XokNET 09.08.2011
                                    If Not EmptyString(oInvoice.Unique_Id) Then
                                        If oInvoice.Freetexts.Count = 0 Then
                                            oFreeText = oInvoice.Freetexts.Add("")
                                        End If
                                        ' The KID always goes into the first free text line,
                                        ' replacing its text, and adding a line only when none
                                        ' exists.
                                        oInvoice.Freetexts.Item(1).Text = "KID: " & oInvoice.Unique_Id
                                        oInvoice.Unique_Id = ""
                                    End If
                                    ' XNET - 06.02.2013
                                    ' We cannot set text to never - .... 0
                                    ' we can not allow empty invoicenumbers;
                                    ' If we do, messages to deviationfile (Text: Betaler ikke har innbetalt ... Bilagstype ikke åpen post ved valgt reskontro ... ) will not show

                                    ' XNET - 14.04.2011- added check for some Text to set InvNo if Filters are set to read
                                    ' Otherwise freetext will never be seen
                                    sFreeText = ""
                                    ' All lines are joined only to test whether any text exists at
                                    ' all.
                                    For Each oFreeText In oInvoice.Freetexts
                                        sFreeText = sFreeText & oFreeText.Text
                                    Next oFreeText
                                    If EmptyString(sFreeText) Then
                                        'Add a dummy freetext
                                        If oInvoice.Freetexts.Count = 0 Then
                                            oFreeText = oInvoice.Freetexts.Add("")
                                        End If
                                        ' A "0" keeps the invoice from being left with neither
                                        ' number nor text.
                                        oInvoice.Freetexts.Item(1).Text = "0"
                                    End If
                                Next oInvoice
                            End If
                        End If
                    Next
                Next
            Next
        End If
        TreatStructured = True

        ' The jump skips the error label so a successful run keeps True.
        GoTo NormalExit

ERR_Renamed:
        TreatStructured = False

NormalExit:

        Exit Function
    End Function

    ' Treat WrongStructure
    Public Function TreatTelepayWrongStructure(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short) As Boolean

        ' When RedoWrong is set on the output setup, any payment that mixes identified and
        ' unidentified invoices has its KIDs and invoice numbers moved into free text. A runtime
        ' error returns False.
        On Error GoTo ERR_Renamed
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bGOTinvoice As Boolean
        Dim bInvoiceFound As Boolean
        With oBabelFiles.VB_Profile
            If .FileSetups(.FileSetups(iFileSetup_ID).FileSetupOut).RedoWrong Then

                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' bGOTinvoice turns False if any invoice has neither KID nor number;
                            ' bInvoiceFound turns True if any has one.
                            bGOTinvoice = True
                            bInvoiceFound = False
                            For Each oInvoice In oPayment.Invoices
                                If EmptyString(oInvoice.Unique_Id) And EmptyString(oInvoice.InvoiceNo) Then
                                    bGOTinvoice = False
                                Else
                                    bInvoiceFound = True
                                End If
                            Next oInvoice
                            'Replace if invoice not found
                            If bInvoiceFound And Not bGOTinvoice Then
                                ' Only mixed payments are rewritten; fully identified or fully
                                ' unidentified payments stay as they are.
                                For Each oInvoice In oPayment.Invoices
                                    If Not EmptyString(oInvoice.Unique_Id) Then
                                        ' Unlike TreatStructured, a new free text line is
                                        ' appended, so existing text is kept.
                                        oFreeText = oInvoice.Freetexts.Add("")
                                        oFreeText.Text = "KID: " & oInvoice.Unique_Id
                                        oInvoice.Unique_Id = ""

                                    ElseIf Not EmptyString(oInvoice.InvoiceNo) Then
                                        oFreeText = oInvoice.Freetexts.Add("")
                                        ' The KID check comes first, so an invoice with both keeps
                                        ' its InvoiceNo and only its KID moves to text.
                                        oFreeText.Text = LRS(60085, Nothing, Nothing, Nothing) & ": " & oInvoice.InvoiceNo
                                        oInvoice.InvoiceNo = ""
                                    End If
                                Next oInvoice
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            End If 'If .FileSetups(iFileSetup_ID).FileSetupOut.RedoWrong Then
        End With


        TreatTelepayWrongStructure = True

        GoTo NormalExit

ERR_Renamed:
        TreatTelepayWrongStructure = False

NormalExit:

        Exit Function

    End Function

    ''' <summary>
    ''' Returns True when the value matches the filter; only the first "*" is interpreted, and "?"
    ''' is only a wildcard when the filter has no "*".
    ''' </summary>
    Private Function FilterCheck(ByRef sValue As String, ByRef sFilter As String) As Boolean
        ' Special filtering with * and ?
        ' * i filteret markerer ett eller flere ukjente tegn
        '?   er ikke utnyttet !!!!
        ' ? i filteret markerer et ukjent tegn

        Dim iRestartPosition As Short
        Dim bOK As Boolean
        Dim iMaxLen As Short
        Dim i As Short

        bOK = True

        ' Both parameters are ByRef, so the trailing spaces are also removed from the caller's
        ' variables.
        sValue = RTrim(sValue)
        sFilter = RTrim(sFilter)

        ' Without wildcards the comparison is exact and case-sensitive under the module's default
        ' text comparison.
        If InStr(sFilter, "*") = 0 And InStr(sFilter, "?") = 0 Then
            'No special characters, straight calculation
            If sFilter <> sValue Then bOK = False
        Else

            ' filter contains special characters
            If InStr(sFilter, "*") > 0 Then
                ' special if filter contains *
                If Left(sFilter, 1) = "*" Then
                    ' * is at beginn
                    If Mid(sFilter, 2) <> Right(sValue, Len(sFilter) - 1) Then
                        ' Example: filter "*123", value "AB123": Mid(filter,2)="123" equals
                        ' Right(value,3)="123", so it matches.
                        bOK = False
                    End If
                ElseIf Right(sFilter, 1) = "*" Then
                    ' * is at end
                    If Left(sFilter, Len(sFilter) - 1) <> Left(sValue, Len(sFilter) - 1) Then
                        ' Example: filter "AB*", value "ABXY": the first two characters "AB"
                        ' equal, so it matches.
                        bOK = False
                    End If
                Else
                    ' * is inside the string
                    iRestartPosition = CShort(InStr(sFilter, "*"))
                    ' Example: filter "AB*9", value "ABXY9": iRestartPosition=3, and the prefix
                    ' "AB" matches.
                    If Left(sFilter, iRestartPosition - 1) <> Left(sValue, iRestartPosition - 1) Then
                        bOK = False
                    Else
                        ' The text after "*" is compared with the same number of characters at the
                        ' end of the value; in the example, Right(value,1)="9".
                        If Mid(sFilter, iRestartPosition + 1) <> Right(sValue, Len(sFilter) - iRestartPosition) Then
                            bOK = False
                        End If
                    End If
                End If
            Else
                ' Filter only consists of ? (and not text). We start by that assumption
                If Len(sValue) <> Len(sFilter) Then
                    ' Each "?" stands for exactly one character, so lengths must be equal.
                    bOK = False
                Else
                    iMaxLen = CShort(Len(sValue))
                    ' Example: filter "A?C" with value "ABC" matches; with "ABD" the third
                    ' position differs and the loop stops.
                    For i = 1 To iMaxLen
                        If Mid(sFilter, i, 1) <> "?" Then
                            If Mid(sFilter, i, 1) <> Mid(sValue, i, 1) Then
                                bOK = False
                                Exit For
                            End If
                        End If
                    Next i
                End If
            End If
        End If

        FilterCheck = bOK

    End Function

End Module
