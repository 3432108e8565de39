' Prepares payment data for special reports and for export. The three report-950 functions follow
' one sequence: mark matching payments and invoices with ToSpecialReport, set the report's heading
' and detail level, set the caller's report references to Nothing, and then clear the flags again.
' The variants differ only in their selection rules: inkasso codes in MyField, a KID prefix on
' MATCH_ID, or an amount threshold. TreatZalnoTor only sets sort keys on each file. TreatTorviLor
' rebuilds the files into one payment per invoice and moves every payment into the first batch of
' the first file. It then gives each batch a contract number based on the receiving account.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.IO
Imports Scripting
Imports System.Linq
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module TreatSpecial

    ''' <summary>
    ''' Returns True when every pass completes. Any runtime error jumps to err_Renamed and returns
    ''' False, leaving whatever flags were already set in place.
    ''' </summary>
    Function TreatGalratorSpecialReport950(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oBabelReport As valdeNia.BabelReport, ByRef oReport As valdeNia.Report, ByRef oClient As valdeNia.Client) As Boolean
        Dim sFilename As String
        Dim sPrefix As String
        Dim sTmp As String

        On Error GoTo err_Renamed

        '
        ' Galrator's report 950 is expanded to cover inkassos also
        ' Set all matched inkasso posts (R or T in MyField), except those on the special accounts,
        ' to tospecialreport
        '
        For Each oBabelFile In oBabelFiles
            ' Marking needs four conditions: the payment is matched, its E_Account is not one of
            ' the three literal accounts, it was received on the client's first account, and an
            ' invoice carries an inkasso code.
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                        If oPayment.E_Account <> "70160501217" And oPayment.E_Account <> "50790604692" And oPayment.E_Account <> "90011333434" Then
                            If oPayment.I_Account = oClient.Accounts.Item(1).Account Then
                                For Each oInvoice In oPayment.Invoices
                                    ' An invoice qualifies when xDelim's first "-" part of MyField
                                    ' is "R" or its second part is "T". A matching invoice also
                                    ' flags its payment, but the payment's other invoices stay
                                    ' unflagged.
                                    If xDelim(oInvoice.MyField, "-", 1, "", "", "") = "R" _
                                    Or xDelim(oInvoice.MyField, "-", 2, "", "", "") = "T" Then
                                        oPayment.ToSpecialReport = True
                                        oInvoice.ToSpecialReport = True
                                    End If

                                Next oInvoice
                            End If
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' Change filename and mailreceivers
        oReport.Heading = "Inkassoinnbetalinger"
        ' The current export name is kept so it can be written back once the report settings below
        ' are done.
        sFilename = oReport.ExportFilename
        If Len(oReport.ExportType) > 0 Then
            sPrefix = oReport.ExportFilename
            ' The name is built from everything up to the last backslash, then heading, client
            ' number, a date/time token and the export type. For example, "C:\Rep\x.pdf" with
            ' ClientNo "12" and type "pdf" gives "C:\Rep\Inkassoinnbetalinger_12_%YMD_hms%.pdf".
            ' With no backslash, InStrRev gives 0 and the folder part is empty.
            sTmp = Left$(sPrefix, InStrRev(sPrefix, "\")) & oReport.Heading & "_" & oClient.ClientNo & "_" & "%YMD_hms%" & "." & oReport.ExportType
            sPrefix = ReplaceDateTimeStamp(sTmp, False)
            ' The "£" and "§§§" placeholders are filled with the client's name and number after
            ' the date/time token has been handled.
            sPrefix = Replace(sPrefix, "£", oClient.Name)
            sPrefix = Replace(sPrefix, "§§§", oClient.ClientNo)
            oReport.ExportFilename = sPrefix
        End If
        oReport.DetailLevel = 1
        oReport.ExportFilename = sFilename

        ' Both parameters are ByRef, so the caller's own variables are cleared here as well.
        oBabelReport = Nothing
        oReport = Nothing

        ' The clearing pass uses the same matched, excluded-account and MyField tests as the
        ' marking pass, but it has no first-account test. Inkasso invoices on any receiving
        ' account are reset to False.
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                        If oPayment.E_Account <> "70160501217" And oPayment.E_Account <> "50790604692" And oPayment.E_Account <> "90011333434" Then
                            For Each oInvoice In oPayment.Invoices
                                If xDelim(oInvoice.MyField, "-", 1, "", "", "") = "R" _
                                Or xDelim(oInvoice.MyField, "-", 2, "", "", "") = "T" Then
                                    oPayment.ToSpecialReport = False
                                    oInvoice.ToSpecialReport = False
                                End If

                            Next oInvoice
                        End If
                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatGalratorSpecialReport950 = True

        Exit Function

err_Renamed:

        TreatGalratorSpecialReport950 = False

    End Function
    ''' <summary>
    ''' Every invoice whose MATCH_ID starts with sStartOfKID is flagged, and so is every other
    ''' invoice of the same payment. An empty sStartOfKID gives Left$ of length 0, which equals "",
    ''' so every invoice on the client's first account qualifies.
    ''' </summary>
    Function TreatGalratorSpecialReport950_KIDXXXX(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oBabelReport As valdeNia.BabelReport, ByRef oReport As valdeNia.Report, ByRef oClient As valdeNia.Client, ByRef sStartOfKID As String) As Boolean
        Dim sFilename As String
        Dim sPrefix As String
        Dim sTmp As String
        Dim bPostIt As Boolean

        On Error GoTo err_Renamed

        '
        ' Galrator's report 950 is expanded to cover a range of KIDs 
        ' Set all posts with invoices with KIDXXXX to SpecialReport
        '
        ' For Startofkid send parameter from FormSetupPelnoVikReports
        '
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    bPostIt = False
                    ' Unlike the other 950 variants, marking here does not look at the match
                    ' status or the excluded accounts. Only the receiving account and the KID
                    ' prefix count.
                    If oPayment.I_Account = oClient.Accounts.Item(1).Account Then
                        For Each oInvoice In oPayment.Invoices
                            If Left$(oInvoice.MATCH_ID, Len(sStartOfKID)) = sStartOfKID Then
                                ' Unique_Id takes the MATCH_ID value for each invoice that matches
                                ' the prefix.
                                oInvoice.Unique_Id = oInvoice.MATCH_ID
                                oPayment.ToSpecialReport = True
                                oInvoice.ToSpecialReport = True
                                bPostIt = True
                            End If
                        Next oInvoice
                        ' bPostIt is reset for each payment. Once any invoice matches, this second
                        ' loop flags all the payment's invoices, not just the matching ones.
                        If bPostIt Then
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.ToSpecialReport = True
                            Next oInvoice
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' Change filename and mailreceivers
        oReport.Heading = "SpesialKID " & sStartOfKID
        sFilename = oReport.ExportFilename
        If Len(oReport.ExportType) > 0 Then
            sPrefix = oReport.ExportFilename
            sTmp = Left$(sPrefix, InStrRev(sPrefix, "\")) & oReport.Heading & "_" & oClient.ClientNo & "_" & "%YMD_hms%" & "." & oReport.ExportType
            sPrefix = ReplaceDateTimeStamp(sTmp, False)
            sPrefix = Replace(sPrefix, "£", oClient.Name)
            sPrefix = Replace(sPrefix, "§§§", oClient.ClientNo)
            oReport.ExportFilename = sPrefix
        End If
        oReport.DetailLevel = 1
        oReport.ExportFilename = sFilename

        oBabelReport = Nothing
        oReport = Nothing

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Clearing visits matched payments and payments on the client's first account.
                    ' When an invoice has the prefix, all invoices of the payment are cleared.
                    bPostIt = False
                    If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Or oPayment.I_Account = oClient.Accounts.Item(1).Account Then
                        For Each oInvoice In oPayment.Invoices
                            If Left$(oInvoice.MATCH_ID, Len(sStartOfKID)) = sStartOfKID Then
                                oPayment.ToSpecialReport = False
                                oInvoice.ToSpecialReport = False
                                bPostIt = True
                            End If
                        Next oInvoice
                        If bPostIt Then
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.ToSpecialReport = False
                            Next oInvoice
                        End If
                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatGalratorSpecialReport950_KIDXXXX = True

        Exit Function

err_Renamed:

        TreatGalratorSpecialReport950_KIDXXXX = False

    End Function
    ''' <summary>
    ''' A payment is selected when it is not on an excluded E_Account, was received on the client's
    ''' first account, is not autogiro, and has an amount above the threshold. Each invoice of a
    ''' selected payment is flagged and may get an extra borrower-name freetext.
    ''' </summary>
    Function TreatGalratorSpecialReport950_Over300k(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oBabelReport As valdeNia.BabelReport, ByRef oReport As valdeNia.Report, ByRef oClient As valdeNia.Client) As Boolean
        Dim sFilename As String
        Dim sPrefix As String
        Dim sTmp As String

        On Error GoTo err_Renamed

        '
        ' Galrator's report 950 is expanded to contain all payments over 300.000,-
        ' Set all posts on Non AutoGiro Payments over that amount to SpecialReport
        ' Add the borrower's name as an extra Freetext
        ' 16.10.2015 - Do not include postings from the specialaccounts!
        '
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.E_Account <> "70160501217" And oPayment.E_Account <> "50790604692" And oPayment.E_Account <> "90011333434" Then
                        If oPayment.I_Account = oClient.Accounts.Item(1).Account Then
                            If Not IsAutogiro(oPayment.PayCode) Then
                                ' The literal is 100 times the 300 000 named in the heading, and
                                ' it is compared with MON_InvoiceAmount as stored. An amount
                                ' exactly equal to the literal falls to the Else branch and is
                                ' unflagged.
                                If oPayment.MON_InvoiceAmount > 30000000 Then
                                    For Each oInvoice In oPayment.Invoices
                                        oPayment.ToSpecialReport = True
                                        oInvoice.ToSpecialReport = True
                                        ' A new freetext is added on every run, so running the
                                        ' function twice on the same data adds the borrower line
                                        ' twice.
                                        If Not EmptyString(oInvoice.MATCH_ERPName) Then
                                            oFreeText = oInvoice.Freetexts.Add("")
                                            oFreeText.Text = "Låntaker: " & Trim$(oInvoice.MATCH_ERPName)
                                        End If
                                    Next oInvoice
                                Else
                                    For Each oInvoice In oPayment.Invoices
                                        oPayment.ToSpecialReport = False
                                        oInvoice.ToSpecialReport = False
                                    Next oInvoice
                                End If
                            End If
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' Change filename and mailreceivers
        oReport.Heading = "Betalinger over 300 000"
        sFilename = oReport.ExportFilename
        If Len(oReport.ExportType) > 0 Then
            sPrefix = oReport.ExportFilename
            ' Unlike the other variants, the client number is not part of this file name. The
            ' "§§§" placeholder is still replaced in case the remaining path contains it.
            sTmp = Left$(sPrefix, InStrRev(sPrefix, "\")) & oReport.Heading & "_" & "%YMD_hms%" & "." & oReport.ExportType
            sPrefix = ReplaceDateTimeStamp(sTmp, False)
            sPrefix = Replace(sPrefix, "£", oClient.Name)
            sPrefix = Replace(sPrefix, "§§§", oClient.ClientNo)
            oReport.ExportFilename = sPrefix
        End If
        oReport.DetailLevel = 1
        oReport.ReportNo = "504"
        oReport.ReportNo = "950"
        oReport.ExportFilename = sFilename

        oBabelReport = Nothing
        oReport = Nothing

        ' This clearing pass has no conditions: every payment and invoice in all files is reset to
        ' False.
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    For Each oInvoice In oPayment.Invoices
                        oPayment.ToSpecialReport = False
                        oInvoice.ToSpecialReport = False
                    Next oInvoice
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatGalratorSpecialReport950_Over300k = True

        Exit Function

err_Renamed:

        TreatGalratorSpecialReport950_Over300k = False

    End Function

   
    
    ''' <summary>
    ''' Sets account, payment date and invoice amount as the three sort keys, in that order of
    ''' priority, and calls SortPayment on each file. An error in any file stops the loop and
    ''' returns False.
    ''' </summary>
    Function TreatZalnoTor(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        '23.10.2015
        'Sortering på konto, innbetalingsdato og beløp
        On Error GoTo err_Renamed
        For Each oBabelFile In oBabelFiles
            With oBabelFile
                .SortCriteria1 = "VB_I_Account"
                .SortCriteria2 = "DATE_Payment"
                .SortCriteria3 = "MON_InvoiceAmount"
                .SortPayment(False)
            End With
        Next

        TreatZalnoTor = True

        Exit Function

err_Renamed:

        TreatZalnoTor = False

    End Function

    ''' <summary>
    ''' Runs in four steps, and their order matters. First, payments are split so each invoice has
    ''' its own payment. Next, each payment is cut down to its own invoice and its amounts are set.
    ''' Then all files and batches are merged into one batch. Last, batch contract numbers are found
    ''' by receiving account. There is no error handler, so runtime errors pass to the caller.
    ''' </summary>
    Function TreatTorviLor(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short) As Boolean

        Dim i As Short
        Dim q As Short
        Dim oNewPayment As valdeNia.Payment
        Dim oFilesetup As valdeNia.FileSetup
        Dim sOldI_Account As String
        Dim lCounter As Double
        Dim lNoOfInvoices As Short
        Dim bConvertToBack As Boolean

        'First copy each payment, so that every invoice will get a payment of its own
        '*****************************************************************************
        '*****************************************************************************
        '*****************************************************************************
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                ' Despite its name, this holds the batch's original payment count. Fixing the loop
                ' bound here means the copies appended below are not split again.
                lNoOfInvoices = oBatch.Payments.Count

                For i = 1 To lNoOfInvoices

                    oPayment = oBatch.Payments.Item(i)
                    ' A payment with three invoices keeps VoucherNo "1" itself and gets copies
                    ' with VoucherNo "2" and "3". Each copy holds the full invoice list until the
                    ' next step trims it. A payment with no invoices never gets the "AddedPayment"
                    ' status.
                    For q = 1 To oPayment.Invoices.Count
                        If q > 1 Then
                            oNewPayment = New valdeNia.Payment
                            Call CopyPaymentObject(oPayment, oNewPayment, -1)
                            oNewPayment.VoucherNo = CStr(q)
                            oNewPayment.StatusText = "AddedPayment"
                            oNewPayment = oBatch.Payments.VB_AddWithObject(oNewPayment)
                        Else
                            oPayment.VoucherNo = CStr(q)
                            oPayment.StatusText = "AddedPayment"
                        End If
                    Next q

                Next i

            Next oBatch
        Next oBabelFile

        'Then keep only the invoice given by VoucherNo in each payment
        '*****************************************************************************
        '*****************************************************************************
        '*****************************************************************************
        For Each oBabelFile In oBabelFiles
            'New idée 05.01.2015
            'Can't have Ident_Sender and ID in the same file
            'Must have File_ID
            oBabelFile.File_id = VB6.Format(Today, "ddmm") & Right$(VB6.Format(TimeOfDay, "hhmm"), 3)

            For Each oBatch In oBabelFile.Batches
                ''Must have Batch_ID
                oBatch.Batch_ID = VB6.Format(Today, "ddmm") & Right$(VB6.Format(TimeOfDay, "hhmm"), 3)

                For Each oPayment In oBatch.Payments
                    ' Only payments with no invoices reach this message, since every other payment
                    ' was given the status in the first step. The answer to the message is ignored
                    ' and the loop continues.
                    If oPayment.StatusText <> "AddedPayment" Then
                        MsgBox("Error when extracting paymentinfo! " & vbCrLf & oPayment.E_Name, MsgBoxStyle.OkCancel, "TorviLor")
                    Else
                        lNoOfInvoices = oPayment.Invoices.Count
                        ' Invoices are removed from the highest index down, so lower indices stay
                        ' valid. When i reaches the VoucherNo invoice, only the higher invoices
                        ' are gone, so Item(i) still points to it. The lower ones are removed on
                        ' later passes.
                        For i = lNoOfInvoices To 1 Step -1

                            ' With Option Strict Off, the string VoucherNo is converted for this
                            ' numeric comparison.
                            If i <> oPayment.VoucherNo Then
                                'Remove unwanted invoices (saved as subcode in Payment.VoucherNo
                                oPayment.Invoices.Remove((i))
                            Else
                                ' The statement text is the invoice number with surrounding spaces
                                ' and leading zeros removed.
                                oPayment.Text_E_Statement = Trim$(oPayment.Invoices.Item(i).InvoiceNo)
                                oPayment.Text_E_Statement = RemoveLeadingCharacters(oPayment.Text_E_Statement, "0")
                                oPayment.MON_InvoiceAmount = oPayment.Invoices.Item(i).MON_InvoiceAmount
                                ' For a negative invoice, the payment is marked Cancel with pay
                                ' code 611 and its amounts are made positive. The invoice number
                                ' goes to REF_Bank1 and REF_Own is emptied. The inversion loop
                                ' also covers lower-indexed invoices that are still present, but
                                ' those are removed afterwards.
                                If oPayment.MON_InvoiceAmount < 0 Then 'Negative amounts - invert and use 611
                                    oPayment.Cancel = True
                                    oPayment.PayCode = "611"
                                    oPayment.REF_Bank1 = RemoveLeadingCharacters(Trim$(oPayment.Invoices.Item(i).InvoiceNo), "0")
                                    oPayment.REF_Own = ""
                                    'Convert all amounts to positive amounts
                                    oPayment.MON_InvoiceAmount = oPayment.MON_InvoiceAmount * -1
                                    oPayment.MON_TransferredAmount = oPayment.MON_TransferredAmount * -1
                                    For Each oInvoice In oPayment.Invoices
                                        oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount * -1
                                        oInvoice.MON_TransferredAmount = oInvoice.MON_TransferredAmount * -1
                                        ' Each invoice's Unique_Id is set to its REF_Own. REF_Own
                                        ' is emptied only at payment level above.
                                        oInvoice.Unique_Id = oInvoice.REF_Own
                                    Next
                                Else
                                    ' Zero and positive amounts get pay code 250 with PayType "M".
                                    oPayment.PayCode = "250"
                                    oPayment.PayType = "M"
                                End If
                            End If
                        Next i
                    End If
                Next oPayment

            Next oBatch
        Next oBabelFile
        'Then collect all batches in the first file
        If oBabelFiles.Count > 1 Then
            ' Batch objects from files 2 and above are added to the first file. The extra files
            ' are then removed from the end backwards, so lower indices stay valid.
            oBabelFile = oBabelFiles.Item(1)
            For i = 2 To oBabelFiles.Count
                For Each oBatch In oBabelFiles.Item(i).Batches
                    oBatch = oBabelFile.Batches.VB_AddWithObject(oBatch)
                Next
            Next i
        End If

        For i = oBabelFiles.Count To 2 Step -1
            oBabelFiles.Remove(i)
        Next

        'Then collect all payments in the first batch of the first file
        If oBabelFiles.Item(1).Batches.Count > 1 Then
            ' The same merge is applied to batches: payments from batches 2 and above go into
            ' batch 1, and the emptied batches are removed in reverse.
            oBatch = oBabelFiles.Item(1).Batches.Item(1)
            For i = 2 To oBabelFiles.Item(1).Batches.Count
                For Each oPayment In oBabelFiles.Item(1).Batches.Item(i).Payments
                    oPayment = oBatch.Payments.VB_AddWithObject(oPayment)
                Next
            Next i
        End If

        For i = oBabelFiles.Item(1).Batches.Count To 2 Step -1
            oBabelFiles.Item(1).Batches.Remove(i)
        Next

        ' The account lookup runs only when I_Account differs from the previous payment's.
        ' Consecutive payments on the same account reuse the result in bConvertToBack, so sorting
        ' by account keeps the lookups few.
        sOldI_Account = ""
        For Each oBabelFile In oBabelFiles
            ' IDENT_Receiver comes from the profile's AdditionalNo.
            oBabelFile.IDENT_Receiver = oBabelFile.VB_Profile.AdditionalNo
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If sOldI_Account <> oPayment.I_Account Then
                        'Check and set REF_Own if user is known
                        sOldI_Account = oPayment.I_Account
                        bConvertToBack = False
                        ' All file setups, clients and accounts in the profile are searched. A
                        ' matching account puts its ContractNo on the current batch, and the
                        ' search stops after the file setup where the match was found.
                        For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                            For Each oClient In oFilesetup.Clients
                                For Each oaccount In oClient.Accounts
                                    If sOldI_Account = oaccount.Account Then
                                        oBatch.REF_Own = oaccount.ContractNo
                                        bConvertToBack = True
                                        Exit For
                                    End If
                                Next oaccount
                            Next oClient
                            If bConvertToBack Then
                                Exit For
                            End If
                        Next oFilesetup
                    End If
                    ' An account that matches no client stops the whole function with False after
                    ' a critical message. Changes made in the earlier steps stay in place.
                    If Not bConvertToBack Then
                        'Ouch - don't know which client to use
                        MsgBox("Kontonummer: " & sOldI_Account & " ikke funnet!" & vbCrLf & vbCrLf & "Program avbrytes!", MsgBoxStyle.Critical, "UKJENT KONTO")
                        Return False
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        Return True

    End Function

End Module
