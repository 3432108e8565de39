' Parses one invoice at a time, either from a database reader row or from a bank-specific import
' line, into the Invoice fields for amount, references, state bank code and text, and Freetext
' lines. The file readers share state across calls: each one parses the current line in
' sImportLineBuffer, reads the next line from oFile or oXLWSheet into that buffer, and returns it,
' so the caller can tell from the result where the next invoice starts. An empty return marks the
' end of input. Several readers drain oFile before returning it. oCargo.Bank and oCargo.Special
' choose the format and its variants.
Option Compare Text
Option Strict Off
Option Explicit On


Imports Microsoft.Office.Interop
Imports valdeNia.BabelFiles
Imports vb = Microsoft.VisualBasic
Imports Compatibility = Microsoft.VisualBasic.Compatibility
Partial Public Class Invoice

    ' Used for temporary storage of one payment import line
    ' which consists of several lines

    '-------------------------------------------------------
    ' All Read functions for Invoices are included in one file
    '  Invoice_Read.cls
    '-------------------------------------------------------
    Friend Function ReadDatabase(ByRef oMyDal As DAL, ByRef sMySQL As String) As Boolean
        Dim bContinue As Boolean
        Dim oFreetext As Freetext
        Dim sTmp As String

        bContinue = True

        If InStr(1, sMySQL, "BBRET_Amount", CompareMethod.Text) > 0 Then
            ' For the two revision variants, the decimal part is cut off rather than rounded. For
            ' example, "123,45" becomes "123.45", the period is found at position 4, Substring(0,
            ' 3) gives "123", and the amount becomes 123.
            If oCargo.Special = "SG_REVISJON_SALDO" Or oCargo.Special = "SG_REVISJON_OPENITEMS" Then
                sTmp = oMyDal.Reader_GetString("BBRET_Amount", True)
                ' clean up a bit
                sTmp = Trim$(Replace(oMyDal.Reader_GetString("BBRET_Amount", True), ",", ".", 1, -1, CompareMethod.Text))
                If Not EmptyString(sTmp) Then
                    If sTmp.Contains(".") Then
                        Dim nComma As Integer
                        nComma = InStr(sTmp, ".", CompareMethod.Text)
                        sTmp = sTmp.Substring(0, nComma - 1)
                    End If
                    nMON_InvoiceAmount = CDbl(sTmp)
                End If
            Else
                ' Option Strict Off lets the trimmed string be assigned directly to the numeric
                ' amount, with commas first replaced by periods.
                nMON_InvoiceAmount = Trim$(Replace(oMyDal.Reader_GetString("BBRET_Amount", True), ",", ".", 1, -1, CompareMethod.Text))
            End If
            bAmountSetInvoice = True
        End If

        If InStr(1, sMySQL, "BBRET_UniqueID", CompareMethod.Text) > 0 Then
            sUnique_Id = oMyDal.Reader_GetString("BBRET_UniqueID", True)
        End If
        If InStr(1, sMySQL, "BBRET_InvoiceNo", CompareMethod.Text) > 0 Then
            sInvoiceNo = oMyDal.Reader_GetString("BBRET_InvoiceNo", True)
        End If
        If InStr(1, sMySQL, "BBRET_CustomerNo", CompareMethod.Text) > 0 Then
            sCustomerNo = oMyDal.Reader_GetString("BBRET_CustomerNo", True)
        End If
        If InStr(1, sMySQL, "BBRET_REFOwn", CompareMethod.Text) > 0 Then
            sREF_Own = oMyDal.Reader_GetString("BBRET_REFOwn", True)
        End If
        ' Freetext is read only for rows without a unique id, or when Special starts with "MIDEREL
        ' LIV HENTDATA".
        If EmptyString(sUnique_Id) Or Left(UCase(oCargo.Special), 19) = "SYBEVEL HENTDATA" Then 'For SybeVel
            'NEW 28.08.2014 - Changed freetext field to NVarChar(MAX), because of problems with old short Freetext field.
            If InStr(1, sMySQL, "BBRET_Freetext", CompareMethod.Text) > 0 Then
                ' Long text is split into Freetext entries of 40 characters each. A 95-character
                ' text gives three entries of 40, 40 and 15 characters, and an empty text gives
                ' none.
                sTmp = RTrim(oMyDal.Reader_GetString("BBRET_Freetext", True))
                Do While Len(sTmp) > 0
                    If Len(sTmp) > 0 Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Left(sTmp, 40)
                    End If
                    sTmp = Mid(sTmp, 41)
                Loop
            End If
        End If
        sSTATEBANK_Code = oMyDal.Reader_GetString("BBRET_StateBankCode", True)
        sSTATEBANK_Text = oMyDal.Reader_GetString("BBRET_StateBankText", True)
        ' Only for this Special value, an empty state bank code is filled with a fixed code and
        ' text.
        If oCargo.Special.ToUpper = "ELRORIA" Then
            If sSTATEBANK_Code = "" Then
                sSTATEBANK_Code = "14"
                sSTATEBANK_Text = "Kjøp og salg av varer"
            End If
        End If

        ReadDatabase = True

    End Function
    ''' <summary>
    ''' Reads one payment line from a delimited Excel export. The delimiter is detected afresh from
    ''' each line held in the buffer.
    ''' </summary>
    Private Function ReadExcelInnbetalingFile() As String
        Dim sTmp As String
        Dim nPosComma As Double
        Dim bx As Boolean
        Dim iCounter As Integer
        Dim nPosSemicolon As Double
        Dim sDelim As String
        Dim sTextDelim As String
        Dim sReadLine As String
        Dim oFreetext As Freetext
        Dim dDate As Date
        Dim sREF As String
        Dim nError As Double
        Dim nCounter As Double
        Dim lReturn As Long
        Dim sFromAccount As String
        Dim sDummy As String

        sDummy = sDummy

        sDelim = ";"
        sTextDelim = """"

        'Determine delimiter
        nPosSemicolon = Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, sDelim, "", 1, -1, CompareMethod.Text))

        If nPosSemicolon < 10 Then
            ' tab separated !
            sDelim = vbTab
        End If

        ' The same counting applies to double quotes: fewer than 10 means fields are not quoted,
        ' and the text delimiter becomes empty.
        nPosComma = Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, sTextDelim, "", 1, -1, CompareMethod.Text))
        If nPosComma < 10 Then
            sTextDelim = ""
        End If

        'Remove all "=" before Delimiters
        sImportLineBuffer = Replace(sImportLineBuffer, "=" & sTextDelim, sTextDelim, 1, -1, CompareMethod.Text)

        ' Only ZenmeTro is parsed; for other banks no fields are set, but the next line is still read.
        Select Case oCargo.Bank

            Case BabelFiles.Bank.ZenmeTro

                ' The amount is in field 17, and the transferred amount is set equal to it. The
                ' free text comes from field 31.
                nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, sDelim, 17, sTextDelim, "", ""), ".", ",", True, False))
                nMON_TransferredAmount = nMON_InvoiceAmount

                sTmp = xDelim(sImportLineBuffer, sDelim, 31, sTextDelim, "", "")

                'NEW 28.08.2014 - Changed freetext field to NVarChar(MAX), because of problems with old short Freetext field.
                Do While Len(sTmp) > 0
                    If Len(sTmp) > 0 Then
                        oFreetext = oFreetexts.Add("")
                        oFreetext.Text = Left(sTmp, 40)
                    End If
                    sTmp = Mid(sTmp, 41)
                Loop
        End Select

        ' The next record is read for every bank, even when no fields were set, so the caller
        ' always moves forward one line.
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        ReadExcelInnbetalingFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Only the DNBNOR_NIBS variant sets fields here. For any other Special value the row argument
    ''' stays 0.
    ''' </summary>
    Private Function ReadExcelXLS() As String
        Dim oFreetext As Freetext
        Dim sTmp As String
        Dim nReadFromRow As Integer
        Dim sCargo As String
        Dim sREF_Own As String
        Dim sOversikt As String
        Dim sDato As String
        Dim newVal As Decimal
        Dim newVal_Text As String


        'New code 12.09.2014
        sCargo = UCase(oCargo.Special)
        'Which row to read from
        'DnBNOR_NIBS
        If sCargo = "DNBNOR_NIBS" Then
            nReadFromRow = 34
            ' Field 13 is multiplied by 100, so a value of 12 gives an amount of 1200.
            nMON_InvoiceAmount = CDbl(Trim(xDelim(sImportLineBuffer, ";", 13, "", "", ""))) * 100
            bAmountSetInvoice = True

            'NEW 28.08.2014 - Changed freetext field to NVarChar(MAX), because of problems with old short Freetext field.
            oFreetext = oFreetexts.Add("")
            oFreetext.Text = Trim(xDelim(sImportLineBuffer, ";", 5, "", "", ""))
            sSTATEBANK_Code = Trim(xDelim(sImportLineBuffer, ";", 30, "", "", ""))
            sSTATEBANK_Text = Trim(xDelim(sImportLineBuffer, ";", 31, "", "", ""))
        End If

        ' The next line is read from the worksheet rather than from oFile. The start row and the
        ' large upper bound are passed unchanged.
        sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, nReadFromRow, 99999999)
        ReadExcelXLS = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Field 1 holds the record type. Because of Option Compare Text, "T" and "D" also match lower
    ''' case. A detail line can be followed by continuation lines, which this function consumes.
    ''' </summary>
    Private Function ReadCyraTorExcelFile() As String
        Dim sTmp As String
        Dim oFreetext As Freetext
        Dim sINIFilename As String
        Dim sMessage As String
        Dim sKID As String
        Dim nAmount As Decimal
        Dim sAmount As String

        ' For a total line, the amount comes from field 24 and the reference from field 12, and
        ' the next line is read only if the stream has not ended.
        If xDelim(sImportLineBuffer, ";", 1, "", "", "") = "T" Then
            ' Total
            nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ";", 22, "", "", ""), "", ".,", True, False))
            bAmountSetInvoice = True
            sREF_Own = "Ref: " & Trim$(xDelim(sImportLineBuffer, ";", 12, "", "", ""))

            If Not oFile.AtEndOfStream Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
        ElseIf xDelim(sImportLineBuffer, ";", 1, "", "", "") = "D" Then
            ' Empty line
            If Not oFile.AtEndOfStream Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
        Else
            ' For a detail line, field 24 gives the amount and field 4 the reference. The three
            ' Freetext lines below are each padded to 40 characters.
            nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ";", 24, "", "", ""), "", ".,", True, False))
            bAmountSetInvoice = True
            sREF_Own = "Ref: " & Trim$(xDelim(sImportLineBuffer, ";", 4, "", "", ""))

            sTmp = "Dato : " & xDelim(sImportLineBuffer, ";", 5, "", "", "")
            sTmp = sTmp & " Ref.: " & xDelim(sImportLineBuffer, ";", 4, "", "", "")
            sTmp = sTmp & " Avd: " & xDelim(sImportLineBuffer, ";", 3, "", "", "")
            'NEW 28.08.2014 - Changed freetext field to NVarChar(MAX), because of problems with old short Freetext field.
            oFreetext = oFreetexts.Add("")
            oFreetext.Text = PadRight(sTmp, 40, " ")

            sTmp = "Mynt : "
            sAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 20, "", "", ""), "", ".,", True, False)
            ' Each sub-amount is treated as hundredths. If ConvertToAmount yields "12345", this
            ' gives 123.45, which is formatted as "123.45" and left-padded to 12 characters.
            nAmount = CDec(Val(sAmount) / 100)
            sAmount = CStr(Compatibility.VB6.Format(nAmount, "##,##0.00"))
            sTmp = sTmp & PadLeft(sAmount, 12, " ")
            sTmp = sTmp & " Sedler: "
            sAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 21, "", "", ""), "", ".,", True, False)
            nAmount = CDec(Val(sAmount) / 100)
            sAmount = CStr(Compatibility.VB6.Format(nAmount, "##,##0.00"))
            sTmp = sTmp & PadLeft(sAmount, 12, " ")
            'NEW 28.08.2014 - Changed freetext field to NVarChar(MAX), because of problems with old short Freetext field.
            oFreetext = oFreetexts.Add("")
            oFreetext.Text = PadRight(sTmp, 40, " ")

            sTmp = "Avvik: "
            sAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 23, "", "", ""), "", ".,", True, False)
            nAmount = CDec(Val(sAmount) / 100)
            sAmount = CStr(Compatibility.VB6.Format(nAmount, "##,##0.00"))
            sTmp = sTmp & PadLeft(sAmount, 12, " ")
            sTmp = sTmp & " Total : "
            sAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 24, "", "", ""), "", ".,", True, False)
            nAmount = CDec(Val(sAmount) / 100)
            sAmount = CStr(Compatibility.VB6.Format(nAmount, "##,##0.00"))
            sTmp = sTmp & PadLeft(sAmount, 12, " ")

            'NEW 28.08.2014 - Changed freetext field to NVarChar(MAX), because of problems with old short Freetext field.
            oFreetext = oFreetexts.Add("")
            oFreetext.Text = PadRight(sTmp, 40, " ")

            ' Lines that follow and have no positive amount in field 24 belong to the current
            ' payment and are skipped. The loop stops at the first positive amount, which is left
            ' in the buffer for the next call, or at the control line.
            Do While Not oFile.AtEndOfStream
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                sAmount = ConvertToAmount(xDelim(sImportLineBuffer, ";", 24, "", "", ""), "", ".,", True, False)
                nAmount = CDec(Val(sAmount) / 100)
                If nAmount > 0 Then
                    'We have reached the next payment
                    Exit Do
                End If
                If Left(sImportLineBuffer, 14) = "Kontroll;;;;;;" Then
                    Exit Do
                End If
            Loop
            ' The control line marks the end of the data, so the rest of the file is skipped and
            ' "" is returned to end the import.
            If Left(sImportLineBuffer, 14) = "Kontroll;;;;;;" Then
                Do While Not oFile.AtEndOfStream
                    oFile.SkipLine()
                Loop
                sImportLineBuffer = ""
            End If
        End If
        ReadCyraTorExcelFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Each line is one invoice: field 8 gives the amount and field 11 a single Freetext line.
    ''' </summary>
    Private Function ReadZenmeTroStockholmExcelFile() As String
        Dim oFreetext As Freetext

        nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ";", 8, "", "", ""), "", ".,", True, False))
        bAmountSetInvoice = True
        'NEW 28.08.2014 - Changed freetext field to NVarChar(MAX), because of problems with old short Freetext field.
        oFreetext = oFreetexts.Add("")
        oFreetext.Text = xDelim(sImportLineBuffer, ";", 11, "", "", "")
        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        ' A line that starts with 12 semicolons, or is blank, ends the data. The rest of the file
        ' is drained so the caller sees no further lines.
        If Left(sImportLineBuffer, 12) = ";;;;;;;;;;;;" Or Len(Trim(sImportLineBuffer)) = 0 Then
            ' return "", which will cause return of nothing from ReadAndCreate
            Do While Not oFile.AtEndOfStream
                oFile.SkipLine()
            Loop
            sImportLineBuffer = ""
        End If
        ReadZenmeTroStockholmExcelFile = sImportLineBuffer

    End Function

    Private Function ReadLansaliaSingapore() As String

        ' Any runtime error is raised again with this function named as its source. The original
        ' number and description are kept.
        On Error GoTo errReadLansaliaSingapore

        Dim sTmp As String
        Dim oFreetext As Freetext
        Dim iCounter As Integer
        Dim sDelim As String

        nMON_InvoiceAmount = CDbl(ConvertToAmount(xDelim(sImportLineBuffer, ";", 3, Chr(34)), vbNullString, ".,", True))
        bAmountSetInvoice = True
        ' Whether field 13 is filled decides the layout. When it is empty, the free text and own
        ' reference are in fields 10 and 11. Otherwise they are shifted one field to the right, to
        ' 11 and 12.
        sTmp = xDelim(sImportLineBuffer, ";", 13)
        If EmptyString(sTmp) Then
            'NEW 28.08.2014 - Changed freetext field to NVarChar(MAX), because of problems with old short Freetext field.
            oFreetext = oFreetexts.Add()
            oFreetext.Text = xDelim(sImportLineBuffer, ";", 10, Chr(34))
            sREF_Own = xDelim(sImportLineBuffer, ";", 11, Chr(34))
        Else
            'NEW 28.08.2014 - Changed freetext field to NVarChar(MAX), because of problems with old short Freetext field.
            oFreetext = oFreetexts.Add()
            oFreetext.Text = xDelim(sImportLineBuffer, ";", 11, Chr(34))
            sREF_Own = xDelim(sImportLineBuffer, ";", 12, Chr(34))
        End If
        ' An empty free text is replaced by "." so that the invoice always has a non-empty
        ' Freetext line.
        If EmptyString(oFreetext.Text) Then
            oFreetext.Text = "."
        End If


        ' The TAB_SEPARATED variant reads from the text file and turns tabs into semicolons. Every
        ' other variant reads the next worksheet row instead.
        If oCargo.Special = "TAB_SEPARATED" Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            ' replace tabs with semicolon
            sImportLineBuffer = Replace(sImportLineBuffer, vbTab, ";", 1, -1, CompareMethod.Text)
        Else
            sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 13)

            If Not EmptyString(sImportLineBuffer) Then

                ' Trailing semicolons from empty cells are removed one at a time from the right.
                ' For example, "a;b;;;" becomes "a;b".
                For iCounter = Len(sImportLineBuffer) To 1 Step -1
                    If Mid(sImportLineBuffer, iCounter, 1) = ";" Then
                        sImportLineBuffer = Left(sImportLineBuffer, iCounter - 1)
                    Else
                        Exit For
                    End If
                Next iCounter

                ' The delimiter is the first of semicolon, comma or space that occurs more than 10
                ' times in the line. The check is made in that order.
                If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "", 1, -1, CompareMethod.Text)) > 10 Then
                    sDelim = ";"
                ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", "", 1, -1, CompareMethod.Text)) > 10 Then
                    sDelim = ","
                ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, " ", "", 1, -1, CompareMethod.Text)) > 10 Then
                    sDelim = " "
                End If


                ' a mess to re-construct the file as a semicolon separated file
                ' Note! Returning a line with many semicolons
                ' semicolons ? To avoid many comma problems !!!
                sImportLineBuffer = xDelim(sImportLineBuffer, sDelim, 1, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 2, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 3, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 4, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 5, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 6, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 7, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 8, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 9, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 10, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 11, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 12, Chr(34)) & ";" & _
                                    xDelim(sImportLineBuffer, sDelim, 13, Chr(34))
            End If

        End If
        ReadLansaliaSingapore = sImportLineBuffer

        On Error GoTo 0
        Exit Function

errReadLansaliaSingapore:

        Err.Raise(Err.Number, "ReadLansaliaSingapore - Invoice", Err.Description)

    End Function


End Class
