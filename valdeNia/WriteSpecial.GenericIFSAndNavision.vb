' Turns imported payment data into export outputs in several layouts. One function builds a single
' semicolon-separated record per payment and returns it to the caller. Two functions write each
' file's prebuilt generic XML or text to the file name stored on that file. Two others append
' semicolon-separated lines to an output file by walking files, batches, payments and invoices,
' choosing payments by format ID and, in multi-file mode, by account and reference or client
' qualifiers. Option Compare Text makes every string comparison here case-insensitive.
Option Compare Text
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml
Imports vbLog
Imports System.Reflection

Partial Module WriteSpecial

#Region "Special export formats written for different customers"

#Region "Comarch 07.08.2015"
    ''' <summary>
    ''' Builds one 18-field, semicolon-terminated record for a single payment, with no line break;
    ''' the caller joins the records. It raises an error for an OCR payment with more than one
    ''' invoice or for a currency other than NOK. The sequence in field 3 comes from nCounter, which
    ''' is not local, so it keeps counting across calls. The payment is flagged Exported before the
    ''' record is returned.
    ''' </summary>
    Public Function WriteComarch_Transaction(ByVal sArchiveRef As String, ByVal sRef1 As String, ByVal sRef2 As String, ByVal oPayment As Payment, _
            ByVal sBabelFile_ID As String, ByVal sFilename As String) As String

        Dim sDate_Value As String
        Dim sDate_Invoice As String
        Dim sContent As String
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim sInvoiceText As String = Nothing
        Dim iCounter As Integer
        Dim sAddress As String
        Dim sPayCode As String

        ' When the value date matches the compared constant, the payment date is used for both
        ' dates. When both dates match it, today's date fills both. Otherwise the value date is
        ' kept and the invoice date falls back to it only if the payment date matches the
        ' constant.
        sDate_Value = ""
        sDate_Invoice = ""
        If oPayment.DATE_Value = "19900101" Then
            If oPayment.DATE_Payment = "19900101" Then
                sDate_Value = Format(Now(), "yyyyMMdd")
                sDate_Invoice = sDate_Value
            Else
                sDate_Invoice = oPayment.DATE_Payment
                sDate_Value = sDate_Invoice
            End If
        Else
            sDate_Value = oPayment.DATE_Value
            If oPayment.DATE_Payment = "19900101" Then
                sDate_Invoice = sDate_Value
            Else
                sDate_Invoice = oPayment.DATE_Payment
            End If
        End If
        ' Turns yyyyMMdd into yyyy-MM-dd, so "12345678" becomes "1234-56-78"; the input must be
        ' eight characters for this to line up.
        sDate_Value = Left(sDate_Value, 4) & "-" & Mid(sDate_Value, 5, 2) & "-" & Right(sDate_Value, 2)
        sDate_Invoice = Left(sDate_Invoice, 4) & "-" & Mid(sDate_Invoice, 5, 2) & "-" & Right(sDate_Invoice, 2)

        ' Joins the non-empty address parts with " - " after each one, then cuts the last three
        ' characters. Adr1 "Main St" and Zip "1234" give "Main St - 1234 - ", cut to "Main St -
        ' 1234".
        sAddress = ""
        If Not EmptyString(oPayment.E_Adr1) Then
            sAddress = Trim(oPayment.E_Adr1) & " - "
        End If
        If Not EmptyString(oPayment.E_Adr2) Then
            sAddress = sAddress & Trim(oPayment.E_Adr2) & " - "
        End If
        If Not EmptyString(oPayment.E_Adr3) Then
            sAddress = sAddress & Trim(oPayment.E_Adr3) & " - "
        End If
        If Not EmptyString(oPayment.E_Zip) Then
            sAddress = sAddress & Trim(oPayment.E_Zip) & " - "
        End If
        If Not EmptyString(oPayment.E_City) Then
            sAddress = sAddress & Trim(oPayment.E_City) & " - "
        End If
        If (Not (EmptyString(sAddress))) Then
            sAddress = Left(sAddress, Len(sAddress) - 3)
        End If

        ' Field 7 reads only the first invoice's Unique_Id, so an OCR payment with several
        ' invoices is refused here, before any field is built.
        If IsOCR(oPayment.PayCode) = True And oPayment.Invoices.Count > 1 Then
            Err.Raise(1, , "More than 1 KID is stated on this OCR-payment. This is not yet implemented in the solution." & vbCrLf & "Payers name: " & oPayment.E_Name & vbCrLf & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","))
        End If
        ' Increments before use, so the first record of a run gets the next number after the
        ' counter's current value.
        nCounter = nCounter + 1

        sContent = ""
        ' Kommer fra meldingsinnholdet i arkivet (enten generisk til alle ERP løsninger eller utvidet melding for gitt kunde)
        sContent = sBabelFile_ID & ";" '1)	Formatkoden som brukes for å hente arkiverte filer ev. også kunde-ID eller annet for å sikre unikheten
        sContent = sContent & sFilename & ";" '2)	Filens navn (fritt valgt av ERP-konsulent og satt opp på den enkelte kunde avhengig av ERP-system)
        sContent = sContent & Trim(Str(nCounter)) & ";" '3)	Bearbeidingstidspunktet som viser når filen ble behandlet i ERP løsningen (kan være en sekvens)
        If IsOCR(oPayment.PayCode) Then
            ' CStr(True) writes the text "True", and CStr(False) writes "False".
            sContent = sContent & CStr(True) & ";" '4)	Om det er en OCR eller INPS transaksjon (både datafelt og innhold må være med)
        Else
            sContent = sContent & CStr(False) & ";"
        End If
        sContent = sContent & sDate_Value & " 12:00:00;" '5)	Dato Verdi, lagt inn som DateTime
        sContent = sContent & sDate_Invoice & " 12:00:00;" '6)	Regnskapsdato / transaksjonstidspunkt
        If IsOCR(oPayment.PayCode) Then
            ' Non-OCR payments leave field 7 empty but keep the separator, so the field count
            ' stays fixed.
            sContent = sContent & oPayment.Invoices.Item(1).Unique_Id & ";" '7)	Gjelder kun for tekstlig informasjon, OCR (full tekst) og KID-nummer (KID-nummer uten foranstilte nuller og uten sjekkiffer Mod10+Mod11)
        Else
            sContent = sContent & ";"
        End If
        ' Str gives a period decimal and a leading space for positive values, which Trim removes.
        ' The amount is held in minor units and is divided by 100 here.
        sContent = sContent & Trim(Str(oPayment.MON_InvoiceAmount / 100)) & ";"  '8)	Beløp på rad / transaksjon
        ' An empty currency is written as NOK. Because of Option Compare Text, "nok" also passes
        ' the check, but "NOK" is what is written.
        If EmptyString(oPayment.MON_InvoiceCurrency) Then
            sContent = sContent & "NOK;" '9)	Valuta
        Else
            If oPayment.MON_InvoiceCurrency <> "NOK" Then
                Err.Raise(1, , "Illegal currency, " & oPayment.MON_InvoiceCurrency & ", stated on the payment." & vbCrLf & "Payers name: " & oPayment.E_Name & vbCrLf & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","))
            Else
                sContent = sContent & "NOK;"
            End If
        End If

        ' Field 10 takes sRef1 when it has content and falls back to sRef2, which may itself be
        ' empty.
        If Not (EmptyString((sRef1))) Then
            sContent = sContent & sRef1 & ";" '10) Referanse
        Else
            sContent = sContent & sRef2 & ";" '10) Referanse
        End If
        sContent = sContent & sArchiveRef & ";" '11) Arkivreferansen
        sContent = sContent & Trim(oPayment.E_Name) & ";" '12) Navn
        sContent = sContent & oPayment.E_Zip & ";" '13) Postnummer
        sContent = sContent & sAddress & ";" '14) Adresse
        ' An account whose fifth character is 9 leaves field 15 empty; any other account is
        ' written trimmed.
        If Mid(oPayment.E_Account, 5, 1) = "9" Then
            'IBAN, - free
            sContent = sContent & ";"
        Else
            sContent = sContent & Trim(oPayment.E_Account) & ";" '15) E_Account
        End If

        ' Gathers at most two free-text lines with qualifier below 3, across all invoices, joined
        ' by a space. Exit For leaves only the inner loop, but iCounter keeps growing past 2, so
        ' later invoices add nothing. With no qualifying text, field 16 ends up empty.
        iCounter = 0
        For Each oInvoice In oPayment.Invoices
            For Each oFreeText In oInvoice.Freetexts
                ' Don't export CUST_INV_REF here
                If oFreeText.Qualifier < 3 Then
                    iCounter = iCounter + 1
                    If iCounter = 1 Then
                        sInvoiceText = RTrim(oFreeText.Text)
                    ElseIf iCounter = 2 Then
                        sInvoiceText = sInvoiceText & " " & RTrim(oFreeText.Text)
                    Else
                        Exit For
                    End If
                End If
            Next oFreeText
        Next oInvoice
        ' Semicolons in the text would add extra fields, so they become commas.
        sInvoiceText = Replace(sInvoiceText, ";", ",")
        sContent = sContent & sInvoiceText & ";" '16) Verbilagstekst

        ' Field 17 is the archive reference followed directly by the raw yyyyMMdd payment date,
        ' with no separator.
        sContent = sContent & sArchiveRef & oPayment.DATE_Payment & ";" '17) Transref
        If IsOCR(oPayment.PayCode) Then
            ' OCR payments take the OCR pay code as returned. Any other payment takes the CREMUL
            ' code, and a non-numeric code is replaced by 999 so field 18 is always numeric.
            sContent = sContent & bbGetPayCode(oPayment.PayCode, "OCR", "", False, "", False) & ";" '18) TransKode
        Else
            sPayCode = bbGetPayCode(oPayment.PayCode, "CREMUL", "", False, "", False)
            If Not IsNumeric(sPayCode) Then
                sPayCode = "999"
            End If
            sContent = sContent & sPayCode & ";" '18) TransKode
        End If

        oPayment.Exported = True
        WriteComarch_Transaction = sContent

    End Function

#End Region
    ''' <summary>
    ''' Writes each file's GenericXML document to that file's EDI_FilenameCONTRLMessage path.
    ''' sFILE_Name is ByRef and is overwritten on each pass, so the caller is left with the last
    ''' file's name. The function returns True when it finishes; a failure is rethrown as a
    ''' PaymentException.
    ''' </summary>
    Public Function WriteGenericXML(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sSpecial As String) As Boolean
        Dim oBabelFile As BabelFile
        Dim oXMLDoc As XmlDocument = Nothing
        Dim bPreserveWhitespaceAtEndOfDocument As Boolean
        Dim bDecrypt As Boolean = False
        Dim sDecryptedFile As String
        Dim sXMLString As String = ""
        Dim lPos1 As Long
        Dim lPos2 As Long
        Dim sOwnCompNo As String = ""
        Dim sCompNo As String = ""
        Dim olFormat As FileSetup
        Dim oClient As Client
    
        Try
            For Each oBabelFile In oBabelFiles
                oXMLDoc = oBabelFile.GenericXML
                ' The output path comes from the file object, not from the incoming sFILE_Name.
                sFILE_Name = oBabelFile.EDI_FilenameCONTRLMessage

                'Change ID in file?
                If sSpecial = "CHANGE_XMLID" Then
                    ' Every client of every setup matching iVB_Format_ID overwrites sCompNo, so
                    ' the last client wins. sCompNo is not cleared between files, so a value found
                    ' for one file carries over to the next.
                    For Each olFormat In oBabelFile.VB_Profile.FileSetups
                        If olFormat.FileSetup_ID = iVB_Format_ID Then
                            For Each oClient In olFormat.Clients
                                sCompNo = oClient.CompNo
                            Next oClient
                        End If
                    Next olFormat
                End If

                ' The XML is written below only when bDecrypt is False after this call.
                ExportDecryptedFile(oBabelFile.FilenameIn, sFILE_Name, bDecrypt)
                If Not bDecrypt Then
                    sXMLString = oXMLDoc.OuterXml

                    If sSpecial = "CHANGE_XMLID" And Not EmptyString(sCompNo) Then
                        ' 17 is the length of "<OrgId><Othr><Id>", so lPos1 lands on the first
                        ' character of the ID and lPos2 on the closing "</Id>" that follows it.
                        lPos1 = sXMLString.IndexOf("<OrgId><Othr><Id>") + 17
                        lPos2 = sXMLString.IndexOf("</Id>", CInt(lPos1))
                        sOwnCompNo = sXMLString.Substring(CInt(lPos1), CInt(lPos2 - lPos1))
                        ' Replace swaps every occurrence of the found ID in the whole document for
                        ' the client number, not only the one inside the OrgId element.
                        sXMLString = sXMLString.Replace(sOwnCompNo, sCompNo)
                    End If

                    ' A StreamWriter built from a path alone overwrites the file and writes UTF-8.
                    Using writer As StreamWriter = New StreamWriter(sFILE_Name)
                        writer.Write(sXMLString)
                        writer.Close()
                    End Using
                End If

                ' Clears the document reference before the next file; the Finally block clears it
                ' again if the loop ends early.
                oXMLDoc = Nothing

            Next oBabelFile
        Catch exCE As Exception
            ' Wraps any failure with the function name, keeping the original exception as the
            ' inner one.
            Throw New Payment.PaymentException("Function: WriteGenericXML" & vbCrLf & exCE.Message, exCE)
        Finally
            oXMLDoc = Nothing
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Writes each file's GenericText to that file's EDI_FilenameCONTRLMessage path, optionally
    ''' cleaned and wrapped first. sSpecial is tested for substrings, so it can carry both flags at
    ''' once, for example "CHECKCHARACTERS CUT80". sFILE_Name ends up holding the last file's name.
    ''' </summary>
    Public Function WriteGenericText(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sSpecial As String, ByRef bFILE_OverWrite As Boolean, ByRef bLog As Boolean, ByRef oBabelLog As vbLogging) As Boolean
        Dim sTextString As String = ""
        Dim sInnTxt As String = ""

        Dim oBabelFile As BabelFile

        Try
            For Each oBabelFile In oBabelFiles
                sTextString = oBabelFile.GenericText
                sFILE_Name = oBabelFile.EDI_FilenameCONTRLMessage

                If InStr(sSpecial, "CHECKCHARACTERS", CompareMethod.Text) > 0 Then
                    ' Runs the text through CheckForValidCharacters with ":+,? '" as the extra
                    ' allowed characters.
                    sTextString = CheckForValidCharacters(sTextString, True, True, True, True, ":+,? '", False, "", False)
                End If
                If InStr(sSpecial, "CUT80", CompareMethod.Text) > 0 Then
                    ' All CR and LF characters are removed first, so the wrapping ignores existing
                    ' line breaks and works on one continuous string.
                    sTextString = Replace(Replace(sTextString, vbCr, ""), vbLf, "")
                    sInnTxt = ""
                    ' Each pass takes the next 80 characters; once fewer than 80 remain, the rest
                    ' becomes the last line. A 170-character text gives lines of 80, 80 and 10. An
                    ' exact multiple of 80 leaves an empty last piece, which ends the output with
                    ' a line break.
                    Do While True
                        If Len(sTextString) < 80 Then
                            sInnTxt = sInnTxt & vbCrLf & sTextString
                            Exit Do
                        End If
                        sInnTxt = sInnTxt & vbCrLf & Left(sTextString, 80)
                        sTextString = Mid(sTextString, 81)
                    Loop
                    ' Every piece was added with a leading vbCrLf, so starting at character 3
                    ' drops the first one.
                    sTextString = Mid(sInnTxt, 3)
                End If

                ' Appends when bFILE_OverWrite is False and overwrites otherwise, always in
                ' ISO-8859-1.
                Using writer As StreamWriter = New StreamWriter(sFILE_Name, Not bFILE_OverWrite, System.Text.Encoding.GetEncoding("ISO-8859-1"))
                    writer.Write(sTextString)
                    writer.Close()
                End Using

            Next oBabelFile

        Catch exCE As Exception
            Throw New Payment.PaymentException("Function: WriteGenericText" & vbCrLf & exCE.Message, exCE)
        Finally
        End Try

        Return True

    End Function

#End Region
    ''' <summary>
    ''' Appends IFS lines to sFilenameOut: one line for each matching payment, then one line per
    ''' invoice. A payment matches when its VB_FilenameOut_ID equals iFormat_ID and, in multi-file
    ''' mode, its I_Account and REF_Own also equal sI_Account and sOwnRef. The same test is run
    ''' three times: to find files, then batches, then payments that contain a match. Only the last
    ''' pass writes anything and sets Exported.
    ''' </summary>
    Public Function WriteValletecIFS(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oFile As Scripting.TextStream = Nothing
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice
        Dim sMySQL As String
        Dim bFileStartWritten As Boolean
        Dim bBatchStartWritten As Boolean
        Dim bPaymentStartWritten As Boolean = False

        Try
            oFs = New Scripting.FileSystemObjectClass
            ' Opens for appending and creates the file if missing, so a run adds lines to any
            ' earlier content. The Finally block closes it.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                ' Despite its name, bFileStartWritten only records that the file holds a matching
                ' payment; no file header is written.
                bFileStartWritten = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        'Changed 07.10.2015
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles = False Then
                                bFileStartWritten = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bFileStartWritten = True
                                    End If
                                End If
                            End If
                        End If

                        If bFileStartWritten Then
                            Exit For
                        End If

                    Next oPayment
                    If bFileStartWritten Then
                        Exit For
                    End If
                Next oBatch

                If bFileStartWritten Then
                    For Each oBatch In oBabelFile.Batches
                        bBatchStartWritten = False
                        For Each oPayment In oBatch.Payments
                            'Changed 07.10.2015
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bBatchStartWritten = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bBatchStartWritten = True
                                        End If
                                    End If
                                End If
                            End If

                            If bBatchStartWritten Then
                                Exit For
                            End If

                        Next oPayment

                        If bBatchStartWritten Then
                            For Each oPayment In oBatch.Payments
                                'Changed 07.10.2015
                                bPaymentStartWritten = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bPaymentStartWritten = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bPaymentStartWritten = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bPaymentStartWritten Then

                                    ' Code 1104, the payment amount and the date sit at fixed
                                    ' field positions set by the runs of empty fields. Changing
                                    ' the count of semicolons shifts every later field.
                                    sMySQL = ";;"

                                    sMySQL = sMySQL & "1104;"

                                    sMySQL = sMySQL & ";;;;;;;;;;;;;;;"
                                    ' The payment line carries the amount negated and scaled from
                                    ' minor units. 12345 becomes "-123.45", and Str gives a period
                                    ' as the decimal separator.
                                    sMySQL = sMySQL & Trim(Str(oPayment.MON_InvoiceAmount * -1 / 100)) & ";"

                                    sMySQL = sMySQL & ";;;;"
                                    sMySQL = sMySQL & Trim(oPayment.REF_Bank1) & ";"

                                    sMySQL = sMySQL & ";;;;;;"
                                    ' DATE_Payment is assumed to be yyyyMMdd and is rewritten as
                                    ' yyyy-MM-dd.
                                    sMySQL = sMySQL & Left(oPayment.DATE_Payment, 4) & "-" & Mid(oPayment.DATE_Payment, 5, 2) & "-" & Right(oPayment.DATE_Payment, 2)

                                    If Len(sMySQL) > 0 Then
                                        oFile.WriteLine(sMySQL)
                                    End If

                                    For Each oInvoice In oPayment.Invoices

                                        ' Each invoice line uses code 1072 in the same layout,
                                        ' with the positive invoice amount and the invoice's
                                        ' REF_Own. It takes the date from its payment, so the 1072
                                        ' lines offset the 1104 line.
                                        sMySQL = ";;"

                                        sMySQL = sMySQL & "1072;"

                                        sMySQL = sMySQL & ";;;;;;;;;;;;;;;"
                                        sMySQL = sMySQL & Trim(Str(oInvoice.MON_InvoiceAmount / 100)) & ";"

                                        sMySQL = sMySQL & ";;;;"
                                        sMySQL = sMySQL & Trim(oInvoice.REF_Own) & ";"

                                        sMySQL = sMySQL & ";;;;;;"
                                        sMySQL = sMySQL & Left(oPayment.DATE_Payment, 4) & "-" & Mid(oPayment.DATE_Payment, 5, 2) & "-" & Right(oPayment.DATE_Payment, 2)

                                        If Len(sMySQL) > 0 Then
                                            oFile.WriteLine(sMySQL)
                                        End If

                                    Next oInvoice

                                    ' This is set only for payments written above.
                                    oPayment.Exported = True

                                End If

                            Next oPayment

                        End If

                    Next oBatch

                End If

            Next oBabelFile

        Catch ex As Exception

            ' Passes the last payment reached in the loops, which may not be the one that failed
            ' if the error came from a header check, together with the file name.
            Throw New Payment.PaymentException("Function: WriteValletecIFS" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function
    ''' <summary>
    ''' Appends lines to sFilenameOut for each batch that has qualifying payments: one B line for
    ''' the batch, then one T line per invoice of each qualifying payment. The selection is made by
    ''' the BabelFile, Batch and Payment qualifier methods, with the format ID, multi-file flag and
    ''' client number. A GL account looked up from the profile's client accounts fills the B line.
    ''' Payments that produce T lines are flagged Exported.
    ''' </summary>
    Public Function WriteRennobex_Navision(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef iFilenameInNo As Short, ByRef sClientNo As String) As Boolean
        Dim oFs As Scripting.FileSystemObject = Nothing
        Dim oFile As Scripting.TextStream = Nothing
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment = Nothing
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As Freetext
        Dim sInvoiceText As String = ""
        Dim sLine As String
        Dim dAmount As Double
        Dim bFileStartWritten As Boolean
        Dim bBatchStartWritten As Boolean
        Dim sPreviousAccount As String = ""
        Dim sGLAccount As String = Nothing
        Dim bAccountExists As Boolean
        Dim sFreeText As String = ""
        Dim oClient As Client
        Dim oAccount As Account

        Try

            oFs = New Scripting.FileSystemObjectClass
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                bFileStartWritten = False
                ' Files without any qualifying payment are skipped entirely; this flag is reused
                ' later for each payment.
                If oBabelFile.BabelfileContainsPaymentsAccordingToQualifiers(iFilenameInNo, iFormat_ID, bMultiFiles, sClientNo, True, "") Then
                    bFileStartWritten = True
                End If

                If bFileStartWritten Then
                    For Each oBatch In oBabelFile.Batches
                        ' Empty batches are skipped before the checks that read Payments.Item(1).
                        If oBatch.Payments.Count > 0 Then

                            bBatchStartWritten = False
                            If oBatch.BatchContainsPaymentsAccordingToQualifiers(iFormat_ID, bMultiFiles, sClientNo, dAmount, True, "") Then
                                bBatchStartWritten = True
                            End If

                            If bBatchStartWritten Then

                                ' The GL lookup runs only when the first payment's account differs
                                ' from the previous batch's, so consecutive batches on one account
                                ' reuse the cached sGLAccount. If no client account matches,
                                ' sGLAccount keeps its earlier value, which is Nothing for the
                                ' first batch and writes as an empty field.
                                If oBatch.Payments.Item(1).I_Account <> sPreviousAccount Then
                                    sPreviousAccount = oBatch.Payments.Item(1).I_Account
                                    bAccountExists = False
                                    ' Searches the clients of the setup at iFormat_ID and stops at
                                    ' the first account equal to the batch's I_Account.
                                    For Each oClient In oBatch.VB_Profile.FileSetups.Item(iFormat_ID).Clients
                                        For Each oAccount In oClient.Accounts
                                            If oAccount.Account = oBatch.Payments.Item(1).I_Account Then
                                                sGLAccount = Trim(oAccount.GLAccount)
                                                bAccountExists = True
                                                Exit For
                                            End If
                                        Next oAccount
                                        If bAccountExists Then
                                            Exit For
                                        End If
                                    Next oClient
                                End If

                                ' The B line has six fields and no trailing separator. Its amount
                                ' is the batch total, while currency and date come from the first
                                ' payment. Semicolons are removed from REF_Bank, not replaced, so
                                ' the field count stays fixed.
                                sLine = ""
                                'Write leading 1-line per batch
                                sLine = "B;" 'B(etaling) from Payment or T(erminbeløp) from Invoice
                                sLine = sLine & sGLAccount & ";" 'Transaksjonskonto (dette er GL accounten), brukt i tripple-play til å skille betaling fra terminbeløp
                                sLine = sLine & ConvertFromAmountToString(oBatch.MON_InvoiceAmount, "", ",") & ";"
                                sLine = sLine & oBatch.Payments.Item(1).MON_InvoiceCurrency & ";" 'Valuta, etter ISO18231-3
                                sLine = sLine & oBatch.Payments.Item(1).DATE_Payment & ";" 'Betalingsdato
                                sLine = sLine & Replace(oBatch.REF_Bank, ";", "") 'bankens referanse (Kid/fritekst/referanse eller navnet på den siste innetalingen i forrige verdidag)

                                oFile.WriteLine(sLine)

                                For Each oPayment In oBatch.Payments
                                    'Only checking on payments
                                    bFileStartWritten = False
                                    If oPayment.PaymentIsAccordingToQualifiers(iFormat_ID, bMultiFiles, sClientNo, True, "") Then
                                        bFileStartWritten = True
                                    End If

                                    If bFileStartWritten Then
                                        For Each oInvoice In oPayment.Invoices

                                            ' Each T line carries the payment's own I_Account, not
                                            ' the GL account used on the B line.
                                            sLine = ""
                                            ' Bruk invoicelinje, overstyr betalingslinje
                                            sLine = "T;" 'B(etaling) from Payment or T(erminbeløp) from Invoice
                                            sLine = sLine & Trim(oPayment.I_Account) & ";" 'Transaksjonskonto (dette er lenkekontoen)
                                            sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ",") & ";" 'Terminbeløp
                                            sLine = sLine & oPayment.MON_InvoiceCurrency & ";" 'Valuta, etter ISO18231-3
                                            sLine = sLine & oPayment.DATE_Payment & ";" 'Originaldato faktura/terminbeløp kom til banken
                                            ' An empty KID or invoice number still writes its
                                            ' separator, so the free text always lands in the
                                            ' eighth field.
                                            If Not EmptyString(oInvoice.Unique_Id) Then
                                                sLine = sLine & Trim((oInvoice.Unique_Id)) & ";" 'kid eller oppgitt referanse
                                            Else
                                                sLine = sLine & ";"
                                            End If
                                            If Not EmptyString(oInvoice.InvoiceNo) Then
                                                sLine = sLine & Trim((oInvoice.InvoiceNo)) & ";" 'Fakturanummer
                                            Else
                                                sLine = sLine & ";"
                                            End If
                                            ' The free text is built as name, " - ", the invoice's
                                            ' free texts, then each non-empty address part
                                            ' prefixed by " - ". Name "A", text "x" and zip "1234"
                                            ' give "A - x  - 1234", with a double space because
                                            ' each free text ends with a space.
                                            sFreeText = ""

                                            sFreeText = Replace(oPayment.E_Name, ";", ",")

                                            If Not EmptyString(sFreeText) Then
                                                sFreeText = sFreeText & " - "
                                            End If

                                            sInvoiceText = ""
                                            For Each oFreetext In oInvoice.Freetexts
                                                sInvoiceText = sInvoiceText & Trim(oFreetext.Text) & " "
                                            Next oFreetext

                                            sFreeText = sFreeText & sInvoiceText

                                            If Not EmptyString(oPayment.E_Adr1) Then
                                                sFreeText = sFreeText & " - " & Trim(oPayment.E_Adr1)
                                            End If
                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                sFreeText = sFreeText & " - " & Trim(oPayment.E_Adr2)
                                            End If
                                            If Not EmptyString(oPayment.E_Zip) Then
                                                sFreeText = sFreeText & " - " & Trim(oPayment.E_Zip)
                                            End If
                                            If Not EmptyString(oPayment.E_City) Then
                                                sFreeText = sFreeText & " - " & Trim(oPayment.E_City)
                                            End If

                                            ' Semicolons from free texts or address parts become
                                            ' commas so they cannot split the last field. The name
                                            ' was already cleaned on its own.
                                            sFreeText = Replace(sFreeText, ";", ",")

                                            sLine = sLine & sFreeText
                                            oFile.WriteLine(sLine)

                                        Next oInvoice
                                        ' This is set only for payments that got T lines.
                                        oPayment.Exported = True
                                    End If

                                Next oPayment
                            End If
                        End If

                    Next oBatch

                End If

            Next oBabelFile

        Catch ex As Exception

            ' Passes the last payment reached and the file name, so the error can be traced to a
            ' record.
            Throw New Payment.PaymentException("Function: WriteRennobex_Navision" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function
End Module
