' These routines adjust an in-memory BabelFiles tree (file → batch → payment → invoice → freetext)
' in place, each tuned to one customer or format. Most use the same nested For Each walk. Any
' exception is rethrown as a PaymentException, which carries the current payment and input file
' name when oBabelFile is set. Treat_RemoveLBXACH_FromMT940 deletes payments and batches, so it
' walks those collections backwards by index and then renumbers the batches and their payments.
' Treat_BriretroIndustri changes accounts first and then passes the whole set to TreatISO20022.
Option Strict Off
Option Explicit On


Imports System.IO


Partial Module TreatZaldeVia
    ''' <summary>
    ''' For matched payments only, blanks the match data on final invoices. "X" or a "9999" prefix
    ''' clears both InvoiceNo and MATCH_ID. Other "15" IDs, except 1503, 1504 and 1507, are cleared
    ''' only when matched by virtual invoice number. Example: "99991234" clears both fields, while
    ''' "1510" matched by virtual invoice number also loses both.
    ''' </summary>
    Public Sub TreatSelmemexInnbetalingExport(ByVal oBabelFiles As valdeNia.BabelFiles)

        'Rearanging data in export file from Selmemex
        Dim bx As Boolean
        Dim sFreetext As String

        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                            For Each oInvoice In oPayment.Invoices

                                ' Invoices that are not final keep their match data whatever their
                                ' ID or match type.
                                If oInvoice.MATCH_Final Then
                                    If oInvoice.MATCH_ID = "X" Or Left$(oInvoice.MATCH_ID, 2) = "15" Or Left$(oInvoice.MATCH_ID, 4) = "9999" Then
                                        If Not oInvoice.MATCH_ID = "1503" And Not oInvoice.MATCH_ID = "1504" And Not oInvoice.MATCH_ID = "1507" Then
                                            If oInvoice.MATCH_ID = "X" Or Left$(oInvoice.MATCH_ID, 4) = "9999" Then
                                                oInvoice.InvoiceNo = ""
                                                oInvoice.MATCH_ID = ""
                                            End If
                                            If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.ByVirtualInvoiceNo Then
                                                oInvoice.InvoiceNo = ""
                                                oInvoice.MATCH_ID = ""
                                            End If
                                        End If
                                    End If
                                    ' This runs for every final invoice, including the exempt IDs
                                    ' and IDs outside the "X"/15/9999 test. For those, only
                                    ' MATCH_ID is cleared and InvoiceNo stays.
                                    If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.ByVirtualInvoiceNo Then
                                        oInvoice.MATCH_ID = ""
                                    End If
                                End If

                            Next oInvoice
                        End If

                    Next oPayment
                Next oBatch

            Next

        Catch ex As System.Exception

            ' oBabelFile and oPayment still hold the items the loops had reached when the failure
            ' happened, so the exception points at that payment and file.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Appends a formatted form of the payment's REF_Bank2 to a first freetext that reads exactly
    ''' "NATTSAFE". Example: REF_Bank2 "123456789" gives "NATTSAFE 123 45.67.2089". That is the
    ''' first 3 digits, then digits 4–5, 6–7 and 8–9, with "20" put before the last pair. Because
    ''' the match is exact, a second run leaves the already extended text alone.
    ''' </summary>
    Public Function Treat_SelmemexNattsafe(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sREF_Bank2 As String = ""
        ' Any exception is rethrown as a PaymentException; otherwise the function returns True.
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments

                        For Each oInvoice In oPayment.Invoices
                            ' Freetexts is indexed from 1 here. The Count check keeps Item(1) from
                            ' being read on an invoice without texts.
                            If oInvoice.Freetexts.Count > 0 Then
                                If oInvoice.Freetexts.Item(1).Text = "NATTSAFE" Then
                                    ' VB's And does not short-circuit, so both tests are always
                                    ' evaluated. A REF_Bank2 of Nothing would throw on .Length,
                                    ' and that exception is wrapped below.
                                    If oPayment.REF_Bank2.Length = 9 And IsNumeric(oPayment.REF_Bank2) Then
                                        sREF_Bank2 = oPayment.REF_Bank2
                                        oInvoice.Freetexts.Item(1).Text = oInvoice.Freetexts.Item(1).Text & " " & Left(sREF_Bank2, 3) & " " & Mid(sREF_Bank2, 4, 2) & "." & Mid(sREF_Bank2, 6, 2) & ".20" & Mid(sREF_Bank2, 8, 2)
                                    End If
                                End If
                            End If
                        Next 'invoice

                    Next 'payment
                Next 'batch
            Next 'file
        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return True

    End Function
    ''' <summary>
    ''' Turns GBP payments to a GB account into domestic sort-code payments. The test uses the
    ''' length of I_Account, not E_Account. Example: E_Account "GB00ABCD12345687654321" gets sort
    ''' code "123456" (characters 9–14) and account "87654321" (last 8 characters).
    ''' </summary>
    Public Function Treat_BeldevelBACS(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' New 23.01.2013 for US-BSSF - ISO outgoing

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' If any with currency GBP and prefix = BY GB
                        ' (and length of E_account = 12, 2 for countrycode and 10 for IBAN)
                        ' bank code = accounts 5 - 10, 6 digits
                        If Left$(oPayment.E_Account, 2) = "GB" And oPayment.MON_InvoiceCurrency = "GBP" And Len(oPayment.I_Account) = 8 Then

                            oPayment.PayType = "M"
                            oPayment.DnBNORTBIPayType = "ACH"
                            oPayment.BANK_BranchNo = Mid$(oPayment.E_Account, 9, 6)
                            oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SortCode
                            oPayment.E_Account = Right$(oPayment.E_Account, 8)
                            oPayment.BANK_AccountCountryCode = "GB"
                            ' The BIC is blanked, so the only bank identification left is the sort
                            ' code with branch type SortCode.
                            oPayment.BANK_SWIFTCode = ""
                        End If
                    Next

                Next
            Next

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return True

    End Function
    ''' <summary>
    ''' Works in passes. First it trims doubled ACH invoices and drops paycode 660 payments, and 661
    ''' payments whose first freetext contains "CHR". Then it removes empty batches and renumbers
    ''' batches and payments. Last, it joins digits split by spaces in every freetext.
    ''' </summary>
    Public Function Treat_RemoveLBXACH_FromMT940(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' Remove payments based on norwegian ACH transaction type in MT940 (pc:660, maken. RMR uten innbetaling)
        Dim iBabelCounter As Long
        Dim iInvoiceCounter As Integer
        Dim nInvoicesAmount As Double
        Dim sText As String
        Dim sText2 As String

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' The loop runs backwards so that Remove only shifts payments with higher
                    ' indices, which have already been visited.
                    For iBabelCounter = oBatch.Payments.Count To 1 Step -1
                        If oBatch.Payments.Item(iBabelCounter).DnBNORTBIPayType = "ACH" Then
                            ' Find out if doublebilled invoice (ACH-transactions from ZenmeTro
                            If oBatch.Payments.Item(iBabelCounter).Invoices.Count > 1 Then
                                ' Invoice 1 is compared with the sum of invoices 2..n. Example:
                                ' 500 against 200 + 300 matches, so invoice 1 is removed and
                                ' PayCode becomes 629. The Double comparison is exact, so any
                                ' rounding difference keeps the invoice.
                                If oBatch.Payments.Item(iBabelCounter).Invoices.Item(2).Extra1 = "RMR" Then
                                    oPayment = oBatch.Payments.Item(iBabelCounter)
                                    nInvoicesAmount = 0
                                    For iInvoiceCounter = 2 To oPayment.Invoices.Count
                                        nInvoicesAmount = nInvoicesAmount + oPayment.Invoices.Item(iInvoiceCounter).MON_InvoiceAmount
                                    Next iInvoiceCounter
                                    ' Remove "extra"-invoice if total amounts equals
                                    If nInvoicesAmount = oPayment.Invoices.Item(1).MON_InvoiceAmount Then
                                        oPayment.Invoices.Remove(1)
                                        ' Set paycode to avoid double betaling-message later
                                        oPayment.PayCode = "629"
                                    End If
                                End If
                            End If
                        End If
                        ' ACH and LBX payments are always kept. Only the ElseIf branches remove
                        ' anything, and nothing reads the removed index again in the same pass.
                        If oBatch.Payments.Item(iBabelCounter).DnBNORTBIPayType = "ACH" Or oBatch.Payments.Item(iBabelCounter).DnBNORTBIPayType = "LBX" Then
                            ' OK, keep ACH-creditactions
                        ElseIf oBatch.Payments.Item(iBabelCounter).PayCode = "660" Then
                            ' remove all other ACH-payments in MT940
                            oBatch.Payments.Remove(iBabelCounter)
                        ElseIf oBatch.Payments.Item(iBabelCounter).PayCode = "661" Then
                            ' A 661 payment is assumed to have at least one invoice, and is
                            ' removed only when its first freetext contains "CHR".
                            If oBatch.Payments.Item(iBabelCounter).Invoices.Item(1).Freetexts.Count > 0 Then
                                If InStr(oBatch.Payments.Item(iBabelCounter).Invoices.Item(1).Freetexts.Item(1).Text, "CHR") > 0 Then
                                    oBatch.Payments.Remove(iBabelCounter)
                                End If
                            End If
                        End If

                    Next iBabelCounter
                Next oBatch
            Next oBabelFile

            ' Remove empty Batches
            For Each oBabelFile In oBabelFiles
                ' iInvoiceCounter is reused here as a batch index. It counts down for the same
                ' reason as the payment loop above.
                For iInvoiceCounter = oBabelFile.Batches.Count To 1 Step -1
                    If oBabelFile.Batches(iInvoiceCounter).Payments.Count = 0 Then
                        oBabelFile.Batches.Remove(iInvoiceCounter)
                    End If
                Next iInvoiceCounter
            Next oBabelFile

            ' ReIndex Batches
            For Each oBabelFile In oBabelFiles
                ' After removals, batches are numbered again from 1 for each file, and
                ' ReIndexPayments is called so payment indices have no gaps.
                iInvoiceCounter = 0
                For Each oBatch In oBabelFile.Batches
                    iInvoiceCounter = iInvoiceCounter + 1
                    oBatch.Index = iInvoiceCounter
                    oBatch.ReIndexPayments()

                Next
            Next

            ' XNET 27.07.2011 BUG
            ' Remove extra "negativt sign" in middle of texts
            sText = ""
            sText2 = ""

            ' Every freetext in the remaining data is scanned. A space is dropped when the
            ' characters on both sides are each a digit or "-".
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' 25.01.2016 - Added next row, because sTretext.Substring crashed if sText empty:
                            For Each oFreeText In oInvoice.Freetexts
                                ' sText2 is reset for each freetext. Otherwise a text with nothing
                                ' to change would be overwritten by the result from the previous
                                ' text.
                                sText2 = ""
                                If Not EmptyString(oFreeText.Text) Then
                                    sText = oFreeText.Text
                                    sText2 = ""
                                    ' Substring is zero-based. Running from Length - 2 down to 1 keeps
                                    ' both neighbours (index - 1 and + 1) inside the text, so
                                    ' texts shorter than 3 characters are never changed. Example:
                                    ' "12 34" becomes "1234", and "- 5" becomes "-5".
                                    For iBabelCounter = sText.Length - 2 To 1 Step -1
                                        ' Walking down means a Remove only shifts characters
                                        ' already checked, so later indices stay valid. Example:
                                        ' "1 - 2" first becomes "1 -2" and then "1-2".
                                        If sText.Substring(iBabelCounter, 1) = " " Then
                                            ' found a space
                                            If IsNumeric(sText.Substring(iBabelCounter - 1, 1)) Or sText.Substring(iBabelCounter - 1, 1) = "-" Then
                                                ' the previous character is a number or a negative sign
                                                If IsNumeric(sText.Substring(iBabelCounter + 1, 1)) Or sText.Substring(iBabelCounter + 1, 1) = "-" Then
                                                    ' the next character is a number or a negative sign
                                                    sText2 = sText.Remove(iBabelCounter, 1)
                                                    sText = sText2
                                                End If
                                            End If
                                        End If
                                    Next iBabelCounter
                                End If
                                ' The text is written back only when at least one space was
                                ' removed.
                                If Not EmptyString(sText2) Then
                                    oFreeText.Text = sText2
                                End If
                            Next oFreeText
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

        Return True

    End Function
    ''' <summary>
    ''' For status "00" payments to one of the three listed receiving accounts, I_Account is
    ''' replaced by the USD or EUR account. Other currencies keep their account. TreatISO20022 then
    ''' runs on the whole set and sees the replaced accounts.
    ''' </summary>
    Public Function Treat_BriretroIndustri(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFilesetup_ID As Integer) As Boolean
        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.StatusCode = "00" Then
                            'NB! Forhåpentlig kan dette være riktig NO
                            If oPayment.I_Account = "70500642198" Or oPayment.I_Account = "NO7670500642198" Or oPayment.I_Account = "NO4115062964984" Then
                                If oPayment.MON_InvoiceCurrency = "USD" Then
                                    oPayment.I_Account = "12500544153"
                                End If
                                ' Two separate Ifs are used, but a payment has one currency, so at
                                ' most one replacement applies.
                                If oPayment.MON_InvoiceCurrency = "EUR" Then
                                    oPayment.I_Account = "50150447620"
                                End If
                            End If
                        Else
                        End If
                    Next
                Next
            Next
            ' 25.08.2011
            ' BUG treatSpecial + new in treatisp20022 to remove first transaction in batch
            Call TreatISO20022(oBabelFiles, iFilesetup_ID, True)
        Catch ex As Exception
            ' Exceptions thrown inside TreatISO20022 also arrive here and are wrapped in a new
            ' PaymentException.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Runs the same space-joining pass as the last pass of Treat_RemoveLBXACH_FromMT940, on every
    ''' freetext. Example: "Sum 10 -20" becomes "Sum 10-20". The space after "Sum" stays because "m"
    ''' is neither a digit nor "-".
    ''' </summary>
    Public Function Treat_ZalriTecInc(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sText As String = ""
        Dim sText2 As String = ""
        Dim iBabelCounter As Long

        Try

            'XNET 11.08.2011
            ' Remove extra "negativt sign" in middle of texts
            sText = ""
            sText2 = ""

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            For Each oFreeText In oInvoice.Freetexts
                                ' The reset for each text stops a previous result from being
                                ' written into an unchanged text.
                                sText2 = ""
                                If Not EmptyString(oFreeText.Text) Then
                                    sText = oFreeText.Text
                                    sText2 = ""
                                    ' The loop runs from Length - 2 down to 1, so a text of 2
                                    ' characters or fewer never enters it. Every Substring call
                                    ' stays inside the current, possibly shortened, text.
                                    For iBabelCounter = sText.Length - 2 To 1 Step -1
                                        If sText.Substring(iBabelCounter, 1) = " " Then
                                            ' found a space
                                            If IsNumeric(sText.Substring(iBabelCounter - 1, 1)) Or sText.Substring(iBabelCounter - 1, 1) = "-" Then
                                                ' the previous character is a number or a negative sign
                                                If IsNumeric(sText.Substring(iBabelCounter + 1, 1)) Or sText.Substring(iBabelCounter + 1, 1) = "-" Then
                                                    ' the next character is a number or a negative sign
                                                    sText2 = sText.Remove(iBabelCounter, 1)
                                                    sText = sText2
                                                End If
                                            End If
                                        End If
                                    Next iBabelCounter
                                End If
                                ' An empty sText2 means no space was removed, so the original text
                                ' is kept.
                                If Not EmptyString(sText2) Then
                                    oFreeText.Text = sText2
                                End If
                            Next oFreeText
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

        Return True

    End Function
    ''' <summary>
    ''' For each invoice, InvoiceNo is set from the value RemoveLeadingCharacters returns for
    ''' Unique_Id with "0". IDs whose original starts with eight zeros are then cut to 8 characters
    ''' and given PayCode 515. Format 1 also moves the payment date, and PayCode 611 becomes 670.
    ''' </summary>
    Public Function Treat_Welrario_Autogiro(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        Dim sInvNo As String
        Dim sDueDate As String
        Dim bFound As Boolean
        Dim oaccount As valdeNia.Account
        Dim oclient As valdeNia.Client
        Dim oProfile As valdeNia.Profile
        Dim sTmpClientNumber As String
        Dim oFilesetups As valdeNia.FileSetups
        Dim oFilesetup As valdeNia.FileSetup
        Dim lLength As Long
        Dim iCounter As Integer
        Dim bOK As Boolean
        Dim sKID As String
        Dim sOldPKS As String
        Dim sShortKID As String
        Dim iCheckdigitCounter As Integer
        Dim bFoundPayment As Boolean
        Dim sAccountUsedInMatching As String
        Dim bDebugmodeOn As Boolean
        Dim oFromAccountAccount As valdeNia.Account
        Dim sMessage As String
        Dim iLengthFromSetup As Integer
        Dim sUnique_ID As String
        Dim sLeftHand As String
        Dim sRightHand As String
        Dim sTempREF As String
        Dim iLenRef_Bank1 As Integer
        Dim sInstructionCode As String
        Dim nTotalInvoiceAmount As Double
        Dim nContractAmount As Double
        Dim sVirtualAccount As String
        Dim sAVS_ID As String
        Dim dContractEndDate As Date
        Dim dDueDate As Date
        Dim iAcceptableDays As Integer
        Dim dPaymentDate As Date
        Dim nAmount As Double
        Dim bUsePaymentDateAsMatchDate As Boolean
        Dim bUsePaymentDateOnlyAsMatchDate As Boolean
        Dim sParts() As String

        ' The file setup is read before the Try, so a failure here is not wrapped in a
        ' PaymentException.
        oFilesetup = oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID)
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' The original ID is kept because the eight-zero test below must look
                            ' at the value before it is changed.
                            sUnique_ID = oInvoice.Unique_Id
                            oInvoice.Unique_Id = RemoveLeadingCharacters(oInvoice.Unique_Id, "0")

                            oInvoice.InvoiceNo = oInvoice.Unique_Id
                            ' The length guard stops Substring(0, 8) from throwing on IDs shorter
                            ' than 8 characters.
                            If sUnique_ID.Length >= 8 Then
                                If sUnique_ID.Substring(0, 8) = "00000000" Then
                                    ' Example: if the changed ID is "1234567890", Unique_Id
                                    ' becomes "34567890", while InvoiceNo keeps all ten digits.
                                    oInvoice.Unique_Id = Right(oInvoice.Unique_Id, 8)
                                    oPayment.PayCode = "515"
                                End If
                            End If
                            ' The date is set inside the invoice loop, so it is written once per
                            ' invoice but always to the same value. It is the 28th of the month in
                            ' which the code runs. Option Strict Off lets the string "28" pass as
                            ' the day.
                            If oFilesetup.Format_ID = 1 Then
                                ' Change duedate for Welrario PBS
                                oPayment.DATE_Payment = DateToString(DateSerial(Year(Now), Month(Now), "28"))

                            End If
                            ' Once the first invoice has changed 611 to 670, this test does
                            ' nothing for later invoices. A 515 set just above is never changed by
                            ' it.
                            If oPayment.PayCode = "611" Then
                                oPayment.PayCode = "670"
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

        Return True

    End Function

End Module
