Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Scripting
Imports System.IO
Imports System.Data.SqlClient
Imports valdeNia.DAL
Imports valdeNia.BabelFiles

Partial Module TreatSpecial
    Private Function MergeAnalyse(ByRef aMergeDebitNotes As Object(,), ByRef aMergeCreditNotes As Object(,), ByRef iTextLimit As Short) As Boolean
        Dim iDebitCounter As Integer
        Dim iCreditCounter As Integer
        Dim nUnusedAmount As Double
        Dim nLimit As Short
        Dim bAllOK As Boolean

        ' New way of distributing debitnotes into creditnotes
        ' Skips use of prevously set dictionary 36

        ' For all credit-notes, try to fit one or more debitnotes.

        ' May use a limit on how much text we can put into debitnotes. This must be avoided!
        ' Therefore we prepare by reducing the available amount on each credick note for the
        ' largest debitnotes. The sort of debitnotes should be done in reverse order than the
        ' way we wrote them out on export (The textline with the highest value should be beginning)
        ' Doing it this way, we will reserve a little more room (In Credit notes) for the largest debets,
        ' than we write at export. (This is due to the fact that theese will use more lines than the
        ' smallest debets)
        ' ====================================================================================

        ' Remember that aMergeDebitNotes consists of 6 numbers
        ' aMergeDebitNotes(0, iDebitCounter) = the original storage position (As we may have to resort arrays)
        ' aMergeDebitNotes(1, iDebitCounter) = Original amount
        ' aMergeDebitNotes(2, iDebitCounter) = Reduced amount (Deviation)
        ' aMergeDebitNotes(3, iDebitCounter) = Original storage positon of the creditnote where this debit has been applied
        ' aMergeDebitNotes(4, iDebitCounter) = Unused amount on this creditnote after this deviation has been applied
        ' aMergeDebitNotes(5, iDebitCounter) = Storage position on the creditnote for this invoice
        ' aMergeCreditNotes consists of 5 numbers
        ' aMergeCreditNotes(0, iCreditCounter) = the original storage position (As we may have to resort arrays)
        ' aMergeCreditNotes(1, iCreditCounter) = Original amount
        ' aMergeCreditNotes(2, iCreditCounter) = Original Remaining textlength
        ' aMergeCreditNotes(3, iCreditCounter) = Storage position on the debitnote where this credit has been applied
        ' aMergeCreditNotes(4, iCreditCounter) = Unused amount from this creditnote after the mergeing

        ' Sort Debits in DESCENding order by amount (Use prev. dictionary sort-engine)
        vb_Utils.QuickSortADO(aMergeDebitNotes, LBound(aMergeDebitNotes, 2), UBound(aMergeDebitNotes, 2), 1, "DESC")
        ' Sort Credits in ASCENding order by amount (Use prev. dictionary sort-engine)
        vb_Utils.QuickSortADO(aMergeCreditNotes, LBound(aMergeCreditNotes, 2), UBound(aMergeCreditNotes, 2), 1, "ASC")

        ' What if we only have one creditnote, skip the rest
        If UBound(aMergeCreditNotes, 2) = 0 And IsNothing(aMergeCreditNotes(0, 0)) Then

            ' A single slot with nothing in column 0 is treated as no credits to distribute, and
            ' this counts as success.
            bAllOK = True  ' Quick return (Signal that nothing
            ' happened. There is only one creditnote for this debitnote anyway

        Else


            ' For all debitnotes (After sort)
            For iDebitCounter = 0 To UBound(aMergeDebitNotes, 2)

                ' Amount and line budget restart for every debit, so the limit applies per debit
                ' and not across the whole set.
                nUnusedAmount = aMergeDebitNotes(1, iDebitCounter) ' Amount
                nLimit = iTextLimit 'Remaining lines for actual creditnote on export

                '-- Begin to search for creditnotes to put the debitnote into
                For iCreditCounter = 0 To UBound(aMergeCreditNotes, 2)

                    ' Column 3 stays Nothing until some debit claims the credit, so each credit is
                    ' assigned to at most one debit. The first debit in sorted order that fits
                    ' gets it.
                    If IsNothing(aMergeCreditNotes(3, iCreditCounter)) Then
                        ' Creditnote not used yet, see if we can use it now

                        ' Added test on textlength so we don't exceed the textlimit
                        ' First test on amounts (As the EB 100 character-option
                        ' uses 0 as a limit)
                        If nUnusedAmount > Math.Abs(aMergeCreditNotes(1, iCreditCounter)) And nLimit >= aMergeCreditNotes(2, iCreditCounter) Then
                            ' We managed to fit it in
                            ' Remember debitnoteposition in creditnote-array
                            aMergeCreditNotes(3, iCreditCounter) = aMergeDebitNotes(0, iDebitCounter)
                            ' Add amount of creditnote
                            nUnusedAmount = nUnusedAmount + aMergeCreditNotes(1, iCreditCounter) ' Amount
                            ' Decrease remainig textlines
                            nLimit = nLimit - aMergeCreditNotes(2, iCreditCounter)
                        End If

                    End If

                Next iCreditCounter

            Next iDebitCounter

            bAllOK = True

            ' Test if all credits are used
            For iCreditCounter = 0 To UBound(aMergeCreditNotes, 2)
                ' One credit left unassigned makes the whole result False, even if every debit was
                ' processed.
                If IsNothing(aMergeCreditNotes(3, iCreditCounter)) Then
                    bAllOK = False
                    Exit For
                End If
            Next iCreditCounter

        End If ' If UBound(aMergeCreditNotes, 2) = 0 And IsNothing(aMergeCreditNotes(0, 0)) Then

        MergeAnalyse = bAllOK

    End Function
    Public Function TreatFIProject(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oProfile As valdeNia.Profile) As Boolean
        Dim bReturnValue As Boolean
        bReturnValue = True
        ' The OCR matching flag is set before saving so that MATCH_SaveData runs with it on.
        oBabelFiles.MATCH_MatchOCR = True
        If Not oBabelFiles.MATCH_SaveData(False, False, True, False, "", False, False) Then
            bReturnValue = False
            ' The user sees a message and the function returns False instead of throwing.
            MsgBox("Error when saving FIK-data to database. - Aborts!", MsgBoxStyle.Critical)
        End If
        TreatFIProject = bReturnValue
    End Function
    Public Function TreatFIProjectUpdateExportedFlag(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim myDAL As valdeNia.DAL = Nothing
        Dim sSQL As String = ""
        Dim i As Short
        Dim bExported As Boolean
        Dim bReturnValue As Boolean = True

        Try
            ' Company_ID is always 1 in the WHERE clause.
            i = 1
            bExported = True
            myDAL = New valdeNia.DAL
            myDAL.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not myDAL.ConnectToDB() Then
                Throw New System.Exception(myDAL.ErrorMessage)
            End If

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        sSQL = "UPDATE Payment SET Exported =" & Str(bExported) & " WHERE Company_ID = " & i.ToString
                        sSQL = sSQL & " AND BabelFile_ID =" & oBabelFile.VB_DBBabelFileIndex.ToString
                        sSQL = sSQL & " AND MON_InvoiceAmount =" & oPayment.MON_InvoiceAmount
                        ' Quotes are doubled so the payment date cannot break the SQL literal.
                        sSQL = sSQL & " AND Date_Payment ='" & Replace(oPayment.DATE_Payment, "'", "''") & "'"
                        sSQL = sSQL & " AND REF_Bank1 = '" & vb_Utils.ReplaceIllegalCharactersInString(oPayment.REF_Bank1, False) & "'"
                        sSQL = sSQL & " AND REF_Bank2 = '" & vb_Utils.ReplaceIllegalCharactersInString(oPayment.REF_Bank2, False) & "'"

                        myDAL.SQL = sSQL
                        If myDAL.ExecuteNonQuery() Then
                            ' Every payment must match exactly one row. Zero or several matches
                            ' abort the loop, and rows already updated by earlier statements are
                            ' not undone here.
                            If myDAL.RecordsAffected = 1 Then
                                bReturnValue = True
                            Else
                                Throw New System.Exception("No records affected" & vbCrLf & myDAL.ErrorMessage)
                            End If
                        Else
                            Throw New System.Exception(vb_Utils.LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & myDAL.ErrorMessage)
                        End If
                    Next
                Next
            Next

        Catch ex As Exception
            ' The connection is closed before rethrowing, so failures reach the caller as an
            ' exception and never as a False return value.
            If Not myDAL Is Nothing Then
                myDAL.Close()
                myDAL = Nothing
            End If
            bReturnValue = False
            Throw New System.Exception("Function: TreatFIProjectUpdateExportedFlag" & vbCrLf & ex.Message)
        End Try

        If Not myDAL Is Nothing Then
            myDAL.Close()
            myDAL = Nothing
        End If

        TreatFIProjectUpdateExportedFlag = bReturnValue

    End Function

    Public Function TreatLorletia(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef oProfile As valdeNia.Profile) As Boolean
        On Error GoTo errTreatLorletia

        Dim sAccount As String
        Dim bFoundClient As Boolean

        sAccount = ""
        For Each oBabelFile In oBabelFiles

            'Find the account
            If vb_Utils.EmptyString(oBabelFile.ClientNo) Then
                ' Processing stops at the first file that has no client number. Files before it
                ' have already had their payments updated.
                Err.Raise(10001, "TreatLorletia", "Finner ikke klientnummeret på importfilen " & oBabelFile.FilenameIn & "." & vbCrLf & vbCrLf & "Kontakt ZenlaFen!")
            End If

            bFoundClient = False
            For Each oFilesetup In oProfile.FileSetups

                For Each oClient In oFilesetup.Clients
                    If oClient.ClientNo = oBabelFile.ClientNo Then
                        ' Find the account
                        For Each oaccount In oClient.Accounts
                            ' If a client has several accounts, the last one in the collection is
                            ' the one used. The same holds if the client number appears in several
                            ' file setups.
                            sAccount = oaccount.Account
                            bFoundClient = True
                        Next oaccount
                    End If
                Next oClient
            Next oFilesetup

            If bFoundClient Then
                ' Only an account string of exactly 11 characters is accepted. Any other length
                ' raises an error instead of leaving I_Account unchanged.
                If Len(sAccount) = 11 Then
                    ' Update the I_Account in all periods
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Every payment in every batch of this file gets the same account.
                            oPayment.I_Account = sAccount
                        Next oPayment
                    Next oBatch
                Else
                    Err.Raise(10001, "TreatLorletia", "Finner ingen gyldig konto for klient " & oBabelFile.ClientNo & "." & vbCrLf & vbCrLf & "Kontakt ZenlaFen!")
                End If
            Else
                Err.Raise(10001, "TreatLorletia", "Finner ingen konto for klient " & oBabelFile.ClientNo & "." & vbCrLf & vbCrLf & "Kontakt ZenlaFen!")
            End If
        Next oBabelFile

        TreatLorletia = True
        Exit Function

errTreatLorletia:

        ' Errors are raised again with the source set to this function, and the original number
        ' and text are kept.
        Err.Raise(Err.Number, "TreatLorletia", Err.Description)


    End Function
    Public Function TreatBravara(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oFreetext As valdeNia.Freetext

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    'General code for the paytype "tilgodebeløp" (must not be set in the file, called "M")
                    If oPayment.PayType = "M" Then
                        oPayment.PayType = "D"
                        oPayment.PayCode = "150"
                        For Each oInvoice In oPayment.Invoices
                            ' A default text is added only to invoices with no freetext, so
                            ' existing texts are kept.
                            If oInvoice.Freetexts.Count = 0 Then
                                oFreetext = oInvoice.Freetexts.Add("")
                                oFreetext.Text = "Tilgode strømregning."
                            End If
                        Next oInvoice 'Invoice
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatBravara = True
    End Function

End Module
