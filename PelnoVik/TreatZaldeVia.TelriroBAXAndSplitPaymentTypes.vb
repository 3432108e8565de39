' Four routines rewrite parsed payment data in place before export. TreatTelriroBAX reads a lookup
' sheet from the workbook named in the profile's Custom1Value through Excel automation, then
' stamps a payer number into each fixed-width line of every file's GenericText.
' TreatSplitPaymentTypes finds the debit account in the given file setup, takes the country from
' its SWIFT code, and sets VB_ClientNo from that country, the SEPA test and PayType.
' TreatMelmevoRevisjon trims accounts, forces NOK and turns starred free text into Unique_Id,
' while TreatRenletia builds own references and then calls TreatISO20022. Each function wraps any
' exception in a PaymentException and returns True only when nothing was thrown.
Option Strict Off
Option Explicit On

Imports valdeNia

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Works in two stages. First it loads the sheet into aTekstKonto as "konto;tekst" strings,
    ''' with column A as the number and column B as the text with its spaces removed. Then it splits
    ''' each file's GenericText into CRLF lines and matches characters 20-22 of each line against
    ''' the texts. The matched number, padded to six characters, or UKJENT when there is no match,
    ''' replaces columns 151-156.
    ''' </summary>
    Function TreatTelriroBAX(ByRef oBabelFiles As BabelFiles) As Boolean
        ' Rutin for ttreatment av Telriro
        ' Oppgir Tekst og Kontonummer

        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim oWorkbook As Microsoft.Office.Interop.Excel.Workbook
        Dim oWorksheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim i As Integer = 0
        Dim iTomLinje As Integer = 0
        Dim bFinnes As Boolean = False
        Dim sTekst As String = ""
        Dim sKonto As String = ""
        Dim aTekstKonto As String() = Nothing
        Dim sOldAccountNo As String = ""
        Dim sOldGenericText As String = ""
        Dim sOldGenericText1 As String = ""
        Dim sPayersNo As String = ""
        Dim iTekstKonto As Integer = 0
        Dim sNewGenericText As String = ""


        Try

            ' The current logic will use the customer number to find the accountno
            ' Telriro does not use customer number (in ERP register, so we have to change this
            ' by finding the accountno based on payers name in the .xls file


            ' Load opp fil og forenkle søking:
            '-------------------------------------------
            ' 1) søk i fil og finn antall rader som må legges til:
            If Dir$(oBabelFiles.VB_Profile.Custom1Value) <> "" Then
                oExcel = New Microsoft.Office.Interop.Excel.Application
                ' Turning alerts off stops Excel prompts from blocking the automated Open and
                ' Close calls.
                oExcel.DisplayAlerts = False

                oWorkbook = oExcel.Workbooks.Open(oBabelFiles.VB_Profile.Custom1Value, ReadOnly:=True)
                oWorksheet = oWorkbook.Worksheets(1)

                ' i is incremented before each read, so reading begins at row 2 and row 1 is
                ' treated as a header.
                i = 1

                iTomLinje = 0
                Do While True
                    i = i + 1
                    sKonto = Trim$(oWorksheet.Cells(i, 1).Value)
                    ' Spaces are removed from the text so that it can be compared with the three
                    ' characters cut from each line.
                    sTekst = Trim$(Replace(oWorksheet.Cells(i, 2).Value, " ", ""))

                    ' The array grows by one entry per row that has a non-empty column A.
                    ' Array_IsEmpty decides whether this is the first allocation or a ReDim
                    ' Preserve.
                    If Len(sKonto) > 0 Then
                        If Array_IsEmpty(aTekstKonto) Then
                            ReDim aTekstKonto(0)
                        Else
                            ReDim Preserve aTekstKonto(UBound(aTekstKonto) + 1)
                        End If
                        aTekstKonto(UBound(aTekstKonto)) = sKonto & ";" & sTekst
                    Else
                        ' The blank-row counter is never reset. Scanning therefore stops after the
                        ' 21st blank column-A cell seen in total, which need not be 21 blanks in a
                        ' row. For example, ten scattered gaps followed by eleven trailing blanks
                        ' end the scan.
                        If oWorksheet.Cells(i, 1).Value = "" Then
                            iTomLinje = iTomLinje + 1
                        End If
                    End If
                    If iTomLinje > 20 Then
                        Exit Do
                    End If
                Loop
                ' The workbook is set to Nothing here so the Finally block does not close it a
                ' second time.
                oWorkbook.Close()
                oWorkbook = Nothing
            End If

            For Each oBabelFile In oBabelFiles
                sOldGenericText = oBabelFile.GenericText
                sNewGenericText = ""
                ' Lines are cut off only while more than 50 characters remain. A final remainder
                ' of 50 characters or fewer is therefore not copied into sNewGenericText.
                Do While sOldGenericText.Length > 50
                    If InStr(sOldGenericText, vbCrLf) > 0 Then
                        ' InStr returns the position of CR, so +1 keeps the LF as well. If CRLF
                        ' starts at 201, the line is characters 1-202 and the rest begins at 203.
                        sOldGenericText1 = Left$(sOldGenericText, InStr(sOldGenericText, vbCrLf) + 1)
                        ' cut processed line from import stream
                        sOldGenericText = Mid$(sOldGenericText, InStr(sOldGenericText, vbCrLf) + 2)
                    Else
                        sOldGenericText1 = sOldGenericText
                        sOldGenericText = ""
                    End If

                    sPayersNo = ""
                    ' Substring is zero-based, so (19, 3) takes characters 20-22 of the line.
                    sTekst = sOldGenericText1.Substring(19, 3)
                    bFinnes = False
                    ' The search stops at the first entry whose text matches, so a duplicate text
                    ' in the sheet always maps to its earliest row.
                    For iTekstKonto = 0 To UBound(aTekstKonto)
                        If sTekst = xDelim(aTekstKonto(iTekstKonto), ";", 2, "", "", "") Then
                            ' PadRight keeps a short number six wide. A longer number is not
                            ' truncated, so it would push every later column to the right.
                            sPayersNo = xDelim(aTekstKonto(iTekstKonto), ";", 1, "", "", "").PadRight(6, " ")
                            bFinnes = True
                            Exit For
                        End If
                    Next iTekstKonto

                    If Not bFinnes Then
                        ' UKJENT is exactly six characters, so unmatched lines keep the same
                        ' width.
                        sPayersNo = "UKJENT"
                    End If

                    ' puts the payers number into position 151-156 of the line
                    sOldGenericText1 = Left$(sOldGenericText1, 150) & sPayersNo & Mid$(sOldGenericText1, 150 + 6 + 1)
                    ' Left(150) keeps characters 1-150, and Mid from 157 resumes after the six
                    ' replaced ones. A 200-character line becomes 150 + 6 + 44 characters, and its
                    ' CRLF stays at the end.
                    sNewGenericText = sNewGenericText & sOldGenericText1

                Loop
                ' The file's whole GenericText is replaced by the rebuilt lines.
                oBabelFile.GenericText = sNewGenericText
            Next oBabelFile

        Catch ex As Exception


            ' When a file was being processed, the exception carries the current payment and the
            ' input filename so the failing item can be traced.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)

            End If
        Finally
            ' The workbook is closed without saving and Excel is quit even after an error, so no
            ' Excel process is left running.
            If Not oWorkbook Is Nothing Then
                oWorkbook.Close(False)
                oWorkbook = Nothing
            End If
            If Not oExcel Is Nothing Then
                oExcel.Quit()
                oExcel = Nothing
            End If
        End Try

        ' This is reached only when no exception escaped the Try.
        TreatTelriroBAX = True

    End Function
    ''' <summary>
    ''' For each payment, the client account matching I_Account is looked up in the file setup given
    ''' by iFileSetup_ID. Characters 5-6 of that account's SWIFT code, the country part of a BIC,
    ''' choose the branch that sets VB_ClientNo.
    ''' </summary>
    Function TreatSplitPaymentTypes(ByVal oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short) As Boolean
        Dim sSwift As String
        Dim sClientNo As String = ""
        Dim bFound As Boolean = False
        Dim sPaymentOK As String = ""

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        ' The lookup is skipped while I_Account equals the last matched account,
                        ' so consecutive payments from one account reuse sSwift, sClientNo and
                        ' bFound.
                        If sPaymentOK <> oPayment.I_Account Then
                            bFound = False
                            ' The search stops at the first client owning the account, because the
                            ' inner Exit For sets bFound and the outer loop checks it.
                            For Each oClient In oBabelFiles.VB_Profile.Filesetups(iFileSetup_ID).Clients
                                For Each oaccount In oClient.Accounts
                                    If oPayment.I_Account = oaccount.Account Then
                                        sPaymentOK = oPayment.I_Account
                                        sClientNo = oClient.ClientNo
                                        sSwift = Trim$(oaccount.SWIFTAddress)
                                        bFound = True
                                        Exit For
                                    End If
                                Next
                                If bFound Then
                                    Exit For
                                End If
                            Next
                        End If

                        ' Test if we found the swift code for accountno
                        If Not bFound Then
                            ' A missing account or a missing SWIFT code aborts the whole run,
                            ' since the Catch rethrows it as a PaymentException.
                            Throw New Exception("Konto " & oPayment.I_Account & " finnes ikke i klientoppsettet.")
                        Else
                            If EmptyString(sSwift) Then
                                Throw New Exception("Finner ingen SWIFT-kode på konto " & oPayment.I_Account & ".")
                            End If
                        End If

                        ' Spaces are stripped first, so the SEPA test and the E_Account = ""
                        ' checks below see the compact account.
                        oPayment.E_Account = oPayment.E_Account.Replace(" ", "")
                        ' For example, "ABCDNOKK".Substring(4, 2) gives "NO". A SWIFT code shorter
                        ' than six characters throws here, and that exception is rethrown.
                        Select Case sSwift.Substring(4, 2)
                            Case "NO"
                                If IsSEPAPayment(oPayment, sSwift, True, False) Then
                                    If oPayment.PayType = "S" Then
                                        oPayment.VB_ClientNo = "0003"
                                    Else
                                        oPayment.VB_ClientNo = "0001"
                                    End If
                                Else
                                    If oPayment.PayType = "S" Then
                                        'S:lønn-utland  4703
                                        oPayment.VB_ClientNo = "4703"
                                    ElseIf oPayment.PayType = "M" Then
                                        'M:lønn-utland 4701
                                        oPayment.VB_ClientNo = "4701"
                                    ElseIf oPayment.E_Account = "" Then
                                        'Uten kontonr Lønn: 4710
                                        oPayment.VB_ClientNo = "4710"
                                    ElseIf oPayment.PayType = "I" Then
                                        'I: Intern overh.
                                        oPayment.VB_ClientNo = "0004"
                                    Else
                                        oPayment.VB_ClientNo = "4701"
                                    End If
                                End If
                            ' Non-SEPA German payments all get 0004, whatever their PayType.
                            Case "DE"
                                If IsSEPAPayment(oPayment, sSwift, True, False) Then
                                    If oPayment.PayType = "S" Then
                                        oPayment.VB_ClientNo = "0003"
                                    Else
                                        oPayment.VB_ClientNo = "0001"
                                    End If
                                Else
                                    oPayment.VB_ClientNo = "0004"
                                End If
                            Case "SE"
                                If IsSEPAPayment(oPayment, sSwift, True, False) Then
                                    If oPayment.PayType = "S" Then
                                        oPayment.VB_ClientNo = "0003"
                                    Else
                                        oPayment.VB_ClientNo = "0001"
                                    End If
                                Else
                                    If oPayment.PayType = "I" Then
                                        'I: Intern overh.
                                        oPayment.VB_ClientNo = "0004"
                                    ElseIf oPayment.PayType = "S" Then
                                        'S:lønn-utland  4603
                                        oPayment.VB_ClientNo = "4603"
                                    ElseIf oPayment.PayType = "M" Then
                                        'M:lønn-utland 4602
                                        oPayment.VB_ClientNo = "4602"
                                    ElseIf oPayment.E_Account = "" Then
                                        'Uten kontonr Lønn: 4610
                                        oPayment.VB_ClientNo = "4610"
                                    ElseIf oPayment.PayType = "I" Then
                                        'I: Intern overh.
                                        oPayment.VB_ClientNo = "0004"
                                    Else
                                        If IsOutgoingKIDPayment(oPayment.PayCode) Then
                                            oPayment.VB_ClientNo = "4601"
                                        Else
                                            oPayment.VB_ClientNo = "4602"
                                        End If
                                    End If
                                End If
                            ' Finland follows the Swedish order of checks, with 35xx numbers and
                            ' 3502 as the final default.
                            Case "FI"
                                If IsSEPAPayment(oPayment, sSwift, True, False) Then
                                    If oPayment.PayType = "S" Then
                                        oPayment.VB_ClientNo = "0003"
                                    Else
                                        oPayment.VB_ClientNo = "0001"
                                    End If
                                Else
                                    If oPayment.PayType = "I" Then
                                        'I: Intern overh.
                                        oPayment.VB_ClientNo = "0004"
                                    ElseIf oPayment.PayType = "S" Then
                                        'S:lønn-utland  3503
                                        oPayment.VB_ClientNo = "3503"
                                    ElseIf oPayment.PayType = "M" Then
                                        'M:lønn-utland 3501
                                        oPayment.VB_ClientNo = "3501"
                                    ElseIf oPayment.E_Account = "" Then
                                        'Uten kontonr Lønn: 3510
                                        oPayment.VB_ClientNo = "3510"
                                    ElseIf oPayment.PayType = "I" Then
                                        'I: Intern overh.
                                        oPayment.VB_ClientNo = "0004"
                                    Else
                                        oPayment.VB_ClientNo = "3502"
                                    End If
                                End If
                            ' For Denmark, a non-SEPA payment that is not internal is split on
                            ' whether IsOutgoingKIDPayment is true for its pay code.
                            Case "DK"
                                If IsSEPAPayment(oPayment, sSwift, True, False) Then
                                    If oPayment.PayType = "S" Then
                                        oPayment.VB_ClientNo = "0003"
                                    Else
                                        oPayment.VB_ClientNo = "0001"
                                    End If
                                Else
                                    If oPayment.PayType = "I" Then
                                        'I: Intern overh.
                                        oPayment.VB_ClientNo = "0004"
                                    Else
                                        If IsOutgoingKIDPayment(oPayment.PayCode) Then
                                            ' The first two characters of the first invoice's
                                            ' Unique_Id pick the client. Any other prefix leaves
                                            ' VB_ClientNo as it was, and the empty-value fallback
                                            ' further down may then apply.
                                            Select Case oPayment.Invoices(1).Unique_Id.Substring(0, 2)
                                                Case "71"
                                                    oPayment.VB_ClientNo = "4571"
                                                Case "73"
                                                    oPayment.VB_ClientNo = "4573"
                                                Case "75"
                                                    oPayment.VB_ClientNo = "4575"
                                                Case "01"
                                                    oPayment.VB_ClientNo = "4501"
                                                Case "04"
                                                    oPayment.VB_ClientNo = "4504"
                                            End Select
                                        Else
                                            If oPayment.PayType = "S" Then
                                                'S:lønn-utland  4503
                                                oPayment.VB_ClientNo = "4503"
                                            ElseIf oPayment.PayType = "M" Then
                                                'M:lønn-utland 4701
                                                oPayment.VB_ClientNo = "4701"
                                            ElseIf oPayment.E_Account = "" Then
                                                'Uten kontonr Lønn: 4510
                                                oPayment.VB_ClientNo = "4510"
                                            ElseIf oPayment.PayType = "I" Then
                                                'I: Intern overh.
                                                oPayment.VB_ClientNo = "0004"
                                            Else
                                                oPayment.VB_ClientNo = "4701"
                                            End If

                                        End If
                                    End If
                                End If
                            ' British payments skip the SEPA test. An ordinary payment without
                            ' Priority is given 4401 and is also rewritten to PayType M.
                            Case "GB"
                                If oPayment.PayType = "S" Then
                                    '"S:lønn-utland  4403"
                                    oPayment.VB_ClientNo = "4403"
                                ElseIf oPayment.PayType = "M" Then
                                    '"M:lønn-utland 4401"
                                    oPayment.VB_ClientNo = "4401"
                                ElseIf oPayment.PayType = "I" Then
                                    ' I: Intern overh.
                                    oPayment.VB_ClientNo = "0004"
                                Else
                                    If oPayment.Priority Then
                                        oPayment.VB_ClientNo = "4402"
                                    Else
                                        oPayment.VB_ClientNo = "4401"
                                        oPayment.PayType = "M"
                                    End If
                                End If
                        End Select
                        ' Countries not listed, and branches that set nothing, end with 4701 if
                        ' VB_ClientNo is still empty.
                        If oPayment.VB_ClientNo = "" Then
                            oPayment.VB_ClientNo = "4701"
                        End If
                        If oPayment.VB_ClientNo = "9999" Then
                            oPayment.VB_ClientNo = "9999"
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch ex As Exception


            ' This uses the same wrapping as the other routines, attaching oPayment and the input
            ' filename when a file was in progress.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)

            End If
        End Try


        ' This is reached only when every payment received a client number without an exception.
        TreatSplitPaymentTypes = True

    End Function
    ''' <summary>
    ''' Every payment has its receiver account cut to the last 11 characters and both currencies set
    ''' to NOK. An invoice whose first free text starts with "*" has that text moved into Unique_Id.
    ''' </summary>
    Function TreatMelmevoRevisjon(ByVal oBabelFiles As BabelFiles) As Boolean
        ' Rutin for ttreatment av "Melmevo Revisjon AS"
        ' Bankforma inneholder 0000-11111111111
        ' Viktig at VB-filsetup har format
        ' 0000-11111111111, og
        ' i bankform "0000";"-";"995";"11111111111"


        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' remove dash
                        oPayment.E_Account = Right$(oPayment.E_Account, 11)
                        ' must be NOK
                        oPayment.MON_InvoiceCurrency = "NOK"
                        ' Invoice and transfer currency are both NOK regardless of the input.
                        ' Taking the right 11 characters turns "0000-11111111111" into
                        ' "11111111111".
                        oPayment.MON_TransferCurrency = "NOK"
                        For Each oInvoice In oPayment.Invoices
                            ' Checking the count first prevents reading Item(1) from an empty
                            ' Freetexts collection.
                            If oInvoice.Freetexts.Count > 0 Then
                                ' Only the first free text is examined. "* 12345" becomes
                                ' Unique_Id "12345", PayCode is set to 301, and the text is
                                ' cleared so it is not sent twice.
                                If Left$(oInvoice.Freetexts.Item(1).Text, 1) = "*" Then
                                    oInvoice.Unique_Id = Trim$(Mid$(oInvoice.Freetexts.Item(1).Text, 2))
                                    oPayment.PayCode = "301"
                                    oInvoice.Freetexts.Item(1).Text = ""
                                End If
                            End If
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Catch ex As Exception


            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)

            End If
        End Try

        TreatMelmevoRevisjon = True

    End Function
    ''' <summary>
    ''' Moves invoice numbers into free text, clears InvoiceNo and sets the payment's own references
    ''' from its first invoice. After all files are done, it runs TreatISO20022 with iFilesetup_ID,
    ''' so that step sees the adjusted data.
    ''' </summary>
    Function TreatRenletia(ByVal oBabelFiles As BabelFiles, ByVal iFilesetup_ID As Integer) As Boolean
        Dim sRef As String = ""
        Dim oFreetext As Freetext
        Dim bUseBB_Ref As Boolean = False

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' The flag is reset for each payment, so only the first invoice of a
                        ' payment sets the payment references.
                        bUseBB_Ref = True
                        ' Set invoiceno to freetext for those who does not have freetext
                        For Each oInvoice In oPayment.Invoices
                            ' An invoice number is copied into a new free text only when the
                            ' invoice has none. InvoiceNo is then cleared for every invoice.
                            If oInvoice.Freetexts.Count = 0 And Len(oInvoice.InvoiceNo) > 0 Then
                                oFreetext = oInvoice.Freetexts.Add("")
                                oFreetext.Text = oInvoice.InvoiceNo
                            End If
                            ' set invoiceno to ""
                            oInvoice.InvoiceNo = ""
                            ' sRef is read for every invoice, but it is used only while bUseBB_Ref
                            ' is still true, that is, for the first invoice.
                            sRef = oInvoice.REF_Own.Trim

                            ' An empty Unique_Id gives "BB(ref)" in both own references and as a
                            ' prefix on the first free text, so REF_Own " 123 " gives "BB(123)".
                            ' Otherwise the generated reference is Unique_Id, "/" and the amount,
                            ' with Trim removing the leading space that Str adds to positive
                            ' numbers.
                            If bUseBB_Ref Then
                                ' whem INnvoice.Uniqueid is "" then use bb(ref)
                                If EmptyString(oInvoice.Unique_Id) Then
                                    oPayment.Ref_Own_PelnoVikGenerated = "BB(" & sRef & ")"
                                    oPayment.REF_Own = "BB(" & sRef & ")"
                                    If oInvoice.Freetexts.Count = 0 Then
                                        oFreetext = oInvoice.Freetexts.Add("")
                                    End If
                                    ' A free text is created first when none exists, so Item(1) is
                                    ' always present here.
                                    oInvoice.Freetexts.Item(1).Text = "BB(" & sRef & ") " & oInvoice.Freetexts.Item(1).Text
                                Else
                                    ' when unique_if is used, use this
                                    oPayment.Ref_Own_PelnoVikGenerated = oInvoice.Unique_Id & "/" & Trim$(Str(oPayment.MON_InvoiceAmount))
                                End If
                                ' Clearing the flag stops later invoices of the same payment from
                                ' overwriting the references.
                                bUseBB_Ref = False

                            End If
                        Next oInvoice
                    Next oPayment

                Next oBatch
            Next oBabelFile

            'Must do ISO 20022 here after we are finished with Spesialtreatmant,
            'because we are registrating voucher based on data in fodselsnummer
            '15.08.2019 - kom til at glemte å tilordne iFilesetup_id etter run ISO utenfor Vinghøg...
            TreatISO20022(oBabelFiles, iFilesetup_ID, False)
        Catch ex As Exception


            ' An error from TreatISO20022 is wrapped in the same way, because that call sits
            ' inside the Try.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)

            End If
        End Try

        ' This is reached only when the loops and TreatISO20022 finished without an exception.
        TreatRenletia = True

    End Function

End Module
