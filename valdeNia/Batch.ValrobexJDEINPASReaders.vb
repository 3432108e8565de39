' Reads the Valrobex JDE import formats into the batch's payment collection, one Payment per
' imported line. All three readers share the same read-ahead line buffer (sImportLineBuffer),
' file, profile, format and status code with the rest of the Batch class, and each hands the final
' buffer back to its caller. Each Payment.Import takes the pending line and returns the next
' unread one. The INPAS reader then adds summary payments depending on the format, using
' MATCH_Dim1 = "Handled" as a marker that is reset and reused between passes. The batch amount
' totals are updated last, once every payment, summary payments included, exists.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.DataLayer
Imports valdeNia.BabelFiles.HelperClasses

Partial Public Class Batch

    ''' <summary>
    ''' Always creates at least one payment, even if the buffer is empty on entry, because the end
    ''' test comes after the import. The loop stops only when the stream is at its end and the
    ''' buffer holds nothing more to import.
    ''' </summary>
    Private Function ReadValrobexJDE_CSV_S12() As String
        Dim bFound As Boolean
        Dim oPayment As Payment

        Try

            bFound = False
            sFormatType = "ReadValrobexJDE_CSV_S12"

            Do
                'Create a new payment object
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile

                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                ' Import consumes the pending line and returns the next one. Storing it back is
                ' what moves the loop forward; without it every pass would import the same line
                ' again.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFound = True

                ' Both conditions are needed: when the stream ends, the last line can still be
                ' waiting in the buffer, and it must get its own payment before the loop stops.
                If oFile.AtEndOfStream = True And EmptyString(sImportLineBuffer) = True Then
                    Exit Do
                End If

            Loop

            ' Runs after the loop so the batch invoice total covers every payment just added.
            AddInvoiceAmountOnBatch()

            ReadValrobexJDE_CSV_S12 = sImportLineBuffer

        Catch ex As Exception

            ' Only the message text is carried over, with the function name in front of it, so
            ' callers can tell which reader failed.
            Throw New Exception("Function: ReadValrobexJDE_CSV_S12" & vbCrLf & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Works in three stages: a filtered import loop, then post-processing for the OK, TORROVIK_DK
    ''' or MIX_DK format that adds summary payments, then the batch totals are zeroed and
    ''' recomputed. There is no Try/Catch here, so exceptions reach the caller without a
    ''' function-name prefix.
    ''' </summary>
    Private Function ReadValrobexJDE_INPAS() As String
        Dim oPayment As Payment
        Dim bFound As Boolean
        Dim bImportLine As Boolean
        Dim nAmount As Double = 0
        Dim nCount As Long = 0
        Dim sAccount As String = ""
        Dim sDatePayment As String = ""
        Dim sI_Account As String = ""
        Dim sE_AccountSuffix As String = ""
        Dim sE_AccountPrefix As String = ""
        Dim oInvoice As Invoice = Nothing
        Dim sMergeCriteriaNew As String = ""
        Dim sMergeCriteriaOld As String = ""
        Dim sExtraD1 As String = ""
        bFound = False
        sFormatType = "ReadValrobexJDE_INPAS"

        Do
            ' MIX_DK decides from field 2 as returned by xDelim. A value that starts with "9" is
            ' skipped unless it is exactly "99620", and the nine listed codes are skipped too.
            ' Everything else is imported.
            If iImportFormat = BabelFiles.FileType.ValrobexJDE_INPAS_MIX_DK Then
                ' For example, "91234" is skipped here. "99620" passes this test, and because it
                ' is in none of the lists below it is imported.
                If Left(xDelim(sImportLineBuffer, ";", 2, "", "", ""), 1) = "9" And xDelim(sImportLineBuffer, ";", 2, "", "", "") <> "99620" Then
                    bImportLine = False
                    'Not imported
                ElseIf xDelim(sImportLineBuffer, ";", 2, "", "", "") = "24001" Or xDelim(sImportLineBuffer, ";", 2, "", "", "") = "24002" Then
                    bImportLine = False
                    'Not imported
                ElseIf xDelim(sImportLineBuffer, ";", 2, "", "", "") = "81601" Or xDelim(sImportLineBuffer, ";", 2, "", "", "") = "81602" Then
                    bImportLine = False
                    'Not imported
                ElseIf xDelim(sImportLineBuffer, ";", 2, "", "", "") = "18000" Or xDelim(sImportLineBuffer, ";", 2, "", "", "") = "19500" Or xDelim(sImportLineBuffer, ";", 2, "", "", "") = "22000" Or xDelim(sImportLineBuffer, ";", 2, "", "", "") = "81000" Or xDelim(sImportLineBuffer, ";", 2, "", "", "") = "81500" Then
                    bImportLine = False
                    'Not imported
                Else
                    bImportLine = True
                    'Imported
                End If
            Else
                ' Other formats test field 3 instead: only a leading "9" skips the line. An empty
                ' field gives an empty Left, so that line is imported.
                bImportLine = Left(xDelim(sImportLineBuffer, ";", 3, "", "", ""), 1) <> "9"
            End If

            If bImportLine Then
                'Create a new payment object
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFound = True
            Else
                ' A skipped line gets no payment. The next record is read straight into the
                ' buffer, and the skipped line is dropped.
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If
            If oFile.AtEndOfStream = True And EmptyString(sImportLineBuffer) = True Then
                Exit Do
            End If

        Loop
        ' OK format: one balancing payment for the whole batch, equal to the negated sum of all
        ' imported invoice amounts.
        If iImportFormat = BabelFiles.FileType.ValrobexJDE_INPAS_OK Then
            ' The sum is taken before the new payment is added, so the new payment is never part
            ' of its own total. The date and I_Account come from the last payment enumerated. For
            ' example, 100 and 50.25 give nAmount 150.25, and the added payment gets -150.25.
            For Each oPayment In Payments
                nAmount += oPayment.MON_InvoiceAmount
                nCount += 1
                sAccount = "5575100"
                sExtraD1 = "40-14271 "
                sDatePayment = oPayment.DATE_Payment
                sI_Account = oPayment.I_Account
                sE_AccountSuffix = ""
            Next oPayment
            ' If the amounts cancel out to exactly 0, no balancing payment is added.
            If nAmount <> 0 Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                bFound = True
                oPayment.PayType = "D"
                oPayment.E_Account = sAccount
                oPayment.MON_InvoiceAmount = nAmount * -1
                oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                oPayment.DATE_Payment = sDatePayment
                oPayment.I_Account = sI_Account

                nMON_TransferredAmount = nMON_InvoiceAmount * -1

                oInvoice = oPayment.Invoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile

                oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                oInvoice.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                oPayment.MON_InvoiceCurrency = "DKK"

                oPayment.VB_FilenameOut_ID = CheckAccountNo(oPayment.I_Account, "", oProfile, False)

                oPayment.I_Client = "24721"
                oPayment.E_AccountPrefix = sE_AccountSuffix
                oPayment.ExtraD1 = sExtraD1
                ' Here this gives "557510040-14271 ", including the trailing space from ExtraD1.
                oPayment.MergeCriteria = oPayment.E_Account & oPayment.ExtraD1
                oPayment.MergeThis = True
            End If
        End If
        sMergeCriteriaOld = ""
        ' Each pass picks one payment date as the key. It adds up every unhandled payment with
        ' that date and marks each of them Handled. It also notes an unhandled payment with a
        ' different date as the next key. New payments are added only between passes, never while
        ' the For Each is running.
        If iImportFormat = BabelFiles.FileType.ValrobexJDE_INPAS_TORROVIK_DK Then
            ' Sum the card payments on each day
            Do While True
                nCount = 0
                nAmount = 0

                For Each oPayment In Payments

                    ' On the first pass the key is the date of the first payment enumerated.
                    If sMergeCriteriaOld = "" Then
                        sMergeCriteriaOld = oPayment.DATE_Payment
                    End If

                    If sMergeCriteriaOld = oPayment.DATE_Payment Then
                        If oPayment.MATCH_Dim1 <> "Handled" Then
                            oPayment.MATCH_Dim1 = "Handled"
                            nAmount += oPayment.MON_InvoiceAmount
                            nCount += 1
                            sAccount = "2980100"
                            sExtraD1 = "50"
                            sDatePayment = oPayment.DATE_Payment
                            sI_Account = oPayment.I_Account
                            sE_AccountSuffix = ""
                        End If
                    Else
                        ' When several other dates remain, the last unhandled one seen wins. The
                        ' others are picked up in later passes.
                        If oPayment.MATCH_Dim1 <> "Handled" Then
                            sMergeCriteriaNew = oPayment.DATE_Payment
                        End If
                    End If
                Next oPayment
                ' The loop ends when a pass finds no unhandled payment with the key. After the
                ' last group, sMergeCriteriaNew still holds an already handled date, so the next
                ' pass counts 0 and the loop exits.
                If nCount = 0 Then
                    Exit Do
                Else
                    ' A group that sums to 0 gets no offset payment, but its payments stay
                    ' Handled.
                    If nAmount <> 0 Then
                        oPayment = oPayments.Add("")
                        oPayment.objFile = oFile
                        oPayment.VB_Profile = oProfile
                        oPayment.ImportFormat = iImportFormat
                        oPayment.StatusCode = sStatusCode
                        bFound = True
                        oPayment.PayType = "D"
                        oPayment.E_Account = sAccount
                        oPayment.MON_InvoiceAmount = nAmount * -1
                        oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                        oPayment.DATE_Payment = sDatePayment
                        oPayment.I_Account = sI_Account
                        ' Marked Handled so that a later pass whose key equals this date does not
                        ' add the offset into another total.
                        oPayment.MATCH_Dim1 = "Handled"
                        Dim sREF_Bank1 As String
                        ' For a payment in month 4 this builds "NICE - 30.4 - kto 2980100". The
                        ' day count relies on DateToString putting the year in its first four
                        ' characters and the month in the next two.
                        sREF_Bank1 = "NICE - "
                        ' Number of days in the month of the payment date (28-31)
                        sREF_Bank1 = sREF_Bank1 & System.DateTime.DaysInMonth(CInt(Left(DateToString(oPayment.DATE_Payment), 4)), CInt(Mid(DateToString(oPayment.DATE_Payment), 5, 2)))
                        sREF_Bank1 = sREF_Bank1 & "."
                        'Get month number
                        sREF_Bank1 = sREF_Bank1 & Microsoft.VisualBasic.Month(CDate(oPayment.DATE_Payment))
                        sREF_Bank1 = sREF_Bank1 & " - kto " & sAccount
                        oPayment.REF_Bank1 = sREF_Bank1

                        oPayment.Exported = False

                        nMON_TransferredAmount = nMON_InvoiceAmount * -1

                        oInvoice = oPayment.Invoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile

                        oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                        oPayment.MON_InvoiceCurrency = "DKK"

                        oPayment.VB_FilenameOut_ID = CheckAccountNo(oPayment.I_Account, "", oProfile, False)

                        oPayment.I_Client = "24721"
                        oPayment.E_AccountPrefix = sE_AccountSuffix
                        oPayment.ExtraD1 = sExtraD1
                        ' The first 10 characters of DATE_Payment, then "2980100", then "50".
                        oPayment.MergeCriteria = Left(oPayment.DATE_Payment, 10) & sAccount & sExtraD1
                        oPayment.MergeThis = True
                    End If
                    ' Moves to the next date. If none was found, the old value stays and the next
                    ' pass ends the loop.
                    sMergeCriteriaOld = sMergeCriteriaNew
                End If
            Loop
        End If
        ' Four steps. First, the "1834100"/"DAGDA" payments are summed into one total. Next, the
        ' other payments are grouped by MergeCriteria. Then the remaining "1834100" payments are
        ' grouped by I_Account. Before each step, MATCH_Dim1 is reset to pick which payments take
        ' part.
        If iImportFormat = BabelFiles.FileType.ValrobexJDE_INPAS_MIX_DK Then
            sMergeCriteriaOld = ""
            For Each oPayment In Payments
                ' Only these payments are left unhandled for the single total below. Every other
                ' payment is taken out of this step and gets MergeThis False.
                If oPayment.E_Account = "1834100" And oPayment.ExtraD3 = "DAGDA" Then
                    oPayment.MATCH_Dim1 = "" 'Not matched, needs to be matched
                    oPayment.MergeThis = True
                Else
                    oPayment.MATCH_Dim1 = "Handled"
                    oPayment.MergeThis = False
                End If
            Next oPayment
            nCount = 0
            nAmount = 0
            ' Every selected payment goes into one total, whatever its I_Account.
            ' sMergeCriteriaOld is set here, but this loop does not filter on it. Account, date
            ' and the other fields come from the last payment summed.
            For Each oPayment In Payments
                If oPayment.MATCH_Dim1 <> "Handled" Then
                    If sMergeCriteriaOld = "" Then
                        sMergeCriteriaOld = oPayment.I_Account
                    End If
                    oPayment.MATCH_Dim1 = "Handled"
                    oPayment.Exported = True
                    nAmount += oPayment.MON_InvoiceAmount
                    nCount += 1
                    sAccount = oPayment.E_Account
                    sE_AccountSuffix = oPayment.E_AccountSuffix
                    If sE_AccountSuffix = "" Then
                        sE_AccountSuffix = sE_AccountSuffix
                    End If
                    sExtraD1 = oPayment.ExtraD1
                    sDatePayment = oPayment.DATE_Payment
                    sI_Account = oPayment.I_Account
                    sE_AccountPrefix = oPayment.E_AccountPrefix
                End If
            Next oPayment
            ' No DAGDA total is added when the selected amounts sum to 0 or when none were
            ' selected.
            If nAmount <> 0 Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                bFound = True
                oPayment.PayType = "D"
                oPayment.E_Account = sAccount
                oPayment.ExtraD3 = "DAGDA"
                ' Unlike the OK and TORROVIK totals, this sum keeps its sign. MergeCriteria below
                ' uses the ExtraD1 taken from the source payments, not the "50" set on this
                ' payment.
                oPayment.MON_InvoiceAmount = nAmount
                oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                oPayment.DATE_Payment = sDatePayment
                oPayment.I_Account = sI_Account
                oPayment.MATCH_Dim1 = "Handled"
                ' The new total is marked Handled and has E_Account "1834100", so the following
                ' re-marking keeps it out of both grouping passes.
                oPayment.REF_Bank1 = "Elnenex - kto 20000DAGDA"


                oInvoice = oPayment.Invoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile

                oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                oInvoice.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                oPayment.MON_InvoiceCurrency = "DKK"

                oPayment.VB_FilenameOut_ID = CheckAccountNo(oPayment.I_Account, "", oProfile, False)

                oPayment.I_Client = "24721"
                oPayment.E_AccountPrefix = "32373237010566"
                oPayment.ExtraD1 = "50"
                oPayment.MergeCriteria = Left(oPayment.DATE_Payment, 10) & sAccount & sExtraD1
                oPayment.MergeThis = False
                oPayment.Exported = False
            End If
            ' Every "1834100" payment, sources and DAGDA total alike, is now closed. Every other
            ' payment, including the ones first marked Handled, is reopened for grouping by
            ' MergeCriteria.
            For Each oPayment In Payments
                If oPayment.E_Account = "1834100" Then
                    oPayment.MATCH_Dim1 = "Handled" 'Fully matched
                    oPayment.MergeThis = False
                Else
                    oPayment.MATCH_Dim1 = "" 'Not matched, needs to be matched
                End If
            Next oPayment
            sMergeCriteriaOld = ""
            ' Same pass scheme as the TORROVIK date grouping, but keyed on each payment's
            ' MergeCriteria as set at import.
            Do While True
                nCount = 0
                nAmount = 0
                For Each oPayment In Payments

                    ' While the key is still empty, every payment gets through this test. Handled
                    ' ones are skipped, and the first unhandled one sets the key for the rest of
                    ' the pass.
                    If sMergeCriteriaOld = oPayment.MergeCriteria Or sMergeCriteriaOld = "" Then
                        If oPayment.MATCH_Dim1 <> "Handled" Then
                            If sMergeCriteriaOld = "" Then
                                sMergeCriteriaOld = oPayment.MergeCriteria
                            End If
                            oPayment.MATCH_Dim1 = "Handled"
                            oPayment.Exported = True

                            nAmount += oPayment.MON_InvoiceAmount
                            nCount += 1
                            sAccount = oPayment.E_Account
                            sE_AccountSuffix = oPayment.E_AccountSuffix
                            If sE_AccountSuffix = "" Then
                                sE_AccountSuffix = sE_AccountSuffix
                            End If
                            sExtraD1 = oPayment.ExtraD1
                            sDatePayment = oPayment.DATE_Payment
                            sI_Account = oPayment.I_Account
                            sE_AccountPrefix = oPayment.E_AccountPrefix
                        End If
                    Else
                        ' Get next MergeCriteria basis
                        If oPayment.MATCH_Dim1 <> "Handled" Then
                            ' Records an unhandled payment with another MergeCriteria to use as
                            ' the key for the next pass.
                            sMergeCriteriaNew = oPayment.MergeCriteria
                        End If
                    End If
                Next oPayment
                ' Ends on the first pass that finds nothing unhandled for the current key.
                If nCount = 0 Then
                    Exit Do
                Else
                    If nAmount <> 0 Then
                        oPayment = oPayments.Add("")
                        oPayment.objFile = oFile
                        oPayment.VB_Profile = oProfile
                        oPayment.ImportFormat = iImportFormat
                        oPayment.StatusCode = sStatusCode
                        bFound = True
                        oPayment.PayType = "D"
                        oPayment.E_Account = sAccount
                        ' Sources keep their sign here. For example, 200 and -50 with the same key
                        ' give one payment of 150.
                        oPayment.MON_InvoiceAmount = nAmount
                        oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                        oPayment.DATE_Payment = sDatePayment
                        oPayment.I_Account = sI_Account
                        oPayment.MATCH_Dim1 = "Handled"
                        ' Built from the suffix of the last payment in the group. For example,
                        ' suffix "ABC" gives "Elnenex - kto ABC".
                        oPayment.REF_Bank1 = "Elnenex - kto " & sE_AccountSuffix


                        oInvoice = oPayment.Invoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile

                        oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                        oPayment.MON_InvoiceCurrency = "DKK"


                        oPayment.VB_FilenameOut_ID = CheckAccountNo(oPayment.I_Account, "", oProfile, False)

                        oPayment.I_Client = "24721"
                        oPayment.E_AccountPrefix = ""
                        oPayment.ExtraD1 = sExtraD1
                        ' Rebuilt from date, account and ExtraD1, and MergeThis True, so the group
                        ' total can itself be merged later.
                        oPayment.MergeCriteria = Left(oPayment.DATE_Payment, 10) & sAccount & sExtraD1
                        oPayment.MergeThis = True
                    End If

                    ' Moves to the next key. A stale key makes the next pass count 0 and end the
                    ' loop.
                    sMergeCriteriaOld = sMergeCriteriaNew
                End If

            Loop
            sMergeCriteriaOld = ""
            ' Reopens only the "1834100" payments that do not carry ExtraD3 "DAGDA". Every other
            ' payment, the totals made above included, is closed.
            For Each oPayment In Payments
                If oPayment.E_Account = "1834100" And oPayment.ExtraD3 <> "DAGDA" Then
                    oPayment.MATCH_Dim1 = ""
                    oPayment.MergeThis = False
                Else
                    oPayment.MATCH_Dim1 = "Handled"
                End If

            Next oPayment
            ' Groups the reopened payments by I_Account with the same pass-and-next-key scheme.
            ' Each group gets one "1834100" total.
            Do While True
                nCount = 0
                nAmount = 0
                For Each oPayment In Payments
                    If oPayment.MATCH_Dim1 <> "Handled" Then
                        ' As in the MergeCriteria loop, the first key is taken only from an
                        ' unhandled payment.
                        If sMergeCriteriaOld = "" Then
                            sMergeCriteriaOld = oPayment.I_Account
                        End If
                    End If
                    If sMergeCriteriaOld = oPayment.I_Account Then
                        If oPayment.MATCH_Dim1 <> "Handled" Then
                            oPayment.MATCH_Dim1 = "Handled"
                            oPayment.Exported = True
                            nAmount += oPayment.MON_InvoiceAmount
                            nCount += 1
                            sE_AccountSuffix = oPayment.E_AccountSuffix
                            If sE_AccountSuffix = "" Then
                                sE_AccountSuffix = sE_AccountSuffix
                            End If
                            sExtraD1 = oPayment.ExtraD1
                            sDatePayment = oPayment.DATE_Payment
                            sI_Account = oPayment.I_Account
                            sE_AccountPrefix = oPayment.E_AccountPrefix
                        End If
                    Else
                        If oPayment.MATCH_Dim1 <> "Handled" Then
                            ' Remembers another unhandled bank account for the next pass.
                            sMergeCriteriaNew = oPayment.I_Account
                        End If
                    End If
                Next oPayment
                If nCount = 0 Then
                    Exit Do
                Else
                    If nAmount <> 0 Then
                        oPayment = oPayments.Add("")
                        oPayment.objFile = oFile
                        oPayment.VB_Profile = oProfile
                        oPayment.ImportFormat = iImportFormat
                        oPayment.StatusCode = sStatusCode
                        bFound = True
                        oPayment.PayType = "D"
                        ' E_Account is fixed here. This loop never assigns sAccount, so the
                        ' MergeCriteria below uses the value sAccount kept from the earlier MIX_DK
                        ' steps.
                        oPayment.E_Account = "1834100"
                        oPayment.MON_InvoiceAmount = nAmount
                        oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                        oPayment.DATE_Payment = sDatePayment
                        oPayment.I_Account = sI_Account
                        ' A suffix "ABC" and I_Account "1234" give "Elnenex - kto ABC- Bank
                        ' 1234", with no space before "- Bank". The total keeps its sign and is
                        ' set Handled, with MergeThis False and Exported False.
                        oPayment.REF_Bank1 = "Elnenex - kto " & sE_AccountSuffix & "- Bank " & sI_Account

                        oInvoice = oPayment.Invoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile

                        oInvoice.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                        oPayment.MON_InvoiceCurrency = "DKK"

                        oPayment.VB_FilenameOut_ID = CheckAccountNo(oPayment.I_Account, "", oProfile, False)

                        oPayment.I_Client = "24721"
                        ' Prefix and ExtraD1 come from the last payment summed in this group.
                        oPayment.E_AccountPrefix = sE_AccountPrefix
                        oPayment.ExtraD1 = sExtraD1
                        oPayment.MergeCriteria = Left(oPayment.DATE_Payment, 10) & sAccount & sExtraD1
                        oPayment.MATCH_Dim1 = "Handled"
                        oPayment.MergeThis = False
                        oPayment.Exported = False

                    End If
                    ' When no other account was found, the old key makes the next pass count 0 and
                    ' exit.
                    sMergeCriteriaOld = sMergeCriteriaNew
                End If
            Loop

        End If
        ' Both batch totals are zeroed first, so the two Add...OnBatch calls start from 0 and not
        ' from the values set above.
        nMON_InvoiceAmount = 0
        AddInvoiceAmountOnBatch()
        nMON_TransferredAmount = 0
        AddTransferredAmountOnBatch()

        ' Returns the buffer as the import loop left it, so the caller can go on reading from it.
        ReadValrobexJDE_INPAS = sImportLineBuffer

    End Function
    Private Function ReadValrobexJDE_F2100_SE_DK() As String
        Dim bFound As Boolean
        Dim oPayment As Payment

        Try

            bFound = False
            sFormatType = "ReadValrobexJDE_F2100"

            ' This uses the same read-ahead loop as ReadValrobexJDE_CSV_S12, so it also adds at
            ' least one payment per call.
            Do
                'Create a new payment object
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile

                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFound = True

                If oFile.AtEndOfStream = True And EmptyString(sImportLineBuffer) = True Then
                    Exit Do
                End If

            Loop

            ' Updates the batch invoice total once all payments from the file are added.
            AddInvoiceAmountOnBatch()

            ReadValrobexJDE_F2100_SE_DK = sImportLineBuffer

        Catch ex As Exception

            ' Only the message text is carried over, with the reader's name in front of it, so the
            ' caller can tell where the failure happened.
            Throw New Exception("Function: ReadValrobexJDE_F2100_SE_DK_Batch" & vbCrLf & ex.Message)

        End Try

    End Function

End Class
