' Each public function walks every payment of the imported files, batch by batch, and adjusts or
' checks payment and invoice fields in place. Some set pay type or priority from country and
' currency, one rewrites statebank codes on invoices, one moves account and reference data out of
' a single freetext line, and one counts marker substrings in the raw file text. Treat_SelraTraBG
' validates accounts, SWIFT codes, payment dates and references, marks failing payments as
' exported and for the special report with a freetext reason, and then runs the matching special
' report. In every function an exception is rewrapped as a PaymentException, which carries the
' current payment and input filename when a file was being processed.
Partial Module TreatZaldeVia

    Public Function Treat_SelraTraNO(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim bReturnValue As Boolean = True

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' XNET 16.07.2013
                        ' set paytype if Norway
                        If EmptyString(oPayment.BANK_SWIFTCode) = False Then
                            ' Characters 5 and 6 of a SWIFT/BIC code are its country code, so a
                            ' code such as XXXXNOXX yields NO; a present SWIFT code overrides
                            ' whatever country code came with the payment.
                            oPayment.BANK_CountryCode = Mid(oPayment.BANK_SWIFTCode, 5, 2)
                        End If
                        ' Only payments to a Norwegian bank in NOK become domestic (D); every
                        ' other payment keeps the pay type it already had.
                        If oPayment.BANK_CountryCode = "NO" And oPayment.MON_InvoiceCurrency = "NOK" Then
                            oPayment.PayType = "D"
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            ' oBabelFile and oPayment are not local to the loops, so here they still hold the file
            ' and payment being processed when the error was raised, and the exception can name
            ' them and the input file.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return bReturnValue
    End Function

    Public Function Treat_Active_Lisenstelling(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile, _
ByVal iFileSetup_ID As Integer) As Boolean
        ' Used to calculate the number of larnes per day by counting the number of control-lines
        Dim bReturnValue As Boolean = True
        Dim sLine As String = ""
        Dim lCounter_F As Long ' Bevegelse
        Dim lCounter_K As Long ' Lisenser
        Dim s As String = ""
        Try

            ' The GenericText of each file is searched for the markers F; and K;, and the counts
            ' are summed over all files.
            For Each oBabelFile In oBabelFiles
                s = oBabelFile.GenericText
                ' Replace removes every occurrence of the two-character marker, so the length drop
                ' is twice the number of occurrences: text containing F; three times drops by 6.
                lCounter_F = lCounter_F + Len(s) - Len(Replace(s, "F;", ""))
                lCounter_K = lCounter_K + Len(s) - Len(Replace(s, "K;", ""))
            Next oBabelFile
            ' Halving turns the character count into an occurrence count; the result is exact
            ' because every drop is a multiple of 2.
            lCounter_F = lCounter_F / 2
            lCounter_K = lCounter_K / 2
        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return bReturnValue
    End Function

    Public Function Treat_SelraTraPG(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile, _
    ByVal iFileSetup_ID As Integer) As Boolean
        Dim bReturnValue As Boolean = True
        Dim sLine As String = ""

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Translate statebank codes if Norway
                        If Mid$(oPayment.BANK_I_SWIFTCode, 5, 2) = "NO" Then
                            For Each oInvoice In oPayment.Invoices
                                ' The code is translated before the text is looked up, so any text
                                ' filled in below matches the translated code rather than the
                                ' incoming one.
                                oInvoice.STATEBANK_Code = TranslateFromRiksbankCodesToNorgesBankCodes((oInvoice.STATEBANK_Code))
                                ' An existing text is kept; only empty or null texts get the
                                ' standard text for the code and NO.
                                If EmptyOrNullString(oInvoice.STATEBANK_Text) Then
                                    oInvoice.STATEBANK_Text = ValutaRegistreringsTekst(oInvoice.STATEBANK_Code, "NO")
                                End If
                            Next oInvoice
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return bReturnValue
    End Function
    Public Function Treat_SelraTraBG(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile, _
        ByVal iFileSetup_ID As Integer) As Boolean
        ' 02.12.13
        ' Copied from Treat_Special 

        Dim bReturnvalue As Boolean
        ' bContinue records whether any payment was flagged, and after the loops it decides
        ' whether the special report runs at all.
        Dim bContinue As Boolean
        Dim iCounter As Integer
        Dim sTmp As String = ""

        Dim oBabelReport As valdeNia.BabelReport

        bContinue = False
        iCounter = 0

        Try

            bReturnvalue = True

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Accounts shorter than 5 characters, including empty ones, count as
                        ' missing, and the IBAN and length checks are then skipped for that
                        ' payment.
                        If Len(oPayment.E_Account) < 5 Then
                            bContinue = True
                            ' Flagging sets ToSpecialReport on the payment and its first invoice
                            ' and Exported on the payment, and adds a freetext with the reason to
                            ' the first invoice; Invoices.Item(1) needs at least one invoice on
                            ' every payment.
                            oPayment.ToSpecialReport = True
                            oPayment.Invoices.Item(1).ToSpecialReport = True
                            oPayment.Exported = True
                            oFreeText = oPayment.Invoices.Item(1).Freetexts.Add
                            oFreeText.Text = "FELÅRSAK: Modtagarens kontonummer saknas."
                        Else
                            ' check IBAN
                            If vb_Utils.IsIBANNumber(oPayment.E_Account, True, False, sTmp) = 1 Then
                                ' Not correct IBAN
                                bContinue = True
                                ' A result of 1 from IsIBANNumber is treated as an invalid
                                ' account, and the message it left in sTmp becomes the freetext.
                                oPayment.ToSpecialReport = True
                                oPayment.Invoices.Item(1).ToSpecialReport = True
                                oPayment.Exported = True
                                oFreeText = oPayment.Invoices.Item(1).Freetexts.Add
                                oFreeText.Text = sTmp
                            Else
                                ' check length of norwegian Bg
                                If oPayment.BANK_CountryCode = "NO" Then
                                    ' The 11-character length check runs only for NO payments
                                    ' whose account passed both earlier checks.
                                    If Not (Len(oPayment.E_Account) = 11) Then
                                        bContinue = True
                                        oPayment.ToSpecialReport = True
                                        oPayment.Invoices.Item(1).ToSpecialReport = True
                                        oPayment.Exported = True
                                        oFreeText = oPayment.Invoices.Item(1).Freetexts.Add
                                        oFreeText.Text = "Fel lengd på norsk kontonummer"
                                    End If
                                End If
                            End If
                        End If

                        ' This check runs whatever the account checks found, so one payment can
                        ' collect several freetexts.
                        If Len(oPayment.BANK_SWIFTCode) > 0 Then
                            ' A True result from ValidateBankID is treated as a failure, with sTmp
                            ' as the reason.
                            If ValidateBankID(valdeNia.BabelFiles.BankBranchType.SWIFT, oPayment.BANK_SWIFTCode, False, sTmp) Then
                                bContinue = True
                                oPayment.ToSpecialReport = True
                                oPayment.Invoices.Item(1).ToSpecialReport = True
                                oPayment.Exported = True
                                oFreeText = oPayment.Invoices.Item(1).Freetexts.Add
                                oFreeText.Text = sTmp
                            End If
                        End If

                        ' Betalningsdatamåste vara max 60 dag efter föreliggande fildatum
                        If DateDiff("d", Today, StringToDate(oPayment.DATE_Payment)) > 60 Then
                            ' DateDiff counts days from today to the payment date: a date 61 days
                            ' ahead is flagged, exactly 60 is accepted, and past dates give
                            ' negative values and pass.
                            bContinue = True
                            oPayment.ToSpecialReport = True
                            oPayment.Invoices.Item(1).ToSpecialReport = True
                            oPayment.Exported = True
                            oFreeText = oPayment.Invoices.Item(1).Freetexts.Add
                            oFreeText.Text = "Betalningsdato mer enn 60 dager framåt i tid"
                        End If

                        For Each oInvoice In oPayment.Invoices
                            ' check KID
                            If EmptyString(oInvoice.Unique_Id) = False Then
                                ' Only non-empty references are checked, and each one is checked
                                ' by the rule for the payment's country.
                                If oPayment.BANK_CountryCode = "NO" Then
                                    ' A NO reference passes when either the modulus 11 or the
                                    ' modulus 10 check succeeds; only both failing flags the
                                    ' invoice, and here the freetext goes to that invoice rather
                                    ' than to the first one.
                                    If Not vb_Utils.IsModulus11(oInvoice.Unique_Id) And _
                                    Not vb_Utils.IsModulus10(oInvoice.Unique_Id) Then
                                        ' Error!
                                        bContinue = True
                                        oPayment.ToSpecialReport = True
                                        oInvoice.ToSpecialReport = True
                                        oInvoice.ToSpecialReport = True
                                        oPayment.Exported = True
                                        oFreeText = oInvoice.Freetexts.Add
                                        oFreeText.Text = "Felaktig KID"
                                    End If
                                End If
                                    ' Declared with an initializer inside the loop, so these
                                    ' buffers start empty again for each invoice.
                                    Dim sFIString As String = ""
                                    Dim sFIMod10 As String = ""
                                    Dim sFIMod11 As String = ""
                                    ' 16.10.2019 - new check
                                    If oPayment.BANK_CountryCode = "DK" Then
                                        ' DK references go through ValidateFI; a True result
                                        ' counts as a failure, and unlike the NO check the first
                                        ' invoice is flagged as well.
                                        If ValidateFI(oInvoice.Unique_Id, sFIString, sFIMod11, sFIMod10, valdeNia.BabelFiles.FileType.BBS, sTmp, False) Then
                                            ' Error!
                                            bContinue = True
                                            oPayment.ToSpecialReport = True
                                            oInvoice.ToSpecialReport = True
                                            oPayment.Invoices.Item(1).ToSpecialReport = True
                                            oPayment.Exported = True
                                            oFreeText = oInvoice.Freetexts.Add
                                            oFreeText.Text = sTmp
                                        End If
                                    End If
                                    If oPayment.BANK_CountryCode = "FI" Then
                                        ' FI references go through ValidateReference with the same
                                        ' convention: True means invalid and sTmp holds the
                                        ' reason.
                                        If ValidateReference(oInvoice.Unique_Id, sTmp) Then
                                            ' Error!
                                            bContinue = True
                                            oPayment.ToSpecialReport = True
                                            oInvoice.ToSpecialReport = True
                                            oPayment.Invoices.Item(1).ToSpecialReport = True
                                            oPayment.Exported = True
                                            oFreeText = oInvoice.Freetexts.Add
                                            oFreeText.Text = sTmp
                                        End If
                                    End If

                            End If
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile

            ' The report step runs once, after all files are checked, and only if at least one
            ' payment was flagged.
            If bContinue Then

                ' iFileSetup_ID selects the file setup whose report list is searched.
                oFilesetup = oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID)

                ' XNET - 22.12.2010 - Change from objBabelReport to .NET report
                For iCounter = 1 To oFilesetup.Reports.Count
                    ' Only the report numbered 3 with ReportWhen 1100 is run, and the loop exits
                    ' after the first such report.
                    If oFilesetup.Reports.Item(iCounter).ReportNo = 3 And oFilesetup.Reports.Item(iCounter).ReportWhen = 1100 Then
                        ' Specialreports now
                        ' XNET - 22.12.2010

                        oBabelReport = New valdeNia.BabelReport
                        ' The report takes its Special setting from the first file in the
                        ' collection.
                        oBabelReport.Special = oBabelFiles.Item(1).Special

                        ' XNET - 22.12.2010
                        'Values must be set for some of the properties
                        'for the Class Report in vbBabel
                        oBabelReport.BabelFiles = oBabelFiles
                        'Report on SelectedItems (not language, format, account,
                        'client and so on
                        oBabelReport.ReportOnSelectedItems = True
                        ' VB_ReportTime is set to the same 1100 that the report was selected on.
                        oBabelReport.VB_ReportTime = 1100

                        If oBabelReport.RunReports(oFilesetup.FileSetup_ID) = False Then
                            iCounter = 0
                        End If
                        ' XNET 22.12.2010 - End of change
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                        Exit For
                    End If
                Next iCounter
            End If

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        ' The function returns True even when payments were flagged; failures are carried by the
        ' ToSpecialReport and Exported flags and the freetexts instead.
        Treat_SelraTraBG = True

    End Function
    Public Function Treat_BelbefenFasterPayments(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        'All payments are set as priority payments - 22.09.2010
        Dim bReturnValue As Boolean = True
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Every payment is set to priority, regardless of currency or country.
                        oPayment.Priority = True
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return bReturnValue

    End Function
    Public Function Treat_ZENMETRO_Soltanex(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        '48206.28.06 Added
        'ZENMETRO sends Avvikskonto and "astray" in a freetext-field.
        'Take them by software and alter both payment.E_Account and Invoice.Unique_id, delete the Freetext-record.

        Dim bReturnValue As Boolean = True
        Dim s As String

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' Only invoices with exactly one freetext are examined.
                            If oInvoice.Freetexts.Count = 1 Then
                                ' s is captured before any branch clears the text, so all three
                                ' patterns test the original value; they cannot overlap because
                                ' each needs different leading digits.
                                s = oInvoice.Freetexts.Item(1).Text.Trim
                                '71 17 84 58100086619046
                                If Len(s) = 27 And Left(s, 2) = "71" And Mid(s, 3, 1) = " " And Mid(s, 19, 1) = " " Then
                                    ' Avvikskonto
                                    oPayment.PayCode = "371"
                                    ' For 71 the text is 27 characters with spaces at positions 3
                                    ' and 19; positions 4-18 give 15 characters appended to 71 for
                                    ' a 17-character reference, and positions 20-27 give the
                                    ' 8-character account.
                                    oInvoice.Unique_Id = "71" + Mid(s, 4, 15)
                                    oPayment.E_Account = Mid(s, 20, 8)
                                    ' The freetext is emptied, not removed, so the invoice still
                                    ' has one freetext entry.
                                    oInvoice.Freetexts.Item(1).Text = ""
                                End If
                                If Len(s) = 28 And Left(s, 2) = "75" And Mid(s, 3, 1) = " " And Mid(s, 20, 1) = " " Then
                                    ' Avvikskonto
                                    oPayment.PayCode = "375"
                                    ' For 75 the text is one character longer: 28 characters,
                                    ' spaces at 3 and 20, 16 characters from position 4 giving an
                                    ' 18-character reference, and the account in positions 21-28.
                                    oInvoice.Unique_Id = "75" + Mid(s, 4, 16)
                                    oPayment.E_Account = Mid(s, 21, 8)
                                    oInvoice.Freetexts.Item(1).Text = ""

                                End If
                                ' The 04 pattern has no length check; Mid from position 20 starts
                                ' on the separating space, which Trim removes, so the account is
                                ' up to 8 characters from position 21, and the reference is 04
                                ' plus positions 4-19.
                                If Left(s, 2) = "04" And Mid(s, 3, 1) = " " And Mid(s, 20, 1) = " " Then
                                    oPayment.PayCode = "304"
                                    oInvoice.Unique_Id = "04" + Mid(s, 4, 16)
                                    oPayment.E_Account = Mid(s, 20, 9).Trim
                                    oInvoice.Freetexts.Item(1).Text = ""
                                End If
                            End If
                        Next oInvoice
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return bReturnValue

    End Function
    Public Function Treat_VelrinoAutoliners_SingaporeOutgoing(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        ' need to set paytype only for SGD to Singapore to D
        ' Most payments will be with NOK to Singapore and can not have D
        '25.10.2006 - Implemented

        'XokNET 26.10.2011- Added new structure to go through
        Dim bReturnValue As Boolean = True
        Dim sKID As String = ""

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only SGD payments to a Singapore bank become domestic (D); every other
                        ' payment is explicitly set to I, overwriting any pay type it already had.
                        If oPayment.MON_InvoiceCurrency = "SGD" And oPayment.BANK_CountryCode = "SG" Then
                            oPayment.PayType = "D"
                        Else
                            oPayment.PayType = "I"
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, , oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return bReturnValue
    End Function

End Module
