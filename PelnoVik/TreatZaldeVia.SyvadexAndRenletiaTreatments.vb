' Post-processing routines for customer-specific payment flows, working on the BabelFiles object
' tree: files, then batches, then payments, invoices and freetexts. Each walks the tree, rewrites
' payment and invoice fields in place, and returns True when it finishes. Most wrap any error in a
' PaymentException that carries the current payment and the input filename.
' TreatEvsarelSpecialReport and TreatEvsarelRedoOCR instead swallow errors and return False, and
' Treat_ISO20022_Syvadex_Return has no handler. TreatRenletiaReturn runs two passes in a fixed
' order before passing the tree to TreatSpecial.TreatISO20022_Return, and Galrator_CSV_Matched
' writes matched invoices to a semicolon-separated file.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO

Imports valdeNia
Imports vbLog
Imports VB6 = Microsoft.VisualBasic.Compatibility

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Runs in two passes. The first merges the text of zero-amount follow-up payments into an
    ''' earlier payment. The second sets references or marks payments as exported, based on markers
    ''' in the concatenated freetext. The results then go to TreatSpecial.TreatISO20022_Return.
    ''' </summary>
    Public Function TreatRenletiaReturn(ByVal oBabelFiles As BabelFiles, ByVal iFilesetup_ID As Integer) As Boolean
        Dim sGlobalMemo As String = ""
        Dim sMemoText As String
        Dim oFreeText As valdeNia.Freetext
        Dim bx As Boolean = False
        Dim sLine As String
        Dim sPayExtra As String = ""
        Dim iCounter As Integer = 0
        Dim iCounterPayment As Integer = 0

        Try

            ' First pass. It walks batches by index because it must reach back to earlier batches,
            ' which For Each cannot do.
            For Each oBabelFile In oBabelFiles
                For iCounter = 1 To oBabelFile.Batches.Count
                    oBatch = oBabelFile.Batches.Item(iCounter)
                    ' Only the first payment of each batch is examined. The first batch is
                    ' excluded because the backward search below needs at least one earlier batch.
                    If oBatch.Payments.Item(1).MON_InvoiceAmount = 0 And iCounter > 1 Then
                        oPayment = oBatch.Payments.Item(1)
                        sLine = ""
                        For Each oInvoice In oPayment.Invoices
                            For Each oFreeText In oInvoice.Freetexts
                                sLine = sLine & oFreeText.Text
                            Next oFreeText
                        Next oInvoice

                        ' Steps backwards from the batch just before the current one. It stops at
                        ' the nearest batch whose first payment is not yet exported, so a
                        ' zero-amount text joins the closest real payment still open.
                        For iCounterPayment = 1 To 999
                            If oBabelFile.Batches.Item(iCounter - iCounterPayment).Payments.Item(1).Exported = False Then
                                Exit For
                            End If
                        Next iCounterPayment
                        ' The merged text goes into a new, empty invoice on the payment that was
                        ' found, so the invoices already there stay unchanged.
                        With oBabelFile.Batches.Item(iCounter - iCounterPayment).Payments.Item(1)
                            oInvoice = .Invoices.Add("")
                        End With

                        ' Cuts the text into freetexts of at most 40 characters. For example, 95
                        ' characters become pieces of 40, 40 and 15. Mid past the end returns an
                        ' empty string, which ends the loop.
                        Do While sLine.Length > 0
                            With oInvoice.Freetexts
                                oFreeText = .Add("")
                                oFreeText.Text = Mid(sLine, 1, 40)
                                sLine = Mid(sLine, 41)
                            End With
                        Loop
                        ' Marking the zero-amount payment as exported keeps it out of the second
                        ' pass and out of later backward searches.
                        oBabelFile.Batches.Item(iCounter).Payments.Item(1).Exported = True
                    End If
                Next iCounter
            Next oBabelFile
            ' Second pass. Only payments that are still unexported have their text inspected.
            ' Every batch gets REF_Own "BB", whatever its payments contain.
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    oBatch.REF_Own = "BB"
                    For Each oPayment In oBatch.Payments

                        ' Kun stryke de som ikke er eksportert. De som vi har snudd over til Utlån, er eksportert,
                        ' men skal altså ha sine REF_Own vasket vekk
                        If Not oPayment.Exported Then
                            ' Rebuilds the full text of all invoices' freetexts. In the first pass
                            ' this includes any text that was appended there.
                            sLine = ""
                            For Each oInvoice In oPayment.Invoices
                                For Each oFreeText In oInvoice.Freetexts
                                    sLine = sLine & oFreeText.Text
                                Next oFreeText
                            Next oInvoice
                            ' Setting Exported here does not skip the checks below, which run on
                            ' the same text and may still set REF_Own.
                            If InStr(sLine, "SEB lonn") > 0 Then
                                oPayment.Exported = True
                                ' legges over til utlånskunde
                            End If

                            ' "BB()" must be tested before "BB(", because any text that contains
                            ' "BB()" also contains "BB(".
                            If InStr(sLine, "BB()") > 0 Then
                                ' set to BB(anything), but no anything
                                oPayment.Exported = True
                            ElseIf InStr(sLine, "BB(") > 0 Then
                                ' Takes the text from the first "BB(" up to the first ")" after
                                ' it. For example, "x BB(4711) y" gives "BB(4711)".
                                sPayExtra = Mid(sLine, InStr(sLine, "BB("))
                                sPayExtra = Left$(sPayExtra, InStr(sPayExtra, ")"))
                                oPayment.REF_Own = sPayExtra
                                oPayment.REF_Bank1 = "STOESI"
                            ElseIf InStr(sLine, "Betaling med KID") > 0 Then
                                ' The offset of 22 is the length of "Betaling med KID025?20", so
                                ' Mid starts on the character right after that marker.
                                sPayExtra = Mid(sLine, InStr(sLine, "Betaling med KID025?20") + 22)
                                ' When the remainder begins with "?", the first three characters
                                ' are dropped before the reference is taken.
                                If Left$(sPayExtra, 1) = "?" Then
                                    sPayExtra = Mid$(sPayExtra, 4)
                                End If
                                ' The remainder is passed to xDelim with a space as separator and
                                ' index 1. The raw invoice amount is then appended after a slash,
                                ' for example "ref" and 150000 give "ref/150000".
                                sPayExtra = xDelim(sPayExtra, " ", 1, "", "", "")
                                sPayExtra = sPayExtra & "/" & Trim$(oPayment.MON_InvoiceAmount.ToString)
                                oPayment.REF_Own = sPayExtra
                                oPayment.REF_Bank1 = "STOESI"
                            Else
                                ' Text with none of the markers leaves the payment marked as
                                ' exported.
                                oPayment.Exported = True
                                ' legges ikke over til utlånskunde
                                ' Mangler amount
                            End If

                            ' Set for every payment that entered this block, including those just
                            ' marked as exported above.
                            oPayment.VB_Profile.EndToEndRefFromPelnoVik = True

                        End If ' if not oPayment.Exported Then

                    Next 'payment
                Next 'Batch
            Next 'File

            ' Runs only after both passes, so it sees the merged freetexts and the new references
            ' and flags.
            TreatSpecial.TreatISO20022_Return(oBabelFiles, iFilesetup_ID, False, False)


            TreatRenletiaReturn = True

        Catch ex As Exception

            ' oBabelFile is not local to this function, so the check uses whatever value the loops
            ' last assigned to it.
            If oBabelFile Is Nothing = False Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Writes one CSV line per finally matched invoice. Payments qualify only if they are on the
    ''' client's first account and are not matched as a whole. The output file name comes from
    ''' Custom2Value in the profile, and an empty setting raises an error.
    ''' </summary>
    Public Function Galrator_CSV_Matched(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile, ByVal oClient As Client) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sMySQL, sTxt As String
        Dim sFilenameOut As String
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim bx As Boolean
        Dim sLine As String
        Dim sPayExtra As String = ""
        Dim nCounterInvoices As Double
        Dim nCounterGroups As Double
        Dim sGroupOtherAccount As String
        Dim sGroupAccount As String
        Dim sMyArray() As String
        Dim bConcatenate As Boolean
        Dim sMyInvoicerefs As String

        Try
            oFs = New Scripting.FileSystemObject

            If Not EmptyString(oProfile.Custom2Value) Then
                ' ReplaceDateTimeStamp fills any date or time placeholders in the configured name
                ' before the client name is inserted.
                sFilenameOut = Trim$(ReplaceDateTimeStamp(oProfile.Custom2Value, False))

                ' New 30.09.2008 replace . with XX if exists, unique filename
                If Path.GetExtension(sFilenameOut) <> "" Then
                    ' Inserts "_" and the client name before the extension. For example,
                    ' "C:\out\match.csv" for client "North" becomes "C:\out\match_North.csv". A
                    ' name without an extension keeps no client suffix.
                    sFilenameOut = Path.Combine(Path.GetDirectoryName(sFilenameOut), Path.GetFileNameWithoutExtension(sFilenameOut) & "_" & Trim$(oClient.Name) & Path.GetExtension(sFilenameOut))
                End If

                ' Opens for writing and creates the file if it is missing. An existing file is
                ' overwritten, and TristateFalse writes it as ASCII.
                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)

                ' First write heading
                sTxt = "Navn" & ";" & "Lånenummer" & ";" & "KID" & ";" & "Kontonummer" & ";" & "Beløp" & ";" & "Dato" & ";" & _
                "Adresse" & ";" & "Poststed" & ";" & "Galratorkonto" & ";" & "Arkivref" & ";" & _
                "Blankettref" & ";" & "Kontoref" & ";" & "Bilagsnummer" & ";" & "Avstemt av" & ";" & "Beløpet gjelder" & ";" & "PelnoVik melding"
                ' The header has 16 columns. Each data line below must add its fields in this same
                ' order.
                oFile.WriteLine(sTxt)

                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Only Accounts.Item(1) is compared, so payments to the client's other
                            ' accounts are left out.
                            If oPayment.I_Account = oClient.Accounts.Item(1).Account Then
                                ' Payments with the status Matched are skipped. Partly matched and
                                ' unmatched payments go on to the invoice check.
                                If Not oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                                    For Each oInvoice In oPayment.Invoices
                                        ' An invoice is written only when it is both matched and
                                        ' final.
                                        If oInvoice.MATCH_Matched And oInvoice.MATCH_Final Then
                                            ' Write to file
                                            ' "Navn"
                                            sTxt = ""
                                            ' Fields are joined with ";". The amount is divided by
                                            ' 100, so 123456 prints as 1,234.56, using the current
                                            ' culture's separators. The leading apostrophe on KID
                                            ' and on the last column makes spreadsheet programs
                                            ' keep those values as text.
                                            sTxt = sTxt & oPayment.E_Name & ";"

                                            ' "Lånenummer"
                                            sTxt = sTxt & oInvoice.InvoiceNo & AddCDV10digit(oInvoice.InvoiceNo) & ";"

                                            ' "KID"
                                            sTxt = sTxt & "'" & oInvoice.MATCH_ID & ";"

                                            ' "Kontonummer"
                                            sTxt = sTxt & oPayment.E_Account & ";"

                                            ' "Beløp"
                                            sTxt = sTxt & Format((oInvoice.MON_InvoiceAmount / 100), "##,##0.00") & ";"

                                            ' "Dato"
                                            sTxt = sTxt & oPayment.DATE_Payment & ";"

                                            ' "Adresse"
                                            sTxt = sTxt & oPayment.E_Adr1 & ";"

                                            ' "Poststed"
                                            sTxt = sTxt & oPayment.E_Zip & " " & oPayment.E_City & ";"

                                            ' "Galratorkonto"
                                            sTxt = sTxt & oPayment.I_Account & ";"
                                            ' "Arkivref"
                                            sTxt = sTxt & oPayment.REF_Bank2 & ";"
                                            ' "Blankettref"
                                            sTxt = sTxt & oPayment.REF_Bank1 & ";"
                                            ' "Kontoref"
                                            sTxt = sTxt & oBatch.REF_Bank & ";"
                                            ' "Bilagsnummer"
                                            sTxt = sTxt & Trim$(oPayment.VoucherNo) & ";"
                                            ' "Avstemt av"
                                            sTxt = sTxt & Replace(Replace(oPayment.MATCH_HowMatched, vbCr, ""), vbLf, "") & ";"
                                            ' "Beløpet gjelder"
                                            sMySQL = ""
                                            ' Freetexts are split in a single walk, so each text
                                            ' lands in exactly one of the two columns.
                                            sMyInvoicerefs = ""
                                            For Each oFreetext In oInvoice.Freetexts
                                                ' Freetexts with qualifier above 2 go to the last
                                                ' column, "PelnoVik melding". All others go to
                                                ' "Beløpet gjelder".
                                                If oFreetext.Qualifier > 2 Then
                                                    sMyInvoicerefs = sMyInvoicerefs & oFreetext.Text
                                                Else
                                                    sMySQL = sMySQL & oFreetext.Text
                                                End If
                                            Next oFreetext
                                            ' sMySQL holds only the "Beløpet gjelder" text and is
                                            ' not used for any query.
                                            sTxt = sTxt & sMySQL & ";"
                                            ' "PelnoVik melding"
                                            sTxt = sTxt & "'" & sMyInvoicerefs

                                            ' Line breaks are removed from MATCH_HowMatched above,
                                            ' so each invoice stays on one physical line.
                                            oFile.WriteLine(sTxt)

                                        End If ' If oInvoice.MATCH_Matched Then
                                    Next oInvoice
                                End If
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile
                ' The file is closed only after every file, batch and payment has been walked, so
                ' all matching invoices for the client go into this one file.
                oFile.Close()

                oFile = Nothing
                oFs = Nothing

                Galrator_CSV_Matched = True

            Else
                Galrator_CSV_Matched = False
                ' This message goes to the Catch below, which wraps it in a PaymentException.
                Throw New Exception("Angi navn for .csv eksportfil i Oppsettmenyen.")
            End If

        Catch ex As Exception

            ' Closes the stream when the failure happened after the file was opened, so the file
            ' is not left locked.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Stamps every payment with a fixed REF_Bank1 and adds a fixed freetext line to every invoice.
    ''' Each call adds another line, so running it twice duplicates the text.
    ''' </summary>
    Public Function TreatTeldafen_OCR(ByVal oBabelFiles As BabelFiles) As Boolean
        ' Add invoice-freetext
        Dim sGlobalMemo As String = ""
        Dim sMemoText As String
        Dim oFreeText As valdeNia.Freetext
        Dim bx As Boolean = False
        Dim sLine As String = ""

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.REF_Bank1 = "NTRFNONREF//OSL"
                        For Each oInvoice In oPayment.Invoices
                            ' Add("") creates the entry first, and its text is set on the next
                            ' line.
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = "DOM. INCOMING TRANSFER"
                        Next oInvoice
                    Next
                Next
            Next

            TreatTeldafen_OCR = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Builds REF_Bank1 from the first invoice's own reference and sets a fixed REF_Bank2 on every
    ''' payment.
    ''' </summary>
    Public Function TreatTeldafen_Return(ByVal oBabelFiles As BabelFiles) As Boolean
        Dim sGlobalMemo As String = ""
        Dim sMemoText As String
        Dim bx As Boolean = False
        Dim sLine As String = ""

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.Invoices.Count > 0 Then
                            ' For example, REF_Own " AB12 " gives "NLOCab12//". Payments with no
                            ' invoices keep their current REF_Bank1.
                            oPayment.REF_Bank1 = "NLOC" & Trim(oPayment.Invoices.Item(1).REF_Own).ToLower & "//"
                        End If
                        ' Assigned outside the invoice-count check, so it is set even on payments
                        ' with no invoices.
                        oPayment.REF_Bank2 = "905579451"

                    Next
                Next
            Next

            TreatTeldafen_Return = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Normalizes the own account and marks a payment as a transfer to its own account when any of
    ''' its invoices has STATEBANK_Code "98".
    ''' </summary>
    Public Function Treat_ISO20022_Syvadex(ByVal oBabelFiles As BabelFiles) As Boolean

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' remove leading zeros from own account
                        oPayment.I_Account = RemoveLeadingCharacters(oPayment.I_Account, "0")

                        ' A single invoice with code "98" is enough. Later invoices never reset
                        ' ToOwnAccount or PayCode.
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.STATEBANK_Code = "98" Then
                                oPayment.ToOwnAccount = True
                                oPayment.PayCode = "403"
                            End If
                        Next

                    Next
                Next
            Next

            Treat_ISO20022_Syvadex = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Prepares payments for a NACHA export by setting the account, the bank code, PayType "D" and
    ''' a new payment date.
    ''' </summary>
    Public Function Treat_Nacha_Syvadex(ByVal oBabelFiles As BabelFiles) As Boolean

        ' - change I_Account from 000xxxxxx to 99999999
        ' - BANK_I_SWIFTCode = DNBAUS33
        ' - betalingsdato +1

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        ' Replaces only 11-character accounts that start with "000". Accounts of
                        ' any other length are left as they are.
                        If Len(oPayment.I_Account) = 11 AndAlso oPayment.I_Account.Substring(0, 3) = "000" Then
                            oPayment.I_Account = "99999999"
                        End If

                        oPayment.BANK_I_SWIFTCode = "DNBAUS33"

                        oPayment.PayType = "D"

                        ' The new date is today plus one day, not the payment's old date plus one.
                        ' Every payment in the run gets the same date.
                        oPayment.DATE_Payment = DateToString(DateAdd(DateInterval.Day, 1, Date.Today()))

                    Next
                Next
            Next

            Treat_Nacha_Syvadex = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Sets the bank code and PayType "M" on every payment and clears the receiver's SWIFT code and
    ''' branch type.
    ''' </summary>
    Public Function Treat_ACHUS_Syvadex(ByVal oBabelFiles As BabelFiles) As Boolean

        ' - set btc-code from blank to M

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        oPayment.BANK_I_SWIFTCode = "DNBAUS33"
                        oPayment.PayType = "M"
                        ' The receiver's SWIFT code and branch type are cleared together, so no
                        ' branch information remains.
                        oPayment.BANK_SWIFTCode = ""
                        oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.NoBranchType

                    Next
                Next
            Next

            Treat_ACHUS_Syvadex = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Sets PayType "I" on every payment in the returned files.
    ''' </summary>
    Public Function Treat_ACHUS_Syvadex_Return(ByVal oBabelFiles As BabelFiles) As Boolean

        ' - set btc-code from blank to I

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        oPayment.PayType = "I"

                    Next
                Next
            Next

            Treat_ACHUS_Syvadex_Return = True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Sets PayType "I" on every payment. This routine has no Try, so any error reaches the caller
    ''' as is, not wrapped in a PaymentException.
    ''' </summary>
    Public Function Treat_ISO20022_Syvadex_Return(ByVal oBabelFiles As BabelFiles) As Boolean

        ' - set btc-code from blank to I

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    oPayment.PayType = "I"

                Next oPayment
            Next oBatch
        Next oBabelFile

        Treat_ISO20022_Syvadex_Return = True

    End Function

    ''' <summary>
    ''' Runs the "EVSAREL_FEIL" special report once when the file setup has a report numbered 3. It
    ''' returns True whether or not such a report exists or the run succeeds.
    ''' </summary>
    Public Function TreatEvsarelSpecialReport(ByVal oBabelFiles As BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        Dim oReport As valdeNia.Report
        Dim oBabelReport As valdeNia.BabelReport
        Dim fileno As Object
        Dim i As Integer

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice

        Try
            ' Find Report-class, used for reportnumbers etc;

            oFilesetup = oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID)
            ' Report indexes are 1-based. Only the first report with ReportNo 3 is used, because
            ' of the Exit For.
            For i = 1 To oFilesetup.Reports.Count
                If oFilesetup.Reports(i).ReportNo = 3 Then

                    oBabelReport = New valdeNia.BabelReport
                    oBabelReport.Special = "EVSAREL_FEIL"
                    oBabelReport.BabelFiles = oBabelFiles
                    oBabelReport.ReportOnSelectedItems = True
                    oBabelReport.VB_ReportTime = valdeNia.BabelFiles.ReportTime.Print_after_export

                    ' The report uses the whole BabelFiles set and the file setup's own ID, not
                    ' the parameter that was passed in.
                    If oBabelReport.RunReports(oFilesetup.FileSetup_ID) = False Then
                        i = 0
                    End If

                    ' Sets the wait cursor after the report run.
                    System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                    Exit For

                End If
            Next i

            TreatEvsarelSpecialReport = True

        Catch ex As Exception
            ' Any failure, including a missing file setup, is swallowed, and the routine only
            ' reports False.
            TreatEvsarelSpecialReport = False
        End Try

    End Function

    ''' <summary>
    ''' Moves the KID out of OCR payments into a visible freetext and changes their pay code. Only
    ''' payments for which IsOCR returns true are touched.
    ''' </summary>
    Public Function TreatEvsarelRedoOCR(ByVal oBabelFiles As BabelFiles) As Boolean
        ' Turn OCR-payments into paycode 601 and add the KID as freetext

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' For example, an invoice with Unique_Id "12345" ends up with pay code
                        ' 601, a freetext "KID: 12345" and an empty Unique_Id.
                        If IsOCR(oPayment.PayCode) Then
                            oPayment.PayCode = "601" 'KID
                            For Each oInvoice In oPayment.Invoices
                                oFreetext = oInvoice.Freetexts.Add("")
                                ' The KID is copied into the freetext before it is cleared on the
                                ' next line. Reversing these two steps would lose it.
                                oFreetext.Text = "KID: " & oInvoice.Unique_Id
                                oInvoice.Unique_Id = ""
                            Next
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

            TreatEvsarelRedoOCR = True

        Catch ex As Exception
            ' Errors are swallowed, so the tree may already be partly changed when False is
            ' returned.
            TreatEvsarelRedoOCR = False
        End Try

    End Function


End Module
