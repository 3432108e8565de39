' Rewrites already parsed payment data in place for particular setups by walking the BabelFiles,
' Batches, Payments and Invoices hierarchy with nested For Each loops. It numbers matched payments
' from a client voucher counter held in the profile, copies a "00" status down to payments and
' invoices, shortens KID and own-reference values, fills in report settings, and runs
' invoice-number matching driven by description patterns. The routines share no state except the
' client voucher counter, which the voucher routine reads first and then writes back. Two routines
' re-raise errors under their own name, and TreatLormenia reports an error by returning False
' instead.
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports valdeNia.Payment
Imports System.Text.RegularExpressions

Partial Module TreatSpecial

    ''' <summary>
    ''' Numbers matched payments in sequence, carrying on from the VoucherNo of the first client
    ''' under the file setup that the first BabelFile belongs to. For example, with a stored counter
    ''' of "100" and three matched payments, they get "101", "102" and "103", and the client is
    ''' saved as "103". If no file setup matches, the count starts at 0, so the first voucher is
    ''' "1", and nothing is written back.
    ''' </summary>
    Public Function TreatSpecialAddVoucherNoCalnenor(ByRef oVoucherBabelFiles As valdeNia.BabelFiles, ByRef oProfile As valdeNia.Profile) As Object
        On Error GoTo ErrorHandler

        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        ' Added 03.03.2010
        Dim oFileSetup As valdeNia.FileSetup
        Dim iFileSetup_ID As Short
        Dim oClient As valdeNia.Client
        Dim oFileSetup2 As valdeNia.FileSetup
        Dim oClient2 As valdeNia.Client
        '--- END Addition 03.03.2010
        Dim iVoucherNo As Integer
        Dim sReturnFromFunction As String = ""
        Dim bVoucherNoSet As Boolean = False

        If oVoucherBabelFiles.Count > 0 Then
            ' Only the first BabelFile's setup ID is used, so the whole collection is taken to
            ' belong to one file setup.
            iFileSetup_ID = oVoucherBabelFiles.Item(1).VB_FileSetupID
            ' Need to find the correct clients for the current FileSetup
            Dim bFoundClientInProfile As Boolean
            bFoundClientInProfile = False
            For Each oFileSetup2 In oVoucherBabelFiles.VB_Profile.FileSetups
                If Val(oFileSetup2.FileSetup_ID) = iFileSetup_ID Then
                    For Each oClient2 In oFileSetup2.Clients
                        ' Val turns an empty or non-numeric counter into 0, so numbering then
                        ' starts at 1.
                        iVoucherNo = CInt(Val(Trim$(oClient2.VoucherNo)))
                        bFoundClientInProfile = True
                        Exit For
                    Next oClient2
                End If
                If bFoundClientInProfile Then
                    Exit For
                End If
            Next oFileSetup2


            For Each oBabelFile In oVoucherBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Any payment at all sets this flag, even an unmatched one, so the counter
                        ' is written back whenever a payment exists.
                        bVoucherNoSet = True
                        If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                            iVoucherNo = iVoucherNo + 1
                            ' Str puts a leading space before positive numbers, and Trim$ removes
                            ' it.
                            oPayment.VoucherNo = Trim$(Str(iVoucherNo))
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

            If bVoucherNoSet = True Then
                ' update clientsetup;
                bFoundClientInProfile = False
                ' Writes the final counter to the same first client it was read from. Profile,
                ' file setup and client are all marked Changed so the new value is saved.
                For Each oFileSetup In oVoucherBabelFiles.VB_Profile.FileSetups
                    If Val(oFileSetup.FileSetup_ID) = iFileSetup_ID Then
                        For Each oClient In oFileSetup.Clients
                            oClient.VoucherNo = Trim$(Str(iVoucherNo))
                            oVoucherBabelFiles.VB_Profile.Status = valdeNia.Profile.CollectionStatus.Changed
                            oFileSetup.Status = valdeNia.Profile.CollectionStatus.Changed
                            oClient.Status = valdeNia.Profile.CollectionStatus.Changed
                            bFoundClientInProfile = True
                            Exit For
                        Next oClient
                    End If
                    If bFoundClientInProfile Then
                        Exit For
                    End If
                Next oFileSetup

            End If
        End If

        On Error GoTo 0
        Exit Function

ErrorHandler:
        ' Re-raises the original error number and description with this function's name as source,
        ' so the caller sees where it failed.
        Err.Raise(Err.Number, "TreatSpecialAddVoucherNoCalnenor", Err.Description)

    End Function
    Public Function TreatRemoveStatusCodes(ByRef oBabelFiles As valdeNia.BabelFiles) As Object

        ' remove statuscodes from payments
        For Each oBabelFile In oBabelFiles
            ' Only files whose own status is "00" pass that value down to every payment and
            ' invoice inside them. Files with any other status are left as they are.
            If oBabelFile.StatusCode = "00" Then
                For Each oBatch In oBabelFile.Batches()
                    For Each oPayment In oBatch.Payments
                        oPayment.StatusCode = "00"
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.StatusCode = "00"
                        Next
                    Next
                Next
            End If
        Next


    End Function
    Public Function TreatVALROBEX_DK(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' here we change KID No back to what we got for VALROBEX when we extracted to PelnoVik
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Only PayCode "510" payments are rewritten. Positions 7 to 9 of Unique_Id
                    ' choose how it is cut: "1234560001234567" becomes "1234567" (positions 10 to
                    ' 16), while "1234561123456789" becomes "123456789" (positions 8 to 16).
                    If oPayment.PayCode = "510" Then
                        For Each oInvoice In oPayment.Invoices
                            If Mid(oInvoice.Unique_Id, 7, 3) = "000" Then
                                oInvoice.Unique_Id = Mid(oInvoice.Unique_Id, 10, 7)
                            Else
                                oInvoice.Unique_Id = Mid(oInvoice.Unique_Id, 8, 9)
                            End If
                        Next
                    End If
                Next
            Next
        Next

        Return True

    End Function
    Public Function TreatLormenia(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        On Error GoTo ErrorHandler

        ' remove 001/ in front of REF_Own
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Only an exact "001/" prefix is removed, so "001/ABC" becomes "ABC". A value
                    ' that is shorter or has no prefix is left unchanged.
                    If Left(oPayment.REF_Own, 4) = "001/" Then
                        oPayment.REF_Own = Mid(oPayment.REF_Own, 5)
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        Return True

ErrorHandler:
        Return False
    End Function
    Public Function TreatDRADERA_ReportAccountTotals(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' Is special: TELNOFEN
        ' The report can only be used as an extra report - reports all payments in one file if OCR is located in file

        Dim bHasOCR As Boolean
        Dim oBabelReport As valdeNia.BabelReport
        Dim oReport As valdeNia.Report

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' A payment counts as OCR when its PayCode is "602".
                    If oPayment.PayCode = "602" Then
                        bHasOCR = True
                    End If
                Next oPayment
            Next
        Next

        ' Sets up a BabelReport over the same BabelFiles with report number "001", detail level 0,
        ' preview on, printing off and the "TELNOFEN" special. Both objects are released before
        ' the function returns True.
        oBabelReport = New valdeNia.BabelReport


        oReport = New valdeNia.Report

        oBabelReport.BabelFiles = oBabelFiles

        oReport.ReportNo = "001"
        oReport.Heading = "Buntsummer manuelle innbetalinger"
        oReport.DetailLevel = 0
        oReport.Preview = True
        oReport.Printer = False

        oBabelReport.Special = "TELNOFEN"

        oBabelReport = Nothing
        oReport = Nothing

        Return True


    End Function

    Public Function TreatSelvaTix_SE(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' 19.10.2021
        ' new MATCH-object needs info about OCR-accounts, and Kid-numbers used for OCR
        ' We have a file with OCR-accounts and KID-numbers, not linked to a Client
        Dim sMykeyAccount As String
        Dim sDescription(,) As String
        Dim sOldAccount As String
        Dim sOldClientNo As String
        Dim sClientNo As String
        Dim sKIDNumbers(,) As String
        Dim bCorrectKID As Boolean
        Dim retString As String
        Dim nMatched As Integer
        Dim iCountRows As Integer
        Dim iCountColumn As Integer
        Dim iLastInvoiceIndex As Short
        Dim iCountPossibleInvoices As Short
        Dim bOnServer As Boolean

        On Error GoTo ErrorHandler

        For Each oBabelFile In oBabelFiles
            sOldAccount = ""
            sOldClientNo = ""
            For Each oBatch In oBabelFile.Batches
                ' Empty batches are skipped before any lookup is done. The first payment's
                ' I_Account stands for the whole batch.
                If oBatch.Payments.Count > 0 Then
                    ' The client lookup is repeated only when the account changes from one batch
                    ' to the next. The account and client are reset for each BabelFile.
                    If oBatch.Payments.Item(1).I_Account <> sOldAccount Then
                        ' if not already set, set KeyAccount, find Client - if new Account
                        sOldAccount = oBatch.Payments.Item(1).I_Account
                        sMykeyAccount = sOldAccount
                        oClient = Start.FindClient(oBabelFile.VB_Profile, oBabelFile.VB_FileSetupID, sMykeyAccount, oBabelFile.FilenameIn, oBabelFile.VB_FilenameInNo, False)
                        If oClient Is Nothing Then
                            retString = LRS(15701, sMykeyAccount)
                            ' When no client is found, the error goes through ErrorHandler, which
                            ' raises it to the caller as 15701 with the account in the message.
                            Err.Raise(15701, "TreatSelvaTix_SE", retString)
                            Return False
                        End If
                        ' Description and KID tables are reloaded only when the client number
                        ' changes, so accounts that share a client reuse the loaded arrays.
                        If sOldClientNo <> oClient.ClientNo Then
                            ' set the array with descriptions
                            sClientNo = oClient.ClientNo
                            sOldClientNo = sClientNo
                            sDescription = AutoMatch.FindDescription(oBabelFile.VB_Profile.Company_ID, CInt(oClient.Client_ID), oClient.DBProfile_ID)
                            sKIDNumbers = AutoMatch.FindKIDDescription(oBabelFile.VB_Profile.Company_ID, oClient, CInt(oClient.Client_ID), sMykeyAccount)
                            If Not vb_Utils.Array_IsEmpty(sKIDNumbers) Then
                                bOnServer = True
                            Else
                                bOnServer = False
                            End If
                        End If
                    End If

                    For Each oPayment In oBatch.Payments
                        nMatched = 0
                        iCountColumn = 0
                        iCountRows = 0
                        '-------------------------------------------
                        For iCountRows = 1 To UBound(sDescription, 1)
                            bCorrectKID = False
                            For iCountColumn = 1 To UBound(sDescription, 2)
                                ' Every non-blank pattern in the row is loaded into the payment's
                                ' match fields and extraction is run with it, building the
                                ' candidate invoice numbers checked below.
                                If Len(Trim(sDescription(iCountRows, iCountColumn))) > 0 Then
                                    oPayment.MATCH_NoOfLeadingZeros = 0
                                    oPayment.MATCH_InvoiceDescription = sDescription(iCountRows, iCountColumn)
                                    oPayment.MATCH_ExtractInvoiceNo("")
                                End If

                            Next iCountColumn

                            iLastInvoiceIndex = 0
                            iCountPossibleInvoices = 0
                            ' Steps through the candidate invoice numbers and counts how many
                            ' consecutive candidates point to the same invoice index. A run of
                            ' exactly one candidate is treated as a possible match.
                            For iCountColumn = 1 To CInt(oPayment.MATCH_PossibleNumberOfInvoices)
                                If iCountColumn > 1 Then
                                    oPayment.MATCH_NextInvoice()
                                End If

                                ' Worked example: candidate indexes 2, 2, 3 give a count of 1,
                                ' then 2; when index 3 arrives, the count of 2 is not 1, so the
                                ' count restarts at 1 for index 3. The loop ends with a count of
                                ' 1, so index 3 is matched below.
                                If Not iLastInvoiceIndex = oPayment.MATCH_InvoiceIndex Then
                                    ' The run for the previous index had exactly one candidate.
                                    ' The payment steps back to it, records that candidate's
                                    ' number and the amount of the invoice at iLastInvoiceIndex,
                                    ' and then resets the count.
                                    If iCountPossibleInvoices = 1 Then
                                        ' Previous invoice was the last unmatched one
                                        ' Reset Counter, so that we are checking again
                                        oPayment.MATCH_PreviousInvoice()
                                        oPayment.MATCH_InvoiceMatchID = oPayment.MATCH_InvoiceNumber
                                        oPayment.MATCH_InvoiceAmount = oPayment.Invoices(iLastInvoiceIndex).MON_InvoiceAmount
                                        iLastInvoiceIndex = oPayment.MATCH_InvoiceIndex
                                        iCountPossibleInvoices = 0
                                        ' Lowering the loop counter makes Next land on the same
                                        ' value again. The next pass therefore calls
                                        ' MATCH_NextInvoice again and re-reads the candidate that
                                        ' changed the index, starting a new run for it with a
                                        ' count of 1.
                                        iCountColumn = iCountColumn - 1
                                    Else
                                        ' Previous invoice pointed here may be the last unmatched one
                                        ' Reset Counter, so that we are checking again
                                        iLastInvoiceIndex = oPayment.MATCH_InvoiceIndex
                                        iCountPossibleInvoices = 1
                                    End If
                                Else
                                    ' same invoice pointed to as last time
                                    iCountPossibleInvoices = iCountPossibleInvoices + 1
                                End If
                            Next iCountColumn

                            ' Only the last run, when it holds a single candidate, is passed to
                            ' MATCH_OnInvoiceNo. Earlier single runs only set the match ID and
                            ' amount.
                            If iCountPossibleInvoices = 1 Then
                                ' Previous invoice pointed here may be the last unmatched one
                                oPayment.MATCH_InvoiceMatchID = oPayment.MATCH_InvoiceNumber
                                oPayment.MATCH_InvoiceAmount = oPayment.Invoices(iLastInvoiceIndex).MON_InvoiceAmount
                                bCorrectKID = oPayment.MATCH_OnInvoiceNo(True, "", False, 0, False)
                            End If

                            ' When the payment is matched, each invoice that is both matched and
                            ' final takes its MATCH_ID as Unique_Id. The remaining description
                            ' rows are then skipped.
                            If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched Then
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_Matched Then
                                        If oInvoice.MATCH_Final Then
                                            oInvoice.Unique_Id = oInvoice.MATCH_ID
                                        End If
                                    End If
                                Next
                                Exit For
                            End If

                        Next iCountRows

                    Next
                End If
            Next
        Next

        TreatSelvaTix_SE = True
        On Error GoTo 0
        Exit Function

ErrorHandler:
        ' Re-raises with this function's name as source. This includes error 15701 from the client
        ' lookup.
        Err.Raise(Err.Number, "TreatSelvaTix_SE", Err.Description)

    End Function

End Module
