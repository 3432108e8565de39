Option Strict Off
Option Explicit On

Imports System.IO
Imports Scripting
Imports valdeNia
Imports vbLog

Partial Module TreatSpecial
    Public Function TreatTorviLorReturUtbet(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short) As Boolean
        For Each oBabelFile In oBabelFiles
            oBabelFile.StatusCode = "02"
            For Each oBatch In oBabelFile.Batches
                oBatch.StatusCode = "02"
                For Each oPayment In oBatch.Payments
                    oPayment.StatusCode = "02"
                    oPayment.PayCode = CStr(150)
                    oPayment.PayType = "D"
                    ' Item(1) is the first invoice; a payment without invoices fails here.
                    oPayment.Invoices.Item(1).REF_Own = oPayment.REF_Own
                    ' The statement text is left-padded with "0" to 9 characters for the invoice
                    ' number.
                    oPayment.Invoices.Item(1).InvoiceNo = PadLeft(oPayment.Text_E_Statement, 9, "0")
                    For Each oInvoice In oPayment.Invoices
                        oInvoice.StatusCode = "02"
                    Next
                Next oPayment
            Next oBatch
        Next
        Return True
    End Function

    Public Function TreatTorviLorReturInnbet(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short) As Boolean
        For Each oBabelFile In oBabelFiles
            oBabelFile.StatusCode = "02"
            For Each oBatch In oBabelFile.Batches
                oBatch.StatusCode = "02"
                For Each oPayment In oBatch.Payments
                    oPayment.StatusCode = "02"
                    oPayment.PayCode = CStr(150)
                    oPayment.PayType = "D"
                    ' REF_Own must be copied before Unique_Id is cleared on the next line.
                    oPayment.Invoices.Item(1).REF_Own = Trim$(oPayment.Invoices.Item(1).Unique_Id)
                    oPayment.Invoices.Item(1).Unique_Id = ""
                    oPayment.Invoices.Item(1).InvoiceNo = PadLeft(oPayment.Text_E_Statement, 9, "0")
                    For Each oInvoice In oPayment.Invoices
                        oInvoice.StatusCode = "02"
                    Next
                Next oPayment
            Next oBatch
        Next
        Return True
    End Function


    Public Function TreatFondetAddDates(ByRef oBabelFiles As BabelFiles) As Boolean
        ' Add dates for start and end for last 3 years
        On Error GoTo errTreatFondetAddDates

        Dim fs As Scripting.FileSystemObject
        Dim tin As Scripting.TextStream
        Dim sOneLine As String
        Dim iCount As Short
        Dim sDates As String


        fs = New Scripting.FileSystemObject
        ' First - check that we have the mappings-file Utsendelsesdato.txt;
        If Not fs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\Utsendelsesdato.txt") Then
            Err.Raise(13456, "TreatFondetAddDate", "Kan ikke finne filen Utsendelsesdato.txt, " & vbCrLf & "som spesifiserer utsendelsdato for kravene de siste tre år.")
        End If

        tin = fs.OpenTextFile(My.Application.Info.DirectoryPath & "\Mapping\Utsendelsesdato.txt", Scripting.IOMode.ForReading, False)

        'Loop through all lines in the textfile
        sDates = ""
        For iCount = 1 To 3
            sOneLine = tin.ReadLine
            sDates = sDates & Trim(sOneLine)  ' All lines are built into one string
            If tin.AtEndOfStream Then
                Exit For
            End If
        Next iCount
        ' Each date in the DD-MMM-ÅÅÅÅ form is 11 characters and the three lines are joined
        ' without separators, so 3 x 11 = 33. Fewer lines or a wrong length are rejected here.
        If Len(sDates) <> 33 Then
            Err.Raise(13457, "TreatFondetAddDate", "Feil dato angitt i filen Utsendelsesdato.txt." & vbCrLf & "Det skal angis 3 datoer på hver sin linje på formatet DD-MMM-ÅÅÅÅ." & vbCrLf & "Måned skal angis som de tre første bokstavene i månedens navn på engelsk." & vbCrLf & "Innhold i fil: " & sDates)
        End If

        ' UTFILER

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Every payment gets the same joined string of three dates.
                    oPayment.ExtraD1 = sDates
                Next oPayment
            Next oBatch
        Next oBabelFile


        If Not tin Is Nothing Then
            tin.Close()
            tin = Nothing
        End If
        If Not fs Is Nothing Then
            fs = Nothing
        End If
        Return True

' tin and fs may still be Nothing if the error came before they were set.
errTreatFondetAddDates:

        If Not tin Is Nothing Then
            tin.Close()
            tin = Nothing
        End If
        If Not fs Is Nothing Then
            fs = Nothing
        End If
        ' The original error number and text go to the caller, with this function as the source.
        Err.Raise(Err.Number, "TreatFondetAddDates", Err.Description)
        Return False
    End Function
    Public Function TreatJusterSaldo(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short) As Boolean
        ' 09.01.2019
        ' Find last date in the file (the file can include all dates)
        Dim dLatestDate As Date
        Dim nOUTAmount, nNOK_OUTAmount, nOUTInterest, nNOK_OUTInterest, nNOK_Deposit, nDeposit As Double
        Dim aryAccounts() As String
        Dim bFound As Boolean
        Dim n As Integer
        Dim sAccount As String
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Skip empty accounts
                    If Not EmptyString(oPayment.I_Account) Then
                        ' add account if it is not there before
                        bFound = False
                        If Array_IsEmpty(aryAccounts) Then
                            ReDim aryAccounts(0)
                            aryAccounts(0) = oPayment.I_Account
                        Else
                            For n = 0 To UBound(aryAccounts)
                                If oPayment.I_Account = aryAccounts(n) Then
                                    bFound = True
                                    Exit For
                                End If
                            Next
                            'add the account if it is not found
                            If Not bFound Then
                                ReDim Preserve aryAccounts(UBound(aryAccounts) + 1)
                                aryAccounts(UBound(aryAccounts)) = oPayment.I_Account
                            End If
                        End If

                        ' dLatestDate starts at the default Date value, so the first parsed
                        ' payment date always replaces it. Payments without I_Account never affect
                        ' the latest date.
                        If StringToDate(oPayment.DATE_Payment) > dLatestDate Then
                            dLatestDate = StringToDate(oPayment.DATE_Payment)
                        End If
                    End If
                Next
            Next
        Next
        ' Now we have all accounts and the latest date found
        If Not Array_IsEmpty(aryAccounts) Then
            For n = 0 To UBound(aryAccounts)
                sAccount = aryAccounts(n)
                nNOK_Deposit = 0
                nDeposit = 0
                ' loop from line after..
                '- sum up transactions both in foreign currency and NOK, and subtract from those given in lastline
                ' Amounts from the line with latest date
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.I_Account = sAccount Then
                                If StringToDate(oPayment.DATE_Payment) = dLatestDate Then
                                    ' Balances come from the batch holding a payment of this
                                    ' account on the latest date; if several payments match, the
                                    ' last one visited wins.
                                    nOUTAmount = oBatch.MON_BalanceOUTNOK
                                    nNOK_OUTAmount = oBatch.MON_BalanceOUT
                                End If
                                ' Only payments value-dated after the latest payment date are
                                ' summed, so they can be taken out of that day's balance.
                                If StringToDate(oPayment.DATE_Value) > dLatestDate Then
                                    nNOK_Deposit = nNOK_Deposit + oPayment.MON_LocalAmount
                                    nDeposit = nDeposit + oPayment.MON_InvoiceAmount
                                End If
                            End If

                        Next
                    Next
                Next

                'Then add the deposit to the OUT amount to find out what the OUT-saldo would be at that time (to compare to the saldo in the line with latest date)
                nOUTInterest = nOUTAmount - nNOK_Deposit
                ' Example: balance 1000 with 150 value-dated later gives 850. Local amounts are
                ' subtracted from nOUTAmount and invoice amounts from nNOK_OUTAmount.
                nNOK_OUTInterest = nNOK_OUTAmount - nDeposit
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.I_Account = sAccount Then
                                If StringToDate(oPayment.DATE_Payment) = dLatestDate Then
                                    ' Written to every batch with a payment of this account on the
                                    ' latest date.
                                    oBatch.MON_BalanceOUTInterestNOK = nOUTInterest
                                    oBatch.MON_BalanceOUTInterest = nNOK_OUTInterest
                                End If
                            End If

                        Next
                    Next
                Next

            Next n
        End If

        ' remove all lines except for the latest date from the file
        For Each oBabelFile In oBabelFiles
            ' Loop backwards so removing a batch does not shift the indexes still to be visited.
            ' Batches are kept by DATE_Production, not by payment date. If no account was found,
            ' dLatestDate keeps its default value and every batch with another production date is
            ' removed.
            For n = oBabelFile.Batches.Count To 1 Step -1
                oBatch = oBabelFile.Batches.Item(n)
                If StringToDate(oBatch.DATE_Production) <> dLatestDate Then
                    oBabelFile.Batches.Remove(n)
                End If
            Next
        Next
        Return True
    End Function
    Public Function TreatBasisBetalinger(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short) As Boolean
        ' 09.06.2019 old
        ' 01.11.2019
        ' Do not send invoice-level with KID.Only to be send out Basic payments.
        ' But to be returned back into BB the invoice level to be used, to find out which basic payments that comes back OK or with errors.
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    oPayment.PayCode = "222"
                    oPayment.PayType = "M"
                    ' Adds an empty invoice so Item(1) below always exists.
                    If oPayment.Invoices.Count = 0 Then
                        oPayment.Invoices.Add("")
                    End If
                    oPayment.Invoices.Item(1).REF_Own = "Basisbetaling"
                    ' The transferred amount is set first and then copied to the invoice, so all
                    ' three amounts are equal.
                    oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                    oPayment.Invoices.Item(1).MON_InvoiceAmount = oPayment.MON_TransferredAmount
                    oPayment.Invoices.Item(1).MON_TransferredAmount = oPayment.MON_TransferredAmount
                    oPayment.ToOwnAccount = False
                    ' Only payments with no out-file yet are sent to the next file setup; existing
                    ' choices are kept.
                    If oPayment.VB_FilenameOut_ID = 0 Then
                        'Different rules for matching at the different export files (Basis own and Basis_other)
                        oPayment.VB_FilenameOut_ID = iFileSetup_ID + 1
                    End If
                Next oPayment
            Next oBatch
        Next
        Return True
    End Function

    Public Function SGFindRenumberedContractNos() As String(,)
        ' go through file, and create an array with old - new contract No. 

        ' File format; KARTNO;AVTALENR

        Dim fs As Scripting.FileSystemObject
        Dim mapin As Scripting.TextStream
        Dim sLine As String
        Dim lCounter As Long
        Dim sClientNo As String
        Dim sContractNo As String
        Dim aClientNo(,) As String
        Dim sErr As String

        If Dir(System.Windows.Forms.Application.StartupPath & "\Mapping\RENNOTIA Omnummerering avtaler.csv", FileAttribute.Normal) <> "" Then

            sErr = "Klar for å åpne avtalenr fil"

            fs = New Scripting.FileSystemObject
            'Open the native file
            mapin = fs.OpenTextFile(System.Windows.Forms.Application.StartupPath & "\Mapping\RENNOTIA Omnummerering avtaler.csv", Scripting.IOMode.ForReading, False)
            sErr = "Åpnet avtalenrfil"

            lCounter = 0
            'Loop through all lines in the textfile
            Do While Not mapin.AtEndOfStream
                ' Read one line from the file
                sLine = mapin.ReadLine
                ' Start gathering info from line;
                ' Append ClientNo and Contractno - search for bothstring with Lookup;
                ' Add Support var aClientno(2,x)

                lCounter = lCounter + 1

                'First line contains only field-description, but don't check for this;

                If lCounter > 1 Then

                    ' The first field is the client no; lines where it is empty or non-numeric are
                    ' skipped.
                    sClientNo = xDelim(sLine, ";", 1, "", "", "")

                    ' some lines marked out by the client, if clientNo doesn't start with a number
                    'To prevent crash due to clientno that starts with non-numeric:
                    If Not EmptyString(sClientNo) And IsNumeric(sClientNo) = True Then
                        'THis is only the numeric element
                        sContractNo = xDelim(sLine, ";", 2, "", "", "")

                        If Array_IsEmpty(aClientNo) Then
                            ' ReDim Preserve can only grow the last dimension, so rows are stored
                            ' along dimension 2: index 0 holds the client no, index 1 the contract
                            ' no.
                            ReDim aClientNo(1, 0)
                        Else
                            ReDim Preserve aClientNo(1, UBound(aClientNo, 2) + 1)
                        End If
                        aClientNo(0, UBound(aClientNo, 2)) = sClientNo
                        aClientNo(1, UBound(aClientNo, 2)) = sContractNo
                    End If
                End If
            Loop
            sErr = "Lest avtaleNrfil"

            'Close the mapping
            If Not mapin Is Nothing Then
                mapin.Close()
                mapin = Nothing
            End If
            If Not fs Is Nothing Then
                fs = Nothing
            End If
            sErr = "Lukket avtaleNrfil"
        End If

        ' When the file is missing or has no valid lines, the array is never dimensioned and is
        ' returned uninitialised.
        Return aClientNo

    End Function
    Public Function SG_LookupAvtaleNo(ByVal sClientNo As String, ByVal aNo As String(,)) As String
        Dim i As Long
        Dim iNoOfContracts As Long
        Dim sFound As String = ""

        ' aNo must be dimensioned; UBound fails on an uninitialised array such as one returned
        ' empty by SGFindRenumberedContractNos.
        iNoOfContracts = UBound(aNo, 2)
        ' Klientnr may occur severalcontracts, for the same ClientNo. We just need to find one of them, the Avaleno is of less importance;
        For i = 0 To iNoOfContracts Step 1
            If sClientNo = aNo(0, i) Then
                sFound = aNo(1, i)
                ' Found, get out of the loop
                Exit For
            End If
        Next i
        ' The first match is returned, or "" when the client no is not found.
        Return sFound
    End Function
    Public Function TreatCyverioStarCAD(oBabelFiles As BabelFiles) As Boolean
        'Must remove first 9 characters in the CAdaccount
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' Mid$ from position 10 drops the first 9 characters, so "123456789ABC"
                    ' becomes "ABC"; an account of 9 characters or fewer becomes empty.
                    oPayment.E_Account = Mid$(oPayment.E_Account, 10)
                Next
            Next
        Next
        Return True
    End Function

    Public Function RemoveZeroAmountPayments(oBabelFiles As BabelFiles) As Boolean
        Dim lCounter As Long = 0
        Dim iCounter As Long
        For Each oBabelFile In oBabelFiles
            For iCounter = oBabelFile.Batches.Count To 1 Step -1
                oBatch = oBabelFile.Batches.Item(iCounter)
                lCounter = oBatch.Payments.Count
                ' Walk backwards so removing a payment does not skip the next one. Only amounts
                ' exactly 0 are removed.
                While lCounter >= 1
                    If oBatch.Payments.Item(lCounter).MON_InvoiceAmount = 0 Then
                        oBatch.Payments.Remove(lCounter)
                    End If
                    lCounter = lCounter - 1
                End While
                oBatch.ReIndexPayments()
                ' The batch is removed when no payments remain, including a batch that had none to
                ' begin with.
                If oBabelFile.Batches.Item(iCounter).Payments.Count = 0 Then
                    oBabelFile.Batches.Remove(iCounter)
                End If
            Next iCounter
            ' Reindex once, after all removals in this file.
            oBabelFile.ReIndexBatches()
        Next

        Return True
    End Function

End Module
