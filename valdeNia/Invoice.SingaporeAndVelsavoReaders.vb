' Format-specific readers for the partial Invoice class, each turning the current import line in
' sImportLineBuffer into one invoice. Each reader sets nMON_InvoiceAmount and bAmountSetInvoice
' and usually adds a freetext line and an own reference, picking fields by position with xDelim.
' All readers except ReadNCLFile then load the next record from oFile or a worksheet into
' sImportLineBuffer and return it, so the caller feeds it back on the next call. Option Compare
' Text makes string tests such as the InStr marker checks and the oCargo.Special comparison
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class Invoice

    ''' <summary>
    ''' Takes the amount from field 3, the freetext from field 11 and, through the second
    ''' assignment, the own reference from field 10. Any error is re-raised with this function named
    ''' as its source.
    ''' </summary>
    Private Function ReadLansaliaSingapore_G3() As String
        Dim i As Integer
        Dim oFreetext As Freetext
        Dim sTmp As String
        On Error GoTo ERR_Renamed
        sREF_Own = Trim(xDelim(sImportLineBuffer, ";", 3))

        nMON_InvoiceAmount = ConvertToAmount(Trim(xDelim(sImportLineBuffer, _
            ";", 3)), , ".,", True)
        bAmountSetInvoice = True

        oFreetext = oFreetexts.Add()
        oFreetext.Text = Trim(xDelim(sImportLineBuffer, ";", 11))

        sREF_Own = Trim(xDelim(sImportLineBuffer, ";", 10))

        ' An empty text field is replaced by "." so the invoice never carries a blank freetext
        ' line.
        If EmptyString(oFreetext.Text) Then
            oFreetext.Text = "."
        End If

        ' The next record comes either from a tab-separated file, with tabs turned into
        ' semicolons, or from the worksheet. In both cases the fields keep the positions this
        ' function reads on the next call.
        If oCargo.Special = "TAB_SEPARATED" Then
            sImportLineBuffer = ReadGenericRecord(oFile)
            sImportLineBuffer = Replace(sImportLineBuffer, vbTab, ";")
        Else

            ' Last update 14.11.2008
            sImportLineBuffer = ReadLineFromLansalia(oXLWSheet, 14, 99999999)
            'Trim ";" from the end of the string
            If Not EmptyString(sImportLineBuffer) Then
                ' Strips every trailing semicolon, for example "a;b;;;" becomes "a;b" and the loop
                ' stops at "b", so empty trailing cells do not count toward separator detection.
                For i = Len(sImportLineBuffer) To 1 Step -1
                    If Mid$(sImportLineBuffer, i, 1) = ";" Then
                        sImportLineBuffer = Left$(sImportLineBuffer, i - 1)
                    Else
                        Exit For
                    End If
                Next i
                'Autodetection of separator
                If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) > 10 Then
                    sTmp = ";"
                ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", "")) > 10 Then
                    sTmp = ","
                ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, " ", "")) > 10 Then
                    sTmp = " "
                ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, vbTab, "")) > 10 Then
                    sTmp = vbTab
                End If

                ' The separator is the first of semicolon, comma, space or tab that occurs more
                ' than 10 times. A line with 12 commas and 3 semicolons therefore splits on
                ' commas. Its first 13 fields are rejoined with semicolons so the positional reads
                ' above work whatever the worksheet line used.
                sImportLineBuffer = xDelim(sImportLineBuffer, sTmp, 1) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 2) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 3) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 4) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 5) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 6) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 7) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 8) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 9) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 10) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 11) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 12) & ";" & _
                                        xDelim(sImportLineBuffer, sTmp, 13)

            End If

        End If

        ReadLansaliaSingapore_G3 = sImportLineBuffer
        Exit Function

ERR_Renamed:

        Err.Raise(Err.Number, "ReadLansaliaSingapore_G3 - Invoice", Err.Description)

    End Function

    ''' <summary>
    ''' Tab-separated layout with two column arrangements, chosen by whether field 19 is filled.
    ''' When it is empty, text, reference and sMyField sit one column further right, and the state
    ''' bank code 14 "Purchase of goods" is set.
    ''' </summary>
    Private Function ReadRECSingapore() As String
        Dim sAmount As String
        Dim oFreetext As Freetext

        sAmount = xDelim(sImportLineBuffer, vbTab, 3)
        nMON_InvoiceAmount = ConvertToAmount(sAmount, , ".,", True)
        bAmountSetInvoice = True

        If Not EmptyString(xDelim(sImportLineBuffer, vbTab, 19)) Then
            oFreetext = oFreetexts.Add() 'Add new freetext
            oFreetext.Text = xDelim(sImportLineBuffer, vbTab, 10)
            sREF_Own = xDelim(sImportLineBuffer, vbTab, 11)
        Else
            oFreetext = oFreetexts.Add() 'Add new freetext
            oFreetext.Text = xDelim(sImportLineBuffer, vbTab, 11)
            sMyField = xDelim(sImportLineBuffer, vbTab, 13)

            sREF_Own = xDelim(sImportLineBuffer, vbTab, 12)
            sSTATEBANK_Code = "14" 'Purchase of goods
            sSTATEBANK_Text = "Purchase of goods"

        End If

        If EmptyString(oFreetext.Text) Then
            oFreetext.Text = "-"
        End If

        ' A trimmed next record shorter than 20 characters, such as a short trailer line, is
        ' returned as "", which ends the reading.
        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))
        If Len(sImportLineBuffer) < 20 Then sImportLineBuffer = "" 'Possibly the last line

        ReadRECSingapore = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Comma-separated. An empty field 13 means a layout one column narrower, so text and reference
    ''' come from fields 10 and 11 instead of 11 and 12.
    ''' </summary>
    Private Function ReadDorrorelSingapore() As String
        Dim sAmount As String
        Dim oFreetext As Freetext

        sAmount = xDelim(sImportLineBuffer, ",", 3)
        nMON_InvoiceAmount = ConvertToAmount(sAmount, , ".,")
        bAmountSetInvoice = True
        If EmptyString(xDelim(sImportLineBuffer, ",", 13)) Then
            oFreetext = oFreetexts.Add()
            oFreetext.Text = xDelim(sImportLineBuffer, ",", 10)
            sREF_Own = xDelim(sImportLineBuffer, ",", 11)
        Else
            oFreetext = oFreetexts.Add()
            oFreetext.Text = xDelim(sImportLineBuffer, ",", 11)
            sREF_Own = xDelim(sImportLineBuffer, ",", 12)
        End If

        If EmptyString(oFreetext.Text) Then
            oFreetext.Text = "-"
        End If

        sImportLineBuffer = ReadGenericRecord(oFile)

        ReadDorrorelSingapore = sImportLineBuffer

    End Function

    Private Function ReadVelsavo() As String
        Dim sAmount As String
        Dim oFreetext As Freetext

        ' Fields are read with the double quote passed to xDelim, and "$" is removed from field 4
        ' before conversion. Every invoice gets the fixed text "Salary".
        sAmount = Replace(xDelim(sImportLineBuffer, ",", 4, Chr(34)), "$", "")
        nMON_InvoiceAmount = ConvertToAmount(sAmount, ",", ".")
        bAmountSetInvoice = True

        oFreetext = oFreetexts.Add()
        oFreetext.Text = "Salary"
        sREF_Own = xDelim(sImportLineBuffer, ",", 3, Chr(34))


        ' The next invoice is built by joining several physical lines. When a "Home Allotment
        ' Listing For" header shows up, the lines in between are overwritten rather than kept.
        ' Only the last two header-block reads plus the four appended after it reach the next
        ' call.
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile)
            sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)

            If InStr(sImportLineBuffer, "Home Allotment Listing For") > 0 Then
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                sImportLineBuffer = ReadGenericRecord(oFile)
                sImportLineBuffer = ReadGenericRecord(oFile)
                sImportLineBuffer = ReadGenericRecord(oFile)
                sImportLineBuffer = ReadGenericRecord(oFile)
                sImportLineBuffer = ReadGenericRecord(oFile)
                sImportLineBuffer = ReadGenericRecord(oFile)
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                'A lot to skip here

            End If
            sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
            sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
            sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
            sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)

            ' A total or end-of-report marker in the joined text means no more invoices. The rest
            ' of the file is skipped and "" is returned.
            If InStr(sImportLineBuffer, "Vessel Total Amount") > 0 Or InStr(sImportLineBuffer, "--- End of Report ---") > 0 Then
                sImportLineBuffer = ""
                Do Until oFile.AtEndOfStream
                    oFile.SkipLine()
                Loop
                sImportLineBuffer = ""
            End If

        Else
            sImportLineBuffer = ""
        End If
        ReadVelsavo = sImportLineBuffer

    End Function

    Private Function ReadQuatetro_Norge() As String
        Dim sTmp As String
        Dim oFreetext As Freetext

        ' The text of field 11 is assigned directly, relying on the implicit conversion allowed by
        ' Option Strict Off rather than ConvertToAmount. A filled field 9 is stored as the unique
        ' id, and then no freetext is added.
        nMON_InvoiceAmount = xDelim(sImportLineBuffer, ";", 11)
        bAmountSetInvoice = True
        If EmptyString(xDelim(sImportLineBuffer, ";", 9)) Then

            oFreetext = oFreetexts.Add()
            oFreetext.Text = xDelim(sImportLineBuffer, ";", 8)
        Else
            sUnique_Id = xDelim(sImportLineBuffer, ";", 9)
        End If
        sREF_Own = xDelim(sImportLineBuffer, ";", 10)

        sImportLineBuffer = ReadGenericRecord(oFile)

        ReadQuatetro_Norge = sImportLineBuffer

    End Function

    Private Function ReadIxvaLioFile() As String
        Dim sAmountString As String
        Dim oFreetext As Freetext

        ' Amount comes from field 16 and freetext from field 18. No own reference is set.
        sAmountString = xDelim(sImportLineBuffer, ";", 16)
        nMON_InvoiceAmount = ConvertToAmount(sAmountString, , ",")
        bAmountSetInvoice = True
        oFreetext = oFreetexts.Add()
        oFreetext.Text = xDelim(sImportLineBuffer, ";", 18)

        sImportLineBuffer = ReadGenericRecord(oFile)

        ReadIxvaLioFile = sImportLineBuffer

    End Function

    Private Function ReadNCLFile() As String

        ' Fixed-width line: the amount is everything from column 50 on, and the invoice number is
        ' columns 5 through 27. This reader does not fetch the next record, so it returns the same
        ' line it received.
        nMON_InvoiceAmount = ConvertToAmount(Trim(Mid$(sImportLineBuffer, 50)), ".", ",", True)
        bAmountSetInvoice = True
        sInvoiceNo = Trim(Mid$(sImportLineBuffer, 5, 23))

        ReadNCLFile = sImportLineBuffer

    End Function
    Private Function ReadISS_SDVFile() As String
        Dim sAmount As String
        Dim oFreetext As Freetext

        ' The comma is turned into a dot before Val, and the result is scaled by 100. For example
        ' "12,50" becomes 12.5 and then 1250.
        nMON_InvoiceAmount = Val(Replace(Trim$(xDelim(sImportLineBuffer, ";", 7, Chr(34))), ",", ".")) * 100
        bAmountSetInvoice = True
        sAmount = xDelim(sImportLineBuffer, ";", 10, Chr(34))

        oFreetext = oFreetexts.Add()
        ' Field 10 (held in sAmount) becomes the freetext, padded and then cut to exactly 40
        ' characters.
        oFreetext.Text = PadRight(sAmount, 40, " ")
        oFreetext.Text = Left$(oFreetext.Text, 40)

        ' The next record comes from ReadExcelRecord rather than ReadGenericRecord, converted to a
        ' string for the caller.
        sImportLineBuffer = CStr(ReadExcelRecord(oFile))

        ReadISS_SDVFile = sImportLineBuffer

    End Function

End Class
