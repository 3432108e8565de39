' Parses the RMR remittance segment of an ACH import line, using "\" between segments and "*"
' between elements. It returns the invoice number, amounts and descriptive texts through ByRef
' parameters. First the reference qualifier is looked up in a semicolon-separated map file next to
' the executable, and the invoice number is cut out. Then the segment is read again to find the
' net amount after the invoice number, labelled by a payment action code. Finally three more
' amount fields are read by position. Each pass starts again from the raw buffer, and only
' sInvoiceNo carries from the first pass to the second.
Option Strict Off
Option Explicit On

Imports System.IO.Compression
Imports System.Linq
Imports System.Reflection
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Security

Partial Module vb_Utils

    ''' <summary>
    ''' Results come only through the ByRef arguments, since the function itself is never assigned a
    ''' value. An amount left at -1 means the element was absent, and 0 means it was present but not
    ''' numeric. If the segment does not start with a two-character qualifier, sInvoiceNo is not set
    ''' here, and the value passed in by the caller is used to find where the amounts start.
    ''' </summary>
    Public Function ACH_Interpret_RMR(ByVal sImportLineBuffer As String, ByRef sInvoiceNo As String, ByRef nAmount As Double, ByRef nAmount2 As Double, ByRef nAmount3 As Double, ByRef nAmount4 As Double, ByRef sText As String, ByRef sText2 As String)
        Dim sLine As String
        Dim sMapLine As String
        Dim sValue As String
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sFilename As String

        On Error GoTo ERR_ACH_Interpret_RMR

        ' -1 marks "not found", so the caller can tell a missing element from a real zero.
        nAmount = -1
        nAmount2 = -1
        nAmount3 = -1
        nAmount4 = -1

        ' Takes the text after the first "\RMR" up to the next "\" segment separator. If "\RMR" is
        ' absent, InStr returns 0, so the slice starts at character 4 of the buffer.
        sLine = Mid$(sImportLineBuffer, InStr(sImportLineBuffer, "\RMR") + 4)
        If InStr(sLine, "\") > 0 Then
            sLine = Left$(sLine, InStr(sLine, "\") - 1)
        End If
        ' can not handle DTM and ISS-codes on the first RMR
        If Left$(sLine, 1) = "*" And Mid$(sLine, 4, 1) = "*" Then
            ' A "*" in positions 1 and 4 marks a two-character qualifier; for example,
            ' "*IV*12345*PP*100.00" gives "IV". The first map line whose first ";" field equals it
            ' supplies sText2. sText2 is left untouched when the file or a match is missing.
            oFs = New Scripting.FileSystemObject
            sFilename = My.Application.Info.DirectoryPath & "\ACH_Map_REF.sdv"
            If oFs.FileExists(sFilename) Then
                oFile = oFs.OpenTextFile(sFilename, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
                Do While Not oFile.AtEndOfStream
                    sMapLine = oFile.ReadLine
                    If Mid$(sLine, 2, 2) = xDelim(sMapLine, ";", 1, "", "", "") Then
                        sText2 = xDelim(sMapLine, ";", 2, "", "", "")
                        Exit Do
                    End If
                Loop
            End If
            ' oFile is only assigned when the map file exists, so the Nothing check keeps Close
            ' from running on an unopened file.
            If Not oFile Is Nothing Then oFile.Close()
            oFile = Nothing
            oFs = Nothing

            ' Drops the "*XX*" qualifier prefix, so the example becomes "12345*PP*100.00".
            sLine = Mid$(sLine, 5)
            ' Fetch InvoiceNo
            If InStr(sLine, "*") < 2 And InStr(sLine, "*") > 0 Then
                sInvoiceNo = ""
            Else
                If InStr(sLine, "*") > 1 Then
                    sInvoiceNo = Trim$(Left$(sLine, InStr(sLine, "*") - 1))
                Else
                    sInvoiceNo = Trim$(sLine)
                End If
            End If
        End If

        ' Re-reads the segment from the raw buffer, because sLine was shortened by the qualifier
        ' step.
        sLine = Mid$(sImportLineBuffer, InStr(sImportLineBuffer, "\RMR") + 4)
        If InStr(sLine, "\") > 0 Then
            sLine = Left$(sLine, InStr(sLine, "\") - 1)
        End If
        ' remove invoiceno from rest of line
        sLine = Mid$(sLine, InStr(sLine, sInvoiceNo) + Len(sInvoiceNo))
        ' ** 06000000 ** or
        ' ** 1251,00 *this is short payment informatiom from ZENMETRO?
        If Left$(sLine, 2) = "**" Then
            sText = ""
            sLine = Mid$(sLine, InStr(sLine, "**") + 2)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                ' Only the text up to the next "*" is treated as the amount, and non-numeric text
                ' gives 0 rather than -1.
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If

        ' Each action-code block replaces sLine with just the amount text, which holds no "*". So
        ' once this block, or the "**" block above, has matched, no later code can match, and
        ' nAmount is set at most once. Codes are searched anywhere in the remaining text, not only
        ' directly after the invoice number. With "*PP*100.00", only the Partial Payment block
        ' fires, and "100.00" is converted.
        If InStr(sLine, "*AJ*") > 0 Then
            sText = "Adjustment"
            sLine = Mid$(sLine, InStr(sLine, "*AJ*") + 4)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If
        ' *ER* Evaluated Receipts Settlement
        If InStr(sLine, "*ER*") > 0 Then
            sText = "Evaluated Receipts Settlement"
            sLine = Mid$(sLine, InStr(sLine, "*ER*") + 4)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If
        ' *FL** Final
        If InStr(sLine, "*FL*") > 0 Then
            sText = "Final"
            sLine = Mid$(sLine, InStr(sLine, "*FL*") + 4)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If

        If InStr(sLine, "*NS*") > 0 Then
            sText = "Not Specified (Unknown as to Type of Payment)"
            sLine = Mid$(sLine, InStr(sLine, "*NS*") + 4)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If

        If InStr(sLine, "*PA*") > 0 Then
            sText = "Payment in Advance"
            sLine = Mid$(sLine, InStr(sLine, "*PA*") + 4)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If

        If InStr(sLine, "*PI*") > 0 Then
            sText = "Pay Item"
            sLine = Mid$(sLine, InStr(sLine, "*PI*") + 4)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If

        If InStr(sLine, "*PO*") > 0 Then
            sText = "Payment On Account"
            sLine = Mid$(sLine, InStr(sLine, "*PO*") + 4)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If

        If InStr(sLine, "*PP*") > 0 Then
            sText = "Partial Payment"
            sLine = Mid$(sLine, InStr(sLine, "*PP*") + 4)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If

        If InStr(sLine, "*PR*") > 0 Then
            sText = "Progress Payment"
            sLine = Mid$(sLine, InStr(sLine, "*PR*") + 4)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If

        ' Unlike the other codes, "AI" is reported as the bare code rather than a description.
        If InStr(sLine, "*AI*") > 0 Then
            sText = "AI"
            sLine = Mid$(sLine, InStr(sLine, "*AI*") + 4)
            If InStr(sLine, "*") > 0 Then
                sLine = Left$(sLine, InStr(sLine, "*") - 1)
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            Else
                If vbIsNumeric(sLine, "") Then nAmount = ConvertToAmount(sLine, Nothing, ".,", True, False) Else nAmount = 0
            End If
        End If

        'Possible: 0.00*1901.07*.0000**1665.01**1901.07
        '9.00*2150.00*.0000**2141.00**2150.00

        sLine = Mid$(sImportLineBuffer, InStr(sImportLineBuffer, "\RMR") + 4)
        ' The positional fields are read from the full segment again, because sLine now holds only
        ' the net amount text.
        If InStr(sLine, "\") > 0 Then
            sLine = Left$(sLine, InStr(sLine, "\") - 1)
        End If
        ' first is Gross Invoice Amount, which may exists on statement,for this particular partial payment
        sValue = xDelim(sLine, "*", 6, "", "", "") ' 0.00
        ' calc to ConvertToAmount
        If Not EmptyString(sValue) Then
            ' Each of the three positional fields stays -1 when empty, becomes 0 when not numeric,
            ' and otherwise is converted the same way as the net amount.
            If vbIsNumeric(xDelim(sLine, "*", 6, "", "", ""), "") Then
                nAmount2 = ConvertToAmount(xDelim(sLine, "*", 6, "", "", ""), Nothing, ".,", True, False)
            Else
                nAmount2 = 0
            End If
        End If
        ' Second is Discount or Rebate
        sValue = xDelim(sLine, "*", 7, "", "", "") ' 0.00
        ' Same rule for the discount field: empty leaves -1, non-numeric gives 0.
        If Not EmptyString(sValue) Then
            If vbIsNumeric(xDelim(sLine, "*", 7, "", "", ""), "") Then
                nAmount3 = ConvertToAmount(xDelim(sLine, "*", 7, "", "", ""), Nothing, ".,", True, False)
            Else
                nAmount3 = 0
            End If
        End If

        ' Thirs is adjustment or tax
        sValue = xDelim(sLine, "*", 8, "", "", "") ' 0.00
        ' calc to ConvertToAmount
        If Not EmptyString(sValue) Then
            ' Same rule for the adjustment field, which is the last value taken from the segment.
            If vbIsNumeric(xDelim(sLine, "*", 8, "", "", ""), "") Then
                nAmount4 = ConvertToAmount(xDelim(sLine, "*", 8, "", "", ""), Nothing, ".,", True, False)
            Else
                nAmount4 = 0
            End If
        End If

        'Next is Net Payable, which will be found as nAmount

        Exit Function

' Any runtime error lands here, including one from reading the map file or from a conversion. All
' outputs are reset to blank or 0, not -1, so values computed before the error are discarded, and
' the caller cannot tell these zeros from non-numeric input.
ERR_ACH_Interpret_RMR:
        sInvoiceNo = ""
        nAmount = 0
        nAmount2 = 0
        nAmount3 = 0
        nAmount4 = 0
        sText = ""
        sText2 = ""
    End Function
End Module
