' Writes exported payments as fixed-width OCR records to an output file, appending to whatever it
' already holds. WriteOCRPostgirotFile picks the input files with the requested file number, then
' the batches and payments that match the format ID, and with multiple files also the account and
' own reference. For each exported payment it looks up a contract number and name in the payment
' profile. It writes a TK00/TK10 header once, then per batch a TK20/TK30 pair, one TK40 per
' invoice and a TK50 total, and a TK90 trailer at the end. The wr_ functions build single records
' and read the module-level counters, which the main function resets on every call.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Scripting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module WriteOCRPostgirot
    ''' <summary>
    ''' Shared line buffer. The main function, wr_TK50 and wr_TK40 all assign it, and those two
    ''' writers start it fresh with their post ID. The other writers declare a local with the same
    ''' name.
    ''' </summary>
    Dim sLine As String


    ''' <summary>
    ''' Batch totals: each exported invoice adds to them, and wr_TK50 and wr_TK40 read them. After
    ''' each exported batch they are added into the file totals and set back to zero.
    ''' </summary>
    Dim nBatchSumAmount As Double
    Dim nBatchNoTransactions As Double
    ''' <summary>
    ''' File totals, read by wr_TK90. A transaction count above zero decides whether the output file
    ''' is kept or deleted.
    ''' </summary>
    Dim nFileSumAmount As Double
    Dim nFileNoTransactions As Double


    ' Korrekt fila med avsluttningspost må eksporteres da vi kan benytte denne filtypen for betalingsoppdrag
    Public Function WriteOCRPostgirotFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef iFilenameInNo As Short, ByRef sCompanyNo As String) As Boolean
        ' Returns True only when no exception occurs. Any failure closes the file and is rethrown
        ' as a PaymentException carrying the payment being processed and the output filename.
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bExportoBabel As Boolean
        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim bx As Boolean
        Dim sI_EnterpriseNo As String
        Dim sOwnRefBabel As String
        Dim dateProduction As Date
        Dim bAlreadyWrittenProduction As Boolean
        Dim sContractNo As String
        Dim sClientNo As String
        Dim sContractName As String
        Dim bContractFound As Boolean
        Dim bAccountFound As Boolean
        Dim bHeaderWritten As Boolean
        ' Set once TK20 and TK30 have been written for the current batch, so only the first
        ' invoice of a batch produces them. Reset after each batch.
        Dim bTK40Written As Boolean
        ' Holds the payment that received TK20/TK30 in the current batch, which is the first
        ' written payment, not the last. wr_TK50 takes its account and date from it.
        Dim oLastPayment As Payment

        Try

            ' Initialize variables at start of new file:
            nBatchSumAmount = 0
            ' The totals are module-level and keep their values between calls, so they must be
            ' cleared before each new file.
            nBatchNoTransactions = 0
            nFileSumAmount = 0
            nFileNoTransactions = 0

            bHeaderWritten = False
            ' 1990-01-01 is used as a sentinel for "no production date". wr_TK00 and wr_TK90 write
            ' today's date instead when they see it.
            dateProduction = DateSerial(CInt("1990"), CInt("01"), CInt("01"))
            bAlreadyWrittenProduction = False
            ' sClientNo is not reassigned below. The contract lookup therefore runs for every
            ' exported payment whose I_Account is not empty.
            sClientNo = ""

            oFs = New Scripting.FileSystemObject

            ' Åpne filene for skriving / append;
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabel In oBabelFiles
                ' Only files read from the input file numbered iFilenameInNo are considered.
                If oBabel.VB_FilenameInNo = iFilenameInNo Then

                    ' Skrive ut alle betalinger som tilhører denne profilen
                    ' ------------------------------------------------------
                    bx = False
                    ' First pass: it only decides whether this file holds at least one matching
                    ' payment, and stops at the first match.
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bx = True
                                Else
                                    ' MultiFiles, vi må skille på bl.a. I_Account
                                    If oPayment.I_Account = sI_Account Then
                                        ' Own reference is the text after "&?". For "ABC&?XYZ",
                                        ' InStr gives 4 and Len gives 8, so Right takes 8-4-1=3
                                        ' characters, which is "XYZ". Without "&?" the value is
                                        ' empty, so only an empty sOwnRef matches. Option Compare
                                        ' Text makes these comparisons case-insensitive.
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            ' Maintain VB6 handling, but ALSO check om OwnRefBabel = sOwnRef
                                            ' Fjerne & og alt som er foran
                                            sOwnRefBabel = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sOwnRefBabel = ""
                                        End If
                                        If sOwnRefBabel = sOwnRef Then
                                            bx = True
                                        End If
                                    End If
                                End If
                            End If ' Format_ID
                            If bx Then
                                Exit For
                            End If
                        Next oPayment ' payment
                        If bx Then
                            Exit For
                        End If
                    Next oBatch ' Batch
                    ' ------------------------------------------------

                    ' ------------------------------------------------------------------------------------
                    ' Export bBabelfiles and batches
                    ' ------------------------------------------------------------------------------------
                    If bx Then

                        bExportoBabel = oBabel.FileFromBank
                        For Each oBatch In oBabel.Batches
                            ' Checks whether the batch has any matching payment, so that TK50 and
                            ' the total roll-up happen only for batches with content.
                            bExportoBatch = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportoBatch = True

                                    Else
                                        ' MultiFiles, vi må skille på bl.a. I_Account
                                        If oPayment.I_Account = sI_Account Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                ' Fjerne & og alt som er foran
                                                sOwnRefBabel = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnRefBabel = ""
                                            End If
                                            If sOwnRefBabel = sOwnRef Then
                                                bExportoBatch = True
                                            End If
                                        End If
                                    End If
                                End If ' Format_ID
                                If bExportoBatch Then
                                    Exit For
                                End If
                            Next oPayment ' payment
                            If bExportoBatch Then
                                ' Second pass over the same payments. It applies the same match
                                ' rules to decide which payments to write.
                                For Each oPayment In oBatch.Payments
                                    bExportoPayment = False

                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If Not bMultiFiles Then
                                            bExportoPayment = True

                                        Else
                                            ' MultiFiles, vi må skille på bl.a. I_Account
                                            If oPayment.I_Account = sI_Account Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    ' Fjerne & og alt som er foran
                                                    sOwnRefBabel = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sOwnRefBabel = ""
                                                End If
                                                If sOwnRefBabel = sOwnRef Then
                                                    bExportoPayment = True
                                                End If
                                            End If
                                        End If
                                    End If
                                    If bExportoPayment Then


                                        ' Neste <21> sjekker om vi har byttet klient nummer
                                        If oPayment.I_Account <> sClientNo Then
                                            ' Without an active profile, sContractNo and
                                            ' sContractName keep the values from the previous
                                            ' lookup, which are empty at the start.
                                            If oPayment.VB_ProfileInUse Then
                                                ' Find contractnumber from client obj

                                                sContractNo = ""
                                                sContractName = ""
                                                bAccountFound = False
                                                bContractFound = False
                                                ' Searches every file setup, client and account in
                                                ' the profile for the payment's account. The first
                                                ' account with both a non-blank contract number and
                                                ' a client name ends the search. Otherwise the
                                                ' values from the last matching account remain.
                                                For Each oFileSetup In oPayment.VB_Profile.FileSetups
                                                    For Each oClient In oFileSetup.Clients
                                                        For Each oaccount In oClient.Accounts
                                                            If oaccount.Account = oPayment.I_Account Then
                                                                bAccountFound = True
                                                                sContractNo = oaccount.ContractNo
                                                                sContractName = oClient.Name
                                                                If Len(Trim(sContractNo)) > 0 And Len(sContractName) > 0 Then
                                                                    bContractFound = True
                                                                    Exit For
                                                                End If
                                                            End If
                                                            If bContractFound Then
                                                                Exit For
                                                            End If
                                                        Next oaccount
                                                        If bContractFound Then
                                                            Exit For
                                                        End If
                                                    Next oClient

                                                    If bContractFound Then
                                                        Exit For
                                                    End If
                                                Next oFileSetup

                                                ' No matching account raises 35028. An account
                                                ' without a complete contract raises 35023, with %2
                                                ' replaced by the name of the missing field or
                                                ' fields.
                                                If Not bAccountFound Then
                                                    Err.Raise(35028, , LRS(35028, oPayment.I_Account) & vbCrLf & LRS(35004, "Postgirot OCR") & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                                                Else
                                                    ' 21.12.2010 - Block added
                                                    If Not bContractFound Then
                                                        ' 26.02.2014 - added || sContractName = ""
                                                        If Len(sContractName) = 0 And Len(sContractNo) = 0 Then
                                                            ' 26.02.2014 - changed to Err.Raise(35023 from Err.Raise(35004,
                                                            Err.Raise(35023, , Replace(LRS(35023, oPayment.I_Account), "%2", "Servicebyrånummer/Servicebyrånamn") & vbCrLf & LRS(35004, "Postgirot OCR") & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                                                        ElseIf Len(sContractNo) = 0 Then
                                                            ' 26.02.2014 - changed to Err.Raise(35023 from Err.Raise(35004,
                                                            Err.Raise(35023, , Replace(LRS(35023, oPayment.I_Account), "%2", "Servicebyrånummer") & vbCrLf & LRS(35004, "Postgirot OCR") & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                                                        ElseIf Len(sContractName) = 0 Then
                                                            ' 26.02.2014 - changed to Err.Raise(35023 from Err.Raise(35004,
                                                            Err.Raise(35023, , Replace(LRS(35023, oPayment.I_Account), "%2", "Servicebyrånamn") & vbCrLf & LRS(35004, "Postgirot OCR") & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                                                        Else
                                                            ' 26.02.2014 - changed to Err.Raise(35023 from Err.Raise(35004,
                                                            Err.Raise(35023, , Replace(LRS(35023, oPayment.I_Account), "%2", "Servicebyrånummer/Servicebyrånamn") & vbCrLf & LRS(35004, "Postgirot OCR") & vbCrLf & LRS(35005, sFilenameOut) & vbCrLf & vbCrLf & LRS(10017))
                                                        End If

                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The header is written once per call, before the first
                                        ' exported payment, using the contract found for that
                                        ' payment.
                                        If Not bHeaderWritten Then
                                            ' Bel Header 1 post TK00
                                            ' *************************************
                                            If oBabel.ImportFormat = BabelFiles.FileType.OCR_Bankgirot Then
                                                If sCompanyNo <> "" Then
                                                    sI_EnterpriseNo = sCompanyNo
                                                Else
                                                    sI_EnterpriseNo = oBatch.I_EnterpriseNo
                                                End If
                                            Else
                                                sI_EnterpriseNo = sCompanyNo
                                            End If

                                            ' The production date comes from the first file that
                                            ' writes a header. TK90 reuses it at the end.
                                            If Not bAlreadyWrittenProduction Then
                                                dateProduction = StringToDate(oBabel.DATE_Production)
                                                bAlreadyWrittenProduction = True
                                            End If

                                            ' TK00 and TK10 both use the contract of the payment
                                            ' that triggered the header.
                                            sLine = wr_TK00(dateProduction, sContractNo, sContractName)

                                            oFile.WriteLine(sLine)

                                            ' bel header 1 post TK10
                                            sLine = wr_TK10(sContractNo, sContractName)
                                            oFile.WriteLine(sLine)

                                            bHeaderWritten = True

                                        End If

                                        ' A payment with no invoices writes no records at all but
                                        ' is still marked as exported below.
                                        For Each oInvoice In oPayment.Invoices
                                            If Not bTK40Written Then
                                                ' bel betalingspost TK20
                                                sLine = wr_TK20(oPayment, sContractNo)
                                                oFile.WriteLine(sLine)

                                                ' bel betalingspost TK30
                                                sLine = wr_TK30(oPayment, sContractNo)
                                                oFile.WriteLine(sLine)

                                                bTK40Written = True

                                                ' Because it is assigned only together with
                                                ' TK20/TK30, this stays as the first written payment
                                                ' of the batch.
                                                oLastPayment = oPayment

                                            End If

                                            'set total amount for company
                                            nBatchSumAmount = nBatchSumAmount + oInvoice.MON_TransferredAmount

                                            nBatchNoTransactions = nBatchNoTransactions + 1

                                            ' bel referanse/betalingspost TK40
                                            sLine = wr_TK40(oPayment, oInvoice)
                                            oFile.WriteLine(sLine)
                                        Next oInvoice


                                        ' The payment is flagged as exported so that callers can
                                        ' tell it has been written.
                                        oPayment.Exported = True

                                    End If 'bExportoPayment

                                Next oPayment

                                ' write total for company

                                ' bel Tot firma sum summer
                                If Not oLastPayment Is Nothing Then
                                    ' TK50 is written only if at least one invoice produced a TK20
                                    ' in this batch. It carries the batch count and sum.
                                    sLine = wr_TK50(oLastPayment, sContractNo)
                                    oFile.WriteLine(sLine)
                                End If

                                ' These resets make the next batch start with a fresh TK20/TK30
                                ' pair.
                                bTK40Written = False
                                oLastPayment = Nothing

                                ' For example, batches of 3 and 2 invoices give
                                ' nFileNoTransactions = 5 for TK90.
                                nFileSumAmount = nFileSumAmount + nBatchSumAmount
                                nFileNoTransactions = nFileNoTransactions + nBatchNoTransactions

                                nBatchSumAmount = 0
                                nBatchNoTransactions = 0

                            End If 'bExportoBatch
                        Next oBatch

                    End If 'Exporting Babelfiles / profiles
                End If 'FilenameInNo

            Next oBabel

            ' TK90 uses the production date and the contract number from the last lookup.
            If nFileNoTransactions > 0 Then
                ' bel Fil sluttpost TK90
                sLine = wr_TK90(dateProduction, sContractNo)
                oFile.WriteLine(sLine)

                ' Close filene;
                oFile.Close()
                oFile = Nothing
            Else
                ' With no invoices written, the whole output file is deleted, including anything
                ' it held before it was opened for append.
                oFile.Close()
                oFile = Nothing
                oFs.DeleteFile(sFilenameOut, False)
            End If

        Catch exAny As Exception

            ' Closes the stream before rethrowing, so the file is not left open.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            Throw New Payment.PaymentException("Function: WriteOCRPostgirotFile" & vbCrLf & exAny.Message, exAny, oPayment, "", sFilenameOut)
        Finally
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Builds the header record: "00", contract number right-aligned in 6, name left-aligned in 33,
    ''' fixed "IS TD01N", date as YYMMDD, then 25 blanks. The total is 80 characters when the padded
    ''' fields come out at their stated widths.
    ''' </summary>
    Private Function wr_TK00(ByRef dProductionDate As Date, ByRef sContractNo As String, ByRef sContractName As String) As String
        Dim sLine As String

        sLine = "00" 'Post ID
        sLine = sLine & PadLeft(sContractNo, 6, " ")
        sLine = sLine & PadRight(sContractName, 33, " ")
        sLine = sLine & "IS " 'IndFormat
        sLine = sLine & "TD01" 'CLF_Version
        sLine = sLine & "N" 'CLFPreSep

        ' The 1990-01-01 sentinel means no production date was read, so today's date is written
        ' instead.
        If dProductionDate <> DateSerial(CInt("1990"), CInt("01"), CInt("01")) Then
            sLine = sLine & VB6.Format(dProductionDate, "YYMMDD")
        Else
            sLine = sLine & VB6.Format(Now(), "YYMMDD")
        End If

        sLine = sLine & Space(10) 'IndPrefix
        sLine = sLine & " " 'Filler
        sLine = sLine & Space(14) ' Filler

        wr_TK00 = sLine

    End Function
    ''' <summary>
    ''' Second header: "10", contract number in 6, name in 33, and 39 blanks, for 80 characters.
    ''' </summary>
    Private Function wr_TK10(ByRef sContractNo As String, ByRef sContractName As String) As String
        Dim sLine As String

        sLine = "10" 'Post ID
        sLine = sLine & PadLeft(sContractNo, 6, " ")
        sLine = sLine & PadRight(sContractName, 33, " ")
        sLine = sLine & Space(39)

        wr_TK10 = sLine

    End Function

    ''' <summary>
    ''' File trailer: "90", contract number, 10 blanks, date, file count in 7 digits, file sum in 15
    ''' digits, and 34 blanks, for 80 characters.
    ''' </summary>
    Private Function wr_TK90(ByRef dProductionDate As Date, ByRef sContractNo As String) As String
        Dim sLine As String

        sLine = "90" 'Post ID
        sLine = sLine & PadLeft(sContractNo, 6, " ")
        sLine = sLine & Space(10) ' Reserve
        If dProductionDate <> DateSerial(CInt("1990"), CInt("01"), CInt("01")) Then
            sLine = sLine & VB6.Format(dProductionDate, "YYMMDD")
        Else
            sLine = sLine & VB6.Format(Now(), "YYMMDD")
        End If
        ' Str puts a leading space before positive numbers and Trim removes it. A count of 3
        ' becomes "0000003".
        sLine = sLine & PadLeft(Trim(Str(nFileNoTransactions)), 7, "0")
        sLine = sLine & PadLeft(Trim(Str(nFileSumAmount)), 15, "0")
        sLine = sLine & Space(34) ' Reserve

        wr_TK90 = sLine

    End Function
    ''' <summary>
    ''' Opens a batch: "20", contract number in 6, payer account I_Account right-aligned in 10, and
    ''' 62 blanks.
    ''' </summary>
    Private Function wr_TK20(ByRef oPayment As Payment, ByRef sContractNo As String) As String
        Dim sLine As String

        sLine = "20" 'Post ID
        sLine = sLine & PadLeft(sContractNo, 6, " ")
        sLine = sLine & PadLeft(oPayment.I_Account, 10, " ")
        sLine = sLine & Space(62) ' Reserve

        wr_TK20 = sLine

    End Function
    ''' <summary>
    ''' Batch date record: "30", contract number, account, payment date as YYMMDD, and 56 blanks,
    ''' for 80 characters.
    ''' </summary>
    Private Function wr_TK30(ByRef oPayment As Payment, ByRef sContractNo As String) As String
        Dim sLine As String

        sLine = "30" 'Post ID
        sLine = sLine & PadLeft(sContractNo, 6, " ")
        sLine = sLine & PadLeft(oPayment.I_Account, 10, " ")
        ' A payment date equal to the sentinel falls back to today's date.
        If CDate(oPayment.DATE_Payment) <> DateSerial(CInt("1990"), CInt("01"), CInt("01")) Then
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYMMDD")
        Else
            sLine = sLine & VB6.Format(Now(), "YYMMDD")
        End If
        sLine = sLine & Space(46) ' Reserve
        sLine = sLine & Space(10) ' Filler

        wr_TK30 = sLine

    End Function
    ''' <summary>
    ''' Batch total: "50", contract number, account and date of the batch's first payment, batch
    ''' count in 7 digits, batch sum in 15 digits, and 34 blanks.
    ''' </summary>
    Private Function wr_TK50(ByRef oPayment As Payment, ByRef sContractNo As String) As String

        ' Total firma
        sLine = "50" 'Post ID
        sLine = sLine & PadLeft(sContractNo, 6, " ")
        sLine = sLine & PadLeft(oPayment.I_Account, 10, " ")

        If CDate(oPayment.DATE_Payment) <> DateSerial(CInt("1990"), CInt("01"), CInt("01")) Then
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYMMDD")
        Else
            sLine = sLine & VB6.Format(Now(), "YYMMDD")
        End If

        ' These batch totals are read before the main function adds them into the file totals and
        ' resets them.
        sLine = sLine & PadLeft(Trim(Str(nBatchNoTransactions)), 7, "0")
        sLine = sLine & PadLeft(Trim(Str(nBatchSumAmount)), 15, "0")
        sLine = sLine & Space(24) ' Reserve
        sLine = sLine & Space(10) ' Filler

        wr_TK50 = sLine

    End Function

    ''' <summary>
    ''' One record per invoice: "40", Unique_Id right-aligned in 25, amount zero-padded to 13, 7
    ''' blanks, "1", E_Account zero-padded to 10, an 8-digit reference, and 14 blanks.
    ''' </summary>
    Private Function wr_TK40(ByRef oPayment As Payment, ByRef oInvoice As Invoice) As String
        Dim sBankAccNo As String

        sLine = "40"
        sLine = sLine & PadLeft(Trim(oInvoice.Unique_Id), 25, " ")
        ' The amount goes through Str and Trim, so it is written in the same form as the TK50 and
        ' TK90 sums.
        sLine = sLine & PadLeft(Trim(Str(oInvoice.MON_TransferredAmount)), 13, "0")
        sLine = sLine & Space(7) ' blanke eller separatorer
        sLine = sLine & "1" 'Indicator non invoice
        sLine = sLine & PadLeft(Trim(oPayment.E_Account), 10, "0")

        ' Find receivers monthly fee account no for Postgiro (giro) payment (REF_Bank1)

        If IsNumeric(oPayment.REF_Bank1) Then
            ' all numeric:
            sLine = sLine & PadLeft(Trim(oPayment.REF_Bank1), 8, "0")
        Else
            ' Could be non-digits or *-signs

            sBankAccNo = Trim(Replace(Trim(oPayment.REF_Bank1), "*", "0"))
            ' A reference such as "12*4" becomes "1204" and counts as numeric, but the original
            ' text with the "*" is what gets written.
            If IsNumeric(sBankAccNo) Then
                ' numeric when all * are changed to zeroes
                sLine = sLine & PadLeft(Trim(oPayment.REF_Bank1), 8, "0")
            Else
                ' Text!
                ' Write ID for payments where REF_Bank is text = total number of payments
                sLine = sLine & PadLeft(Trim(Str(nFileNoTransactions + nBatchNoTransactions)), 8, "0")
            End If
        End If
        sLine = sLine & " " ' blank
        sLine = sLine & Space(13) ' Reserve

        wr_TK40 = sLine


    End Function


End Module
