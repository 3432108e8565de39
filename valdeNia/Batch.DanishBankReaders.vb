' Reads payment files in several bank formats into the current batch. Each reader sets sFormatType
' and then loops: it adds a Payment to oPayments, gives it the shared oFile, oProfile and
' iImportFormat, and lets Payment.Import replace sImportLineBuffer. The loop ends when Import
' returns ERROR, or when the file is at its end and the buffer is empty, and
' AddInvoiceAmountOnBatch then runs once. The eCommerce reader first asks the user for a debit
' account and a payment date, which it stamps on every payment. The ErhvervsGiro reader stops at a
' trailer record and does not import it.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Batch
	
	'Member variables to hold values from file
	
    Private Function ReadeCommerce_Logistics() As String
        Dim sTMP As String = ""
        Dim sDay As String
        Dim sMonth As String
        Dim sYear As String
        Dim dPayDate As Date
        Dim sAccount As String
        Dim oPayment As Payment

        Dim bInitiatingPayments As Boolean
        ' Stays False until the first payment is imported. It gates the dialogs, so the account
        ' and date are asked for once per call and then reused for all later payments.
        Dim bOKExit As Boolean = False

        sFormatType = "eCommerce_Logistics"

        Do While True

            'Initiating payments
            If bOKExit = False Then
                Do While True
                    ' Repeats until the entry is numeric once its dots are removed, so
                    ' 1234.56.78901 becomes 12345678901. An empty or cancelled entry sets
                    ' bInitiatingPayments to True only so that the date loop is skipped. Because
                    ' sTMP is still empty, the check below turns the flag back to False and the
                    ' function returns ERROR.
                    sAccount = InputBox("Legg inn konto for belastning", "Belastningskonto", sAccount)
                    If sAccount = "" Then
                        bInitiatingPayments = True
                        Exit Do
                    Else
                        sAccount = Replace(sAccount, ".", "")
                        If IsNumeric(sAccount) Then
                            Exit Do
                        End If
                        MsgBox("Feil belastningskonto oppgitt: " & sAccount & vbCrLf & "Prøv på nytt!", MsgBoxStyle.OkOnly, "Feil kontonummer")
                    End If
                Loop

                ' Each pass assumes the date is good and lets any failed check reset the flag,
                ' which brings the prompt back. Several checks can fail on one entry, and each
                ' shows its own message.
                Do While bInitiatingPayments = False
                    bInitiatingPayments = True
                    ' Offers today's date as the default. An empty answer, which is what Cancel
                    ' gives, leaves the loop with the flag False.
                    sTMP = InputBox("Legg inn betalingsdato (DD.MM.YYYY)", "Utbetalingsdato", VB6.Format(Now, "DD.MM.YYYY"))
                    If sTMP = "" Then
                        bInitiatingPayments = False
                        Exit Do
                    End If
                    ' Counts the dots by comparing the two lengths and requires exactly two. For
                    ' 5.3.2024 the first dot is at position 2, so sDay is 5. Mid returns "3.", and
                    ' the trailing dot is cut, leaving month 3. The year is the last four
                    ' characters, 2024.
                    If Len(sTMP) - Len(Replace(sTMP, ".", "")) = 2 Then
                        sDay = Left(sTMP, InStr(sTMP, ".") - 1)
                        sMonth = Mid(sTMP, InStr(sTMP, ".") + 1, 2)
                        If Right(sMonth, 1) = "." Then
                            sMonth = Left(sMonth, 1)
                        End If
                        sYear = Right(sTMP, 4)
                        'Control Year (2001 - 2099)
                        If Val(sYear) < 2001 Or Val(sYear) > 2099 Then
                            MsgBox("Feil i årstall - Prøv igjen!")
                            bInitiatingPayments = False
                        End If
                        'Control Month (1 - 12)
                        If Val(sMonth) < 1 Or Val(sMonth) > 12 Then
                            MsgBox("Feil i måned - Prøv igjen!")
                            bInitiatingPayments = False
                        End If
                        'Control day
                        If Val(sDay) < 1 Or Val(sDay) > 31 Then
                            MsgBox("Feil i dag - Prøv igjen!")
                            bInitiatingPayments = False
                        End If
                        'Control day in months with 30 days
                        If Val(sMonth) = 4 Or Val(sMonth) = 6 Or Val(sMonth) = 9 Or Val(sMonth) = 11 Then
                            ' April, June, September and November allow at most 30 days, so
                            ' 31.04.2024 brings the prompt back.
                            If Val(sDay) > 30 Then
                                MsgBox("Feil i dag - Prøv igjen!")
                                bInitiatingPayments = False
                            End If
                        End If
                        'Control day in february
                        If Val(sMonth) = 2 Then
                            ' Rejects February 30 and 31, and rejects February 29 in any year not
                            ' divisible by 4. For example, 29.02.2023 brings the prompt back while
                            ' 29.02.2024 passes.
                            If Val(sDay) > 29 Or (Val(sDay) = 29 And Val(sYear) Mod 4 <> 0) Then
                                MsgBox("Feil i dag - Prøv igjen!")
                                bInitiatingPayments = False
                            End If
                        End If
                    Else
                        MsgBox("Feil i dato!" & vbCrLf & "Skal ha formen dd.mm.yyyy" & vbCrLf & "Husk punktum som skilletegn!")
                        bInitiatingPayments = False
                    End If
                Loop

                ' sTMP is empty either when the date dialog was cancelled or when it was never
                ' shown because the account dialog was cancelled. Either way the run ends with
                ' ERROR.
                If sTMP = "" Then
                    bInitiatingPayments = False
                Else
                    ' Int drops any fractional part of the parsed text before DateSerial builds
                    ' the date.
                    dPayDate = DateSerial(Int(CDbl(sYear)), Int(CDbl(sMonth)), Int(CDbl(sDay)))
                End If
            End If

            If bInitiatingPayments = True Then

                ' The file, profile, format and status code are set before Import is called, so
                ' the payment has them while it parses.
                oPayment = oPayments.Add()
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.I_Account = sAccount
                ' Stored as text in YYYYMMDD form, so 5.3.2024 gives 20240305.
                oPayment.DATE_Payment = VB6.Format(dPayDate, "YYYYMMDD")
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode

                sImportLineBuffer = oPayment.Import(sImportLineBuffer)

                ' Marks the dialogs as done, so later passes keep the same sAccount and dPayDate.
                bOKExit = True
                ReadeCommerce_Logistics = sImportLineBuffer

                'Exit if Errors or if end of file
                '2006.05.11 "" OR beacuse AtEndOfStream dows not work, only function as intended when Peek is used.
                If sImportLineBuffer = "ERROR" Then
                    ' ERROR from Import ends the loop even in mid-file. Otherwise the loop ends
                    ' only when the stream is at its end and the buffer is empty.
                    Exit Do
                ElseIf oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                    Exit Do
                End If
            Else
                ' Reached only on the first pass after a cancelled dialog, before any payment has
                ' been added. Once payments start, bInitiatingPayments stays True.
                ReadeCommerce_Logistics = "ERROR"
                Exit Do
            End If
        Loop
        ' Runs after the loop in every case, including ERROR and a cancelled dialog that added no
        ' payments.
        bOKExit = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Runs the same loop as the plain readers, but also passes sStatusCode to each payment and
    ''' sets the transferred total after the invoice total.
    ''' </summary>
    Private Function ReadDanskeBankTeleService() As String

        Dim oPayment As Payment
        Dim bOKExit As Boolean = False
        sFormatType = "DanskeBankTeleService"

        Do While True

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bOKExit = True
            ReadDanskeBankTeleService = sImportLineBuffer

            ' Under Option Compare Text this comparison ignores case. At end of stream a non-empty
            ' buffer keeps the loop going, so the line still held is handed to one more payment.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop

        bOKExit = AddInvoiceAmountOnBatch()
        ' Copies nMON_InvoiceAmount as it stands after AddInvoiceAmountOnBatch, so both batch
        ' totals are equal for this format.
        nMON_TransferredAmount = nMON_InvoiceAmount

    End Function
    ''' <summary>
    ''' Plain reader. Unlike the TeleService and BACS readers, it sets no status code on its
    ''' payments.
    ''' </summary>
    Private Function ReadDanskeBankLokaleDanske() As String

        Dim oPayment As Payment
        Dim bOKExit As Boolean = False
        sFormatType = "DanskeBankLokaleDanske"

        Do While True

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bOKExit = True
            ReadDanskeBankLokaleDanske = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop

        bOKExit = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Same flow as ReadDanskeBankLokaleDanske; only the sFormatType value differs.
    ''' </summary>
    Private Function ReadSydbank() As String

        Dim oPayment As Payment
        Dim bOKExit As Boolean = False
        sFormatType = "Sydbank"

        Do While True

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bOKExit = True
            ReadSydbank = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop

        bOKExit = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Same flow as the other plain readers, tagged CyberCity.
    ''' </summary>
    Private Function ReadCyberCity() As String

        Dim oPayment As Payment
        Dim bOKExit As Boolean = False
        sFormatType = "CyberCity"

        Do While True

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bOKExit = True
            ReadCyberCity = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop

        bOKExit = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Same flow as the other plain readers, tagged NSA.
    ''' </summary>
    Private Function ReadNSA() As String

        Dim oPayment As Payment
        Dim bOKExit As Boolean = False
        sFormatType = "NSA"

        Do While True

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bOKExit = True
            ReadNSA = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop

        bOKExit = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Same flow as the other plain readers, tagged MiderelDK_EDI.
    ''' </summary>
    Private Function ReadMiderelDK_EDI() As String

        Dim oPayment As Payment
        Dim bOKExit As Boolean = False
        sFormatType = "MiderelDK_EDI"

        Do While True

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bOKExit = True
            ReadMiderelDK_EDI = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop

        bOKExit = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Same flow as the other plain readers, tagged Valvoro_DK_Domestic.
    ''' </summary>
    Private Function ReadValvoro_DK_Domestic() As String

        Dim oPayment As Payment
        Dim bOKExit As Boolean = False
        sFormatType = "Valvoro_DK_Domestic"

        Do While True

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bOKExit = True
            ReadValvoro_DK_Domestic = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop

        bOKExit = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Before each payment, tests characters 8-9 of the buffer for 99. A line with 99 there is
    ''' treated as the trailer: it is not imported, it supplies the batch counts and amount, and it
    ''' ends the loop.
    ''' </summary>
    Private Function ReadErhvervsGiro() As String

        Dim oPayment As Payment
        Dim bOKExit As Boolean = False
        sFormatType = "ErhvervsGiro"

        Do While True

            'Check if TRAILERREC
            If Mid(sImportLineBuffer, 8, 2) = "99" Then
                'Check for correct amounts
                nNo_Of_Records = Val(Mid(sImportLineBuffer, 28, 10))
                ' With the line above, reads fixed trailer fields: the record count from
                ' characters 28-37, the transaction count from 48-57 and the invoice amount from
                ' 72-85. Val gives 0 for blank or non-numeric text.
                nNo_Of_Transactions = Val(Mid(sImportLineBuffer, 48, 10))
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 72, 14))

                'End of this format.
                Exit Do
            End If

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bOKExit = True
            ReadErhvervsGiro = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop

        ' Runs after the trailer fields are stored, so nMON_InvoiceAmount already holds the
        ' trailer amount when it is called.
        bOKExit = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Like the TeleService reader, it passes sStatusCode on to each payment.
    ''' </summary>
    Private Function ReadBACSforTBI() As String

        Dim oPayment As Payment
        Dim bOKExit As Boolean = False
        sFormatType = "BACS for TBI"

        Do While True

            oPayment = oPayments.Add()
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)

            bOKExit = True
            ReadBACSforTBI = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            ElseIf oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop
        ' Runs once after the loop, whether the loop ended on ERROR or at end of file.
        AddInvoiceAmountOnBatch()

    End Function
End Class
