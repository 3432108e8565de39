' These readers on the partial Payment class each parse the record held in the shared
' sImportLineBuffer into this payment's fields, add one Invoice to oInvoices, and return the
' buffer holding whatever input comes next, so the caller passes it to the next reader call.
' ReadDTAUS works on a fixed-position record and its 29-character extension blocks, lets
' Invoice.Import consume part of the buffer, then cuts the buffer at the end of the record. The
' eCommerce and TeleService readers take one line, fetch the next line from oFile themselves, and
' return "ERROR" when an amount cannot be converted. When bProfileInUse is set, each reader
' finishes by storing CheckAccountNo's result in iFilenameOut_ID.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class Payment

    ''' <summary>
    ''' Parses one DTAUS payment record whose 256-character first block may be followed by further
    ''' 128-character blocks of extension entries, and returns the buffer after that record.
    ''' </summary>
    Private Function ReadDTAUS() As String

        'Reads the structure from a DTAUS format
        Dim bFirstNameIsPresent As Boolean = False
        Dim bSecondNameIsPresent As Boolean = False

        Dim oInvoice As Invoice
        ' The extension count comes from the record-length field in the first four characters,
        ' e.g. a length of 0245 gives (245 - 128 - 59) / 29 = 2 extensions.
        Dim iTransCount As Short = CShort((Val(Mid(sImportLineBuffer, 1, 4)) - 128.0# - 59.0#) / 29.0#) ' Number of location for next-block (handling iItemCounters)
        If iTransCount <> Int(iTransCount) Then
            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10023-020", "", "", "", 0)
        End If

        ' The derived count must match the two-digit extension count stored at positions 186-187;
        ' a mismatch raises import error 10023-020.
        If iTransCount <> Val(Mid(sImportLineBuffer, 186, 2)) Then
            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10023-020", "", "", "", 0)
        End If

        sBANK_I_SWIFTCode = Mid(sImportLineBuffer, 62, 8)
        eBANK_I_BranchType = BabelFiles.BankBranchType.Bankleitzahl

        ' Branch number, account and both names are read from fixed columns of the first 256
        ' characters, which is why the whole record must be in the buffer before this runs.
        sBANK_BranchNo = Mid(sImportLineBuffer, 14, 8)
        eBANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
        sE_Account = Mid(sImportLineBuffer, 22, 10)

        Dim sTransType As String = Mid(sImportLineBuffer, 45, 2)
        ' The first two characters of the five-character code at position 45 decide the pay type,
        ' and the full five characters go to bbSetPayCode.
        If sTransType = "53" OrElse sTransType = "54" Then
            sPayType = "S" 'salary
        Else
            sPayType = "D" 'Domestic payment
        End If
        sPayCode = bb_utils.bbSetPayCode(Mid(sImportLineBuffer, 45, 5), sPayType, "DTAUS", True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)

        ' A "1" at position 183 selects the EUR amount field at 80; any other value uses the DEM
        ' amount field at 51.
        If Mid(sImportLineBuffer, 183, 1) = "1" Then
            sMON_InvoiceCurrency = "EUR"
            nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 80, 11))
            bAmountSetInvoice = True
        Else
            sMON_InvoiceCurrency = "DEM"
            nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 51, 11))
            bAmountSetInvoice = True
        End If

        sI_Account = Mid(sImportLineBuffer, 70, 10)
        sE_Name = Trim(Mid(sImportLineBuffer, 94, 27))
        sI_Name = Trim(Mid(sImportLineBuffer, 129, 27))

        ' Running offset that carries extension positions past the filler at the end of each
        ' 128-character block.
        Dim iPeekInLinePosition As Short = 0
        For iCounter As Short = 1 To iTransCount
            ' Entry n starts at 188 + (n-1)*29 plus the offset: a two-character type then 27
            ' characters of text; type "02" is left for other processing, "01" and "03" extend the
            ' payee and remitter names once each, and any other type raises 10027-020.
            If Mid(sImportLineBuffer, 188 + ((iCounter - 1) * 29) + iPeekInLinePosition, 2) <> "02" Then
                If Mid(sImportLineBuffer, 188 + ((iCounter - 1) * 29) + iPeekInLinePosition, 2) = "01" Then
                    If bFirstNameIsPresent = False Then
                        sE_Name = sE_Name & Trim(Mid(sImportLineBuffer, 188 + ((iCounter - 1) * 29) + 2 + iPeekInLinePosition, 27))
                        bFirstNameIsPresent = True
                    Else
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10026-020", "'Name of remitee'", "", "", 0)
                    End If
                ElseIf Mid(sImportLineBuffer, 188 + ((iCounter - 1) * 29) + iPeekInLinePosition, 2) = "03" Then
                    If bSecondNameIsPresent = False Then
                        sI_Name = sI_Name & Trim(Mid(sImportLineBuffer, 188 + ((iCounter - 1) * 29) + 2 + iPeekInLinePosition, 27))
                        bSecondNameIsPresent = True
                    Else
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10026-020", "'Name of remitter'", "", "", 0)
                    End If
                Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10027-020", Mid(sImportLineBuffer, 188 + ((iCounter - 1) * 29) + iPeekInLinePosition, 2), "", "", 0)
                End If
            End If
            ' After entry 2 the offset grows by 11 and after entries 6, 10 and 14 by 12, so entry
            ' 3 starts at 257 and entry 7 at 385, the first positions of the second and third
            ' blocks, which each hold four entries.
            Select Case iCounter
                Case 1
                Case 2
                    iPeekInLinePosition = iPeekInLinePosition + 11
                Case 3
                Case 4
                Case 5
                Case 6
                    iPeekInLinePosition = iPeekInLinePosition + 12
                Case 7
                Case 8
                Case 9
                Case 10
                    iPeekInLinePosition = iPeekInLinePosition + 12
                Case 11
                Case 12
                Case 13
                Case 14
                    iPeekInLinePosition = iPeekInLinePosition + 12
                Case 15
            End Select

        Next iCounter

        ' Exactly one invoice is created per DTAUS record, and it shares this payment's file,
        ' profile and import format.
        oInvoice = oInvoices.Add("")
        oInvoice.objFile = oFile
        oInvoice.VB_Profile = oProfile
        oInvoice.ImportFormat = iImportFormat
        ' The buffer returned by Invoice.Import is what the block cut below is applied to.
        sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

        ' The cut matches the blocks the extensions occupy: up to 2 extensions fit in the first
        ' 256 characters, 3 to 6 add one block (cut at 385), and each further four add another
        ' 128.
        Select Case iTransCount
            Case Is < 3
                'One digit numbers of transactions
                sImportLineBuffer = Mid(sImportLineBuffer, 257)
            Case Is < 7
                'One digit numbers of transactions
                sImportLineBuffer = Mid(sImportLineBuffer, 385)
            Case Is < 11
                sImportLineBuffer = Mid(sImportLineBuffer, 513)
            Case Is < 15
                sImportLineBuffer = Mid(sImportLineBuffer, 641)
            Case Else
                sImportLineBuffer = Mid(sImportLineBuffer, 769)
        End Select

        ' The account check runs only after the account fields are set and only when a profile is
        ' active.
        If bProfileInUse Then
            iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
        End If

        ' The caller gets the input after this record, already trimmed.
        ReadDTAUS = sImportLineBuffer


    End Function
    ''' <summary>
    ''' Builds a payment from one semicolon-separated line: payee name and address in fields 1-4,
    ''' amount in field 5 and a single free text in field 6.
    ''' </summary>
    Private Function ReadeCommerce_Logistics() As String
        'Reads the structure from a Payment file that delivered as an eCommerce vendor
        'The vendor can be flexible !!!!

        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bCompanyInfoRead, bReadInvoiceInfo, bReadOK, bError As Boolean
        Dim sTmp As String

        bReadInvoiceInfo = False
        ' The loop makes at most two passes: the first reads the line and the second exits because
        ' bReadInvoiceInfo is set, unless the end of the file has been reached with an empty
        ' buffer.
        Do While True
            bReadOK = False
            ' First record is Company info

            If Not bReadInvoiceInfo Then

                sPayType = "D"
                sPayCode = "160"
                sFormatType = "eCommerce_Logistics"

                sE_Name = xDelim(sImportLineBuffer, ";", 1, "", "", "")
                sE_Adr1 = xDelim(sImportLineBuffer, ";", 2, "", "", "")
                sE_Zip = xDelim(sImportLineBuffer, ";", 3, "", "", "")
                sE_City = xDelim(sImportLineBuffer, ";", 4, "", "", "")
                sE_Account = ""
                ' Both exchange rates are set to the fixed value 100 for every payment read this
                ' way.
                nMON_AccountExchRate = 100
                nMON_LocalExchRate = 100
                bCompanyInfoRead = True
                bReadOK = True

                If bError Then

                    Do While Not oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

            Else
                Exit Do
            End If
            If bCompanyInfoRead Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If


            If bReadOK Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                ' The amount field is passed through ConvertToAmount, which accepts the listed
                ' separators; its "ERROR" result is handed back to the caller as the buffer.
                sTmp = xDelim(sImportLineBuffer, ";", 5, "", "", "")
                sTmp = ConvertToAmount(sTmp, ". ,", ".,", False, False)
                If sTmp = "ERROR" Then
                    ' Set lines to skip to end of file
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If
                oInvoice.MON_InvoiceAmount = Val(sTmp)
                ' The same amount is stored on the invoice and on the payment so both totals agree
                ' for this one-invoice payment.
                nMON_InvoiceAmount = Val(sTmp)

                'Add the first and only freetext
                oFreeText = oInvoice.Freetexts.Add("")
                oFreeText.Text = xDelim(sImportLineBuffer, ";", 6, "", "", "")
                'Read a new line before starting at top of loop
                sImportLineBuffer = ReadExcelRecord(oFile)

                bReadInvoiceInfo = True
            End If

            ' An empty buffer at end of stream means no further line exists, so the loop ends and
            ' "" is returned.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then Exit Do
            End If
        Loop

        ReadeCommerce_Logistics = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one TeleService record in either a quoted comma-separated layout or a fixed-position
    ''' layout, each starting with CMM, and turns it into a single-invoice payment.
    ''' </summary>
    Private Function ReadDanskeBankTeleService() As String
        'Reads the structure from a Excel export
        'The fileformat is csv-format

        Dim oInvoice As Invoice
        Dim bCompanyInfoRead, bReadInvoiceInfo, bReadOK, bError As Boolean
        'Danske Bank - TeleService
        Dim sSerial As String
        Dim sReferenceNo As String
        Dim sAmount As String
        Dim sDate As String
        Dim bFirstTransactionLine As Boolean = True

        bReadInvoiceInfo = False
        Do While True
            bReadOK = False
            ' First record is Company info

            If Not bReadInvoiceInfo Then
                ' First we encounter a new company account
                ' Find what kind of record
                If Left(sImportLineBuffer, 5) = (Chr(34) & "CMM" & Chr(34)) Then
                    ' Here the flag marks the comma-separated layout, which the amount and
                    ' Unique_Id code below rely on; under Option Compare Text the CMM tests ignore
                    ' case.
                    bFirstTransactionLine = True
                    sPayCode = "510"
                    sFormatType = "DanskeBankTeleService"

                    'Here we have the invoice 
                    sSerial = xDelim(sImportLineBuffer, ",", 4, "", "", "")
                    sI_Account = xDelim(sImportLineBuffer, ",", 5, "", "", "")
                    sReferenceNo = xDelim(sImportLineBuffer, ",", 6, "", "", "")
                    sDate = xDelim(sImportLineBuffer, ",", 9, "", "", "")
                    ' Both dates arrive as eight digits, year then month then day, and are split
                    ' into DateSerial arguments; a non-numeric part makes CInt throw.
                    dDate_Payment = DateSerial(CInt(Mid(sDate, 1, 4)), CInt(Mid(sDate, 5, 2)), CInt(Mid(sDate, 7, 2)))
                    'Date To Invoice
                    sDate = xDelim(sImportLineBuffer, ",", 8, "", "", "")
                    dDATE_Value = DateSerial(CInt(Mid(sDate, 1, 4)), CInt(Mid(sDate, 5, 2)), CInt(Mid(sDate, 7, 2)))

                    bCompanyInfoRead = True
                    bReadOK = True

                    If bError Then

                        Do While Not oFile.AtEndOfStream
                            oFile.SkipLine()
                        Loop
                        sImportLineBuffer = "ERROR"
                        Exit Do
                    End If
                ElseIf Left(sImportLineBuffer, 3) = "CMM" Then
                    ' In the fixed layout, serial is 29-36, account 37-46, reference 47-65
                    ' (leading zeros removed), amount 66-80, value date 81-88 and payment date
                    ' 89-96.
                    bFirstTransactionLine = False
                    sPayCode = "510"
                    sFormatType = "DanskeBankTeleService"

                    'Here we have the invoice 
                    sSerial = Mid(sImportLineBuffer, 29, 8)
                    sI_Account = Mid(sImportLineBuffer, 37, 10)
                    sReferenceNo = RemoveLeadingCharacters(Mid(sImportLineBuffer, 47, 19), "0")
                    'Date To Invoice
                    sDate = Mid(sImportLineBuffer, 81, 8)
                    dDATE_Value = DateSerial(CInt(Mid(sDate, 1, 4)), CInt(Mid(sDate, 5, 2)), CInt(Mid(sDate, 7, 2)))
                    sDate = Mid(sImportLineBuffer, 89, 8)
                    dDate_Payment = DateSerial(CInt(Mid(sDate, 1, 4)), CInt(Mid(sDate, 5, 2)), CInt(Mid(sDate, 7, 2)))

                    bCompanyInfoRead = True
                    bReadOK = True

                End If
            Else
                Exit Do
            End If
            If bCompanyInfoRead Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If


            If bReadOK Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat

                'Must decide if we are in Short- or Long version of file
                If bFirstTransactionLine Then
                    ' Short layout: the amount is field 7 and the Unique_Id prefix is always "71",
                    ' e.g. serial 123 and reference 45 give "71-123-45".
                    sAmount = xDelim(sImportLineBuffer, ",", 7, "", "", "")
                    sAmount = ConvertToAmount(sAmount, ". ,", ".,", False, False)
                    If sAmount = "ERROR" Then
                        ' Set lines to skip to end of file
                        sImportLineBuffer = "ERROR"
                        Exit Do
                    End If
                    oInvoice.MON_InvoiceAmount = Val(sAmount)
                    nMON_InvoiceAmount = Val(sAmount)
                    'Set some unique Id on invoice
                    oInvoice.Unique_Id = "71-" & sSerial & "-" & sReferenceNo
                Else 'Long version
                    ' Long layout: Val reads the fifteen digit characters, so "000000000012345"
                    ' becomes 12345.
                    oInvoice.MON_InvoiceAmount = Val(Mid(sImportLineBuffer, 66, 15))
                    nMON_InvoiceAmount = oInvoice.MON_InvoiceAmount
                    ' Lines longer than 96 characters carry their own two-character prefix at
                    ' 97-98; shorter lines fall back to "71".
                    If Len(sImportLineBuffer) > 96 Then
                        oInvoice.Unique_Id = Mid(sImportLineBuffer, 97, 2) & "-" & sSerial & "-" & sReferenceNo
                    Else
                        oInvoice.Unique_Id = "71-" & sSerial & "-" & sReferenceNo
                    End If
                End If

                ' The transferred amount is always the full invoice amount, on both the invoice
                ' and the payment.
                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                nMON_TransferredAmount = nMON_InvoiceAmount

                'Read a new line
                sImportLineBuffer = ReadDanskeBankTeleServiceRecord(oFile)
                bReadInvoiceInfo = True
            End If

            ' As in the eCommerce reader, only an empty buffer at end of stream stops the loop
            ' before the second pass does.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then Exit Do
            End If
        Loop

        ' Returns the next record read by ReadDanskeBankTeleServiceRecord, or "ERROR" after a bad
        ' amount.
        ReadDanskeBankTeleService = sImportLineBuffer

    End Function

End Class
