' Exports payments as an invoice-history or open-item listing, one line per payment with pay code
' 705, appended to a delimited text file. The delimiter, text quoting and decimal separator depend
' on the requested file type, and only the tab-separated type gets a single column header at the
' top. Each BabelFile is scanned once to see whether anything in it belongs to this export. Each
' matching batch is then written, with a start record first for the invoice-history type. Option
' Compare Text makes every string comparison below case-insensitive, including the Special and
' PayCode tests and the client-number match.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Module WriteSpecial

    ''' <summary>
    ''' Returns True only when the Try block finishes; any failure is rethrown as a
    ''' PaymentException, so the caller never sees False. A payment is selected when its
    ''' VB_FilenameOut_ID equals iFormat_ID. When bMultiFiles is set, its I_Account must also equal
    ''' sI_Account (or sI_Account is empty), and, if it has a client number, that number must equal
    ''' sClientNo; payments without a client number pass. This same test appears three times below,
    ''' and the copies must be kept in step.
    ''' </summary>
    Function WriteQuaneRia_FakturaHistorikkKunde(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef iFiletype As BabelFiles.FileType) As Boolean

        'Invoicehistoryfile_Aq
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        ' Shared by the loops and handed to the exception in Catch, so it holds whichever payment
        ' was touched last (Nothing if the failure came before the first loop).
        Dim oPayment As Payment
        ' Counts the written lines, but the character-check loop below reuses it as its loop
        ' variable, so its value is not a line count once a line has been written.
        Dim i As Integer
        Dim sLine As String
        Dim bFirstLine As Boolean
        Dim bFileStartWrittenToFile As Boolean
        Dim bExportoBabel As Boolean
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bExportIt As Boolean
        Dim sSpecial As String
        Dim sDelimeter As String
        Dim sTextDelimeter As String
        Dim sDecimalSeparator As String

        Try

            i = 0

            oFs = New Scripting.FileSystemObject
            ' Opens for appending and creates the file if missing, so repeated calls for the same
            ' file add further headers and rows after the existing content.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' The amount formatter's comma is replaced by this value, so only the invoice-history
            ' type keeps a comma decimal; the other two types get a point.
            sDecimalSeparator = "."

            ' Two semicolon-separated types without quoting and one tab-separated type with every
            ' text field wrapped in double quotes.
            If iFiletype = BabelFiles.FileType.SG_FakturaHistorikFil_Aq Then
                sDelimeter = ";"
                sTextDelimeter = ""
                sDecimalSeparator = ","
            ElseIf iFiletype = BabelFiles.FileType.SG_FakturaFil_Aq_CSV Then
                sDelimeter = ";"
                sTextDelimeter = ""
            Else
                sDelimeter = vbTab
                sTextDelimeter = """"

                ' Writing header
                sLine = "Debitornr" & vbTab & _
                        "Navn" & vbTab & _
                        "Fakturanr" & vbTab & _
                        "Type" & vbTab & _
                        "Fakturadato" & vbTab & _
                        "Forfallsdato" & vbTab & _
                        "Siste purredato" & vbTab & _
                        "Inkassodato" & vbTab & _
                        "Purrekode" & vbTab & _
                        "Fin.kode" & vbTab & _
                        "Purrestopp" & vbTab & _
                        "Selgernr (K)" & vbTab & _
                        "Selgernr (F)" & vbTab & _
                        "Prosjekt" & vbTab & _
                        "Fakturabeløp" & vbTab & _
                        "Restbeløp"
                ' This 16-column header lines up with the non-revision row layout built below.
                oFile.WriteLine(sLine)
            End If

            For Each oBabelFile In oBabelFiles
                ' Reset per BabelFile so that one file's match does not carry into the next.
                bExportoBabel = False
                'Have to loop through it all to mark the ones to export, before writing
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBabel = True
                                        End If
                                    Else
                                        bExportoBabel = True
                                    End If
                                End If
                            End If
                        End If
                        ' One matching payment is enough to decide that the whole BabelFile takes
                        ' part, so the scan stops early.
                        If bExportoBabel = True Then Exit For
                    Next oPayment
                    If bExportoBabel = True Then Exit For
                Next oBatch


                ' Skips BabelFiles with nothing to export, so they produce no start records.
                If bExportoBabel Then
                    'One file for each client, write startrecord
                    For Each oBatch In oBabelFile.Batches
                        ' The test is repeated per batch because a BabelFile can hold batches for
                        ' other formats, accounts or clients that must not get a start record or
                        ' rows.
                        bExportoBabel = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportoBabel = True
                                Else


                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoBabel = True
                                            End If
                                        Else
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If
                            End If
                            ' The first matching payment of the batch supplies the customer name
                            ' and extraction date for the start record. The start record is
                            ' therefore written once per matching batch, not once per BabelFile.
                            If bExportoBabel Then
                                'Starrecord to file
                                If iFiletype = BabelFiles.FileType.SG_FakturaHistorikFil_Aq Then
                                    sLine = "Miderel Finance AS, org.nr. 987 664 398"
                                    oFile.WriteLine(sLine)
                                    sLine = "Åpen post liste"
                                    oFile.WriteLine(sLine)
                                    sLine = "Kunde " & sClientNo & " " & oPayment.I_Name
                                    oFile.WriteLine(sLine)
                                    ' Str puts a leading space before a non-negative number, which
                                    ' Trim removes.
                                    sLine = "Periode per " & Trim(Str(oBabelFile.Period))
                                    oFile.WriteLine(sLine)
                                    sLine = "Dato for datauttrekk: " & oPayment.VoucherNo
                                    oFile.WriteLine(sLine)
                                    sLine = "Produksjonsdato: " & VB6.Format(Date.Today, "dd.mm.yyyy")
                                    oFile.WriteLine(sLine)
                                    ' Write one empty line to file:
                                    sLine = ""
                                    oFile.WriteLine(sLine)
                                    ' Write Columnheaders:
                                    sLine = "Debitornr" & sDelimeter & _
                                            "Org nr." & sDelimeter & _
                                            "Navn" & sDelimeter & _
                                            "Dok.nr" & sDelimeter & _
                                            "Dok.dato" & sDelimeter & _
                                            "Ff-dato" & sDelimeter & _
                                            "Siste purredato" & sDelimeter & _
                                            "Ink.dato" & sDelimeter & _
                                            "Purrestatus" & sDelimeter & _
                                            "Fin.kode" & sDelimeter & _
                                            "Selgernr fakt" & sDelimeter & _
                                            "Fakt.beløp" & sDelimeter & _
                                            "Restbeløp" & sDelimeter & _
                                            "Engasjementsnr"

                                    ' These 14 headings line up with the row layout used when
                                    ' Special is SG_REVISJON_OPENITEMS.
                                    oFile.WriteLine(sLine)

                                End If
                                ' Leaves the scan after the first match, because its only job is
                                ' to decide whether to write the start record.
                                Exit For
                            End If
                        Next oPayment
                        If bExportoBabel Then

                            ' Second pass over the same batch, now writing every selected payment
                            ' rather than stopping at the first.
                            For Each oPayment In oBatch.Payments

                                bExportIt = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportIt = True
                                    Else
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportIt = True
                                                End If
                                            Else
                                                bExportIt = True
                                            End If
                                        End If
                                    End If
                                End If

                                ' OmitExport lets a payment that passes the selection test still
                                ' be held back. Payments with other pay codes are neither written
                                ' nor marked as exported.
                                If bExportIt And Not oPayment.OmitExport Then
                                    ' Export items with paycode 705
                                    If oPayment.PayCode = "705" Then
                                        i = i + 1

                                        sLine = "" 'Debitornr
                                        ' Only the first invoice of the payment is read, here and
                                        ' for the invoice number and both amounts. A payment with
                                        ' no invoices therefore raises an error, which ends the
                                        ' whole export through Catch.
                                        sLine = sLine & sTextDelimeter & oPayment.Invoices.Item(1).CustomerNo & sTextDelimeter & sDelimeter
                                        ' The revision layout adds the organisation number as the
                                        ' second column. It drops ExtraD1, ExtraD5, REF_Bank1 and
                                        ' REF_Own from the middle and moves REF_Own to the end.
                                        ' That gives 14 columns against 16 otherwise.
                                        If oBabelFile.Special = "SG_REVISJON_OPENITEMS" Then
                                            sLine = sLine & sTextDelimeter & oPayment.e_OrgNo & sTextDelimeter & sDelimeter
                                        End If
                                        sLine = sLine & sTextDelimeter & Trim(oPayment.E_Name) & sTextDelimeter & sDelimeter
                                        sLine = sLine & sTextDelimeter & oPayment.Invoices.Item(1).InvoiceNo & sTextDelimeter & sDelimeter
                                        If oBabelFile.Special <> "SG_REVISJON_OPENITEMS" Then
                                            sLine = sLine & sTextDelimeter & oPayment.ExtraD1 & sTextDelimeter & sDelimeter
                                        End If
                                        ' Dates are yyyymmdd strings compared as text, so only
                                        ' dates after 2007-01-01 are printed. An empty value or an
                                        ' earlier date leaves the field empty but keeps its
                                        ' delimiter, so the columns stay aligned. For example,
                                        ' "20080315" prints as 15.03.2008 in the revision layout
                                        ' and 080315 otherwise.
                                        If oPayment.DATE_Payment > "20070101" Then
                                            If oBabelFile.Special = "SG_REVISJON_OPENITEMS" Then
                                                sLine = sLine & sTextDelimeter & VB6.Format(StringToDate(oPayment.DATE_Payment), "DD.MM.YYYY") & sTextDelimeter & sDelimeter
                                            Else
                                                sLine = sLine & sTextDelimeter & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYMMDD") & sTextDelimeter & sDelimeter
                                            End If
                                        Else
                                            sLine = sLine & sTextDelimeter & sTextDelimeter & sDelimeter
                                        End If
                                        ' Same rule as the payment date, applied to the due-date
                                        ' column.
                                        If oPayment.DATE_Value > "20070101" Then
                                            If oBabelFile.Special = "SG_REVISJON_OPENITEMS" Then
                                                sLine = sLine & sTextDelimeter & VB6.Format(StringToDate(oPayment.DATE_Value), "DD.MM.YYYY") & sTextDelimeter & sDelimeter
                                            Else
                                                sLine = sLine & sTextDelimeter & VB6.Format(StringToDate(oPayment.DATE_Value), "YYMMDD") & sTextDelimeter & sDelimeter
                                            End If
                                        Else
                                            sLine = sLine & sTextDelimeter & sTextDelimeter & sDelimeter
                                        End If
                                        ' Same rule again, for the column under the
                                        ' last-reminder-date heading.
                                        If oPayment.ERA_Date > "20070101" Then
                                            If oBabelFile.Special = "SG_REVISJON_OPENITEMS" Then
                                                sLine = sLine & sTextDelimeter & VB6.Format(StringToDate(oPayment.ERA_Date), "DD.MM.YYYY") & sTextDelimeter & sDelimeter
                                            Else
                                                sLine = sLine & sTextDelimeter & VB6.Format(StringToDate(oPayment.ERA_Date), "YYMMDD") & sTextDelimeter & sDelimeter
                                            End If
                                        Else
                                            sLine = sLine & sTextDelimeter & sTextDelimeter & sDelimeter
                                        End If
                                        ' Same rule again, for the column under the
                                        ' collection-date heading.
                                        If oPayment.ExtraD2 > "20070101" Then
                                            If oBabelFile.Special = "SG_REVISJON_OPENITEMS" Then
                                                sLine = sLine & sTextDelimeter & VB6.Format(StringToDate(oPayment.ExtraD2), "DD.MM.YYYY") & sTextDelimeter & sDelimeter
                                            Else
                                                sLine = sLine & sTextDelimeter & VB6.Format(StringToDate(oPayment.ExtraD2), "YYMMDD") & sTextDelimeter & sDelimeter
                                            End If
                                        Else
                                            sLine = sLine & sTextDelimeter & sTextDelimeter & sDelimeter
                                        End If

                                        ' These fields are copied as they stand, with no trimming
                                        ' or reformatting.
                                        sLine = sLine & sTextDelimeter & oPayment.ExtraD3 & sTextDelimeter & sDelimeter
                                        sLine = sLine & sTextDelimeter & oPayment.ExtraD4 & sTextDelimeter & sDelimeter
                                        If oBabelFile.Special <> "SG_REVISJON_OPENITEMS" Then
                                            sLine = sLine & sTextDelimeter & oPayment.ExtraD5 & sTextDelimeter & sDelimeter
                                        End If
                                        If oBabelFile.Special <> "SG_REVISJON_OPENITEMS" Then
                                            sLine = sLine & sTextDelimeter & oPayment.REF_Bank1 & sTextDelimeter & sDelimeter
                                        End If
                                        sLine = sLine & sTextDelimeter & oPayment.REF_Bank2 & sTextDelimeter & sDelimeter

                                        If oBabelFile.Special <> "SG_REVISJON_OPENITEMS" Then
                                            sLine = sLine & sTextDelimeter & oPayment.REF_Own & sTextDelimeter & sDelimeter
                                        End If
                                        ' Amounts are stored in hundredths. For example, 123456
                                        ' becomes 1234.56 and is then written with
                                        ' sDecimalSeparator as the decimal mark. The amount fields
                                        ' are never wrapped in the text delimiter.
                                        sLine = sLine & Replace(VB6.Format((oPayment.Invoices.Item(1).MON_InvoiceAmount / 100), "#####.00"), ",", sDecimalSeparator) & sDelimeter
                                        ' No delimiter follows the remaining amount. The
                                        ' non-revision row therefore ends here, while the revision
                                        ' layout appends its last column below.
                                        sLine = sLine & Replace(VB6.Format((oPayment.Invoices.Item(1).MON_TransferredAmount / 100), "#####.00"), ",", sDecimalSeparator)

                                        ' The revision layout ends with REF_Own followed by a
                                        ' trailing delimiter.
                                        If oBabelFile.Special = "SG_REVISJON_OPENITEMS" Then
                                            sLine = sLine & sDelimeter & sTextDelimeter & oPayment.REF_Own & sTextDelimeter & sDelimeter
                                        End If

                                        ' Replace wrong signs with "?":
                                        For i = 1 To Len(sLine)
                                            If i > Len(sLine) Then
                                                Exit For
                                            End If
                                            If Asc(Mid(sLine, i, 1)) = 63 Then
                                                sLine = Mid(sLine, 1, i - 1) & "?" & Mid(sLine, i + 1)
                                            End If
                                        Next i

                                        ' Written as soon as the line is built; the payment is
                                        ' flagged as exported right after.
                                        oFile.WriteLine(sLine)

                                        ' Mark payment as exported:
                                        oPayment.Exported = True

                                    End If

                                End If
                            Next oPayment

                        End If 'If bExportoBabel Then
                    Next oBatch
                End If 'If bExportoBabel Then
            Next oBabelFile

        Catch ex As Exception

            ' Wraps the error with the function name, the current payment and the output file
            ' name.
            Throw New Payment.PaymentException("Function: WriteQuaneRia_FakturaHistorikkKunde" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Runs on success and on failure, so the text stream is closed even when the exception
            ' is rethrown.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try


        ' Reached only when no exception left the Try block.
        WriteQuaneRia_FakturaHistorikkKunde = True

    End Function

End Module
