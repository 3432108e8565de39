' Interprets REF, NTE, DTM and ADX segments from ACH import lines. It cuts the qualifier and value
' fields out at '*', '[' and '\' delimiters and turns the qualifier into a code through
' semicolon-separated map files in the application directory. The file also holds a few string
' cleaners, a Norwegian birth-number finder and two checks that tie general-ledger postings on a
' payment to its invoice postings. The ACH readers return results only through ByRef arguments and
' reset outputs in their error handlers. ExtractBirthNumber drives the Payment's MATCH_ candidate
' cursor and tests each candidate with CheckBirthnumber_NO. Option Compare Text makes '=' string
' comparisons here case-insensitive, including the map lookups.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Net.Mail
Imports Microsoft.Identity.Client
Imports System.Text
Imports System.Windows.Forms
Imports valdeNia.DAL
Imports valdeNia.BabelFiles
Imports System.IO

Partial Module vb_Utils

    ''' <summary>
    ''' Reads the REF qualifier, maps it into sCode and puts the reference value into sREF. Example:
    ''' \REF*ZZ*12345\ gives qualifier ZZ and sREF 12345. If ZZ has no row in the map, sCode keeps
    ''' whatever the caller passed in.
    ''' </summary>
    Function ACH_Interpret_REF(ByVal sImportLineBuffer As String, ByRef sCode As String, ByRef sREF As String)

        Dim sTemp As String
        Dim bx As Scripting.TextStream
        Dim FilNavn As String
        Dim FilSys As Scripting.FileSystemObject
        Dim sLine As String

        On Error GoTo ACH_Interpret_REF_Error

        ' The +5 skips the four characters of \REF and the delimiter after them, so sTemp starts
        ' at the qualifier. Cutting at the next '*' leaves the qualifier alone.
        sTemp = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "\REF", CompareMethod.Text) + 5)
        If InStr(sTemp, "*") > 0 Then
            sTemp = Left(sTemp, InStr(sTemp, "*") - 1)
        End If
        If Not EmptyString(sTemp) Then
            FilSys = New Scripting.FileSystemObject
            ' Each map line is qualifier;code and the first matching line wins. A missing file
            ' leaves sCode unchanged.
            FilNavn = My.Application.Info.DirectoryPath & "\ACH_Map_REF.sdv"
            If FilSys.FileExists(FilNavn) Then
                bx = FilSys.OpenTextFile(FilNavn)

                Do While bx.AtEndOfStream = False
                    sLine = bx.ReadLine

                    If sTemp = xDelim(sLine, ";", 1, "", "", "") Then
                        sCode = xDelim(sLine, ";", 2, "", "", "")
                        Exit Do
                    End If

                Loop
                bx.Close()
            End If
            bx = Nothing
            FilSys = Nothing

            ' The value is cut again from the original line: it is the text after the qualifier's
            ' '*', ending at the segment terminator '\' or at a further '*'.
            sTemp = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "\REF", CompareMethod.Text) + 5)
            sREF = Mid(sTemp, InStr(sTemp, "*") + 1)
            If InStr(sREF, "\") > 0 Then
                sREF = Left(sREF, InStr(sREF, "\") - 1)
            End If
            If InStr(sREF, "*") > 0 Then
                sREF = Left(sREF, InStr(sREF, "*") - 1)
            End If

            ' An empty value means the qualifier was followed by '**'. The fallback takes the
            ' segment up to '\' and keeps what follows '**', so \REF*ZZ**ABC\ first yields an
            ' empty field and then ABC.
            If EmptyString(sREF) Then
                sREF = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "\REF", CompareMethod.Text) + 5)
                If InStr(sREF, "\") > 0 Then
                    sREF = Left(sREF, InStr(sREF, "\") - 1)
                End If
                If InStr(sREF, "**") > 0 Then
                    sREF = Mid(sREF, InStr(sREF, "**") + 2)
                End If
            End If

        Else
            ' With no qualifier, sREF receives the qualifier text itself and no lookup is made.
            sREF = sTemp
        End If

        Exit Function

' Any runtime error, such as a failed file open, clears both outputs instead of propagating.
ACH_Interpret_REF_Error:

        sREF = ""
        sCode = ""

        Exit Function

    End Function

    ''' <summary>
    ''' Reads an NTE segment as a qualifier plus free text. It accepts three layouts: fields split
    ''' by '*', fields split by '[', or a three-character qualifier run straight into the text.
    ''' Unlike the REF and DTM readers, it sets sText before the map lookup.
    ''' </summary>
    Function ACH_Interpret_NTE(ByVal sImportLineBuffer As String, ByRef sCode As String, ByRef sText As String)

        Dim sTemp As String
        Dim sTemp2 As String
        Dim bx As Scripting.TextStream
        Dim FilNavn As String
        Dim FilSys As Scripting.FileSystemObject
        Dim sLine As String

        On Error GoTo ACH_Interpret_NTE_Error

        ' The +4 skips 'NTE*'. Example: NTE*ADD*Hello\ gives qualifier ADD and text Hello, with
        ' the text also cut at any further '*'.
        sTemp = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "NTE*", CompareMethod.Text) + 4)
        If InStr(sTemp, "*") > 0 Then
            sTemp = Left(sTemp, InStr(sTemp, "*") - 1)
            sTemp2 = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "NTE*", CompareMethod.Text) + 4)
            sText = Mid(sTemp2, InStr(sTemp2, "*") + 1)
            If InStr(sText, "\") > 0 Then
                sText = Left(sText, InStr(sText, "\") - 1)
            End If
            If InStr(sText, "*") > 0 Then
                sText = Left(sText, InStr(sText, "*") - 1)
            End If
        ElseIf InStr(sTemp, "[") > 0 Then
            sTemp = Left(sTemp, InStr(sTemp, "[") - 1)
            sTemp2 = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "NTE*", CompareMethod.Text) + 4)
            sText = Mid(sTemp2, InStr(sTemp2, "[") + 1)
            If InStr(sText, "\") > 0 Then
                sText = Left(sText, InStr(sText, "\") - 1)
            End If
            If InStr(sText, "[") > 0 Then
                sText = Left(sText, InStr(sText, "[") - 1)
            End If
        Else
            ' With no separator, the first three characters are the qualifier and the rest up to
            ' '\' is the text, so NTE*ADDHello\ gives ADD and Hello.
            sTemp = Left(sTemp, 3)
            sTemp2 = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "NTE*", CompareMethod.Text) + 4)
            sText = Mid(sTemp2, 4)
            If InStr(sText, "\") > 0 Then
                sText = Left(sText, InStr(sText, "\") - 1)
            End If
        End If

        If Not EmptyString(sTemp) Then
            FilSys = New Scripting.FileSystemObject
            ' Uses the same qualifier;code format as the REF map.
            FilNavn = My.Application.Info.DirectoryPath & "\ACH_Map_NTE.sdv"
            If FilSys.FileExists(FilNavn) Then
                bx = FilSys.OpenTextFile(FilNavn)

                Do While bx.AtEndOfStream = False
                    sLine = bx.ReadLine

                    If sTemp = xDelim(sLine, ";", 1, "", "", "") Then
                        sCode = xDelim(sLine, ";", 2, "", "", "")
                        Exit Do
                    End If

                Loop
                bx.Close()
            End If
            bx = Nothing
            FilSys = Nothing


        Else
            ' An empty qualifier replaces the text cut above with the qualifier string.
            sText = sTemp
        End If

        Exit Function

ACH_Interpret_NTE_Error:

        sCode = ""
        sText = ""

        Exit Function

    End Function

    ''' <summary>
    ''' Reads a DTM segment. The qualifier, stripped of leading zeros, is looked up in
    ''' ACH_Map_DTM.sdv and written to sCode with the prefix 'Date - '. The next field goes to
    ''' sText.
    ''' </summary>
    Function ACH_Interpret_DTM(ByVal sImportLineBuffer As String, ByRef sCode As String, ByRef sText As String)

        Dim sTemp As String
        Dim bx As Scripting.TextStream
        Dim FilNavn As String
        Dim FilSys As Scripting.FileSystemObject
        Dim sLine As String

        On Error GoTo ACH_Interpret_DTM_Error

        sTemp = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "DTM*", CompareMethod.Text) + 4)
        ' If no '*' follows the qualifier, Left gets length -1 and raises, so the handler blanks
        ' both outputs.
        sTemp = Left(sTemp, InStr(sTemp, "*") - 1)

        If Not EmptyString(sTemp) Then
            FilSys = New Scripting.FileSystemObject
            FilNavn = My.Application.Info.DirectoryPath & "\ACH_Map_DTM.sdv"
            If FilSys.FileExists(FilNavn) Then
                bx = FilSys.OpenTextFile(FilNavn)
                Do While bx.AtEndOfStream = False
                    sLine = bx.ReadLine
                    ' Leading zeros are removed so that a qualifier written 007 matches a map key
                    ' of 7. The loop runs again for each map line but changes nothing after the
                    ' first pass.
                    Do While True
                        If Left(sTemp, 1) = "0" Then
                            sTemp = Mid(sTemp, 2)
                        Else
                            Exit Do
                        End If
                    Loop

                    If sTemp = xDelim(sLine, ";", 1, "", "", "") Then
                        sCode = "Date - " & xDelim(sLine, ";", 2, "", "", "")
                        Exit Do
                    End If

                Loop
                bx.Close()
            End If
            bx = Nothing
            FilSys = Nothing

            ' sText is the field after the qualifier, ending at '\' or at the next '*'.
            sTemp = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "DTM*", CompareMethod.Text) + 4)
            sText = Mid(sTemp, InStr(sTemp, "*") + 1)
            If InStr(sText, "\") > 0 Then
                sText = Left(sText, InStr(sText, "\") - 1)
            End If
            If InStr(sText, "*") > 0 Then
                sText = Left(sText, InStr(sText, "*") - 1)
            End If
        Else
            sText = sTemp
        End If

        Exit Function

ACH_Interpret_DTM_Error:

        sText = ""
        sCode = ""

        Exit Function

    End Function

    ''' <summary>
    ''' Reads an ADX segment laid out as ADX*amount*reason*... The reason is mapped through
    ''' ACH_Map_ADX.sdv, the amount is returned as text, and a trailing free-text field is taken
    ''' when present. Amount and text are extracted even when the reason is empty.
    ''' </summary>
    Function ACH_Interpret_ADX(ByVal sImportLineBuffer As String, ByRef sCode As String, ByRef sAmount As String, ByRef sText As String)

        Dim sTemp As String
        Dim bx As Scripting.TextStream
        Dim FilNavn As String
        Dim FilSys As Scripting.FileSystemObject
        Dim sLine As String

        On Error GoTo ACH_Interpret_ADX_Error

        ' Skips 'ADX*' and the amount field, then cuts the reason at the next '*' or '\'.
        sTemp = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "ADX*", CompareMethod.Text) + 4)
        sTemp = Mid(sTemp, InStr(sTemp, "*") + 1)
        If InStr(sTemp, "*") > 0 Then
            sTemp = Left(sTemp, InStr(sTemp, "*") - 1)
        End If
        If InStr(sTemp, "\") <> 0 Then
            sTemp = Left(sTemp, InStr(sTemp, "\") - 1)
        End If
        ' Only one leading zero is removed, so reason 01 becomes 1 but 001 becomes 01.
        If Left(sTemp, 1) = "0" Then
            sTemp = Mid(sTemp, 2)
        End If

        If Not EmptyString(sTemp) Then
            FilSys = New Scripting.FileSystemObject
            FilNavn = My.Application.Info.DirectoryPath & "\ACH_Map_ADX.sdv"
            If FilSys.FileExists(FilNavn) Then
                bx = FilSys.OpenTextFile(FilNavn)

                Do While bx.AtEndOfStream = False
                    sLine = bx.ReadLine

                    If sTemp = xDelim(sLine, ";", 1, "", "", "") Then
                        sCode = xDelim(sLine, ";", 2, "", "", "")
                        Exit Do
                    End If

                Loop
                bx.Close()
            End If
            bx = Nothing
            FilSys = Nothing
        End If

        sTemp = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "ADX*", CompareMethod.Text) + 4)
        ' The amount is the first field after 'ADX*'. If no '*' follows it, Left gets length -1
        ' and the error handler runs.
        sAmount = Left(sTemp, InStr(sTemp, "*") - 1)


        'Find Text
        sTemp = Mid(sImportLineBuffer, InStr(sImportLineBuffer, "ADX*", CompareMethod.Text))
        If InStr(sTemp, "\") > 0 Then
            sTemp = Left(sTemp, InStr(sTemp, "\") - 1)
        End If
        ' The star count is the length lost by deleting every '*'. With four or more stars, the
        ' text after the last '*' is taken. Example: ADX*-50*01*ZZ*Note\ has four, giving sText
        ' Note, reason 1 and amount -50. With fewer stars, sText keeps the caller's value.
        If Len(sTemp) - Len(Replace(sTemp, "*", "", , , CompareMethod.Text)) >= 4 Then
            sText = Mid(sTemp, InStrRev(sTemp, "*", -1, CompareMethod.Text) + 1)
        End If

        Exit Function

' Errors set sAmount to 0 and clear sCode, while sText keeps whatever it held.
ACH_Interpret_ADX_Error:

        sAmount = 0
        sCode = ""

        Exit Function

    End Function

    ''' <summary>
    ''' Strips from the front every character that appears anywhere in sCharactersToRemove and stops
    ''' at the first one that does not. ('00120', '0') returns '120', and (' -5', ' -') returns '5'.
    ''' Under Option Compare Text the match ignores case. sString itself is not modified.
    ''' </summary>
    Function RemoveLeadingCharacters(ByRef sString As String, ByRef sCharactersToRemove As String) As String
        Dim i As Integer, j As Integer
        Dim sBuffer As String

        Dim bCharacterToRemoveFound As Boolean

        ' Remove eventual leading sCharactersToRemove
        ' -----------------------------------------------------
        sBuffer = sString
        ' At most Len(sString) characters can be removed, which bounds the outer loop.
        For i = 1 To Len(sString)
            bCharacterToRemoveFound = False
            For j = 1 To Len(sCharactersToRemove)
                If Left(sBuffer, 1) = Mid(sCharactersToRemove, j, 1) Then
                    bCharacterToRemoveFound = True
                    Exit For
                End If
            Next j
            If bCharacterToRemoveFound Then
                sBuffer = Mid(sBuffer, 2)
            Else
                Exit For
            End If
        Next i
        RemoveLeadingCharacters = sBuffer
    End Function
    ''' <summary>
    ''' Searches the payment for a number that passes CheckBirthnumber_NO, trying three description
    ''' patterns in turn: eleven '#', then six and five split by '-', then six and five split by a
    ''' space. Each pass sets MATCH_InvoiceDescription, extracts candidates with
    ''' MATCH_ExtractInvoiceNo and steps through them with MATCH_NextInvoice. The first valid
    ''' candidate is returned without its spaces or hyphen; if none is valid, the result is an empty
    ''' string.
    ''' </summary>
    Function ExtractBirthNumber(ByRef oPayment As Payment) As String
        Dim sBirthNumber As String
        Dim i As Short
        Dim bFound As Boolean

        sBirthNumber = ""

        oPayment.MATCH_InvoiceDescription = "###########"
        oPayment.MATCH_ExtractInvoiceNo("")
        ' The loop runs MATCH_PossibleNumberOfInvoices times and leaves at the first valid
        ' candidate. Later patterns are tried only while bFound is still False.
        For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices
            sBirthNumber = Replace(oPayment.MATCH_InvoiceNumber, " ", "")
            If CheckBirthnumber_NO(sBirthNumber) Then
                bFound = True
                Exit For
            End If
            oPayment.MATCH_NextInvoice()
        Next i
        ' MATCH_Reset runs after every pass, whether or not a candidate was found.
        oPayment.MATCH_Reset()

        ' XNET 27.06.2011
        ' ---------------
        If Not bFound Then
            oPayment.MATCH_InvoiceDescription = "######-#####"
            oPayment.MATCH_ExtractInvoiceNo("")
            For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                sBirthNumber = Replace(Replace(oPayment.MATCH_InvoiceNumber, "-", ""), " ", "")
                If CheckBirthnumber_NO(sBirthNumber) Then
                    bFound = True
                    Exit For
                End If
                oPayment.MATCH_NextInvoice()
            Next i
            oPayment.MATCH_Reset()
        End If

        ' XNET 27.06.2011
        ' ---------------
        If Not bFound Then
            oPayment.MATCH_InvoiceDescription = "###### #####"
            oPayment.MATCH_ExtractInvoiceNo("")
            For i = 1 To oPayment.MATCH_PossibleNumberOfInvoices
                sBirthNumber = Replace(oPayment.MATCH_InvoiceNumber, " ", "")
                If CheckBirthnumber_NO(sBirthNumber) Then
                    bFound = True
                    Exit For
                End If
                oPayment.MATCH_NextInvoice()
            Next i
            oPayment.MATCH_Reset()
        End If

        ' When nothing passed, sBirthNumber still holds the last candidate tested, so the flag
        ' decides the result.
        If bFound Then
            Return sBirthNumber
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Returns False if the first two characters read as a number above 31, characters three and
    ''' four read as a number above 12, or the modulus test fails. All three tests always run. Val
    ''' reads only leading digits, so '3A' counts as 3.
    ''' </summary>
    Public Function CheckBirthnumber_NO(ByRef sNo As String) As Boolean
        Dim bCheckBirthnumber_NO As Boolean

        ' Sjekker at datodelen er i orden.
        bCheckBirthnumber_NO = True
        If Val(Left(sNo, 2)) > 31 Then
            bCheckBirthnumber_NO = False
        End If
        If Val(Mid(sNo, 3, 2)) > 12 Then
            bCheckBirthnumber_NO = False
        End If

        'Sjekker at ID er korrekt (modulus 11)
        If Not IsModulusBirthnumberNO(sNo) Then
            bCheckBirthnumber_NO = False
        End If
        Return bCheckBirthnumber_NO
    End Function
    ''' <summary>
    ''' Converts pixels to twips using the screen's horizontal resolution. At 96 DPI one pixel is 15
    ''' twips, so 10 gives 150. The result is converted to Integer on return.
    ''' </summary>
    Function WidthFromSpreadToGrid(ByVal iIn As Integer) As Integer
        ' Width between right border of one cell in Spread, to A col to the point in next cell
        ' where text will start/stop. Given in twips. In Grid, the pixels of the right border
        ' of a cell will be used.
        WidthFromSpreadToGrid = Microsoft.VisualBasic.Compatibility.VB6.Support.PixelsToTwipsX(iIn)
    End Function
    ''' <summary>
    ''' Removes digits, whitespace, hyphens and the backspace character, because \b means backspace
    ''' inside a character class. Example: 'AB-12 c' gives 'ABc'.
    ''' </summary>
    Function CleanInputAlphabet(ByVal str As String) As String
        Dim Result As String
        Result = System.Text.RegularExpressions.Regex.Replace(str, "[0-9\b\s-]", "")
        Return Result
    End Function

    ''' <summary>
    ''' Removes ASCII letters, whitespace, backspace, hyphens and periods, so '12.50 kr' becomes
    ''' '1250' and '-7' becomes '7'. Letters outside A to Z, such as Æ, are kept.
    ''' </summary>
    Function CleanInputNumber(ByVal str As String) As String
        Dim Result As String
        Result = System.Text.RegularExpressions.Regex.Replace(str, "[a-zA-Z\b\s-.]", "")
        Return Result
    End Function

    ''' <summary>
    ''' Checks that general-ledger postings on a payment can be tied to an invoice number. Only
    ''' invoices that are both MATCH_Final and MATCH_Matched count. With no GL rows the result is
    ''' True at once; otherwise the outcome depends on how many invoice-matched rows exist.
    ''' sErrorText is set only on the two failure paths, and a runtime error returns False without
    ''' touching it.
    ''' </summary>
    Function TreatVelvirelGLPostings(ByVal oPayment As Payment, ByVal bCalledFromManualmatching As Boolean, ByRef sErrorText As String) As Boolean
        Dim oInvoice As Invoice
        Dim iNumberOfGLPostings As Integer
        Dim iNumberOfInvPostings As Integer
        Dim bReturnValue As Boolean
        Dim sInvNumber As String

        On Error GoTo ERR_TreatVelvirelGLPostings

        bReturnValue = False

        ' Check number of GL rows
        iNumberOfGLPostings = 0
        For Each oInvoice In oPayment.Invoices
            If oInvoice.MATCH_Final Then
                If oInvoice.MATCH_Matched Then
                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                        iNumberOfGLPostings = iNumberOfGLPostings + 1
                    End If
                End If
            End If
        Next oInvoice

        ' Check number of true postings in IB (not GL)
        If iNumberOfGLPostings > 0 Then
            ' First set ExtraD1 to GL (will be writte to GL file later
            oPayment.ExtraD1 = "GL"
            'Find number of real postings for this payment.
            ' A payment can have only one true from IB.
            iNumberOfInvPostings = 0
            For Each oInvoice In oPayment.Invoices
                If oInvoice.MATCH_Final Then
                    If oInvoice.MATCH_Matched Then
                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                            ' sInvNumber ends as the InvoiceNo of the last invoice-matched row. It
                            ' is used only when there is exactly one such row.
                            sInvNumber = oInvoice.InvoiceNo
                            iNumberOfInvPostings = iNumberOfInvPostings + 1
                        End If
                    End If
                End If
            Next oInvoice

            ' With zero invoice rows the GL rows have nothing to attach to, so the check fails,
            ' although ExtraD1 has already been set to GL.
            If iNumberOfInvPostings = 0 Then
                sErrorText = "Det er ført minst en hovedbokspost, men det er ingen fakturaer å koble den mot."
                bReturnValue = False
            ElseIf iNumberOfInvPostings = 1 Then
                ' Example: two GL rows plus invoice 123 leave all three rows carrying 123.
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                ' If only one invoice, all GL postings have the same invoiceno.
                                oInvoice.InvoiceNo = sInvNumber
                            End If
                        End If
                    End If
                Next oInvoice
                bReturnValue = True
            Else
                ' Mange fakturaer der det er kommet tilbake ett eller flere GL-postringer i tillegg.
                bReturnValue = True
                ' With several invoice rows the code cannot choose one, so each GL row must
                ' already carry an InvoiceNo. The first empty one fails the check.
                For Each oInvoice In oPayment.Invoices
                    If oInvoice.MATCH_Final Then
                        If oInvoice.MATCH_Matched Then
                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                If EmptyString(oInvoice.InvoiceNo) Then
                                    bReturnValue = False
                                    sErrorText = "Det er ført minst en hovedbokspost og flere fakturaer." & vbCrLf & "Du må angi hvilken faktura den skal krysses mot."
                                    Exit For
                                End If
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

ERR_TreatVelvirelGLPostings:

        TreatVelvirelGLPostings = False

    End Function

    ''' <summary>
    ''' Pairs the payment's final GL postings with its final invoice postings in collection order,
    ''' so that each GL amount is covered by one or more invoices. It can also record the pairing in
    ''' Invoice.Extra1. It returns False if any GL amount is left uncovered or an error occurs.
    ''' </summary>
    Function TreatGardavexGLPostings(ByVal oPayment As Payment, ByVal bAddExtraInformation As Boolean) As Boolean
        Dim oInvoice As Invoice
        Dim bHaveGLPosting As Boolean
        Dim bReturnValue As Boolean
        ' Each column is one GL posting. Row 0 holds the invoice Index, row 1 the amount, row 2
        ' the MATCH_ID and amount of the paired invoice, and row 3 the amount still to be covered.
        ' ReDim Preserve can only grow the last dimension, which is why each posting is a column.
        Dim sArr(,) As String
        Dim lNoOfInvoiceRows As Long
        Dim lCounter As Long
        Dim iArrCounter As Long

        On Error GoTo ERR_TreatGardavexGLPostings

        bReturnValue = True
        bHaveGLPosting = False

        For Each oInvoice In oPayment.Invoices
            If oInvoice.MATCH_Final Then
                ' Unlike TreatVelvirelGLPostings, this does not check MATCH_Matched: MATCH_Final
                ' and the GL match type are enough.
                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                    If bHaveGLPosting Then
                        iArrCounter = UBound(sArr, 2) + 1
                        ReDim Preserve sArr(3, iArrCounter)
                    Else
                        iArrCounter = 0
                        ReDim Preserve sArr(3, 0)
                        bHaveGLPosting = True
                    End If
                    ' sArr will have:
                    ' Index = 0 -> contain oInvoice.Index
                    ' Value = 1 -> contain oInvoice.MON_InvoiceAmount
                    sArr(0, iArrCounter) = Trim(Str(oInvoice.Index))
                    sArr(1, iArrCounter) = Trim(Str(oInvoice.MON_InvoiceAmount))
                    sArr(3, iArrCounter) = sArr(1, iArrCounter)
                End If
            End If
        Next oInvoice

        ' Add invoiceinformation on GL-postings
        If bHaveGLPosting Then
            lNoOfInvoiceRows = 0
            ' lNoOfInvoiceRows is the current GL column, not an invoice count. It advances only
            ' when a column is settled.
            For Each oInvoice In oPayment.Invoices
                If oInvoice.MATCH_Final Then
                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                        ' An invoice settles the column when it is at least the negated remainder,
                        ' or when the remainder is not negative: the column drops to 0 and the
                        ' next GL posting starts. Otherwise the invoice is added to the remainder
                        ' on the same column. Example: for GL -300 and invoices 100 and 250, the
                        ' remainder goes to -200 and is then settled. The first invoice's Extra1
                        ' gets the GL index with -100, the second's the index with -200.
                        If (CDbl(Val(sArr(3, lNoOfInvoiceRows))) * -1 <= oInvoice.MON_InvoiceAmount Or CDbl(Val(sArr(3, lNoOfInvoiceRows))) > -0.000001) Then
                            If bAddExtraInformation Then
                                oInvoice.Extra1 = oInvoice.Extra1 & sArr(0, lNoOfInvoiceRows) & "&" & sArr(3, lNoOfInvoiceRows)
                            End If
                            sArr(2, lNoOfInvoiceRows) = oInvoice.MATCH_ID & "&" & sArr(3, lNoOfInvoiceRows)
                            sArr(3, lNoOfInvoiceRows) = "0"
                            lNoOfInvoiceRows = lNoOfInvoiceRows + 1
                        Else
                            If bAddExtraInformation Then
                                oInvoice.Extra1 = oInvoice.Extra1 & sArr(0, lNoOfInvoiceRows) & "&" & Trim(Str(oInvoice.MON_InvoiceAmount * -1)) & "&"
                            End If
                            sArr(2, lNoOfInvoiceRows) = oInvoice.MATCH_ID & "&" & Trim(Str(oInvoice.MON_InvoiceAmount)) & "&"
                            ' Str writes '.' as the decimal separator and Val reads it, so the
                            ' running remainder survives the trip through text regardless of
                            ' locale.
                            sArr(3, lNoOfInvoiceRows) = Trim(Str(Val(sArr(3, lNoOfInvoiceRows)) + oInvoice.MON_InvoiceAmount))

                        End If
                        ' Stops once every GL column is settled, leaving the remaining invoice
                        ' rows untouched.
                        If lNoOfInvoiceRows > UBound(sArr, 2) Then
                            Exit For
                        End If
                    End If
                End If
            Next oInvoice

            ' A column whose remainder is not zero means the invoices could not cover that GL
            ' amount. Err.Raise jumps to this function's own handler, so the caller receives False
            ' rather than the message.
            For lCounter = 0 To UBound(sArr, 2)
                If Not IsEqualAmount(0, Val(sArr(3, lCounter))) Then
                    bReturnValue = False
                    Err.Raise(25312, "TreatGardavexGLPostings", "Ugyldig postering" & vbCrLf & "Det totalt postert hovedboksbeløpet er høyere en posterte fakturabeløp." & vbCrLf & "Betalers navn: " & oPayment.E_Name _
                        & vbCrLf & "Beløp: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",") & vbCrLf & "Referanse: " & oPayment.REF_Bank1)
                End If
            Next lCounter
        End If

        Return bReturnValue

ERR_TreatGardavexGLPostings:

        TreatGardavexGLPostings = False

    End Function

End Module
