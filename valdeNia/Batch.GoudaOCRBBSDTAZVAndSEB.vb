Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports VB = Microsoft.VisualBasic

Partial Public Class Batch

#Region "Local variables used by class"

    ' XNET 17.12.2012
#End Region

    Private Function ReadValrobexJDE_GoudaOCRBBS() As String

        Dim bNewBatch As Boolean
        Dim sBatchID As String = ""
        Dim e As Payment

        ' A typical format would be:
        ' HDRNY090088J3520121130135721
        ' SEGNY09010706090918161220003019493
        ' REFBAQ3 3289616.56NO901517600639****                                                                    3019493
        ' SEGNY09011412019270551220003019493
        ' REFBAQ3 OCR000070002035468814  0902****                                                                  OCR0020403989-
        ' BTXBAQ300340019912011019270551530821491580151605"

        ' Added 12.12.2013 - New way of deciding how to make payments; (changed 28.02.2014 for BBS change)
        ' XNET - 10.11.2010
        ' If a record has a PurposeCode = "00000" then the amount is to be put into a separate account/invoicenr
        ' If a record has a PurposeCode = "20500" then the amount is to be put into another separate account/invoicenr
        ' All other remaining records, are to be merged into a total value, and put into an account / invoicenr


        sFormatType = "ReadValrobexJDE_GoudaOCRBBS" ' Don't change, tied to profiles

        bNewBatch = False
        Do While True
            e = oPayments.Add("")
            With e
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                ' 16.03.2020
                sImportLineBuffer = .Import(sImportLineBuffer)
            End With
            bNewBatch = True
            ' The loop stops at end of file, on an empty buffer, or when the next line starts with
            ' "NY090088". That line is not imported here and is returned to the caller.
            If oFile.AtEndOfStream Or EmptyString(sImportLineBuffer) Or Left(sImportLineBuffer, 8) = "NY090088" Then
                Exit Do
            End If
        Loop

        ' XNET - 10.11.2010
        ' Add up the amounts for PurposeCode "00000", "20500" and all other records
        Dim nFirstAmount As Double
        Dim nSecondAmount As Double
        Dim nThirdAmount As Double
        Dim eFirst As Payment
        Dim eSecond As Payment
        Dim eThird As Payment
        Dim sNewAccount As String
        Dim bFoundFirst As Boolean
        Dim bFoundSecond As Boolean
        Dim bFoundThird As Boolean
        Dim eNewPayment As Payment

        nFirstAmount = 0
        nSecondAmount = 0
        nThirdAmount = 0

        e = Nothing
        eFirst = Nothing
        eSecond = Nothing
        eThird = Nothing
        sNewAccount = ""
        bFoundFirst = False
        bFoundSecond = False
        bFoundThird = False
        eNewPayment = Nothing

        ' Payments fall into three groups by PurposeCode: "00000", "20500" and everything else.
        ' Summary payments are added only after this loop, so they never count towards the sums.
        ' eFirst, eSecond and eThird keep the last payment of each group as the template.
        For Each e In Me.Payments

            If e.PurposeCode.ToUpper = "00000" Then

                nFirstAmount = nFirstAmount + e.MON_InvoiceAmount
                bFoundFirst = True
                eFirst = e

            ElseIf e.PurposeCode.ToUpper = "20500" Then

                nSecondAmount = nSecondAmount + e.MON_InvoiceAmount
                bFoundSecond = True
                eSecond = e

            Else

                nThirdAmount = nThirdAmount + e.MON_InvoiceAmount
                bFoundThird = True
                eThird = e

            End If
        Next e
        e = Nothing

        If bFoundFirst Then
            ' Add the extra payment:
            eNewPayment = eFirst
            ' For example, "00000" records of 100 and 250 give a summary payment copied from the
            ' last of them, carrying -350 on the payment and its first invoice, so it offsets the
            ' group.
            e = oPayments.Add("")
            ' Create a new payment
            CopyPaymentObject(eNewPayment, e, -1)
            ' The descriptive text is set first because GoudaOCRBBS_Mapping receives E_Account as
            ' input. The mapping result then replaces the account.
            e.E_Account = "Sum of all '00000' records in the file"
            ' Invoices.Item(1) requires the template payment to have at least one invoice.
            ' REF_EndToEnd is passed to the mapping before it is cleared below.
            sNewAccount = e.EvtetroOCRBBS_Mapping("NO", e.E_Account, e.E_AccountPrefix, e.ExtraD1, e.ExtraD2, e.REF_Bank1, e.REF_EndToEnd, e.Invoices.Item(1).InvoiceNo, "Total")
            nFirstAmount = nFirstAmount * -1
            e.E_Account = sNewAccount
            e.MON_InvoiceAmount = nFirstAmount
            e.MON_TransferredAmount = nFirstAmount
            e.Invoices.Item(1).MON_InvoiceAmount = nFirstAmount
            e.Invoices.Item(1).MON_TransferredAmount = nFirstAmount
            ' 16.03.2020
            e.REF_EndToEnd = ""
            ' Payment totals are rebuilt after the direct amount assignments above.
            e.AddInvoiceAmountOnPayment()
            e.AddTransferredAmountOnPayment()
        End If
        ' Same steps as for "00000", for the "20500" group.
        If bFoundSecond Then
            ' Add the extra payment:
            eNewPayment = eSecond
            e = oPayments.Add("")
            ' Create a new payment
            CopyPaymentObject(eNewPayment, e, -1)
            e.E_Account = "Sum of all '20500' records in the file"
            sNewAccount = e.EvtetroOCRBBS_Mapping("NO", e.E_Account, e.E_AccountPrefix, e.ExtraD1, e.ExtraD2, e.REF_Bank1, e.REF_EndToEnd, e.Invoices.Item(1).InvoiceNo, "Total")
            nSecondAmount = nSecondAmount * -1
            e.E_Account = sNewAccount
            e.MON_InvoiceAmount = nSecondAmount
            e.MON_TransferredAmount = nSecondAmount
            e.Invoices.Item(1).MON_InvoiceAmount = nSecondAmount
            e.Invoices.Item(1).MON_TransferredAmount = nSecondAmount
            ' 16.03.2020
            e.REF_EndToEnd = ""
            e.AddInvoiceAmountOnPayment()
            e.AddTransferredAmountOnPayment()
        End If
        ' Same steps again for all remaining purpose codes.
        If bFoundThird Then
            ' Add the extra payment:
            eNewPayment = eThird
            e = oPayments.Add("")
            ' Create a new payment
            CopyPaymentObject(eNewPayment, e, -1)
            e.E_Account = "Sum of all other records in file"
            sNewAccount = e.EvtetroOCRBBS_Mapping("NO", e.E_Account, e.E_AccountPrefix, e.ExtraD1, e.ExtraD2, e.REF_Bank1, e.REF_EndToEnd, e.Invoices.Item(1).InvoiceNo, "Total")
            nThirdAmount = nThirdAmount * -1
            e.E_Account = sNewAccount
            e.MON_InvoiceAmount = nThirdAmount
            e.MON_TransferredAmount = nThirdAmount
            e.Invoices.Item(1).MON_InvoiceAmount = nThirdAmount
            e.Invoices.Item(1).MON_TransferredAmount = nThirdAmount
            ' 16.03.2020
            e.REF_EndToEnd = ""
            e.AddInvoiceAmountOnPayment()
            e.AddTransferredAmountOnPayment()
        End If

        ' Batch totals are built only after the summary payments are added.
        Call AddInvoiceAmountOnBatch()
        Call AddTransferredAmountOnBatch()

        ReadValrobexJDE_GoudaOCRBBS = sImportLineBuffer

    End Function
    Private Function ReadDTAZV() As String

        ' New ImportFormat introduced 24.04.2009
        ' Germany, File format from Postbank.
        ' Read the special format

        ', 16.12.2011 : 0 records mellom transaksjoner er lov, men da er kontoreferanse mangler (start i kolonne 1)


        Dim nSumData As Double
        Dim oPayment As Payment

        Dim bReadBatchTotals As Boolean = False

        Do While True
            ' Only "0768T" lines start a payment. A "0256Z" line ends the batch and stays in the
            ' buffer for the total checks. Any other start is reported as an import error.
            If Mid(sImportLineBuffer, 1, 5) = "0768T" Then
                oPayment = oPayments.Add("") ' New
                With oPayment
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    ' 16.03.2020
                    sImportLineBuffer = .Import(sImportLineBuffer)
                End With
            ElseIf Mid(sImportLineBuffer, 1, 5) = "0256Z" Then
                bReadBatchTotals = True
                Exit Do
            Else
                ' 16.03.2020 - New
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10024-020", "", "", "", 0)
            End If

            ' The loop leaves here only at end of stream with an empty or "ERROR" buffer;
            ' otherwise it runs until a "0256Z" line.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If
        Loop

        If bReadBatchTotals Then

            ' The Z-record carries the expected payment count in columns 21-35 and the expected
            ' amount total in columns 6-20. Both are checked against the payments read in this
            ' call.
            nSumData = 0
            ' Sum the numberof stmts up
            ' 16.03.2020
            If Not Payments.Count = Val(Mid$(sImportLineBuffer, 21, 15)) Then
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10030-020", Payments.Count, Val(Mid$(sImportLineBuffer, 21, 15)), "", 0)
            End If
            For Each oPayment In Payments
                ' Amounts are held in hundredths, but the Z-record total is in whole units, so
                ' each payment is truncated before it is added. For example, 1234567 and 50099
                ' give 12345 + 500 = 12845, which must equal Val of columns 6-20.
                nSumData = nSumData + Int(oPayment.MON_InvoiceAmount / 100)
            Next oPayment
            ' Sum the amounts up
            If Not nSumData = Val(Mid$(sImportLineBuffer, 6, 15)) Then
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10031-020", Trim(Str(nSumData)), Mid$(sImportLineBuffer, 6, 15), "Total Amount", 0)
            End If

            ' With status "00" or "01" only the invoice total is built for the batch; other
            ' statuses also build the transferred total.
            If sStatusCode = "00" Or StatusCode = "01" Then
                Call AddInvoiceAmountOnBatch()
            Else
                Call AddInvoiceAmountOnBatch()
                Call AddTransferredAmountOnBatch()
            End If
            ' Drops the first 256 characters, the Z-record, and hands whatever follows back to the
            ' caller as the next line.
            sImportLineBuffer = Mid$(sImportLineBuffer, 257)
            ReadDTAZV = sImportLineBuffer
        Else
            ' 16.03.2020 - New
            BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10029-020", "", "", "", 0)
        End If


    End Function
    Private Function ReadSyronex() As String
        Dim bNewBatch As Boolean
        Dim oPayment As Payment
        On Error GoTo ERR_ReadSyronex

        ' Typical format
        'F1001X         GIROT AS  09212009NOK0311956880086030030005596                                                                                                                                               

        '********************************************************************************
        'USE THIS ONE ONLY - IF PROBLEMS; CHECK SOURCES OF SYRONEX-MET PROFILE
        'This one only handles OVB which imports into PelnoVik in Syronex format,
        'typical format from BBS
        '********************************************************************************
        sFormatType = "Syronex" ' Don't change, tied to profiles

        bNewBatch = False
        ' Each pass imports one payment. The loop ends only when Import leaves the buffer empty.
        Do While True
            oPayment = oPayments.Add("")
            With oPayment
                .objFile = oFile
                .VB_Profile = oProfile
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                ' 16.03.2020
                sImportLineBuffer = .Import(sImportLineBuffer)
            End With
            bNewBatch = True
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
        Loop

        ' Only the invoice total is built here, not the transferred total.
        Call AddInvoiceAmountOnBatch()

        ReadSyronex = sImportLineBuffer

        Exit Function

' Any error is raised again with this routine named as its source.
ERR_ReadSyronex:

        ' Error handling
        ' 30.05.2018 Changed signature
        Err.Raise(Err.Number, "ReadSyronex - Batch", Err.Description)

    End Function
	
    Private Function ReadSEB_CI_Incoming() As String

        ' only used for swift.
        ' Bankone payments are read/handled in ReadBankgirot
        ' The difference is that up to this format, we have not, as in ReadBankgirot, imported the payments, so
        ' we must start with this here.

        ' Payments exported in this format may be written for 1 or more bank accounts
        ' Each bank account should have an associated BIC
        ' Export account in first record is used to "mark" the records for a certain Batch in PelnoVik
        ' If we find an account number in the file that is not same as cargo.I_Account, then we have a new Batch
        '(Assign cargo.I_Account)


        ' records:
        ' Record type "23", 1 record per object:
        ' Fields:
        ' 1;1;2;"23"
        ' 2;3;17;CustomerAccountIdentifier
        ' 3;19;30;CustomerCompanyId
        ' 4;49;2;ProcessType 00 or 01
        ' 5;50;2;"RO"
        ' 6;52;19;Free
        ' Av1;71;12;"Betalingskort                                       " SEB Visma i åpningsfelt
        '"23";"  823-1-21021               ";"922500000000";;"RO";"";83095,87;;;;;2;;;0;""

        ' Record type "71", 1 record per object:
        ' Fields:
        ' 1;1;2;"71"
        ' 2;3;1;Debitcode 1=debit, 9 = motkonto
        ' 3;4;15;Amount * 100
        ' 4;19;4;Difference between booking date and maturity date
        ' 5;23;11;AccountNumber
        ' 6;34;13;"0"
        ' 7;47;5;"NORW0"
        ' 8;52;2;;chr(0)
        ' 9;60;35;Text
        '"71";"1";"000000000006088";"3009";"28490137467";"0";"NORW0";"";"FA NR 1000016651                    ";"";"Betaling kupongartikkel";;""

        ' Record type "72", several allowed per object:
        ' Fields:
        ' 1;1;2;"72"
        ' 2;3;2;Delivery code (1 = England, 2 = Sweden,3 = SHAreholders
        ' 3;5;35;Text
        ' 4;40;2;blank
        ' 5;42;8;Transactiondate YYYYMMDD
        ' 6;50;13;Customerengagementno
        ' Av1;52;7;SEB Visma betalingsidentifikator
        ' 7;63;1;transaksjonskode (sparebank1)
        ' 8;64;3;"   "
        ' Av2;67;1;SEB Visma : 0 eller 1: 0 betyr ordinær overføring, 1 betyr at det også finnes EIK-record
        ' Av3;68;2;SEB Visma : antall overføringer i oppdraget kan være mer enn 1
        '"72";"1";"                                   SPp0118 1774";"";"20090416";"0000713";"";""


        ' Record type "73", several allowed per object:
        ' Fields:
        ' 1;1;2;"73"
        ' 2;3;35;Text
        ' 3;38;34;Customerengagementno
        ' 4;42;4;8063
        ' 5;56;14;OrgNo
        '"";""

        ' Record type "89", 1 record per object:
        ' Fields:
        ' 1;1;2;"89"
        ' 2;3;17;CustomerAccountIdentifier
        ' 3;19;30;CustomerCompanyId
        ' 4;49;2;ProcessType 00 or 01
        ' 5;50;2;"RO"
        ' 6;52;19;Free
        ' Av1;71;12;"Betalingskort"                                              Pos_4;SEB Visma i avslutningsfelt
        '"89";"  823-1-21021               ";"922500000000";;"RO";"";83095,87;;;;;;"";""


        ' Typical example:
        '"23";"  823-1-21021               ";"922500000000";;"RO";"";83095,87;;;;;2;;;0;"Betalingskort                                                                                                      "
        '"71";"1";"000000000006088";"3009";"28490137467";"0";"NORW0";"";"FA NR 1000016651                    ";"";"Betaling kupongartikkel";"   ";"";;""
        '"71";"1";"000000000155238";"3008";"76080300958";"0";"NORW0";"";"FA NR 1000016817                    ";"";"Betaling kupongartikkel";"   ";"";;""
        '"71";"1";"000000000010279";"3006";"36544975967";"0";"NORW0";"";"FA NR 1000016831                    ";"";"Betaling kupongartikkel";"   ";"";;""
        '"71";"1";"000000000328780";"3005";"36064967909";"0";"NORW0";"";"FA NR 1000016641                    ";"";"Betaling kupongartikkel";"   ";"";;""
        '"71";"1";"000000000230494";"3004";"14085467351";"0";"NORW0";"";"FA NR 1000016641                    ";"";"Betaling kupongartikkel";"   ";"";;""
        '"72";"1";"                                   SPp0118 1774";"";"20090416";"0000713";"";""
        '"73";"";"";"";"";"";"8063";"12345678"

        '"72";"1";"                                   SPp0118 1774";"";"20080416";"0000713";"";""
        '"89";"  823-1-21021               ";"922500000000";;"RO";"";83095,87;;;;;;"";"Betalingskort                                                                                                      "

        ' +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        ' As order payments, 200000220 090930
        ' + SEB sender 2 records for each "order", 23 and 89, the 23/89 have some common information; Account and CompanyNo.
        ' It SEEMS that "89" always tell us if adjusting(mellombr) is to be taken place
        ' Which adjusting account to be found for this account may be a problem, since several accounts may share this adjusting account:
        ' could also use the 23-account for RO-payments, the 89-account for RI-payments
        ' Differences between 23 and 89-records;
        ' 1. After first 52 positions, there is a difference:
        ' 23 line: 13-35 are blank
        ' 89 line: 13-23 contains "Betalingskort", rest is blank

        ' Adjusting still not decided how handled
        ' More discussions to be held when adjusting may be needed

        ' We will first treat only Incoming payments from SEB in this format (i.e. Bankgirot only)
        ' ++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        ' We will remember the first character of the "IDENT" value (position 4 in string)
        ' Should be P for PlusGiro
        ' Should be B for BankOne
        '20091201 - ;0000000000000000000000081549445;0000000000001920530;000000000000000002300;140911;000102183100;000163458600008107;
        '         - ;;Betalingskort 6; BEV ;         ;                                ;
        'Disse viser ikke korrekt belop. Vi haper det lar seg gjore.

        ' STRUCTURE OF EIK-record
        '   16 - Amt Beløp
        ' 17 v - Amt Beløp
        ' 18-30 Beløp for betaling (bokført beløp)
        '   31 GBP-kode
        '   32 - Faste data
        '   33 - Faste data
        '   34 - Faste data
        '   35 - Faste data
        '   36 - Betalerident /fast 0
        ' 37-50 Underdokumentnr/Fakturanr/regnr./ +
        ' hvis sendernr. er angitt i Fase 1.
        '   51 - ref Pose 1
        '   52 Posetype, et tall/tekst 1 posisjon
        ' 53-62 Posenr.
        '   63 - Dataelement 1
        '   64 Dataelementtype, et tall/tekst 1 posisjon
        ' 65-74 Fri tekst
        ' 75-81 Organisasjonsnr.
        ' Dvs. maks en Pose/Dataelement av hver type
        'dvs. kun ref.19 enn så lenge
        '----------------------------------
        Dim i As String
        Dim l As String
        Dim x As String
        Dim sAccount As String
        Dim oPayment As Payment
        Dim bNewPayment, bNewBatch As Boolean
        Dim bImportPayment As Boolean
        Dim dAmount As Double
        Dim bFirstTime As Boolean
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account

        '---------
        i = ";" ' delimiter to "fields"
        ' Fields are split on ";" and quoted with double quotes, as the examples show; l is passed
        ' to xDelim with every field read.
        l = """"  ' ignore blanks

        bNewBatch = False ' new 22.01.2011
        sFormatType = "SEB_CI_Incoming"

        Do While True
            ' records:
            ' Record type "23"
            ' Record type "71"
            ' Record type "72"
            ' Record type "73"
            ' Record type "89"

            ' for now, disregard reading 23/89, and simply write the info in the Bankone-format
            bImportPayment = True

            ' New code to handle the first check, new account/BIC :
            sAccount = xDelim(sImportLineBuffer, i, 1, l, "", "")
            ' Field 1 is the customer account. When it changes, the BIC is looked up across every
            ' file setup and client of the profile, and the first account match wins. Clearing
            ' BANK_I_SWIFTCode first lets the checks below tell whether a match was found.
            If sAccount <> oCargo.I_Account And bProfileInUse = True Then
                oCargo.BANK_I_SWIFTCode = ""

                ' find which client this account belongs to:
                For Each oFileSetup In VB_Profile.FileSetups
                    ' Find first SendersReference in ClientsCollection
                    For Each oClient In oFileSetup.Clients
                        For Each oaccount In oClient.Accounts
                            If sAccount = oaccount.Account Then
                                oCargo.BANK_I_SWIFTCode = UCase(oaccount.SWIFTAddress)
                                oCargo.I_Account = sAccount
                                Exit For
                            End If
                        Next
                        If oCargo.BANK_I_SWIFTCode <> "" Then
                            Exit For
                        End If
                    Next
                    If oCargo.BANK_I_SWIFTCode <> "" Then
                        Exit For
                    End If
                Next
                ' No match stops the whole import: the user is told, and "ERROR" is both returned
                ' and left in the buffer.
                If oCargo.BANK_I_SWIFTCode = "" Then
                    MsgBox("Finner ikke Swift (BIC) for konto " & sAccount & " i PelnoViks klientoppsett.", MsgBoxStyle.Critical, "Trenger Swift (BIC)")
                    sImportLineBuffer = "ERROR"
                    ReadSEB_CI_Incoming = "ERROR"
                    Exit Function
                End If
                If oCargo.BANK_I_SWIFTCode <> "" Then
                    ' A new account after payments were read ends this batch. The line stays in
                    ' the buffer to open the next one.
                    If oCargo.StatusCode <> "first" And oPayments.Count > 0 Then ' FIX;29.03.2011 Exit only if not first
                        Exit Do
                    Else
                        oCargo.StatusCode = "notfirst"
                    End If
                End If
            End If
            If Len(sImportLineBuffer) > 0 Then

                ' Characters 5-6 of a BIC are its country code, so Norwegian and German accounts
                ' get different record handling.
                If Mid(oCargo.BANK_I_SWIFTCode, 5, 2) = "NO" Then

                    ' A 23-record ??
                    x = xDelim(sImportLineBuffer, i, 6, l, "", "")
                    If x.Length < 13 Then
                        ' Pad the first field with 0
                        x = PadRight(x, 13, "0")
                    End If
                    ' 4 June 2013 - For some 23's SEB Visma don't fill the text with 0, but blanks.
                    ' Kontrollere at det er 13 blank eller 13 nuller
                    If x.Substring(0, 13).ToUpper = "BETALINGSKORT" Then
                        ' It seems to be a payment from a paymentcard, 
                        ' do the rest like ordinary 23-records
                        x = x
                    End If

                    ' A record with empty fields 11 and 13, field 10 all zeros and no
                    ' "BETALINGSKORT" text is taken as the batch sum record. Its amount (field 5,
                    ' spaces removed, "," as decimal sign) must equal dAmount, the sum of the
                    ' payments imported in this call. Amounts are in hundredths, as the message
                    ' divides by 100.
                    If xDelim(sImportLineBuffer, i, 13, l, "", "") = "" And (xDelim(sImportLineBuffer, i, 10, l, "", "") = "00000000000" Or xDelim(sImportLineBuffer, i, 10, l, "", "") = "0") And xDelim(sImportLineBuffer, i, 11, l, "", "") = "" And x.Substring(0, 13).ToUpper <> "BETALINGSKORT" Then
                        'Sometimes the text "BETALINGSKORT" is split into 2 colums at the end of the record,
                        '----- 13 00000000000 2 Betalingskort
                        'so accept this record as a 23-record

                        x = Replace(xDelim(sImportLineBuffer, i, 5, l, "", ""), " ", "") ' Changed 27.12.2013
                        nMON_InvoiceAmount = ConvertToAmount(x, ",", ".", True, False)
                        nMON_TransferredAmount = nMON_InvoiceAmount

                        bNewPayment = True

                        If dAmount <> nMON_InvoiceAmount Then
                            ' Dette sjekken er gjort for å overvinne sjeldne problemer med at noen poster mangler
                            ' Kjent problem i 2007 med en av SEBs kunder
                            MsgBox("Avvik mellom buntsum og sum av enkeltbetalinger" & vbCrLf & "Buntsum: " & Format(nMON_InvoiceAmount / 100, "##,#00.00") & vbCrLf & "Sum av betalinger: " & Format(dAmount / 100, "##,#00.00") & vbCrLf & "Vi avbryter import." & vbCrLf & "Ta kontakt med Contoso ", MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, "Feil i importfil")
                            sImportLineBuffer = "ERROR"
                            ReadSEB_CI_Incoming = "ERROR"
                            Exit Function
                        End If
                        ' After the sum record the next line is read, plus one more if fields 3 to
                        ' 5 are empty, so only a payment line is left in the buffer.
                        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

                        ' Hvis det kommer en 23-record først, og en tom verdi bakerst
                        ' så blir denne lest og kan være årskjelen til
                        ' "Fil som kommer inn om morgenen krasjer i Filter alle"
                        ' Kun riktige Bankone-poster MÅ inn i variabelen sImportLineBuffer
                        ' Løses ved å hvis 1-ste verdi i 23-record er "140101" og 4-te felt = '00000000000'
                        '  og 5-te felt er tomt og
                        '  og 6-te felt er tomt
                        '  så lese neste record

                        If EmptyString(xDelim(sImportLineBuffer, i, 3, l, "", "")) And EmptyString(xDelim(sImportLineBuffer, i, 4, l, "", "")) And EmptyString(xDelim(sImportLineBuffer, i, 5, l, "", "")) Then

                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                        End If

                    ElseIf bNewBatch Then ' OK with 230608
                        ' 28.09.2008
                        ' Added checks for bNewPayment, for some reason bNewPayment leads us to
                        ' try to split on Reference 7, even if we are later in processes/not reading a 23 now.
                        ' and we end up with a bug
                        ' Under to certain conditions, can't remember which, we may get a "23"-record, but
                        ' in these circumstances the REF_Bank is found further down in the file.
                        ' At least the layout checked and fixed will include a lot of the choICES present in PelnoVik
                        ' today.
                        If xDelim(sImportLineBuffer, i, 13, l, "", "") = "" And xDelim(sImportLineBuffer, i, 7, l, "", "") = sREF_Bank Then

                            ' 20000000000000203  40201000001039 230608
                            ' 00000000000000446  61202000800002 230608
                            ' ;                  ;              ;00000000000000446;61202000800002;

                            ' One more check; Sometimes we see that the text "BETALINGSKORT" is found as an addition at the end
                            ' of the 23-line; as follows (the linebreaks is inserted here to explain the record-code);
                            '    20000000000000203 40201000001039
                            '              Betalingskort
                            '00000000000000446
                            '61202000800002

                            ' Final line ("30201000xxxxxx") belongs to next "batch", and must not be read here

                            bNewPayment = True
                            ' Once a payment has been imported, a record with empty field 13 and
                            ' the same field 7 as before closes the batch. It is consumed, not
                            ' imported, and the line after it (skipping an empty one) is left for
                            ' the next call.
                            bImportPayment = False
                            ' New 04.09.2008
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)

                            ' Hvis det kommer en 23-record først, og en tom verdi bakerst
                            ' så blir denne lest og kan være årskjelen til
                            ' "Fil som kommer inn om morgenen krasjer i Filter alle"
                            ' Kun riktige Bankone-poster MÅ inn i variabelen sImportLineBuffer
                            ' Løses ved å hvis 1-ste verdi i 23-record er "140101" og 4-te felt = '00000000000'
                            '  og 5-te felt er tomt og
                            '  og 6-te felt er tomt
                            '  så lese neste record
                            If EmptyString(xDelim(sImportLineBuffer, i, 3, l, "", "")) And EmptyString(xDelim(sImportLineBuffer, i, 4, l, "", "")) And EmptyString(xDelim(sImportLineBuffer, i, 5, l, "", "")) Then

                                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                            End If
                            Exit Do
                        End If
                    End If
                ElseIf Mid(oCargo.BANK_I_SWIFTCode, 5, 2) = "DE" Then
                    ' A "Cash Pool Ausgleich" record for a German account is not imported. It and
                    ' an empty record after it are read past.
                    If xDelim(sImportLineBuffer, i, 6, l, "", "") = "Cash Pool Ausgleich" Then
                        ' 16.09.2013
                        ' Hvis det kommer en 23-record først, og en tom verdi bakerst
                        ' så blir denne lest og kan være årskjelen til
                        ' "Fil som kommer inn om morgenen krasjer i Filter alle"
                        ' Kun riktige Bankone-poster MÅ inn i variabelen sImportLineBuffer
                        ' Løses ved å hvis 1-ste verdi i 23-record er "140101" og 4-te felt = '00000000000'
                        '  og 5-te felt er tomt og
                        '  og 6-te felt er tomt
                        '  så lese neste record
                        sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                        If EmptyString(xDelim(sImportLineBuffer, i, 3, l, "", "")) And EmptyString(xDelim(sImportLineBuffer, i, 4, l, "", "")) And EmptyString(xDelim(sImportLineBuffer, i, 5, l, "", "")) Then
                            sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                        End If
                        bNewPayment = True
                        bImportPayment = False
                    End If
                Else
                    ' Was Bnewbatch = True
                    bNewPayment = True
                End If

                If Mid(oCargo.BANK_I_SWIFTCode, 5, 2) = "NO" Then
                    ' For Norwegian accounts, a change in field 7 starts a new batch once payments
                    ' exist. sREF_Bank still holds the previous record's value here, because it is
                    ' updated only after this check. It is a class field, so it also carries over
                    ' between calls on the same object.
                    If Not xDelim(sImportLineBuffer, i, 7, l, "", "") = sREF_Bank And oPayments.Count > 0 Then
                        Exit Do
                    End If
                End If
                ' New code 07.08.2018
                sREF_Bank = xDelim(sImportLineBuffer, i, 7, l, "", "")


                If bImportPayment Then
                    oPayment = oPayments.Add("")
                    ' Create a new payment
                    With oPayment
                        .objFile = oFile
                        .VB_Profile = oProfile
                        .ImportFormat = iImportFormat
                        .StatusCode = sStatusCode
                        ' 16.03.2020
                        sImportLineBuffer = .Import(sImportLineBuffer)
                    End With
                    ' dAmount adds up the invoice amounts of payments imported in this call, for
                    ' the check against the sum record.
                    bNewBatch = True
                    ' Make a check for valid amount within the batch
                    dAmount = dAmount + oPayment.MON_InvoiceAmount
                End If
            End If

            ' An empty or "ERROR" buffer ends the batch. For the ALNETRO_UK special, or when
            ' RunTime() is False, the loop also ends after one pass and no sum record is looked
            ' for.
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            ' 20130618
            If oCargo.Special = "ALNETRO_UK" Or Not RunTime() Then
                ' No adjusting entry for this special, so don't look for it!
                Exit Do
            End If


        Loop
        ' Returns the unconsumed line, which may be "ERROR".
        ReadSEB_CI_Incoming = sImportLineBuffer

    End Function

End Class
