' Turns fixed-width ledger export lines into payment and invoice data, one record per call. Two
' readers handle the records. One reads FileNet files and the other reads JDE/P2000 files. Each
' reader takes the current sImportLineBuffer and adds an invoice to oInvoices. It picks the record
' type from positions 3-6 (ML01 master lines, LE01/LE03 supplier lines, LE02 ledger lines) and
' fills the payment fields from fixed columns. Values that must carry from one record to the next
' (name, voucher counter, voucher key) live on oCargo, so records have to be processed in file
' order. Each reader reads the next line, stores it back and returns it. Option Compare Text makes
' the record-type tests and other string comparisons case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On



Partial Public Class Payment


    ''' <summary>
    ''' Handles exactly one FileNet record, because the Do loop always reaches Exit Do on its first
    ''' pass. The returned string is the next raw line, which is also left in sImportLineBuffer for
    ''' the following call.
    ''' </summary>
    Private Function ReadValrobexJDE_FileNet_XLedger() As String
        Dim oInvoice As valdeNia.Invoice
        Dim bNewPayment As Boolean
        Dim bLastFileRecord As Boolean = False
        Dim bNewInvoice As Boolean
        Dim bFirstRecord As Boolean = True
        Dim bNewBatch As Boolean
        Dim bx As String
        Dim bytStringtobeConverted() As Byte


        Do While True
            bNewPayment = False
            bNewInvoice = False
            bNewBatch = False

            ' A fresh invoice is added for every record, whatever its type, and is tied to the
            ' current file and profile before any field is parsed.
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            ' 31.12.2014 endret til mapping til XLedger unike strenger
            sUnique_ERPID = Left$(sImportLineBuffer, 2)

            'This is the FileNet-file
            If Mid$(Me.sImportLineBuffer, 3, 4) = "ML01" Then
                ' A - MasterLine
                ' -------------
                ' Nye felt i ACA-stringen
                'ML01 Name 1         Name 2            Address 1     Address 2         Address 3  Zip  City       Orgno         VendorNo
                '0   3    7           17                47            77                107        135  139-162    163   171      186   194   200                       220
                sPayType = "AP"
                ' Mid$ is 1-based, so the name is the 30 characters from position 34. Each text
                ' field is trimmed before ReplaceUTF8Characters is applied.
                sE_Name = Trim$(Mid$(sImportLineBuffer, 34, 30))
                sE_Name = vb_Utils.ReplaceUTF8Characters(sE_Name)
                sE_Adr1 = Trim$(Mid$(sImportLineBuffer, 64, 30))
                sE_Adr1 = vb_Utils.ReplaceUTF8Characters(sE_Adr1)
                ' The name becomes name plus first address line, so 'Name' and 'Street 1' give
                ' 'Name - Street 1'. sE_Adr1 still holds the address on its own.
                sE_Name = sE_Name & " - " & sE_Adr1
                sE_Adr2 = Trim$(Mid$(sImportLineBuffer, 94, 30))
                sE_Adr2 = vb_Utils.ReplaceUTF8Characters(sE_Adr2)
                sE_Adr3 = Trim$(Mid$(sImportLineBuffer, 124, 29))
                sE_Adr3 = vb_Utils.ReplaceUTF8Characters(sE_Adr3)
                ' The zip is taken as exactly 4 untrimmed characters from position 154, unlike the
                ' P2000 reader, which trims 5 characters from 153.
                sE_Zip = Mid$(sImportLineBuffer, 154, 4)
                sE_City = Trim$(Mid$(sImportLineBuffer, 158, 24))
                sE_City = vb_Utils.ReplaceUTF8Characters(sE_City)
                sE_OrgNo = Trim$(Mid$(sImportLineBuffer, 182, 14))
                ' The vendor number at positions 204-223 becomes the invoice supplier number; its
                ' F marker is added further down.
                oInvoice.SupplierNo = Trim$(Mid$(sImportLineBuffer, 204, 20))
                oInvoice.SupplierNo = vb_Utils.ReplaceUTF8Characters(oInvoice.SupplierNo)

            ElseIf Mid$(Me.sImportLineBuffer, 3, 4) = "LE01" Then
                ' Line1
                ' -------------
                ' BUSS  DATO      SEK 01SEKREKO   
                ' 10 1609010230485200000000088000000000000
                ' LE01 Company Voucher     Payment   Payment   Valueda Voucher Trace    Line      Line      Line      Line      Invoice   Payee   Payee    Serv.cd.
                '            date      Type    Amount    Currency  Factor  te      no.      origin    ID                    amount    no.      referenc inv.referen
                ' 0    4    6     12        20   26        32        40   43 44   46       47        57        67        77        87        99        119 120      130
                ' LE01 23   0809030319480100000000000040400000000000010000010NOK00000000000000000000000                  000000000000                   EK080900223       
                sPayType = "SU_FileNet" 'Equals level 3 on a order AR/AP
                ' The client code is the raw two-digit value at positions 29-30; the Select Case
                ' below translates it to a five-digit code.
                sI_Client = Mid$(sImportLineBuffer, 29, 2)
                ' The date is rebuilt as yyyyMMdd from a day-month-year field at positions 33-40,
                ' skipping positions 35 and 38, so '15.03.14' becomes '20140315'. The century is
                ' always taken as 20.
                dDate_Payment = vb_Utils.StringToDate("20" & Mid$(sImportLineBuffer, 39, 2) & Mid$(sImportLineBuffer, 36, 2) & Mid$(sImportLineBuffer, 33, 2))
                ' The second date, at positions 41-48, is parsed the same way and serves as both
                ' ERA date and value date.
                dERA_Date = vb_Utils.StringToDate("20" & Mid$(sImportLineBuffer, 47, 2) & Mid$(sImportLineBuffer, 44, 2) & Mid$(sImportLineBuffer, 41, 2))
                dDATE_Value = dERA_Date
                oInvoice.InvoiceNo = Trim$(Mid$(sImportLineBuffer, 49, 10))
                'Mulig denne må oppdateres til at en faktura er per konto...
                nMON_InvoiceAmount = Val(vb_Utils.RemoveLeadingCharacters(Mid$(sImportLineBuffer, 67, 11), "0"))
                ' The amount is the 11 characters at positions 67-77 with leading zeros stripped,
                ' so '00000012500' gives 12500. Invoice and transferred amounts are kept equal.
                nMON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                sREF_EndToEnd = Trim$(Mid$(sImportLineBuffer, 96, 50))
                sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 146, 3)
                ' Mid$ gives an empty string when the line ends before position 146. A field of
                ' spaces is not empty, so it does not get the NOK default.
                If sMON_InvoiceCurrency = "" Then
                    sMON_InvoiceCurrency = "NOK"
                End If
                ' The unique id is the 25 characters from position 149, trimmed.
                oInvoice.Unique_Id = Trim$(Mid$(sImportLineBuffer, 149, 25))
                oInvoice.SupplierNo = Trim$(Mid$(sImportLineBuffer, 204, 20))
                oInvoice.SupplierNo = vb_Utils.ReplaceUTF8Characters(oInvoice.SupplierNo)

            ElseIf Mid$(Me.sImportLineBuffer, 3, 4) = "LE02" Then
                ' Line2
                ' -------------
                ' BUSS  DATO      SEK 01SEKREKO   
                ' 10 1609010230485200000000088000000000000
                ' LE01 Company Voucher     Payment   Payment   Valueda Voucher Trace    Line      Line      Line      Line      Invoice   Payee   Payee    Serv.cd.
                '           date      Type    Amount    Currency  Factor  te      no.      origin    ID                    amount    no.      referenc inv.referen
                ' 0    4    6     12        20   26        32        40   43 44   46       47        57        67        77        87        99        119 120      130
                ' LE01 23   0809030319480100000000000040400000000000010000010NOK00000000000000000000000                  000000000000                   EK080900223       
                sPayType = "GL" 'Equals level 4 on a order AR/AP
                ' Ledger lines carry no name of their own and take the one an earlier LE01 line
                ' stored on oCargo. An LE02 read before any LE01 gets whatever oCargo.E_Name
                ' already held.
                sE_Name = oCargo.E_Name
                sI_Client = Mid$(sImportLineBuffer, 29, 2)
                dDate_Payment = vb_Utils.StringToDate("20" & Mid$(sImportLineBuffer, 39, 2) & Mid$(sImportLineBuffer, 36, 2) & Mid$(sImportLineBuffer, 33, 2))
                dERA_Date = vb_Utils.StringToDate("20" & Mid$(sImportLineBuffer, 47, 2) & Mid$(sImportLineBuffer, 44, 2) & Mid$(sImportLineBuffer, 41, 2))
                dDATE_Value = dERA_Date
                ' The 8-character ledger account at positions 59-66 is kept untrimmed; one value
                ' is remapped further down.
                sE_Account = Mid$(sImportLineBuffer, 59, 8)
                nMON_InvoiceAmount = Val(vb_Utils.RemoveLeadingCharacters(Mid$(sImportLineBuffer, 67, 11), "0"))
                nMON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                ' The account prefix read at positions 78-85 is kept only for LE02 lines.
                sE_AccountPrefix = Trim$(Mid$(sImportLineBuffer, 78, 8))
                sREF_EndToEnd = Trim$(Mid$(sImportLineBuffer, 96, 50))
                sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 146, 3)
                If sMON_InvoiceCurrency = "" Then
                    sMON_InvoiceCurrency = "NOK"
                End If
                oInvoice.SupplierNo = Trim$(Mid$(sImportLineBuffer, 204, 20))


            Else
                ' Any record type other than ML01, LE01 or LE02 stops the import, and the message
                ' carries the whole offending line.
                Throw New Exception("Function: ReadValrobexJDE_FileNet_XLedger_Payment" & vbCrLf & "Feil recordtype" & vbCrLf & sImportLineBuffer)
            End If

            ' BorMot
            If Not (vb_Utils.EmptyString(oInvoice.SupplierNo)) Then
                ' A non-empty supplier number gets the F marker, so '4711' becomes 'F4711'; an
                ' empty one stays empty.
                oInvoice.SupplierNo = "F" & Trim$(oInvoice.SupplierNo)

            End If

            ' The LE01 branch does not set sE_Name, so whatever sE_Name currently holds is saved
            ' on oCargo for the LE02 lines that follow.
            If sPayType = "SU_FileNet" Then
                oCargo.E_Name = sE_Name
            End If

            ' Two-digit client codes map to fixed five-digit codes, so '47' becomes '24718'. A
            ' code not listed stays as the two digits read.
            Select Case sI_Client
                Case "10"
                    sI_Client = "23980"
                Case "19"
                    sI_Client = "25116"
                Case "24"
                    sI_Client = "25118"
                Case "26"
                    sI_Client = "23982"
                Case "34"
                    sI_Client = "24713"
                Case "47"
                    sI_Client = "24718"
                Case "50"
                    sI_Client = "24721"
                Case "52"
                    sI_Client = "28983"
                Case "70"
                    sI_Client = "23966"
                Case "73"
                    sI_Client = "23968"
                Case "74"
                    sI_Client = "23969"
                Case "78"
                    sI_Client = "23970"
                Case "80"
                    sI_Client = "23971"
                Case "82"
                    sI_Client = "23979"
                Case "84"
                    sI_Client = "23972"
                Case "85"
                    sI_Client = "23973"
                Case "90"
                    sI_Client = "23974"
                Case "92"
                    sI_Client = "23976"
                Case "93"
                    sI_Client = "23977"
                Case "97"
                    sI_Client = "25117"
            End Select

            ' oCargo.Temp is a running voucher counter kept as text. Empty counts as 0, so the
            ' first supplier line gets '1', and each later LE01 adds one ('4' becomes '5').
            If sPayType = "SU_FileNet" Then
                If vb_Utils.EmptyString(oCargo.Temp) Then
                    oCargo.Temp = "0"
                End If
                oCargo.Temp = (Int((oCargo.Temp)) + 1).ToString
            End If

            ' ML01 and LE02 lines do not advance the counter, so they take the voucher number of
            ' the latest supplier line.
            sVoucherNo = oCargo.Temp

            'E-Accounts
            '----------

            If sPayType = "SU_FileNet" Then
                ' Supplier lines always post to 2715100. LE02 accounts are kept as read, except
                ' 54741000, which becomes the seven-digit 5474100.
                sE_Account = "2715100"
            ElseIf sPayType = "GL" Then
                If sE_Account = "54741000" Then
                    sE_Account = "5474100"
                End If
            End If
            ' This test reads PayType rather than sPayType; when it yields SU_FileNet, the prefix
            ' becomes 10.
            If PayType = "SU_FileNet" Then
                sE_AccountPrefix = "10"
            ElseIf sPayType = "GL" Then
            End If
            ' The account currency is NOK for every FileNet record, whatever the invoice currency.
            sMON_AccountCurrency = "NOK"


            ' All three flags are set unconditionally, so the profile check and the read of the
            ' next line run for every record.
            bNewPayment = True
            bNewInvoice = True
            bNewBatch = True


            ' Check account no/sREF_Own mot Profile
            ' -------------------------------------
            If bNewBatch Then
                ' With a profile in use, the account and sREF_Own are checked against the profile,
                ' and the result sets the output file id.
                sI_Account = "1"
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bNewPayment Then
                ' The next record is fetched here and stored in sImportLineBuffer, which is also
                ' what the method returns.
                sImportLineBuffer = ReadRecords.Read_ValrobexJDE_FileNet_Record(oFile)
            End If
            Exit Do
        Loop

        Return sImportLineBuffer

    End Function
    ''' <summary>
    ''' Follows the same one-record flow as the FileNet reader, for JDE/P2000 files. It adds record
    ''' type LE03, entity-based client and account mapping, SEK handling for client 47, and vouchers
    ''' grouped by entity, date and currency.
    ''' </summary>
    Private Function ReadValrobexJDE_P2000_XLedger() As String
        Dim oInvoice As valdeNia.Invoice
        Dim bNewPayment As Boolean
        Dim bLastFileRecord As Boolean = False
        Dim bNewInvoice As Boolean
        Dim bFirstRecord As Boolean = True
        Dim bNewBatch As Boolean
        Dim sEntity As String
        Dim bytStringtobeConverted() As Byte


        Do While True
            bNewPayment = False
            bNewInvoice = False
            bNewBatch = False

            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile

            ' 31.12.2014 endret til mapping til XLedger unike strenger
            sUnique_ERPID = Left$(sImportLineBuffer, 2)

            'This is the JDE/P2000-file
            If Mid$(Me.sImportLineBuffer, 3, 4) = "ML01" Then
                ' A - MasterLine
                ' -------------
                ' Nye felt i ACA-stringen
                'ML01 Name 1         Name 2            Address 1     Address 2         Address 3  Zip  City       Orgno         VendorNo
                '0   3    7           17                47            77                107        135  139-162    163   171      186   194   200                       220
                sPayType = "AP"
                ' Master lines hold the supplier number at positions 7-17 and the client code at
                ' 29-30.
                oInvoice.SupplierNo = Trim$(Mid$(sImportLineBuffer, 7, 11))
                sI_Client = Mid$(sImportLineBuffer, 29, 2)
                ' 12.02.2014 - Trolig en byttet med I_Client
                sI_Zip = sI_Client
                ' The raw client code was also copied to sI_Zip. Later steps test sI_Zip for '47'
                ' to switch to SEK and prefix 47.
                sE_Name = Trim$(Mid$(sImportLineBuffer, 34, 30))
                sE_Name = vb_Utils.ReplaceUTF8Characters(sE_Name)
                sE_Adr1 = Trim$(Mid$(sImportLineBuffer, 64, 30))
                sE_Adr1 = vb_Utils.ReplaceUTF8Characters(sE_Adr1)
                sE_Adr2 = Trim$(Mid$(sImportLineBuffer, 94, 30))
                sE_Adr2 = vb_Utils.ReplaceUTF8Characters(sE_Adr2)
                sE_Adr3 = Trim$(Mid$(sImportLineBuffer, 124, 29))
                sE_Adr3 = vb_Utils.ReplaceUTF8Characters(sE_Adr3)
                ' The zip is 5 characters from position 153, trimmed, which starts one position
                ' earlier than the FileNet layout.
                sE_Zip = Mid$(sImportLineBuffer, 153, 5).Trim
                sE_City = Trim$(Mid$(sImportLineBuffer, 158, 24))
                sE_City = vb_Utils.ReplaceUTF8Characters(sE_City)
                sE_OrgNo = Trim$(Mid$(sImportLineBuffer, 182, 14))
                ' Organisation numbers of 7 or 8 characters get a hyphen after the first 3 or 4
                ' characters. '1234567' becomes '123-4567' and '12345678' becomes '1234-5678';
                ' other lengths stay as read.
                If Len(sE_OrgNo) = 7 Then
                    sE_OrgNo = Left$(sE_OrgNo, 3) & "-" & Mid$(sE_OrgNo, 4)
                ElseIf Len(sE_OrgNo) = 8 Then
                    sE_OrgNo = Left$(sE_OrgNo, 4) & "-" & Mid$(sE_OrgNo, 5)
                End If
                ' 18.05.2015 Lagt til LE03
            ElseIf Mid$(Me.sImportLineBuffer, 3, 4) = "LE01" Or Mid$(Me.sImportLineBuffer, 3, 4) = "LE03" Then
                ' Line1
                ' -------------
                ' BUSS  DATO      SEK 01SEKREKO   
                ' 10 1609010230485200000000088000000000000
                '           date      Type    Amount    Currency  Factor  te      no.      origin    ID                    amount    no.      referenc inv.referen
                ' 0    4    6     12        20   26        32        40   43 44   46       47        57        67        77        87        99        119 120      130
                ' LE01 12 0706010047997000000000052240E04    0000000000001000004NOK00000000000000000000000                  000000000230                                EK0706001037                                 
                ' LE01 23   0809030319480100000000000040400000000000010000010NOK00000000000000000000000                  000000000000                   EK080900223       
                ' 18.05.2015 : Endret til endre fortegn på beløp ved LE03. Kan være ok mellom egenoppdrag, men ellers må beløp skiftes. Før ble alt satt til debit!!
                sPayType = "SU_P2000" 'Equals level 3 on a order AR/AP
                ' LE01 and LE03 are read with the same column layout; only the sign of the amount
                ' differs.
                oInvoice.SupplierNo = Trim$(Mid$(sImportLineBuffer, 7, 11))
                sI_Client = Mid$(sImportLineBuffer, 29, 2)
                sI_Zip = sI_Client  ' 12.02.2014
                dDate_Payment = vb_Utils.StringToDate("20" & Mid$(sImportLineBuffer, 39, 2) & Mid$(sImportLineBuffer, 36, 2) & Mid$(sImportLineBuffer, 33, 2))
                dERA_Date = vb_Utils.StringToDate("20" & Mid$(sImportLineBuffer, 47, 2) & Mid$(sImportLineBuffer, 44, 2) & Mid$(sImportLineBuffer, 41, 2))
                dDATE_Value = dERA_Date
                oInvoice.InvoiceNo = Trim$(Mid$(sImportLineBuffer, 49, 10))
                'Mulig denne må oppdateres til at en faktura er per konto...
                nMON_InvoiceAmount = Val(vb_Utils.RemoveLeadingCharacters(Mid$(sImportLineBuffer, 67, 11), "0"))
                ' LE03 amounts have their sign reversed, while LE01 keeps the sign as read.
                If Mid$(Me.sImportLineBuffer, 3, 4) = "LE03" Then
                    ' An LE03 amount field of '00000012500' gives -12500, while the same LE01
                    ' field gives 12500.
                    nMON_InvoiceAmount = -nMON_InvoiceAmount
                End If
                nMON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                sREF_EndToEnd = Trim$(Mid$(sImportLineBuffer, 96, 50))
                sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 146, 3)
                ' When the currency field is empty, only clients 10 and 47 get a default (NOK and
                ' SEK); for any other client the currency stays empty.
                If sMON_InvoiceCurrency = "" And sI_Client = "10" Then
                    sMON_InvoiceCurrency = "NOK"
                End If

                If sMON_InvoiceCurrency = "" And sI_Client = "47" Then
                    sMON_InvoiceCurrency = "SEK"
                End If
                oInvoice.Unique_Id = Trim$(Mid$(sImportLineBuffer, 149, 25))
            ElseIf Mid$(Me.sImportLineBuffer, 3, 4) = "LE02" Then
                ' Line2
                ' -------------
                ' BUSS  DATO      SEK 01SEKREKO   
                ' 10 1609010230485200000000088000000000000
                '           date      Type    Amount    Currency  Factor  te      no.      origin    ID                    amount    no.      referenc inv.referen
                ' 0    4    6     12        20   26        32        40   43 44   46       47        57        67        77        87        99        119 120      130
                ' LE01 12 0706010047997000000000052240E04    0000000000001000004NOK00000000000000000000000                  000000000230                                EK0706001037                                 
                ' LE01 23   0809030319480100000000000040400000000000010000010NOK00000000000000000000000                  000000000000                   EK080900223       
                sPayType = "GL" 'Equals level 4 on a order AR/AP
                ' The name comes from oCargo.E_Name as in the FileNet reader, but this reader
                ' never stores into it.
                sE_Name = oCargo.E_Name
                sI_Client = Mid$(sImportLineBuffer, 29, 2)
                sI_Zip = sI_Client
                dDate_Payment = vb_Utils.StringToDate("20" & Mid$(sImportLineBuffer, 39, 2) & Mid$(sImportLineBuffer, 36, 2) & Mid$(sImportLineBuffer, 33, 2))
                dERA_Date = vb_Utils.StringToDate("20" & Mid$(sImportLineBuffer, 47, 2) & Mid$(sImportLineBuffer, 44, 2) & Mid$(sImportLineBuffer, 41, 2))
                dDATE_Value = dERA_Date
                sE_Account = Mid$(sImportLineBuffer, 59, 8)
                nMON_InvoiceAmount = Val(vb_Utils.RemoveLeadingCharacters(Mid$(sImportLineBuffer, 67, 11), "0"))
                nMON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                sE_AccountPrefix = Trim$(Mid$(sImportLineBuffer, 78, 8))
                sREF_EndToEnd = Trim$(Mid$(sImportLineBuffer, 96, 50))
                sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 146, 3)
                If sMON_InvoiceCurrency = "" Then
                    sMON_InvoiceCurrency = "NOK"
                End If
                ' Client 47 forces SEK even when a currency was read, so this override has to stay
                ' after the NOK default.
                If sI_Zip = "47" Then
                    ' 10.03.2014 - Flyttet ned
                    sMON_InvoiceCurrency = "SEK"
                End If
                ' Ledger lines take the supplier number from positions 204-223, while ML01 and
                ' supplier lines read it at 7-17.
                oInvoice.SupplierNo = Trim$(Mid$(sImportLineBuffer, 204, 20))


            Else
                ' Any other record type stops the import, and the message carries the whole line.
                Throw New Exception("Function: ReadValrobexJDE_P2000_XLedger_Payment" & vbCrLf & "Feil recordtype" & vbCrLf & sImportLineBuffer)
            End If

            ' BorMot
            If Not (vb_Utils.EmptyString(oInvoice.SupplierNo)) Then
                ' P2000 supplier numbers get a P marker, which keeps them apart from the F-marked
                ' FileNet numbers.
                oInvoice.SupplierNo = "P" & Trim$(oInvoice.SupplierNo)

            End If

            ' The raw two-digit code is kept in sEntity before sI_Client is replaced, because the
            ' voucher key and voucher number use the raw code.
            sEntity = sI_Client
            sI_Client = HB01_H1_EntityCode(sI_Client)
            ' An entity code that maps to nothing falls back to 23980, the code client 10 gets in
            ' the FileNet table.
            If vb_Utils.EmptyString(sI_Client) Then
                sI_Client = "23980"
            End If

            If sPayType = "SU_P2000" Then
                ' oCargo.FreeText holds the previous supplier line's key as
                ' 'entity|date|currency'. A new voucher number starts whenever any part differs,
                ' so consecutive supplier lines for the same entity, day and currency share one
                ' voucher.
                If sEntity <> vb_Utils.xDelim(oCargo.FreeText, "|", 1, "", "", "") Or vb_Utils.DateToString(dDate_Payment) <> vb_Utils.xDelim(oCargo.FreeText, "|", 2, "", "", "") Or sMON_InvoiceCurrency <> vb_Utils.xDelim(oCargo.FreeText, "|", 3, "", "", "") Then
                    oCargo.LastPayment_ID = oCargo.LastPayment_ID + 1
                End If
                ' The key is stored after the comparison, so the next supplier line is compared
                ' against this one.
                oCargo.FreeText = sEntity & "|" & vb_Utils.DateToString(dDate_Payment) & "|" & sMON_InvoiceCurrency
            End If

            ' The voucher number is the raw entity followed by the counter padded to three digits,
            ' so entity '47' and counter 5 give '47005'. ML01 and LE02 lines reuse the current
            ' counter unchanged.
            sVoucherNo = sEntity & vb_Utils.PadLeft(oCargo.LastPayment_ID.ToString, 3, "0")
            'E-Accounts
            '----------

            If sPayType = "SU_P2000" Then
                ' Supplier lines post to the fixed account 2719100; ledger accounts go through
                ' HB01_H1_AccountsMapping.
                sE_Account = "2719100"
            ElseIf sPayType = "GL" Then
                sE_Account = HB01_H1_AccountsMapping(sE_Account)
            End If

            ' When PayType yields SU_P2000, the prefix is 47 for client 47 and 10 otherwise.
            If PayType = "SU_P2000" Then
                If sI_Zip = "47" Then
                    sE_AccountPrefix = "47"
                Else
                    sE_AccountPrefix = "10"
                End If
            ElseIf sPayType = "GL" Then
            End If
            ' The account currency is NOK unless sI_Zip is 47, which gives SEK for every record
            ' type.
            sMON_AccountCurrency = "NOK"
            If sI_Zip = "47" Then
                ' 10.03.2014 - flyttet ned
                sMON_AccountCurrency = "SEK"
            End If

            ' As in the FileNet reader, all flags are always true, so the check and the read below
            ' always run.
            bNewPayment = True
            bNewInvoice = True
            bNewBatch = True

            ' Check account no/sREF_Own mot Profile
            ' -------------------------------------
            If bNewBatch Then
                sI_Account = "1"
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bNewPayment Then
                ' The next P2000 line becomes the return value and the input parsed by the next
                ' call.
                sImportLineBuffer = ReadRecords.Read_ValrobexJDE_P2000_XLedger_Record(oFile)
            End If
            Exit Do
        Loop

        Return sImportLineBuffer

    End Function

    ''' <summary>
    ''' Converts text to bytes in the code page named by CharSet. The string is first taken as
    ''' UTF-16 bytes, then Encoding.Convert recodes them. An unknown CharSet makes GetEncoding
    ''' throw, and characters the target cannot hold go through that encoding's default fallback.
    ''' </summary>
    Public Function EncodeString(ByRef SourceData As String, ByRef CharSet As String) As Byte()
        Dim bytSource() As Byte = System.Text.Encoding.Unicode.GetBytes(SourceData)
        Dim oEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(CharSet)
        Return System.Text.Encoding.Convert(System.Text.Encoding.Unicode, oEncoding, bytSource)
    End Function
End Class
