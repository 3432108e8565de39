' Turns one line of several bank and accounting export layouts, comma-separated or fixed-width,
' into the current Payment's fields and, for most layouts, an attached Invoice with freetext. Each
' reader takes its input from the shared sImportLineBuffer, fills class-level payment fields, adds
' invoices to oInvoices, and calls CheckAccountNo when a profile is in use. Three of the readers
' then read the next record from oFile, call AddInvoiceAmountOnPayment and return that next line,
' so the caller gets the line that follows this payment. Option Compare Text makes the string
' tests here, such as the CONTRA check, ignore case.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ' var used in more than one format:

    Private Function ReadObvoNex_Evriren() As String
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bExportoReturnVar As Boolean = False
        Dim sFreetext As String
        Dim bCreateInvoice As Boolean

        bCancel = False
        bCreateInvoice = False
        bExportoReturnVar = True
        sFormatType = "ObvoNex_UK"

        sImportLineBuffer = Trim(sImportLineBuffer)
        ' A line starting with twelve empty comma fields uses one column layout, read without
        ' quote handling; any other line uses a quoted layout, and is skipped when its name column
        ' holds CONTRA.
        If Left(sImportLineBuffer, 12) = ",,,,,,,,,,,," Then
            bExportoReturnVar = True
            sFormatType = "ObvoNex_Evriren"

            sPayType = "M"
            sPayCode = "200"
            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"
            sMON_AccountCurrency = "GBP"
            nMON_AccountExchRate = 100
            nMON_LocalExchRate = 100

            ' Field 33 feeds both the payee name, cut to 16 characters, and the full own
            ' reference.
            sBANK_BranchNo = Trim(xDelim(sImportLineBuffer, ",", 25, "", "", ""))
            sE_Account = Trim(xDelim(sImportLineBuffer, ",", 31, "", "", ""))
            sE_Name = Left$(Trim(xDelim(sImportLineBuffer, ",", 33, "", "", "")), 16)
            nMON_InvoiceAmount = ConvertToAmount(Trim(xDelim(sImportLineBuffer, ",", 17, "", "", "")), ",", ".", True, False)
            sFreetext = Trim(xDelim(sImportLineBuffer, ",", 19, "", "", ""))
            ' The date field is reordered so its last four, middle two and first two characters
            ' give year, month and day, e.g. 05032014 becomes 20140305 for StringToDate.
            dDate_Payment = StringToDate(Right(sFreetext, 4) & Mid(sFreetext, 3, 2) & Left(sFreetext, 2))
            sI_Account = Trim(xDelim(sImportLineBuffer, ",", 13, "", "", ""))
            sREF_Own = Trim(xDelim(sImportLineBuffer, ",", 33, "", "", ""))
            ' sFreetext first holds the date and is then reused for the text in field 37.
            sFreetext = Trim(xDelim(sImportLineBuffer, ",", 37, "", "", ""))


            bCreateInvoice = True

        Else
            ' Check if line is Contra.
            If xDelim(sImportLineBuffer, ",", 23, Chr(34), "", "") <> "CONTRA" Then
                bExportoReturnVar = True
                sFormatType = "ObvoNex_Evriren"

                sPayType = "M"
                sPayCode = "200"
                eBANK_BranchType = BabelFiles.BankBranchType.SortCode
                sMON_TransferCurrency = "GBP"
                sMON_InvoiceCurrency = "GBP"
                sMON_AccountCurrency = "GBP"
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100

                sBANK_BranchNo = Trim(xDelim(sImportLineBuffer, ",", 20, Chr(34), "", ""))
                sE_Account = Trim(xDelim(sImportLineBuffer, ",", 21, Chr(34), "", ""))
                ' In this layout field 23 is both the CONTRA marker and the payee name and
                ' reference.
                sE_Name = Left$(Trim(xDelim(sImportLineBuffer, ",", 23, Chr(34), "", "")), 16)
                nMON_InvoiceAmount = ConvertToAmount(Trim(xDelim(sImportLineBuffer, ",", 22, Chr(34), "", "")), ",", ".", True, False)
                sFreetext = Trim(xDelim(sImportLineBuffer, ",", 8, "", "", ""))
                ' Field 8 is read without quote handling, with day in characters 1-2 and a
                ' three-letter month in characters 4-6; e.g. 05-Mar-2014 gives 2014 &
                ' MonthFrom3Letters("Mar") & 05.
                dDate_Payment = StringToDate(Right(sFreetext, 4) & MonthFrom3Letters(Mid(sFreetext, 4, 3)) & Left(sFreetext, 2))
                sI_Account = Trim(xDelim(sImportLineBuffer, ",", 18, Chr(34), "", ""))
                sREF_Own = Trim(xDelim(sImportLineBuffer, ",", 23, Chr(34), "", ""))
                sFreetext = Trim(xDelim(sImportLineBuffer, ",", 17, Chr(34), "", ""))

                bCreateInvoice = True
            Else
                bCreateInvoice = False
            End If
        End If

        If bCreateInvoice Then

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.REF_Own = sREF_Own

            ' Points to an object in the Freetexts collection:
            oFreeText = oInvoice.Freetexts.Add("")
            ' Text longer than 40 characters spills into one second freetext holding the whole
            ' rest, e.g. 55 characters give 40 and 15.
            oFreeText.Text = Left(sFreetext, 40)
            ' Add 2nd freetext
            If Len(sFreetext) > 40 Then
                ' Points to an object in the Freetexts collection:
                oFreeText = oInvoice.Freetexts.Add("")
                oFreeText.Text = Mid(sFreetext, 41)
            End If

            If bExportoReturnVar Then
                If bProfileInUse Then
                    ' Only runs when a profile is in use; its result goes to iFilenameOut_ID.
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

        End If

        ' Check if we are at the end of file!
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = vbNullString
        End If

        ' Runs after the invoice has been added, so the payment amount includes it.
        AddInvoiceAmountOnPayment()
        ReadObvoNex_Evriren = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one fixed-width Sage report line into a payment with a single invoice, taking the own
    ''' account from oCargo and the payment date from today.
    ''' </summary>
    Private Function Read_SageReport() As String
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bExportoReturnVar As Boolean = False
        Dim bContinue As Boolean
        Dim bCreateInvoice As Boolean
        Dim bCreatePayment As Boolean
        Dim bCancelImport As Boolean

        ' The loop makes one pass only: bContinue is True on every path, so it leaves either at
        ' end of stream or right after reading the next line.
        Do
            bContinue = True

            bCreatePayment = True
            bCreateInvoice = True

            sPayType = "S"
            sPayCode = "150" ' 150: nettbank
            ' Fixed columns: sort code 1-8, account 11-18, name 26-50, reference 51-68, freetext
            ' 71-88, amount 101-110.
            sE_Name = Trim(Mid(sImportLineBuffer, 26, 25))
            sI_Account = oCargo.I_Account
            sFormatType = "SageReport"
            eBANK_BranchType = BabelFiles.BankBranchType.SortCode
            ' Hyphens are removed from the sort code, e.g. 12-34-56 becomes 123456.
            sBANK_BranchNo = Replace(Mid(sImportLineBuffer, 1, 8), "-", "")
            sE_Account = Mid(sImportLineBuffer, 11, 8)
            sREF_Own = Trim(Mid(sImportLineBuffer, 51, 18))
            ' DateSerial drops the time part, so the payment date is today's date and does not
            ' come from the line.
            dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))

            sMON_InvoiceCurrency = "GBP"
            ' Valuta
            nMON_InvoiceAmount = ConvertToAmount(Mid(sImportLineBuffer, 101, 10), "", ".", True, False)

            If bCancelImport Then 'If not ok, and user says stop
                ' Empty file
                Do While Not oFile.AtEndOfStream
                    oFile.SkipLine()
                Loop
                sImportLineBuffer = "ERROR"
                Exit Do
            End If

            If bCreatePayment Then
                If bProfileInUse Then
                    ' Uses sI_Account, which here holds the oCargo account set above.
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If

            End If

            If bCreateInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.REF_Own = sREF_Own

                ' Points to an object in the Freetexts collection:
                oFreeText = oInvoice.Freetexts.Add("")
                ' Freetext is read from the current line before the buffer is replaced below.
                oFreeText.Text = Trim(Mid(sImportLineBuffer, 71, 18))

                bExportoReturnVar = True

                bContinue = True

            End If

            ' At end of stream the buffer is left holding the current line.
            If oFile.AtEndOfStream Then
                Exit Do
            Else
                If bContinue Then
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                    Exit Do
                End If
            End If
        Loop

        AddInvoiceAmountOnPayment()
        Read_SageReport = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads one comma-separated line into a GBP payment with exactly one invoice: field 1 name, 2
    ''' sort code, 3 account, 4 amount, 5 freetext, 6 own account, 7 reference, 8 date.
    ''' </summary>
    Private Function ReadDaldeTra_UK() As String
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bExportoReturnVar As Boolean = False
        Dim bCreateInvoice As Boolean

        bCancel = False
        bCreateInvoice = False
        bExportoReturnVar = True
        sFormatType = "DaldeTra_UK"

        sImportLineBuffer = Trim(sImportLineBuffer)
        sI_Account = Trim(xDelim(sImportLineBuffer, ",", 6, "", "", "")) ' Customer number
        eBANK_BranchType = BabelFiles.BankBranchType.SortCode
        ' Hyphens are stripped, e.g. 12-34-56 becomes 123456.
        sBANK_BranchNo = Trim(Replace(xDelim(sImportLineBuffer, ",", 2, "", "", ""), "-", "")) ' Sort code
        sE_Account = Trim(xDelim(sImportLineBuffer, ",", 3, "", "", "")) ' Acc no
        nMON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 4, "", "", ""), "", ".", True, False)
        sE_Name = Trim(xDelim(sImportLineBuffer, ",", 1, "", "", ""))

        ' Field 8 is handed to StringToDate as it stands, without reordering.
        dDate_Payment = StringToDate(Trim(xDelim(sImportLineBuffer, ",", 8, "", "", "")))

        ' Short account numbers get leading zeros, e.g. 123456 becomes 00123456.
        sE_Account = PadLeft(sE_Account, 8, "0") ' Want 8 digits. New line 20140121
        sREF_Own = Trim(xDelim(sImportLineBuffer, ",", 7, "", "", "")) ' Invoice number

        sPayType = "M"
        sPayCode = "200"

        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"
        sMON_AccountCurrency = "GBP"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100

        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
        oInvoice.REF_Own = sREF_Own

        ' Points to an object in the Freetexts collection:
        oFreeText = oInvoice.Freetexts.Add("")
        oFreeText.Text = Trim(xDelim(sImportLineBuffer, ",", 5, "", "", ""))

        If bExportoReturnVar Then
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' Check if we are at the end of file!
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = vbNullString
        End If

        AddInvoiceAmountOnPayment()
        ReadDaldeTra_UK = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Reads one fixed-width line into payment fields only; unlike the other readers it adds no
    ''' invoice, keeps the amount at zero, does not call AddInvoiceAmountOnPayment and does not read
    ''' the next line.
    ''' </summary>
    Private Function ReadValrobex_Kontovask$()
        ' One payment per line
        Dim bExportoReturnVar As Boolean = False
        Dim bCreateInvoice As Boolean
        Dim oFreeText As Freetext
        Dim sValutadato As String

        bCancel = False
        bCreateInvoice = False
        bExportoReturnVar = True
        sFormatType = "Valrobex_Kontovask"

        nMON_InvoiceAmount = 0

        ' Characters at offsets 10-19 hold day, month and year with separators at 12 and 15; e.g.
        ' 05.03.2014 becomes 20140305.
        sValutadato = sImportLineBuffer.Substring(16, 4) & sImportLineBuffer.Substring(13, 2) & sImportLineBuffer.Substring(10, 2)
        dDate_Payment = StringToDate(sValutadato)
        sREF_Own = sImportLineBuffer.Substring(0, 10).Trim()
        ' Offsets are zero-based: org number 20-34 and account 35-45, trimmed.
        sE_OrgNo = sImportLineBuffer.Substring(20, 15).Trim()
        sE_Account = sImportLineBuffer.Substring(35, 11).Trim()
        ' Substring throws ArgumentOutOfRangeException if the line is shorter than 108 characters,
        ' since offset 100 plus 8 must fit.
        sREF_Bank2 = sImportLineBuffer.Substring(100, 8)
        ' The own account is always set to this constant for this format.
        sI_Account = "99999999999"

        sPayType = "D" ' Direktezahlung
        sPayCode = "150"

        sMON_TransferCurrency = "NOK"
        sMON_InvoiceCurrency = "NOK"
        sMON_AccountCurrency = "NOK"

        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100

        If bExportoReturnVar Then
            If bProfileInUse Then

                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' Returns the same line it was given, not the next one.
        Return sImportLineBuffer


    End Function




End Class
