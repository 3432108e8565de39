Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ' Payment level - properties, default order
    ' XNET 21.02.2013 - added next line:

    ' Statistics variables used when writing

    ' Extra added 08.02.2008

    ' XNET 11.10.2017 added next 4


    ' XNET 02.01.2013
    ' XNET 15.03.2018

    ' XNET 14.11.2013
    ' XNET 24.01.2014 - we forgot BANK_Name and BANK_Adr1

#Region "Unique for LanroMex in the Baltic region - Nets, Lithuania"
    Private Function ReadTotal_IN() As String
        Dim bLanroMex_Invoice_Read As Boolean
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bIsNOTInvoiceRecord As Boolean
        Dim bIsInvoiceRecord As Boolean
        Dim nAmountSign As Double
        Dim bSetExchDone As Boolean
        Dim sTmp As String
        Dim bInvoiceInfoRead As Boolean = False
        Dim sInvoiceText As String = ""
        Dim sInvoiceID As String
        Dim lNumbersInInvoiceID As Long = 0
        sFormatType = "MT100"

        sPayCode = "629"
        ' The loop is left only by a second 20/25 record, a 90 footer or the end of the stream.
        Do While True 'Read until blank, comes together with EOF
            ' These are reset for every record. Record types that do not set them keep these
            ' defaults.
            bIsInvoiceRecord = False
            bSetExchDone = False
            sPayType = "D"
            Select Case Mid$(sImportLineBuffer, 1, 2)
                Case "20"   'Invoice (Paying invoice(s))
                    ' Make two lines into one 
                    If bInvoiceInfoRead Then
                        Exit Do
                    End If
                    sInvoiceID = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    ' A reference of 35 zeros counts as no reference and adds nothing to the text.
                    If sInvoiceID <> "00000000000000000000000000000000000" And (Not EmptyString(sInvoiceID)) Then
                        ' Add to text:
                        If EmptyString(sInvoiceText) Then
                            sInvoiceText = sInvoiceID
                        Else
                            sInvoiceText = sInvoiceText & " " & sInvoiceID
                        End If
                        If vbIsNumeric(sInvoiceID, "0123456789") Then
                            'The only way to find out what is EndToEndId is to count numbers in the whole sTextLine. If more than 2 numbers
                            '  found, assume this is EndToEndId
                            'Remember, these are two different lines, that are to be concatenated
                            lNumbersInInvoiceID = lNumbersInInvoiceID + 1
                        Else
                            'This is also a <Text>
                            sInvoiceID = ""
                        End If
                    End If

                    ' Val reads up to the first character that is not part of a number. A blank
                    ' field gives 0.
                    nMON_InvoiceAmount = Val(Trim$(Mid$(sImportLineBuffer, 38, 15)))
                    ' All amounts and currencies come from this one field. The account currency is
                    ' whatever the payment already holds, since this function never sets it.
                    sMON_InvoiceCurrency = sMON_AccountCurrency
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    sMON_TransferCurrency = sMON_AccountCurrency
                    nMON_AccountAmount = nMON_InvoiceAmount
                    sREF_Bank2 = Trim$(Mid$(sImportLineBuffer, 53, 17)) ' Charge fields
                    bInvoiceInfoRead = True
                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                    bSetExchDone = True
                Case "25"   'Invoice (Paying credit note)
                    If bInvoiceInfoRead Then
                        Exit Do
                    End If
                    sInvoiceID = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    If sInvoiceID <> "00000000000000000000000000000000000" And (Not EmptyString(sInvoiceID)) Then
                        ' Add to text:
                        If EmptyString(sInvoiceText) Then
                            sInvoiceText = sInvoiceID
                        Else
                            sInvoiceText = sInvoiceText & " " & sInvoiceID
                        End If
                        ' Every non-blank reference counts once here, so one numeric reference
                        ' alone leads to the single-invoice branch below, as in record 20. In
                        ' record 30 a purely numeric one counts twice.
                        lNumbersInInvoiceID = lNumbersInInvoiceID + 1
                        If Not vbIsNumeric(sInvoiceID, "0123456789") Then
                            'This is also a <Text>
                            sInvoiceID = ""
                        End If
                    End If
                    ' A credit note is stored as a negative amount. For example, 150.00 becomes
                    ' -150.
                    nMON_InvoiceAmount = Val(Trim$(Mid$(sImportLineBuffer, 38, 15))) * -1
                    ' XNET 01.03.2013
                    sMON_InvoiceCurrency = sMON_AccountCurrency
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    sMON_TransferCurrency = sMON_AccountCurrency
                    nMON_AccountAmount = nMON_InvoiceAmount

                    sREF_Bank2 = Trim$(Mid$(sImportLineBuffer, 53, 17))
                    ' A later 60 record overrides this account type.
                    eE_AccountType = BabelFiles.AccountType.SE_Bankgiro
                    bInvoiceInfoRead = True
                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                    bSetExchDone = True
                Case "30"   ' Unique for LanroMex Baltic region
                    'Invoice additional information
                    sInvoiceID = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    If Not EmptyString(sInvoiceID) Then
                        'GIRBAL-445 - Versionen som ligger i Black har inte kod för att lägga in sista STRD-raden.
                        '             Risken är att man buntar ihop text på olika invoices.
                        'Problem detected in Nets-file used in demo. InvoiceNo is missing in the Credit-section, and the invoice-no comes in
                        '  line 30, but, this line is located after line 25 and above 40. Thus, we have a line 30 ALONE!!!
                        'We will add the linebased stuff in Invoices.Import().
                        If EmptyString(sInvoiceText) Then
                            sInvoiceText = sInvoiceID
                        Else
                            sInvoiceText = sInvoiceText & " " & sInvoiceID
                        End If
                        lNumbersInInvoiceID = lNumbersInInvoiceID + 1
                        If vbIsNumeric(sInvoiceID, "0123456789") Then
                            'The only way to find out what is EndToEndId is to count numbers in the whole sTextLine. If more than 2 numbers
                            '  found, assume this is EndToEndId
                            'Remember, these are two different lines, that are to be concatenated
                            lNumbersInInvoiceID = lNumbersInInvoiceID + 1
                        Else
                            'This is also a <Text>
                            sInvoiceID = ""
                        End If
                    End If
                    ' The second field overwrites sInvoiceID, so only this field's outcome
                    ' survives to the single-invoice branch.
                    sInvoiceID = Trim$(Mid$(sImportLineBuffer, 38, 35))
                    If Not EmptyString(sInvoiceID) Then
                        If EmptyString(sInvoiceText) Then
                            sInvoiceText = sInvoiceID
                        Else
                            sInvoiceText = sInvoiceText & " " & sInvoiceID
                        End If
                        lNumbersInInvoiceID = lNumbersInInvoiceID + 1
                        If vbIsNumeric(sInvoiceID, "0123456789") Then
                            'The only way to find out what is EndToEndId is to count numbers in the whole sTextLine. If more than 2 numbers
                            '  found, assume this is EndToEndId
                            'Remember, these are two different lines, that are to be concatenated
                            lNumbersInInvoiceID = lNumbersInInvoiceID + 1
                        Else
                            'This is also a <Text>
                            sInvoiceID = ""
                        End If
                    End If
                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                Case "40"   'Beneficiary records
                    bIsNOTInvoiceRecord = False
                    bIsInvoiceRecord = True
                Case "50"   'Payee name and Address
                    sE_Name = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    sE_Adr1 = Trim$(Mid$(sImportLineBuffer, 38, 35))
                    If EmptyString(sE_Name) Then
                        sE_Name = sE_Adr1
                        sE_Adr1 = ""
                    End If
                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                Case "51"   'Payee name and Address
                    ' XNET 14.01.2014 - new code
                    sTmp = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    If Not EmptyString(sTmp) Then
                        ' The first field fills Adr1 if it is empty and otherwise overwrites Adr2.
                        ' The second field fills the first free slot of Adr1, Adr2 and Adr3, and
                        ' it overwrites Adr3 when all three are set.
                        If EmptyString(sE_Adr1) Then
                            sE_Adr1 = sTmp
                        Else
                            sE_Adr2 = sTmp
                        End If
                    End If
                    sTmp = Trim$(Mid$(sImportLineBuffer, 38, 35))
                    If Not EmptyString(sTmp) Then
                        If EmptyString(sE_Adr1) Then
                            sE_Adr1 = sTmp
                        Else
                            If EmptyString(sE_Adr2) Then
                                sE_Adr2 = sTmp
                            Else
                                sE_Adr3 = sTmp
                            End If
                        End If
                    End If

                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                Case "52"   'Second line with Payee Name and Address
                    ' Zip is in columns 3-11, city in 12-46 and country in 47-48.
                    sE_Zip = Trim$(Mid$(sImportLineBuffer, 3, 9))
                    sE_City = Trim$(Mid$(sImportLineBuffer, 12, 35))
                    sE_CountryCode = Trim$(Mid$(sImportLineBuffer, 47, 2))
                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                Case "60"   'Payee account
                    sE_Account = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    ' "1" gives a bank account and "2" a Bankgiro. Any other character, including
                    ' a blank, gives PlusGiro.
                    If Mid$(sImportLineBuffer, 39, 1) = "1" Then
                        eE_AccountType = BabelFiles.AccountType.SE_Bankaccount
                    ElseIf Mid$(sImportLineBuffer, 39, 1) = "2" Then
                        eE_AccountType = BabelFiles.AccountType.SE_Bankgiro
                    Else
                        eE_AccountType = BabelFiles.AccountType.SE_PlusGiro
                    End If
                    ' The organisation number is in columns 40-59, right after the account type
                    ' character.
                    sE_OrgNo = Trim$(Mid$(sImportLineBuffer, 40, 20))
                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                Case "61"   ' Payee BANK name and Address (EXTENDED...)
                    sBANK_Name = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    sBANK_Adr1 = Trim$(Mid$(sImportLineBuffer, 38, 35))
                    If EmptyString(sBANK_Name) Then
                        sBANK_Name = sBANK_Adr1
                        sBANK_Adr1 = ""
                    End If
                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                Case "62"   ' XNET 14.11.2013; Payee BANK address, not in use for RENLENEX
                    sTmp = Trim$(Mid$(sImportLineBuffer, 3, 35))
                    If Not EmptyString(sTmp) Then
                        If EmptyString(sBANK_Adr1) Then
                            sBANK_Adr1 = sTmp
                        Else
                            sBANK_Adr2 = sTmp
                        End If
                    End If
                    sTmp = Trim$(Mid$(sImportLineBuffer, 38, 35))
                    If Not EmptyString(sTmp) Then
                        If EmptyString(sBANK_Adr1) Then
                            sBANK_Adr1 = sTmp
                        Else
                            If EmptyString(sBANK_Adr2) Then
                                sBANK_Adr2 = sTmp
                            Else
                                sBANK_Adr3 = sTmp
                            End If
                        End If
                    End If
                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                Case "63" ' Second line with BANK Name and Address
                    ' Zip, city and country are joined into one line, for example "LT-01100
                    ' Vilnius LT". The line is cut to 35 characters and stored in the first free
                    ' bank address slot.
                    sTmp = Trim$(Mid$(sImportLineBuffer, 3, 9))
                    If EmptyString(sTmp) Then
                        sTmp = Trim$(Mid$(sImportLineBuffer, 12, 35))
                    Else
                        sTmp = sTmp & " " & Trim$(Mid$(sImportLineBuffer, 12, 35))
                    End If
                    If EmptyString(sTmp) Then
                        sTmp = Trim$(Mid$(sImportLineBuffer, 47, 2))
                    Else
                        sTmp = sTmp & " " & Trim$(Mid$(sImportLineBuffer, 47, 2))
                    End If
                    If Not EmptyString(sTmp) Then
                        sTmp = Left$(sTmp, 35)
                        If EmptyString(sBANK_Adr1) Then
                            sBANK_Adr1 = sTmp
                        Else
                            If EmptyString(sBANK_Adr2) Then
                                sBANK_Adr2 = sTmp
                            Else
                                sBANK_Adr3 = sTmp
                            End If
                        End If
                    End If
                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                ' This case marks itself as a non-invoice record, so the next line is read.
                Case "70"   ' Payment Amounts
                    nAmountSign = Val(Mid$(sImportLineBuffer, 3, 15))
                    ' Columns 3-17 hold a 15-digit amount, added as ReadTotal_IN_NOTINUSE adds it.
                    nMON_OriginallyPaidAmount = Val(Mid$(sImportLineBuffer, 39, 15)) + nAmountSign
                    sMON_OriginallyPaidCurrency = Trim$(Mid$(sImportLineBuffer, 54, 3))
                    ' The rate carries four implied decimals: "000000105000" gives Val 105000,
                    ' which divided by 10000 gives 10.5.
                    nMON_AccountExchRate = Val(Mid$(sImportLineBuffer, 57, 12)) / 10000
                    bIsNOTInvoiceRecord = True
                    bIsInvoiceRecord = False
                Case "90"   'Footer
                    bIsNOTInvoiceRecord = False
                    bIsInvoiceRecord = False
                    Exit Do
                ' The error is reported, and the record flags keep their previous values.
                Case Else
                    ' Unknown type
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)
            End Select

            ' Checked after the current record is parsed but before the account lookup and the
            ' next read. At end of stream the loop stops with the buffer still holding the record
            ' just handled.
            If oFile.AtEndOfStream Then Exit Do


            'Below here is code used to create the Invoices-object.
            '*******************************************
            If bSetExchDone Then
                ' Runs only in the same pass as a 20 or 25 record, because bSetExchDone is cleared
                ' at the top of every pass.
                If bProfileInUse Then
                    ' Try to identify account_id
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
                bSetExchDone = False
            End If
            ' Only non-invoice records advance the file here. For a 40 record, Invoice.Import
            ' reads the lines itself and returns the next unread one.
            If bIsNOTInvoiceRecord Then ' Reads next INpayment-record

                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If

            'This should be below the reading of next record.
            'Now reading the next level record - IN this loop at the moment, similar to onefile-payment
            If bIsInvoiceRecord Then 'Read Invoices
                ' XokNET 08.03.2013  - modified this routine alot. Ref BETFOR giro
                oInvoice = oInvoices.Add("")
                With oInvoice
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    .MON_InvoiceAmount = nMON_InvoiceAmount
                    .MON_TransferredAmount = nMON_TransferredAmount
                    ' When invoice records are present, the payment code changes from the 629
                    ' default to 601.
                    sPayCode = "601"
                    ' Import consumes the invoice lines and hands back the first line it did not
                    ' use, which the Select then parses.
                    sImportLineBuffer = .Import(sImportLineBuffer)
                End With
                bLanroMex_Invoice_Read = True
            End If
        Loop
        'This II must be after ending the the Do While...Loop
        'Per now, there is only one Invoice-object IN Invoices. This is only a quick fix, to read Payments as
        '  one Invoice, to be able to read the account No on line 629 (Infosto) right into the Payment-object.
        If Me.Invoices.Count = 0 Then
            ' sInvoiceID holds whatever the last parsed field left in it. That is blank when the
            ' field was blank or non-numeric, so InvoiceNo and Unique_Id can be blank here.
            If lNumbersInInvoiceID = 1 Then
                sPayCode = "629"
                oInvoice = oInvoices.Add("")
                With oInvoice
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    .MON_InvoiceAmount = nMON_InvoiceAmount
                    .MON_TransferredAmount = nMON_TransferredAmount
                    .InvoiceNo = sInvoiceID
                    ' 25.09.2018 - added next line
                    .Unique_Id = sInvoiceID
                    If Not EmptyString(sInvoiceText) Then
                        oFreeText = .Freetexts.Add("") 'Add a new FreeText to the collection
                        oFreeText.Text = sInvoiceText
                    End If
                End With

            Else
                sPayCode = "601"
                oInvoice = oInvoices.Add("")
                With oInvoice
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    .MON_InvoiceAmount = nMON_InvoiceAmount
                    .MON_TransferredAmount = nMON_TransferredAmount

                    ' Splits the gathered text into FreeTexts of 40 characters. For example, 95
                    ' characters give 40, 40 and 15. An empty text still adds one FreeText with
                    ' empty text.
                    Do While True
                        If Len(sInvoiceText) > 40 Then
                            oFreeText = .Freetexts.Add("") 'Add a new FreeText to the collection
                            oFreeText.Text = Left$(sInvoiceText, 40)
                            sInvoiceText = Mid$(sInvoiceText, 41)
                        Else
                            oFreeText = .Freetexts.Add("") 'Add a new FreeText to the collection
                            oFreeText.Text = sInvoiceText
                            sInvoiceText = ""
                        End If
                        If EmptyString(sInvoiceText) Then
                            Exit Do
                        End If
                    Loop
                End With
            End If
        End If
        ' Returns the first line this payment did not consume, so the caller can go on parsing
        ' from it.
        ReadTotal_IN = sImportLineBuffer

    End Function


#End Region
End Class
