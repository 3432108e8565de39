' Writes payment data from BabelFiles collections into text files in several layouts. Each writer
' walks files, then batches, then payments. It first checks whether a file holds any payment for
' the requested output format, then whether each batch does, and only then writes lines for the
' matching payments and marks them exported. Output files are opened for appending and created
' when missing, and they are closed in Finally on success or failure. Errors are rethrown as
' PaymentException carrying the current payment and the file name. The VALMELOR writer differs: it
' first folds every file and batch into the first batch and sorts it, then writes a header before
' the payment records. Option Compare Text makes every string equality test in the module ignore
' case.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports ActiveReports
Imports DGVPrinterHelper
Imports Scripting
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module WriteSpecial

    ''' <summary>
    ''' Appends one line per qualifying payment: a ten-character date serial, the bank reference and
    ''' the E_Account, separated by two spaces. It returns True once all files are walked; any
    ''' failure surfaces as a PaymentException rather than False.
    ''' </summary>
    Function WriteQUARAREL_AccessReturn(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        ' Get paymentdata from access-returnfile

        Dim oFs As Scripting.FileSystemObject
        Dim oExcelTS As Scripting.TextStream
        Dim oFileItem As BabelFile
        Dim oBatchItem As Batch
        Dim oPayment As Payment
        Dim bExportOK As Boolean
        Dim bExportoLine As Boolean
        Dim bFoundExportOK As Boolean
        Dim sLine As String
        Dim sTmp As String
        Dim sLine1 As String
        Dim sLine2 As String
        Dim sLine3 As String
        Dim sLine4 As String
        Dim sLine5 As String
        Dim sLine6 As String
        Dim bOnlyOneClient As Boolean
        Dim bOneFromOne As Boolean

        Try


            bFoundExportOK = False

            oFs = New Scripting.FileSystemObject

            ' ForAppending with create set to True keeps what is already in sFilenameOut and
            ' creates the file when it is missing, so repeated calls for different accounts
            ' accumulate in one file.
            oExcelTS = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' This first pass over the batches only decides whether the file holds at least one
            ' matching payment. It stops at the first hit, so files with no match are skipped
            ' without writing anything.
            For Each oFileItem In oBabelFiles
                bExportOK = False
                For Each oBatchItem In oFileItem.Batches
                    For Each oPayment In oBatchItem.Payments
                        ' Matching rule shared by all three passes: the payment's output id must
                        ' equal iFormat_ID, and when bMultiFiles is True its account and own
                        ' reference must also equal sI_Account and sOwnRef. Under Option Compare
                        ' Text those string tests ignore case.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles = False Then
                                bExportOK = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportOK = True
                                    End If
                                End If
                            End If
                        End If
                        If bExportOK Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportOK Then
                        Exit For
                    End If
                Next oBatchItem
                If bExportOK Then
                    For Each oBatchItem In oFileItem.Batches
                        ' Reset for each batch so that a hit in an earlier batch does not let a
                        ' batch without matches through.
                        bOnlyOneClient = False
                        For Each oPayment In oBatchItem.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bOnlyOneClient = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bOnlyOneClient = True
                                        End If
                                    End If
                                End If
                            End If
                            If bOnlyOneClient Then
                                Exit For
                            End If
                        Next oPayment
                        If bOnlyOneClient Then
                            ' The third pass tests each payment again, because a qualifying batch
                            ' can still contain payments for other formats or accounts; only the
                            ' matching ones are written and flagged.
                            For Each oPayment In oBatchItem.Payments
                                bExportoLine = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bExportoLine = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoLine = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoLine Then
                                    ' ToOADate turns the parsed payment date into an OLE
                                    ' Automation serial. Str puts a leading space before a
                                    ' positive number, and four spaces are added before the value
                                    ' is cut to 10 characters. So a serial of 45000 gives " 45000"
                                    ' plus four spaces, exactly 10 wide, while a serial with a
                                    ' time fraction is cut at 10 characters.
                                    sLine1 = Left$(Str(StringToDate((oPayment.DATE_Payment)).ToOADate) & Space(4), 10)
                                    sLine5 = oPayment.REF_Bank1
                                    sLine6 = oPayment.E_Account

                                    sLine = sLine1 & "  " & sLine5 & "  " & sLine6

                                    'Check if length of line is > 0. Do not write empty lines
                                    If Len(sLine) > 0 Then
                                        oExcelTS.WriteLine(sLine)
                                    End If
                                    ' The flag is set whether or not the line was written, so the
                                    ' payment counts as exported in both cases.
                                    oPayment.Exported = True

                                End If
                            Next
                        End If
                    Next       'batch

                End If
            Next oFileItem    'FileItem

            WriteQUARAREL_AccessReturn = True


        Catch ex As Exception

            ' The wrapper hands the caller the payment being processed at the moment of failure
            ' (Nothing if no payment was reached yet) and the output file name; the Finally block
            ' still closes the stream.
            Throw New Payment.PaymentException("Function: WriteQUARAREL_AccessReturn" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' This runs on success and on failure, releasing the file handle so later writers can
            ' append to the same file.
            If Not (oExcelTS Is Nothing) Then
                oExcelTS.Close()
                oExcelTS = Nothing
            End If
            If Not (oFs Is Nothing) Then
                oFs = Nothing
            End If

        End Try

    End Function
    Function StandardFileWrite() As Object
        'Function is created 08.22.2005
        'Copy or use this as a template for CreateMT940.

        Dim oFs As Scripting.FileSystemObject
        Dim oExcelTS As Scripting.TextStream
        Dim oFileItem As BabelFile
        Dim oBatchItem As Batch
        Dim oPayment As Payment

        'Nothing more created yet

    End Function
    ''' <summary>
    ''' Appends "reference,amount" lines for qualifying payments. The reference comes from the first
    ''' invoice's Unique_Id and the amount from MON_TransferredAmount. It uses the same file
    ''' prefilter, batch prefilter and matching rule as the access-return writer.
    ''' </summary>
    Function WriteQXLOCR(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        ' Get Girobeløpsfil

        Dim oFs As Scripting.FileSystemObject
        Dim oExcelTS As Scripting.TextStream
        Dim oFileItem As BabelFile
        Dim oBatchItem As Batch
        Dim oPayment As Payment
        Dim bExportOK As Boolean
        Dim bExportoLine As Boolean
        Dim bFoundExportOK As Boolean
        Dim sLine As String
        Dim sTmp As String
        Dim sLine1 As String
        Dim sLine2 As String
        Dim sLine3 As String
        Dim sLine4 As String
        Dim sLine5 As String
        Dim sLine6 As String
        Dim bOnlyOneClient As Boolean
        Dim bOneFromOne As Boolean

        Try

            oFs = New Scripting.FileSystemObject

            oExcelTS = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oFileItem In oBabelFiles
                bExportOK = False
                For Each oBatchItem In oFileItem.Batches
                    For Each oPayment In oBatchItem.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles = False Then
                                bExportOK = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportOK = True
                                    End If
                                End If
                            End If
                        End If
                        If bExportOK Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportOK Then
                        Exit For
                    End If
                Next oBatchItem
                If bExportOK Then
                    For Each oBatchItem In oFileItem.Batches
                        bOnlyOneClient = False
                        For Each oPayment In oBatchItem.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bOnlyOneClient = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bOnlyOneClient = True
                                        End If
                                    End If
                                End If
                            End If
                            If bOnlyOneClient Then
                                Exit For
                            End If
                        Next oPayment
                        If bOnlyOneClient Then
                            For Each oPayment In oBatchItem.Payments
                                bExportoLine = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bExportoLine = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoLine = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoLine Then

                                    If oPayment.Invoices.Count > 0 Then
                                        ' The length of the reference picks the cut. A trimmed
                                        ' Unique_Id of exactly 8 characters keeps its first 7, so
                                        ' "12345678" becomes "1234567". Any other length keeps up
                                        ' to 9 characters, so a 10-character id loses its last
                                        ' character and a shorter one is written whole.
                                        If Len(Trim$(oPayment.Invoices.Item(1).Unique_Id)) = 8 Then
                                            ' MON_TransferredAmount is in hundredths. It is written
                                            ' with two decimals after a dot,
                                            ' for example 12345 gives "123.45".
                                            sLine = Left$(Trim$(oPayment.Invoices.Item(1).Unique_Id), 7) & "," & ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", ".")
                                            oExcelTS.WriteLine(sLine)
                                        Else 'NB Må endres hvis endring i OCR-ref
                                            sLine = Left$(Trim$(oPayment.Invoices.Item(1).Unique_Id), 9) & "," & ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", ".")
                                            oExcelTS.WriteLine(sLine)
                                        End If
                                    Else
                                        ' Payments without invoices get a fixed reference of seven
                                        ' zeros, so every line still has two comma-separated
                                        ' fields.
                                        sLine = "0000000," & ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", ".")
                                        oExcelTS.WriteLine(sLine)
                                    End If
                                    oPayment.Exported = True
                                Else
                                    ' Unlike the other writers, this one sets non-matching
                                    ' payments inside a qualifying batch to not exported,
                                    ' overriding any earlier flag.
                                    oPayment.Exported = False
                                End If
                            Next
                        End If
                    Next       'batch

                End If
            Next oFileItem    'FileItem

            WriteQXLOCR = True


        Catch ex As Exception

            Throw New Payment.PaymentException("Function: WriteQXLOCR" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not (oExcelTS Is Nothing) Then
                oExcelTS.Close()
                oExcelTS = Nothing
            End If
            If Not (oFs Is Nothing) Then
                oFs = Nothing
            End If

        End Try

    End Function
    ''' <summary>
    ''' Reshapes the whole BabelFiles structure into one file and one batch and sorts it. It then
    ''' writes a "000" header and a "002" record for each matching payment whose StatusCode is "02".
    ''' </summary>
    Function WriteVALMELORReturn(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        ' Get returnfile from banken, structuretype :-separeted
        Dim oFs As Scripting.FileSystemObject
        Dim oVALMELORReturnTS As Scripting.TextStream
        Dim oFileItem As BabelFile
        Dim oBatchItem As Batch
        Dim oPayment As Payment
        Dim bExportOK As Boolean
        Dim bExportoLine As Boolean
        Dim bFoundExportOK As Boolean
        Dim sLine As String
        Dim sOCR As String
        Dim sTmp As String
        Dim sDate As String
        Dim nEntry As Double
        Dim iCounter As Short

        Try

            oFs = New Scripting.FileSystemObject

            ' All batches of files 2 to n are added to the first file. The extra files are then
            ' removed from the highest index down, so each removal does not shift the indexes
            ' still to be removed. The caller's collection stays changed after the call.
            If oBabelFiles.Count > 1 Then
                oFileItem = oBabelFiles.Item(1)
                For iCounter = 2 To oBabelFiles.Count
                    For Each oBatchItem In oBabelFiles.Item(iCounter).Batches
                        oBatchItem = oFileItem.Batches.VB_AddWithObject(oBatchItem)
                    Next oBatchItem
                Next iCounter

                For iCounter = oBabelFiles.Count To 2 Step -1
                    oBabelFiles.Remove(iCounter)
                Next iCounter
            End If

            ' Item(1) is read without a count check, so an empty collection raises an error that
            ' is rethrown as PaymentException.
            If oBabelFiles.Item(1).Batches.Count > 1 Then
                oFileItem = oBabelFiles.Item(1)
                oBatchItem = oFileItem.Batches.Item(1)
                ' The same folding one level down: payments of batches 2 to n are added to the
                ' first batch, and those batches are then removed backwards.
                For iCounter = 2 To oFileItem.Batches.Count
                    For Each oPayment In oFileItem.Batches.Item(iCounter).Payments
                        oPayment = oBatchItem.Payments.VB_AddWithObject(oPayment)
                    Next oPayment
                Next iCounter

                For iCounter = oBabelFiles.Item(1).Batches.Count To 2 Step -1
                    oFileItem.Batches.Remove(iCounter)
                Next iCounter
            End If

            'Sort
            For Each oFileItem In oBabelFiles
                ' Sorting follows the merge. The three criteria name the account, payment date and
                ' invoice currency fields, and SortPayment is called with False.
                oFileItem.SortCriteria1 = "VB_I_Account"
                oFileItem.SortCriteria2 = "DATE_Payment"
                oFileItem.SortCriteria3 = "MON_INVOICECURRENCY"
                oFileItem.SortPayment(False)
            Next oFileItem 'FileItem'

            bExportOK = False

            ' The output is opened only after merging and sorting, so an error in those steps
            ' leaves the file untouched.
            oVALMELORReturnTS = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            'Header
            sLine = ""
            ' Header layout: "000", "02 ", the first file's Special padded to 20, today's date as
            ' yyyy/mm/dd with zero-padded month and day, the time plus ":00" padded to 15, the
            ' literal VALMELOR padded to 20, then 24 spaces. The header is written even when no
            ' payment matches.
            sLine = sLine & "000"
            sLine = sLine & "02 "
            sLine = sLine & PadRight(Trim(oBabelFiles.Item(1).Special), 20, " ")
            ' Str adds a leading space before a positive number and Trim removes it, leaving the
            ' four-digit year.
            sLine = sLine & Trim(Str(Year(Now)))
            sLine = sLine & "/"
            sLine = sLine & VB6.Format(Month(Now), "0#")
            sLine = sLine & "/"
            sLine = sLine & VB6.Format(Microsoft.VisualBasic.DateAndTime.Day(Now), "0#")
            sLine = sLine & PadRight(VB6.Format(Microsoft.VisualBasic.DateAndTime.Now, "HH:MM:SS") & ":00", 15, " ")
            sLine = sLine & PadRight("VALMELOR", 20, " ")
            sLine = sLine & Space(24)
            'This is a Babelfile record
            oVALMELORReturnTS.WriteLine(sLine)

            For Each oFileItem In oBabelFiles
                bExportOK = False
                For Each oBatchItem In oFileItem.Batches
                    For Each oPayment In oBatchItem.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles = False Then
                                bExportOK = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportOK = True
                                    End If
                                End If
                            End If
                        End If
                        If bExportOK Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportOK Then
                        Exit For
                    End If
                Next oBatchItem
                If bExportOK Then
                    For Each oBatchItem In oFileItem.Batches
                        bFoundExportOK = False
                        For Each oPayment In oBatchItem.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bFoundExportOK = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bFoundExportOK = True
                                        End If
                                    End If
                                End If
                            End If
                            If bFoundExportOK Then
                                Exit For
                            End If
                        Next
                        If bFoundExportOK Then
                            For Each oPayment In oBatchItem.Payments

                                bExportoLine = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bExportoLine = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoLine = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoLine Then
                                    ' Only StatusCode "02" produces a record. Matching payments
                                    ' with any other code are still flagged exported, but nothing
                                    ' is written for them.
                                    If oPayment.StatusCode = "02" Then
                                        'Payment record
                                        sLine = ""
                                        ' Record layout: "002", "02 ", the file's Special padded
                                        ' to 20, the account padded to 20, "EFT" padded to 20, the
                                        ' amount in 17 characters, the date as yyyy/mm/dd, the own
                                        ' reference padded to 10, then 60 spaces.
                                        sLine = sLine & "002"
                                        sLine = sLine & "02 "
                                        sLine = sLine & PadRight(Trim(oFileItem.Special), 20, " ")
                                        sLine = sLine & PadRight(oPayment.I_Account, 20, " ")
                                        sLine = sLine & PadRight("EFT", 20, " ")
                                        ' Amounts are in hundredths. The account amount is used
                                        ' unless it is zero, in which case the invoice amount is
                                        ' used instead. For example, 123456 becomes "1234.56",
                                        ' right-aligned in 17 characters. Replacing "," with "."
                                        ' keeps a dot even when the current culture formats with a
                                        ' decimal comma.
                                        If Not oPayment.MON_AccountAmount = 0 Then
                                            sLine = sLine & Replace(PadLeft(VB6.Format(oPayment.MON_AccountAmount / 100, "#############0.00"), 17, " "), ",", ".")
                                        Else
                                            sLine = sLine & Replace(PadLeft(VB6.Format(oPayment.MON_InvoiceAmount / 100, "#############0.00"), 17, " "), ",", ".")
                                        End If
                                        'Allways value-date in the payment
                                        If oPayment.DATE_Value <> "19900101" Then
                                            sLine = sLine & Left$(oPayment.DATE_Value, 4) & "/" & Mid$(oPayment.DATE_Value, 5, 2) & "/" & Right$(oPayment.DATE_Value, 2)
                                        Else
                                            sLine = sLine & Left$(oPayment.DATE_Payment, 4) & "/" & Mid$(oPayment.DATE_Payment, 5, 2) & "/" & Right$(oPayment.DATE_Payment, 2)
                                        End If
                                        sLine = sLine & PadRight(oPayment.REF_Own, 10, " ")
                                        sLine = sLine & Space(60)

                                        If Len(sLine) > 0 Then
                                            oVALMELORReturnTS.WriteLine(sLine)
                                        End If

                                    Else
                                        oPayment.Exported = True
                                    End If
                                    oPayment.Exported = True
                                End If
                            Next
                        End If
                    Next       'batch
                End If
            Next oFileItem

            WriteVALMELORReturn = True

        Catch ex As Exception

            Throw New Payment.PaymentException("Function: WriteVALMELORReturn" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not (oVALMELORReturnTS Is Nothing) Then
                oVALMELORReturnTS.Close()
                oVALMELORReturnTS = Nothing
            End If
            If Not (oFs Is Nothing) Then
                oFs = Nothing
            End If

        End Try

    End Function
    ''' <summary>
    ''' Appends one semicolon-separated line per qualifying payment. Each line combines the batch
    ''' balances and production date with the payment's dates, currency, amount, free text and bank
    ''' reference. Unlike the other writers, it takes no account or own-reference arguments.
    ''' </summary>
    Function WriteBellinTreasury(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oPaymentTS As Scripting.TextStream
        Dim oFileItem As BabelFile
        Dim oBatchItem As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bExportOK As Boolean
        Dim bExportoLine As Boolean
        Dim bFoundExportOK As Boolean
        Dim sLine As String
        Dim sOCR As String
        Dim sTmp As String
        Dim sLine1 As String
        Dim sLine2 As String
        Dim sLine3 As String
        Dim sLine4 As String
        Dim sLine5 As String
        Dim sLine6 As String
        Dim sLine7 As String
        Dim sLine8 As String
        Dim sLine9 As String
        Dim sLine10 As String
        Dim sLine11 As String
        Dim sLine12 As String
        Dim iSeqNo As Integer
        Dim iContent As Integer
        Dim sVoucher As String

        Try

            iSeqNo = 0

            oFs = New Scripting.FileSystemObject

            oPaymentTS = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oFileItem In oBabelFiles
                bFoundExportOK = False
                For Each oBatchItem In oFileItem.Batches
                    For Each oPayment In oBatchItem.Payments
                        ' A payment qualifies only when its output id equals iFormat_ID and
                        ' bMultiFiles is False; account and own reference are not compared at any
                        ' of the three levels.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles = False Then
                                bFoundExportOK = True
                            End If
                        End If
                        If bFoundExportOK Then
                            Exit For
                        End If
                    Next oPayment
                    If bFoundExportOK Then
                        Exit For
                    End If
                Next oBatchItem
                If bFoundExportOK Then
                    For Each oBatchItem In oFileItem.Batches
                        bExportOK = False
                        For Each oPayment In oBatchItem.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bExportOK = True
                                End If
                            End If
                            If bExportOK Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportOK Then
                            For Each oPayment In oBatchItem.Payments
                                bExportoLine = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bExportoLine = True
                                    End If
                                End If
                                If bExportoLine Then
                                    iSeqNo = iSeqNo + 1
                                    sVoucher = "DNBANOKK"
                                    ' The first field is the fixed voucher text, a "/" and the
                                    ' payment's account.
                                    sLine = sVoucher & "/" & oPayment.I_Account & ";"
                                    sLine = sLine & Mid$(oBatchItem.DATE_Production, 5, 4) & "/01;"
                                    ' The production date and the payment's value and payment
                                    ' dates are rewritten from yyyymmdd to mm/dd/yyyy. The
                                    ' production date serves as the date for both the opening and
                                    ' the closing balance.
                                    sLine = sLine & Mid$(oBatchItem.DATE_Production, 5, 2) & "/" & Mid$(oBatchItem.DATE_Production, 7, 2) & "/" & Left$(oBatchItem.DATE_Production, 4) & ";"
                                    ' Balances and the amount are divided by 100 and turned into
                                    ' text by CStr. CStr uses the current culture's decimal
                                    ' separator and drops trailing zeros, so 123450 becomes
                                    ' "1234.5" or "1234,5", with no fixed width.
                                    sLine = sLine & CStr((oBatchItem.MON_BalanceIN / 100)) & ";"
                                    sLine = sLine & Mid$(oBatchItem.DATE_Production, 5, 2) & "/" & Mid$(oBatchItem.DATE_Production, 7, 2) & "/" & Left$(oBatchItem.DATE_Production, 4) & ";"
                                    sLine = sLine & CStr(oBatchItem.MON_BalanceOUT / 100) & ";"
                                    sLine = sLine & Mid$(oPayment.DATE_Value, 5, 2) & "/" & Mid$(oPayment.DATE_Value, 7, 2) & "/" & Left$(oPayment.DATE_Value, 4) & ";"
                                    sLine = sLine & Mid$(oPayment.DATE_Payment, 5, 2) & "/" & Mid$(oPayment.DATE_Payment, 7, 2) & "/" & Left$(oPayment.DATE_Payment, 4) & ";"
                                    sLine = sLine & oPayment.MON_AccountCurrency & ";"
                                    sLine = sLine & CStr(oPayment.MON_AccountAmount / 100) & ";" 'Belp
                                    ' These four fields are left empty; each still ends with ";",
                                    ' so the later columns keep their positions.
                                    sLine = sLine & ";" 'Reskontrokonto 1500
                                    sLine = sLine & ";"   'Kundenavn
                                    sLine = sLine & ";" 'Evt. ref fra miderel som hadde vært den naturligste referansen å bruke her
                                    sLine = sLine & ";" 'Vårt fakturanummer
                                    'Beskrivelse
                                    sTmp = ""
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreetext In oInvoice.Freetexts
                                            sTmp = sTmp & Trim(oFreetext.Text) & " "
                                        Next
                                    Next
                                    sLine = sLine & Left(sTmp, 255) & ";"
                                    sLine = sLine & ";" 'Metode - blank på BG...
                                    sLine = sLine & ";" 'Valuta: NOK/GBP/EUR (bruk tom for standard valuta.)
                                    sLine = sLine & ";" 'Klientavstemmingsid
                                    sLine = sLine & ";" 'Standardkode for postering

                                    'You never should export more than 16 numbers...
                                    sLine = sLine & Left(oPayment.REF_Bank1, 16) & ";" 'Delrate key 1
                                    ' Six more empty fields close the line, so every line has the
                                    ' same number of fields.
                                    sLine = sLine & ";;;;;;"
                                    oPaymentTS.WriteLine(sLine)
                                    oPayment.Exported = True
                                End If
                            Next        'Payment
                        End If          'Found exportok in batch 2
                    Next       'batch
                End If              'Found exportok in batch 1
            Next oFileItem    'FileItem

            ' Returns True once all files are walked; failures surface as PaymentException rather
            ' than False.
            WriteBellinTreasury = True

        Catch ex As Exception

            Throw New Payment.PaymentException("Function: WriteBellinTreasury" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not (oPaymentTS Is Nothing) Then
                oPaymentTS.Close()
                oPaymentTS = Nothing
            End If
            If Not (oFs Is Nothing) Then
                oFs = Nothing
            End If

        End Try

    End Function
End Module
