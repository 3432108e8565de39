' Appends semicolon-separated lines to a text file for the payments in a BabelFiles collection.
' Each function selects payments by iFormat_ID and writes them in its own column layout. It works
' in three passes over each BabelFile: first it checks whether the file holds any matching
' payment, then whether each batch does, and only then does it write lines for each matching
' payment and set its Exported flag. The output stream is opened in append mode and closed in
' Finally, and any error is rethrown as a PaymentException that carries the current payment and
' file name. Option Compare Text makes every string equality test here case-insensitive, including
' the account, reference, PayType and character tests.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Scripting

Partial Module WriteSpecial

    ''' <summary>
    ''' Writes 14 semicolon-separated columns: an O/I marker, own account, value date, payment date,
    ''' counterpart account, name, two address lines, zip, city, unique ID, whole-number amount,
    ''' currency and up to 100 characters of free text. It writes one line per invoice, or one line
    ''' for a payment with no invoices. A payment is included when its VB_FilenameOut_ID equals
    ''' iFormat_ID. When bMultiFiles is True, its I_Account and REF_Own must also equal sI_Account
    ''' and sOwnRef.
    ''' </summary>
    Public Function WritePolitiets_CSV(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        Dim fs As Scripting.FileSystemObject
        Dim a As Scripting.TextStream
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sLine As String
        Dim sText As String
        Dim bxExportFile As Boolean
        Dim bBatchExported As Boolean
        Dim bPaymentExported As Boolean


        Try


            fs = New Scripting.FileSystemObject
            ' ForAppending with create set to True adds to an existing file or creates a new one.
            ' Lines from several calls against the same sFilenameOut therefore build up in one
            ' file.
            a = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oFile In oBabelFiles

                ' Reset for each BabelFile, so a file with no matching payment anywhere in its
                ' batches is skipped without touching any payment's Exported flag.
                bxExportFile = False

                'We have to loop through all Payments to decide if we shall export the
                ' batch
                For Each oBatch In oFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' This is the selection test, repeated unchanged at file, batch and
                        ' payment level. If one copy is changed, the other two must change with
                        ' it, or a batch could be entered that writes nothing, or skipped while it
                        ' holds matching payments.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bxExportFile = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bxExportFile = True
                                    End If
                                End If
                            End If
                        End If
                        ' Stops at the first match, because one matching payment is enough to
                        ' decide that the file is exported.
                        If bxExportFile Then Exit For
                    Next
                    If bxExportFile Then Exit For
                Next

                If bxExportFile Then

                    For Each oBatch In oFile.Batches

                        'Check if we are going to export any payment within the batch
                        '(this has to be done prior to the payment loop because the export might already
                        ' be done by a previous grouped payment
                        bBatchExported = False
                        ' Batch-level pre-scan. Batches with no matching payment are skipped
                        ' whole, so the Exported flags of their payments stay as they were.
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bBatchExported = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bBatchExported = True
                                        End If
                                    End If
                                End If
                            End If
                            If bBatchExported Then Exit For
                        Next oPayment

                        If bBatchExported Then

                            For Each oPayment In oBatch.Payments

                                'Reset grouped payments
                                bPaymentExported = False

                                'Find out if payment is within this set/clients
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bPaymentExported = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bPaymentExported = True
                                            End If
                                        End If
                                    End If
                                End If

                                ' Inside an exported batch, a payment that fails the test is set
                                ' to Exported = False in the Else branch below, rather than left
                                ' at its previous value.
                                If bPaymentExported Then

                                    ' A payment whose DATE_Payment equals "19900101" writes no
                                    ' line, yet the Else branch still marks it Exported = True.
                                    If oPayment.DATE_Payment <> "19900101" Then

                                        ' With invoices, each invoice gets its own line that
                                        ' carries that invoice's Unique_Id and amount. Without
                                        ' invoices, one line is built from payment-level values
                                        ' only.
                                        If oPayment.Invoices.Count > 0 Then
                                            For Each oInvoice In oPayment.Invoices

                                                ' The amount column is Trim(Str(Int(amount))). Int
                                                ' rounds down to a whole number, and Str puts a
                                                ' leading space before non-negative values, which
                                                ' Trim removes. For example, 12345.6 becomes
                                                ' "12345", and -2.5 becomes "-3".
                                                sLine = ""
                                                ' The extra parentheses make PayCode an expression,
                                                ' so even a ByRef parameter of IsOCR receives a copy
                                                ' and cannot write back to the payment. True gives
                                                ' the marker "O" and False gives "I".
                                                If vb_Utils.IsOCR((oPayment.PayCode)) Then
                                                    'OCR
                                                    sLine = sLine & "O" & ";"
                                                Else
                                                    'Not OCR
                                                    sLine = sLine & "I" & ";"
                                                End If

                                                'I_Account
                                                sLine = sLine & oPayment.I_Account & ";"

                                                'DATE_Value
                                                sLine = sLine & oPayment.DATE_Value & ";"

                                                'DATE_Payment
                                                sLine = sLine & oPayment.DATE_Payment & ";"

                                                ' When the fifth character of E_Account is "9", for
                                                ' example "12349012345", the literal "Hjelpekonto"
                                                ' goes in the account column instead of the account.
                                                ' An account shorter than five characters makes Mid
                                                ' return "", so the account itself is written.
                                                If Mid(oPayment.E_Account, 5, 1) = "9" Then
                                                    sLine = sLine & "Hjelpekonto" & ";"
                                                Else
                                                    sLine = sLine & oPayment.E_Account & ";"
                                                End If

                                                'E_Name
                                                sLine = sLine & oPayment.E_Name & ";"

                                                'E_Adr1
                                                sLine = sLine & oPayment.E_Adr1 & ";"

                                                'E_Adr2
                                                sLine = sLine & oPayment.E_Adr2 & ";"

                                                'E_Zip
                                                sLine = sLine & oPayment.E_Zip & ";"

                                                'E_City
                                                sLine = sLine & oPayment.E_City & ";"

                                                'Unique ID
                                                sLine = sLine & Trim(oInvoice.Unique_Id) & ";"
                                                'Amount
                                                sLine = sLine & Trim(Str(Int(oInvoice.MON_TransferredAmount))) & ";"

                                                'ValCurrency_Trans
                                                sLine = sLine & oPayment.MON_TransferCurrency & ";"

                                                'sText (collect all freetext strings, we can only put 70-100 chrs
                                                sText = ""
                                                ' Each freetext is trimmed and followed by one space
                                                ' before the join is cut to 100 characters. Three
                                                ' 40-character texts give 123 characters, and only
                                                ' the first 100 are kept. This is the last column,
                                                ' so no semicolon follows it.
                                                For Each oFreetext In oInvoice.Freetexts
                                                    sText = sText & Trim(oFreetext.Text) & " "
                                                Next oFreetext
                                                sLine = sLine & Left(sText, 100)

                                                'Write the line
                                                If Len(sLine) > 0 Then
                                                    a.WriteLine(sLine)
                                                End If

                                            Next oInvoice
                                        Else
                                            ' This line has the same 14 columns as the per-invoice
                                            ' line. The unique-ID column is left empty, the amount
                                            ' comes from the payment's MON_TransferredAmount
                                            ' through the same Int/Str/Trim rounding, and the text
                                            ' column is empty.
                                            sLine = ""

                                            If vb_Utils.IsOCR((oPayment.PayCode)) Then
                                                'OCR
                                                sLine = sLine & "O" & ";"
                                            Else
                                                'Not OCR
                                                sLine = sLine & "I" & ";"
                                            End If
                                            'I_Account
                                            sLine = sLine & oPayment.I_Account & ";"


                                            'DATE_Value
                                            sLine = sLine & oPayment.DATE_Value & ";"

                                            'DATE_Payment
                                            sLine = sLine & oPayment.DATE_Payment & ";"

                                            If Mid(oPayment.E_Account, 5, 1) = "9" Then
                                                sLine = sLine & "Hjelpekonto" & ";"
                                            Else
                                                sLine = sLine & oPayment.E_Account & ";"
                                            End If

                                            'E_Name
                                            sLine = sLine & oPayment.E_Name & ";"

                                            'E_Adr1
                                            sLine = sLine & oPayment.E_Adr1 & ";"

                                            'E_Adr2
                                            sLine = sLine & oPayment.E_Adr2 & ";"

                                            'E_Zip
                                            sLine = sLine & oPayment.E_Zip & ";"

                                            'E_City
                                            sLine = sLine & oPayment.E_City & ";"

                                            'EndToEndRef
                                            sLine = sLine & ";"

                                            'Amount (Must be in whole krones...
                                            sLine = sLine & Trim(Str(Int(oPayment.MON_TransferredAmount))) & ";"

                                            'ValCurrency_Trans
                                            sLine = sLine & oPayment.MON_TransferCurrency & ";"

                                            'sText
                                            sText = ""
                                            ' Nothing is appended, so the line ends with the
                                            ' currency followed by ";", which leaves the final
                                            ' text column empty and keeps the column count equal
                                            ' to the invoice lines.
                                            sLine = sLine & ""

                                            'Write the line
                                            If Len(sLine) > 0 Then
                                                a.WriteLine(sLine)
                                            End If
                                        End If
                                        'Payment exported
                                        oPayment.Exported = True
                                    Else
                                        ' This marks the payment as exported when its date is
                                        ' "19900101", even though no line was written for it.
                                        oPayment.Exported = True
                                    End If

                                Else
                                    'Payment to be exported later on...
                                    oPayment.Exported = False
                                End If

                            Next oPayment 'payment

                        End If

                    Next oBatch ' batch
                End If
            Next oFile 'bbfile



        Catch oException As System.Exception

            ' oPayment holds whichever payment the loops had reached when the error was raised,
            ' and it is Nothing if the failure came before the first loop, for example when the
            ' file could not be opened.
            Throw New Payment.PaymentException("Function: WritePolitiets_CSV" & vbCrLf & oException.Message, oException, oPayment, "", sFilenameOut)

        Finally
            ' The stream is closed whether the loops finished or threw. It is Nothing when
            ' OpenTextFile itself failed, hence the check.
            If Not a Is Nothing Then
                a.Close()
                a = Nothing
            End If
            If Not fs Is Nothing Then
                fs = Nothing
            End If
        End Try

        ' This line is reached only when no exception was raised, because the Catch block always
        ' rethrows. A successful call therefore always returns True.
        Return True

    End Function

    ''' <summary>
    ''' Has two layouts chosen by vb_Utils.RunTime(). One builds a wide line with names split into
    ''' last name and first names, amount, voucher parts and status text. The other builds a short
    ''' line with a reformatted date, accounts, amount divided by 100, voucher, a T flag and free
    ''' text. Selection tests only VB_FilenameOut_ID, and only when bMultiFiles is False. Every
    ''' selected payment is marked Exported.
    ''' </summary>
    Public Function WriteLANVORA_Kontoinfo(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short) As Boolean
        Dim fs As Scripting.FileSystemObject
        Dim a As Scripting.TextStream
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim lCounter As Integer
        Dim bFoundClient As Boolean
        Dim bExportedFile As Boolean
        Dim bExportBatch As Boolean
        Dim bExportPayment As Boolean
        Dim sArray() As String
        Dim bEmptyFreeText As Boolean

        Dim sLine As String
        Dim sDate As String
        Dim sText As String
        Dim iLoop As Integer
        Dim sName As String

        Try

            lCounter = 0
            fs = New Scripting.FileSystemObject
            ' The file is opened for appending and created if it is missing, as in
            ' WritePolitiets_CSV, so output from several calls accumulates in one file.
            a = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)


            For Each oFile In oBabelFiles
                bFoundClient = False

                For Each oBatch In oFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' No I_Account or REF_Own comparison is made here. When bMultiFiles is
                        ' True none of the three levels ever sets its flag, and the call writes
                        ' nothing.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bFoundClient = True
                            End If
                        End If
                        If bFoundClient Then Exit For
                    Next oPayment
                    If bFoundClient Then Exit For
                Next oBatch

                If bFoundClient Then

                    ' Loop all batches
                    For Each oBatch In oFile.Batches
                        bExportedFile = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportedFile = True
                                End If
                            End If
                            If bExportedFile Then Exit For
                        Next
                        If bExportedFile Then

                            For Each oPayment In oBatch.Payments
                                bExportPayment = False

                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportPayment = True
                                    End If
                                End If

                                'If exporting this bach, run through all payments 
                                If bExportPayment Then
                                    ' The branch is picked per payment by vb_Utils.RunTime(). The
                                    ' two branches produce different column counts, so one output
                                    ' file holds a single layout only if RunTime() gives the same
                                    ' answer throughout the call.
                                    If Not vb_Utils.RunTime() Then
                                        ' bEmptyFreeText is True when the counterpart account is
                                        ' empty. It then switches the fourth column to the payment
                                        ' date, fills the REF_Bank2 column, removes the status
                                        ' prefix and sets the last column to "Kontoinformasjon".
                                        If vb_Utils.EmptyString((oPayment.E_Account)) Then
                                            bEmptyFreeText = True
                                        Else
                                            bEmptyFreeText = False
                                        End If
                                        ' Fetch PaymentDate for Empy free text;
                                        sDate = oPayment.DATE_Payment
                                        For Each oInvoice In oPayment.Invoices


                                            ' The first three columns are always written empty, as
                                            ' the trailing notes on these lines mark.
                                            sLine = ";" ' Ingen Termin
                                            sLine = sLine & ";" ' Intet Refnr
                                            sLine = sLine & ";" ' Intet Terminbel∂p

                                            If bEmptyFreeText Then
                                                sLine = sLine & sDate & ";"
                                            Else
                                                ' Characters 4 to 9 of the trimmed REF_Own are used.
                                                ' For "ABC123456XYZ" the column gets "123456", and a
                                                ' reference shorter than four characters gives an
                                                ' empty column.
                                                sLine = sLine & Mid(Trim(oInvoice.REF_Own), 4, 6) & ";"
                                            End If
                                            ' bExportBatch is reused here as a flag that records
                                            ' whether a last name was written from E_Name. It has
                                            ' nothing to do with batch selection.
                                            bExportBatch = False
                                            ' Etternavn
                                            sArray = Split(Trim(oPayment.E_Name), " ")
                                            If Not vb_Utils.Array_IsEmpty(sArray) Then
                                                If UBound(sArray) > -1 Then
                                                    sLine = sLine & UCase(sArray(UBound(sArray))) & ";"
                                                    bExportBatch = True
                                                End If
                                            End If


                                            If Not bExportBatch Then
                                                ' No name!!
                                                sText = ""
                                                ' Used when no last name was written. The first
                                                ' freetext that is non-empty after trimming fills
                                                ' the column, with any ";" removed so the column
                                                ' count is kept.
                                                For Each oFreetext In oInvoice.Freetexts
                                                    sText = Trim(oFreetext.Text)
                                                    If Not vb_Utils.EmptyString(sText) Then
                                                        Exit For
                                                    End If
                                                Next oFreetext
                                                sLine = sLine & Replace(sText, ";", "") & ";"
                                            End If

                                            ' F°rnavn
                                            sName = ""
                                            ' All words except the last become the upper-cased
                                            ' first names, joined by one space. For {"x","y","z"}
                                            ' this gives "X Y". A one-word name leaves the column
                                            ' empty, because the loop runs from 0 to -1.
                                            For iLoop = 0 To UBound(sArray) - 1
                                                If iLoop = 0 Then
                                                    sName = sName & UCase(sArray(iLoop))
                                                Else
                                                    sName = sName & " " & UCase(sArray(iLoop))
                                                End If
                                            Next
                                            sLine = sLine & sName & ";"

                                            sLine = sLine & ";" ' Konto 3800
                                            sLine = sLine & ";" ' Bel°p 3800
                                            sLine = sLine & ";" ' Bel°p 30-3194
                                            'Linje 1 Avregning
                                            If oPayment.Invoices.Count = 1 Then
                                                ' IF 1 line only for invoice. find total amount
                                                sName = vb_Utils.ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",")
                                                ' With exactly one invoice, the payment's total
                                                ' MON_InvoiceAmount is written. With several
                                                ' invoices, the current invoice's MON_InvoiceAmount
                                                ' is written with a "-" prefix. Both are formatted
                                                ' by ConvertFromAmountToString with "" and "," as
                                                ' the extra arguments.
                                                sLine = sLine & sName & ";"
                                            Else
                                                sLine = sLine & "-" & vb_Utils.ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ",") & ";"
                                            End If
                                            If bEmptyFreeText Then
                                                ' REF_Bank2 fills this column only for payments with
                                                ' an empty counterpart account. Otherwise the column
                                                ' is empty.
                                                sLine = sLine & oPayment.REF_Bank2 & ";" ' BBS Melding???? 621
                                            Else
                                                sLine = sLine & ";" ' BBS Melding???? 621
                                            End If
                                            ' xDelim is asked for items 1 and 2 of VoucherNo split
                                            ' on "-", and these fill two consecutive columns.
                                            sLine = sLine & vb_Utils.xDelim((oPayment.VoucherNo), "-", 1, "", "", "") & ";"
                                            sLine = sLine & vb_Utils.xDelim((oPayment.VoucherNo), "-", 2, "", "", "") & ";"
                                            sLine = sLine & ";" ' Intet Netto
                                            sLine = sLine & ";" ' Intet Datokontert

                                            ' sDate is the payment's DATE_Payment, captured before
                                            ' the invoice loop and used unchanged here.
                                            sLine = sLine & sDate & ";" ' P≥fyttet dato

                                            If bEmptyFreeText Then
                                                ' Uses the last five characters of the own account.
                                                ' The trimmed account is used when the counterpart
                                                ' account is empty; otherwise the untrimmed account
                                                ' gets a "Kansellert" or "Utbetalt" prefix, chosen
                                                ' by oPayment.Cancel.
                                                sLine = sLine & Right(Trim(oPayment.I_Account), 5) & ";"
                                            Else
                                                If oPayment.Cancel Then
                                                    sLine = sLine & "Kansellert" & Right(oPayment.I_Account, 5) & ";" ' Gjelder inntil videre :-)...
                                                Else
                                                    sLine = sLine & "Utbetalt" & Right(oPayment.I_Account, 5) & ";" ' Gjelder inntil videre :-)...
                                                End If
                                            End If


                                            sLine = sLine & ";" 'Besranstaltning Mottatt
                                            sLine = sLine & ";" 'Besranstaltning
                                            ' This is the final column and has no trailing ";".
                                            ' The text is "Kontoinformasjon" for an empty
                                            ' counterpart account, "Utbetalingsanvisning" when
                                            ' E_Account is exactly "00000000019", and "Til konto"
                                            ' otherwise.
                                            If bEmptyFreeText Then
                                                sLine = sLine & "Kontoinformasjon"
                                            Else
                                                If oPayment.E_Account = "00000000019" Then
                                                    sLine = sLine & "Utbetalingsanvisning"
                                                Else
                                                    sLine = sLine & "Til konto"
                                                End If
                                            End If
                                        Next oInvoice
                                        a.WriteLine(sLine)

                                    Else
                                        ' Totally different!!!!!!!!
                                        lCounter = lCounter + 1
                                        ' In this layout each selected payment gives one line,
                                        ' whatever the number of invoices.
                                        sLine = ""

                                        sDate = oPayment.DATE_Payment
                                        ' The date is reordered by position. An input shaped
                                        ' YYYYMMDD comes out as MM/DD/YYYY, taking characters 5–6,
                                        ' then 7–8, then the first four.
                                        sLine = sLine & Mid(sDate, 5, 2) & "/" & Mid(sDate, 7, 2) & "/" & Left(sDate, 4) & ";"
                                        sLine = sLine & oPayment.I_Account & ";"
                                        sLine = sLine & oPayment.E_Name & ";"
                                        sLine = sLine & oPayment.E_Account & ";"
                                        ' The amount is divided by 100 and turned to text by CStr,
                                        ' which uses the current culture's decimal separator. So
                                        ' 12345 is written as "123.45" or "123,45".
                                        sLine = sLine & CStr(oPayment.MON_InvoiceAmount / 100) & ";"
                                        sLine = sLine & oPayment.VoucherNo & ";"

                                        ' PayCode values from 150 through 199 give "T". Any other
                                        ' code leaves the column empty.
                                        If oPayment.PayCode > 149 And oPayment.PayCode < 200 Then
                                            sLine = sLine & "T;"
                                        Else
                                            sLine = sLine & ";"
                                        End If
                                        ' At most the first 16 characters of REF_Bank1 are
                                        ' written.
                                        sLine = sLine & Left(oPayment.REF_Bank1, 16) & ";"

                                        sText = ""
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreetext In oInvoice.Freetexts
                                                sText = sText & Trim(oFreetext.Text) & " " 'Freetext.Text might be > 70 => trim to sText
                                            Next oFreetext
                                        Next oInvoice

                                        ' Freetexts from all invoices are joined, each trimmed and
                                        ' followed by a space, then cut to 255 characters with
                                        ' every ";" removed so the text cannot add columns.
                                        sLine = sLine & Replace(Left(sText, 255), ";", "") & ";"

                                        a.WriteLine(sLine)
                                    End If
                                    ' The payment is marked exported after either layout has been
                                    ' handled, so every selected payment ends with Exported =
                                    ' True.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If
                    Next 'oBatch
                End If
            Next 'oFile

        Catch oException As System.Exception

            ' This wraps the error as in WritePolitiets_CSV, naming this function and passing the
            ' payment reached when it failed.
            Throw New Payment.PaymentException("Function: WriteLANVORA_Kontoinfo" & vbCrLf & oException.Message, oException, oPayment, "", sFilenameOut)

        Finally
            If Not a Is Nothing Then
                a.Close()
                a = Nothing
            End If
            If Not fs Is Nothing Then
                fs = Nothing
            End If
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Writes one line per payment of the set through WriteProfundoTransaction, selected by the
    ''' same test as WritePolitiets_CSV, and marks each payment exported.
    ''' </summary>
    Public Function WriteCyroro(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        Dim fs As Scripting.FileSystemObject
        Dim a As Scripting.TextStream
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bFoundClient As Boolean
        Dim bExportedFile As Boolean
        Dim bExportPayment As Boolean
        Dim sName As String
        Dim sAdr1 As String
        Dim sAdr2 As String
        Dim sAdr3 As String
        Dim sZip As String
        Dim sCity As String
        Dim sBankAccount As String
        Dim nAmountNOK As Double
        Dim nAmountEUR As Double
        Dim dateValue As String
        Dim sText As String
        Dim sLine As String
        Dim bExportSE As Boolean
        Dim lCounter As Integer
        Dim bFirstBatch As Boolean
        Dim bAlfaRef As Boolean
        Dim sOwnBIC As String
        Dim sOwnIBAN As String
        Dim sBIC As String
        Dim sIBAN As String
        Dim sSendToIBAN As String

        Try

            bExportSE = False
            sOwnIBAN = ""
            sIBAN = ""
            bAlfaRef = False
            lCounter = 0
            bFirstBatch = False

            fs = New Scripting.FileSystemObject
            ' The file is opened for appending and created if it is missing, so lines written by
            ' WriteProfundoTransaction add to any existing content.
            a = fs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oFile In oBabelFiles
                bFoundClient = False

                For Each oBatch In oFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Uses the same three-part selection test as WritePolitiets_CSV. With
                        ' bMultiFiles True, both I_Account and REF_Own must equal the given
                        ' values, compared case-insensitively.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bFoundClient = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bFoundClient = True
                                    End If
                                End If
                            End If
                        End If
                        If bFoundClient Then Exit For
                    Next oPayment
                    If bFoundClient Then Exit For
                Next oBatch

                If bFoundClient Then

                    ' Loop all batches
                    For Each oBatch In oFile.Batches
                        bExportedFile = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportedFile = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportedFile = True
                                        End If
                                    End If
                                End If
                            End If
                            If bExportedFile Then Exit For
                        Next
                        If bExportedFile Then
                            lCounter = lCounter + 1 'new count for each batch
                            For Each oPayment In oBatch.Payments
                                bExportPayment = False

                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportPayment = True
                                            End If
                                        End If
                                    End If
                                End If


                                If bExportPayment Then

                                    sName = oPayment.E_Name
                                    sAdr1 = ""
                                    sAdr2 = ""
                                    sZip = ""
                                    ' A lone "-" as the second address line, even with surrounding
                                    ' spaces, is blanked on the payment object itself. The change
                                    ' stays on the payment after this call.
                                    If Trim(oPayment.E_Adr2) = "-" Then
                                        oPayment.E_Adr2 = ""
                                    End If
                                    sAdr1 = oPayment.E_Adr1
                                    sAdr2 = oPayment.E_Adr2

                                    nAmountNOK = oPayment.MON_TransferredAmount
                                    dateValue = oPayment.DATE_Payment


                                    ' Each trimmed freetext from every invoice is preceded by a
                                    ' space, and Mid(sText, 2) then drops the first space. Texts
                                    ' "a" and "b" give " a b", which becomes "a b". With no
                                    ' freetexts, Mid returns "".
                                    sText = ""
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreetext In oInvoice.Freetexts
                                            sText = sText & " " & Trim(oFreetext.Text)
                                        Next oFreetext
                                    Next oInvoice
                                    sText = Mid(sText, 2) 'Nulle ut blank fremst

                                    ' A PayType of "I" (or "i", because of Option Compare Text)
                                    ' passes E_Adr3 in the fourth address slot with an empty zip.
                                    ' Any other type passes city and zip there instead.
                                    If oPayment.PayType = "I" Then
                                        sAdr3 = oPayment.E_Adr3
                                        ' The Unique_Id passed is taken from Invoices.Item(1) of
                                        ' the payment. The parenthesised payment properties are
                                        ' passed as expressions, so WriteProfundoTransaction
                                        ' cannot write back to them.
                                        sLine = WriteProfundoTransaction(sName, sAdr1, sAdr2, sAdr3, sZip, (oPayment.E_CountryCode), nAmountNOK, dateValue, (oPayment.E_Account), (oPayment.I_Account), (oPayment.PayCode), sText, oPayment.Invoices.Item(1).Unique_Id)
                                    Else
                                        sZip = oPayment.E_Zip
                                        sCity = oPayment.E_City
                                        sLine = WriteProfundoTransaction(sName, sAdr1, sAdr2, sCity, sZip, (oPayment.E_CountryCode), nAmountNOK, dateValue, (oPayment.E_Account), (oPayment.I_Account), (oPayment.PayCode), sText, oPayment.Invoices.Item(1).Unique_Id)
                                    End If

                                    'Write the line
                                    If Len(sLine) > 0 Then
                                        ' A line is written only when WriteProfundoTransaction
                                        ' returns non-empty text.
                                        a.WriteLine(sLine)
                                    End If

                                    ' The payment is marked exported whether or not a line was
                                    ' written for it.
                                    oPayment.Exported = True


                                End If

                            Next oPayment
                        End If

                    Next 'oBatch

                End If 'If bFoundClient Then
            Next 'File under one client


        Catch oException As System.Exception

            ' Rethrows as a PaymentException that names WriteCyroro and carries the payment
            ' reached and the output file name.
            Throw New Payment.PaymentException("Function: WriteCyroro" & vbCrLf & oException.Message, oException, oPayment, "", sFilenameOut)

        Finally
            If Not a Is Nothing Then
                a.Close()
                a = Nothing
            End If
            If Not fs Is Nothing Then
                fs = Nothing
            End If
        End Try

        Return True

    End Function

End Module
