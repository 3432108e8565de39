' Fills one Invoice from one imported item: a Vipps XML transaction node, a fixed-width record
' from a First Union ACH file, or a semicolon-delimited Mitavio Media row. The XML readers pull
' values from child elements by XPath, convert the amounts and add Freetext lines. The line
' readers work on the shared sImportLineBuffer and take fields from fixed columns or delimited
' positions. They then read the next record through ReadRecords and return it, so the caller can
' see where this invoice ends. oCargo carries batch-level state that these readers both read
' (Special, REF, FilenameIn) and set (RejectsExists). Option Compare Text makes every string
' comparison here case-insensitive, including the record tags and Special values.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting

Partial Public Class Invoice


    ''' <summary>
    ''' Returns True on success. Any exception is raised again through Err with
    ''' "Invoice.ReadVippsXML" as its source. Amounts are parsed with "." as the decimal separator.
    ''' </summary>
    Private Function ReadVippsXML(ByVal nodTransaction As System.Xml.XmlNode) As Boolean
        Dim bReturnValue As Boolean
        Dim oFreetext As Freetext
        Dim sTmp As String
        Dim sTmp2 As String

        Try

            bReturnValue = True

            ' transactionID:
            Me.sREF_Own = GetInnerText(nodTransaction, "child::*[name()='TransactionID']", Nothing)
            ' TransactionNetAmount:
            ' Sorter like ObviRix, under Special = SelbetraVipps
            If oCargo.Special = "SELBETRA_VIPPS" Then
                ' For SELBETRA_VIPPS the roles are swapped: the net amount becomes the invoice
                ' amount and the gross amount becomes the transferred amount.
                Me.nMON_InvoiceAmount = ConvertToAmount(GetInnerText(nodTransaction, "child::*[name()='TransactionNetAmount']", Nothing), "", ".", True, False)
                ' For SELBETRA_VIPPS the mapping is reversed: with net 95.00 and gross 100.00, the
                ' invoice amount comes from 95.00 and the transferred amount from 100.00.
                Me.nMON_TransferredAmount = ConvertToAmount(GetInnerText(nodTransaction, "child::*[name()='TransactionGrossAmount']", Nothing), "", ".", True, False)
            Else
                ' The default mapping: the net amount after the fee counts as transferred, and the
                ' gross amount counts as the invoice amount.
                Me.nMON_TransferredAmount = ConvertToAmount(GetInnerText(nodTransaction, "child::*[name()='TransactionNetAmount']", Nothing), "", ".", True, False)
                Me.nMON_InvoiceAmount = ConvertToAmount(GetInnerText(nodTransaction, "child::*[name()='TransactionGrossAmount']", Nothing), "", ".", True, False)
            End If
            ' TransactionFeeAmount
            Me.nMON_DiscountAmount = ConvertToAmount(GetInnerText(nodTransaction, "child::*[name()='TransactionFeeAmount']", Nothing), "", ".", True, False)

            ' OrderID - invoicenumber:
            If Not nodTransaction.SelectSingleNode("child::*[name()='OrderID']") Is Nothing Then
                ' OrderID is optional. When no such child exists, the transaction ID read above
                ' also serves as the invoice number.
                Me.sInvoiceNo = GetInnerText(nodTransaction, "child::*[name()='OrderID']", Nothing)
            Else
                Me.sInvoiceNo = Me.sREF_Own
            End If
            If oCargo.Special = "SELBETRA_VIPPS" Then
                ' Only these two Special values copy the invoice number into sUnique_Id. For any
                ' other value, sUnique_Id keeps whatever it held.
                Me.sUnique_Id = sInvoiceNo
            End If
            If oCargo.Special = "VALROBEX_VIPPS" Then
                Me.sUnique_Id = sInvoiceNo
            End If

            ' Freetext lines are added in a fixed order: the settlement reference from oCargo.REF,
            ' then the order ID, then the transaction ID only when it is not empty.
            oFreetext = oFreetexts.Add("")
            oFreetext.Text = "SettlementID: " & oCargo.REF
            oFreetext = oFreetexts.Add("")
            oFreetext.Text = "OrderID: " & Me.sInvoiceNo
            sTmp = Me.sREF_Own
            If Not EmptyString(sTmp) Then
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = "TransactionID: " & sTmp
            End If

            ' The amount line uses "," as the decimal separator and is added only when the
            ' transferred amount formats to a non-empty string. The words around the two amounts
            ' come from resource strings.
            sTmp2 = ConvertFromAmountToString(Me.nMON_TransferredAmount, "", ",")
            If Not EmptyString(sTmp2) Then
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = LRS(40143, Nothing, Nothing, Nothing) & " " & sTmp2 & " " & LRS(40144, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(Me.nMON_InvoiceAmount, "", ",")
            End If


            ReadVippsXML = bReturnValue

        Catch ex As Exception
            If Not nodTransaction Is Nothing Then
                nodTransaction = Nothing
            End If
            Err.Raise(Err.Number, "Invoice.ReadVippsXML", Err.Description)
        End Try

    End Function
    ''' <summary>
    ''' Reads the same Vipps fields through MSXML2 nodes using nodeTypedValue. It has no
    ''' Special-based swap of amounts and never sets sUnique_Id. It reports errors under the same
    ''' source name as ReadVippsXML.
    ''' </summary>
    Private Function _SLETT_ReadVippsXML(ByVal nodTransaction As MSXML2.IXMLDOMNode) As Boolean
        Dim bReturnValue As Boolean
        Dim oFreetext As Freetext
        Dim sTmp As String
        Dim sTmp2 As String

        Try

            bReturnValue = True

            ' transactionID:
            Me.sREF_Own = nodTransaction.selectSingleNode("child::*[name()='TransactionID']").nodeTypedValue
            ' TransactionNetAmount:
            Me.nMON_TransferredAmount = ConvertToAmount(nodTransaction.selectSingleNode("child::*[name()='TransactionNetAmount']").nodeTypedValue, "", ".", True, False)
            ' TransactionGrossAmount
            Me.nMON_InvoiceAmount = ConvertToAmount(nodTransaction.selectSingleNode("child::*[name()='TransactionGrossAmount']").nodeTypedValue, "", ".", True, False)
            ' TransactionFeeAmount
            Me.nMON_DiscountAmount = ConvertToAmount(nodTransaction.selectSingleNode("child::*[name()='TransactionFeeAmount']").nodeTypedValue, "", ".", True, False)

            ' OrderID - invoicenumber:
            If Not nodTransaction.selectSingleNode("child::*[name()='OrderID']") Is Nothing Then
                Me.sInvoiceNo = nodTransaction.selectSingleNode("child::*[name()='OrderID']").nodeTypedValue
            Else
                Me.sInvoiceNo = sREF_Own
            End If

            oFreetext = oFreetexts.Add("")
            oFreetext.Text = "SettlementID: " & oCargo.REF
            oFreetext = oFreetexts.Add("")
            oFreetext.Text = "OrderID: " & Me.sInvoiceNo
            sTmp = Me.sREF_Own
            If Not EmptyString(sTmp) Then
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = "TransactionID: " & sTmp
            End If

            sTmp2 = ConvertFromAmountToString(Me.nMON_TransferredAmount, "", ",")
            If Not EmptyString(sTmp2) Then
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = LRS(40143, Nothing, Nothing, Nothing) & " " & sTmp2 & " " & LRS(40144, Nothing, Nothing, Nothing) & " " & ConvertFromAmountToString(Me.nMON_InvoiceAmount, "", ",")
            End If


            _SLETT_ReadVippsXML = bReturnValue

        Catch ex As Exception
            If Not nodTransaction Is Nothing Then
                nodTransaction = Nothing
            End If
            Err.Raise(Err.Number, "Invoice.ReadVippsXML", Err.Description)
        End Try

    End Function
    ''' <summary>
    ''' Parses the record in sImportLineBuffer, choosing the branch by the 8-character tag at column
    ''' 41. Every field is a 1-based Mid$ slice. Only the branches that set bReadNext advance to the
    ''' next record. Otherwise the current line is returned unchanged.
    ''' </summary>
    Private Function ReadFirst_Union_ACH() As String
        Dim oFreetext As Freetext
        Dim bReadNext As Boolean


        If Mid$(sImportLineBuffer, 41, 8) = "BETFOR04" Then
            ' -Tagging av avregning
            sStatusCode = Mid$(sImportLineBuffer, 4, 2)
            ' Val reads "03" as 3, which flags the batch as having rejects. "02", "00" and
            ' non-numeric text give 2 or 0 and leave the flag unchanged.
            If Val(sStatusCode) > 2 Then
                oCargo.RejectsExists = True
            End If
            ' A 15-digit amount is followed by a sign character at column 166. Any value there
            ' other than "D" makes the amount negative, so "000000000012500" with "K" gives
            ' -12500.
            nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 151, 15))
            If Mid$(sImportLineBuffer, 166, 1) <> "D" Then
                nMON_InvoiceAmount = nMON_InvoiceAmount * -1
            End If
            bAmountSetInvoice = True
            ' The own reference is 35 characters from column 116, the invoice ID 6 characters from
            ' column 75, and the state bank code and text sit at columns 167 and 173.
            sREF_Own = Mid$(sImportLineBuffer, 116, 35)
            sInvoice_ID = Mid$(sImportLineBuffer, 75, 6)
            sSTATEBANK_Code = Trim(Mid$(sImportLineBuffer, 167, 6))
            sSTATEBANK_Text = Mid$(sImportLineBuffer, 173, 60)

            ' A non-blank 35-character text gets 5 spaces appended, which makes a 40-character
            ' Freetext line.
            If Trim(Mid$(sImportLineBuffer, 81, 35)) <> "" Then
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid$(sImportLineBuffer, 81, 35) & Space(5)
            End If

            bReadNext = True


        ElseIf Mid$(sImportLineBuffer, 41, 8) = "BETFOR21" Then

            ' -Tagging av innbetalinger
            If Mid$(sImportLineBuffer, 267, 1) = "E" Then
                ' -Tagging av innbetalinger
                sStatusCode = Mid$(sImportLineBuffer, 4, 2)
                ' A BETFOR21 record counts as a payment only when column 267 is "E". Other
                ' BETFOR21 lines leave bReadNext False, so the same line goes back to the caller.
                If Val(sStatusCode) > 2 Then
                    oCargo.RejectsExists = True
                End If
                ' This amount is taken from column 249 without any sign adjustment.
                nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 249, 15))
                bAmountSetInvoice = True
                bReadNext = True
            Else
                ' ADR-batchheader or -footer:
            End If


        ElseIf Mid$(sImportLineBuffer, 41, 8) = "BETFOR22" Then

            ' -Tagging av avregning
            sStatusCode = Mid$(sImportLineBuffer, 4, 2)
            ' Same reject rule as above: a status code that Val reads as greater than 2 sets
            ' RejectsExists.
            If Val(sStatusCode) > 2 Then
                oCargo.RejectsExists = True
            End If
            If Mid$(sImportLineBuffer, 137, 1) = "S" Then
                ' An "S" at column 137 sets bCancel. A later BETFOR99 trailer relies on this flag,
                ' so it must stay set across calls.
                bCancel = True
            End If
            sREF_Own = Mid$(sImportLineBuffer, 138, 35)
            ' 25.08.2022
            ' For nytt treparts nummer hos Union ACH
            sExtra1 = Mid$(sImportLineBuffer, 283, 10)

            ' Unlike BETFOR04 and BETFOR23, this amount at column 122 is always kept positive.
            sInvoice_ID = Mid$(sImportLineBuffer, 75, 6)

            nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 122, 15))
            bAmountSetInvoice = True

            bReadNext = True

        ElseIf Mid$(sImportLineBuffer, 41, 8) = "BETFOR23" Then

            ' -Tagging av avregning
            sStatusCode = Mid$(sImportLineBuffer, 4, 2)
            If Val(sStatusCode) > 2 Then
                oCargo.RejectsExists = True
            End If
            ' Same sign rule as BETFOR04, here with the sign character at column 273.
            nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 258, 15))
            If Mid$(sImportLineBuffer, 273, 1) <> "D" Then
                nMON_InvoiceAmount = nMON_InvoiceAmount * -1
            End If
            bAmountSetInvoice = True
            ' For at DoFreetext skal virke korrekt:
            sREF_Own = Mid$(sImportLineBuffer, 228, 30)
            sInvoice_ID = Mid$(sImportLineBuffer, 75, 6)

            ' The unique ID is the 27 characters starting at column 201, just before the reference
            ' at column 228.
            sUnique_Id = Mid$(sImportLineBuffer, 201, 27)

            ' Three 40-character text blocks at columns 81, 121 and 161 each become a Freetext
            ' line only when not blank.
            If Trim(Mid$(sImportLineBuffer, 81, 40)) <> "" Then
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid$(sImportLineBuffer, 81, 40)
            End If
            If Trim(Mid$(sImportLineBuffer, 121, 40)) <> "" Then
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid$(sImportLineBuffer, 121, 40)
            End If
            If Trim(Mid$(sImportLineBuffer, 161, 40)) <> "" Then
                oFreetext = oFreetexts.Add("")
                oFreetext.Text = Mid$(sImportLineBuffer, 161, 40)
            End If

            bReadNext = True


        ElseIf Mid$(sImportLineBuffer, 41, 8) = "BETFOR99" Then

            ' A BETFOR99 trailer is accepted only when bCancel is set. The buffer is not advanced,
            ' so the caller receives the trailer itself.
            If bCancel Then
                bReadNext = False

            Else
                Err.Raise(12004, , LRS(10010, "004", "", ""))
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-004", "", "", "", 0)
            End If
        Else

            ' Any tag other than the four record types and the trailer raises import error 12004.
            Err.Raise(12004, , LRS(10010, "004", "", ""))
            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-004", "", "", "", 0)
        End If

        If bReadNext Then
            ' Reads the next raw record from oFile, which becomes both the new buffer and the
            ' return value.
            sImportLineBuffer = ReadRecords.ReadFirst_Union_ACHRecord(oFile)
        End If

        ReadFirst_Union_ACH = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Takes the amount from semicolon field 8 and multiplies it by 100, so Val("12.5") gives 1250.
    ''' Val only accepts "." as a decimal point.
    ''' </summary>
    Private Function ReadMitavioMediaExcelFile() As String

        Dim oFreetext As Freetext
        Dim sTmp As String

        nMON_InvoiceAmount = Val(Trim(xDelim(sImportLineBuffer, ";", 8, "", "", ""))) * 100
        bAmountSetInvoice = True
        ' The message text comes from the profile file setup of the first FileSetup_ID. The
        ' placeholder is replaced, ignoring case, by field 9 of the row.
        sTmp = oProfile.FileSetups(resource.FileSetup_ID(0)).Message
        If InStr(1, sTmp, "#aksjeantall#", vbTextCompare) > 0 Then
            sTmp = Replace(sTmp, "#aksjeantall#", xDelim(sImportLineBuffer, ";", 9, "", "", ""), , , vbTextCompare)
        End If

        oFreetext = oFreetexts.Add("")
        ' The message is always split into two 40-character Freetext lines. It is padded to 80
        ' characters, so any text beyond 80 characters is dropped.
        oFreetext.Text = Left$(PadRight(sTmp, 40, " "), 40)
        oFreetext = oFreetexts.Add("")
        oFreetext.Text = Mid$(PadRight(sTmp, 80, " "), 41, 40)

        ' Advances to the next row and returns it to the caller.
        sImportLineBuffer = ReadRecords.ReadMitavioMediaExcelRecord(oFile)

        ReadMitavioMediaExcelFile = sImportLineBuffer

    End Function

End Class
