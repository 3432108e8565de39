Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ' Writte all local variables here:
    'Added 17.01.2019 for getting correct FilenameOut for this transaction

    '----------- END OF VARIABLES ------------

    Private Function ReadGirodirekt_Plusgiro() As String
        Dim bFirstPayText As Boolean
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bNewRecord, bNewBatch As Boolean
        Dim bContinue As Boolean

        bFirstPayText = False

        Do While True

            bNewRecord = True
            bNewBatch = False
            bContinue = False

            ' The first four characters are the record type; every record type this payment does
            ' not read itself hands its line to a new invoice or ends the loop.
            Select Case Left(sImportLineBuffer, 4)

                Case "PI00" ' Int.overforsel.
                    ' Once an invoice has been imported, a second PI00 starts the next payment, so
                    ' the loop ends with that line still in the buffer for the caller.
                    If bFirstPayText Then
                        Exit Do
                    End If

                    ' Subtypes 06 and 08 override this default pay type.
                    sPayType = "D"
                    sPayCode = "150"
                    sStatusCode = "00"
                    ' The PI00 line stays in the buffer, and the invoice created below imports it
                    ' instead of a new line being read.
                    bNewRecord = False ' Buffer from bank contain the first line of the new record, in the bufferfirst line
                    bContinue = True
                    bNewBatch = True
                    bFirstPayText = False
                    sI_Account = oCargo.I_Account

                    ' Characters 5-6 give the account subtype. Giro numbers sit at 12-24 and bank
                    ' accounts at 7-24, with spaces removed. An unknown subtype keeps the account
                    ' and account type from earlier records.
                    Select Case Mid$(sImportLineBuffer, 5, 2)

                        Case "00" ' Plusgiro
                            eE_AccountType = BabelFiles.AccountType.SE_PlusGiro
                            sPayCode = "190"
                            sE_Account = Replace(Trim$(Mid$(sImportLineBuffer, 12, 13)), " ", "")

                        Case "01" ' Kontonummer
                            eE_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            sPayCode = "150"
                            sE_Account = Replace(Trim$(Mid$(sImportLineBuffer, 7, 18)), " ", "")

                        Case "02"  ' Nullkonto
                            eE_AccountType = BabelFiles.AccountType.NoAccountType
                            sPayCode = "160" 'Crazy code, but nullkonto (in Norway) are for paybacks - but if wrong account numbers, it is SE_Bankgiro.
                            sE_Account = ""

                        Case "04" 'Bankgiro
                            eE_AccountType = BabelFiles.AccountType.SE_Bankgiro
                            sPayCode = "301"
                            sE_Account = Replace(Trim$(Mid$(sImportLineBuffer, 12, 13)), " ", "")

                        Case "05" ' Kontonummer for avregningsoverforing
                            ' Bankgiro stays: WriteGiroDirekt writes subtype 05 from SE_Bankgiro with a pay code other than 301
                            eE_AccountType = BabelFiles.AccountType.SE_Bankgiro
                            sPayCode = "150"
                            sE_Account = Replace(Trim$(Mid$(sImportLineBuffer, 7, 18)), " ", "")

                        Case "06" ' Kontonummer forskuddstrekk
                            eE_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            sPayCode = "201"
                            sPayType = "M"
                            sE_Account = Replace(Trim$(Mid$(sImportLineBuffer, 7, 18)), " ", "")

                        Case "07" ' Kontonummer etterskuddstrekk
                            eE_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            sPayCode = "250"
                            sE_Account = Replace(Trim$(Mid$(sImportLineBuffer, 7, 18)), " ", "")

                        Case "08" ' Kontonummer Selvbetaler overfoering
                            eE_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            sPayCode = "203"
                            sPayType = "S"
                            sE_Account = Replace(Trim$(Mid$(sImportLineBuffer, 7, 18)), " ", "")

                        Case "09" ' Kontonummer ZenmeTro konsernkonto
                            'Could code with PaymentCode 151 or of 150, but I have chosen 150 for no real reason.
                            eE_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            sPayCode = "150"
                            sE_Account = Replace(Trim$(Mid$(sImportLineBuffer, 7, 18)), " ", "")

                    End Select

                    ' The date is read as yyyymmdd from characters 25-32. CInt throws if any part
                    ' is not numeric.
                    dDate_Payment = DateSerial(CInt(Mid$(sImportLineBuffer, 25, 4)), CInt(Mid$(sImportLineBuffer, 29, 2)), CInt(Mid$(sImportLineBuffer, 31, 2)))
                    dDATE_Value = dDate_Payment
                    ' Val stops at the first character that is not a digit. The amount is reset to
                    ' zero after the loop, before AddInvoiceAmountOnPayment runs.
                    nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 33, 13))
                    ' Only "J" in character 78 marks priority; a blank or any other character does
                    ' not.
                    If Mid$(sImportLineBuffer, 78, 1) = "J" Then
                        bPriority = True
                    Else
                        bPriority = False
                    End If
                    sMON_InvoiceCurrency = oCargo.MONCurrency
                    sMON_TransferCurrency = oCargo.MONCurrency
                    ' Clears any reference left by an earlier payment, so that only a value set by
                    ' this payment's invoice import is copied into sREF_Own below.
                    oCargo.REF = ""

                Case "BA00"
                    ' Bankreferanse
                    sREF_Bank1 = Mid(sImportLineBuffer, 5, 18)
                    sREF_Own = Mid(sImportLineBuffer, 32, 35)

                Case "BA01" ' Samlepostsreferanse
                Case "BA02" ' Original transaksjonsreferanse
                Case "BA03" ' Melding til den finansielle infrastruktur

                Case "BE01" ' To / from name
                    sE_Name = Trim$(Mid$(sImportLineBuffer, 23, 25))

                Case "BE02" ' To from Post number/ place
                    sE_Zip = Trim$(Mid$(sImportLineBuffer, 5, 9))
                    sE_City = Trim$(Mid$(sImportLineBuffer, 14, 25))

                Case "BE03" '  To from Adress
                    sE_Adr1 = Trim(Mid$(sImportLineBuffer, 5, 35))
                    sE_Adr2 = Trim(Mid$(sImportLineBuffer, 40, 35))

                Case "BM99" ' Melding over datalinje
                    ' Free text goes on the last invoice created here. With no invoices yet, the
                    ' line instead starts a new invoice, which imports it.
                    If oInvoices.Count > 0 Then
                        oFreeText = oInvoice.Freetexts.Add("")
                        oFreeText.Text = Mid$(sImportLineBuffer, 5, 35)
                        If Not EmptyString(Mid$(sImportLineBuffer, 40, 35)) Then
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Mid$(sImportLineBuffer, 40, 35)
                        End If
                    Else
                        bNewBatch = True
                        bNewRecord = False
                    End If

                Case "CNDB" ' Avsender av blankett eller betalingsoppdrag
                    bNewBatch = True
                    bNewRecord = False

                Case "CNKR" ' Mottaker av kontoutskrift
                    bNewBatch = True
                    bNewRecord = False

                ' The MT00 line is left in the buffer for the caller.
                Case "MT00" ' A file may have startup-records midway in the file.
                    ' MT00 - Startup for each file.
                    ' MT01 - Endup for each file
                    ' Used mainly for GL and invoice detail on payments during/after KID. Not used for outpayment
                    Exit Do

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)

            End Select

            ' At end of stream the loop exits before reading a line or starting an invoice.
            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

            If bContinue = True Then
                ' if Paymentrecord, check to which accounts we will transfer money
                ' A customer can transfer within own accounts of ZenmeTro and Miderel. As for now, we will check this
                ' at invoice level in clsInvoice
                If bProfileInUse Then
                    ' Picks the output file for this payment, only for PI00 records and only when
                    ' a profile is in use.
                    iFilenameOut_ID = resource.CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' Read record from file. If Import from file, read only if bContinue=true,
            ' If imported sImportLineBuffer from clsInvoice, then continue
            If bNewRecord Then
                ' A new line is read only when the current one was fully handled here.
                sImportLineBuffer = ReadRecords.ReadGiroDirektRecord(oFile)
            End If

            If bNewBatch Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                ' The invoice reads lines until one it does not handle and returns that line,
                ' which is processed on the next pass.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                ' The invoice import may pass references back through oCargo; non-empty values
                ' replace the payment's own.
                If Not EmptyString(oCargo.REF) Then
                    sREF_Own = oCargo.REF
                End If
                If Not EmptyString(oCargo.Temp) Then
                    sREF_Bank1 = oCargo.Temp
                End If
                bFirstPayText = True
            End If

        Loop


        ' Added 04022010
        nMON_InvoiceAmount = 0
        ' Calculate invoicetotals also for Norway
        AddInvoiceAmountOnPayment()

        ' Returns the line that ended the payment, so the caller can continue from it.
        ReadGirodirekt_Plusgiro = sImportLineBuffer

    End Function

    ''' <summary>
    ''' One line makes one payment with one invoice, with a fixed debit account, NOK and pay code
    ''' 510.
    ''' </summary>
    Private Function ReadGardavex_Ralvinex() As String
        Dim bx As Boolean
        Dim sTmp As String
        Dim oInvoice As valdeNia.Invoice

        Do While True

            sTmp = Trim$(Left$(sImportLineBuffer, 15))
            ' The date is dd?mm?yy with any separator, always in the 2000s, e.g. "05.03.21" gives
            ' 5 March 2021.
            dDATE_Value = DateSerial(CInt("20" & Mid$(sTmp, 7, 2)), CInt(Mid$(sTmp, 4, 2)), CInt(Left$(sTmp, 2)))
            dDate_Payment = dDATE_Value

            sTmp = Trim$(Mid$(sImportLineBuffer, 20, 20))
            ' Both separators are removed, so "1.234,50" becomes 123450.
            sTmp = Replace(Replace(sTmp, ".", ""), ",", "")
            nMON_InvoiceAmount = Val(sTmp)
            nMON_TransferredAmount = nMON_InvoiceAmount
            sMON_InvoiceCurrency = "NOK"
            sMON_TransferCurrency = sMON_InvoiceCurrency
            bAmountSetTransferred = True
            bAmountSetInvoice = True
            sI_Account = "60050573810"
            sPayCode = "510"
            sTmp = Trim$(Left$(sImportLineBuffer, 15))
            ' E.g. "05.03.21" gives "1234210305".
            sREF_Own = "1234" & Mid$(sTmp, 7, 2) & Mid$(sTmp, 4, 2) & Left$(sTmp, 2)
            sStatusCode = "02"

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            oInvoice.ImportFormat = iImportFormat

            oInvoice.StatusCode = sStatusCode
            ' Everything from character 40 to the end of the line.
            oInvoice.Unique_Id = Trim$(Mid$(sImportLineBuffer, 40))
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.MON_TransferredAmount = nMON_TransferredAmount

            bx = False
            ' Legger til informasjon
            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

            If bProfileInUse Then
                iFilenameOut_ID = resource.CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
            End If

            ' The loop always runs exactly once.
            Exit Do

        Loop

        ReadGardavex_Ralvinex = sImportLineBuffer

    End Function

End Class
