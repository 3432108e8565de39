' Applies customer-specific adjustments to imported payment sets, each routine walking files,
' batches, payments and invoices and rewriting pay codes, charge flags, references, account
' numbers or Exported flags in place. The routines are independent of one another and do not call
' each other. Each Treat_ routine returns True on completion and wraps any failure in a
' PaymentException, adding the current payment and input file name once a file has been reached.
' Treat_QuatetiaStructured also hands the whole set to TreatSpecial.TreatExtractKIDFromFreetext
' after its own pass. Zaltevo_CheckMatching is a standalone check over the final matches of a
' single payment.
Option Strict Off
Option Explicit On

Partial Module TreatDorvatra

    ''' <summary>
    ''' For files whose own profile marks the setup with ID sFileSetupID as FromAccountingSystem,
    ''' payments that IsEU_EEAPayment accepts get their charge flags switched from abroad to
    ''' domestic. sFileSetupID goes through CDbl, so a non-numeric value throws inside the Try and
    ''' comes out wrapped as a PaymentException.
    ''' </summary>
    Public Function Treat_ValrobexISO20022(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sFileSetupID As String) As Boolean

        Try

            For Each oBabelFile In oBabelFiles
                ' Don't include EDI export files;
                If oBabelFile.VB_Profile.FileSetups(CDbl(sFileSetupID)).FromAccountingSystem Then
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Payments that are not recognised keep whatever charge flags the
                            ' import gave them.
                            If IsEU_EEAPayment(oPayment, "", False) Then
                                oPayment.MON_ChargeMeAbroad = False
                                oPayment.MON_ChargeMeDomestic = True
                            End If
                        Next oPayment
                    Next oBatch
                End If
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
    ''' Marks payments as Exported, except on account 82000610174, where only payments whose PayCode
    ''' IsOCR accepts are marked. Non-OCR payments on that account are the only ones left unmarked.
    ''' </summary>
    Public Function Treat_DRADERA_Camt054(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean

        Try

            ' The result is set before the loops, so the function returns True whenever the loops
            ' finish; errors surface as exceptions, not as False.
            Treat_DRADERA_Camt054 = True
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        'Typical cases which we don't want to export
                        'Clearing accounts etc
                        If oPayment.I_Account = "82000610174" Then
                            If IsOCR(oPayment.PayCode) Then
                                oPayment.Exported = True
                            End If
                        Else
                            oPayment.Exported = True
                        End If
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

    End Function
    ''' <summary>
    ''' Runs two steps per batch. First it finds a contract number for the batch's account and
    ''' stores it in REF_Own, stopping with error 35023 if none is found. Then it tries to build a
    ''' KID from each payment's free text. Payments that yield a KID become paycode 510 and have
    ''' their free text removed. All others become paycode 601 and are flagged Exported along with
    ''' their invoices.
    ''' </summary>
    Public Function Treat_ValrobexGauda(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sMyString As String
        Dim sKID As String
        Dim lCounter As Integer
        Dim bOK As Boolean
        Dim sAvtaleID As String
        Dim bAvtaleIDFound As Boolean


        Try

            For Each oBabelFile In oBabelFiles
                ' The sender identity is cleared on every file, whether or not its batches later
                ' succeed.
                oBabelFile.IDENT_Sender = ""

                For Each oBatch In oBabelFile.Batches

                    'Set the contractId
                    sAvtaleID = ""
                    bAvtaleIDFound = False
                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                        For Each oClient In oFilesetup.Clients
                            For Each oaccount In oClient.Accounts
                                ' Only the first payment's I_Account is used, so the whole batch
                                ' gets the contract number of that one account.
                                If oaccount.Account = oBatch.Payments.Item(1).I_Account Then
                                    'Found the right account
                                    sAvtaleID = oaccount.ContractNo
                                    ' An account match with an empty ContractNo does not stop the
                                    ' search, so a later client or setup holding the same account
                                    ' can still supply one.
                                    If Len(sAvtaleID) > 0 Then
                                        bAvtaleIDFound = True
                                        Exit For
                                    End If
                                End If
                                If bAvtaleIDFound Then
                                    Exit For
                                End If
                            Next oaccount
                            ' Exit For leaves only the innermost loop, so the found flag is tested
                            ' again at client and file-setup level to stop all three loops.
                            If bAvtaleIDFound Then
                                Exit For
                            End If
                        Next oClient
                        If bAvtaleIDFound Then
                            Exit For
                        End If
                    Next oFilesetup

                    ' The exception thrown when no contract is found ends the whole call. Batches
                    ' already processed keep their changes, and later batches are left untouched.
                    If bAvtaleIDFound Then
                        oBatch.REF_Own = sAvtaleID
                    Else
                        'xnoerror
                        Throw New Exception("35023: Ingen avtale-ID oppgitt for konto: " & oBatch.Payments.Item(1).I_Account & "." & vbCrLf & "Kan ikke lage korrekt OCR-fil." & vbLf & "Oppgi dette under valget klienter i PelnoVik.")
                    End If

                    For Each oPayment In oBatch.Payments
                        bOK = False
                        sMyString = ""
                        ' Free text is gathered only when the payment has exactly one invoice.
                        ' Payments with none or several keep sMyString empty and fall to the
                        ' paycode 601 branch.
                        If oPayment.Invoices.Count = 1 Then
                            For Each oInvoice In oPayment.Invoices

                                sMyString = ""
                                For Each oFreeText In oInvoice.Freetexts
                                    'Must extract KID from FreeText
                                    If oFreeText.Text.Length > 6 Then
                                        If oFreeText.Text.Substring(0, 4) = "KID:" Then
                                            ' do nothing
                                        ElseIf oFreeText.Text.Substring(0, 6).ToUpper = "BELØP:" Then
                                            'Do nothing
                                        ElseIf oFreeText.Text.Substring(0, 7).ToUpper = "AMOUNT:" Then
                                            'do nothing
                                        Else
                                            sMyString = sMyString & oFreeText.Text
                                        End If
                                    Else
                                        sMyString = sMyString & oFreeText.Text
                                    End If
                                Next
                            Next

                        End If

                        ' XNET 05.02.2013
                        bOK = False
                        If Not EmptyString(sMyString) Then
                            ' The text must be over 25 characters and begin with "VÅR REF:" in any
                            ' case. Its last 12 characters, for example "123456789012", become
                            ' "00123456789012". These must all be digits, and AddCDV10digit then
                            ' appends one check digit, giving 15 characters.
                            If sMyString.Length > 25 Then
                                If sMyString.Substring(0, 8).ToUpper = "VÅR REF:" Then
                                    sKID = sMyString.Substring(sMyString.Length - 12, 12)
                                    ' Add zero instead of 1 as firstdigit;
                                    sKID = "00" & sKID
                                    If vbIsNumeric(sKID, "0123456789") Then
                                        sKID = sKID & AddCDV10digit(sKID)
                                        bOK = True
                                    End If
                                End If
                            End If
                        End If
                        If bOK Then
                            oPayment.PayCode = "510"
                            ' The KID goes to the first invoice only. This is enough because this
                            ' branch is reached only by single-invoice payments.
                            oPayment.Invoices(1).Unique_Id = sKID

                            For Each oInvoice In oPayment.Invoices
                                ' Free texts are removed by position from the last one down, so
                                ' earlier indexes stay valid after each Remove.
                                For lCounter = oInvoice.Freetexts.Count To 1 Step -1
                                    oInvoice.Freetexts.Remove(lCounter)
                                Next
                            Next
                            ' XNET - 14.01.2013
                            oPayment.REF_Own = RemoveCharacters(oPayment.REF_Own, "abcdefghijklmnopqrstuvwxyzæøåABCDEFGHIJKLMNOPQRSTUVWXYZÆØÅ,. :()-\/?*", False)
                            ' XNET - 11.01.2013
                            oPayment.REF_Bank1 = oPayment.REF_Own

                        Else
                            ' With Option Strict Off, the integer 601 is converted implicitly to
                            ' the PayCode type.
                            oPayment.PayCode = 601
                            oPayment.Exported = True
                            For Each oInvoice In oPayment.Invoices
                                'Mark all invoices with the new paycode (Readable) as exported
                                oInvoice.Exported = True
                            Next
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
            Return True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sets every payment's PayCode. The second assignment overwrites the first, so each payment
    ''' leaves with "610". Invoices are only read, not changed.
    ''' </summary>
    Public Function Treat_SelbeTraTeller(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        Dim sKID As String

        Try
            Treat_SelbeTraTeller = True
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        'Note: VB_Paytype is set to "I" during import. - 26.11.2012 - XNET
                        oPayment.PayCode = "629"
                        oPayment.PayCode = "610"
                        For Each oInvoice In oPayment.Invoices
                            sKID = oInvoice.Unique_Id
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

    End Function

    ''' <summary>
    ''' Trims each non-empty receiver account. If the trimmed value is exactly 11 characters,
    ''' CalculateIBAN replaces it with a Norwegian ("NO") IBAN. Other lengths, such as accounts
    ''' already in IBAN form, are left as they are.
    ''' </summary>
    Public Function Treat_AlterioSalary(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean
        '********* START PROPERTY SETTINGS **********************
        'Type = PAY or AP for Alterio Salary to SEB
        '****** END PROPERTY SETTINGS ***************************

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        '' XokNET 03.12.2012
                        If Not EmptyString(oPayment.E_Account) Then
                            If oPayment.E_Account.Trim.Length = 11 Then
                                oPayment.E_Account = CalculateIBAN(oPayment.E_Account.Trim, "NO")
                            End If
                        End If
                        '' XokNET 03.12.2012
                    Next oPayment
                Next oBatch
            Next oBabelFile
            Return True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function


    ''' <summary>
    ''' Runs two passes per batch. The first checks that every payment has paycode 629 and that
    ''' every invoice holds a structured reference. Only if the whole batch passes does the second
    ''' pass switch payments to 510 and move references into Unique_Id. Batches that fail are left
    ''' unchanged. TreatExtractKIDFromFreetext then runs over all files, whatever the outcome.
    ''' </summary>
    Public Function Treat_QuatetiaStructured(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oProfile As valdeNia.Profile) As Boolean
        Dim bOK As Boolean
        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' Check that only one of several payments has no invoice-info (OCR-line)
                    ' than OK.
                    bOK = True
                    For Each oPayment In oBatch.Payments
                        If oPayment.PayCode = "629" Then
                            ' An invoice passes with a 10-character Unique_Id accepted by
                            ' IsModulus10. Without a Unique_Id, it passes with a 10-character
                            ' InvoiceNo accepted by IsModulus10, or a 9-character InvoiceNo
                            ' starting "802". A payment with no invoices passes without any check.
                            For Each oInvoice In oPayment.Invoices
                                ' Must check Unique_Id or InvoiceNo;
                                ' Summerize all;
                                ' If no OCR or KID, than bOK = False and exit
                                ' If more than 1 OCR or KID than bOK = False and exit
                                If Not EmptyString(oInvoice.Unique_Id) Then
                                    ' 10 digits;
                                    If oInvoice.Unique_Id.Length = 10 Then
                                        If IsModulus10(oInvoice.Unique_Id) Then
                                            ' Considered as KID
                                        Else
                                            bOK = False
                                        End If
                                    Else
                                        bOK = False
                                    End If
                                Else
                                    If Not EmptyString(oInvoice.InvoiceNo) Then
                                        ' 10 digits;
                                        If oInvoice.InvoiceNo.Length = 10 Then
                                            If IsModulus10(oInvoice.InvoiceNo) Then
                                                ' Considered as KID
                                            Else
                                                bOK = False
                                            End If
                                            ' 9 digits -> FAKT+CDV;
                                        ElseIf oInvoice.InvoiceNo.Length = 9 Then
                                            If oInvoice.InvoiceNo.Substring(0, 3) = "802" Then
                                            Else
                                                bOK = False
                                            End If
                                        Else
                                            bOK = False
                                        End If
                                    Else
                                        bOK = False
                                    End If
                                End If
                            Next
                        Else
                            ' Only accept both 629 and 510 if 629
                            bOK = False
                        End If
                        ' Exit For leaves only the payment loop; the batch result is already
                        ' decided.
                        If bOK = False Then
                            ' no need to continue
                            Exit For
                        End If
                    Next oPayment

                    If bOK Then
                        For Each oPayment In oBatch.Payments
                            For Each oInvoice In oPayment.Invoices
                                ' An existing Unique_Id is kept as is; only the paycode changes.
                                If Not EmptyString(oInvoice.Unique_Id) Then
                                    ' kid:
                                    oPayment.PayCode = "510"
                                Else
                                    If Not EmptyString(oInvoice.InvoiceNo) Then
                                        If oInvoice.InvoiceNo.Length = 10 Then
                                            ' copy from invoiceNo to Unique_Id
                                            oInvoice.Unique_Id = oInvoice.InvoiceNo
                                            oInvoice.InvoiceNo = ""
                                        ElseIf oInvoice.InvoiceNo.Length = 9 Then
                                            ' Add CDV and copy to Unique_Id
                                            oInvoice.Unique_Id = oInvoice.InvoiceNo & AddCDV10digit(oInvoice.InvoiceNo)
                                            oInvoice.InvoiceNo = ""
                                        End If
                                        ' Any non-empty InvoiceNo sets 510. The first pass has
                                        ' already limited InvoiceNo to 9 or 10 characters, so the
                                        ' two cases above cover every invoice that reaches here.
                                        oPayment.PayCode = "510"
                                    Else
                                        'Should never come here
                                        bOK = False
                                    End If
                                End If
                            Next
                            ' check if all payments is calculated as KID;
                            If oPayment.PayCode <> "510" And oPayment.PayCode <> "629" Then
                            End If
                        Next
                    End If

                Next oBatch
            Next oBabelFile

            ' This call runs on every file, including batches rejected above.
            TreatSpecial.TreatExtractKIDFromFreetext(oBabelFiles, False, True, False, False)

            Return True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try

    End Function
    ''' <summary>
    ''' Returns False only when two final MultiReference matches carry different trimmed
    ''' MATCH_ClientNo values. Invoices that are not final, not MultiReference or have an empty
    ''' MATCH_ClientNo are ignored, so a payment with no such invoice returns True. Example: "A1"
    ''' and " A1 " give True, while "A1" and "B2" give False.
    ''' </summary>
    Friend Function Zaltevo_CheckMatching(ByRef oLocalPayment As valdeNia.Payment) As Boolean
        Dim sMultiFakt As String = ""
        Dim bIsAllMultiFakt As Boolean = True

        For Each oInvoice In oLocalPayment.Invoices
            If oInvoice.MATCH_Final Then
                If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MultiReference Then
                    If EmptyString(oInvoice.MATCH_ClientNo) Then
                        'ERROR
                    Else
                        ' The first non-empty MATCH_ClientNo becomes the reference that every
                        ' later one must equal.
                        If sMultiFakt = "" Then
                            sMultiFakt = oInvoice.MATCH_ClientNo.Trim
                        Else
                            If sMultiFakt = oInvoice.MATCH_ClientNo.Trim Then
                                'That is OK
                            Else
                                'Several different multi-invoiceNos
                                bIsAllMultiFakt = False
                                ' The first mismatch decides the result, so the loop stops there.
                                Exit For
                            End If
                        End If
                    End If
                End If
            End If
        Next oInvoice

        Return bIsAllMultiFakt

    End Function

End Module
