' Two readers for the partial Payment class: one for semicolon-delimited Excel rows and one for
' text-file lines. Each reads payer, recipient, account and currency fields from the row already
' held in sImportLineBuffer, so the caller must load that row before calling. Each reader then
' adds invoices to oInvoices and returns the buffer left after reading. The Excel reader reads its
' next row through oXLWSheet. The text reader reads through oFile.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports valdeNia.BabelFiles
Partial Public Class Payment

    ''' <summary>
    ''' Takes the row in sImportLineBuffer as one complete EUR payment and attaches a single
    ''' invoice. Before returning, it moves the buffer past blank rows.
    ''' </summary>
    Private Function ReadCyroraExcelXLS() As String

        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim nCounter As Long
        Dim bNewInvoiceAdded As Boolean = False
        Dim bFileEnded, bCreateNewFilenameOut, bFileSplitted As Boolean
        bFileEnded = False
        bCreateNewFilenameOut = False
        bFileSplitted = False


        sFormatType = "CyroraExcelXLS"
        sPayCode = "150"

        sI_Account = oCargo.I_Account
        dDate_Payment = DateSerial(Year(Now), Month(Now), DateAndTime.Day(Now))
        ' Column 1 fills both the name (cut to 20 characters) and the own reference (cut to 16),
        ' so both start with the same text.
        sE_Name = Left(Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "")), 20)
        sE_Adr1 = Left(Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 16, "", "", "")), 35)
        ' Zip and city from columns 5 and 6 are read only when not in supplier mode, because
        ' supplier mode reads column 6 as the invoice's unique id.
        If oCargo.Temp <> "SupplierPayments" Then
            sE_Zip = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 5, "", "", ""))
            sE_City = Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 6, "", "", ""))
        End If
        sREF_Own = Left(Trim(vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "")), 16)

        sMON_TransferCurrency = "EUR"
        sMON_InvoiceCurrency = "EUR"
        sMON_AccountCurrency = "EUR"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100
        ' The amount in column 7 is parsed with the current culture and rounded to two decimals
        ' before the conversion. For example, 12.3456 becomes 12.35 and is then turned back into a
        ' string.
        Dim s As String = vb_Utils.xDelim(sImportLineBuffer, ";", 7, "", "", "")
        Dim d As Double = CType(s, Double)
        d = Math.Round(d, 2)
        s = CStr(d)
        nMON_InvoiceAmount = vb_Utils.ConvertToAmount(s, ".", ",", True, False)
        sPayType = "D"
        ' Dashes and spaces are removed first, and then only digits are kept.
        sE_Account = Replace(Replace(vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", ""), "-", ""), " ", "")
        sE_Account = bb_utils.CheckForValidCharacters(sE_Account, False, True, False, True, "0123456789", False, "", False)
        sPayCode = "150"
        sBANK_SWIFTCode = vb_Utils.xDelim(sImportLineBuffer, ";", 4, "", "", "")

        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        ' For supplier payments, a filled column 6 becomes the unique id and pay code 301.
        ' Otherwise a "Cyrora" free text is added and the pay code stays 150.
        If oCargo.Temp = "SupplierPayments" Then
            oInvoice.Unique_Id = vb_Utils.xDelim(sImportLineBuffer, ";", 6, "", "", "")
            If vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                oFreeText = oInvoice.Freetexts.Add("")
                oFreeText.Text = "Cyrora"
                sPayCode = "150"
            Else
                sPayCode = "301"
            End If
        Else
            oFreeText = oInvoice.Freetexts.Add("")
            oFreeText.Text = "Cyrora"
        End If
        nCounter = 0

        ' Reads rows while columns 1 and 3 are both empty. The counter stops this after 101
        ' further reads, so a blank tail cannot loop forever.
        sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 17, 99999999)
        Do While vb_Utils.EmptyString(vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "")) And vb_Utils.EmptyString(vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", ""))
            nCounter = nCounter + 1
            sImportLineBuffer = ReadRecords.ReadLineFromExcel(oXLWSheet, 17, 99999999)
            If nCounter > 100 Then
                Exit Do
            End If
        Loop

        bNewInvoiceAdded = True
        bCreateNewFilenameOut = False
        If bNewInvoiceAdded Then
            If bProfileInUse Then
                iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        If bCreateNewFilenameOut Then
            oInvoice = oInvoices.Add("")
            oInvoice.objXLSheet = oXLWSheet
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
            bFileSplitted = True
        End If

        'Temp make sure we get the whole amount included
        nMON_InvoiceAmount = 0
        AddInvoiceAmountOnPayment()
        ' Returns the first row that has column 1 or column 3 filled, or the last row read once
        ' the counter stops.
        ReadCyroraExcelXLS = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Builds one NOK payment from the current text line. The loop body imports at most one
    ''' invoice, because bGoOn is set after the import and makes the next pass exit.
    ''' </summary>
    Private Function ReadIxvaLio() As String
        Dim oInvoice As Invoice
        Dim bNewInvoiceAdded As Boolean = False
        Dim bFileEnded As Boolean = False
        Dim bCreateNewFilenameOut As Boolean
        Dim sPostNo As String
        Dim bPostNo As Boolean
        Dim bGoOn As Boolean
        Dim bx As Boolean

        bGoOn = False
        Do While True
            bNewInvoiceAdded = False
            bCreateNewFilenameOut = False
            If Not bGoOn Then
                sI_Account = vb_Utils.xDelim(sImportLineBuffer, ";", 6, "", "", "")
                sPostNo = vb_Utils.xDelim(sImportLineBuffer, ";", 17, "", "", "")
                ' Column 17 is read as day, month and year in the form dd.mm.yyyy: the first two
                ' characters give the day, characters 4–5 the month, and the last four the year. A
                ' value in another layout makes the CInt calls throw.
                dDate_Payment = DateSerial(CInt(Right(sPostNo, 4)), CInt(Mid(sPostNo, 4, 2)), CInt(Left(sPostNo, 2)))
                sFormatType = "IxvaLio"

                sPayType = "D"
                sE_Name = vb_Utils.xDelim(sImportLineBuffer, ";", 10, "", "", "")
                sE_Adr1 = vb_Utils.xDelim(sImportLineBuffer, ";", 11, "", "", "")
                sE_Zip = vb_Utils.xDelim(sImportLineBuffer, ";", 12, "", "", "")
                sE_City = vb_Utils.xDelim(sImportLineBuffer, ";", 13, "", "", "")
                sE_Account = Replace(vb_Utils.xDelim(sImportLineBuffer, ";", 15, "", "", ""), " ", "")

                sMON_TransferCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"
                sMON_AccountCurrency = "NOK"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                bx = False
                ' A 10-digit numeric account is first checked with a leading zero added, and it
                ' keeps that zero if the check passes. Other numeric lengths are checked as they
                ' are. A non-numeric account never passes.
                If IsNumeric(sE_Account) Then
                    If Len(sE_Account) = 10 Then
                        If vb_Utils.CheckAccountNoNOR("0" & sE_Account) Then
                            sE_Account = "0" & sE_Account
                            bx = True
                        Else
                            bx = False
                        End If
                    Else
                        bx = vb_Utils.CheckAccountNoNOR(sE_Account)
                    End If
                End If

                ' Any account that failed validation is replaced by a fixed account value.
                If Not bx Then
                    sE_Account = "00000000019"
                End If

                bPostNo = False
                If IsNumeric(sE_Zip) Then
                    bPostNo = True
                End If
                ' A 3-digit zip is accepted only when the city starts with "OSL", and it is padded
                ' to four digits: "150" with city "Oslo" becomes "0150". A zip of any other length
                ' that is not four is rejected. A 4-character zip must be numeric.
                If Len(sE_Zip) <> 4 Then
                    If Len(sE_Zip) = 3 And UCase(Left(sE_City, 3)) = "OSL" Then
                        sE_Zip = "0" & sE_Zip
                        bPostNo = True
                    Else
                        bPostNo = False
                    End If
                Else
                    bPostNo = IsNumeric(sE_Zip)
                End If

                ' A rejected zip shows a message box naming the recipient and the zip, and then
                ' stops the import.
                If Not bPostNo Then
                    Call MsgBox("Feil i mottakers postnummer!" & vbCrLf & "Navn:      " & sE_Name & vbCrLf & "Postnr.:    " & sE_Zip & vbCrLf & vbCrLf & "Pelnovik avbrytes!", MsgBoxStyle.OkOnly, "Feil postnummer")
                    bFileEnded = True
                End If

                bNewInvoiceAdded = True
                bCreateNewFilenameOut = True

                ' The rest of the file is skipped, and "ERROR" is returned as the buffer instead
                ' of a data line.
                If bFileEnded Then
                    Do Until oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
            Else
                Exit Do
            End If

            If bNewInvoiceAdded Then
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bCreateNewFilenameOut Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' The invoice's Import receives the current line and returns the buffer it leaves.
                ' The payment's amount is then taken from the imported invoice.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                nMON_InvoiceAmount = oInvoice.MON_InvoiceAmount
                bGoOn = True
            End If

            ' The loop exits here only when the stream is exhausted and the returned buffer is
            ' empty. In every other case, the next pass exits through bGoOn.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If
        Loop

        ReadIxvaLio = sImportLineBuffer

    End Function

End Class
