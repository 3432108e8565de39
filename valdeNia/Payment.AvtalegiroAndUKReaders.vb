Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports valdeNia.DataAccess


Partial Public Class Payment

#Region "Local variable declaration"

    ' Variable needed due to changes in ReadFile

    ' Helpvariable when importing from files

#End Region

    Private Function ReadAvtalegiroFile() As String

        '10100 000091 10-555                                        05302023118      00020 695014023 01
        '71000 000091 10-555                                        060305+000000073718              01
        '88000 000008                                             00000000000073718                 02

        Dim bFoundPayLine, bFirstInvoiceLine As Boolean
        Dim bAddInvoice, bAddPayment As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bx As Boolean
        Dim sNetsErrorText As String
        Dim sNetsOK As String
        Dim sTmpAccNo As String
        Dim oClient As Client
        Dim sClientNo As String


        bFoundPayLine = False
        bFirstInvoiceLine = True

        Do While True
            ' jump past some lines we have added for special formats
            bAddInvoice = False
            bAddPayment = False

            ' The record type sits in columns 7-8. A "70" starts a payment, "88" ends the loop and
            ' anything else is reported as an import error.
            Select Case Mid$(sImportLineBuffer, 7, 2)

                Case "70"
                    sPayCode = bbSetPayCode(Mid$(sImportLineBuffer, 16, 1), "", "AVTALEGIRO_FBO", True, "", "", CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)
                    sClientNo = Trim(Mid$(sImportLineBuffer, 17, 25))

                    sNOTI_NotificationType = Mid$(sImportLineBuffer, 42, 1) 'XNET: 17.12.2015
                    ' This file carries no usable date, so payment and value dates are both today
                    ' with the time part dropped.
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
                    dDATE_Value = DateSerial(Year(Now), Month(Now), Day(Now))

                    bAddInvoice = True
                    bAddPayment = True
                    bFoundPayLine = True

                    ' Add a fictive accountno !
                    sI_Account = "00000000000" 'xnet 18.11.2013

                Case "88"
                    Exit Do

                Case Else
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-011", "", "", "", 0)

            End Select

            ' The account check runs before the next record is read, while the payment fields
            ' still belong to the current "70" record.
            If bAddPayment Then
                ' New accountno;
                If bProfileInUse = True Then
                    ' Use <Account> in filesetup  to decide which account we should used
                    ' Return 0: New C/A, account is set up in PelnoVik but at wrong freetext
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If oFile.AtEndOfStream = True Then
                Exit Do
            End If

            ' The next record is read only after a "70" record has been seen. Until then the
            ' buffer is not advanced.
            If bFoundPayLine = True Then
                sImportLineBuffer = ReadAutogiroRecord(oFile)
            End If

            ' The invoice is added after the next record has been read. It takes the client number
            ' from sClientNo, which still holds the "70" record's value.
            If bAddInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = VB_Profile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.StatusCode = sStatusCode
                oInvoice.Unique_Id = sClientNo
                If oCargo.Special = "TELDAFEN" Then
                    ' For this special setup the customer number is the first 7 characters of the
                    ' client number.
                    oInvoice.CustomerNo = Left(sClientNo, 7)
                End If
                bFirstInvoiceLine = True
            End If

            ' At end of stream the buffer is cleared, so the caller receives an empty string
            ' instead of a record to process.
            If oFile.AtEndOfStream Then
                sImportLineBuffer = vbNullString
                Exit Do
            End If

        Loop

        ' When the loop stops on an "88" record, that record is handed back to the caller
        ' unprocessed.
        ReadAvtalegiroFile = sImportLineBuffer

    End Function
    Private Function ReadSEBScreen_UK() As String
        ' File will understand (almost) Babelfiles!
        '======================================================
        ' Special format exported from SB screen !!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!!
        ' Designed for UK
        '====================================================
        'E1:BBBBBBB       100.             <FX-00043> <-Invoice13246
        'E2:SE4520000000094661112939
        'E3:             538741   37663632
        'CA:093489
        'CB:20835221
        'CC:BBBBBBB     00000100               GBP        04.09.2011              380,40                                                                                                                                                                                    20
        '===============================================
        'EA:                                                                                                                                                                                                                                                                  50
        'EB:<FX-00043> <-Invoice13246 _         Upp Pay
        'EC:Invoice13246                        _         Freetext for text2 to account receiver

        Dim bFoundPayLine, bFirstInvoiceLine As Boolean
        Dim bAddInvoice, bAddPayment As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bx As Boolean
        Dim sNetsErrorText As String
        Dim sNetsOK As String
        Dim sTmpAccNo As String
        Dim sDrCr As String

        'xNET New procedure 20140408
        bAddInvoice = False
        bAddPayment = False
        bFirstInvoiceLine = False
        bFoundPayLine = False

        ' xNET 20141003
        dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
        sFormatType = "SEBScreen_UK"

        'E1:     0000000459974                     C                                          
        'CA:000008
        'CB:                                        
        'CC:     0000000068149            GBP        16.02.2015           -683,23  
        '
        'CA:93489 C/A:SEK
        'CB:Bet.mott.3184000          Betalning BGC  100 49283453 ZENMETRO NOR   222280000066961 TOM
        '
        '==> E1:      A  A?v  B  B?v  K  KK D DK E  E?v  1  2
        If Left(sImportLineBuffer, 4) = ":E1:" Then
            ' Save DrCr for later check
            sDrCr = Mid$(sImportLineBuffer, 5, 1)
            ' Only "B" gives pay type M and code 200. Any other flag, including "C" and blank,
            ' gives D and 150.
            If sDrCr = "B" Then 'B = Debet ?????
                sPayType = "M"
                sPayCode = "200"
            Else
                sPayType = "D"
                sPayCode = "150"
            End If
        End If

        ' XNET 20100907 Changed below from Mastercard NEEDs TO BE CHECKED
        sImportLineBuffer = ReadGenericRecord(oFile, False)

        'E2:SE4520000000094661112939
        If Left(sImportLineBuffer, 4) = ":E2:" Then
            'CA:005304
            sBANK_SWIFTCode = Trim(Mid$(sImportLineBuffer, 5))
        End If
        sImportLineBuffer = ReadGenericRecord(oFile, False)

        'E3:             538741   37663632
        If Left(sImportLineBuffer, 4) = ":E3:" Then
            'CA:005304
            sI_Account = Right(sImportLineBuffer, 8)
            'xNET 20131224 add company accountno
        End If

        sImportLineBuffer = ReadGenericRecord(oFile, False)

        'CA:093489
        If Left(sImportLineBuffer, 4) = ":CA:" Then
            'CA:005304
            eBANK_BranchType = BankBranchType.SortCode
            sBANK_BranchNo = Trim(Mid$(sImportLineBuffer, 5))
        End If

        sImportLineBuffer = ReadGenericRecord(oFile, False)

        'CB:20835221
        If Left(sImportLineBuffer, 4) = ":CB:" Then
            'CA:005304
            sE_Account = Trim(Mid$(sImportLineBuffer, 5))
            '-------------------------------------------------------
        End If

        ' XNET 20100907 Changed below to GenericRecord from Mastercard NEEDs TO BE CHECKED
        sImportLineBuffer = ReadGenericRecord(oFile, False)

        'CC:DKK     0000000459974       DEBET       16072003
        ' CC:     0000000068149            GBP        16.02.2015           -683.23                                                    
        If Left(sImportLineBuffer, 4) = ":CC:" Then
            'CC:005304
            'CC:93489 C/A:SEK
            'CB:Bet.mott.3184000          Betalning BGC  100 49283453 ZENMETRO NOR   222280000066961 TOM
            'E1:          1234567890123456 6 789012345678901 2  34 5678 90123 56789 123456789
            '   CC:     -00000000224,24 (EUR)    20150122   1234567890123456789012345678901234567
            ' Header, but keep to read the amount
            nMON_InvoiceAmount = ConvertToAmount(Mid$(sImportLineBuffer, 5), "", ".", True, False)
            ' The sign test must come before the EB line is read. That read reuses sDrCr for the
            ' EB text, after which it no longer holds the E1 debit/credit flag. A "C" payment is
            ' stored as a negative amount.
            If sDrCr = "C" Then
                nMON_InvoiceAmount = nMON_InvoiceAmount * -1
            End If
            nMON_TransferredAmount = nMON_InvoiceAmount
        End If

        ' XNET 20100907 Changed below from Mastercard NEEDs TO BE CHECKED
        sImportLineBuffer = ReadGenericRecord(oFile, False)

        'EA:              MASTER CARD CENTR ........
        If Left(sImportLineBuffer, 4) = ":EA:" Then
            'CC:005304
            sE_Name = Trim(Mid$(sImportLineBuffer, 5))
        End If

        ' XNET 20100907 Changed below from Mastercard NEEDs TO BE CHECKED
        sImportLineBuffer = ReadGenericRecord(oFile, False)

        'EB:<FX-00043> ... 
        If Left(sImportLineBuffer, 4) = ":EB:" Then
            'CC:005304
            sDrCr = Trim(Mid$(sImportLineBuffer, 5))
        End If

        If 1 = 1 Then

            ' add an invoiceline
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = VB_Profile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.MON_TransferredAmount = nMON_InvoiceAmount

            oFreetext = oInvoice.Freetexts.Add("")
            oFreetext.Text = sDrCr

            ' diverse;
            sREF_Own = Left(sDrCr, 16)
            oInvoice.REF_Own = Left(sDrCr, 16)

            sStatusCode = "00"

            sMON_TransferCurrency = "GBP"
            sMON_InvoiceCurrency = "GBP"

            bAddPayment = True
            bFoundPayLine = True
            bAddInvoice = True

        End If

        If bAddPayment = True Then
            ' New accountno;
            If bProfileInUse = True Then
                ' The result is kept in iFilenameOut_ID, and the check runs only when a profile is
                ' in use.
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If
        ' The invoice already received the amount above, so clearing the field does not change the
        ' invoice.
        nMON_InvoiceAmount = 0
        AddInvoiceAmountOnPayment()

        ' The buffer still holds the EB line. This reader does not fetch a following record.
        Return sImportLineBuffer

    End Function
    Private Function ReadZenvitecEcosse_UK() As String
        'Data comes from CSV-file
        'Example
        '"41823629","...","05100530831","2008-07-01","3473","Invoice"

        Dim bFoundPayLine As Boolean
        Dim bAddInvoice, bAddPayment As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bx As Boolean
        Dim sNetsErrorText As String
        Dim sNetsOK As String
        Dim sTmpAccNo As String
        Dim sDate As String
        Dim sNotiText As String

        'xNET New procedure 20140408
        bAddInvoice = False
        bAddPayment = False
        bCancel = False
        bFoundPayLine = True

        sFormatType = "ZenvitecEcosse_UK"

        sImportLineBuffer = Trim(sImportLineBuffer)

        ' Fetch remittalinetype 1
        sI_Account = xDelim(sImportLineBuffer, ",", 8, """", "", "")
        sE_Name = xDelim(sImportLineBuffer, ",", 2, """", "", "")
        sE_Account = xDelim(sImportLineBuffer, ",", 3, """", "", "")
        sDate = xDelim(sImportLineBuffer, ",", 7, """", "", "")
        ' The date field must be yyyy-mm-dd: "2008-07-01" gives 1 July 2008. CInt raises an
        ' exception on a non-numeric part, so a malformed date stops the import here.
        dDate_Payment = DateSerial(CInt(Left(sDate, 4)), CInt(Mid(sDate, 6, 2)), CInt(Right(sDate, 2)))
        ' Val reads digits up to the first character it cannot parse and always uses "." as
        ' decimal separator. An empty field gives 0.
        nMON_InvoiceAmount = Val(xDelim(sImportLineBuffer, ",", 4, """", "", ""))
        sREF_Own = sE_Name
        sPayType = "M"
        sPayCode = "200"
        eBANK_BranchType = BankBranchType.SortCode
        ' Dashes are removed from the sort code, so "12-34-56" becomes "123456".
        sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 1, """", "", ""), "-", "")
        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"
        sMON_AccountCurrency = "GBP"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100
        ' Every invoice from this format gets the same fixed free text.
        sNotiText = "Zenvitec Marine UK"
        bAddInvoice = True
        bAddPayment = True

        If bAddInvoice Then
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = VB_Profile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.REF_Own = sREF_Own

            oFreetext = oInvoice.Freetexts.Add("")
            oFreetext.Text = sNotiText

        End If

        If bAddPayment Then
            ' New accountno;
            If bProfileInUse = True Then
                ' Use <Account> in filesetup  to decide which account we should used
                ' Return 0: New C/A, account is set up in PelnoVik but at wrong freetext
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' No more data?
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False) 'XNET 09.08.2010 changed from ReadTBIEndToEndRecord(oFile)
        Else
            sImportLineBuffer = vbNullString
        End If

        AddInvoiceAmountOnPayment()

        ReadZenvitecEcosse_UK = sImportLineBuffer

    End Function
    Private Function ReadDorbevio_Salary_UK() As String
        ' Design overview;
        ' ================
        ' Import a file which is just for salaries UK
        ' The file uses commas as separators, and " to terminate strings with a comma in it
        ' The file has colheadings in row 1
        ' Each row corresponds to a transaction
        'Example
        'Bank Name,Sort Code,Bank Account,Beneficiaries Registered Name,Beneficiaries ACC No.,Amount in GBP

        Dim bFoundPayLine As Boolean
        Dim bAddInvoice, bAddPayment As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bx As Boolean
        Dim sNetsErrorText As String
        Dim sNetsOK As String
        Dim sTmpAccNo As String

        'xNET New procedure 20140408
        bAddInvoice = False
        bAddPayment = False
        bCancel = False
        bFoundPayLine = True

        sFormatType = "Dorbevio_Salary_UK"

        sImportLineBuffer = Trim(sImportLineBuffer)

        ' Fetch remittalinetype 1
        sI_Account = oCargo.I_Account
        sE_Name = xDelim(sImportLineBuffer, ",", 3, """", "", "")
        sE_Account = xDelim(sImportLineBuffer, ",", 2, """", "", "")
        ' Account numbers are left-padded to eight digits: "123456" becomes "00123456".
        sE_Account = PadLeft(sE_Account, 8, "0")

        dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
        MON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 4, """", "", ""), "", ".", True, False)
        sREF_Own = sE_Name
        ' Salary rows use pay type "S". The other UK CSV readers use "M".
        sPayType = "S"
        sPayCode = "200"
        eBANK_BranchType = BankBranchType.SortCode
        sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 1, """", "", ""), "-", "")
        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"
        sMON_AccountCurrency = "GBP"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100
        bAddInvoice = True
        bAddPayment = True

        If bAddInvoice Then
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = VB_Profile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.REF_Own = sREF_Own

            oFreetext = oInvoice.Freetexts.Add("")
            oFreetext.Text = xDelim(sImportLineBuffer, ",", 5, """", "", "")
            ' An empty fifth column falls back to a fixed free text.
            If EmptyString(oFreetext.Text) Then
                oFreetext.Text = "Dorbevio Limited"
            End If

        End If

        If bAddPayment Then
            ' New accountno;
            If bProfileInUse = True Then
                ' Use <Account> in filesetup  to decide which account we should used
                ' Return 0: New C/A, account is set up in PelnoVik but at wrong freetext
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' No more data?
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False) 'XNET 09.08.2010 changed from ReadTBIEndToEndRecord(oFile)
        Else
            sImportLineBuffer = vbNullString
        End If

        ' Set amounts
        AddInvoiceAmountOnPayment()

        ReadDorbevio_Salary_UK = sImportLineBuffer

    End Function
    Private Function ReadBELNEZA_UK() As String
        ' Design overview;
        ' ================
        ' Import a file with payments UK
        ' The file uses commas as separators, and " to terminate strings with a comma in it
        ' The file has colheadings in row 1
        ' Each row corresponds to a transaction
        'Example
        'Bank Name,Sort Code,Bank Account,Beneficiaries Registered Name,Beneficiaries ACC No.,Amount in GBP,Filler,Filler,Filler,Filler,Filler,Filler

        Dim bFoundPayLine As Boolean
        Dim bAddInvoice, bAddPayment As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bx As Boolean
        Dim sNetsErrorText As String
        Dim sNetsOK As String
        Dim sTmpAccNo As String

        'xNET New procedure 20140408
        bAddInvoice = False
        bAddPayment = False
        bCancel = False
        bFoundPayLine = True

        sFormatType = "BELNEZA_UK"

        sImportLineBuffer = Trim(sImportLineBuffer)

        ' Fetch remittalinetype 1
        sI_Account = xDelim(sImportLineBuffer, ",", 6, """", "", "")
        sE_Name = xDelim(sImportLineBuffer, ",", 1, """", "", "")
        sE_Account = xDelim(sImportLineBuffer, ",", 3, """", "", "")
        sE_Account = PadLeft(sE_Account, 8, "0")
        dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
        MON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 4, """", "", ""), "", ".", True, False)
        sREF_Own = sE_Name
        sPayType = "M"
        sPayCode = "200"
        eBANK_BranchType = BankBranchType.SortCode
        sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 2, """", "", ""), "-", "")
        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"
        sMON_AccountCurrency = "GBP"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100
        bAddInvoice = True
        bAddPayment = True

        If bAddInvoice Then
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = VB_Profile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.REF_Own = sREF_Own

            oFreetext = oInvoice.Freetexts.Add("")
            oFreetext.Text = xDelim(sImportLineBuffer, ",", 5, """", "", "")
            ' An empty fifth column falls back to a fixed free text.
            If EmptyString(oFreetext.Text) Then
                oFreetext.Text = "BELNEZA"
            End If

        End If

        If bAddPayment Then
            ' New accountno;
            If bProfileInUse = True Then
                ' Use <Account> in filesetup  to decide which account we should used
                ' Return 0: New C/A, account is set up in PelnoVik but at wrong freetext
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' No more data?
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False) 'XNET 09.08.2010 changed from ReadTBIEndToEndRecord(oFile)
        Else
            sImportLineBuffer = vbNullString
        End If

        AddInvoiceAmountOnPayment()

        ReadBELNEZA_UK = sImportLineBuffer

    End Function
    Private Function ReadSpike_UK() As String
        ' Designed for UK
        '====================================================

        Dim bFoundPayLine As Boolean
        Dim bAddInvoice, bAddPayment As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bx As Boolean
        Dim sNetsErrorText As String
        Dim sNetsOK As String
        Dim sTmpAccNo As String
        Dim sDate As String

        bAddInvoice = False
        bAddPayment = False
        bCancel = False
        bFoundPayLine = True
        sFormatType = "Spike_UK"

        sImportLineBuffer = Trim(sImportLineBuffer)

        ' Fetch remittalinetype 1
        sDate = xDelim(sImportLineBuffer, ",", 1, """", "", "")
        ' The first column is read as dd?mm?yy, with any separator at positions 3 and 6.
        ' "15/03/24" gives 15 March 2024, and every year is placed in 2000-2099.
        dDate_Payment = DateSerial(CInt("20" & Right(sDate, 2)), CInt(Mid(sDate, 4, 2)), CInt(Left(sDate, 2)))

        ' Every field is trimmed, because this layout pads values with spaces inside the quotes.
        sI_Account = Trim(xDelim(sImportLineBuffer, ",", 3, """", "", ""))
        sE_Name = Trim(xDelim(sImportLineBuffer, ",", 6, """", "", ""))
        sE_Account = Trim(xDelim(sImportLineBuffer, ",", 7, """", "", ""))
        sE_Account = PadLeft(sE_Account, 8, "0")
        eBANK_BranchType = BankBranchType.SortCode
        sBANK_BranchNo = Replace(xDelim(sImportLineBuffer, ",", 9, """", "", ""), "-", "")
        MON_InvoiceAmount = ConvertToAmount(xDelim(sImportLineBuffer, ",", 11, """", "", ""), "", ".", True, False)
        sREF_Own = sE_Name
        sPayType = "M"
        sPayCode = "200"
        sMON_TransferCurrency = "GBP"
        sMON_InvoiceCurrency = "GBP"
        sMON_AccountCurrency = "GBP"
        nMON_AccountExchRate = 100
        nMON_LocalExchRate = 100
        bAddInvoice = True
        bAddPayment = True

        If bAddInvoice Then
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = VB_Profile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.REF_Own = sREF_Own

            oFreetext = oInvoice.Freetexts.Add("")
            ' The free text is column 10, with a fixed fallback when it is empty.
            oFreetext.Text = Trim(xDelim(sImportLineBuffer, ",", 10, """", "", ""))
            If EmptyString(oFreetext.Text) Then
                oFreetext.Text = "Northgate Energy"
            End If

        End If

        If bAddPayment Then
            ' New accountno;
            If bProfileInUse = True Then
                ' Use <Account> in filesetup  to decide which account we should used
                ' Return 0: New C/A, account is set up in PelnoVik but at wrong freetext
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' No more data?
        If Not oFile.AtEndOfStream Then
            sImportLineBuffer = ReadGenericRecord(oFile, False) 'XNET 09.08.2010 changed from ReadTBIEndToEndRecord(oFile)
        Else
            sImportLineBuffer = vbNullString
        End If

        AddInvoiceAmountOnPayment()

        ReadSpike_UK = sImportLineBuffer

    End Function

End Class
