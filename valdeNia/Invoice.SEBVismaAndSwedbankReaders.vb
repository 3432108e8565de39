' Option Compare Text makes every string comparison in these readers case-insensitive, which
' matters for the subcode, "KID", "NO" and "F400" tests. Each reader fills the current invoice
' from the import line held in sImportLineBuffer, or from the current DAL row in the Visma reader.
' It sets amounts, KID or invoice number and a list of freetexts. The file readers then usually
' advance oFile and return the new buffer so the caller can decide what the next line starts. The
' SEB reader also uses oCargo.Temp, which carries unconsumed references between calls on the same
' line.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text

Partial Public Class Invoice
	  
	''' <summary>
	''' A SEB line whose structured field holds several references yields one invoice per call. Each
	''' call takes the first four-part entry from oCargo.Temp, and the file advances only when Temp
	''' is empty. Until then the same line is returned, so the caller calls again for the next
	''' entry. The variable s records the current stage for the error message.
	''' </summary>
	Private Function ReadSEB_CI_Incoming() As String
		
		Dim oFreeText As Freetext
		Dim sTmp As String
        Dim sDelimeter As String
        Dim sQuoteChar As String
        Dim sSubCode As String
        Dim bStructuredInfo As Boolean
        Dim s As String

        Try
            s = "MON_InvoiceAmount"
            sDelimeter = ";"
            sQuoteChar = Chr(34)

            ' Spaces are removed so a grouped amount such as "1 250,50" becomes "1250,50" before
            ' it is parsed with a comma as the decimal separator.
            sTmp = Replace(xDelim(sImportLineBuffer, sDelimeter, 5, sQuoteChar), " ", "")
            nMON_InvoiceAmount = ConvertToAmount(sTmp, ",", ".", True)
            ' The transferred amount starts equal to the line amount. A structured entry below
            ' replaces both with its own amount.
            nMON_TransferredAmount = nMON_InvoiceAmount

            'Get the subcode - Use this to see if structured info should be used
            sSubCode = xDelim(sImportLineBuffer, sDelimeter, 13, sQuoteChar)

            ' Only these three subcodes read field 8 as structured references. Any other subcode
            ' takes the unstructured path, even when field 8 is filled.
            If sSubCode = "230" Or sSubCode = "240" Or sSubCode = "YT7" Then
                bStructuredInfo = True
            Else
                bStructuredInfo = False
            End If

            sTmp = xDelim(sImportLineBuffer, sDelimeter, 8, sQuoteChar)

            If Not EmptyString(sTmp) And bStructuredInfo Then
                s = "Structured"
                ' Temp is loaded only when empty. On later calls for the same line, the leftover
                ' entries are used instead of reading field 8 again.
                If EmptyString(oCargo.Temp) Then
                    oCargo.Temp = xDelim(sImportLineBuffer, sDelimeter, 8, sQuoteChar) 'Put in OCR, KID, InvoiceNo, - temporary
                End If
                ' Three or more semicolons means at least one entry of four parts: type, reference,
                ' a third part left unused, and amount. The first entry is handled now and the rest
                ' stays in Temp. Fewer goes to the Else branch, which writes the whole of Temp as
                ' one freetext and clears it.
                If Len(oCargo.Temp) - Len(Replace(oCargo.Temp, ";", "")) >= 3 Then
                    'Type of statement
                    Select Case xDelim(oCargo.Temp, ";", 1)
                        Case "KID", "KID Credit Note"
                            sUnique_Id = xDelim(oCargo.Temp, ";", 2)
                        Case "Invoice", "Credit Note"
                            sInvoiceNo = xDelim(oCargo.Temp, ";", 2)
                    End Select
                    ' The entry's amount is its fourth part. For example, "KID;12345;x;100,50"
                    ' gives 100.50, which replaces the line amount read from field 5.
                    sTmp = xDelim(oCargo.Temp, ";", 4)
                    nMON_InvoiceAmount = ConvertToAmount(sTmp, ",", ".", True)

                    nMON_TransferredAmount = nMON_InvoiceAmount
                    ' The first entry is rebuilt from its four parts and replaced with nothing.
                    ' For example, "KID;123;x;10,00;Invoice;55;y;5,00" becomes
                    ' ";Invoice;55;y;5,00", and the leading semicolon is then stripped below.
                    oCargo.Temp = Replace(oCargo.Temp, xDelim(oCargo.Temp, ";", 1) & ";" & xDelim(oCargo.Temp, ";", 2) & ";" & xDelim(oCargo.Temp, ";", 3) & ";" & xDelim(oCargo.Temp, ";", 4), "")
                    'Remove first delimeter
                    If Left(oCargo.Temp, 1) = ";" Then
                        oCargo.Temp = Mid(oCargo.Temp, 2)
                    End If

                    ' When both a KID and an invoice number are present, two freetexts are written
                    ' and the invoice type is kept because it is assigned last.
                    If Not EmptyString(sUnique_Id) Then
                        eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeKID
                        oFreeText = oFreetexts.Add
                        oFreeText.Text = "KID: " & sUnique_Id
                    End If

                    If Not EmptyString(sInvoiceNo) Then
                        eTypeOfStructuredInfo = BabelFiles.TypeOfStructuredInfo.StructureTypeInvoice
                        oFreeText = oFreetexts.Add
                        oFreeText.Text = "FakturaNr.: " & sInvoiceNo
                    End If
                    oFreeText = oFreetexts.Add
                    ' Str always uses a period as the decimal mark and puts a leading space before
                    ' non-negative values.
                    oFreeText.Text = LRS(60060) & ":  " & Str(nMON_InvoiceAmount) & " / "
                Else
                    oFreeText = oFreetexts.Add
                    oFreeText.Text = oCargo.Temp
                    oCargo.Temp = ""
                End If
            Else
                s = "Unstructured"
                'Some banks uses an unstructured info field
                'Used to get the text from Remittance instead of OCR - 23.12.2011
                sTmp = xDelim(sImportLineBuffer, sDelimeter, 9, sQuoteChar)
                If EmptyString(sTmp) = True Then
                    sTmp = xDelim(sImportLineBuffer, sDelimeter, 6, sQuoteChar)
                End If

                While Len(sTmp) > 0
                    If Len(sTmp) > 0 Then
                        oFreeText = oFreetexts.Add
                        oFreeText.Text = Left(sTmp, 40)
                    End If
                    sTmp = Mid(sTmp, 41)
                End While
            End If
            If EmptyString(oCargo.Temp) Then
                s = "EmptyString(oCargo.Temp)"
                ' When the bank BIC has country "NO", field 13 is empty, field 10 is not all zeros
                ' and field 11 is filled, nothing is read. The same line is returned to the
                ' caller.
                If Mid(oCargo.BANK_I_SWIFTCode, 5, 2) = "NO" And
                   xDelim(sImportLineBuffer, sDelimeter, 13, sQuoteChar) = "" And
                   Not (xDelim(sImportLineBuffer, sDelimeter, 10, sQuoteChar) = "00000000000" Or
                       xDelim(sImportLineBuffer, sDelimeter, 10, sQuoteChar) = "0") And
                   xDelim(sImportLineBuffer, sDelimeter, 11, sQuoteChar) <> "" Then
                Else
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False) '23.12.2011
                End If
                ' If the newly read line has fields 3, 4 and 5 all empty, one more line is read.
                ' Only a single such line is skipped.
                If EmptyString(xDelim(sImportLineBuffer, sDelimeter, 3, sQuoteChar)) = True And EmptyString(xDelim(sImportLineBuffer, sDelimeter, 4, sQuoteChar)) = True And EmptyString(xDelim(sImportLineBuffer, sDelimeter, 5, sQuoteChar)) = True Then
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False) '02.01.2013
                End If
            End If

            ' While Temp still holds entries, this is the unchanged current line.
            Return sImportLineBuffer

        Catch ex As Exception
            Throw New Exception("(BB) Source: oInvoice.ReadSEB_CI_Incoming" & vbCrLf & "ErrorNo: " & Err.Number & vbCrLf & "ErrorInfo: " & s & vbCrLf & "ErrorMsgEx: " & ex.Message & vbCrLf & "Callstack:" & Environment.StackTrace)
        End Try

	End Function
    ''' <summary>
    ''' The current reader row is mapped onto invoice fields, and the same DAL is handed back to the
    ''' caller. sErrorString is set before each column is read, so the raised error names the column
    ''' that failed.
    ''' </summary>
    Friend Function ReadVisma_Database(ByVal oMyExternalDal As DAL, ByVal sMySQL As String) As DAL
        On Error GoTo ERR_ReadVisma_Database

        Dim oFreeText As Freetext
        Dim sTmp As String
        Dim sErrorString As String

        sErrorString = "AmountCurrency"
        sTmp = oMyExternalDal.Reader_GetString(System.Convert.ToString("AmountCurrency"))
        If Not EmptyString(sTmp) Then
            ' Amounts are negated on the way in, so a stored -1500 becomes an invoice amount of
            ' 1500.
            nMON_InvoiceAmount = ConvertToAmountNet(oMyExternalDal.Reader_GetString(System.Convert.ToString("AmountCurrency")), "", ".,") * -1
            bAmountSetInvoice = True
        End If

        sErrorString = "CurrAmount"
        sTmp = oMyExternalDal.Reader_GetString(System.Convert.ToString("CurrAmount"))
        If Not EmptyString(sTmp) Then
            ' Only the exact string "0" copies the invoice amount. Any other cash amount is parsed
            ' and negated on its own.
            If oMyExternalDal.Reader_GetString(System.Convert.ToString("CurrCashAmount")) = "0" Then
                nMON_TransferredAmount = nMON_InvoiceAmount
            Else
                nMON_TransferredAmount = ConvertToAmountNet(oMyExternalDal.Reader_GetString(System.Convert.ToString("CurrCashAmount")), "", ".,") * -1
            End If
            bAmountSetInvoice = True
        End If

        sErrorString = "AmountDomestic"
        sTmp = oMyExternalDal.Reader_GetString(System.Convert.ToString("AmountDomestic"))
        If Not EmptyString(sTmp) Then
            nMON_LocalAmount = ConvertToAmountNet(oMyExternalDal.Reader_GetString(System.Convert.ToString("AmountDomestic")), "", ".,") * -1
            bAmountSetInvoice = True
            ' The domestic amount also becomes the invoice amount when the currency amount was
            ' missing or came out as zero.
            If nMON_InvoiceAmount = 0 Then
                nMON_InvoiceAmount = ConvertToAmountNet(oMyExternalDal.Reader_GetString(System.Convert.ToString("AmountDomestic")), "", ".,") * -1
                bAmountSetInvoice = True
            End If
        End If

        sErrorString = "CidCode"
        sTmp = oMyExternalDal.Reader_GetString(System.Convert.ToString("CidCode"))
        If Not EmptyString(sTmp) Then
            ' For a DK firm, a nonzero EftFormType, or failing that PmtMethod, is padded to two
            ' digits and put before the cleaned CidCode. For example, form type "1" and CidCode
            ' "12345" give "0112345".
            If StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("FirmCountry"))) = "DK" And oMyExternalDal.Reader_GetString(System.Convert.ToString("EftFormType")) <> "0" Then
                sUnique_Id = PadLeft(oMyExternalDal.Reader_GetString(System.Convert.ToString("EftFormType")), 2, "0") & StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("CidCode")))
            ElseIf StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("FirmCountry"))) = "DK" And oMyExternalDal.Reader_GetString(System.Convert.ToString("PmtMethod")) <> "0" Then
                sUnique_Id = PadLeft(oMyExternalDal.Reader_GetString(System.Convert.ToString("PmtMethod")), 2, "0") & StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("CidCode")))
            Else
                sUnique_Id = StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("CidCode")))
            End If
        End If

        sErrorString = "InvoiceNo"
        sInvoiceNo = StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("InvoiceNo")))

        sErrorString = "RecipReference"
        'Fill up with Freetexts
        sTmp = StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("RecipReference")))
        ' The recipient reference is split into 40-character freetexts.
        While Len(sTmp) > 0
            If Len(sTmp) > 0 Then
                oFreeText = oFreetexts.Add
                oFreeText.Text = Left(sTmp, 40)
            End If
            sTmp = Mid(sTmp, 41)
        End While

        'If-test added 01.06.2015
        If oCargo.PayType = "D" Then

            'If InvoiceDescription from NorwayGiro are updated (overwritten)
            If EmptyString(sInvoiceNo) And EmptyString(sUnique_Id) Then
                ' For pay type "D" with neither an invoice number nor a KID, the recipient
                ' reference also serves as the invoice number.
                sErrorString = "RecipReference"
                sInvoiceNo = StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("RecipReference")))
            End If
        End If

        sErrorString = "SupNo"
        sTmp = oMyExternalDal.Reader_GetString(System.Convert.ToString("SupNo"))
        If Not EmptyString(sTmp) Then
            'Vendor number, if this is used (large client)
            sCustomerNo = StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("SupNo")))
            ' A supplier number of "0" falls back to the CustomerNo column. Whichever value
            ' results is copied into sSupplierNo too.
            If sCustomerNo = "0" Then
                sCustomerNo = StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("CustomerNo")))
            End If
            sSupplierNo = sCustomerNo
        End If

        '20170614 added IF for security
        If oFreetexts.Count = 0 Then

            ' default to InvoiceNo if no ocr/kid or RecipReference (fritekst) is implemented
            oFreeText = oFreetexts.Add
            ' This runs only when RecipReference gave no text, so every row ends with at least one
            ' freetext.
            oFreeText.Text = StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("InvoiceNo")))
        End If
        'Credit payment - the RecipRef is set to CreditNoteFromSupplier, put in Invoice
        If nMON_InvoiceAmount <= 0 Then
            ' When the negated amount is zero or negative, the recipient reference, cut to 25
            ' characters, overrides any invoice number set above.
            sInvoiceNo = Left(StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("RecipReference"))), 25)
        End If
        sErrorString = "sRef_Own"
        ' The own reference is a four-part key joined with semicolons, for example "F1;100;2;3"
        ' for form, partner, payment line and line.
        sREF_Own = sVisma_FrmNo & ";" & oMyExternalDal.Reader_GetString(System.Convert.ToString("BPartNo")) & ";" & oMyExternalDal.Reader_GetString(System.Convert.ToString("PmtLineNo")) & ";" & oMyExternalDal.Reader_GetString(System.Convert.ToString("LineNo"))

        sErrorString = "DeclCode"
        sSTATEBANK_Code = StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("DeclCode")))

        sErrorString = "DeclText"
        sSTATEBANK_Text = StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("DeclText")))

        sErrorString = "VoucherDate"
        sInvoiceDate = StripSpecialChars(oMyExternalDal.Reader_GetString(System.Convert.ToString("VoucherDate")))

        Return oMyExternalDal

' This label is reached only through On Error, because the Return above leaves the function on
' success.
ERR_ReadVisma_Database:
        Err.Raise(vbObjectError + 1, "ReadVisma_Database - Invoice", "Errorstring: " & sErrorString)

    End Function
    
    ''' <summary>
    ''' The Danske Bank collection record is comma-delimited with fixed field positions. sREF_Own is
    ''' always "X", and fields 65 to 200 become freetexts. The amount field is assigned without
    ''' ConvertToAmount and relies on the implicit conversion allowed by Option Strict Off.
    ''' </summary>
    Private Function ReadDanskeBankCollection() As String

        Dim oFreeText As Freetext
        Dim sTmp As String
        Dim i As Integer

        sREF_Own = "X"
        nMON_InvoiceAmount = xDelim(sImportLineBuffer, ",", 23, Chr(34))
        bAmountSetInvoice = True
        sUnique_Id = xDelim(sImportLineBuffer, ",", 25, Chr(34))
        sCustomerNo = xDelim(sImportLineBuffer, ",", 26, Chr(34))
        sInvoiceNo = xDelim(sImportLineBuffer, ",", 28, Chr(34))
        sExtra1 = xDelim(sImportLineBuffer, ",", 30, Chr(34))
        '65 - 200 = freetext
        For i = 65 To 200
            sTmp = xDelim(sImportLineBuffer, ",", i, Chr(34))
            If Len(sTmp) > 0 Then
                oFreeText = oFreetexts.Add
                oFreeText.Text = Left(sTmp, 40)
                ' A long field gives the first 40 characters plus the whole rest as a second
                ' freetext. A 100-character field therefore gives 40 and 60, not three pieces.
                If Len(sTmp) > 40 Then
                    oFreeText = oFreetexts.Add
                    oFreeText.Text = Mid(sTmp, 41)
                End If
            End If

        Next i

        'Read next record;
        sImportLineBuffer = ReadRecords.ReadDanskeBankCollectionRecord(oFile)

        'Return value
        Return sImportLineBuffer

    End Function
    ''' <summary>
    ''' Consecutive "40" continuation records are consumed. Each has two 35-character text slots,
    ''' starting at positions 3 and 38. The first line that is not a "40" record is returned
    ''' unconsumed for the caller.
    ''' </summary>
    Private Function ReadTotal_IN() As String

        Dim oFreeText As Freetext
        Dim sTmp As String
        Dim bReadNextLine As Boolean

        ' Read FT40 continuationrecord
        Do
            If Left(sImportLineBuffer, 2) = "40" Then
                sTmp = Trim(Mid(sImportLineBuffer, 3, 35))
                If Not EmptyString(sTmp) Then
                    'Fill up with Freetexts
                    oFreeText = oFreetexts.Add
                    oFreeText.Text = sTmp
                    sTmp = ""
                End If

                sTmp = sTmp & Trim(Mid(sImportLineBuffer, 38, 35))
                If Not EmptyString(sTmp) Then
                    'Fill up with Freetexts
                    oFreeText = oFreetexts.Add
                    oFreeText.Text = sTmp
                    sTmp = ""
                End If
                bReadNextLine = True
            Else
                bReadNextLine = False
                Exit Do
            End If

            If bReadNextLine Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
        Loop

        Return sImportLineBuffer

    End Function
    ''' <summary>
    ''' Exactly one F400 record is taken per invoice. bFileRead makes a second F400 end the loop,
    ''' and that record is left in the buffer for the next invoice. Any other record type also ends
    ''' the loop.
    ''' </summary>
    Private Function ReadSwedbank_CardReconciliation() As String

        Dim oFreeText As Freetext
        Dim sTmp As String
        Dim bReadNextLine As Boolean
        Dim bFileRead As Boolean

        bReadNextLine = False
        bFileRead = False

        On Error GoTo ERR_ReadSwedbank_CardReconciliation
        Do
            bReadNextLine = False

            Select Case Left(sImportLineBuffer, 4).Trim
                Case "F400"
                    If bFileRead = True Then
                        bReadNextLine = False
                        Exit Do
                    Else
                        sREF_Own = Mid(sImportLineBuffer, 114, 12)
                        sREF_Bank = Mid(sImportLineBuffer, 127, 11)
                        ' The 14 characters from position 95 are parsed with a period decimal and
                        ' multiplied by 100. The value is negated when column 94 holds "-".
                        nMON_InvoiceAmount = ConvertToAmount(Mid(sImportLineBuffer, 95, 14), "", ".") * 100
                        If Mid(sImportLineBuffer, 94, 1) = "-" Then
                            nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                        End If
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        ' The KID comes from the same 11 characters as the bank reference,
                        ' trimmed.
                        sUnique_Id = Mid(sImportLineBuffer, 127, 11).Trim
                        ' Positions 196 to 218 fill both the invoice number and the merchandise
                        ' freetext.
                        sInvoiceNo = Mid(sImportLineBuffer, 196, 23).Trim
                        'added 06.03.2014
                        'store merchandise inf in Freetext
                        sTmp = Mid(sImportLineBuffer, 196, 23).Trim
                        If Not EmptyString(sTmp) Then
                            oFreeText = oFreetexts.Add
                            oFreeText.Text = "Merchandise info: " & sTmp
                        End If
                        '-----------------------------------------
                        sTmp = Nothing
                        ' The amount is written back with a comma as the decimal separator for the
                        ' labelled freetext.
                        sTmp = ConvertFromAmountToString(nMON_InvoiceAmount, "", ",")
                        If Not EmptyString(sTmp) Then
                            'Fill up with Freetexts
                            oFreeText = oFreetexts.Add
                            oFreeText.Text = LRS(40021) & " " & sTmp
                        End If

                        bReadNextLine = True
                        bFileRead = True
                    End If
                Case Else
                    bReadNextLine = False
                    Exit Do
            End Select


            If bReadNextLine = True Then
                ' The next line comes from the card-reconciliation reader, so a following F400 is
                ' seen by the loop above.
                sImportLineBuffer = ReadRecords.ReadSwedbank_CardReconciliationRecord(oFile, "")
            End If
        Loop

        On Error GoTo 0
        Return sImportLineBuffer

ERR_ReadSwedbank_CardReconciliation:
        Err.Raise(vbObjectError + 1, "Invoice.ReadSwedbank_CardReconciliation", "ReadSwedbank_CardReconciliation - Invoice")


    End Function
	
    ''' <summary>
    ''' One fee freetext is built from positions 34 to 41 and 92 to 111 of the line. Because the
    ''' buffer is trimmed first, those positions count from the first non-blank character. No
    ''' further line is read, so the caller gets the same, trimmed line back.
    ''' </summary>
    Private Function ReadLindorff_Gebyr() As String

        Dim oFreeText As Freetext
        Dim sTmp As String = ""

        On Error GoTo ERR_ReadLindorff_Gebyr

        sImportLineBuffer = Trim(sImportLineBuffer)

        sTmp = Left(sImportLineBuffer, 1)

        oFreeText = Me.Freetexts.Add
        oFreeText.Text = Trim(Mid(sImportLineBuffer, 34, 8).Trim & " " & Mid(sImportLineBuffer, 92, 20).Trim)

        Return sImportLineBuffer

ERR_ReadLindorff_Gebyr:
        Err.Raise(vbObjectError + 1, "ReadLindorff_Gebyr - Invoice", Err.Description)

    End Function
	
	''' <summary>
	''' A FlyWire comma-separated line gives the amount from field 7 with a period decimal. The
	''' invoice number comes from field 2, and fields 2 and 1 are stored as two freetexts in that
	''' order.
	''' </summary>
	Private Function ReadFlyWire_Incoming() As String

        Dim oFreeText As Freetext
        Dim sDelimeter As String
        Dim sQuoteChar As String

        sDelimeter = ","
        sQuoteChar = Chr(34)

        nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, sDelimeter, 7, sQuoteChar), "", ".", True)
        nMON_TransferredAmount = nMON_InvoiceAmount
        sInvoiceNo = xDelim(sImportLineBuffer, sDelimeter, 2, sQuoteChar)

        'Fill up with Freetexts
        oFreeText = oFreetexts.Add
        oFreeText.Text = sInvoiceNo

        oFreeText = oFreetexts.Add
        oFreeText.Text = xDelim(sImportLineBuffer, sDelimeter, 1, sQuoteChar)

        ' At end of stream the buffer is set to an empty string, which is what the caller receives
        ' instead of a next line.
        If Not oFile.AtEndOfStream Then
            'Read next record;
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            'Return value
            Return sImportLineBuffer
        Else
            'Last line in payment, reset sImportLineBuffer;
            sImportLineBuffer = ""
            Return sImportLineBuffer
        End If

	End Function

End Class
