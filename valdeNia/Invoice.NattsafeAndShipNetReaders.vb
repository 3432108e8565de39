' Each function maps the fields of the current import line in sImportLineBuffer onto this invoice
' for one import format. It fills fields such as the invoice amount, own reference, invoice number
' and state bank code and text, and adds free-text lines through oFreetexts.Add. Most functions
' then read the next line with a format-specific ReadRecords reader on oFile and return it. When
' ConvertToAmount returns "ERROR", the buffer becomes "ERROR" and no further line is read.
' ReadSecuritasNattsafe returns the line it was given, so its caller has to advance the file.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Scripting
Partial Public Class Invoice

#Region "Finalize importspesific"

    Private Function ReadSecuritasNattsafe() As String
        Dim oFreetext As Freetext
        With Me
            ' With Option Strict Off, the field text, with its dots removed, is compared with 0 as
            ' a number. For example, "0.00" becomes "000", which equals 0, so no line is added,
            ' while "1.250" becomes "1250" and adds one. The same test guards the five blocks that
            ' follow.
            If Replace(xDelim(sImportLineBuffer, ";", 9), ".", "") <> 0 Then
                oFreetext = oFreetexts.Add()
                ' Each line is field 3, a dash, field 6 and a label, followed by the amount
                ' formatted with thousands grouping and two decimals and right-aligned in 12
                ' characters.
                oFreetext.Text = xDelim(.sImportLineBuffer, ";", 3) & "-" & xDelim(.sImportLineBuffer, ";", 6) & "-Totalt pose :" & PadLeft(VB6.Format(xDelim(.sImportLineBuffer, ";", 9), "##,##0.00"), 12, " ")
            End If
            If Replace(xDelim(sImportLineBuffer, ";", 11), ".", "") <> 0 Then
                oFreetext = oFreetexts.Add()
                oFreetext.Text = xDelim(.sImportLineBuffer, ";", 3) & "-" & xDelim(.sImportLineBuffer, ";", 6) & "-Mynt            :" & PadLeft(VB6.Format(xDelim(.sImportLineBuffer, ";", 11), "##,##0.00"), 12, " ")
            End If
            If Replace(xDelim(sImportLineBuffer, ";", 12), ".", "") <> 0 Then
                oFreetext = oFreetexts.Add()
                oFreetext.Text = xDelim(.sImportLineBuffer, ";", 3) & "-" & xDelim(.sImportLineBuffer, ";", 6) & "-Sedler        :" & PadLeft(VB6.Format(xDelim(.sImportLineBuffer, ";", 12), "##,##0.00"), 12, " ")
            End If
            If Replace(xDelim(sImportLineBuffer, ";", 13), ".", "") <> 0 Then
                oFreetext = oFreetexts.Add()
                oFreetext.Text = xDelim(.sImportLineBuffer, ";", 3) & "-" & xDelim(.sImportLineBuffer, ";", 6) & "-Sjekker       :" & PadLeft(VB6.Format(xDelim(.sImportLineBuffer, ";", 13), "##,##0.00"), 12, " ")
            End If
            If Replace(xDelim(sImportLineBuffer, ";", 14), ".", "") <> 0 Then
                oFreetext = oFreetexts.Add()
                oFreetext.Text = xDelim(.sImportLineBuffer, ";", 3) & "-" & xDelim(.sImportLineBuffer, ";", 6) & "-Annet       :" & PadLeft(VB6.Format(xDelim(.sImportLineBuffer, ";", 14), "##,##0.00"), 12, " ")
            End If
            ' Field 10 is checked after fields 11 to 14, so its "Differanse" line is added after
            ' the other amount lines.
            If Replace(xDelim(sImportLineBuffer, ";", 10), ".", "") <> 0 Then
                oFreetext = oFreetexts.Add()
                oFreetext.Text = xDelim(.sImportLineBuffer, ";", 3) & "-" & xDelim(.sImportLineBuffer, ";", 6) & "-Differanse  :" & PadLeft(VB6.Format(xDelim(.sImportLineBuffer, ";", 10), "##,##0.00"), 12, " ")
            End If
        End With

        ' The buffer is returned unchanged because no next record is read here.
        Return sImportLineBuffer
    End Function
    Private Function ReadSRI_Access() As String
        Dim oFreetext As Freetext
        Dim sFreetext As String

        With Me
            ' Commas are removed before Val because Val stops at the first character it cannot
            ' parse and always takes "." as the decimal point. For example, "1,234.50" becomes
            ' "1234.50", which gives 1234.5.
            .nMON_InvoiceAmount = Val(Replace(xDelim(sImportLineBuffer, ";", 11), ",", ""))
            bAmountSetInvoice = True
            sFreetext = xDelim(sImportLineBuffer, ";", 12, """")
            .sSTATEBANK_Code = xDelim(sImportLineBuffer, ";", 20)
            ' The state bank text is cut to at most 60 characters.
            .sSTATEBANK_Text = Left(xDelim(sImportLineBuffer, ";", 21, """"), 60)

            oFreetext = oFreetexts.Add()
            ' Padding and then cutting always gives exactly 40 characters: shorter text is filled
            ' with spaces and longer text is truncated.
            oFreetext.Text = Left(PadRight(sFreetext, 40, " "), 40)
        End With
        ' The next line comes from the reader for this format, and the caller receives it as the
        ' new buffer.
        sImportLineBuffer = ReadRecords.ReadSRI_AccessRecord(oFile)
        Return sImportLineBuffer
    End Function

    Private Function ReadCompuware() As String

        Dim oFreetext As Freetext
        Dim sFreetext As String
        Dim sTempMONAmount As String

        With Me
            sTempMONAmount = ConvertToAmount(xDelim(.sImportLineBuffer, ",", 2), "", ".,", True)
            If sTempMONAmount = "ERROR" Then
                ' On a conversion failure the amount and free text stay unset, and the caller gets
                ' "ERROR" instead of a record.
                sImportLineBuffer = "ERROR"
            Else
                nMON_InvoiceAmount = Val(sTempMONAmount)
                bAmountSetInvoice = True
                sFreetext = xDelim(.sImportLineBuffer, ",", 1)
                oFreetext = oFreetexts.Add()
                oFreetext.Text = Left(PadRight(sFreetext, 40, " "), 40)
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)
            End If
        End With

        Return sImportLineBuffer
    End Function
    Private Function ReadSeaTruck() As String

        Dim oFreetext As Freetext
        Dim sBOName As String
        Dim sAdresse As String
        Dim sTempMONAmount As String

        With Me
            ' "$" is removed from field 27 before conversion, with "," and "." passed as the
            ' separator arguments.
            sTempMONAmount = ConvertToAmount(Replace(xDelim(.sImportLineBuffer, ",", 27, """"), "$", ""), ",", ".", True)
            If sTempMONAmount = "ERROR" Then
                sImportLineBuffer = "ERROR"
            Else

                nMON_InvoiceAmount = Val(sTempMONAmount)
                bAmountSetInvoice = True
                sBOName = xDelim(.sImportLineBuffer, ",", 2, """")
                sAdresse = xDelim(.sImportLineBuffer, ",", 24, """")

                Me.sInvoiceNo = xDelim(.sImportLineBuffer, ",", 24, """")

                ' Empty fields add no free text, so this format adds zero, one or two lines.
                If Len(sBOName) > 0 Then
                    oFreetext = oFreetexts.Add()
                    oFreetext.Text = Left(PadRight(sBOName, 40, " "), 40)
                End If

                If Len(sAdresse) > 0 Then
                    oFreetext = oFreetexts.Add()
                    oFreetext.Text = Left(PadRight(sAdresse, 40, " "), 40)

                End If

                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile)

            End If

        End With

        ReadSeaTruck = sImportLineBuffer

    End Function
    Private Function ReadMiderelUnitel() As String

        Dim oFreetext As Freetext
        Dim sTempMONAmount As String
        Dim cX As Short

        With Me
            sTempMONAmount = ConvertToAmount(Replace(xDelim(.sImportLineBuffer, ",", 33, """"), "$", ""), ",", ".", True)
            If sTempMONAmount = "ERROR" Then
                sImportLineBuffer = "ERROR"
            Else
                nMON_InvoiceAmount = Val(sTempMONAmount)
                bAmountSetInvoice = True
                ' Only fields 23 to 26 and 53 to 90 that are non-blank after trimming become free
                ' text. They are padded to 40 characters but, unlike the other formats, not cut at
                ' 40.
                For cX = 23 To 26
                    If Len(Trim(xDelim(.sImportLineBuffer, ",", cX, """"))) > 0 Then
                        oFreetext = oFreetexts.Add()
                        oFreetext.Text = PadRight(Trim(xDelim(.sImportLineBuffer, ",", cX, """")), 40, " ")

                    End If
                Next
                '53-90
                For cX = 53 To 90
                    If Len(Trim(xDelim(.sImportLineBuffer, ",", cX, """"))) > 0 Then
                        oFreetext = oFreetexts.Add()
                        oFreetext.Text = PadRight(Trim(xDelim(.sImportLineBuffer, ",", cX, """")), 40, " ")
                    End If
                Next

                'Siste sida i invoice -
                '5 = Invoice
                '44 = Debitnote
                '46 = Creditnote
                Me.sREF_Own = xDelim(.sImportLineBuffer, ",", 38, """")
                ' A cash payment, PayCode "203", with an empty own reference gets "-", so sREF_Own
                ' is not left empty in that case.
                If EmptyString(Me.sREF_Own) And oCargo.PayCode = "203" Then
                    ' Cash
                    Me.sREF_Own = "-"
                End If
                ' The unique id is set only when field 2 is 5, 44 or 46, and it joins the trimmed
                ' fields 45 and 46. For example, "12" and "345" give "12345". For any other type,
                ' sUnique_Id keeps its earlier value.
                If Trim(xDelim(.sImportLineBuffer, ",", 2, """")) = "5" Or Trim(xDelim(.sImportLineBuffer, ",", 2, """")) = "44" Or Trim(xDelim(.sImportLineBuffer, ",", 2, """")) = "46" Then
                    Me.sUnique_Id = Trim(xDelim(.sImportLineBuffer, ",", 45, """")) & Trim(xDelim(.sImportLineBuffer, ",", 46, """"))
                End If
                Me.sSTATEBANK_Code = Trim(xDelim(.sImportLineBuffer, ",", 41, """"))
                Me.sSTATEBANK_Text = Trim(xDelim(.sImportLineBuffer, ",", 42, """"))
                ' The date is stored as trimmed text, without conversion.
                Me.sSTATEBANK_DATE = Trim(xDelim(.sImportLineBuffer, ",", 35, """"))
                sImportLineBuffer = ReadRecords.ReadMiderelUnitelRecord(oFile)
            End If
        End With
        ReadMiderelUnitel = sImportLineBuffer

    End Function
    Private Function ReadShipNet() As String

        Dim sFreetext As String
        Dim oFreetext As Freetext
        Dim sTempMONAmount As String

        With Me
            ' ShipNet amounts are converted with "," as the separator argument, unlike the "."
            ' used for SeaTruck and MiderelUnitel.
            sTempMONAmount = ConvertToAmount(Replace(xDelim(.sImportLineBuffer, ";", 47), "$", ""), "", ",", True)
            If sTempMONAmount = "ERROR" Then
                sImportLineBuffer = "ERROR"
            Else
                nMON_InvoiceAmount = Val(sTempMONAmount)
                bAmountSetInvoice = True
                ' The transferred amount is set only when field 49 is non-empty. If that
                ' conversion fails, nMON_TransferredAmount keeps its value and the line is still
                ' accepted.
                If xDelim(.sImportLineBuffer, ";", 49) <> "" Then
                    sTempMONAmount = ConvertToAmount(Replace(xDelim(.sImportLineBuffer, ";", 49), "$", ""), "", ",", True)
                    If sTempMONAmount <> "ERROR" Then
                        nMON_TransferredAmount = Val(sTempMONAmount)
                    End If
                End If
                sFreetext = xDelim(.sImportLineBuffer, ";", 66)
                ' Field 66 is split into 40-character free-text lines. For example, 95 characters
                ' give lines of 40, 40 and 15. Mid returns an empty string once the text is used
                ' up, which ends the loop.
                Do While Len(sFreetext) > 0
                    If Len(sFreetext) > 0 Then
                        oFreetext = oFreetexts.Add()
                        oFreetext.Text = Left(sFreetext, 40)
                    End If
                    sFreetext = Mid(sFreetext, 41)
                Loop
                Me.sREF_Own = xDelim(.sImportLineBuffer, ";", 7)
                Me.sInvoiceNo = xDelim(.sImportLineBuffer, ";", 63)
                Me.sCustomerNo = xDelim(.sImportLineBuffer, ";", 65)
                Me.sUnique_Id = Trim(xDelim(.sImportLineBuffer, ";", 36))
                Me.sSTATEBANK_Code = Trim(xDelim(.sImportLineBuffer, ";", 41))
                Me.sSTATEBANK_Text = Trim(xDelim(.sImportLineBuffer, ";", 42))

                ' Every ShipNet invoice that converts successfully gets status code "00".
                Me.sStatusCode = "00"

                ' The next line is read only after all fields have been taken from the current
                ' buffer, because this assignment overwrites it.
                sImportLineBuffer = ReadRecords.ReadShipNetRecord(oFile)

            End If


        End With

        ReadShipNet = sImportLineBuffer

    End Function


#End Region

End Class
