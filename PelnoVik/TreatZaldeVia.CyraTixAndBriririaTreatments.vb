' Holds customer-specific treatment routines. Each walks the BabelFiles tree of file, batch,
' payment and invoice, and changes it in place: it rewrites fields, removes records or flags
' payments. The routines share no state with one another, so they can be called in any order, and
' each returns True when it finishes. All but the first wrap any exception in a PaymentException;
' when a file was reached, it carries the current payment and the input file name. The two
' routines that remove records walk the collections backwards, then rebuild the amount totals at
' payment, batch and file level.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports System.Reflection.Assembly

Partial Module TreatZaldeVia

    ''' <summary>
    ''' Marks a payment as exported when any of its invoices has an InvoiceNo that is not in the
    ''' workbook list, so one unmatched invoice flags the whole payment. The oProfile parameter is
    ''' not read; the path comes from oBabelFiles.VB_Profile.Custom1Value.
    ''' </summary>
    Public Function Treat_CyraTix_Regnr(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean
        'Exclude invoices that are not in the duedatelist
        'All other invoices are set to Exported = 1 and will not be exported
        Dim lCounter As Integer
        Dim bFound As Boolean = False
        ' Each workbook value is stored at the index equal to its row number, so indexes 0 and 1
        ' are never filled by the reading loop.
        Dim aTmplDueDates(100000) As String
        Dim bReturnValue As Boolean = True
        Dim sTmp As String = ""

        Dim oExcel As Microsoft.Office.Interop.Excel.Application
        Dim oWorkBook As Microsoft.Office.Interop.Excel.Workbook
        Dim oWorkSheet As Microsoft.Office.Interop.Excel.Worksheet
        Dim iRow As Integer
        Dim iBlanks As Integer

        'Get the DueDateList
        If Dir(Trim(oBabelFiles.VB_Profile.Custom1Value)) <> "" Then
            ' Runs only when Dir finds the file at the trimmed path; if the file is missing, the
            ' array keeps its full size unfilled and the invoice loop below still runs against it.
            oExcel = New Microsoft.Office.Interop.Excel.Application
            ' Suppresses Excel dialogs so the automation does not stop on a prompt.
            oExcel.DisplayAlerts = False
            ' The third argument opens the workbook read-only, and only column A of the first
            ' worksheet is read.
            oWorkBook = oExcel.Workbooks.Open(Trim(oBabelFiles.VB_Profile.Custom1Value), , True)
            oWorkSheet = oWorkBook.Worksheets(1)

            ' The loop increments before it reads, so reading starts at row 2 and row 1 is never
            ' read.
            iRow = 1
            iBlanks = 0
            Do
                iRow = iRow + 1
                sTmp = Trim(oWorkSheet.Cells(iRow, 1).Value)
                If Len(sTmp) > 0 Then
                    aTmplDueDates(iRow) = sTmp
                Else
                    ' A cell holding only spaces trims to empty, but its raw value is not empty,
                    ' so it is neither stored nor counted as blank; only truly empty cells count.
                    If oWorkSheet.Cells(iRow, 1).Value = "" Then
                        iBlanks = iBlanks + 1
                    End If
                End If
                ' iBlanks is never reset, so reading stops at the 21st blank cell in total, not
                ' the 21st in a row. Example: rows 2 to 10 filled and row 11 onward empty gives
                ' blanks at rows 11 to 31, exiting with iRow = 31, after which the array is
                ' trimmed to upper bound 32.
                If iBlanks > 20 Then
                    Exit Do
                End If
            Loop

            ' Closes the workbook and quits Excel once the list has been read.
            oWorkBook.Close()
            oWorkBook = Nothing
            oExcel.Quit()
            'Next empty aDueDates
            ReDim Preserve aTmplDueDates(iRow + 1)

        End If
        For Each oBabelFile In oBabelFiles

            For Each oBatch In oBabelFile.Batches

                For Each oPayment In oBatch.Payments

                    For Each oInvoice In oPayment.Invoices

                        ' bFound resets for each invoice, and the search scans every slot from
                        ' index 0 until the first match.
                        bFound = False
                        For lCounter = 0 To UBound(aTmplDueDates)
                            If oInvoice.InvoiceNo = aTmplDueDates(lCounter) Then
                                bFound = True
                                Exit For
                            End If
                        Next lCounter
                        If Not bFound Then
                            ' Setting Exported on the payment rather than on the invoice excludes
                            ' every invoice in that payment; nothing here clears the flag, so a
                            ' payment already marked stays marked.
                            oPayment.Exported = True
                        End If

                    Next 'invoice

                Next 'payment

            Next 'batch

        Next 'BabelFile

        ' bReturnValue is never changed, so the result is always True.
        Treat_CyraTix_Regnr = bReturnValue

    End Function

    ''' <summary>
    ''' Moves each non-empty Unique_Id into InvoiceNo, clears Unique_Id and gives the owning payment
    ''' PayCode 150. Invoices with an empty Unique_Id, and payments without such invoices, are left
    ''' unchanged.
    ''' </summary>
    Public Function Treat_GaldenixDEIncoming(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean
        Dim bReturnValue As Boolean = True
        Dim sTmp As String = ""
        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments

                        For Each oInvoice In oPayment.Invoices

                            If Len(oInvoice.Unique_Id) > 0 Then
                                ' temporary fix 02112018
                                sTmp = oInvoice.Unique_Id
                                ' The id is saved in sTmp before Unique_Id is cleared so it can
                                ' still be written to InvoiceNo.
                                oInvoice.Unique_Id = ""
                                oInvoice.InvoiceNo = sTmp
                                oPayment.PayCode = "150"
                            End If

                        Next 'invoice

                    Next 'payment

                Next 'batch

            Next 'BabelFile
        Catch exSend As Exception
            ' When a file was reached, the exception is wrapped with the payment being processed
            ' and the input file name; otherwise only the message and inner exception are passed.
            ' The same pattern closes every routine below.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend)
            End If
        End Try

        Treat_GaldenixDEIncoming = bReturnValue

    End Function

    ''' <summary>
    ''' Turns a payment into an own-account transfer with PayCode 403 and PayType D when its
    ''' I_Account starts with GB and its bank country is GB, or starts with DK and the country is
    ''' DK. A GB account with a DK bank, for example, is left alone.
    ''' </summary>
    Public Function Treat_Seldenix_Industrier(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean

        Try

            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments
                        If (Left(oPayment.I_Account, 2) = "GB" And oPayment.BANK_CountryCode = "GB") Or (Left(oPayment.I_Account, 2) = "DK" And oPayment.BANK_CountryCode = "DK") Then
                            oPayment.ToOwnAccount = True
                            oPayment.PayCode = "403"
                            oPayment.PayType = "D"
                        End If
                    Next 'payment

                Next 'batch

            Next 'BabelFile
        Catch exSend As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend)
            End If
        End Try
        Treat_Seldenix_Industrier = True

    End Function

    ''' <summary>
    ''' Sets every status to 00 and forces PayCode 301 plus fixed I_Account and E_Account values on
    ''' each payment. It then removes unwanted invoices and any payment left empty, and rebuilds the
    ''' totals from the bottom up.
    ''' </summary>
    Public Function TreatBRIRIRIA_Telepay(ByVal oBabelFiles As BabelFiles) As Boolean
        'XNET - 23.11.2012 - Rewritten this function
        Dim i As Long
        Dim j As Long

        Try
            For Each oBabelFile In oBabelFiles
                oBabelFile.StatusCode = "00"
                For Each oBatch In oBabelFile.Batches
                    oBatch.StatusCode = "00"
                    ' Walks the payments from last to first so that removing item i does not shift
                    ' the indexes still to be visited; these collections are indexed from 1.
                    For i = oBatch.Payments.Count To 1 Step -1
                        oPayment = oBatch.Payments.Item(i)
                        oPayment.PayCode = "301"
                        oPayment.StatusCode = "00"
                        oPayment.I_Account = "15066815584"
                        oPayment.E_Account = "15035246204"
                        ' A blank receiver name is replaced with N/A.
                        If EmptyString(oPayment.E_Name) Then
                            oPayment.E_Name = "N/A"
                        End If
                        For j = oPayment.Invoices.Count To 1 Step -1
                            oPayment.Invoices.Item(j).StatusCode = "00"
                            ' Removes invoices whose Unique_Id is exactly 15 characters long and
                            ' starts with 72, and also invoices with an empty Unique_Id. Example:
                            ' a 15-character id beginning 72 is removed, while a 10-character id
                            ' beginning 72 is kept.
                            If Len(oPayment.Invoices.Item(j).Unique_Id) = 15 And Left(oPayment.Invoices.Item(j).Unique_Id, 2) = "72" Then
                                'Remove Invoices duplicated from one import group(mega volume)
                                oPayment.Invoices.Remove(j)
                            Else
                                If EmptyString(oPayment.Invoices.Item(j).Unique_Id) Then
                                    'Remove/skip invoices without KID
                                    oPayment.Invoices.Remove(j)
                                End If
                            End If
                        Next j
                        ' Payment totals are zeroed before the Add calls so they are rebuilt from
                        ' the invoices left after removal. Batch and file totals follow in the
                        ' same way, each level built only after the level below it is final.
                        oPayment.MON_InvoiceAmount = 0
                        oPayment.MON_TransferredAmount = 0
                        oPayment.AddInvoiceAmountOnPayment()
                        oPayment.AddTransferredAmountOnPayment()
                        ' A payment left with no invoices is removed at index i, which still
                        ' points to it because of the backward walk.
                        If oPayment.Invoices.Count = 0 Then
                            'Remove/skip payments without invoices
                            oBatch.Payments.Remove(i)
                        End If
                    Next i
                    oBatch.MON_InvoiceAmount = 0
                    oBatch.MON_TransferredAmount = 0
                    oBatch.AddInvoiceAmountOnBatch()
                    oBatch.AddTransferredAmountOnBatch()
                Next
                oBabelFile.MON_InvoiceAmount = 0
                oBabelFile.MON_TransferredAmount = 0
                oBabelFile.AddInvoiceAmountOnBabelFile()
                oBabelFile.AddTransferredAmountOnBabelFile()
            Next
        Catch exSend As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend)
            End If
        End Try
        TreatBRIRIRIA_Telepay = True
    End Function
    ''' <summary>
    ''' Sets file and batch statuses to 00, while payments and invoices keep theirs. It keeps
    ''' invoices whose Unique_Id is empty or is exactly 15 characters starting with 72, and removes
    ''' every other invoice with a non-empty Unique_Id.
    ''' </summary>
    Public Function TreatBRIRIRIA_Cremul(ByVal oBabelFiles As BabelFiles) As Boolean
        'XNET - 23.11.2012 - Rewritten this function
        Dim i As Long
        Dim j As Long

        Try
            For Each oBabelFile In oBabelFiles
                oBabelFile.StatusCode = "00"
                For Each oBatch In oBabelFile.Batches
                    oBatch.StatusCode = "00"
                    For i = oBatch.Payments.Count To 1 Step -1
                        oPayment = oBatch.Payments.Item(i)
                        For j = oPayment.Invoices.Count To 1 Step -1
                            ' Example: a 15-character id starting 72 fails the Not test and is
                            ' kept, while a 15-character id starting 71, or a non-empty id of any
                            ' other length, is removed. An empty id takes the branch that changes
                            ' nothing, so that invoice stays.
                            If Not (Len(oPayment.Invoices.Item(j).Unique_Id) = 15 And Left(oPayment.Invoices.Item(j).Unique_Id, 2) = "72") Then
                                If Len(oPayment.Invoices.Item(j).Unique_Id) = 0 Then
                                    i = i
                                Else
                                    'Remove Invoices duplicated from one import group(mega volume)
                                    oPayment.Invoices.Remove(j)
                                End If
                            End If
                        Next j
                        ' Totals are rebuilt in the same order as in the Telepay routine: payment,
                        ' then batch, then file.
                        oPayment.MON_InvoiceAmount = 0
                        oPayment.MON_TransferredAmount = 0
                        oPayment.AddInvoiceAmountOnPayment()
                        oPayment.AddTransferredAmountOnPayment()
                        If oPayment.Invoices.Count = 0 Then
                            'Remove/skip payments without invoices
                            oBatch.Payments.Remove(i)
                        End If
                    Next i
                    oBatch.MON_InvoiceAmount = 0
                    oBatch.MON_TransferredAmount = 0
                    oBatch.AddInvoiceAmountOnBatch()
                    oBatch.AddTransferredAmountOnBatch()
                Next
                oBabelFile.MON_InvoiceAmount = 0
                oBabelFile.MON_TransferredAmount = 0
                oBabelFile.AddInvoiceAmountOnBabelFile()
                oBabelFile.AddTransferredAmountOnBabelFile()
            Next oBabelFile
        Catch exSend As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend)
            End If
        End Try
        TreatBRIRIRIA_Cremul = True
    End Function
    ''' <summary>
    ''' Sets PayCode 601 on every payment and appends the currency code to I_Account for payments
    ''' not in SEK. When an ultimate receiver name exists, it also copies the ultimate-receiver
    ''' fields into the receiver fields. The oProfile parameter is not read.
    ''' </summary>
    Public Function Treat_RennoRen(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean
        'Payment type 601 can not be in currency other than the account currency.
        'The code below will change the currency, search for payment type 601
        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Finnes bankkontoer med både SEK, NOK, EUR og USD. Samtlige kontoer har en numerisk
                        ' del av kontonummeret likt
                        'Makes anything existing in the account number to be appended
                        '      keep numbers in account and add right account
                        If oPayment.MON_InvoiceCurrency <> "SEK" Then
                            ' Example: an I_Account of " 12345 " with currency EUR becomes
                            ' "12345EUR"; SEK payments keep the account as it is, untrimmed.
                            oPayment.I_Account = Trim$(oPayment.I_Account) & oPayment.MON_InvoiceCurrency
                        End If
                        oPayment.PayCode = "601"
                        ' XNeT - 15.10.2013
                        If EmptyString(oPayment.UltimateE_Name) = False Then
                            'Use E-info in freeText
                            oPayment.E_Name = oPayment.UltimateE_Name
                            ' Once UltimateE_Name is present, all six fields are copied, so an
                            ' empty ultimate address line overwrites the existing receiver value.
                            oPayment.E_Adr1 = oPayment.UltimateE_Adr1
                            oPayment.E_Adr2 = oPayment.UltimateE_Adr2
                            oPayment.E_Adr3 = oPayment.UltimateE_Adr3
                            oPayment.E_City = oPayment.UltimateE_City
                            oPayment.E_Zip = oPayment.UltimateE_Zip
                        End If
                    Next 'payment
                Next 'batch
            Next 'BabelFile
        Catch exSend As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend)
            End If
        End Try

        Treat_RennoRen = True

    End Function
    ''' <summary>
    ''' Fills a blank E_Name with a placeholder name; names that are not blank are left as they are.
    ''' </summary>
    Public Function TreatGalravex(ByVal oBabelFiles As BabelFiles) As Boolean

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If EmptyString(oPayment.E_Name) Then
                            oPayment.E_Name = "Fake name"
                        End If
                    Next 'payment
                Next 'batch
            Next 'BabelFile
        Catch exSend As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend)
            End If
        End Try

        TreatGalravex = True

    End Function

    ''' <summary>
    ''' Sets PayType D on payments whose bank country is DK. Separately, for each invoice whose
    ''' STATEBANK_Text starts with +71, it sets Unique_Id, E_Account and PayCode 371.
    ''' </summary>
    Public Function TreatPelreTia_DK(ByVal oBabelFiles As BabelFiles) As Boolean

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.BANK_CountryCode = "DK" Then
                            oPayment.PayType = "D"
                        End If
                        For Each oInvoice In oPayment.Invoices
                            'KID on form +71xxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxxx
                            If Left$(oInvoice.STATEBANK_Text, 3) = "+71" Then
                                ' Unique_Id becomes characters 2 and 3 (the 71) followed by the 15
                                ' characters from position 5, skipping the fourth character. For
                                ' example, +71<123456789012345678 gives 71123456789012345. When
                                ' several invoices match, the last one decides the payment's
                                ' E_Account, which is the first 20 characters of its first
                                ' freetext, trimmed.
                                oInvoice.Unique_Id = Mid$(oInvoice.STATEBANK_Text, 2, 2) & Mid$(oInvoice.STATEBANK_Text, 5, 15)
                                oPayment.E_Account = Left(oInvoice.Freetexts(1).Text, 20).Trim
                                oPayment.PayCode = "371"
                            End If
                        Next
                    Next
                Next 'batch
            Next 'BabelFile
        Catch exSend As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend)
            End If
        End Try
        TreatPelreTia_DK = True
    End Function
    ''' <summary>
    ''' Sets Priority to True on every payment in every batch and file, with no condition.
    ''' </summary>
    Public Function TreatIceland_Priority(ByVal oBabelFiles As BabelFiles) As Boolean

        'Sets all payments as prioritized

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        oPayment.Priority = True
                    Next 'payment
                Next 'batch
            Next 'BabelFile
        Catch exSend As Exception
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(exSend.Message, exSend)
            End If
        End Try

        TreatIceland_Priority = True

    End Function

End Module
