' These Payment methods parse records from the shared import buffer sImportLineBuffer and file
' oFile into the payment's own fields and into Invoice and Freetext objects in oInvoices. Each
' method assumes the buffer already holds the payment's first line when it is called, and returns
' the line that should be processed next. ReadTotal_IN_NOTINUSE loops over records keyed by a
' two-character type and either hands "40" records to Invoice.Import or builds one fallback
' invoice from the collected references. ReadPelvenor_UK treats one long fixed-width line as one
' payment, picks one of two column layouts, adds one invoice, and then reads the next line. Both
' methods call CheckAccountNo when a profile is in use, and this sets iFilenameOut_ID.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles

Partial Public Class Payment

''' <summary>
''' Dispatches on the first two characters of the buffer. It keeps reading while records set
''' bReadNextLine, and stops on a second "20"/"25" line, a "90" line or the end of the stream. The
''' line left in the buffer is returned.
''' </summary>
Private Function ReadTotal_IN_NOTINUSE() As String
        Dim sTotal As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bHeadWritten As Boolean
        Dim sTxt As String
        Dim nAmount As Double
        Dim bWriteAdjust As Boolean
        Dim bInvoiceHasBeenWrittenDueToAdjust As Boolean
        Dim bReadNextLine As Boolean
        Dim bWriteCurrentInvoice As Boolean
        Dim bExitLoop As Boolean
        Dim sInvoiceNo As String
        Dim bInvoicenoFound As Boolean
        Dim lInvoiceNoCounter As Long

        bHeadWritten = False

        sFormatType = "MT100"

        bInvoiceHasBeenWrittenDueToAdjust = False

        bWriteCurrentInvoice = False
        bExitLoop = False

        ' Set by the first "20" or "25" line. A later "20" or "25" line then ends the loop unread,
        ' so it stays in the buffer as the start of the next payment.
        bInvoicenoFound = False
        sInvoiceNo = ""
        lInvoiceNoCounter = 0

        Do While True

            'Is set at each loop
            bWriteAdjust = False
            bReadNextLine = False

            ' Any record type not listed below raises error 10010, with the import format, the
            ' input file name and the offending line.
            Select Case Mid$(sImportLineBuffer, 1, 2)
                Case "20"
                    If bInvoicenoFound Then
                        Exit Do
                    End If

                    'Some providers are Debtor oriented, in which case it can be network with the
                    '   BOLNR in pos. 3 on both 20 and 25 records.
                    'If Debetor oriented, then save it in InvoiceNo
                    '   Save the field regardless in Unique_Id
                    sTotal = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    'Begin R006
                    If sTotal <> "00000000000000000000000000000000000" And Not EmptyString(sTotal) Then
                        ' References are joined with single spaces. A "20" line with "123"
                        ' followed by a "30" line with "456" and "ABC" gives sInvoiceNo "123 456
                        ' ABC".
                        If EmptyString(sInvoiceNo) Then
                            sInvoiceNo = sTotal
                        Else
                            sInvoiceNo = sInvoiceNo & " " & sTotal
                        End If
                        ' For "20" records only a numeric reference is counted. A non-numeric one
                        ' blanks sTotal but stays in sInvoiceNo.
                        If vbIsNumeric(sTotal, "0123456789") Then
                            lInvoiceNoCounter = lInvoiceNoCounter + 1
                        Else
                            sTotal = "" 'Not numeric, set empty
                        End If
                    End If
                    'End R006

                    nMON_InvoiceAmount = Val(Trim$(Mid$(sImportLineBuffer, 38, 15)))
                    ' Val reads positions 38-52 and gives 0 for a blank field. The same value
                    ' becomes the invoice, transferred and account amount, all in the account
                    ' currency.
                    sMON_InvoiceCurrency = sMON_AccountCurrency
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    sMON_TransferCurrency = sMON_AccountCurrency
                    nMON_AccountAmount = nMON_InvoiceAmount
                    sREF_Bank2 = Trim$(Mid$(sImportLineBuffer, 53, 17))

                    bInvoicenoFound = True
                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                    ' Only "20" records set this flag, which triggers the profile account lookup
                    ' once the record has been handled.
                    bWriteAdjust = True

                Case "25"
                    If bInvoicenoFound Then
                        Exit Do
                    End If

                    'Some providers are Debtor oriented, in which case it can be network with the
                    '   BOLNR in pos. 3 on both 20 and 25 records.
                    'If Debetor oriented, then save it in InvoiceNo
                    '   Save the field regardless in Unique_Id
                    sTotal = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    If sTotal <> "00000000000000000000000000000000000" And Not EmptyString(sTotal) Then
                        If EmptyString(sInvoiceNo) Then
                            sInvoiceNo = sTotal
                        Else
                            sInvoiceNo = sInvoiceNo & " " & sTotal
                        End If
                        ' Unlike "20", a "25" reference is counted even when it is not numeric.
                        lInvoiceNoCounter = lInvoiceNoCounter + 1
                        If Not vbIsNumeric(sTotal, "0123456789") Then
                            sTotal = "" 'Not numeric, set empty
                        End If
                    End If

                    ' "25" amounts are negated, so a field of "150" becomes -150. The account type
                    ' is forced to bankgiro.
                    nMON_InvoiceAmount = Val(Trim$(Mid$(sImportLineBuffer, 38, 15))) * -1
                    sMON_InvoiceCurrency = sMON_AccountCurrency
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    sMON_TransferCurrency = sMON_AccountCurrency
                    nMON_AccountAmount = nMON_InvoiceAmount
                    sREF_Bank2 = Trim$(Mid$(sImportLineBuffer, 53, 17))
                    eE_AccountType = AccountType.SE_Bankgiro

                    bInvoicenoFound = True
                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                Case "30"
                    'Some providers are Debtor oriented, in which case it can be network with the
                    '   BOLNR in pos. 3 on both 20 and 25 records.
                    'If Debetor oriented, then save it in InvoiceNo
                    '   Save the field regardless in Unique_Id
                    sTotal = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    If Not EmptyString(sTotal) Then
                        If EmptyString(sInvoiceNo) Then
                            sInvoiceNo = sTotal
                        Else
                            sInvoiceNo = sInvoiceNo & " " & sTotal
                        End If
                        ' On "30" lines a numeric reference increments the counter twice (here and
                        ' below) and a non-numeric one only once. A single numeric reference on a
                        ' "30" line therefore already makes the count 2.
                        lInvoiceNoCounter = lInvoiceNoCounter + 1
                        If vbIsNumeric(sTotal, "0123456789") Then
                            lInvoiceNoCounter = lInvoiceNoCounter + 1
                        Else
                            sTotal = "" 'Not numeric, set empty
                        End If
                    End If

                    ' The second 35-character field, at positions 38-72, is handled the same way
                    ' as the first.
                    sTotal = Trim$(Mid$(sImportLineBuffer, 38, 35))
                    If Not EmptyString(sTotal) Then
                        If EmptyString(sInvoiceNo) Then
                            sInvoiceNo = sTotal
                        Else
                            sInvoiceNo = sInvoiceNo & " " & sTotal
                        End If
                        lInvoiceNoCounter = lInvoiceNoCounter + 1
                        If vbIsNumeric(sTotal, "0123456789") Then
                            lInvoiceNoCounter = lInvoiceNoCounter + 1
                        Else
                            sTotal = "" 'Not numeric, set empty
                        End If
                    End If

                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                ' The buffer is not advanced, so the "40" line itself is what oInvoice.Import
                ' receives further down.
                Case "40"
                    bReadNextLine = False
                    bWriteCurrentInvoice = True

                Case "50"
                    sE_Name = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    sE_Adr1 = Trim$(Mid$(sImportLineBuffer, 38, 35))
                    ' When the name field is blank, the first address field is moved into the
                    ' name.
                    If EmptyString(sE_Name) Then
                        sE_Name = sE_Adr1
                        sE_Adr1 = ""
                    End If
                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                Case "51"
                    sTxt = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    ' The first field goes to Adr1 if it is empty, otherwise to Adr2. The second
                    ' field fills the first empty of Adr1 and Adr2, otherwise Adr3.
                    If Not EmptyString(sTxt) Then
                        If EmptyString(sE_Adr1) Then
                            sE_Adr1 = sTxt
                        Else
                            sE_Adr2 = sTxt
                        End If
                    End If

                    sTxt = Trim$(Mid$(sImportLineBuffer, 38, 35))
                    If Not EmptyString(sTxt) Then
                        If EmptyString(sE_Adr1) Then
                            sE_Adr1 = sTxt
                        ElseIf EmptyString(sE_Adr2) Then
                            sE_Adr2 = sTxt
                        Else
                            sE_Adr3 = sTxt
                        End If
                    End If
                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                Case "52"
                    sE_Zip = Trim$(Mid$(sImportLineBuffer, 3, 9))
                    sE_City = Trim$(Mid$(sImportLineBuffer, 12, 35))
                    sE_CountryCode = Trim$(Mid$(sImportLineBuffer, 47, 2))
                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                Case "60"
                    sE_Account = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    ' The flag at position 39 gives "1" for bank account and "2" for bankgiro. Any
                    ' other value, including blank, gives plusgiro.
                    If Mid$(sImportLineBuffer, 39, 1) = "1" Then
                        eE_AccountType = AccountType.SE_Bankaccount
                    ElseIf Mid$(sImportLineBuffer, 39, 1) = "2" Then
                        eE_AccountType = AccountType.SE_Bankgiro
                    Else
                        eE_AccountType = AccountType.SE_PlusGiro
                    End If
                    sE_OrgNo = Trim$(Mid$(sImportLineBuffer, 40, 20))
                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                Case "61"
                    sBANK_Name = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    sBANK_Adr1 = Trim$(Mid$(sImportLineBuffer, 38, 35))
                    ' The bank name and addresses follow the same promotion and slot-filling
                    ' pattern as the receiver's "50"/"51" records.
                    If EmptyString(sBANK_Name) Then
                        sBANK_Name = sBANK_Adr1
                        sBANK_Adr1 = ""
                    End If
                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                Case "62"
                    sTxt = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    If Not EmptyString(sTxt) Then
                        If EmptyString(sBANK_Adr1) Then
                            sBANK_Adr1 = sTxt
                        Else
                            sBANK_Adr2 = sTxt
                        End If
                    End If

                    sTxt = Trim$(Mid$(sImportLineBuffer, 38, 35))
                    If Not EmptyString(sTxt) Then
                        If EmptyString(sBANK_Adr1) Then
                            sBANK_Adr1 = sTxt
                        ElseIf EmptyString(sBANK_Adr2) Then
                            sBANK_Adr2 = sTxt
                        Else
                            sBANK_Adr3 = sTxt
                        End If
                    End If
                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                Case "63"
                    ' Zip, city and country are joined with spaces and cut to 35 characters. For
                    ' example, "12345", "TOWN" and "XX" give "12345 TOWN XX", which is stored in
                    ' the first free bank address slot.
                    sTxt = Trim$(Mid$(sImportLineBuffer, 3, 9))
                    If EmptyString(sTxt) Then
                        sTxt = Trim$(Mid$(sImportLineBuffer, 12, 35))
                    Else
                        sTxt = sTxt & " " & Trim$(Mid$(sImportLineBuffer, 12, 35))
                    End If
                    If EmptyString(sTxt) Then
                        sTxt = Trim$(Mid$(sImportLineBuffer, 47, 2))
                    Else
                        sTxt = sTxt & " " & Trim$(Mid$(sImportLineBuffer, 47, 2))
                    End If
                    If Not EmptyString(sTxt) Then
                        sTxt = Left$(sTxt, 35)
                        If EmptyString(sBANK_Adr1) Then
                            sBANK_Adr1 = sTxt
                        ElseIf EmptyString(sBANK_Adr2) Then
                            sBANK_Adr2 = sTxt
                        Else
                            sBANK_Adr3 = sTxt
                        End If
                    End If
                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                Case "70"
                    ' The originally paid amount is the sum of the fields at positions 39 and 3.
                    ' The rate field is scaled down, so "000000123450" becomes 12.345.
                    nAmount = Val(Mid$(sImportLineBuffer, 3, 15))
                    nMON_OriginallyPaidAmount = Val(Mid$(sImportLineBuffer, 39, 15)) + nAmount
                    sMON_OriginallyPaidCurrency = Trim$(Mid$(sImportLineBuffer, 54, 3))
                    nMON_AccountExchRate = Val(Mid$(sImportLineBuffer, 57, 12)) / 10000
                    bReadNextLine = True
                    bWriteCurrentInvoice = False

                ' The "90" line stays in the buffer, so the caller sees the end marker.
                Case "90"
                    'Quit reading file
                    bReadNextLine = False
                    bWriteCurrentInvoice = False
                    bExitLoop = True
                    Exit Do

                Case Else
                    Err.Raise(10010, "", LRS(10010, Trim$(Str(iImportFormat)), oCargo.FilenameIn, sImportLineBuffer))
            End Select

            ' This is tested after the current record is handled but before the steps below. When
            ' that record is the file's last line, neither the profile lookup nor the invoice
            ' write runs for it.
            If oFile.AtEndOfStream Then
                Exit Do

            End If

            If bWriteAdjust Then
                ' Retrieve account information for parent company from profile
                ' If we use accountlevel, then we must check the Special in addition to I_account
                If bProfileInUse Then
                    ' CheckAccountNo gets the account and sREF_Own and returns the output file id.
                    ' It is only called when a profile is in use.
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If

                bWriteAdjust = False
            End If

            ' Only records that set bReadNextLine advance the buffer. "40" and "90" lines remain
            ' for the steps that consume them.
            If bReadNextLine Then
                ' Read next record into buffer
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            If bWriteCurrentInvoice Then

                'Retrieve account information for parent company from profile
                oInvoice = oInvoices.Add("")
                ' The invoice gets the file and profile so that Import can keep reading lines. The
                ' line Import returns replaces the buffer and drives the next pass of the loop.
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount

                sPayType = "601"

                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)

                bInvoiceHasBeenWrittenDueToAdjust = True

                bWriteCurrentInvoice = False

            End If

        Loop

        ' This fallback runs when no "40" record produced an invoice. It builds a single invoice
        ' from the amount and references collected above.
        If Me.Invoices.Count = 0 Then
            'No invoices have been added, 601.
            If lInvoiceNoCounter = 1 Then
                ' With exactly one counted reference, the last sTotal becomes InvoiceNo and
                ' Unique_Id. That value is blank if the last reference was non-numeric. The whole
                ' joined text becomes one freetext.
                sPayCode = "629"

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                oInvoice.InvoiceNo = sTotal
                oInvoice.Unique_Id = sTotal
                If Not EmptyString(sInvoiceNo) Then
                    oFreetext = oInvoice.Freetexts.Add("")
                    oFreetext.Text = sInvoiceNo
                End If
            Else
                ' Otherwise the joined references are split into 40-character freetexts: 95
                ' characters give 40, 40 and 15. An empty sInvoiceNo still adds one empty freetext
                ' before the loop exits.
                sPayCode = "601"

                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                Do While True
                    ' Early.... ensure that the FreeText fields holds only 40 chars, and make new FreeText
                    If Len(sInvoiceNo) > 40 Then
                        'Add a FreeText object
                        oFreetext = oInvoice.Freetexts.Add("")
                        oFreetext.Text = Left$(sInvoiceNo, 40)
                        sInvoiceNo = Mid$(sInvoiceNo, 41)
                    Else
                        'Add a FreeText object
                        oFreetext = oInvoice.Freetexts.Add("")
                        oFreetext.Text = sInvoiceNo
                        sInvoiceNo = ""

                    End If
                    If EmptyString(sInvoiceNo) Then
                        Exit Do
                    End If
                Loop
            End If
        End If

        ' Returns the unconsumed line, which the caller takes as its next record.
        ReadTotal_IN_NOTINUSE = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one fixed-width payment line, fills the payment and one invoice from fixed columns,
    ''' reads the next line into the buffer and returns it. Lines shorter than 50 characters are
    ''' turned into an empty string.
    ''' </summary>
    Private Function ReadPelvenor_UK() As String
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bContinue As Boolean
        Dim sI_AccountType As String = ""
        Dim sDummy As String
        Dim bSEPAPayment As Boolean
        Dim bCtrlAccountTypeAndClearing As Boolean
        Dim iStartPosSE As Integer = 0

        bCancel = False

        bContinue = False
        bSEPAPayment = False
        bCtrlAccountTypeAndClearing = True

        sFormatType = "Pelvenor_UK"

        ' Trimming makes every column below count from the first non-space character, so leading
        ' spaces do not shift the offsets.
        sImportLineBuffer = Trim$(sImportLineBuffer)

        ' When "T   " sits at 163, the first block of columns is shifted by 8. The layout test
        ' below then looks at position 163 instead of 155.
        If Mid(sImportLineBuffer, 163, 4) = "T   " Then
            iStartPosSE = 8
        End If
        If Mid$(sImportLineBuffer, 155 + iStartPosSE, 6) = "TDEEBV" Or Mid(sImportLineBuffer, 155 + iStartPosSE, 8) = "TDEESIDE" Or Mid$(sImportLineBuffer, 155 + iStartPosSE, 4) = "T   " Then 'SEPA-payment - Post 1

            ' The sender account comes from positions 2-26 with hyphens, dots and spaces removed,
            ' so "12-34.56 78" becomes "12345678".
            sI_Account = Replace(Replace(Replace(Trim$(Mid$(sImportLineBuffer, 2, 25)), "-", ""), ".", ""), " ", "").Trim()

            sMON_TransferCurrency = Trim$(Mid$(sImportLineBuffer, 195 + iStartPosSE, 3))
            sMON_InvoiceCurrency = sMON_TransferCurrency

            MON_InvoiceAmount = ConvertToAmount(Trim$(Mid$(sImportLineBuffer, 180 + iStartPosSE, 15)), "", ".", True, False)

            sDummy = Trim$(Mid$(sImportLineBuffer, 221 + iStartPosSE, 8))
            ' The 8-character date is read as year (4), month (2) and day (2). CInt raises on a
            ' blank or non-numeric part.
            dDate_Payment = DateSerial(CInt(Left$(sDummy, 4)), CInt(Mid$(sDummy, 5, 2)), CInt(Right$(sDummy, 2)))
            sI_AccountType = Mid$(sImportLineBuffer, 229 + iStartPosSE, 1)

            ' Codes other than F, X and L leave both charge flags unchanged.
            Select Case sI_AccountType

                Case "F"
                    'Sender pays to,from abroad. We are unable to set all charges to Sender
                    bMON_ChargeMeDomestic = True
                    bMON_ChargeMeAbroad = True
                Case "X"
                    'Everyone pays their own charges
                    bMON_ChargeMeDomestic = False
                    bMON_ChargeMeAbroad = False
                Case "L"
                    'Sender pays local (to sender) charges to, from abroad
                    bMON_ChargeMeDomestic = True
                    bMON_ChargeMeAbroad = False
            End Select

            ' From here on the shift grows from 8 to 16. An unshifted line keeps 0.
            If iStartPosSE = 8 Then iStartPosSE = 16

            sE_Account = Trim$(Mid$(sImportLineBuffer, 621 + iStartPosSE, 33))
            sE_Name = Trim$(Mid$(sImportLineBuffer, 655 + iStartPosSE, 30))

            sBANK_SWIFTCode = Trim$(Mid$(sImportLineBuffer, 963 + iStartPosSE, 11))
            eBANK_BranchType = BankBranchType.SWIFT
            ' The country code is taken from characters 5-6 of the SWIFT code. The receiver's
            ' country code is then copied from it below.
            sBANK_CountryCode = Mid$(sBANK_SWIFTCode, 5, 2)

            sBANK_Name = Trim$(Mid$(sImportLineBuffer, 974 + iStartPosSE, 30))

            ' The receiver name doubles as the own reference, which the invoice and CheckAccountNo
            ' both use.
            sREF_Own = sE_Name

            sE_CountryCode = sBANK_CountryCode

            sPayType = "I"
            sPayCode = "150"

            ' The only lines with information is this one, and the last within the invoice
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat

            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.REF_Own = sREF_Own

            ' Add a freetext object
            oFreetext = oInvoice.Freetexts.Add("")
            ' In this layout the freetext is always the fixed word "Salary".
            oFreetext.Text = "Salary"

        Else
            ' The second layout uses fixed columns with no shift. The account is read from
            ' positions 2-20, cleaned the same way.
            sI_Account = Replace(Replace(Replace(Trim$(Mid$(sImportLineBuffer, 2, 19)), "-", ""), ".", ""), " ", "")
            sMON_TransferCurrency = Trim$(Mid$(sImportLineBuffer, 193, 3))
            sMON_InvoiceCurrency = sMON_TransferCurrency
            MON_InvoiceAmount = ConvertToAmount(Trim$(Mid$(sImportLineBuffer, 178, 15)), "", ".", True, False)
            sDummy = Trim$(Mid$(sImportLineBuffer, 219, 8))
            dDate_Payment = DateSerial(CInt(Left$(sDummy, 4)), CInt(Mid$(sDummy, 5, 2)), CInt(Right$(sDummy, 2)))

            sE_Account = Trim$(Mid$(sImportLineBuffer, 622, 33))
            sE_Name = Trim$(Mid$(sImportLineBuffer, 656, 30))

            sBANK_SWIFTCode = Trim$(Mid$(sImportLineBuffer, 964, 11))
            ' If the SWIFT code at 964 is blank, the one at 485 is used instead.
            If EmptyString(sBANK_SWIFTCode) Then sBANK_SWIFTCode = Trim$(Mid$(sImportLineBuffer, 485, 11))
            eBANK_BranchType = BankBranchType.SWIFT
            sBANK_CountryCode = Mid$(sBANK_SWIFTCode, 5, 2)

            sBANK_Name = Trim$(Mid$(sImportLineBuffer, 975, 30))

            sREF_Own = sE_Name

            sPayType = "I"
            sPayCode = "150"

            ' The only lines with information is this one, and the last within the invoice
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat

            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.REF_Own = sREF_Own

            ' Add a freetext object
            oFreetext = oInvoice.Freetexts.Add("")
            ' The freetext comes from columns 1060-1093 of the line.
            oFreetext.Text = Trim$(Mid$(sImportLineBuffer, 1060, 34))

        End If

        ' bCtrlAccountTypeAndClearing is set True at the start, so in practice the lookup depends
        ' only on bProfileInUse.
        If bCtrlAccountTypeAndClearing Then
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' Read next record into buffer

        If Not oFile.AtEndOfStream Then
            ' The next line is read for the caller. At end of stream the buffer becomes
            ' vbNullString.
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
        Else
            sImportLineBuffer = vbNullString
        End If

        ' A line shorter than 50 characters is cleared, so the caller gets an empty buffer instead
        ' of a short trailing line.
        If Len(sImportLineBuffer) < 50 Then sImportLineBuffer = ""

        ' This runs after the invoice has been added to oInvoices.
        AddInvoiceAmountOnPayment()

        ReadPelvenor_UK = sImportLineBuffer

    End Function
End Class
