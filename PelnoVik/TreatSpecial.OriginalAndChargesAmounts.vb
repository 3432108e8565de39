' Normalises the originally paid amount, the charges and the currencies on every payment, so that
' original amount, invoice amount and charges agree and the payment can be flagged for matching on
' its original amount. Values that cannot be reconciled are moved into free texts on the payment's
' first invoice and then cleared or replaced. Two more routines in the module work on their own:
' one sets a bank branch number and an account suffix from payment fields, and one copies finished
' files into a client-specific folder under an FTP root. All three signal failure through their
' Boolean result or a raised error.
Option Strict Off
Option Explicit On

Imports Scripting
Imports VB = Microsoft.VisualBasic
Imports System.Text.RegularExpressions
Imports System.Xml.XPath
Imports System.Xml.Schema
Imports System
Partial Module TreatSpecial
    Public Function CalculateOriginalAndChargesAmounts(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef bSilent As Boolean) As Boolean
        Dim bDummy As Boolean
        Dim sDummy As String
        Dim bUseAccountCurrency As Boolean
        Dim sCurrency As String
        Dim sOriginallyPaidCurrency As String, sChargesCurrency As String, sAccountHolderName As String
        Dim sDefaultCurrency As String, sOldAccount As String
        Dim oFile As Scripting.TextStream
        Dim oFs As Scripting.FileSystemObject
        Dim sFreetext As String
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment

        ' Any runtime error jumps to errCalculate, which closes the debug file, logs when bLog is
        ' set and raises the error again, so callers see an exception rather than a False result.
        On Error GoTo errCalculate

        oFs = New Scripting.FileSystemObjectClass

        ' An empty collection returns True at once, before any setup is read. The debug CSV is
        ' opened only when the first file's Special is "DEBUG", in append mode, and is created if
        ' it is missing.
        If oBabelFiles.Count > 0 Then
            If oBabelFiles.Item(1).Special = "DEBUG" Then
                oFile = oFs.OpenTextFile("C:\Slett\sginnbet.csv", Scripting.IOMode.ForAppending, True)
            End If
        Else
            Return True
        End If

        Dim bDoChecks As Boolean = False
        Dim sCode As String = ""
        Dim sCodeFile As String = ""
        Dim sProfileName As String = ""
        Dim bDoTheFix As Boolean = False
        Dim bExportPain001 As Boolean = False
        Dim bExportOneFile As Boolean = True
        Dim bUseBackup As Boolean = True
        Dim bUseCreditorType As Boolean = False
        Dim bNoBaseCurrency As Boolean = False
        Dim sBaseCurrency As String = ""
        ' Of the values read here, only bUseAccountCurrency as left by this call picks the branch
        ' below; bNoBaseCurrency is recomputed from the profile before it is used.
        RestoreManualSetup(bDummy, sDummy, sDummy, bDummy, bDummy, bUseAccountCurrency, sDummy, bDummy, bDummy, bDoChecks, sCode, sCodeFile, sProfileName, bDoTheFix, bExportPain001, bExportOneFile, bUseBackup, bUseCreditorType, bNoBaseCurrency, sBaseCurrency)

        If bUseAccountCurrency Then
            ' sDefaultCurrency stays unset when the profile has no base currency, so the fallback
            ' at the currency check never fires in that case.
            bNoBaseCurrency = vb_Utils.EmptyString(oBabelFiles.VB_Profile.BaseCurrency)
            If Not bNoBaseCurrency Then
                sDefaultCurrency = oBabelFiles.VB_Profile.BaseCurrency
            End If
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' These copies are taken before any field is changed, so the debug row can
                        ' show the incoming currencies next to the adjusted ones.
                        sOriginallyPaidCurrency = oPayment.MON_OriginallyPaidCurrency
                        sChargesCurrency = oPayment.MON_ChargesCurrency
                        sAccountHolderName = oPayment.E_Name()
                        ' sFreetext is reset for each payment and gathers the texts added below,
                        ' for the debug row only.
                        sFreetext = ""
                        ' The account currency is looked up only when the account differs from the
                        ' previous payment's. Consecutive payments on the same account reuse
                        ' sCurrency, so the lookup count depends on payment order.
                        If sOldAccount <> oPayment.I_Account Then
                            sOldAccount = oPayment.I_Account
                            sCurrency = dbSelectAccountCurrency(sOldAccount)
                        End If

                        'Siste steget som en nødløsning
                        If vb_Utils.EmptyString(sCurrency) And Not vb_Utils.EmptyString(sDefaultCurrency) Then
                            sCurrency = sDefaultCurrency
                        End If

                        'First check if currency is not set to MON_AccountCurrency
                        If vb_Utils.EmptyString(oPayment.MON_AccountCurrency) Then
                            oPayment.MON_AccountCurrency = sCurrency
                        End If
                        'First check if currency is not set to MON_InvoiceCurrency
                        If vb_Utils.EmptyString(oPayment.MON_InvoiceCurrency) Then
                            oPayment.MON_InvoiceCurrency = sCurrency
                        End If

                        'First check if OriginallyPaidAmount is not set, and set it to 0
                        If vb_Utils.EmptyString(oPayment.MON_OriginallyPaidCurrency) Then
                            If oPayment.MON_OriginallyPaidAmount = 0 Then
                                'Set OriginallyPaidCurrency to InvoiceCurrency
                                oPayment.MON_OriginallyPaidCurrency = oPayment.MON_InvoiceCurrency
                            Else
                                'Remove OriginallyPaidAmount, and additionb to Freetext-field if possible. Currency is missing, the entire amount should be ignored!
                                oPayment.MON_OriginallyPaidCurrency = oPayment.MON_InvoiceCurrency
                                ' Free texts go only onto the first invoice. A payment with no
                                ' invoices loses the removed value without a trace.
                                If oPayment.Invoices.Count > 0 Then
                                    With oPayment.Invoices(1).Freetexts.Add
                                        .Qualifier = 3
                                        .Text = LRS(60259) 'OrigAmount:
                                        sFreetext = sFreetext & .Text
                                    End With
                                    With oPayment.Invoices(1).Freetexts.Add
                                        .Qualifier = 3
                                        .Text = LRS(60260) & ":" & Str(oPayment.MON_OriginallyPaidAmount) 'Orig amount:
                                        sFreetext = sFreetext & .Text
                                    End With
                                End If
                                ' Zeroing the amount here lets the next test and the default at
                                ' the equal-currency block treat it like a payment that never had
                                ' one.
                                oPayment.MON_OriginallyPaidAmount = 0
                            End If
                        End If

                        ' A zero original amount in a foreign currency says nothing useful. The
                        ' foreign currency is noted in free text and replaced by the invoice
                        ' currency, so the payment enters the equal-currency block below.
                        If oPayment.MON_OriginallyPaidAmount = 0 And oPayment.MON_InvoiceCurrency <> oPayment.MON_OriginallyPaidCurrency Then
                            'Remove OriginallyPaidAmount, and additionb to Freetext-field if possible. Currency is missing, the entire amount should be ignored!
                            If oPayment.Invoices.Count > 0 Then
                                With oPayment.Invoices(1).Freetexts.Add
                                    .Qualifier = 3
                                    .Text = LRS(60261) 'OrigAmount not in Invoice currency:
                                    sFreetext = sFreetext & .Text
                                End With
                                With oPayment.Invoices(1).Freetexts.Add
                                    .Qualifier = 3
                                    .Text = LRS(60262) & ":" & oPayment.MON_OriginallyPaidCurrency 'Orig Currency:
                                    sFreetext = sFreetext & .Text
                                End With
                            End If
                            oPayment.MON_OriginallyPaidCurrency = oPayment.MON_InvoiceCurrency
                        End If

                        'OK, now set MON_OriginallyPaidAmount
                        If oPayment.MON_OriginallyPaidCurrency = oPayment.MON_InvoiceCurrency Then
                            'Check if ChargesAmount or OriginallyPaidAmount is set correctly, are they both not set, set
                            ' OriginallyPaidAmount = InvoiceAmount
                            If oPayment.MON_ChargesAmount = 0 And oPayment.MON_OriginallyPaidAmount = 0 Then
                                ' Example: charges 0, original 0 and invoice 1000 give original
                                ' 1000, and later charges 1000 - 1000 = 0.
                                oPayment.MON_OriginallyPaidAmount = oPayment.MON_InvoiceAmount
                            End If

                            ' Negative charges are recorded in free text and cleared, so they
                            ' cannot lower the derived original amount or charges below.
                            If oPayment.MON_ChargesAmount < 0 Then
                                'Remove ChargesAmount, and additionb to Freetext-field if possible. Non-surcharge
                                If oPayment.Invoices.Count > 0 Then
                                    With oPayment.Invoices(1).Freetexts.Add
                                        .Qualifier = 3
                                        .Text = LRS(60264) & ":" & Str(oPayment.MON_ChargesAmount)
                                        sFreetext = sFreetext & .Text
                                    End With
                                End If
                                oPayment.MON_ChargesAmount = 0
                            End If

                            ' An original amount below the invoice amount would imply negative
                            ' charges, so it is rebuilt from the invoice amount in one of the two
                            ' ways below.
                            If oPayment.MON_OriginallyPaidAmount < oPayment.MON_InvoiceAmount Then
                                'UNTIL FURTHER NOTICE, JUST LEAVE FOR KEYSTONE!
                                If oBabelFiles.Item(1).Special = "KEYSTONE" And oPayment.MON_OriginallyPaidCurrency <> oPayment.MON_InvoiceCurrency Then
                                    ' Do nothing for now
                                Else
                                    'If ChargesCurrency not set, OriginallyPaidAmount should be InvoiceAmount+ChargesAmount
                                    sChargesCurrency = oPayment.MON_ChargesCurrency
                                    ' Charges with no currency, zero charges or charges in the
                                    ' invoice currency can be added to the invoice amount. Any
                                    ' other charges currency cannot be added, and the else branch
                                    ' handles it.
                                    If vb_Utils.EmptyString(sChargesCurrency) Or oPayment.MON_ChargesAmount = 0 Or oPayment.MON_ChargesCurrency = oPayment.MON_InvoiceCurrency Then
                                        'All info about the original amounts are wrong or lacking, set OriginallyPaidAmount to InvoiceAmount
                                        'UGLY - REMOVE THE ORIGINAL AMOUNT - should be handled directly by user/customer
                                        If oPayment.Invoices.Count > 0 Then
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60259) 'OrigAmount:
                                            End With
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60260) & ":" & Str(oPayment.MON_OriginallyPaidAmount) 'Orig amount:
                                                sFreetext = sFreetext & .Text
                                            End With
                                        End If
                                        ' Example: invoice 1000, original 900, charges 25 with an
                                        ' empty charges currency give a new original amount of
                                        ' 1025. Free texts keep the old 900.
                                        oPayment.MON_OriginallyPaidAmount = oPayment.MON_InvoiceAmount + oPayment.MON_ChargesAmount
                                    Else
                                        'All info about the original amounts are correct, set OriginallyPaidAmount to InvoiceAmount=ChargesAmount
                                        If oPayment.Invoices.Count > 0 Then
                                            'Remove the original amount, and add to Freetext-field if possible
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60259) 'OrigAmount:
                                                sFreetext = sFreetext & .Text
                                            End With
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60260) & ":" & Str(oPayment.MON_OriginallyPaidAmount) 'Orig amount:
                                                sFreetext = sFreetext & .Text
                                            End With
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60264) & ":" & Str(oPayment.MON_ChargesAmount) 'Original charges:
                                                sFreetext = sFreetext & .Text
                                            End With
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60265) & ":" & oPayment.MON_ChargesCurrency 'Original charges currency:
                                                sFreetext = sFreetext & .Text
                                            End With
                                        End If
                                        ' The charges stay non-zero here, so the derivation below
                                        ' leaves them and their foreign currency unchanged.
                                        oPayment.MON_OriginallyPaidAmount = oPayment.MON_InvoiceAmount
                                    End If
                                End If
                            End If

                            'Set ChargesAmount to Invoice-Originally
                            If oPayment.MON_ChargesAmount = 0 Then
                                'All info about the original amounts are correct, set OriginallyPaidAmount to InvoiceAmount=ChargesAmount
                                oPayment.MON_ChargesAmount = oPayment.MON_OriginallyPaidAmount - oPayment.MON_InvoiceAmount
                                oPayment.MON_ChargesCurrency = oPayment.MON_InvoiceCurrency
                            End If
                        Else
                            ' Can't handle this entry, har to check it manually
                        End If

                        ' One semicolon-separated row is written per payment with PayType "I",
                        ' showing adjusted amounts, the incoming currencies captured earlier, the
                        ' account holder and any free text added.
                        If oBabelFiles.Item(1).Special = "DEBUG" Then
                            If oPayment.PayType = "I" Then
                                oFile.WriteLine(oPayment.MON_OriginallyPaidCurrency & ";" & Trim(Str(oPayment.MON_OriginallyPaidAmount)) & ";" & oPayment.MON_InvoiceCurrency & ";" & Trim(Str(oPayment.MON_InvoiceAmount) & ";" & oPayment.MON_ChargesCurrency & ";" & Trim(Str(oPayment.MON_ChargesAmount)) & ";" & sOriginallyPaidCurrency & ";" & sChargesCurrency & ";;" & sAccountHolderName & ";" & sFreetext))
                            End If
                        End If
                        ' A payment still in a different currency, such as one the equal-currency
                        ' block skipped, is always matched on its original amount.
                        If oPayment.MON_InvoiceCurrency <> oPayment.MON_OriginallyPaidCurrency Then
                            'If original currency is not the same as for the account then set to match rest of BB
                            oPayment.MATCH_UseoriginalAmountInMatching = True
                        Else
                            'If originally paid, we have freighters or other transfer cost, can finally match
                            If oPayment.MON_ChargesAmount > 0 Then
                                ' Example: original 1025, invoice 1000 and charges 25 reconcile,
                                ' so the original amount is used in matching. Charges of 20 would
                                ' not set the flag.
                                If vb_Utils.IsEqualAmount(oPayment.MON_OriginallyPaidAmount - oPayment.MON_InvoiceAmount, oPayment.MON_ChargesAmount) Then
                                    oPayment.MATCH_UseoriginalAmountInMatching = True
                                End If
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile
        Else
            ' Without the account-currency lookup, the same steps run on MON_ChargesAmountAbroad
            ' in place of MON_ChargesAmount. No currency filling, Special-code exception, debug
            ' row or matching flag is applied here. Files whose Batches is Nothing are skipped.
            For Each oBabelFile In oBabelFiles
                If Not IsNothing(oBabelFile.Batches) Then
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Only payments whose two currencies are already equal are changed.
                            ' All others pass through untouched.
                            If oPayment.MON_OriginallyPaidCurrency = oPayment.MON_InvoiceCurrency Then
                                'Check if ChargesAmount or OriginallyPaidAmount is set correctly, are they both not set, set
                                ' OriginallyPaidAmount = InvoiceAmount
                                If oPayment.MON_ChargesAmountAbroad = 0 And oPayment.MON_OriginallyPaidAmount = 0 Then
                                    oPayment.MON_OriginallyPaidAmount = oPayment.MON_InvoiceAmount
                                End If

                                ' Negative abroad charges are noted on the first invoice, if any,
                                ' and cleared before they can enter the sums below.
                                If oPayment.MON_ChargesAmountAbroad < 0 Then
                                    'Remove ChargesAmount, and additionb to Freetext-field if possible. Non-surcharge
                                    If oPayment.Invoices.Count > 0 Then
                                        With oPayment.Invoices(1).Freetexts.Add
                                            .Qualifier = 3
                                            .Text = LRS(60264) & ":" & Str(oPayment.MON_ChargesAmountAbroad)
                                            sFreetext = sFreetext & .Text
                                        End With
                                    End If
                                    oPayment.MON_ChargesAmountAbroad = 0
                                End If

                                If oPayment.MON_OriginallyPaidAmount < oPayment.MON_InvoiceAmount Then
                                    'If ChargesCurrency not set, OriginallyPaidAmount should be InvoiceAmount+ChargesAmount
                                    sChargesCurrency = oPayment.MON_ChargesCurrency
                                    ' The same three conditions as the account-currency branch
                                    ' decide whether the charges can be added to the invoice
                                    ' amount.
                                    If vb_Utils.EmptyString(sChargesCurrency) Or oPayment.MON_ChargesAmountAbroad = 0 Or oPayment.MON_ChargesCurrency = oPayment.MON_InvoiceCurrency Then
                                        'All info about the original amounts are wrong or lacking, set OriginallyPaidAmount to InvoiceAmount
                                        'UGLY - REMOVE THE ORIGINAL AMOUNT - should be handled directly by user/customer
                                        If oPayment.Invoices.Count > 0 Then
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60259) 'OrigAmount:
                                            End With
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60260) & ":" & Str(oPayment.MON_OriginallyPaidAmount) 'Orig amount:
                                                sFreetext = sFreetext & .Text
                                            End With
                                        End If
                                        ' Example: invoice 500, original 480 and abroad charges 10
                                        ' with no charges currency give a new original amount of
                                        ' 510.
                                        oPayment.MON_OriginallyPaidAmount = oPayment.MON_InvoiceAmount + oPayment.MON_ChargesAmountAbroad
                                    Else
                                        'All info about the original amounts are correct, set OriginallyPaidAmount to InvoiceAmount=ChargesAmount
                                        If oPayment.Invoices.Count > 0 Then
                                            'Remove the original amount, and add to Freetext-field if possible
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60259) 'OrigAmount:
                                                sFreetext = sFreetext & .Text
                                            End With
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60260) & ":" & Str(oPayment.MON_OriginallyPaidAmount) 'Orig amount:
                                                sFreetext = sFreetext & .Text
                                            End With
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60264) & ":" & Str(oPayment.MON_ChargesAmountAbroad) 'Original charges:
                                                sFreetext = sFreetext & .Text
                                            End With
                                            With oPayment.Invoices(1).Freetexts.Add
                                                .Qualifier = 3
                                                .Text = LRS(60265) & ":" & oPayment.MON_ChargesCurrency 'Original charges currency:
                                                sFreetext = sFreetext & .Text
                                            End With
                                        End If
                                        ' The foreign-currency charges cannot be added, so the
                                        ' original amount falls back to the invoice amount, and
                                        ' the non-zero charges skip the derivation below.
                                        oPayment.MON_OriginallyPaidAmount = oPayment.MON_InvoiceAmount
                                    End If
                                End If

                                'Set ChargesAmount to Invoice-Originally
                                If oPayment.MON_ChargesAmountAbroad = 0 Then
                                    'All info about the original amounts are correct, set OriginallyPaidAmount to InvoiceAmount=ChargesAmount
                                    oPayment.MON_ChargesAmountAbroad = oPayment.MON_OriginallyPaidAmount - oPayment.MON_InvoiceAmount
                                    oPayment.MON_ChargesCurrency = oPayment.MON_InvoiceCurrency
                                End If
                            Else
                                ' Can't handle this entry, har to check it manually
                            End If
                        Next
                    Next
                End If
            Next oBabelFile
        End If

        ' The result is set before cleanup, so closing the debug file cannot change a successful
        ' return.
        CalculateOriginalAndChargesAmounts = True

        ' oFile is set only in debug mode, so the close is guarded.
        If Not IsNothing(oFile) Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not IsNothing(oFs) Then
            oFs = Nothing
        End If
        Exit Function

errCalculate:

        ' The same cleanup runs on the error path, so the appended debug file is closed before the
        ' error is raised again.
        If Not IsNothing(oFile) Then
            oFile.Close()
            oFile = Nothing
        End If
        If Not IsNothing(oFs) Then
            oFs = Nothing
        End If

        If bLog Then
            ' The log entry, with error number and description, is written only when bLog is set.
            ' The error is raised again either way.
            oBabelLog.Heading = "PelnoVik info: "
            oBabelLog.AddLogEvent(LRS(60245) & " CalculateOriginalAndChargesAmounts: " & Str(Err.Number) & " " & Err.Description, 2)
        End If

        Err.Raise(Err.Number, "Error CalculateOriginalAndChargesAmounts", Err.Description)
        Return False

    End Function
    ''' <summary>
    ''' For every payment, sets a bank branch number taken from the bank name and sets the receiver
    ''' account suffix from a "P" in the account. Any error returns False with no log, and changes
    ''' already made to earlier payments stay in place.
    ''' </summary>
    Public Function TreatLanviRex(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        On Error GoTo errTreatSpecial

        For Each oBabelFile In oBabelFiles
            ' General fix:
            ' *************************************************************
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    ' Find bank branchnumber
                    If Left(oPayment.BANK_Name, 1) = "/" And vb_Utils.vbIsNumeric(Mid(oPayment.BANK_Name, 2), "") And Len(oPayment.BANK_Name) = 10 Then
                        ' We think this is a bank branchnumber;
                        oPayment.BANK_BranchNo = Mid(oPayment.BANK_Name, 2)
                    End If
                    ' Example: account "12345P" gets suffix "PPD" and becomes "12345". Replace
                    ' strips every "P", not just a trailing one. Any account without "P" gets
                    ' "CCD".
                    If InStr(oPayment.E_Account, "P") > 0 Then
                        oPayment.E_AccountSuffix = "PPD"
                        oPayment.E_Account = Replace(oPayment.E_Account, "P", "")
                    Else
                        oPayment.E_AccountSuffix = "CCD"
                    End If
                Next ' payment
            Next ' Batch
        Next
        TreatLanviRex = True

        Exit Function

errTreatSpecial:

        TreatLanviRex = False
    End Function
    ''' <summary>
    ''' Copies each file in aFileNames into a folder under sFTPFolder named after the client number,
    ''' but only when sClientNo appears in aFTPClients. Files that do not exist are skipped, and
    ''' existing copies are overwritten. On any error it logs the client number and returns False.
    ''' </summary>
    Private Function CopyToFTPforQuaneRia(ByRef aFTPClients() As String, ByRef aFileNames() As String, ByRef sClientNo As String, ByRef sFTPFolder As String, ByRef oBabelLog As vbLog.vbLogging) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim sShortFileName As String
        Dim i, j As Short
        Dim sDestinationFolder As String
        On Error GoTo errCopyToFTPforQuaneRia

        oFs = New Scripting.FileSystemObjectClass

        ' An empty client list means nothing is copied, and the function still returns True.
        If Not vb_Utils.Array_IsEmpty(aFTPClients) Then
            For i = 0 To UBound(aFTPClients)
                'Sjekk om vi finner klientnr i arrayet, i så fall skal vi kopiere
                If aFTPClients(i) = sClientNo Then
                    For j = 0 To UBound(aFileNames)
                        'Finn filnavn for denen ene filen
                        sShortFileName = VB.Mid(aFileNames(j), InStrRev(aFileNames(j), "\") + 1)
                        If oFs.FileExists(aFileNames(j)) Then
                            'Check if we have a extention, then ignore it when finding the destinationfolder
                            If VB.InStr(sClientNo, "_0") > 0 Then
                                sDestinationFolder = VB.Left(sClientNo, InStr(sClientNo, "_0") - 1)
                            Else
                                sDestinationFolder = sClientNo
                            End If
                            'Make sure the correct folder exists
                            If Not oFs.FolderExists(sFTPFolder & "\" & sDestinationFolder) Then
                                ' CreateFolder makes only this last level, so sFTPFolder must
                                ' already exist. If it does not, the error path logs and returns
                                ' False.
                                oFs.CreateFolder(sFTPFolder & "\" & sDestinationFolder)
                            End If
                            ' The third argument, True, overwrites a file of the same name left by
                            ' an earlier run.
                            oFs.CopyFile(aFileNames(j), sFTPFolder & "\" & sDestinationFolder & "\" & sShortFileName, True)
                        End If
                    Next j
                    ' Once the client is found, all files have been handled, so the scan stops and
                    ' later duplicates in aFTPClients cannot cause a second copy.
                    Exit For
                End If
            Next i
        End If

        If Not IsNothing(oFs) Then
            oFs = Nothing
        End If

        ' True means no error occurred. It also covers the cases where the client was not listed
        ' or no file existed.
        CopyToFTPforQuaneRia = True
        Exit Function

errCopyToFTPforQuaneRia:
        If Not IsNothing(oFs) Then
            oFs = Nothing
        End If

        ' The heading and message are fixed text, and only the client number identifies the failed
        ' copy. The failing file is not logged.
        CopyToFTPforQuaneRia = False
        oBabelLog.Heading = "PelnoVik klient FTP kopiering: "
        oBabelLog.AddLogEvent("FEIL i kopiering til FTP for klienter " & sClientNo, 2)

    End Function

End Module
