' Parses the RMR remittance segment of an ACH import line and returns everything through ByRef
' arguments: an invoice reference, up to four amounts and two text labels. The segment runs from
' "\RMR" up to the next backslash, and it is cut from the buffer three separate times. The first
' pass looks up the qualifier in a map file and reads the reference. The second finds the first
' amount and the payment type code. The third reads positional fields. Option Compare Text makes
' the = comparisons and the default InStr searches case-insensitive, so "*pp*" matches like
' "*PP*".
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports valdeNia.BabelFiles
Imports System.Net.Http
Imports MsalB2C

Partial Module vb_Utils

    ''' <summary>
    ''' No return value is ever assigned, so callers use only the ByRef outputs. An amount left at
    ''' -1 means its field was not found, while 0 means the field was present but not numeric.
    ''' </summary>
    Function ACH_Interpret_RMR(ByVal sImportLineBuffer As String, ByRef sInvoiceNo As String, ByRef nAmount As Double, ByRef nAmount2 As Double, ByRef nAmount3 As Double, ByRef nAmount4 As Double, ByRef sText As String, ByRef sText2 As String)
        ' Tolkning av feltene i RMR-segmentet:
        ' Remittance Information (*RMR*) 
        ' Dette segmentet innholder: 
        ' Referanse til de enklelte posteringene.
        ' Beløp til betaling for de enkelte posteringene.
        ' Eventuelle trekk som er gjort.
        ' Eventuelle justeringer av faktura-beløpet som er gjort.

        Dim sTemp As String
        ' The FileSystemObject and TextStream objects come from the COM Scripting library and are
        ' only used for reading the qualifier map file.
        Dim objFSO As Scripting.FileSystemObject
        Dim sMapFile As String
        Dim oFs As Scripting.TextStream
        Dim sLine As String
        Dim sName As String
        ' Any runtime error in the parsing jumps to the handler at the end, which clears every
        ' output.
        On Error GoTo ACH_Interpret_RMR_Error

        ' These -1 sentinels are set before any parsing, so the caller can tell a field that was
        ' never found from a parsed zero.
        nAmount = -1
        nAmount2 = -1
        nAmount3 = -1
        nAmount4 = -1

        ' If "\RMR" is absent, InStr gives 0 and the text from the fourth character onward is used
        ' instead.
        sTemp = Mid$(sImportLineBuffer, InStr(sImportLineBuffer, "\RMR") + 4)
        If InStr(sTemp, "\") > 0 Then
            ' This keeps only this segment, so "\RMR*IV*12345*PP*100.00\TRN" becomes
            ' "*IV*12345*PP*100.00".
            sTemp = Left$(sTemp, InStr(sTemp, "\") - 1)
        End If

        ' The qualifier lookup and the invoice extraction run only when the segment starts with a
        ' two-character qualifier between stars, as in "*IV*". Otherwise sInvoiceNo and sText2
        ' keep whatever the caller passed in.
        If Left$(sTemp, 1) = "*" And Mid$(sTemp, 4, 1) = "*" Then
            ' The 2 first chars indicate the type of payment:
            objFSO = New Scripting.FileSystemObject
            ' The map file sits beside the executable and holds one "qualifier;description" pair
            ' per line.
            sMapFile = My.Application.Info.DirectoryPath & "\" & "ACH_Map_REF.sdv"

            If objFSO.FileExists(sMapFile) Then
                ' Mode 1 opens the file for reading, and False means a missing file is not
                ' created.
                oFs = objFSO.OpenTextFile(sMapFile, 1, False)

                Do While Not oFs.AtEndOfStream
                    sLine = oFs.ReadLine

                    ' The first matching line wins, and sText2 receives its description. If no
                    ' line matches, sText2 keeps the caller's value.
                    If Mid$(sTemp, 2, 2) = xDelim(sLine, ";", 1) Then
                        sText2 = xDelim(sLine, ";", 2)
                        Exit Do
                    End If
                Loop

            End If
            ' oFs is Nothing when the map file does not exist, so this check is needed before
            ' closing.
            If Not oFs Is Nothing Then oFs.Close()
            oFs = Nothing
            objFSO = Nothing

            ' This drops the "*xx*" qualifier, leaving "12345*PP*100.00" in the example.
            sTemp = Mid$(sTemp, 5)

            ' A star in position 1 means the reference field is empty, so the reference is treated
            ' as free format with no invoice number.
            If InStr(sTemp, "*") < 2 And InStr(sTemp, "*") > 0 Then
                ' Free format:
                sInvoiceNo = ""
            Else
                ' Structured format:
                If InStr(sTemp, "*") > 1 Then
                    ' Up to the first "*": "12345*PP*100.00" gives "12345".
                    sInvoiceNo = Trim$(Left$(sTemp, InStr(sTemp, "*") - 1))
                Else
                    ' When there is no further star, the whole trimmed remainder is the reference.
                    sInvoiceNo = Trim$(sTemp)
                End If
            End If

        End If

        ' The segment is cut again from the buffer so that the invoice number can be removed next.
        ' For "*IV*12345*PP*100.00" with invoice "12345", InStr gives 5, so Mid starts at 10 and
        ' leaves "*PP*100.00". An empty invoice number makes InStr return 1 and adds length 0, so
        ' nothing is removed.
        sTemp = Mid$(sImportLineBuffer, InStr(sImportLineBuffer, "\RMR") + 4)
        If InStr(sTemp, "\") > 0 Then
            sTemp = Left$(sTemp, InStr(sTemp, "\") - 1)
        End If

        ' Remove invoicenr from sTemp:
        sTemp = Mid$(sTemp, InStr(sTemp, sInvoiceNo) + Len(sInvoiceNo))

        ' The amount must be stripped:
        ' Possible formats:
        ' **Amount**Type*Name*Name*Name*Name*(Amount settled )*(Amount deducted)*(Amount adjusted)*
        ' ****mm*dd*yyyy*

        ' Amount 1:
        If Left(sTemp, 2) = "**" Then
            ' A leading "**" means the type field is empty and the amount follows directly. In
            ' that case sText is blank, and after this block sTemp has no star left, so none of
            ' the type checks below can match.
            sText = ""
            ' Here "**" is at position 1, so this simply removes the first two characters.
            sTemp = Mid$(sTemp, InStr(sTemp, "**") + 2)
            If InStr(sTemp, "*") > 0 Then
                ' The amount ends at the next star, so "250.00*X" gives "250.00".
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    ' A non-numeric amount field yields 0, not the -1 sentinel.
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If

        ' Types:
        If InStr(sTemp, "*AJ*") > 0 Then
            ' Adjustment
            sText = "Adjustment"
            ' Each type block narrows sTemp to the text before the next star, so sTemp holds no
            ' star afterwards. This means at most one type block ever runs, and the order of these
            ' checks decides which code wins when several appear.
            sTemp = Mid$(sTemp, InStr(sTemp, "*AJ*") + 4)
            If InStr(sTemp, "*") > 0 Then
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If
        ' This check is only reached with a star-bearing sTemp if the Adjustment code was absent.
        If InStr(sTemp, "*ER*") > 0 Then
            ' Evaluated Receipts Settlement
            sText = "Evaluated Receipts Settlement"
            sTemp = Mid$(sTemp, InStr(sTemp, "*ER*") + 4)
            If InStr(sTemp, "*") > 0 Then
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If
        ' This and the following blocks follow the same pattern, each with its own label for
        ' sText.
        If InStr(sTemp, "*FL*") > 0 Then
            ' Final
            sText = "Final"
            sTemp = Mid$(sTemp, InStr(sTemp, "*FL*") + 4)
            If InStr(sTemp, "*") > 0 Then
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If
        If InStr(sTemp, "*NS*") > 0 Then
            ' Not Specified (Unknown as to Type of Payment)
            sText = "Not Specified (Unknown as to Type of Payment)"
            sTemp = Mid$(sTemp, InStr(sTemp, "*NS*") + 4)
            If InStr(sTemp, "*") > 0 Then
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If
        If InStr(sTemp, "*PA*") > 0 Then
            ' Payment in Advance
            sText = "Payment in Advance"
            sTemp = Mid$(sTemp, InStr(sTemp, "*PA*") + 4)
            If InStr(sTemp, "*") > 0 Then
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If
        If InStr(sTemp, "*PI*") > 0 Then
            ' Pay Item
            sText = "Pay Item"
            sTemp = Mid$(sTemp, InStr(sTemp, "*PI*") + 4)
            If InStr(sTemp, "*") > 0 Then
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If
        If InStr(sTemp, "*PO*") > 0 Then
            ' Payment On Account
            sText = "Payment On Account"
            sTemp = Mid$(sTemp, InStr(sTemp, "*PO*") + 4)
            If InStr(sTemp, "*") > 0 Then
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If
        If InStr(sTemp, "*PP*") > 0 Then
            ' Partial Payment
            sText = "Partial Payment"
            ' For "*PP*100.00", skipping four characters leaves "100.00", which has no further
            ' star, so the else branch converts it directly.
            sTemp = Mid$(sTemp, InStr(sTemp, "*PP*") + 4)
            If InStr(sTemp, "*") > 0 Then
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If
        If InStr(sTemp, "*PR*") > 0 Then
            ' Progress Payment
            sText = "Progress Payment"
            sTemp = Mid$(sTemp, InStr(sTemp, "*PR*") + 4)
            If InStr(sTemp, "*") > 0 Then
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If
        If InStr(sTemp, "*AI*") > 0 Then
            ' Adjusted Invoice
            sText = "AI"
            sTemp = Mid$(sTemp, InStr(sTemp, "*AI*") + 4)
            If InStr(sTemp, "*") > 0 Then
                sTemp = Left$(sTemp, InStr(sTemp, "*") - 1)
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            Else
                If vbIsNumeric(sTemp) Then
                    nAmount = ConvertToAmount(sTemp, , ".,")
                Else
                    nAmount = 0
                End If
            End If
        End If

        ' Names:

        sTemp = Mid$(sImportLineBuffer, InStr(sImportLineBuffer, "\RMR") + 4)
        ' The third cut of the segment works on the full segment, so the positional fields below
        ' do not depend on what the type parsing did to sTemp.
        If InStr(sTemp, "\") > 0 Then
            sTemp = Left$(sTemp, InStr(sTemp, "\") - 1)
        End If

        ' Amount settled
        sName = xDelim(sTemp, "*", 6)
        ' nAmount2 is changed only when the sixth star-delimited field is reported as non-empty;
        ' otherwise it stays at -1.
        If Not EmptyString(sName) Then
            If vbIsNumeric(xDelim(sTemp, "*", 6)) Then
                nAmount2 = ConvertToAmount(xDelim(sTemp, "*", 6), , ".,")
            Else
                nAmount2 = 0
            End If
        End If
        ' Amount deducted
        sName = xDelim(sTemp, "*", 7)
        ' The deducted amount is read from the seventh field under the same rules.
        If Not EmptyString(sName) Then
            If vbIsNumeric(xDelim(sTemp, "*", 7)) Then
                nAmount3 = ConvertToAmount(xDelim(sTemp, "*", 7), , ".,")
            Else
                nAmount3 = 0
            End If
        End If
        ' Amount adjusted
        sName = xDelim(sTemp, "*", 8)
        ' The adjusted amount is read from the eighth field, again keeping -1 when that field is
        ' empty.
        If Not EmptyString(sName) Then
            If vbIsNumeric(xDelim(sTemp, "*", 8)) Then
                nAmount4 = ConvertToAmount(xDelim(sTemp, "*", 8), , ".,")
            Else
                nAmount4 = 0
            End If
        End If

        ' Without this exit, a successful parse would fall into the handler and lose all its
        ' results.
        Exit Function

' On any error, such as a failed file read or conversion, every output is cleared to "" or 0. The
' -1 sentinels are replaced too, so the caller cannot tell which field failed.
ACH_Interpret_RMR_Error:
        ' Might be other errors due to missing info
        sInvoiceNo = ""
        nAmount = 0
        nAmount2 = 0
        nAmount3 = 0
        nAmount4 = 0
        sText = ""
        sText2 = ""
        Exit Function

    End Function

End Module
