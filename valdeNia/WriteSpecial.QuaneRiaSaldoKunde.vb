' Appends an aged customer-balance report to an output file, writing one line per exported payment
' in fixed-width, semicolon CSV or tab-separated layout, picked by the file type and by the
' sSpecial variant. Selection runs on three levels with the same test: a BabelFile is opened only
' if one of its payments matches, then each batch is checked, then each payment. Only matching
' payments with PayCode "720" that are not marked OmitExport become lines, and each one written is
' flagged Exported. The output file is always closed in Finally, and any error is rethrown as a
' PaymentException carrying the current payment. A small helper maps payment status codes to
' three-character deviation codes.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.FileIO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module WriteSpecial

    ''' <summary>
    ''' Maps a payment's StatusCode to a three-character deviation code by exact string match. For
    ''' example "19" gives "N02" and "34" gives "102", while any code not listed, including an empty
    ''' one, falls to "000".
    ''' </summary>
    Private Function Valrobex_S2000_Avvikskode(ByRef oPayment As Payment) As String
        Select Case oPayment.StatusCode
            Case "19"
                Valrobex_S2000_Avvikskode = "N02"
            Case "34"
                Valrobex_S2000_Avvikskode = "102"
            Case "18"
                Valrobex_S2000_Avvikskode = "104"
            Case "17"
                Valrobex_S2000_Avvikskode = "105"
            Case "44"
                ' ikke sendt ut  107
                Valrobex_S2000_Avvikskode = "107"
            Case Else
                Valrobex_S2000_Avvikskode = "000"
        End Select

    End Function
    ''' <summary>
    ''' Writes the balance lines for the payments whose VB_FilenameOut_ID equals iFormat_ID, and
    ''' returns True when no exception is raised. Every argument is ByRef, and in the
    ''' "SG_REVISJON_SALDO" variant iFiletype is changed to SG_SaldoFil_Aq_CSV, so the caller's
    ''' variable changes as well. sI_Account and sClientNo narrow the selection only when
    ''' bMultiFiles is True.
    ''' </summary>
    Public Function WriteQuaneRia_SaldoKunde(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef iFiletype As BabelFiles.FileType, ByRef sSpecial As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bGetThisBabelFile As Boolean
        Dim bGetThisBatch As Boolean
        Dim bGetThisPayment As Boolean
        ' Running count of exported lines. It is also reused as the loop index of the character
        ' scan further down.
        Dim lCounter As Integer
        Dim sOldI_Account As String
        Dim sOldClientNo As String
        Dim sDelimiter As String
        Dim sNumberformat As String
        Dim lArbeidsleier As Integer

        Try

            lCounter = 0

            oFs = New Scripting.FileSystemObject
            ' Opened for appending, with create set to True, so a missing file is created and an
            ' existing one is extended. Each call therefore adds its own header line after
            ' anything already in the file.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' In the fixed layout the delimiter is empty, so fields are simply joined together and
            ' their widths come only from the padding and formatting of each value.
            If iFiletype = BabelFiles.FileType.SG_SaldoFil_Aq_Fixed Then
                sDelimiter = ""
            ElseIf iFiletype = BabelFiles.FileType.SG_SaldoFil_Aq_CSV Then
                sDelimiter = ";"
            Else
                sDelimiter = vbTab

                ' The column header is written once, before any data, and only for the
                ' tab-separated layout. The fixed and CSV types get no header here, and the
                ' revision variant writes its own header for each batch further down.
                If sSpecial <> "SG_REVISJON_SALDO" Then

                    sLine = """Transtype""" & sDelimiter & """Debitor nr.""" & sDelimiter
                    sLine = sLine & """Navn""" & sDelimiter & """Kredittid""" & sDelimiter
                    ' Each amount heading is followed by an extra delimiter. This leaves room for
                    ' the second column that every amount takes in the data rows: a sign in the
                    ' fixed block, or an empty column in the CSV block.
                    sLine = sLine & """Saldo totalt""" & sDelimiter & sDelimiter
                    sLine = sLine & """Ikke forfalt""" & sDelimiter & sDelimiter
                    sLine = sLine & """Forfalt 1-15""" & sDelimiter & sDelimiter & """Forfalt 16-30""" & sDelimiter
                    sLine = sLine & sDelimiter & """Forfalt 31-60""" & sDelimiter & sDelimiter
                    sLine = sLine & """Forfalt 61-90""" & sDelimiter & sDelimiter
                    sLine = sLine & """Forfalt 90-""" & sDelimiter & sDelimiter
                    sLine = sLine & """Betalingstid""" & sDelimiter & """Kreditlimit""" & sDelimiter
                    sLine = sLine & """Sperrekode""" & sDelimiter & """Siste purredato""" & sDelimiter
                    sLine = sLine & """Antall P3""" & sDelimiter & """Antall Inkasso""" & sDelimiter
                    sLine = sLine & """DecisionScore""" & sDelimiter & """Valuta""" & sDelimiter
                    sLine = sLine & """Avtalenr."""
                    sLine = sLine & sDelimiter & """Org nr."""

                    ' The 6401 variant gets one more heading, matching the extra value that this
                    ' variant appends at the end of each data row.
                    If sSpecial = "SG_SALDO_6401" Then
                        sLine = sLine & sDelimiter & """Rentefakturaer"""
                    End If

                    oFile.WriteLine(sLine)

                End If
            End If

            ' Run through all BabelFiles/Batch
            ' ---------------------------------
            For Each oBabelFile In oBabelFiles

                ' Reset for each BabelFile. The first pass below only decides whether any payment
                ' in the file qualifies, so nothing is written unless at least one does.
                bGetThisBabelFile = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Selection rule, repeated for files, batches and payments. The format id
                        ' must match. In multi-file mode the payment's I_Account must also equal
                        ' sI_Account, or sI_Account must be empty, and a payment that has a
                        ' VB_ClientNo must also match sClientNo. Payments without a client number
                        ' pass the client check.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            ' Check if we will export this BabelFile
                            If Not bMultiFiles Then
                                bGetThisBabelFile = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bGetThisBabelFile = True
                                        End If
                                    Else
                                        bGetThisBabelFile = True
                                    End If
                                End If
                            End If
                        End If
                        ' Both loops stop at the first qualifying payment, because one match is
                        ' enough to select the whole file.
                        If bGetThisBabelFile Then Exit For
                    Next
                    If bGetThisBabelFile Then Exit For
                Next

                If bGetThisBabelFile Then
                    For Each oBatch In oBabelFile.Batches
                        ' Reset for each batch, so a batch with no qualifying payment is skipped
                        ' entirely, even when the file as a whole was selected.
                        bGetThisBatch = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                ' Check if we will export this BabelFile
                                If Not bMultiFiles Then
                                    bGetThisBatch = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bGetThisBatch = True
                                            End If
                                        Else
                                            bGetThisBatch = True
                                        End If
                                    End If
                                End If
                            End If
                            ' Only the first qualifying payment in the batch reaches this point,
                            ' because the loop exits right after. In the revision variant this
                            ' writes a title block and a header for every selected batch.
                            If bGetThisBatch Then
                                If sSpecial = "SG_REVISJON_SALDO" Then
                                    ' Switching to the CSV type sends this variant's rows into the
                                    ' decimal amount branch further down, since the fixed branch
                                    ' only takes SG_SaldoFil_Kunde, SG_SaldoFil_Aq_Fixed or
                                    ' "SG_SALDO_6401".
                                    iFiletype = BabelFiles.FileType.SG_SaldoFil_Aq_CSV
                                    sLine = "Fjellkreditt Holding, org.nr. 999 999 999"
                                    oFile.WriteLine(sLine)
                                    sLine = "Aldersfordelt saldoliste"
                                    oFile.WriteLine(sLine)
                                    ' The customer name on the title line comes from the first
                                    ' qualifying payment in this batch.
                                    sLine = "Kunde " & sClientNo & " " & oPayment.I_Name
                                    oFile.WriteLine(sLine)
                                    ' Str puts a leading space before a positive number, and Trim
                                    ' removes it.
                                    sLine = "Periode per " & Trim(Str(oBabelFile.Period))
                                    oFile.WriteLine(sLine)
                                    ' VoucherNo is printed as the extraction date text, exactly as
                                    ' it is stored.
                                    sLine = "Dato for datauttrekk: " & oPayment.VoucherNo
                                    oFile.WriteLine(sLine)
                                    ' "mm" stands for month here because the value being formatted
                                    ' is a date.
                                    sLine = "Produksjonsdato: " & VB6.Format(Date.Today, "dd.mm.yyyy")
                                    oFile.WriteLine(sLine)
                                    sLine = ""
                                    oFile.WriteLine(sLine)

                                    ' Forces semicolons from here on for this variant, replacing
                                    ' the delimiter chosen earlier. The change lasts for the rest
                                    ' of the call.
                                    sDelimiter = ";"
                                    sLine = """Debitor nr.""" & sDelimiter
                                    sLine = sLine & """Org nr.""" & sDelimiter
                                    sLine = sLine & """Navn""" & sDelimiter
                                    sLine = sLine & """Saldo""" & sDelimiter
                                    sLine = sLine & """Ikke forfalt""" & sDelimiter
                                    sLine = sLine & """Forfalt 0-30""" & sDelimiter
                                    sLine = sLine & """Forfalt 31-60""" & sDelimiter
                                    sLine = sLine & """Forfalt 61-90""" & sDelimiter
                                    sLine = sLine & """Forfalt 90+""" & sDelimiter
                                    sLine = sLine & """Rating D&B""" & sDelimiter
                                    sLine = sLine & """Eng.nr"""

                                    oFile.WriteLine(sLine)

                                End If
                                ' Leaves the header scan after the first qualifying payment. Every
                                ' payment in the batch is then checked again on its own in the
                                ' loop below.
                                Exit For
                            End If
                        Next oPayment

                        If bGetThisBatch Then
                            ' Loop throu all Batches/Payment/invoice
                            ' ---------------------------------------

                            For Each oPayment In oBatch.Payments
                                ' Reset for each payment, so a payment that fails the filter
                                ' produces no line even inside a selected batch.
                                bGetThisPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    ' Check if we will export this BabelFile
                                    If Not bMultiFiles Then
                                        bGetThisPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bGetThisPayment = True
                                                End If
                                            Else
                                                bGetThisPayment = True
                                            End If
                                        End If
                                    End If
                                End If

                                ' OmitExport excludes a payment even when it passes the filter,
                                ' and only PayCode "720" produces a line.
                                If bGetThisPayment And Not oPayment.OmitExport Then
                                    If oPayment.PayCode = "720" Then
                                        ' Export each Invoice
                                        ' Kun en (1) pr i dag
                                        lCounter = lCounter + 1

                                        sLine = ""
                                        If sSpecial <> "SG_REVISJON_SALDO" Then
                                            ' Transtype
                                            sLine = sLine & "02" & sDelimiter
                                        End If


                                        ' Debitor
                                        sLine = sLine & PadLeft(oPayment.Invoices.Item(1).CustomerNo, 9, "0") & sDelimiter

                                        ' Only the revision variant puts the organisation number
                                        ' straight after the debtor number, which matches its own
                                        ' header order.
                                        If sSpecial = "SG_REVISJON_SALDO" Then
                                            ' OrgNo
                                            sLine = sLine & oPayment.e_OrgNo & sDelimiter
                                        End If


                                        ' Navn
                                        sLine = sLine & PadRight(oPayment.E_Name, 30, " ") & sDelimiter

                                        If sSpecial <> "SG_REVISJON_SALDO" Then
                                            ' Kredittid
                                            sLine = sLine & PadLeft(oPayment.ExtraI1, 3, "0") & sDelimiter
                                        End If

                                        ' This block covers the fixed-width amount format. Any
                                        ' file type that is neither one of these nor CSV gets no
                                        ' amount fields at all, only the leading identity columns.
                                        If iFiletype = BabelFiles.FileType.SG_SaldoFil_Kunde Or iFiletype = BabelFiles.FileType.SG_SaldoFil_Aq_Fixed Or sSpecial = "SG_SALDO_6401" Then
                                            ' Saldo totalt
                                            ' ------------
                                            ' Amount On invoice
                                            sLine = sLine & VB6.Format(System.Math.Abs(oPayment.MON_InvoiceAmount / 100), "000######") & sDelimiter
                                            ' The sign column holds "-" for a negative amount and
                                            ' a space for zero or a positive one.
                                            sLine = sLine & IIf(oPayment.MON_InvoiceAmount < 0, "-", " ") & sDelimiter

                                            'Transferred
                                            sLine = sLine & VB6.Format(System.Math.Abs(oPayment.MON_TransferredAmount / 100), "000######") & sDelimiter
                                            sLine = sLine & IIf(oPayment.MON_TransferredAmount < 0, "-", " ") & sDelimiter

                                            ' Account amount
                                            sLine = sLine & VB6.Format(System.Math.Abs(oPayment.MON_AccountAmount / 100), "000######") & sDelimiter
                                            sLine = sLine & IIf(oPayment.MON_AccountAmount < 0, "-", " ") & sDelimiter

                                            ' Amount in local currency
                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                sLine = sLine & VB6.Format(System.Math.Abs(oPayment.MON_LocalAmount / 100), "000######") & sDelimiter
                                                sLine = sLine & IIf(oPayment.MON_LocalAmount < 0, "-", " ") & sDelimiter
                                            End If

                                            ' Amount in euros
                                            sLine = sLine & VB6.Format(System.Math.Abs(oPayment.MON_EuroAmount / 100), "000######") & sDelimiter
                                            sLine = sLine & IIf(oPayment.MON_EuroAmount < 0, "-", " ") & sDelimiter

                                            'Charges
                                            sLine = sLine & VB6.Format(System.Math.Abs(oPayment.MON_ChargesAmount / 100), "000######") & sDelimiter
                                            sLine = sLine & IIf(oPayment.MON_ChargesAmount < 0, "-", " ") & sDelimiter

                                            'OriginallyPaid
                                            sLine = sLine & VB6.Format(System.Math.Abs(oPayment.MON_OriginallyPaidAmount / 100), "000######") & sDelimiter
                                            sLine = sLine & IIf(oPayment.MON_OriginallyPaidAmount < 0, "-", " ") & sDelimiter

                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                ' Sperrekode
                                                sLine = sLine & PadLeft(oPayment.ExtraI2, 3, " ") & sDelimiter

                                                ' Siste purredato
                                                sLine = sLine & New String("0", 9) & sDelimiter

                                                ' Antall P3
                                                sLine = sLine & "00" & sDelimiter

                                                ' Antall inkasso
                                                sLine = sLine & PadRight(oPayment.ExtraI3, 6, " ") & sDelimiter

                                                ' Rating tilbake
                                                sLine = sLine & PadLeft(oPayment.ExtraD1, 3, "0") & sDelimiter

                                                ' DecisionScore tilbake
                                                sLine = sLine & PadLeft(oPayment.ExtraD2, 3, "0") & sDelimiter
                                            End If

                                            ' Valuta
                                            sLine = sLine & PadRight(oPayment.ExtraD3, 3, " ") & sDelimiter

                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                ' Currency
                                                sLine = sLine & oPayment.MON_InvoiceCurrency & sDelimiter

                                                ' Avtalenr.
                                                sLine = sLine & PadLeft(oPayment.VoucherType, 3, "0") & sDelimiter

                                                ' S_org.nr.
                                                sLine = sLine & PadLeft(oPayment.e_OrgNo, 11, "0")
                                            End If

                                            If sSpecial = "SG_SALDO_6401" Then
                                                ' Omregningskurs
                                                sLine = sLine & sDelimiter & Format(System.Math.Abs(oPayment.MON_AccountExchRate), "000######") & sDelimiter
                                            End If

                                        ElseIf iFiletype = BabelFiles.FileType.SG_SaldoFil_Aq_CSV Then
                                            ' Amounts as decimals
                                            ' ----------------------
                                            If sSpecial = "SG_REVISJON_SALDO" Then
                                                ' VB6.Format uses the machine's decimal separator,
                                                ' and the Replace below swaps a comma for
                                                ' sNumberformat. On a comma-locale machine the
                                                ' revision variant keeps "1234,56" while the others
                                                ' get "1234.56". On a period-locale machine the
                                                ' Replace finds no comma, so every variant gets a
                                                ' period.
                                                sNumberformat = ","
                                            Else
                                                sNumberformat = "."
                                            End If
                                            ' MON_InvoiceAmount
                                            sLine = sLine & Replace(VB6.Format(oPayment.MON_InvoiceAmount / 100, "######.00"), ",", sNumberformat) & sDelimiter
                                            ' In the non-revision CSV each amount is followed by
                                            ' an empty column, which mirrors the doubled
                                            ' delimiters of the tab header.
                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                ' ExtraD1
                                                sLine = sLine & sDelimiter
                                            End If

                                            ' Transferred
                                            sLine = sLine & Replace(VB6.Format(oPayment.MON_TransferredAmount / 100, "######.00"), ",", sNumberformat) & sDelimiter
                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                ' ExtraD2
                                                sLine = sLine & sDelimiter
                                            End If

                                            ' Account amount
                                            sLine = sLine & Replace(VB6.Format(oPayment.MON_AccountAmount / 100, "######.00"), ",", sNumberformat) & sDelimiter
                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                ' ExtraD3
                                                sLine = sLine & sDelimiter
                                            End If

                                            ' Amount in local currency
                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                ' The local-currency amount and its empty column
                                                ' appear only outside the revision variant, matching
                                                ' the revision header, which has one fewer amount
                                                ' column.
                                                sLine = sLine & Replace(VB6.Format(oPayment.MON_LocalAmount / 100, "######.00"), ",", sNumberformat) & sDelimiter
                                                ' ExtraD4
                                                sLine = sLine & sDelimiter
                                            End If

                                            ' Amount in euros
                                            sLine = sLine & Replace(VB6.Format(oPayment.MON_EuroAmount / 100, "######.00"), ",", sNumberformat) & sDelimiter
                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                ' ExtraD4
                                                sLine = sLine & sDelimiter
                                            End If

                                            ' Charges
                                            sLine = sLine & Replace(VB6.Format(oPayment.MON_ChargesAmount / 100, "######.00"), ",", sNumberformat) & sDelimiter
                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                ' ExtraD4
                                                sLine = sLine & sDelimiter
                                            End If

                                            ' Converted OriginallyPaid
                                            sLine = sLine & Replace(VB6.Format(oPayment.MON_OriginallyPaidAmount / 100, "######.00"), ",", sNumberformat) & sDelimiter
                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                ' ExtraD4
                                                sLine = sLine & sDelimiter
                                            End If


                                            ' The empty fields for the last reminder date and the
                                            ' P3 count keep the column positions in line with the
                                            ' header without writing any values.
                                            If sSpecial <> "SG_REVISJON_SALDO" Then
                                                ' Extra I2 = Blank
                                                sLine = sLine & PadLeft(oPayment.ExtraI2, 3, " ") & sDelimiter

                                                ' "Siste purredato"
                                                sLine = sLine & sDelimiter

                                                ' Antall P3
                                                sLine = sLine & sDelimiter

                                                ' ExtraI3 (Antall inkasso)
                                                sLine = sLine & oPayment.ExtraI3 & sDelimiter

                                                ' Rating tilbake
                                                sLine = sLine & oPayment.ExtraD1 & sDelimiter

                                                ' DecisionScore tilbake
                                                sLine = sLine & oPayment.ExtraD2 & sDelimiter
                                            End If

                                            ' Valuta
                                            sLine = sLine & oPayment.ExtraD3 & sDelimiter

                                            If sSpecial = "SG_REVISJON_SALDO" Then
                                                ' Avtalenr.
                                                ' REF_OWN - AVTALENR.
                                                sLine = sLine & oPayment.REF_Own
                                            End If

                                            If sSpecial = "SG_SALDO_6401" Then
                                                ' Omregningskurs
                                                sLine = sLine & sDelimiter & Replace(Format(oPayment.MON_AccountExchRate, "######.00"), ",", sNumberformat) & sDelimiter
                                            End If


                                        End If

                                        ' fix bad work chars;
                                        For lCounter = 1 To Len(sLine)
                                            If lCounter > Len(sLine) Then Exit For
                                            If Asc(Mid(sLine, lCounter, 1)) = 63 Then
                                                sLine = Mid(sLine, 1, lCounter - 1) & "?" & Mid(sLine, lCounter + 1)
                                            End If
                                        Next lCounter

                                        ' One line is written per payment. Exported is then set so
                                        ' the caller can tell which payments went into this file.
                                        oFile.WriteLine(sLine)
                                        oPayment.Exported = True
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next oBabelFile

        Catch ex As Exception

            ' The exception carries the function name, the original message and the payment being
            ' processed at the time. That payment may be Nothing if the failure happened before
            ' the loops started.
            Throw New Payment.PaymentException("Function: WriteQuaneRia_SaldoKunde" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Close file
            If Not oFile Is Nothing Then
                ' Runs on success and on failure, so the appended file is always closed and its
                ' buffered text written out before the exception reaches the caller.
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when nothing was thrown. An error leaves the function through the rethrow
        ' above, not through a False return.
        WriteQuaneRia_SaldoKunde = True

    End Function
End Module
