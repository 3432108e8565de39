' Flags proposed matches and writes general-ledger lines for a payment collection, each routine
' walking the same nesting of files, batches, payments and invoices.
' TreatDRADERAAddProposedMatchedMark only changes match state in memory. TreatDallelinKraftGLFile
' reads match state and appends two fixed-width lines per qualifying invoice to a text file. The
' writer only picks up invoices whose match type is MatchedOnGLAccount. The marker sets
' MatchedOnInvoiceNo, so invoices it marks are not written by the writer.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports Microsoft.VisualBasic.Compatibility
Imports System.IO

Partial Module TreatSpecial

    ''' <summary>
    ''' Promotes unmatched payments that carry a value in ExtraD3 to matched, using that value as
    ''' the match ID of their final invoices. Returns True after a full pass.
    ''' </summary>
    Function TreatDRADERAAddProposedMatchedMark(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        TreatDRADERAAddProposedMatchedMark = False
        ' A runtime error jumps to the label at the end without re-raising, so the function then
        ' returns False and changes already made stay in place.
        On Error GoTo TreatSpecialError

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Payments whose E_Name is exactly "Teller" are skipped, as are payments
                    ' already in any state other than NotMatched.
                    If oPayment.E_Name <> "Teller" Then
                        If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.NotMatched Then
                            If Not EmptyString(oPayment.ExtraD3) Then
                                ' The payment is marked matched even when none of its invoices is
                                ' final, in which case no invoice receives the ID.
                                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_Final Then
                                        ' Every final invoice of the payment gets the same ID
                                        ' taken from ExtraD3.
                                        oInvoice.MATCH_ID = oPayment.ExtraD3
                                        oInvoice.MATCH_Matched = True
                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnInvoiceNo
                                    End If
                                Next oInvoice
                            End If
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' Only reached when the whole loop ran without error; the error path leaves the False set
        ' at the start.
        TreatDRADERAAddProposedMatchedMark = True
        Exit Function

TreatSpecialError:

    End Function
    ''' <summary>
    ''' For each final invoice matched on a GL account, appends a credit line and a debit line to the
    ''' GL file and flags its payment as exported. Any error is raised again to the caller.
    ''' </summary>
    Public Function TreatDallelinKraftGLFile(ByRef oBabelFiles As BabelFiles, ByRef sGLFileFixed As String, ByRef bGLBank As Boolean) As Boolean
        ' Any error, including the one raised for a missing client, goes to the handler at the
        ' end, which raises it again under this function's name.
        On Error GoTo TreatQuariviaError

        Dim fsT As Scripting.TextStream
        Dim fs As New Scripting.FileSystemObject
        Dim bFirstClient As Boolean
        Dim sLine As String
        Dim sOldAccount As String
        Dim nCurrentAbsAmount As Double
        Dim nClientNumber As Short
        Dim sRegnskapsdato As String
        Dim sBilagsnummer As String
        Dim sBilagstype As String
        Dim nLinenumber As Integer
        Dim sClient As String
        Dim sBeskrivelse As String
        Dim sBeskrivelse2 As String
        Dim sInvoiceno As String
        Dim sAccountingAccount As String
        Dim sVoucherNo As String
        Dim sStatus As String
        Dim bLineAdded As Boolean
        Dim nShortAmount As Double
        Dim nVoucherNo As Short
        Dim sAccountingInstruction As String, sVoucher As String
        Dim sGLFilename As String

        ' New 06.02.2019. Replace dynamic date and time stamp before use
        sGLFilename = vb_Utils.ReplaceDateTimeStamp(sGLFileFixed, False)

        bLineAdded = False
        sOldAccount = ""
        sAccountingInstruction = ""
        sVoucher = ""
        ' nShortAmount sums every written invoice amount across all files, and bLineAdded records
        ' whether any line was written.
        nVoucherNo = -1
        nShortAmount = 0
        TreatDallelinKraftGLFile = False

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                If oBatch.Payments.Count > 0 Then
                    ' Client and GL account are looked up only when the first payment's I_Account
                    ' differs from the previous batch's, so consecutive batches on the same
                    ' account reuse the earlier lookup.
                    If sOldAccount <> oBatch.Payments.Item(1).I_Account Then
                        sOldAccount = oBatch.Payments.Item(1).I_Account
                        oClient = Start.FindClient(oBabelFile.VB_Profile, oBabelFile.VB_FileSetupID, sOldAccount, oBabelFile.FilenameIn, 1, False)
                        nClientNumber = oBabelFile.VB_FileSetupID
                        If oClient Is Nothing Then
                            ' Raised when no client is found for the account. The handler replaces
                            ' the source name here with this function's name but keeps the number
                            ' and description.
                            Err.Raise(15701, "TreatNRXGLFile", LRS(15701, sOldAccount, Nothing, Nothing))
                        End If
                        ' If no client account matches, sAccountingAccount keeps the value found
                        ' for an earlier client.
                        For Each oaccount In oClient.Accounts
                            If Trim(sOldAccount) = Trim(oaccount.Account) Then
                                sAccountingAccount = Trim(oaccount.GLAccount)
                                Exit For
                            End If
                        Next
                    End If

                    For Each oPayment In oBatch.Payments
                        ' May have more than one invoice
                        ' If so, retrieve combined description from all
                        Dim iNumberOfTexts As Short
                        ' The counter spans all original invoices of the payment, so at most two
                        ' free texts in total go into the description, taken in the order the
                        ' invoices and their texts come.
                        iNumberOfTexts = 0
                        sBeskrivelse = ""
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Original Then
                                For Each oFreeText In oInvoice.Freetexts
                                    iNumberOfTexts = iNumberOfTexts + 1
                                    If iNumberOfTexts = 1 Then
                                        sBeskrivelse = RTrim$(oFreeText.Text)
                                    ElseIf iNumberOfTexts = 2 Then
                                        sBeskrivelse = sBeskrivelse & " " & RTrim$(oFreeText.Text)
                                    Else
                                        ' This leaves only the free-text loop. Later original
                                        ' invoices still run it, but the counter is already past
                                        ' 2, so they add nothing.
                                        Exit For
                                    End If
                                Next oFreeText
                            End If
                        Next oInvoice
                        ' For example, payer name "NAME" with original texts "A", "B", "C" gives
                        ' "NAME A B".
                        sBeskrivelse = Trim$(oPayment.E_Name) & " " & sBeskrivelse

                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then
                                If oInvoice.MATCH_Matched Then
                                    ' Only final, matched invoices with match type
                                    ' MatchedOnGLAccount produce output, and each one produces one
                                    ' credit line and one debit line.
                                    If oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnGLAccount Then
                                        sBeskrivelse2 = sBeskrivelse
                                        For Each oFreeText In oInvoice.Freetexts
                                            ' Each text with qualifier above 2 is put in front, so
                                            ' qualifiers 3 "X" then 4 "Y" give "Y X " followed by
                                            ' the base description.
                                            If oFreeText.Qualifier > 2 Then
                                                ' must add texts after No 2 here as well
                                                sBeskrivelse2 = RTrim$(oFreeText.Text) & " " & sBeskrivelse2
                                            End If
                                        Next oFreeText

                                        ' The signed invoice amount is used as is. Str gives the
                                        ' plain number with a "." decimal separator and no
                                        ' thousands grouping.
                                        nCurrentAbsAmount = oInvoice.MON_InvoiceAmount
                                        nShortAmount = nShortAmount + nCurrentAbsAmount
                                        bLineAdded = True
                                        sLine = ""

                                        ' First for creditline;
                                        sLine = sLine & PadRight(sClient, 12, " ")
                                        sLine = sLine & PadRight(sRegnskapsdato, 2, " ")
                                        sLine = sLine & PadRight(sBilagsnummer, 2, " ")
                                        sLine = sLine & PadRight(sBilagstype, 2, " ")
                                        sLine = sLine & PadRight(oInvoice.MATCH_ID, 8, " ")
                                        sLine = sLine & PadRight(sInvoiceno, 8, " ")
                                        sLine = sLine & Space(8)
                                        sLine = sLine & Space(8)
                                        sLine = sLine & Space(8)
                                        sLine = sLine & PadRight(Trim$(Str(nLinenumber)), 12, " ")
                                        sLine = sLine & Space(4)
                                        sLine = sLine & Space(4)
                                        sLine = sLine & "0 "
                                        sLine = sLine & "NOK"
                                        ' The credit line writes the amount with its sign
                                        ' reversed, using a 16-character field. A positive 1250
                                        ' becomes "-" plus PadLeft("1250",15,"0"), giving
                                        ' "-000000000001250". A negative amount is negated before
                                        ' Str so no minus sign appears. For example, -300 gives
                                        ' "0000000000000300".
                                        If nCurrentAbsAmount > 0 Then
                                            sLine = sLine & "-" & PadLeft((Trim$(Str(nCurrentAbsAmount))), 15, "0")
                                        ElseIf nCurrentAbsAmount = 0 Then
                                            sLine = sLine & PadLeft((Trim$(Str(nCurrentAbsAmount))), 16, "0")
                                        Else
                                            sLine = sLine & PadLeft((Trim$(Str(nCurrentAbsAmount * -1))), 16, "0")
                                        End If
                                        ' The same signed amount is written a second time in the
                                        ' next 16-character field.
                                        If nCurrentAbsAmount > 0 Then
                                            sLine = sLine & "-" & PadLeft((Trim$(Str(nCurrentAbsAmount))), 15, "0")
                                        ElseIf nCurrentAbsAmount = 0 Then
                                            sLine = sLine & PadLeft((Trim$(Str(nCurrentAbsAmount))), 16, "0")
                                        Else
                                            sLine = sLine & PadLeft((Trim$(Str(nCurrentAbsAmount * -1))), 16, "0")
                                        End If
                                        sLine = sLine & Space(11)
                                        sLine = sLine & "0000000000000000"
                                        sLine = sLine & PadRight(sBeskrivelse2, 50, " ")
                                        ' Every line in a batch carries the value date of the
                                        ' batch's first payment, not of its own payment.
                                        sLine = sLine & oBatch.Payments.Item(1).DATE_Value
                                        sLine = sLine & sStatus
                                        sLine = sLine & PadRight(Trim$(Str(nLinenumber)), 8, " ")
                                        sLine = sLine & sVoucherNo
                                        ' Trailing blanks pad the record out to its fixed width.
                                        sLine = sLine & Space(271)
                                        ' The file is opened on the first line written, in append
                                        ' mode, creating it if missing, as ASCII. If no invoice
                                        ' qualifies, the file is neither created nor touched.
                                        If fsT Is Nothing Then
                                            fsT = fs.OpenTextFile(sGLFilename, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
                                        End If
                                        fsT.WriteLine(sLine)
                                        ' ------ End credit line ------

                                        ' Then for debitline;
                                        sLine = ""
                                        sLine = sLine & PadRight(sClient, 12, " ") ' 001-012 - Selskapets organisasjonsnummer
                                        sLine = sLine & PadRight(sRegnskapsdato, 2, " ") ' 013 - 014 Regnskapsvirksomhetstype
                                        sLine = sLine & PadRight(sBilagsnummer, 2, " ") ' 015-016 Sesong
                                        sLine = sLine & PadRight(sBilagstype, 2, " ") ' 017-018 Behandlingsklasse
                                        sLine = sLine & PadRight(sAccountingAccount, 8, " ") ' 019-026 GL-konto/Hovedbokskonto (Kildeselskap)
                                        sLine = sLine & PadRight(sInvoiceno, 8, " ") ' 027-034 Motpartsnummer
                                        sLine = sLine & Space(8) ' 035-042 Varenummer
                                        sLine = sLine & Space(8) ' 043-050 Avdeling
                                        sLine = sLine & Space(8) ' 051-058 Prosjekt
                                        sLine = sLine & PadRight(Trim$(Str(nLinenumber)), 12, " ") ' 059-070 På ref
                                        sLine = sLine & Space(4) ' 071-074 Tilbud-ref
                                        sLine = sLine & Space(4) ' 075-078 Artikkel
                                        sLine = sLine & "0 "
                                        sLine = sLine & "NOK"

                                        ' The debit line keeps the amount's own sign, the reverse
                                        ' of the credit line. 1250 gives "0000000000001250" and
                                        ' -300 gives "-000000000000300", so each pair of lines
                                        ' balances.
                                        If nCurrentAbsAmount < 0 Then
                                            sLine = sLine & "-" & PadLeft((Trim$(Str(nCurrentAbsAmount * -1))), 15, "0")
                                        Else
                                            sLine = sLine & PadLeft((Trim$(Str(nCurrentAbsAmount))), 16, "0")
                                        End If
                                        If nCurrentAbsAmount < 0 Then
                                            sLine = sLine & "-" & PadLeft((Trim$(Str(nCurrentAbsAmount * -1))), 15, "0")
                                        Else
                                            sLine = sLine & PadLeft((Trim$(Str(nCurrentAbsAmount))), 16, "0")
                                        End If

                                        sLine = sLine & Space(11)
                                        sLine = sLine & "0000000000000000"
                                        sLine = sLine & PadRight(sBeskrivelse2, 50, " ")
                                        sLine = sLine & oBatch.Payments.Item(1).DATE_Value
                                        sLine = sLine & sStatus
                                        sLine = sLine & PadRight(Trim$(Str(nLinenumber)), 8, " ")
                                        sLine = sLine & sVoucherNo
                                        sLine = sLine & Space(271)
                                        fsT.WriteLine(sLine)

                                        ' The flag is set on the payment, not the invoice, once
                                        ' any of its invoices has been written.
                                        oPayment.Exported = True
                                    End If
                                End If
                            End If
                        Next oInvoice
                    Next oPayment
                End If
            Next oBatch
        Next oBabelFile

        'Close the text file
        If Not fsT Is Nothing Then
            ' Closing flushes the appended lines. The stream is only set when at least one line
            ' was written.
            fsT.Close()
            fsT = Nothing
        End If

        If Not fs Is Nothing Then
            fs = Nothing
        End If

        oaccount = Nothing
        oClient = Nothing

        TreatDallelinKraftGLFile = True
        On Error GoTo 0
        Exit Function

TreatQuariviaError:
        ' Raises the error again with its original number and description, so the caller sees the
        ' failure; this function does not return False.
        Err.Raise(Err.Number, "TreatDallelinKraftGLFile", Err.Description)
    End Function

End Module
