' Applies post-import treatments to a nested collection of payment files, batches, payments and
' invoices. One function imports a .csv file and, past a record limit, marks the remaining
' payments as exported. It subtracts their sum from a closing balance and then exports an auth
' file in OCR format. The other functions walk the same nesting and change fields in place: they
' fill blank names and references, move postal code and city between address fields, move failing
' invoice references into freetext, set status codes from modulus checks, and split Canadian
' salary payments into domestic and non-domestic batches. Results come back as a Boolean, and the
' functions that use On Error return False when a runtime error occurs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Partial Module TreatSpecial

    ''' <summary>
    ''' Imports sFilenameCSV, trims the reported set when it is too large, adjusts the auth file's
    ''' balance, and exports oBabelFileAuth together with the imported files to sFileNameOut. The
    ''' result is bOK, which is True only if the Try block ran to its end; otherwise the failing
    ''' stage and message are left in sErrorString.
    ''' </summary>
    Public Function TreatSpecialMelvario_Part2(ByRef oBabelFileAuth As valdeNia.BabelFile, ByRef iFileSetup_ID As Short, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef bSilent As Boolean, ByRef sFilenameCSV As String, ByRef sSpecial As String, ByRef sErrorString As String, ByVal sFileNameOut As String) As Boolean
        ' New solution 
        ' Last file with Main statem will be split into 2; 9000 first records in one file and rest in another
        ' 9000-file will be handled as usual
        ' .csv-file used as input for auth.002-file used for balancerecords from Auris
        Dim bReturnValue As Boolean = False
        Dim aFreeText(,) As String
        Dim oBabelFiles As valdeNia.BabelFiles
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim bOK As Boolean = False
        Dim sFunction As String = "TreatSpecialMelvario_Part2"
        Dim sDATE_Payment As String = ""
        Dim bLastPayment As Boolean = False
        Dim bReportFromStart As Boolean = False
        Dim iMaxMainRecords As Integer = 9000 'Maksimalt 9000 records i Main, resterende i egen fil
        Dim iMainRecords As Integer
        Dim dSum As Double = 0
        Dim oExport As valdeNia.BabelExport
        Dim oBabelFile As valdeNia.BabelFile
        Dim blnOmittFileFooter As Boolean
        Dim oProfile As valdeNia.Profile

        Try

            ' The parameter array for ImportBabel has 14 rows and one column; rows 6, 7, 9, 12 and
            ' 13 are left unset.
            ReDim aFreeText(13, 0)

            aFreeText(0, 0) = CStr(39)
            aFreeText(1, 0) = sFilenameCSV
            aFreeText(2, 0) = iFileSetup_ID.ToString
            aFreeText(3, 0) = "0"
            aFreeText(4, 0) = "0"
            aFreeText(5, 0) = Trim(Str(1))
            aFreeText(8, 0) = sSpecial
            aFreeText(10, 0) = "False"
            aFreeText(11, 0) = "False"

            ' sFunction is changed before each step that can fail, so the Catch block can name the
            ' stage that raised the error.
            sFunction = "TreatSpecialMelvario_Part2 - Import of .csv"
            oBabelFiles = Start.ImportBabel(aFreeText, TreatSpecial.oBabelFile.VB_Profile, bSilent, bLog, oBabelLog, False)


            sFunction = "TreatSpecialMelvario_Part2"

            'XNET 13.12.2012
            If oFilesetup Is Nothing Then
                ' With logging on, a missing setup is only logged and the function goes on.
                ' Without logging it is thrown and reaches sErrorString through the Catch.
                If bLog Then
                    oBabelLog.Heading = "PelnoVik info: "
                    oBabelLog.AddLogEvent("Kan inte hitta rätt inställning för att exportera filer.", vbLog.vbLogging.MessageType.Error)
                Else
                    Throw New Exception("Kan inte hitta rätt inställning för att exportera filer.")
                End If
            End If
            'XNET 13.12.2012 - end change

            If oBabelFiles.Item(1).Batches.Item(1).Payments.Count > iMaxMainRecords Then
                ' It should be charged for many more transactions
                iMainRecords = 0
                sDATE_Payment = ""
                bReportFromStart = False
                dSum = 0
                ' The limit is tested only on the first batch of the first file, but the walk
                ' covers every file and batch. Counting stops at the 9000th payment and its date
                ' is stored. Later payments with the same date are left alone, and the first
                ' payment with a later date switches on reporting. From there, that payment and
                ' every one after it are flagged Exported and added to dSum. Example: with 9500
                ' payments, where 9000 to 9040 share one date and 9041 has the next date, payments
                ' 9041 to 9500 (460 of them) are flagged.
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If Not bReportFromStart Then
                                iMainRecords = iMainRecords + 1
                                If iMainRecords >= iMaxMainRecords Then
                                    ' Number of transactions reached, start reporting from here
                                    ' But, continue to the last transaction of the day
                                    If sDATE_Payment = "" Then
                                        ' This will hold for the first time only
                                        sDATE_Payment = oPayment.DATE_Payment
                                    Else
                                        ' DATE_Payment values are compared as strings, so "later"
                                        ' means later in character order.
                                        If oPayment.DATE_Payment > sDATE_Payment Then
                                            ' Now we are finished for the day. Report this transaction,
                                            ' and all the rest from now
                                            bReportFromStart = True
                                            oPayment.Exported = True
                                            dSum = dSum + oPayment.MON_InvoiceAmount
                                        End If
                                    End If
                                End If
                            Else
                                oPayment.Exported = True
                                dSum = dSum + oPayment.MON_InvoiceAmount
                            End If
                        Next oPayment
                    Next
                Next oBabelFile
            End If
            ' The auth batch's current DATE_BalanceOUT is copied into I_Branch before it may be
            ' overwritten below.
            oBabelFileAuth.Batches(1).I_Branch = oBabelFileAuth.Batches(1).DATE_BalanceOUT

            ' oBatch and oBabelFile still hold the last items the loops visited, so the balance
            ' change and the rejects flag land on the last batch of the last file.
            If bReportFromStart Then
                oBatch.DATE_BalanceOUT = sDATE_Payment
                oBabelFileAuth.Batches(1).DATE_BalanceOUT = sDATE_Payment
                ' Example: a closing balance of 1,000,000 with dSum of 250,000 leaves 750,000,
                ' matching only the payments kept in the main file.
                oBatch.MON_BalanceOUT = oBatch.MON_BalanceOUT - dSum
                oBabelFile.RejectsExists = True
            End If

            ' The exporter gets both the imported collection and the auth file, writes a single
            ' OCR-format file to sFileNameOut, and takes overwrite and warning behaviour from
            ' oFilesetup.
            oExport = New valdeNia.BabelExport

            oExport.BabelFiles = oBabelFiles
            oExport.BabelFile = oBabelFileAuth
            oExport.VB_Format_ID = oFilesetup.FileSetup_ID
            oExport.ExportFormat = valdeNia.BabelFiles.FileType.OCRPayments
            oExport.VB_MultiFiles = False
            oExport.FILE_Name = sFileNameOut
            oExport.VB_I_Account = ""
            oExport.VB_REF_Own = ""
            oExport.FILE_OverWrite = oFilesetup.OverWriteOut
            oExport.FILE_WarningIfExists = oFilesetup.WarningOut
            oExport.VB_FilenameInNo = iFileSetup_ID
            oExport.VB_ClientNo = ""
            oExport.VB_CompanyNo = ""
            oExport.VB_AdditionalID = ""
            oExport.VB_AccountIDAdd = ""
            oExport.VB_Branch = ""
            oExport.Version = ""
            oExport.Bank_Renamed = valdeNia.BabelFiles.Bank.No_Mapping
            oExport.VB_PostAgainstObservationAccount = False
            oExport.LoggingActivated = bLog
            oExport.BabelLog = oBabelLog
            oExport.Silent = bSilent

            ' XNET 13.12.2012 - changed next message
            sFunction = "TreatSpecialMelvario_Part2 - Export of Auth.002"
            ' A failed export is either logged, in which case bOK still becomes True, or thrown so
            ' that the Catch records it.
            If Not oExport.Export Then
                If bLog Then
                    oBabelLog.Heading = sFunction & " PelnoVik info: "
                    oBabelLog.AddLogEvent(LRS(60303, bb_utils.GetEnumFileType(oExport.ExportFormat)) & vbCrLf & "-" & Space(17) & oFilesetup.FileNameOut1, vbLog.vbLogging.MessageType.Error)
                Else
                    Throw New Exception(sFunction & vbCrLf & LRS(60303, bb_utils.GetEnumFileType(oExport.ExportFormat)) & vbCrLf & " - " & Space(17) & oFilesetup.FileNameOut1)
                End If
            Else
            End If

            bOK = True

        Catch ex As Exception

            ' bOK stays False here, so the caller sees failure and gets the stage name followed by
            ' the exception text.
            sErrorString = vbCrLf & vbCrLf & sFunction & vbCrLf & ex.Message


        Finally
            ' Only the local references are released in the Finally block; the imported objects
            ' themselves are not otherwise touched.
            If Not oExport Is Nothing Then
                oExport = Nothing
            End If
            If Not oBabelFiles Is Nothing Then
                oBabelFiles = Nothing
            End If

        End Try

        Return bOK

    End Function

    Public Function TreatSelvaTix_DK(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iFileSetup_ID As Short) As Boolean

        Dim sTmp As String

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments

                    ' Blanks are filled in order: name from own reference, then own reference from
                    ' statement text, then each invoice reference from the payment reference. This
                    ' order lets a statement text end up in invoice references.
                    sTmp = oPayment.E_Name
                    If EmptyString(sTmp) Then
                        oPayment.E_Name = oPayment.REF_Own
                    End If

                    sTmp = oPayment.REF_Own
                    If EmptyString(sTmp) Then
                        oPayment.REF_Own = oPayment.Text_I_Statement
                    End If

                    For Each oInvoice In oPayment.Invoices
                        sTmp = oInvoice.REF_Own
                        If EmptyString(sTmp) Then
                            oInvoice.REF_Own = oPayment.REF_Own
                        End If
                    Next 'Invoice

                    'If there is a domestic check, move address to last address line 
                    If oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID).Enum_ID = 9 Then
                        ' Applies only when the setup's Enum_ID is 9, its payment type is CHECK,
                        ' and the city is not blank. Postal code and city are merged into E_Adr2,
                        ' replacing what was there; for example "1234" and "Town" become "1234
                        ' Town", and both source fields are cleared.
                        If Trim(oBabelFiles.VB_Profile.FileSetups(iFileSetup_ID).PaymentType) = "CHECK" Then
                            If Len(Trim(oPayment.E_City)) > 0 Then
                                oPayment.E_Adr2 = oPayment.E_Zip & " " & oPayment.E_City
                                oPayment.E_Zip = ""
                                oPayment.E_City = ""
                            End If
                        End If
                    End If

                Next oPayment
            Next
        Next oBabelFile

        ' The function returns True unconditionally; it has no error handling of its own.
        TreatSelvaTix_DK = True

    End Function

    Public Function TreatCremulZenreno(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        ' Only a critical message box is shown. The return value is never assigned, so the
        ' function returns False.
        MsgBox("The function TreatCremulZenreno is not yet converted to vb.net" & vbCrLf & vbCrLf & "Please contact Northwind Systems", MsgBoxStyle.Critical, "Function not available")

    End Function

    Public Function TreatZenmeRa(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Payments of type "I" become "D", and E_Adr2 is split by position. For "1234
                    ' Town", Left takes "1234" as the postal code, Mid from character 5 gives "
                    ' Town", and Trim leaves "Town".
                    If oPayment.PayType = "I" Then
                        oPayment.PayType = "D"
                        oPayment.E_Zip = VB.Left(oPayment.E_Adr2, 4)
                        oPayment.E_City = Trim(Mid(oPayment.E_Adr2, 5))
                        oPayment.E_Adr2 = ""
                    End If
                Next
            Next
        Next oBabelFile

        TreatZenmeRa = True

    End Function

    Public Function TreatGarvovan(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim oFreetext As valdeNia.Freetext
        Dim sTmp As String
        Dim bValid As Boolean

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    For Each oInvoice In oPayment.Invoices
                        ' A reference is kept only when it is numeric, longer than 6 characters,
                        ' and passes the modulus 11 or modulus 10 check. Anything else, including
                        ' an empty value, is added as a new freetext line and Unique_Id is
                        ' cleared. For example, "12345" fails the length test and moves to
                        ' freetext.
                        sTmp = Trim(oInvoice.Unique_Id)
                        bValid = False
                        'Logic:
                        ' If < 6 digits
                        '           Invoicenumber - pass to Freetext
                        'Elseif mod10/11
                        '           Pass
                        'Else
                        '           Invoicenumber - pass to Freetext

                        'XNET 20.12.2010 - Changed so that every non-numeric OR <7 digits
                        ' is passed into the freetext
                        If IsNumeric(sTmp) Then
                            If Len(sTmp) > 6 Then
                                If IsModulus11(sTmp) Or IsModulus10(sTmp) Then
                                    bValid = True
                                End If
                            End If
                        End If
                        If Not bValid Then
                            'XNET 20.12.2010 - Changed so that every non-numeric OR <7 digits
                            ' is passed into the freetext
                            oFreetext = oInvoice.Freetexts.Add("")
                            ' The trimmed value is stored, so surrounding spaces from the original
                            ' reference are not carried into the freetext.
                            oFreetext.Text = sTmp
                            oInvoice.Unique_Id = ""
                        End If
                    Next oInvoice
                Next oPayment
            Next oBatch
        Next oBabelFile

        TreatGarvovan = True

    End Function

    Public Function TreatIxvevan(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim bModulusOK As Boolean
        Dim sTmp As String

        ' Any runtime error jumps to the label and returns False. Status changes made before the
        ' error remain on the objects.
        On Error GoTo ERR_TreatIxvevan
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Kontroller betalingsreferencer og mottakerkonto maskinelt.
                    ' Det gir immidlertidig en litt spesiell siutasjon da kun den ene fakturaen burde vært korrigerbar,
                    ' mens alle blir korrigerbare slik det er nå!
                    For Each oInvoice In oPayment.Invoices
                        ' The length test uses the untrimmed reference, so an all-space reference
                        ' takes the modulus branch, not the account branch. Code 17 marks a
                        ' reference that fails both modulus checks. Code 18 marks a missing
                        ' reference on account 7690.05.00013 or any account starting with 7855.
                        If Len(oInvoice.Unique_Id) > 0 Then
                            If Not (IsModulus11(Trim(oInvoice.Unique_Id)) Or IsModulus10(Trim(oInvoice.Unique_Id))) Then
                                oPayment.StatusCode = "17"
                                oInvoice.StatusCode = "17"
                                ' no, dont reject invoices if they have money - just the payment!
                                oBabelFile.RejectsExists = True
                            End If
                        Else
                            If Trim(oPayment.E_Account) = "7690.05.00013" Or Left(oPayment.E_Account, 4) = "7855" Then
                                oPayment.StatusCode = "18"
                                oInvoice.StatusCode = "18"
                                ' no, dont reject invoices if they have money - just the payment!
                                oBabelFile.RejectsExists = True
                            End If
                        End If
                    Next oInvoice
                    ' This runs after the invoice loop, so code 19 overwrites a 17 or 18 already
                    ' set on the payment. The invoice codes are kept.
                    If oPayment.PayType <> "I" Then
                        If Len(Trim(oPayment.E_Account)) > 0 Then
                            If Not IsModulus11(Trim(oPayment.E_Account)) Then
                                oPayment.StatusCode = "19"
                                oBabelFile.RejectsExists = True
                            End If
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatIxvevan = True
        Exit Function
ERR_TreatIxvevan:
        TreatIxvevan = False
        Exit Function
    End Function

    Public Function TreatTordelix_Danmark(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim iIndex As Short

        On Error GoTo ERR_TreatTordelix_Danmark
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    For Each oInvoice In oPayment.Invoices
                        ' Part 1 of the split reference becomes the payment account and part 2
                        ' replaces the reference, so the account must be read first. Pay code 301
                        ' is set for every invoice that has a reference.
                        If Len(oInvoice.Unique_Id) > 0 Then
                            oPayment.E_Account = bb_utils.SplitFI((oInvoice.Unique_Id), 1)
                            oInvoice.Unique_Id = bb_utils.SplitFI((oInvoice.Unique_Id), 2)
                            oPayment.PayCode = "301"
                        Else
                            ' Freetexts are removed from the last index down, so removing one does
                            ' not shift the lines that are still to be checked.
                            For iIndex = oInvoice.Freetexts.Count To 1 Step -1
                                If Trim(oInvoice.Freetexts.Item(iIndex).Text) = "Kundenummer:" Then
                                    oInvoice.Freetexts.Remove(iIndex)
                                End If
                            Next iIndex
                        End If
                    Next oInvoice
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatTordelix_Danmark = True
        Exit Function
ERR_TreatTordelix_Danmark:
        TreatTordelix_Danmark = False
        Exit Function
    End Function

    Public Function TreatVALMELOR(ByRef oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sTmp As String

        ' Same checks as the Ixvevan treatment, with three differences: only payments whose
        ' StatusCode is still 0 are tested, the reference length is measured after trimming, and a
        ' failing account gets code 20.
        On Error GoTo ERR_TreatVALMELOR
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    'XokNET 09.05.2015 Added next If
                    If oPayment.StatusCode = 0 Then
                        ' Kontroller betalingsreferencer og mottakerkonto maskinelt.
                        ' Det gir immidlertidig en litt spesiell siutasjon da kun den ene fakturaen burde vært korrigerbar,
                        ' mens alle blir korrigerbare slik det er nå!
                        For Each oInvoice In oPayment.Invoices
                            If Len(Trim(oInvoice.Unique_Id)) > 0 Then
                                If Not (IsModulus11(Trim(oInvoice.Unique_Id)) Or IsModulus10(Trim(oInvoice.Unique_Id))) Then
                                    oPayment.StatusCode = "17"
                                    oInvoice.StatusCode = "17"
                                    ' no, dont reject invoices if they have money - just the payment!
                                    oBabelFile.RejectsExists = True
                                End If
                            Else
                                If Trim(oPayment.E_Account) = "7690.05.00013" Or Left(oPayment.E_Account, 4) = "7855" Then
                                    oPayment.StatusCode = "18"
                                    oInvoice.StatusCode = "18"
                                    ' no, dont reject invoices if they have money - just the payment!
                                    oBabelFile.RejectsExists = True
                                End If
                            End If
                        Next oInvoice
                        If oPayment.PayType <> "I" Then
                            If Len(Trim(oPayment.E_Account)) > 0 Then
                                If Not IsModulus11(Trim(oPayment.E_Account)) Then
                                    oPayment.StatusCode = "20"
                                    oBabelFile.RejectsExists = True
                                End If
                            End If
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        TreatVALMELOR = True
        Exit Function
ERR_TreatVALMELOR:
        TreatVALMELOR = False
        Exit Function
    End Function
    ''' <summary>
    ''' Has no error trap, so any runtime error reaches the caller. The function adds one batch per
    ''' original batch and finally reindexes the collection.
    ''' </summary>
    Public Function TreatVALMELOR_CanadaSalary(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean

        Dim sTmp As String
        Dim lFIIndex As Long = 0
        Dim sCountry As String
        Dim sBankCode As String
        Dim nBatchNo, nNewBatchNo, nBatch, nPayment, nLast As Integer
        Dim oNewBatch As valdeNia.Batch
        Dim oOldBatch As valdeNia.Batch

        For Each oBabelFile In oBabelFiles
            ' The batch count is read before the loop, so batches appended during the loop are not
            ' processed again.
            nLast = oBabelFile.Batches.Count
            For nBatch = 1 To nLast
                oBatch = oBabelFile.Batches(nBatch)
                nBatchNo = oBatch.Index
                ' set company account number to be used for each CAD payment as extra3
                For Each oPayment In oBatch.Payments

                    'XokNET 09.05.2015 Added next If
                    If oPayment.StatusCode = 0 Then

                        ' A leading "/" is stripped from the account before it is copied to
                        ' ExtraD3.
                        If Left(oPayment.E_Account, 1) = "/" Then
                            oPayment.E_Account = Mid(oPayment.E_Account, 2)
                        End If
                        oPayment.ExtraD3 = oPayment.E_Account
                        sTmp = ""
                        ' The lookup fills sTmp with the SWIFT address and sCountry with the
                        ' country for the debit account. I_CountryCode is set from it but is then
                        ' overwritten with "CA" in both branches below.
                        bb_utils.FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sTmp, False, sCountry, "")
                        sBankCode = Mid(sTmp, 5, 2)
                        oPayment.I_CountryCode = sCountry
                        oPayment.BANK_I_SWIFTCode = sTmp
                        oPayment.BANK_I_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT

                        ' generate new REF_Own for all payments sent as pain.001 to Autopay
                        lFIIndex = (lFIIndex + 1)
                        ' lFIIndex counts every status-0 payment across all files. A "0000000000"
                        ' placeholder is replaced by today's date string plus the counter padded
                        ' to five digits; for example, the 7th payment gets the date followed by
                        ' "00007".
                        If Trim(oPayment.REF_Own) = "0000000000" Then
                            oPayment.REF_Own = DateToString(System.DateTime.Today) & PadLeft(Trim(Str(lFIIndex)), 5, "0")
                        End If

                        ' Only a CA bank with CAD currency counts as domestic. Every other
                        ' combination, such as a CA bank with USD, is sent as international.
                        If oPayment.BANK_CountryCode = "CA" And oPayment.MON_InvoiceCurrency = "CAD" Then
                            ' Domestic Canadian dollar payment
                            oPayment.PayType = "D"
                            oPayment.DnBNORTBIPayType = "LOCALLOW" 'code: 500 - killed to be set anyways by the export based on amount and CAD
                            oPayment.I_CountryCode = "CA"
                            oPayment.BANK_I_Domestic = True
                        Else
                            ' Intl payment only in USD CAD
                            oPayment.PayType = "I"
                            oPayment.DnBNORTBIPayType = "GEN" 'code: 600
                            oPayment.I_CountryCode = "CA"
                            oPayment.BANK_I_Domestic = False 'code: 600
                        End If
                    End If
                Next oPayment
                ' Move all non-domestic payments into a separate batch
                oOldBatch = oBabelFile.Batches(nBatchNo)
                ' The batch is copied and appended. The two backward loops then keep only "D"
                ' payments in the original batch and only non-"D" payments in the copy, so a new
                ' batch is added even when it ends up empty. Payments with a non-zero status keep
                ' their earlier PayType and are sorted by it.
                oNewBatch = New valdeNia.Batch
                bb_utils.CopyBatchObject(oOldBatch, oNewBatch)
                oNewBatch = oBabelFile.Batches.VB_AddWithObject(oNewBatch)
                nNewBatchNo = oNewBatch.Index
                ' Removal runs from the highest index down, so deleting a payment does not shift
                ' the ones still to be visited.
                For nPayment = oBabelFile.Batches(nBatchNo).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches(nBatchNo).Payments.Item(nPayment)
                    If oPayment.PayType <> "D" Then
                        oBabelFile.Batches(nBatchNo).Payments.Remove(nPayment)
                    End If
                Next nPayment
                For nPayment = oBabelFile.Batches(nNewBatchNo).Payments.Count To 1 Step -1
                    oPayment = oBabelFile.Batches(nNewBatchNo).Payments.Item(nPayment)
                    If oPayment.PayType = "D" Then
                        oBabelFile.Batches(nNewBatchNo).Payments.Remove(nPayment)
                    End If
                Next nPayment
            Next nBatch
        Next oBabelFile
        ' reindex batchnumbers because we have moved some payments
        oBabelFiles.MATCH_ReindexCollection(True)
        ' The function returns True once every file has been split; the reindex above renumbers
        ' the appended batches.
        TreatVALMELOR_CanadaSalary = True



    End Function

End Module
