Imports valdeNia
Imports valdeNia.BabelFiles
Imports valdeNia.Batch
Imports valdeNia.Payment
Imports valdeNia.Invoice
Imports valdeNia.BabelFile
Imports valdeNia.DataAccess
Imports System.IO
Imports System.IO.File
Partial Module TreatZaldeVia

    Public Function TreatCyverioShipBroker(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' Let the first payment govern;
        Dim e As BabelFile = oBabelFiles.Item(1)
        Dim fs As FileStream
        Dim xlApp As Microsoft.Office.Interop.Excel.Application
        Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook
        Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim sSaver As String
        Dim sBankaccount As String
        Dim sStr As String

        Try

            ' check if any file to read from is connected to the payment file
            If System.IO.File.Exists(oBabelFiles.Item(1).VB_Profile.Custom1Value) Then
                ' Read file with receiving accountno, that match to "fribeløp"-account
                ' To be used to separate FRI-kode (total consignment code) between employess, 

                ' Open and read the Excel file:
                Dim aAccArray(,) As String
                Dim sName As String
                Dim sAccount As String
                Dim lCounter As Long

                sName = ""
                sAccount = ""
                xlApp = New Microsoft.Office.Interop.Excel.Application

                ' The third argument opens the workbook read-only, so the sheet is never written
                ' back.
                xlWorkBook = xlApp.Workbooks.Open(vb_Utils.getlongpath(oBabelFiles.Item(1).VB_Profile.Custom1Value), , True) ' read-only
                xlWorkSheet = xlWorkBook.Worksheets(1)
                ' Save info from the XLS-file into arrays
                ReDim Preserve aAccArray(1, 1)
                ' Row 1 is skipped as a header. Row 2 goes to index 1, so index 0 of the array
                ' stays empty.
                lCounter = 2
                Do
                    ' Reading stops at the first row with an empty name in column 1, or after row
                    ' 200. The empty row is still stored in the last slot before the exit.
                    sName = Strings.Replace(xlWorkSheet.Cells(lCounter, 1).Value, ";", ",") ' Substitute any semicolons to avoid error
                    sAccount = Strings.Replace(xlWorkSheet.Cells(lCounter, 2).Value, ";", ",")
                    aAccArray(0, lCounter - 1) = sName
                    aAccArray(1, lCounter - 1) = sAccount
                    If sName = "" Then
                        Exit Do
                    End If
                    ' ReDim Preserve can only grow the last dimension, which is why rows run along
                    ' the second index. The array is grown one slot ahead of the next write.
                    ReDim Preserve aAccArray(1, lCounter)
                    lCounter = lCounter + 1
                Loop Until lCounter > 200


                xlWorkSheet = Nothing
                xlWorkBook.Close()
                xlWorkBook = Nothing
                xlApp.Quit()
                xlApp = Nothing

                ' Now read array
                ' --------------
                If True Then
                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                If InStr(oPayment.E_Name.ToUpper, "CYVERIO") > 0 Then
                                    sStr = Nothing
                                    For lCounter = 0 To aAccArray.GetUpperBound(1)
                                        ' The payee name is compared with column 2 of the sheet,
                                        ' and on a match the value from column 1 is taken.
                                        If oPayment.E_Name = aAccArray(1, lCounter) Then
                                            sStr = aAccArray(0, lCounter)
                                            Exit For
                                        End If
                                    Next lCounter
                                    ' Insert into oInvoice.Dim3, for use in BabelExport
                                    For Each oInvoice In oPayment.Invoices
                                        ' Every invoice of the payment gets the same Dim3 value.
                                        oInvoice.Dim3 = sStr
                                    Next
                                End If
                            Next
                        Next
                    Next
                End If
            End If


        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                ' The exception carries the payment and the input file name that were current when
                ' it failed.
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If

        Finally
            If Not xlWorkBook Is Nothing Then
                xlWorkBook.Close(False)
            End If
            If Not xlApp Is Nothing Then
                xlApp.Quit()
            End If
        End Try

        Return True

    End Function

    Public Function SOLVETRO_RemoveOCR(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' Remove all "normal" OCR-payments from the batch (those that are given other codes will be kept), Added January 2019
        ' The OCR-payment will be handled as E-fakturapayments, converted back to OCR-file in the EDI-module (Infosoft omkasting)
        Dim lCounter As Long = 0
        Dim bOCR As Boolean
        Dim lCount As Long
        Dim iCount As Integer
        Dim sPayCode As String
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                lCount = oBatch.Payments.Count
                lCounter = lCount
                ' Reverse loop: removing position n shifts later payments down, so walking from
                ' the end keeps the unvisited positions stable.
                Do While lCounter >= 1
                    bOCR = vb_Utils.IsOCR(oBatch.Payments(lCounter).PayCode)
                    If bOCR Then
                        ' Payment should be removed from the batch
                        iCount = lCounter
                        oBatch.Payments.Remove(iCount)
                        lCounter = iCount
                    End If
                    lCounter = lCounter - 1
                Loop
            Next
            ' New 05.02.2019
            lCounter = 0
            For Each oBatch In oBabelFile.Batches
                lCounter = lCounter + 1
                ' After the removals, batches and payments are renumbered so that Index runs 1..n
                ' again.
                oBatch.Index = lCounter  ' must reIndex batches
                oBatch.ReIndexPayments()  ' must reIndex payments
            Next oBatch
        Next

        ' remove empty batch
        For Each oBabelfile In oBabelFiles
            ' Do a reverse loop (31.01.06);
            lCount = oBabelFile.Batches.Count
            lCounter = lCount
            Do While lCounter >= 1
                ' Batches left with no payments are dropped, again walking backwards.
                If oBabelFile.Batches(lCounter).Payments.Count = 0 Then
                    iCount = lCounter
                    oBabelFile.Batches.Remove(iCount)
                    lCounter = iCount
                End If
                lCounter = lCounter - 1
            Loop
            lCounter = 0
            For Each oBatch In oBabelFile.Batches
                lCounter = lCounter + 1
                oBatch.Index = lCounter  ' must reIndex batches
            Next oBatch
        Next oBabelfile

        Return True

    End Function
    Public Function SOLVETRO_OCRDoblingForExport(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal sClientNo As String) As Integer
        ' Run after SOLVETRO_DoublingWithNewKeyForExport

        ' Find all OCR-payments, and create a new sequence of the OCR-payment for export in old OCR-format
        ' All other payments should be removed from the sequence in this run !

        ' We will handle actual payments where the paycode has formerly been an OCR;
        ' The paycodes were changed during DoublingWithNewKeyForExport;
        ' F14002; 221=>11 (VISMA/INFOSOFT),112=>I,119=>H 
        ' F14009; 011=>11 (VISMA/INFOSOFT),012=>I,019=>H, 040=>interntransfer, will be removed
        ' F14007; 101=>11 (VISMA/INFOSOFT), 152=>I,162=>H
        ' F14063; 2111=>11 (VISMA/INFOSOFT) , 2112=>97 (VISMA)

        ' What are the other exports from Visma, we don't know anything about them here!

        Dim oBabelFileNew As valdeNia.BabelFile
        Dim oBatchNew As valdeNia.Batch
        Dim oPaymentNew As valdeNia.Payment
        Dim oInvoiceNew As valdeNia.Invoice
        Dim oFreetextNew As valdeNia.Freetext
        Dim lNoOfPayments As Long
        Dim iCounter As Long
        Dim iLocation As Integer
        Dim lCount As Long
        Dim lCounter As Long = 0
        Dim iCount As Integer = 0
        Dim oNewBatch As Batch = Nothing
        Dim oNewPayment As Payment = Nothing
        Dim lMatchCounter As Long
        Dim lNewMatchCounter As Long
        Dim lMatchNo As Long
        Dim sOldUniqueKeyID As String

        sOldUniqueKeyID = ""
        lMatchCounter = 0
        lNewMatchCounter = 0
        iCount = 1

        For Each oBabelFile In oBabelFiles

            lNoOfPayments = 0
            lCounter = 0
            lNewMatchCounter = 0
            ' The batch count is read before any copies are appended, so this loop visits only the
            ' original batches and never the copies added at the end of the file.
            lMatchCounter = oBabelFile.Batches.Count
            If lMatchCounter > 0 Then
                For lCounter = 1 To lMatchCounter
                    ' At the moment, all payments are inside a single batch, old or new match
                    ' Treat as if all payments have a new match
                    ' Assuming that there are a single shipping address only, and no motherleverandør etc
                    ' Assuming that all payments has a single invoice only
                    oBatch = oBabelFile.Batches.Item(lCounter)
                    ' 08.02.2019 - new setup; also test if batch contains any OCR paycode
                    ' Must ALWAYS copy, even if no OCR-paycodes;
                    oNewBatch = New valdeNia.Batch
                    ' Every batch gets a copy, even one with no OCR payments. Copies that end up
                    ' empty are dropped by the empty-batch pass below.
                    CopyBatchObject(oBatch, oNewBatch)

                    For Each oPayment In oBatch.Payments
                        ' 08.02.2019 - rewritten to treat all different OCR-paycodes

                        If vb_Utils.IsOCR(oPayment.PayCode) Then

                            oPayment.MATCH_InvoiceERPName = "INFOSOFT"
                            oPaymentNew = oPayment
                            oNewPayment = oNewBatch.Payments.Add("")
                            ' The original payment stays where it is, tagged "INFOSOFT". The copy
                            ' goes into the new batch tagged "VISMA", so each OCR payment appears
                            ' once for each export.
                            CopyPaymentObject(oPaymentNew, oNewPayment, -1)

                            lNoOfPayments = lNoOfPayments + 1
                            oNewPayment.Index = lNoOfPayments
                            oNewPayment.MATCH_InvoiceERPName = "VISMA"
                            ' Create a new OCR-payment for each OCR-entry. Keep same matchno. as corresponding payment above
                            ' Update key for the export, for example 899999
                            ' -----------------------------------------------------------------------------------------------
                            Select Case sClientNo
                                Case "F14002"
                                    ' We handle code I, 11, 12
                                    sOldUniqueKeyID = oNewPayment.Invoices.Item(1).Unique_Id
                                    If Len(sOldUniqueKeyID) = 12 Then ' 221=>11 or 112=>I or 119=>H
                                        If Left$(sOldUniqueKeyID, 2) = "10" Then ' was 112 => I
                                            ' Only the first invoice's key is rewritten, and only
                                            ' when it has exactly 12 characters and a listed
                                            ' prefix. For example, "100000012345" becomes
                                            ' "899999100000012345". Any other key, or a client
                                            ' number not listed here, leaves the copy's key as it
                                            ' was.
                                            oNewPayment.Invoices.Item(1).Unique_Id = "899999" & sOldUniqueKeyID
                                        ElseIf Left$(sOldUniqueKeyID, 2) = "40" Then ' was 119 => H
                                            oNewPayment.Invoices.Item(1).Unique_Id = "899999" & sOldUniqueKeyID
                                        End If

                                    End If
                                Case "F14009"
                                    ' All abroad payments cause problems, and they keep OCR for foreign payments, removed!
                                    ' ------------------------------------------------------------------------------------
                                    sOldUniqueKeyID = oNewPayment.Invoices.Item(1).Unique_Id
                                    If Len(sOldUniqueKeyID) = 12 Then ' 011=>11
                                        If Left$(sOldUniqueKeyID, 2) = "11" Then ' was 011 => 11
                                            oNewPayment.Invoices.Item(1).Unique_Id = "899999" & sOldUniqueKeyID
                                        End If

                                    End If
                                Case "F14007"
                                    sOldUniqueKeyID = oNewPayment.Invoices.Item(1).Unique_Id
                                    If Len(sOldUniqueKeyID) = 12 Then ' was 101 => 11; 152 =>I; 161 => H
                                        If Left$(sOldUniqueKeyID, 2) = "11" Then ' was 101 (87101)
                                            oNewPayment.Invoices.Item(1).Unique_Id = "899999" & sOldUniqueKeyID
                                        ElseIf Left$(sOldUniqueKeyID, 2) = "12" Then ' was 152 (87152)
                                            oNewPayment.Invoices.Item(1).Unique_Id = "899998" & sOldUniqueKeyID
                                        End If
                                    ElseIf Len(sOldUniqueKeyID) = 13 Then ' was 040; Code must be removed from this payment
                                        If Left$(sOldUniqueKeyID, 2) = "40" Then ' was 040 (870040)
                                            ' Mark payment for removal, no code 04, only I,H
                                            oPayment.MATCH_InvoiceERPName = "SLETT"
                                            oPayment.Exported = True
                                        End If
                                    End If
                                Case "F14063"
                                    sOldUniqueKeyID = oNewPayment.Invoices.Item(1).Unique_Id
                                    If Len(sOldUniqueKeyID) = 12 Then ' was 2111 => 11
                                        If Left$(sOldUniqueKeyID, 4) = "2100" Then ' was 2111
                                            oNewPayment.Invoices.Item(1).Unique_Id = "899999" & sOldUniqueKeyID
                                        ElseIf Left$(sOldUniqueKeyID, 4) = "2200" Then ' was 2212
                                            ' This prefix has 5 digits, so a 12-character key
                                            ' becomes 17 characters. The "899999" branches give
                                            ' 18.
                                            oNewPayment.Invoices.Item(1).Unique_Id = "29277" & sOldUniqueKeyID
                                        End If
                                    End If
                            End Select
                        End If
                    Next oPayment

                    If Not oNewBatch Is Nothing Then
                        ' Verify that no other normal payments than OCR are present, and remove;
                        lCount = oNewBatch.Payments.Count
                        iCounter = lCount
                        ' Walk backwards so that removing a payment does not shift positions still
                        ' to be checked. The collection is 1-based.
                        Do While iCounter >= 1
                            ' Need always check as the batch may contain several different OCR-codes to merge;
                            If vb_Utils.IsOCR(oNewBatch.Payments(iCounter).PayCode) = False Then
                                ' Payment should be removed from the batch
                                iLocation = iCounter
                                oNewBatch.Payments.Remove(iLocation)
                                iCounter = iLocation
                            End If
                            iCounter = iCounter - 1
                        Loop

                        ' This index only places the copy after the existing batches. All batches
                        ' are renumbered from 1 after the loop.
                        oNewBatch.Index = oBabelFile.Batches.Count + 1
                        oNewBatch = oBabelFile.Batches.VB_AddWithObjectNoKey(oNewBatch)

                    End If

                Next lCounter

            End If

            ' Reindex batch
            lCounter = 0
            ' Renumber batches and payments 1..n so that the appended copies and the payment Index
            ' set above get consecutive values.
            For Each oBatch In oBabelFile.Batches
                lCounter = lCounter + 1
                oBatch.Index = lCounter  ' must reIndex batches
                oBatch.ReIndexPayments()  ' must reIndex payments
            Next oBatch
        Next

        ' remove empty batch
        For Each oBabelfile In oBabelFiles
            ' Do a reverse loop (31.01.06);
            lCount = oBabelFile.Batches.Count
            lCounter = lCount
            ' Reverse loop, so removing a batch does not skip the one after it.
            Do While lCounter >= 1
                If oBabelFile.Batches(lCounter).Payments.Count = 0 Then
                    iLocation = lCounter
                    oBabelFile.Batches.Remove(iLocation)
                    lCounter = iLocation
                End If
                lCounter = lCounter - 1
            Loop
            lCounter = 0
            For Each oBatch In oBabelFile.Batches
                lCounter = lCounter + 1
                oBatch.Index = lCounter  ' must reIndex batches
            Next oBatch
        Next oBabelfile

        ' Reset amounts in batch and file objects
        Dim dMonInvoiceAmount As Double = 0.0
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                dMonInvoiceAmount = 0
                For Each oPayment In oBatch.Payments
                    dMonInvoiceAmount = dMonInvoiceAmount + oPayment.MON_InvoiceAmount
                Next
                ' The batch total is the sum of its remaining payments, e.g. 100.00 + 250.50 gives
                ' 350.50. It must run after the removals above so that dropped payments are not
                ' counted.
                oBatch.MON_InvoiceAmount = dMonInvoiceAmount
            Next
        Next

        ' iCount is set to 1 before the loops and never changed, so this always returns 1.
        Return iCount
    End Function
    Public Function TreatPelvazaISO(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oFreetext As Freetext
        Dim sPaytype As String
        Dim sOldUniqueKeyID As String
        Dim bOK As Boolean
        Dim lCounter3 As Long, lCounter As Long
        Dim lCounter2 As Long
        Dim bPayment As Boolean
        Dim bBatchMoved As Boolean
        Dim lEUtoBANK_CountryCode As Long

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' Set E_Countrycode to code in account;
                    For Each oPayment In oBatch.Payments
                        ' Only payments of type "I" whose country code is "EU" are changed.
                        If oPayment.PayType = "I" Then
                            If oPayment.E_CountryCode = "EU" Then
                                ' Sources are tried in this order: the bank country code, the
                                ' first two letters of an IBAN account, the SWIFT/BIC code, and
                                ' finally "NO".
                                If Len(oPayment.BANK_CountryCode.Trim) > 1 Then
                                    oPayment.E_CountryCode = oPayment.BANK_CountryCode
                                Else

                                    If vb_Utils.IsIBANNumber(oPayment.E_Account, False, True, "") Then
                                        oPayment.E_CountryCode = Left(oPayment.E_Account, 2)
                                    Else

                                        ' Len of an empty or Nothing code is 0, so that case falls
                                        ' through to "NO". In a BIC, characters 5-6 are the
                                        ' country, e.g. "ABCDSEXX" gives "SE".
                                        If Len(oPayment.BANK_SWIFTCode) > 6 Then
                                            ' Set countrycode from Bank_swiftcode (5th and 6th digits)
                                            oPayment.E_CountryCode = Mid(oPayment.BANK_SWIFTCode, 5, 2)
                                        Else
                                            ' last choice is Norway
                                            oPayment.E_CountryCode = "NO"
                                        End If

                                    End If

                                End If
                            End If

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

        Finally

        End Try
        Return True

    End Function

End Module
