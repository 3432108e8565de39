' Two Payment readers each turn the current line in sImportLineBuffer into payment fields and an
' Invoice, then read the next record from oFile and return it as the new look-ahead line. Each one
' handles a fixed-position layout and a delimited layout (semicolon, comma or tab, with quoted
' fields), and picks between them by counting separators in the line. The first reader takes
' amounts, dates and references from a payment record. The second takes name, address and account
' data from a customer record. Both depend on shared class state set before the call:
' sImportLineBuffer, oFile, oProfile, oInvoices and oCargo.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Public Class Payment
	
	
	'********* START PROPERTY SETTINGS ***********************
	'Set Property values

	'********* END PROPERTY SETTINGS ***********************

#Region "Aksepter / oppgjør fra SG Finans Factoring"
    ''' <summary>
    ''' Parses one payment line into this Payment's fields and one new Invoice, then returns the
    ''' next line read from the file, which the caller keeps as its buffer.
    ''' </summary>
    Private Function ReadQuaneRiaFactoring() As String
        Dim bAccountFound As Boolean
        Dim sString As String
        Dim bOverwriteRedim As Boolean
        Dim bReturnValue As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim sTmpA As String
        Dim sTmp As String
        Dim bDivisionFound As Boolean
        Dim oClient As Client

        bReturnValue = False
        ' The loop runs exactly once, because the unconditional Exit Do at its end always ends it.
        Do While True
            bOverwriteRedim = False
            bAccountFound = False
            bReturnValue = True
            ' The fixed layout is chosen only when the whole line has fewer than 5 semicolons and
            ' fewer than 5 tabs, and its first 45 characters have fewer than 5 commas. For
            ' example, a line with 2 semicolons, no tabs and 3 commas near its start is parsed by
            ' position.
            If (Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) < 5 And Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, vbTab, "")) < 5) And (Len(Left(sImportLineBuffer, 45)) - Len(Replace(Left(sImportLineBuffer, 45), ",", "")) < 5) Then 'Fast format
                ' A first character of 9, 8 or 2 gives pay code 709, and any other character gives
                ' 701. The code that follows negates amounts for 709.
                If Mid(sImportLineBuffer, 1, 1) = "9" Or Mid(sImportLineBuffer, 1, 1) = "8" Or Mid(sImportLineBuffer, 1, 1) = "2" Then
                    sPayCode = "709"
                Else
                    sPayCode = "701"
                End If
                ' The four characters at positions 2 to 5 are padded to seven characters, so
                ' "0123" becomes "0000123".
                sVB_ClientNo = "000" & Mid(sImportLineBuffer, 2, 4)
                sI_Account = sVB_ClientNo
                sTmp = Mid(sImportLineBuffer, 23, 6)
                If Not EmptyString(sTmp) Then
                    ' Six date characters prefixed with "20" give an eight-character string. A
                    ' blank field makes the payment date today.
                    dDate_Payment = StringToDate("20" & Mid(sImportLineBuffer, 23, 6))
                Else
                    dDate_Payment = System.DateTime.Today
                End If
                sTmp = Mid(sImportLineBuffer, 29, 6)
                If Not EmptyString(sTmp) Then
                    dDATE_Value = StringToDate("20" & Mid(sImportLineBuffer, 29, 6))
                Else
                    ' A blank value date takes the payment date.
                    dDATE_Value = dDate_Payment
                End If
                ' Val reads leading digits, so "00000012500" gives 12500. For 709 that becomes
                ' -12500. Here the sign is flipped unconditionally, even when the value is already
                ' negative.
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 35, 11))
                If sPayCode = "709" Then
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If

                sExtraD1 = Mid(sImportLineBuffer, 99, 4)
                sExtraD2 = Mid(sImportLineBuffer, 103, 7)
                sMON_InvoiceCurrency = UCase(Mid(sImportLineBuffer, 110, 3))
                If EmptyString(sMON_InvoiceCurrency) Then
                    sMON_InvoiceCurrency = "NOK"
                End If
                sMON_TransferCurrency = sMON_InvoiceCurrency
                nMON_TransferredAmount = Val(Mid(sImportLineBuffer, 113, 11))
                If sPayCode = "709" Then
                    nMON_TransferredAmount = nMON_TransferredAmount * -1
                End If
                ' A zero or blank transferred amount falls back to the invoice amount.
                If nMON_TransferredAmount = 0 Then
                    nMON_TransferredAmount = nMON_InvoiceAmount
                End If
            Else
                ' A line counts as delimited by a separator only when it has more than 5 of it.
                ' Semicolon is checked before comma, and tab is the fallback. A line with exactly
                ' 5 semicolons and 5 or fewer commas is therefore split on tabs.
                If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) > 5 Then
                    sTmpA = ";"
                ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", "")) > 5 Then
                    sTmpA = ","
                Else
                    sTmpA = vbTab
                End If

                ' Field 1 is the record type, and it is read with quotes (Chr 34) removed.
                If xDelim(sImportLineBuffer, sTmpA, 1, Chr(34), "", "") = "9" Or xDelim(sImportLineBuffer, sTmpA, 1, Chr(34), "", "") = "8" Or xDelim(sImportLineBuffer, sTmpA, 1, Chr(34), "", "") = "2" Then
                    sPayCode = "709"
                Else
                    sPayCode = "701"
                End If
                ' Only the last four characters of field 2 are kept before padding to seven.
                sVB_ClientNo = "000" & Right(xDelim(sImportLineBuffer, sTmpA, 2, Chr(34), "", ""), 4)

                If sVB_ClientNo = "0001376" Or sVB_ClientNo = "0003846" Or sVB_ClientNo = "0003874" Or sVB_ClientNo = "0003048" Then
                    ' For these four clients, every quoted "6B" value is blanked before any later
                    ' field is read, so such a field comes back empty.
                    sImportLineBuffer = Replace(sImportLineBuffer, Chr(34) & "6B" & Chr(34), Chr(34) & Chr(34))
                End If
                ' sI_Account keeps its earlier value if that value is one of the four listed
                ' client numbers. Otherwise it follows the new client number.
                If sI_Account <> "0001376" And sI_Account <> "0003846" And sI_Account <> "0003874" And sI_Account <> "0003048" Then
                    sI_Account = sVB_ClientNo
                End If

                sTmp = xDelim(sImportLineBuffer, sTmpA, 5, Chr(34), "", "")
                ' A six-character date gets the century prefix. Any other length is passed to
                ' StringToDate as it is.
                If Len(sTmp) = 6 Then
                    dDate_Payment = StringToDate("20" & sTmp)
                Else
                    dDate_Payment = StringToDate(sTmp)
                End If

                sTmp = xDelim(sImportLineBuffer, sTmpA, 6, Chr(34), "", "")
                If Len(sTmp) = 6 Then
                    dDATE_Value = StringToDate("20" & sTmp)
                Else
                    dDATE_Value = StringToDate(sTmp)
                End If

                nMON_InvoiceAmount = Val(xDelim(sImportLineBuffer, sTmpA, 7, Chr(34), "", ""))
                If sPayCode = "709" Then
                    ' In delimited lines only positive amounts are negated, so an amount already
                    ' written as negative keeps its sign.
                    If nMON_InvoiceAmount > 0 Then
                        nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                    End If
                End If

                sExtraD1 = xDelim(sImportLineBuffer, sTmpA, 11, Chr(34), "", "")
                sExtraD2 = xDelim(sImportLineBuffer, sTmpA, 12, Chr(34), "", "")
                sMON_InvoiceCurrency = UCase(xDelim(sImportLineBuffer, sTmpA, 13, Chr(34), "", ""))
                If EmptyString(sMON_InvoiceCurrency) Then
                    sMON_InvoiceCurrency = "NOK"
                End If
                sMON_TransferCurrency = sMON_InvoiceCurrency
                If sVB_ClientNo = "0000068" Then
                    ' For client 0000068 the amount text goes through ConvertFromAmountToString
                    ' and is scaled by 100. After that the invoice amount is overwritten with the
                    ' same value.
                    nMON_TransferredAmount = Val(ConvertFromAmountToString(xDelim(sImportLineBuffer, sTmpA, 14, Chr(34), "", ""), "", "")) * 100
                Else
                    nMON_TransferredAmount = Val(xDelim(sImportLineBuffer, sTmpA, 14, Chr(34), "", ""))
                End If
                If sPayCode = "709" Then
                    If nMON_TransferredAmount > 0 Then
                        nMON_TransferredAmount = nMON_TransferredAmount * -1
                    End If
                End If
                If sVB_ClientNo = "0000068" Then
                    nMON_InvoiceAmount = nMON_TransferredAmount
                End If
            End If

            sStatusCode = "02"

            ' Both flags are forced true, so every line parsed here produces an invoice and
            ' triggers a read of the next record.
            bAccountFound = True
            bOverwriteRedim = True

            If bReturnValue Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If 'If bProfileInUse Then
            End If

            If bOverwriteRedim Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile

                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                bDivisionFound = False
                ' If any client in the file setup chosen by iFilenameOut_ID has one of these three
                ' division markers, the invoice's own reference is left blank.
                For Each oClient In oProfile.FileSetups(iFilenameOut_ID).Clients
                    If UCase(oClient.Division) = "FJERNREFERANSE" Or UCase(oClient.Division) = "INGENREFERANSE" Or UCase(oClient.Division) = "FJERNFAKTURAREFERANSE" Then
                        bDivisionFound = True
                        Exit For
                    End If
                Next

                ' Customerinfo
                If EmptyString(sTmpA) Then
                    oInvoice.CustomerNo = Mid(sImportLineBuffer, 6, 9)
                    oInvoice.InvoiceNo = Mid(sImportLineBuffer, 15, 8)
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                    oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                    If Not bDivisionFound Then
                        If sPayCode = "709" Then
                            ' Pay code 709 takes an eight-character reference, and other codes
                            ' take five characters at the same start.
                            oInvoice.REF_Own = Mid(sImportLineBuffer, 46, 8)
                        Else
                            oInvoice.REF_Own = Mid(sImportLineBuffer, 46, 5)
                        End If
                    Else
                        oInvoice.REF_Own = ""
                    End If
                    oFreetext = oInvoice.Freetexts.Add("")
                    ' The 40 characters at position 59 become the invoice's single free-text line.
                    oFreetext.Text = Mid(sImportLineBuffer, 59, 40)
                Else
                    oInvoice.CustomerNo = xDelim(sImportLineBuffer, sTmpA, 3, Chr(34), "", "")
                    oInvoice.InvoiceNo = xDelim(sImportLineBuffer, sTmpA, 4, Chr(34), "", "")
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                    oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                    If Not bDivisionFound Then
                        oInvoice.REF_Own = xDelim(sImportLineBuffer, sTmpA, 8, Chr(34), "", "")
                    Else
                        oInvoice.REF_Own = ""
                    End If
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = xDelim(sImportLineBuffer, sTmpA, 10, Chr(34), "", "")
                End If
                oInvoice.ImportFormat = iImportFormat
                bOverwriteRedim = True
                bReturnValue = True
            End If

            If bAccountFound Then
                'Read the next record, save in buffer
                If oCargo.LastPayment_ID > 0 Then
                    sImportLineBuffer = ReadRecords.ReadQuaneRiaFactoringRecord(oFile, sVB_ClientNo, False, oCargo.LastPayment_ID)
                Else
                    sImportLineBuffer = ReadRecords.ReadQuaneRiaFactoringRecord(oFile, sVB_ClientNo, False, 0)
                End If
            End If

            Exit Do
        Loop

        ' The caller gets the line that was just read ahead, not the line that was parsed.
        ReadQuaneRiaFactoring = sImportLineBuffer

    End Function
#End Region

#Region "Kunderecord fra SG Finans Factoring"
    ''' <summary>
    ''' Parses customer lines into the payer fields of this Payment and sets the customer number on
    ''' its invoice. Reading continues until a line yields a customer number, and the last line read
    ''' is returned for the caller to buffer.
    ''' </summary>
    Private Function ReadQuaneRiaCustomerFile() As String
        Dim bAccountFound As Boolean
        Dim sString As String
        Dim bOverwrite As Boolean
        Dim bReturnValue As Boolean
        Dim oInvoice As Invoice
        Dim sTmpA As String
        Dim sDivider As String
        Dim sTmp As String

        bOverwrite = False
        Do While True
            bAccountFound = False
            bOverwrite = False
            bReturnValue = True
            ' This format test uses a threshold of 8 and counts commas over the whole line. A
            ' delimited customer line therefore needs at least 8 of one separator.
            If (Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) < 8 And Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, vbTab, "")) < 8) And (Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", "")) < 8) Then 'Fast format
                ' In the fixed layout the client number comes from positions 6 to 9, and the
                ' customer number comes from the nine characters after it at position 10.
                sVB_ClientNo = "000" & Mid(sImportLineBuffer, 6, 4)
                sI_Account = sVB_ClientNo
                sE_OrgNo = Mid(sImportLineBuffer, 19, 11)
                sE_Name = Mid(sImportLineBuffer, 30, 35)
                ' The name is the 35-character field joined directly to the following 20-character
                ' field, with no separator.
                sE_Name = sE_Name & Mid(sImportLineBuffer, 65, 20)
                sE_Adr1 = Mid(sImportLineBuffer, 85, 30)
                sE_Zip = Mid(sImportLineBuffer, 115, 4)
                sE_City = Mid(sImportLineBuffer, 119, 23)
                sNOTI_NotificationAttention = Mid(sImportLineBuffer, 142, 20)
                sNOTI_NotificationIdent = Mid(sImportLineBuffer, 162, 12)
                sE_Adr2 = Mid(sImportLineBuffer, 174, 20)
                sE_CountryCode = Mid(sImportLineBuffer, 194, 2)
                sI_CountryCode = Mid(sImportLineBuffer, 196, 3)
                sE_Account = Mid(sImportLineBuffer, 199, 11)
                sExtraD3 = Mid(sImportLineBuffer, 210, 4)
                sE_Adr3 = Mid(sImportLineBuffer, 214, 35)

                sTmp = Mid(sImportLineBuffer, 249, 3)
                ' The currencies are replaced only when the field is non-blank. Otherwise they
                ' keep whatever values this Payment already held.
                If Not EmptyString(sTmp) Then
                    sMON_InvoiceCurrency = Mid(sImportLineBuffer, 249, 3)
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                End If
            Else



                If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) > 6 Then
                    sDivider = ";"
                ElseIf Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ",", "")) > 6 Then
                    sDivider = ","
                Else
                    sDivider = vbTab
                End If

                ' In delimited customer lines the client number is in field 3, and field 4 holds
                ' the customer number.
                sVB_ClientNo = "000" & Right(xDelim(sImportLineBuffer, sDivider, 3, Chr(34), "", ""), 4)
                sI_Account = sVB_ClientNo
                If sVB_ClientNo = "0001376" Or sVB_ClientNo = "0003846" Or sVB_ClientNo = "0003874" Or sVB_ClientNo = "0003048" Then
                    sImportLineBuffer = Replace(sImportLineBuffer, Chr(34) & "6B" & Chr(34), Chr(34) & Chr(34))
                End If
                If sI_Account <> "0001376" And sI_Account <> "0003846" And sI_Account <> "0003874" And sI_Account <> "0003048" Then
                    sI_Account = sVB_ClientNo
                End If
                sE_OrgNo = xDelim(sImportLineBuffer, sDivider, 5, Chr(34), "", "")

                sE_Name = xDelim(sImportLineBuffer, sDivider, 6, Chr(34), "", "")
                sE_Name = sE_Name & xDelim(sImportLineBuffer, sDivider, 7, Chr(34), "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, sDivider, 8, Chr(34), "", "")
                sE_Zip = xDelim(sImportLineBuffer, sDivider, 9, Chr(34), "", "")
                sE_City = xDelim(sImportLineBuffer, sDivider, 10, Chr(34), "", "")
                sNOTI_NotificationAttention = xDelim(sImportLineBuffer, sDivider, 11, Chr(34), "", "")
                sNOTI_NotificationIdent = xDelim(sImportLineBuffer, sDivider, 12, Chr(34), "", "")
                sE_Adr2 = xDelim(sImportLineBuffer, sDivider, 13, Chr(34), "", "")
                sE_CountryCode = xDelim(sImportLineBuffer, sDivider, 14, Chr(34), "", "")
                sI_CountryCode = xDelim(sImportLineBuffer, sDivider, 15, Chr(34), "", "")
                sE_Account = xDelim(sImportLineBuffer, sDivider, 16, Chr(34), "", "")
                sExtraD3 = xDelim(sImportLineBuffer, sDivider, 17, Chr(34), "", "")
                sE_Adr3 = xDelim(sImportLineBuffer, sDivider, 18, Chr(34), "", "")
                sTmp = xDelim(sImportLineBuffer, sDivider, 19, Chr(34), "", "")
                If Not EmptyString(sTmp) Then
                    sMON_InvoiceCurrency = xDelim(sImportLineBuffer, sDivider, 19, Chr(34), "", "")
                    sMON_TransferCurrency = sMON_InvoiceCurrency
                End If

            End If

            ' With Option Strict Off, the numeric 710 is stored as the text "710".
            sPayCode = 710

            bAccountFound = True
            bOverwrite = True

            If bReturnValue Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If 'If bProfileInUse Then
            End If

            If bOverwrite Then
                ' An invoice is created only while the collection is empty, so repeated passes
                ' update the same invoice instead of adding new ones.
                If oInvoices.Count = 0 Then
                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                End If

                'Customerinfo
                If EmptyString(sDivider) Then
                    ' sDivider is set only in the delimited branch, so an empty value means the
                    ' line was parsed by position.
                    oInvoice.CustomerNo = Mid(sImportLineBuffer, 10, 9)
                Else
                    oInvoice.CustomerNo = xDelim(sImportLineBuffer, sDivider, 4, Chr(34), "", "")
                End If
                bOverwrite = True
                bReturnValue = True
            End If

            ' At end of stream the buffer is cleared before leaving, so the caller receives an
            ' empty line and can treat it as no further records.
            If oFile.AtEndOfStream Then
                sImportLineBuffer = ""
                Exit Do
            End If

            If bAccountFound Then
                sImportLineBuffer = ReadRecords.ReadQuaneRiaCustomerRecord(oFile, sVB_ClientNo, False)
            End If

            ' The next line is parsed in another pass while the invoice has no customer number or
            ' the client number is not seven characters. Otherwise the loop ends and that line is
            ' kept as the look-ahead.
            If EmptyString((oInvoice.CustomerNo)) Or Not Len(sVB_ClientNo) = 7 Then
                bAccountFound = bAccountFound
            Else
                Exit Do
            End If
        Loop

        ReadQuaneRiaCustomerFile = sImportLineBuffer

    End Function
#End Region

End Class
