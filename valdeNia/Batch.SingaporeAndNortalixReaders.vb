' Batch readers that turn an import source into Payment objects. Each reader sets sFormatType and
' then loops: it adds a Payment to oPayments and gives it the shared file, profile, import format
' and status code. It lets Payment.Import consume from sImportLineBuffer and keeps the returned
' text as the next line to handle. Readers stop on an empty or "ERROR" buffer and then call
' AddInvoiceAmountOnBatch once. Some readers do extra work around Import: reshaping spreadsheet
' rows, setting the account or contract number, or asking the user for a debit account and pay
' date. Option Compare Text makes the "ERROR" and ";" comparisons case-insensitive, so "error"
' also ends a loop.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Batch

#Region " Local variables to hold property value"

    'Local variable(s) to hold property value(s)
#End Region

    ''' <summary>
    ''' Alternates between two states on the shared buffer. A line whose third field is a nonzero
    ''' number goes to Payment.Import. Any other line is replaced by a fresh line, read either from
    ''' a tab-separated file or from oXLWSheet. Non-payment lines such as headers are therefore
    ''' skipped, one read per pass, until a payment line or the end of the data turns up.
    ''' </summary>
    Private Function ReadLansaliaSingapore() As String
        'Read formats ref from Lansalia Singapore
        'Fields are ";" separated.
        Dim oPayment As Payment
        Dim bReturnValue As Boolean = False
        Dim bx As Boolean

        sFormatType = "LansaliaSingapore"

        Do While True

            ' Val gives 0 for text or an empty field. A third field of "Amount" sends the pass to
            ' the reading branch, while "125" makes the line a payment.
            If Val(Trim$(xDelim(sImportLineBuffer, ";", 3, """", "", ""))) <> 0 Then
                ' go to pmt level
                oPayment = oPayments.Add("")
                ' The payment gets the worksheet as well as the file, so Import can go on reading
                ' from whichever source this batch uses.
                oPayment.objXLSheet = oXLWSheet
                oPayment.VB_Profile = oProfile
                oPayment.objFile = oFile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            Else

                If oCargo.Special = "TAB_SEPARATED" Then
                    ' Tabs become ";" so the field-3 test on the next pass works on the same
                    ' separator as the Excel path. This branch does not strip trailing separators
                    ' or cut the line to 14 fields.
                    sImportLineBuffer = ReadGenericRecord(oFile, False)
                    'Replace "TAB" with ";"
                    sImportLineBuffer = Replace(sImportLineBuffer, vbTab, ";")
                Else
                    ' Read from Excel. Lansalia Singapore
                    '26.11 - Changed the call of ReadLineFromExcel to the use oXLWSheet
                    '      instead of activecell etc
                    sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 14, 99999999)
                    ' An empty row ends the loop at once, before the return value is set for this
                    ' pass.
                    bx = EmptyString(sImportLineBuffer)
                    If bx Then
                        Exit Do
                    End If

                    ' strip ";;;" from last columns
                    Dim i As Integer = Len(sImportLineBuffer)
                    ' Walks back from the end and cuts each trailing ";". "a;b;c;;;" becomes
                    ' "a;b;c", and a row of nothing but ";" becomes empty. Without this, empty
                    ' trailing cells would add to the separator count below.
                    For i = i To 1 Step -1
                        If Mid$(sImportLineBuffer, i, 1) = ";" Then
                            sImportLineBuffer = Left$(sImportLineBuffer, i - 1)
                        Else
                            Exit For
                        End If
                    Next i
                    ' Find fieldseparator;
                    ' 02.05.2016 - added new seperator -  vbTab, when checking what is used
                    Dim sDelim As String = ";"
                    ' Another separator is chosen only with more than 10 occurrences; otherwise ";" is kept. ";" is tried
                    ' first, so a line with eleven semicolons and eleven commas counts as
                    ' semicolon-separated.
                    If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) > 10 Then
                        sDelim = ";"
                    ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", "")) > 10 Then
                        sDelim = ","
                    ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, " ", "")) > 10 Then
                        sDelim = " "
                    ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, vbTab, "")) > 10 Then
                        sDelim = vbTab
                    End If
                    ' Rebuilds the row as its first 14 fields joined by ";", whatever separator
                    ' was detected. A comma row "1,2,...,20" becomes "1;2;...;14", giving
                    ' Payment.Import and the field-3 test one fixed layout.
                    sImportLineBuffer = _
                        xDelim(sImportLineBuffer, sDelim, 1, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 2, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 3, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 4, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 5, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 6, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 7, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 8, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 9, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 10, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 11, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 12, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 13, """", "", "") & ";" & _
                        xDelim(sImportLineBuffer, sDelim, 14, """", "", "")
                    End If
            End If
            bReturnValue = True
            ReadLansaliaSingapore = sImportLineBuffer
            ' This test runs after every pass, so an empty or "ERROR" buffer from either branch
            ' stops the reader.
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do

        Loop
        ' NEW 27.06.2016 - Adding amount on InvoiceAmount of Batch object
        bx = AddInvoiceAmountOnBatch()
    End Function

    ''' <summary>
    ''' Every pass adds one Payment and hands it the buffer; unlike the Lansalia reader, no line is
    ''' skipped or reshaped here. An empty or "ERROR" result ends the loop straight away.
    ''' </summary>
    Private Function ReadRECSingapore() As String
        'Read formats ref. from Singapore
        Dim oPayment As Payment
        Dim bReturnValue As Boolean = False
        Dim bx As Boolean

        sFormatType = " RECSingapore"

        Do While True
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            ' Import's return value is the line after the ones it consumed, so the next pass
            ' starts there.
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bReturnValue = True
            ReadRECSingapore = sImportLineBuffer
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do

        Loop
        ' NEW 27.06.2016 - Adding amount on InvoiceAmount of Batch object
        bx = AddInvoiceAmountOnBatch()
    End Function

    ''' <summary>
    ''' Has the same loop and stop test as ReadRECSingapore and differs only in the sFormatType it
    ''' sets.
    ''' </summary>
    Private Function ReadDorrorelSingapore() As String
        'Read formats ref. from Dorrorel Singapore
        Dim oPayment As Payment
        Dim bReturnValue As Boolean = False
        Dim bx As Boolean

        sFormatType = " DorrorelSingapore"

        Do While True
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bReturnValue = True
            ReadDorrorelSingapore = sImportLineBuffer
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do

        Loop
        ' 27.06.2016 - Adding amount on InvoiceAmount on Batch object
        bx = AddInvoiceAmountOnBatch()
    End Function
    ''' <summary>
    ''' An empty or "ERROR" buffer ends this loop only once oFile.AtEndOfStream is true. Before
    ''' that, the loop adds another Payment and calls Import again with the same buffer.
    ''' </summary>
    Private Function ReadQuatetro_Norge() As String
        'Read formats ref. from Quatetro Norge
        Dim oPayment As Payment
        Dim bReturnValue As Boolean = False
        Dim bx As Boolean
        sFormatType = "Quatetro"

        Do While True
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bReturnValue = True
            ReadQuatetro_Norge = sImportLineBuffer
            ' The buffer test is nested under the end-of-stream check, so both must hold to leave
            ' the loop.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do
            End If

        Loop
        ' 27.06.2016 - Adding amount on InvoiceAmount on Batch object
        bx = AddInvoiceAmountOnBatch()
    End Function

    ''' <summary>
    ''' Imports like the other readers, and after each payment it looks up the payment's account in
    ''' the profile to set sREF_Own. sREF_Own is batch-level, so it is overwritten per payment and
    ''' ends up holding the contract number for the last payment whose account was found. When no
    ''' account matches, it keeps its previous value.
    ''' </summary>
    Private Function ReadGarrofenAutogiro() As String
        'Resd formats ref. from Garrofen Autogiro
        Dim oPayment As Payment
        Dim bReturnValue As Boolean = False
        Dim sAccount As String
        Dim oFilesetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bx As Boolean

        sFormatType = "Garrofen Autogiro"

        Do While True
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bReturnValue = True
            ' we have to get ContractNo from Profile
            If bProfileInUse Then
                ' I_Account is read after Import, so it is the account Import filled in from the
                ' file.
                sAccount = oPayment.I_Account
                Dim bFinished As Boolean = False
                For Each oFilesetup In oProfile.FileSetups
                    For Each oClient In oFilesetup.Clients
                        For Each oaccount In oClient.Accounts
                            If sAccount = oaccount.Account Then
                                sREF_Own = oaccount.ContractNo
                                bFinished = True
                                ' This Exit For leaves only the account loop. Later clients in the
                                ' same file setup are still searched and can overwrite sREF_Own,
                                ' and bFinished then stops the search at the end of that file
                                ' setup.
                                Exit For
                            End If
                        Next oaccount
                    Next oClient
                    If bFinished Then Exit For
                Next oFilesetup
            End If
            ReadGarrofenAutogiro = sImportLineBuffer
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do
            End If
        Loop
        ' 27.06.2016 - Adding amount on InvoiceAmount of Batch object
        bx = AddInvoiceAmountOnBatch()
    End Function


    Private Function ReadISS_SDVFile() As String

        'Read formats ref. from SDV file
        Dim oPayment As Payment
        Dim bReturnValue As Boolean = False
        Dim sAccount As String
        Dim bx As Boolean

        sFormatType = "ISS_SDV"

        Do While True
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            ' The account is taken from field 8 of the line before Import runs, so the payment
            ' already has it during import. An "ERROR" buffer is not parsed.
            If sImportLineBuffer <> "ERROR" Then
                sAccount = xDelim(sImportLineBuffer, ";", 8, """", "", "")
                oPayment.I_Account = sAccount
            End If
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bReturnValue = True
            ReadISS_SDVFile = sImportLineBuffer
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do
            End If
        Loop
        ' 27.06.2016 - Adding amount on InvoiceAmount of Batch object
        bx = AddInvoiceAmountOnBatch()
    End Function
    ''' <summary>
    ''' On the first pass only (bReturnValue still False), asks for the debit account and the
    ''' payment date. Every payment after that reuses both. An empty or cancelled answer to either
    ''' prompt means no payment is made and the loop ends.
    ''' </summary>
    Private Function ReadNortalixExcelFile() As String
        'Read formats ref. from Nortalix Excel file
        Dim oPayment As Payment
        Dim bReturnValue As Boolean = False
        Dim bGotPayDate As Boolean = False
        Dim dPAY_Date As Date
        Dim sDay As String, sMonth As String, sYear As String
        Dim sAccount As String
        Dim sTxt As String
        Dim bx As Boolean

        sFormatType = "NortalixExcel"

        Do While True

            If Not bReturnValue Then
                ' 02.06.2016 - Dette vil så være Briraros konto
                Do While True
                    sTxt = "83980512099"
                    ' InputBox returns "" when cancelled. That ends the account prompt and also
                    ' skips the date prompt, because the date loop needs sTxt <> "".
                    sTxt = InputBox("Legg inn konto for belastning", "Belastningskonto", sTxt)
                    If sTxt = "" Then
                        bGotPayDate = False
                        Exit Do
                    End If
                    ' Accept only figures, remove possible points (periods) .
                    sTxt = Replace(sTxt, ".", "")
                    ' Periods are removed first, so "1234.56.78901" becomes "12345678901" and
                    ' passes the 11-digit test. Any other entry shows an error and prompts again.
                    If Len(sTxt) = 11 And IsNumeric(sTxt) Then
                        sAccount = sTxt
                        Exit Do
                    Else
                        MsgBox("Feil belastningskonto oppgitt: " & sTxt & vbCrLf & "Prøv på nytt!", , "Feil kontonummer")
                    End If
                Loop
                ' Then find paydate by asking, and check that it is a valid date.
                Do While Not bGotPayDate And sTxt <> ""
                    bGotPayDate = True
                    ' The default is today's date without zero padding, for example "9.4.2050".
                    ' The parsing below accepts one- and two-digit day and month.
                    sTxt = InputBox("Legg inn betalingsdato (dd.mm.yyyy)", "Utbetalingsdato", Trim$(Str$(DateAndTime.Day(Now))) & "." & Trim$(Str$(DateAndTime.Month(Now))) & "." & Trim$(Str$(DateAndTime.Year(Now))))
                    If sTxt = "" Then
                        bGotPayDate = False
                        Exit Do
                    End If
                    ' make it YYYYMMDD
                    ' First check for right format: dd.mm.yyyy
                    If Len(sTxt) - Len(Replace(sTxt, ".", "")) = 2 Then
                        sDay = Left$(sTxt, InStr(sTxt, ".") - 1)
                        sMonth = Mid$(sTxt, InStr(sTxt, ".") + 1, 2)
                        If Right$(sMonth, 1) = "." Then sMonth = Left$(sMonth, 1)
                        sYear = Right$(sTxt, 4)
                        ' Each check below can clear bGotPayDate on its own, so one bad entry may
                        ' show several messages before the prompt repeats.
                        If Val(sYear) < 2001 Or Val(sYear) > 2099 Then
                            MsgBox("Feil i årstall - Prøv igjen!")
                            bGotPayDate = False
                        End If
                        If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
                            MsgBox("Feil i måned - Prøv igjen!")
                            bGotPayDate = False
                        End If
                        If Val(sDay) < 1 Or Val(sDay) > 31 Then
                            MsgBox("Feil i dag - Prøv igjen!")
                            bGotPayDate = False
                        End If
                        If Val(sMonth) = 4 Or Val(sMonth) = 6 Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
                            If Val(sDay) > 30 Then
                                MsgBox("Feil i dag - Prøv igjen!")
                                bGotPayDate = False
                            End If
                        End If
                        ' February accepts 29 only in leap years.
                        If Val(sMonth) = 2 Then
                            ' Mod 4 is an exact leap-year test here, because the year check above
                            ' allows only 2001 to 2099.
                            If Val(sDay) > 29 Or (Val(sDay) = 29 And Val(sYear) Mod 4 <> 0) Then
                                MsgBox("Feil i dag - Prøv igjen!")
                                bGotPayDate = False
                            End If
                        End If
                    Else
                        MsgBox("Feil i dato!" & vbCrLf & "Skal ha formen dd.mm.yyyy" & vbCrLf & "Husk punktum som skilletegn!")
                        bGotPayDate = False
                    End If
                Loop

                If sTxt = "" Then
                    bGotPayDate = False
                Else
                    ' Runs only after the date loop has accepted all three parts, so DateSerial
                    ' gets a valid day, month and year.
                    dPAY_Date = DateSerial(CInt(Int(Val(sYear))), CInt(Int(Val(sMonth))), CInt(Int(Val(sDay))))
                End If
            End If
            ' bGotPayDate is never reset after the first pass, so later passes go straight to
            ' import.
            If bGotPayDate Then
                ' If we have both, proceed, make and store payment object
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.I_Account = sAccount
                ' The date is stored as YYYYMMDD text, for example 20500409.
                oPayment.DATE_Payment = VB6.Format(dPAY_Date, "YYYYMMDD")
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)

                bReturnValue = True
                ReadNortalixExcelFile = sImportLineBuffer
                If oFile.AtEndOfStream Then
                    If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then Exit Do
                End If
            Else
                ' Reached only when a prompt was cancelled on the first pass. No payment is
                ' created, and the function's String result stays Nothing.
                Exit Do
            End If
        Loop
        ' 27.06.2016 - Adding amount on InvoiceAmount of Batch object
        bx = AddInvoiceAmountOnBatch()
    End Function

End Class
