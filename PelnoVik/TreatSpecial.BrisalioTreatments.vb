' Assigns client numbers and accounts to payments from invoice data, and remaps batch enterprise
' and branch fields using a three-column mapping sheet read from BrisalioDivisjon.xls in the
' application's Mapping folder. Both functions walk the same nesting of files, batches, payments
' and invoices and change the objects in place. The second function must finish reading the
' workbook into the sMappingDiv array and close Excel before its batch loop, because the loop only
' consults that array. Each function returns True when it completes and False when an error sends
' it to its handler.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports System.IO
Imports System.Reflection

Partial Module TreatSpecial

    ''' <summary>
    ''' Each invoice overwrites its payment's VB_ClientNo and I_Account, so the last invoice in a
    ''' payment decides the result; a payment whose "1041" debit invoice is followed by a credit
    ''' invoice ends up as client "99".
    ''' </summary>
    Public Function TreatBrisalioGroup(ByVal oBabelFiles As BabelFiles) As Boolean


        ' An error stops the walk and returns False, but payments already processed keep their new
        ' values.
        On Error GoTo errBrisalio

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    For Each oInvoice In oPayment.Invoices
                        ' Only strictly negative amounts take this branch; a zero amount is
                        ' handled as a debit.
                        If oInvoice.MON_InvoiceAmount < 0 Then
                            'Typically credits
                            oPayment.VB_ClientNo = "99"
                            oPayment.I_Account = "99999999999"
                        Else
                            'Debet amounts
                            Select Case Left(Trim$(oInvoice.Unique_Id), 3)
                                ' The match uses the first three characters of the trimmed
                                ' Unique_Id; " 1052233 " gives "105" and so client "10". An id
                                ' shorter than three characters gives a shorter prefix that
                                ' matches none of these cases.
                                Case "104", "105"
                                    oPayment.VB_ClientNo = "10"
                                    oPayment.I_Account = "15031929730"

                                Case "114", "115"
                                    oPayment.VB_ClientNo = "11"
                                    oPayment.I_Account = "15031929730"

                                Case "124", "125"
                                    oPayment.VB_ClientNo = "12"
                                    oPayment.I_Account = "15031929730"

                                Case "144", "145"
                                    oPayment.VB_ClientNo = "14"
                                    oPayment.I_Account = "15031580118"

                                Case "154", "155"
                                    oPayment.VB_ClientNo = "15"
                                    oPayment.I_Account = "15031580118"

                                Case "204", "205"
                                    oPayment.VB_ClientNo = "20"
                                    oPayment.I_Account = "15031580118"

                                Case "454", "455"
                                    oPayment.VB_ClientNo = "45"
                                    oPayment.I_Account = "15031580118"

                                Case "704", "705"
                                    oPayment.VB_ClientNo = "70"
                                    oPayment.I_Account = "15031929722"

                                Case Else
                                    ' Prefixes outside the first list are checked against a second
                                    ' list, e.g. "2405" gives "240" and client "00".
                                    Select Case Left(Trim$(oInvoice.Unique_Id), 3)

                                        Case "220"
                                            oPayment.VB_ClientNo = "20"
                                            oPayment.I_Account = "60030635879"
                                        Case "240"
                                            oPayment.VB_ClientNo = "00"
                                            oPayment.I_Account = "60030635879"
                                        Case "241"
                                            oPayment.VB_ClientNo = "01"
                                            oPayment.I_Account = "60030635879"
                                        Case "242"
                                            oPayment.VB_ClientNo = "02"
                                            oPayment.I_Account = "60030635879"
                                        Case "243"
                                            oPayment.VB_ClientNo = "03"
                                            oPayment.I_Account = "60030635879"
                                        Case "244"
                                            oPayment.VB_ClientNo = "04"
                                            oPayment.I_Account = "60030635879"
                                        Case "221"
                                            oPayment.VB_ClientNo = "21"
                                            oPayment.I_Account = "60030635879"
                                        Case Else
                                            ' Only the first two characters are tested here, so
                                            ' "5123" gives client "11"; every other id, including
                                            ' an empty one, falls through to "99".
                                            If Left(Trim$(oInvoice.Unique_Id), 2) = "51" Then
                                                ' 08.01.2020 - added prefix 51
                                                oPayment.VB_ClientNo = "11"
                                                oPayment.I_Account = "60030635526"
                                            Else
                                                'No client
                                                oPayment.VB_ClientNo = "99"
                                                oPayment.I_Account = "99999999999"
                                            End If

                                    End Select

                            End Select

                        End If
                    Next oInvoice
                Next oPayment
            Next oBatch
        Next oBabelFile

        ' Returning here keeps normal completion from running into the error label.
        Return True

errBrisalio:

        Return False

    End Function

    ''' <summary>
    ''' Returns False without changing anything when the workbook is missing, because Exit Function
    ''' leaves the Boolean at its default.
    ''' </summary>
    Public Function TreatBrisalioRemittering(ByVal oBabelFiles As BabelFiles) As Boolean
        ' Fix: Konsern i feltet, divisjon i to spes.felt
        Dim sMappingDiv(,) As String
        Dim iCounter As Long
        Dim iArrayPosition As Long
        Dim sSearchString As String
        Dim iEmptyLines As Long
        Dim sTrace As String
        Dim oXLapp As Microsoft.Office.Interop.Excel.Application
        Dim oWB As Microsoft.Office.Interop.Excel.Workbook
        Dim oSheet As Microsoft.Office.Interop.Excel.Worksheet

        On Error GoTo errBrisalio

        ' Check existence of Ergodivisjon.xls in Mapping underdir:
        If Dir$(My.Application.Info.DirectoryPath & "\Mapping\BrisalioDivisjon.xls") = vbNullString Then
            MsgBox("AVBRYTER" & vbCrLf & "Finner ikke filen " & My.Application.Info.DirectoryPath & "\Mapping\BrisalioDivisjon.xls")
            Exit Function
        Else
            ' Wonderful file exists, do a lot of readings from ExcelSheet
            sTrace = "Klar for å åpne Excel divisjonsfil"
            oXLapp = New Microsoft.Office.Interop.Excel.Application
            'Excel variable XLApp is the Excel.application
            oXLapp.DisplayAlerts = False
            ' The third argument opens the workbook read-only, and suppressed alerts keep Excel
            ' from showing prompts.
            oWB = oXLapp.Workbooks.Open(vb_Utils.getlongpath(My.Application.Info.DirectoryPath & "\Mapping\BrisalioDivisjon.xls"), Missing.Value, True)
            oSheet = oWB.Worksheets(1)
            sTrace = "Etter åpning av divisjonsfil"
            ' Find out how many rows we have to go through in MappingFile
            With oXLapp
                ' The counter is incremented before the first read, so reading starts at row 2 and
                ' row 1 is skipped.
                iCounter = 1
                iEmptyLines = 0
                Do
                    iCounter = iCounter + 1
                    ' The array gains a column for every row read, blank rows included, so blank
                    ' rows leave Nothing entries that the lookups later skip.
                    If vb_Utils.Array_IsEmpty(sMappingDiv) Then
                        ReDim sMappingDiv(2, 0)
                    Else
                        ReDim Preserve sMappingDiv(2, UBound(sMappingDiv, 2) + 1)
                    End If

                    ' Blank rows are counted cumulatively, not consecutively. If rows 2 to 10 are
                    ' filled and all later rows are blank, the loop stops after row 31 with array
                    ' columns 0 to 29.
                    If oSheet.Cells(iCounter, 1).Value <> Nothing Then
                        'MappingDiv from Excel Last + 1
                        sMappingDiv(0, UBound(sMappingDiv, 2)) = oSheet.Cells(iCounter, 1).Value
                        sMappingDiv(1, UBound(sMappingDiv, 2)) = oSheet.Cells(iCounter, 2).Value
                        sMappingDiv(2, UBound(sMappingDiv, 2)) = oSheet.Cells(iCounter, 3).Value
                    Else
                        iEmptyLines = iEmptyLines + 1
                    End If
                    If iEmptyLines > 20 Then
                        Exit Do
                    End If
                Loop

            End With

            'QUIT EXCEL
            sTrace = "Etter gjennomgang, før lukking av  Excel divisjonsfil"
            ' Excel objects are released sheet first, then workbook, then application, and each is
            ' set to Nothing so the error handler does not close them a second time.
            oSheet = Nothing
            Call oWB.Close()
            oWB = Nothing
            oXLapp.Quit()
            oXLapp = Nothing
            sTrace = "Etter lukking av Excel divisjonsfil"


        End If

        'Do the remitting
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                ' Val treats "" or "0" as 0. For those batches I_EnterpriseNo is matched against
                ' column 1; otherwise the trimmed I_Branch is matched against column 2 in the
                ' reverse direction. Only the first matching row is used, and a batch with no
                ' match keeps its values.
                If Val(oBatch.StatusCode) < 1 Then
                    'if verify is done, I_EnterpriseNo contains ClientNo
                    sSearchString = oBatch.I_EnterpriseNo
                    For iArrayPosition = 0 To UBound(sMappingDiv, 2)
                        If sMappingDiv(0, iArrayPosition) IsNot Nothing AndAlso sMappingDiv(0, iArrayPosition) = sSearchString Then
                            'Found the wanted line in array
                            oBatch.I_EnterpriseNo = sMappingDiv(2, iArrayPosition)
                            oBatch.I_Branch = sMappingDiv(1, iArrayPosition)
                            For Each oPayment In oBatch.Payments
                                ' After the forward mapping, every payment in the batch receives
                                ' the column 2 value as its client number.
                                oPayment.VB_ClientNo = sMappingDiv(1, iArrayPosition)
                            Next oPayment
                            Exit For
                        End If
                    Next iArrayPosition
                Else
                    sSearchString = Trim$(oBatch.I_Branch)
                    For iArrayPosition = 0 To UBound(sMappingDiv, 2)
                        ' The Nothing test on column 1 skips the blank padding entries even though
                        ' the comparison is on column 2.
                        If sMappingDiv(0, iArrayPosition) IsNot Nothing AndAlso sMappingDiv(1, iArrayPosition) = sSearchString Then
                            'Found the wanted line in array
                            oBatch.I_EnterpriseNo = sMappingDiv(0, iArrayPosition)
                            ' The reverse mapping moves the key into I_EnterpriseNo and clears the
                            ' branch.
                            oBatch.I_Branch = ""
                            Exit For
                        End If
                    Next iArrayPosition

                End If
                'I_Branch = divisjon OR is verification has been done = clientNo
                'I_Enterprise No = konsern OR after verification = divisjon

                For Each oPayment In oBatch.Payments
                    ' Payments with status "00" keep their invoice references. For the others,
                    ' non-numeric values are blanked, so "INV12" becomes "" while "12345" stays.
                    If oPayment.StatusCode <> "00" Then
                        For Each oInvoice In oPayment.Invoices
                            'Clear InvoiceMatchingFields that Cognos uses, otherwise we get an error
                            ' 26.02.2019 - changed Ref_Own/invoiceno to "" from vbnullstring
                            If Not IsNumeric(oInvoice.REF_Own) Then
                                oInvoice.REF_Own = ""
                            End If
                            If Not IsNumeric(oInvoice.InvoiceNo) Then
                                oInvoice.InvoiceNo = ""
                            End If
                        Next oInvoice  ' invoice
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        Return True

' The handler checks for Nothing because an error can occur before the Excel objects exist or
' after they have been released.
errBrisalio:

        oSheet = Nothing
        If oWB IsNot Nothing Then oWB.Close(False)
        oWB = Nothing
        If oXLapp IsNot Nothing Then oXLapp.Quit()
        oXLapp = Nothing

        Return False

    End Function

End Module
