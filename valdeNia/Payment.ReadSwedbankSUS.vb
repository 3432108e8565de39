' Parses one payment's worth of fixed-width SUS records into the current Payment, reading lines
' from oFile until a record ends the payment, and returns the line that ended it. The first two
' characters of each line choose a branch. "01", "02" and "03" records fill the payment, create
' its invoice, look up the export setup and leave at once. A "30" record fills a payment that the
' following "36"/"37" address lines and "65"/"66"/"70" text lines attach to, and the next "30"
' ends it; "80" ends the loop. Class fields carry the parsed values, and the local flags bx, bAdd
' and bAddFreetext, set by each branch, steer the shared tail after the Select; Option Compare
' Text makes the Select Case matches on record codes and account-type letters case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' The first line must already be in sImportLineBuffer, because the first pass classifies it
    ''' before anything is read. The value returned is sImportLineBuffer as it stands when the loop
    ''' ends: a second "30" line, the "80" line, the "01"/"02"/"03" line just handled, or the last
    ''' line processed when the stream ran out. The caller can start its next step from that line.
    ''' </summary>
    Private Function ReadSwedbank_SUS() As String
        Dim oInvoice As Invoice
        ' Per-line flags. bx asks for the next line to be read, bAddFreetext asks for
        ' sFreetextInfo or sCompliantInfo to be attached to an invoice, and bAdd asks for the
        ' account check in the tail. bDetailPart records that a "30" payment has already been
        ' taken in this call.
        Dim bx, bAddFreetext, bAdd, bDetailPart, bHeaderFound, bTrailerFound As Boolean
        Dim sInfo, sCompliantInfo, sFreetextInfo, sClearingNo As String
        Dim oFreetext As Freetext
        Dim oFilesetup As FileSetup
        Dim i As Integer
        Dim sAccountFrom As String = ""
        ' Set only by the "01", "02" and "03" branches, so that the loop leaves after that single
        ' line without reading another.
        Dim bExitFunction As Boolean = False

        ' bDetailPart is local and starts False on every call. The first "30" record seen in a
        ' call is parsed and the next one ends the call, so each call takes in at most one "30"
        ' payment.
        bDetailPart = False
        bHeaderFound = False
        bTrailerFound = False

        ' The loop has no condition of its own. It ends only through Exit Do on "80", through GoTo
        ' NextBatch, or through an exception thrown by a branch or a called method.
        Do While True
            ' Left returns the whole string when the line is shorter than two characters, so a
            ' short line reaches Case Else rather than failing here. All Substring offsets in the
            ' branches below are zero-based.
            Select Case Left(sImportLineBuffer, 2)
                ' "01" record. The line must be at least 207 characters long (offset 196 plus 11
                ' characters), or a Substring call throws ArgumentOutOfRangeException.
                Case "01"
                    'Saldopost
                    sAccountFrom = sImportLineBuffer.Substring(2, 6)
                    sREF_Own = sImportLineBuffer.Substring(12, 44).Trim
                    ' Val reads the 15-character field up to the first character that is not part
                    ' of a number, ignoring spaces: "000000000012550" gives 12550, "   12A" gives
                    ' 12, and a field with no digits gives 0. The same value is copied into the
                    ' account and originally-paid amounts, all marked SEK.
                    nMON_InvoiceAmount = Val(sImportLineBuffer.Substring(56, 15))
                    nMON_AccountAmount = nMON_InvoiceAmount
                    nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                    sMON_InvoiceCurrency = "SEK"
                    sMON_AccountCurrency = sMON_InvoiceCurrency
                    sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency
                    DATE_Payment = sImportLineBuffer.Substring(79, 8)
                    sE_Name = sImportLineBuffer.Substring(147, 36).Trim()
                    sE_Account = sImportLineBuffer.Substring(183, 12).Trim
                    'Debitering gjord
                    sInfo = sImportLineBuffer.Substring(195, 1)
                    sE_Adr1 = sImportLineBuffer.Substring(196, 11)
                    sPayType = "D"
                    sPayCode = "150"
                    ' StatusCode is "SPU" followed by the one-character flag at offset 195, for
                    ' example "SPU3". The Select below then sets StatusText for flags 1 to 4 ("3"
                    ' gives "SPU blocked"); any other flag leaves StatusText as it was.
                    StatusCode = "SPU" & sInfo
                    'Set up the statuscodes
                    Select Case sInfo.Trim
                        Case "1"
                            StatusText = "SPU lost"
                        Case "2"
                            StatusText = "SPU stolen"
                        Case "3"
                            StatusText = "SPU blocked"
                        Case "4"
                            StatusText = "SPU validity period expired"
                        Case Else
                            ' Do nothing for other types of sInfo
                    End Select

                    ' Creates this record's invoice and copies the payment-level amounts and own
                    ' reference onto it. bAddFreetext and bAdd are cleared, so the tail attaches
                    ' no text and runs no account check for this line.
                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                    oInvoice.REF_Own = sREF_Own
                    bAddFreetext = False
                    bx = True
                    bAdd = False

                    ' Runs only when a profile is in use. It scans the setups that are not
                    ' FromAccountingSystem, have Enum_ID 155 and a non-empty FileNameIn1. From the
                    ' first such setup that has a client whose Division equals sAccountFrom, it
                    ' takes FileSetupOut as iFilenameOut_ID.
                    If bProfileInUse Then
                        For Each oFilesetup In oProfile.FileSetups
                            If Not oFilesetup.FromAccountingSystem Then
                                ' Added 19.04.2016 - Check if we already are filled out in profile (could be as standard, or for other SWIFT/filetypes
                                If oFilesetup.Enum_ID = 155 Then
                                    ' Check if Account is ours
                                    If Not vb_Utils.EmptyString(oFilesetup.FileNameIn1) Then
                                        ' Exit For here leaves only the client loop. The check
                                        ' below decides whether the scan of setups also stops.
                                        For Each oClient In oFilesetup.Clients
                                            If oClient.Division = sAccountFrom Then
                                                iFilenameOut_ID = oFilesetup.FileSetupOut
                                                Exit For
                                            End If
                                        Next
                                        ' The setup scan stops once iFilenameOut_ID is positive. A
                                        ' setup without a matching client lets the scan go on to
                                        ' the next setup.
                                        If iFilenameOut_ID > 0 Then
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        ' If iFilenameOut_ID is still zero after the scan, import stops with an
                        ' exception whose message names the agreement number.
                        If iFilenameOut_ID = 0 Then
                            Throw New Exception("PelnoVik are unable to retrieve correct information about the export." & vbCrLf & "It may be that the agreementno, " & sAccountFrom & ", isn't stated in the clientsetup.")
                        End If
                    End If

                    ' The tail below skips the read for this record, so sImportLineBuffer still
                    ' holds this "01" line when the method returns.
                    bExitFunction = True
                ' "02" record: the same layout as "01" up to the date. Here the three characters
                ' at offset 87 become the pay code as given, no status text is derived, and
                ' sStatusCode is fixed at "02". The line must be at least 195 characters long
                ' (offset 183 plus 12).
                Case "02"
                    'Saldopost
                    sAccountFrom = sImportLineBuffer.Substring(2, 6)
                    sREF_Own = sImportLineBuffer.Substring(12, 44).Trim
                    nMON_InvoiceAmount = Val(sImportLineBuffer.Substring(56, 15))
                    nMON_AccountAmount = nMON_InvoiceAmount
                    nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                    sMON_InvoiceCurrency = "SEK"
                    sMON_AccountCurrency = sMON_InvoiceCurrency
                    sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency
                    DATE_Payment = sImportLineBuffer.Substring(79, 8)
                    sInfo = sImportLineBuffer.Substring(87, 3)
                    sPayType = "D"
                    sPayCode = sInfo
                    ' Unlike the "01" branch, the 36-character name is kept with its padding.
                    sE_Name = sImportLineBuffer.Substring(147, 36)
                    sE_Account = sImportLineBuffer.Substring(183, 12).Trim()

                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                    oInvoice.REF_Own = sREF_Own
                    bAddFreetext = False
                    bx = True
                    bAdd = False
                    sStatusCode = "02"

                    ' The same export lookup as in the "01" and "03" branches. A change to one
                    ' copy needs the same change in the other two.
                    If bProfileInUse Then
                        For Each oFilesetup In oProfile.FileSetups
                            If Not oFilesetup.FromAccountingSystem Then
                                ' Added 19.04.2016 - Check if we already are filled out in profile (could be as standard, or for other SWIFT/filetypes
                                If oFilesetup.Enum_ID = 155 Then
                                    ' Check if Account is ours
                                    If Not vb_Utils.EmptyString(oFilesetup.FileNameIn1) Then
                                        For Each oClient In oFilesetup.Clients
                                            If oClient.Division = sAccountFrom Then
                                                iFilenameOut_ID = oFilesetup.FileSetupOut
                                                Exit For
                                            End If
                                        Next
                                        If iFilenameOut_ID > 0 Then
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        If iFilenameOut_ID = 0 Then
                            Throw New Exception("PelnoVik are unable to retrieve correct information about the export." & vbCrLf & "It may be that the agreementno, " & sAccountFrom & ", isn't stated in the clientsetup.")
                        End If
                    End If
                    ' Leaves after this single line, as in the "01" branch, with the "02" line
                    ' still in the buffer.
                    bExitFunction = True
                ' "03" record: the same fields as "02", plus a three-character status code at
                ' offset 211. The line must therefore be at least 214 characters long.
                Case "03"
                    'Saldopost
                    sAccountFrom = sImportLineBuffer.Substring(2, 6)
                    sREF_Own = sImportLineBuffer.Substring(12, 44).Trim
                    nMON_InvoiceAmount = Val(sImportLineBuffer.Substring(56, 15))
                    nMON_AccountAmount = nMON_InvoiceAmount
                    nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                    sMON_InvoiceCurrency = "SEK"
                    sMON_AccountCurrency = sMON_InvoiceCurrency
                    sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency
                    DATE_Payment = sImportLineBuffer.Substring(79, 8)
                    sInfo = sImportLineBuffer.Substring(87, 3)
                    sPayType = "D"
                    sPayCode = sInfo
                    sE_Name = sImportLineBuffer.Substring(147, 36)
                    sE_Account = sImportLineBuffer.Substring(183, 12).Trim
                    ' Trim removes padding spaces, but the Select below needs the exact
                    ' three-digit form, so for example "04 " becomes "04" and matches no case.
                    sStatusCode = sImportLineBuffer.Substring(211, 3).Trim
                    ' Maps each known code to an English text that starts with the code itself.
                    ' Codes without a case, such as 019 or 044, leave sStatusText as it was before
                    ' this record.
                    Select Case sStatusCode
                        Case "001"
                            sStatusText = "001 Correction item already exists"
                        Case "002"
                            sStatusText = "002 Other payment with the same ID payment already exists"
                        Case "003"
                            sStatusText = "003 Name and/or address missing for cash payment advice"
                        Case "004"
                            sStatusText = "004 Account number connection not found"
                        Case "005"
                            sStatusText = "005 Agreement terminated"
                        Case "006"
                            sStatusText = "006 Agreement not found"
                        Case "007"
                            sStatusText = "007 Payment type not found in the agreement"
                        Case "008"
                            sStatusText = "008 The batch may only contain one unique agreement number"
                        Case "009"
                            sStatusText = "009 Amount Not numerical In amount item"
                        Case "010"
                            sStatusText = "010 Clearing And account numbers Not numerical"
                        Case "011"
                            sStatusText = "011 Civic registration number Not numerical"
                        Case "012"
                            sStatusText = "012 Clearing, account number And civic registration number Not numerical"
                        Case "013"
                            sStatusText = "013 Amount Not numerical In correction item"
                        Case "014"
                            sStatusText = "014 Code adjustment Is Not s, '+’ or ‘-‘"
                        Case "015"
                            sStatusText = "015 Total in closing item does Not correspond with the total of the payments"
                        Case "016"
                            sStatusText = "016 Closing item not numerical"
                        Case "017"
                            sStatusText = "017 Duplicate, payment file already exists"
                        Case "018"
                            sStatusText = "018 Batch already exists for this agreement"
                        Case "020"
                            sStatusText = "020 Agreement terminated between submission of file And payment date"
                        Case "021"
                            sStatusText = "021 Name and/or address is missing for notification"
                        Case "022"
                            sStatusText = "022 Payment exceeds agreed max. amount"
                        Case "029"
                            sStatusText = "029 The items in the batch are not in the correct order"
                        Case "030"
                            sStatusText = "030 Correction rejected, amount item entered in error account"
                        Case "031"
                            sStatusText = "031 Correction rejected, amount item rejected"
                        Case "032"
                            sStatusText = "032 Correction rejected, amount item stopped in batch"
                        Case "033"
                            sStatusText = "033 Correction rejected, amount item stopped online"
                        Case "034"
                            sStatusText = "034 Correction rejected, amount item relates only to notification"
                        Case "035"
                            sStatusText = "035 Correction rejected, amount Not found in correction"
                        Case "036"
                            sStatusText = "036 Correction corrected, the correction exceeds the amount to be paid"
                        Case "037"
                            sStatusText = "037 Agreement regarding payment to Bankgiro Not found"
                        Case "038"
                            sStatusText = "038 Agreement regarding payment to PlusGiro not found"
                        Case "039"
                            sStatusText = "039 Agreement regarding payment via cash advice (SPU) Not found"
                        Case "040"
                            sStatusText = "040 PGU specified from the payer, agreement regarding this function not found"
                        Case "041"
                            sStatusText = "041 Incorrect item type, payment rejected"
                        Case "042"
                            sStatusText = "042 Correction rejected, payment not found"
                        Case "043"
                            sStatusText = "043 Date incorrect, all payments rejected"
                        Case "045"
                            sStatusText = "045 Clearing and account numbers incorrect in check digit control"
                        Case "046"
                            sStatusText = "046 Clearing And account numbers incorrect, rejected according to rules in agreement"
                        Case "047"
                            sStatusText = "047 Payment rejected, no payment method can be determined"
                        Case "048"
                            sStatusText = "048 The combination of payment method/notification method invalid"
                        Case "049"
                            sStatusText = "049 Textrow missing. Payment rejected according to agreement"
                        Case "050"
                            sStatusText = "050 Letter or notification without payment must not have amount"
                        Case "051"
                            sStatusText = "051 Only online is allowed according to agreement"
                        Case "054"
                            sStatusText = "054 Recipient ID/civic registration number incorrect/not found, payment rejected"
                        Case "055"
                            sStatusText = "055 Recipient ID/civic registration number incorrect/not found, payment entered in the bank’s error account"
                        Case "056"
                            sStatusText = "056 Incorrect code for special run, payment rejected"
                        Case "057"
                            sStatusText = "057 Amount zero, order rejected"
                        Case "058"
                            sStatusText = "058 Incorrect clearing number for savings bank"
                        Case "059"
                            sStatusText = "059 Agreement ID not found in format conversion table"
                        Case "060"
                            sStatusText = "060 Impermissible combination of depositories"
                        Case "063"
                            sStatusText = "063 Management number not numerical"
                        Case "064"
                            sStatusText = "064 Corporate identity number not numerical"
                        Case "065"
                            sStatusText = "065 Clearing number not numerical"
                        Case "066"
                            sStatusText = "066 Payment date too old"
                        Case "067"
                            sStatusText = "067 Payment date too far in the future"
                        Case "068"
                            sStatusText = "068 Payment date incorrect"
                        Case "069"
                            sStatusText = "069 Payment date not found"
                        Case "070"
                            sStatusText = "070 Payment type not numerical, payment rejected"
                        Case "071"
                            sStatusText = "071 'Kassakort' is requested, the function is not in agreement"
                        Case "072"
                            sStatusText = "072 Incorrect file format"
                        Case "074"
                            sStatusText = "074 Agreement number not numerical"
                        Case "075"
                            sStatusText = "075 Reconciliation item not found, all payments rejected"
                        Case "076"
                            sStatusText = "076 Opening item not found, all payments rejected"
                        Case "079"
                            sStatusText = "079 Correction specified, agreement regarding this function not found"
                        Case "080"
                            sStatusText = "080 Stop specified, agreement regarding this function not found"
                        Case "084"
                            sStatusText = "084 Error in batch determination in event of correction, call your bank"
                        Case "085"
                            sStatusText = "085 Correction rejected, exceeds max. number of corrections"
                        Case "086"
                            sStatusText = "086 Correction rejected, the transaction is already processed"
                        Case "092"
                            sStatusText = "092 Sequence error, distribution code not in ascending order"
                        Case "094"
                            sStatusText = "094 Corporate identity number in opening item not the same as in agreement"
                        Case "095"
                            sStatusText = "095 Corporate identity number not found in opening item"
                        Case "097"
                            sStatusText = "097 All payment orders have been rejected transaction by transaction"
                        Case "100"
                            sStatusText = "100 Too many address items for unemployment card, batch rejected"
                        Case "102"
                            sStatusText = "102 Zero payment, no transaction only notification will be effected"
                        Case "103"
                            sStatusText = "103 Authentication check not performed"
                        Case "104"
                            sStatusText = "104 Clearing number incorrect"
                        Case "105"
                            sStatusText = "105 Account number incorrect"
                        Case "106"
                            sStatusText = "106 Check digit incorrect"
                        Case "107"
                            sStatusText = "107 Clearing number not found"
                        Case "108"
                            sStatusText = "108 Check error"
                        Case "109"
                            sStatusText = "109 Clnr check error"
                        Case "110"
                            sStatusText = "110 Amount not numerical in closing total item, incorrect amount replaced with zero"
                        Case "111"
                            sStatusText = "111 PlusGiro account not found at PlusGirot, payment rejected"
                        Case "112"
                            sStatusText = "112 OCR reference not found for giro payment to OCR account, payment rejected"
                        Case "113"
                            sStatusText = "113 Incorrect insert number, correct before payment"
                        Case "122"
                            sStatusText = "122 Account number not deposit account"
                        Case "142"
                            sStatusText = "142 Type of account is incorrect"
                        Case "143"
                            sStatusText = "143 BIC/National ID is mandatory"
                        Case "144"
                            sStatusText = "144 BIC/National ID is incorrect"
                        Case "145"
                            sStatusText = "145 Recipient country not permitted"
                        Case "146"
                            sStatusText = "146 IBAN must be specified for a bank account abroad"
                        Case "147"
                            sStatusText = "147 IBAN not permitted for a Swedish account"
                        Case "148"
                            sStatusText = "148 Recipient’s IBAN is incorrectly specified"
                        Case "149"
                            sStatusText = "149 Country code in IBAN incorrectly specified, IBAN always begins with the recipient bank’s country code"
                        Case "150"
                            sStatusText = "150 The first or last character may not be ‘:’ or ‘-’"
                        Case "151"
                            sStatusText = "151 BAN contains invalid characters"
                        Case "152"
                            sStatusText = "152 International account for recipient is missing"
                        Case "153"
                            sStatusText = "153 IBAN required when recipient in EU/EES"
                        Case "154"
                            sStatusText = "154 International account is not correct registered"
                        Case "155"
                            sStatusText = "155 International account contains invalid characters. First/last character can not be ':' or '-'"
                        Case "156"
                            sStatusText = "156 International account contains invalid characters"
                        Case "157"
                            sStatusText = "157 Recipient name is mandatory for international accounts"
                        Case "158"
                            sStatusText = "158 Recipient name contains invalid characters. First/last character can not be ':' or '-' "
                        Case "159"
                            sStatusText = "159 Recipient name contains invalid characters"
                        Case "160"
                            sStatusText = "160 Recipient address is mandatory for international accounts"
                        Case "161"
                            sStatusText = "161 Recipient address contains invalid characters. First/last character can Not be ':' or '-'"
                        Case "162"
                            sStatusText = "162 Recipient address contains invalid characters"
                        Case "163"
                            sStatusText = "163 International account can not be registered due to agreement on international payments is missing"
                        Case "164"
                            sStatusText = "164 The amount falls below the minimum limit for a international payment"
                        Case "165"
                            sStatusText = "165 The amount exceeds the maximum limit for a international payment"
                        Case "169"
                            sStatusText = "169 Agreement on international payment is missing"
                        Case "170"
                            sStatusText = "170 Address is missing. Payment rejected according to agreement"
                        Case "172"
                            sStatusText = "172 Stopped online"
                        Case "173"
                            sStatusText = "173 Stopped in Batch"
                        Case "174"
                            sStatusText = "174 Cash payment advice not allowed to international address. Payment rejected, contact local branch office"
                        Case "175"
                            sStatusText = "175 Payment can not be less then SEK 0,50"
                        Case "176"
                            sStatusText = "176 Not valid authorization"
                        Case "177"
                            sStatusText = "177 Missing cash payment advice"
                        Case "178"
                            sStatusText = "178 Blocked cash payment advice"
                        Case "179"
                            sStatusText = "179 Reserved cash payment advice"
                        Case "180"
                            sStatusText = "180 Redeemed cash payment advice"
                        Case "181"
                            sStatusText = "181 The routing number and/or account number is wrong"
                        Case "182"
                            sStatusText = "182 Invalid amount"
                        Case "186"
                            sStatusText = "186 Invalid civic registration number or corporate identity number"
                        Case "187"
                            sStatusText = "187 Last day of validity has passed"
                        Case "188"
                            sStatusText = "188 The preliminary booking has not status reserved"
                        Case "189"
                            sStatusText = "189 Reservation rewoked, not in definitive file"
                        Case "190"
                            sStatusText = "190 Not valid combination for Miderel Personkonto"
                        Case "195"
                            sStatusText = "195 Approved by bank"
                        Case "196"
                            sStatusText = "196 Rejected by bank, account closed"
                        Case "197"
                            sStatusText = "197 Rejected by bank, wrong owner"
                        Case "198"
                            sStatusText = "198 Recejted by bank, other reason"
                        Case "199"
                            sStatusText = "199 Rejected by BGC, account number incorrect"
                        Case "200"
                            sStatusText = "200 Rejceted by BGC, receiving bank does not participate"
                        Case "201"
                            sStatusText = "201 Rejected by BGC, main clnr incorrect/missing"
                        Case "202"
                            sStatusText = "202 Rejected by BGC, civic registration number wrong"
                        Case "207"
                            sStatusText = "207 Bundle rejected because withdrawl limit exceeded"
                        Case "208"
                            sStatusText = "208 Bundle rejected because agreement for Approval of payment is missing in the corporate internetbank"
                        Case "209"
                            sStatusText = "209 SPU rejected because amount lower then agreed  minimum amount"

                    End Select

                    ' The invoice is created only after the status fields are set, with the same
                    ' fields as in the "01" and "02" branches.
                    oInvoice = oInvoices.Add("")
                    oInvoice.objFile = oFile
                    oInvoice.VB_Profile = oProfile
                    oInvoice.ImportFormat = iImportFormat
                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                    oInvoice.REF_Own = sREF_Own
                    bAddFreetext = False
                    bx = True
                    bAdd = False
                    ' The same export lookup as in the "01" branch. If no client Division matches
                    ' sAccountFrom, it throws.
                    If bProfileInUse Then
                        For Each oFilesetup In oProfile.FileSetups
                            If Not oFilesetup.FromAccountingSystem Then
                                ' Added 19.04.2016 - Check if we already are filled out in profile (could be as standard, or for other SWIFT/filetypes
                                If oFilesetup.Enum_ID = 155 Then
                                    ' Check if Account is ours
                                    If Not vb_Utils.EmptyString(oFilesetup.FileNameIn1) Then
                                        For Each oClient In oFilesetup.Clients
                                            If oClient.Division = sAccountFrom Then
                                                iFilenameOut_ID = oFilesetup.FileSetupOut
                                                Exit For
                                            End If
                                        Next
                                        If iFilenameOut_ID > 0 Then
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        If iFilenameOut_ID = 0 Then
                            Throw New Exception("PelnoVik are unable to retrieve correct information about the export." & vbCrLf & "It may be that the agreementno, " & sAccountFrom & ", isn't stated in the clientsetup.")
                        End If
                    End If

                    ' Leaves after this single line, with the "03" line still in sImportLineBuffer
                    ' for the caller.
                    bExitFunction = True

                ' "30" payment record. It is parsed only if no "30" payment has yet been taken in
                ' this call, and the line must be at least 156 characters long (the amount at
                ' offset 141 plus 15).
                Case "30"
                    If Not bDetailPart Then
                        ' Unlike the "01" to "03" records, the 44-character own reference is kept
                        ' untrimmed, including its padding.
                        sREF_Own = sImportLineBuffer.Substring(8, 44)
                        sE_Social_Security_Number = sImportLineBuffer.Substring(61, 12)
                        sE_Name = sImportLineBuffer.Substring(73, 35)
                        sText_E_Statement = sImportLineBuffer.Substring(109, 10)
                        sPayType = "D"
                        ' These defaults stay for every payment-type code that the Select below
                        ' does not change.
                        sPayCode = "150"

                        ' Two-character payment type at offset 120. "01", "02", "57" and "58" give
                        ' pay type "S", "15" gives "M", and "07" keeps "D" with pay code "160".
                        ' Every other code, whether listed as OK or not listed at all, keeps "D"
                        ' and "150".
                        sInfo = sImportLineBuffer.Substring(120, 2)
                        Select Case sInfo
                            Case "01"
                                sPayType = "S"
                            Case "02"
                                sPayType = "S"
                            Case "03"
                                'OK
                            Case "05"
                                'OK
                            Case "06"
                                sPayType = "D"
                                sPayCode = "150"
                            Case "07"
                                sPayType = "D"
                                sPayCode = "160"
                            Case "08"
                                'OK
                            Case "10"
                                'OK
                            Case "11"
                                'OK
                            Case "12"
                                'OK
                            Case "15"
                                sPayType = "M"
                            Case "16"
                                'OK
                            Case "19"
                                'OK
                            Case "20"
                                'OK
                            Case "21"
                                'OK
                            Case "22"
                                'OK
                            Case "23"
                                'OK
                            Case "30"
                                'OK
                            Case "35"
                                'OK
                            Case "40"
                                'Not covered - Account holder - use local account, even if this is possible
                                'OK
                            Case "41"
                                'OK
                            Case "42"
                                'Not covered - Account holder - use local account, even if this is possible
                                'OK
                            Case "43"
                                'OK
                            Case "45"
                                'Not covered - Account holder - use local account, even if this is possible
                                'OK
                            Case "46"
                                'OK
                            Case "47"
                                'OK
                            Case "48"
                                'OK
                            Case "49"
                                'OK
                            Case "50"
                                'OK
                            Case "51"
                                'OK
                            Case "52"
                                'OK
                            Case "53"
                                'OK
                            Case "54"
                                'OK
                            Case "55"
                                'OK
                            Case "56"
                                'OK
                            Case "57"
                                'ok
                                sPayType = "S"
                                sPayCode = "150"
                            Case "58"
                                'ok
                                sPayType = "S"
                                sPayCode = "150"
                            Case "90"
                                'OK
                            Case "91"
                                'OK
                        End Select

                        ' Five-character clearing number at offset 122 and ten-character account
                        ' at offset 127. The two are joined below only for bank accounts.
                        sClearingNo = sImportLineBuffer.Substring(122, 5)
                        sE_Account = sImportLineBuffer.Substring(127, 10)
                        sInfo = sImportLineBuffer.Substring(137, 2)
                        ' Account-type letters at offset 137. "BG" and "PG" keep the ten-character
                        ' account as it is, and "PK" marks a bank account without adding the
                        ' clearing number. Blank or any other letters mark a bank account and put
                        ' the clearing number in front when it is not empty: clearing "12345" and
                        ' account "0001234567" give "123450001234567".
                        Select Case sInfo
                            Case "BG"
                                eE_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankgiro
                            Case "PK"
                                eE_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankaccount
                            Case "PG"
                                eE_AccountType = valdeNia.BabelFiles.AccountType.SE_PlusGiro
                            Case "  "
                                eE_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankaccount
                                If Not vb_Utils.EmptyString(sClearingNo) Then
                                    sE_Account = sClearingNo & sE_Account
                                End If
                            Case Else
                                ' Not covered - use local account
                                eE_AccountType = valdeNia.BabelFiles.AccountType.SE_Bankaccount
                                If Not vb_Utils.EmptyString(sClearingNo) Then
                                    sE_Account = sClearingNo & sE_Account
                                End If
                        End Select

                        sInfo = sImportLineBuffer.Substring(139, 2)

                        ' Val parses the amount as in the "01" branch. It is then copied to the
                        ' account and originally-paid amounts and marked SEK.
                        nMON_InvoiceAmount = Val(sImportLineBuffer.Substring(141, 15))
                        nMON_AccountAmount = nMON_InvoiceAmount
                        nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                        sMON_InvoiceCurrency = "SEK"
                        sMON_AccountCurrency = sMON_InvoiceCurrency
                        sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency
                        ' The payment date comes from oCargo, not from this line, so it is
                        ' whatever oCargo holds when this method runs.
                        DATE_Payment = oCargo.DATE_Payment

                        ' bAdd makes the tail run the account check for this line. bDetailPart
                        ' makes the next "30" record end the call instead of overwriting this
                        ' payment.
                        sStatusCode = "02"
                        bx = True
                        bAddFreetext = False
                        bAdd = True
                        bDetailPart = True
                    Else
                        ' A second "30" line leaves without reading any further, so that line
                        ' stays in sImportLineBuffer and is returned for the next call to start
                        ' with.
                        GoTo NextBatch
                    End If

                ' Item types 31, 33, 41, 42, 43, 54, 55, 60, 73, 75 and 76 each throw an exception
                ' whose message names the item type. A file that contains any of them stops
                ' importing at that line.
                Case "31"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 31 Is Not implemented - Payment item, international payment")

                Case "33"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 33 Is Not implemented - Correction item")

                ' "36" address record: three 35-character fields for Adr1, Adr2 and City, and a
                ' five-character Zip at offset 163. The line must be at least 168 characters long,
                ' and any earlier address fields are overwritten.
                Case "36"
                    sE_Adr1 = sImportLineBuffer.Substring(58, 35)
                    sE_Adr2 = sImportLineBuffer.Substring(93, 35)
                    sE_City = sImportLineBuffer.Substring(128, 35)
                    sE_Zip = sImportLineBuffer.Substring(163, 5)
                    bx = True
                    bAddFreetext = False
                    bAdd = False

                Case "37"
                    ' "37" extra address line: it fills Adr2 when that is empty and Adr3
                    ' otherwise. After a "36" has filled Adr2, every "37" lands in Adr3, and a
                    ' later "37" overwrites the previous one.
                    If vb_Utils.EmptyString(sE_Adr2) Then
                        sE_Adr2 = sImportLineBuffer.Substring(58, 35)
                    Else
                        sE_Adr3 = sImportLineBuffer.Substring(58, 35)
                    End If
                    bx = True
                    bAddFreetext = False
                    bAdd = False

                Case "41"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 41 Is Not implemented - Notification item, international address")

                Case "42"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 42 Is Not implemented - Extended notification item, international address.")

                Case "43"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 43 Is Not implemented - Unemployment card.")

                Case "54"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 54 Is Not implemented - Page header And page footer information For salary specification.")

                Case "55"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 55 Is Not implemented - Salary specification lines.")

                Case "60"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 60 Is Not implemented -  Recipient-specific information item.")

                ' "65" text record: 64 characters from offset 61 and 55 from offset 125 are joined
                ' into 119 characters, which the tail splits into 40-character freetext lines. The
                ' line must be at least 180 characters long.
                Case "65"
                    sFreetextInfo = sImportLineBuffer.Substring(61, 64)
                    sFreetextInfo = sFreetextInfo & sImportLineBuffer.Substring(125, 55)
                    bx = True
                    bAddFreetext = True
                    bAdd = False

                ' "66" text record: 25 characters from offset 61, which the tail stores as a
                ' single freetext line.
                Case "66"
                    sFreetextInfo = sImportLineBuffer.Substring(61, 25)
                    bx = True
                    bAddFreetext = True
                    bAdd = False

                ' "70" record: 64 characters from offset 61 become sCompliantInfo, which the tail
                ' stores as the invoice's Unique_Id.
                Case "70"
                    sCompliantInfo = sImportLineBuffer.Substring(61, 64)
                    bx = True
                    bAddFreetext = True
                    bAdd = False

                Case "73"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 73 Is Not implemented - Reporting Of account detailss.")

                Case "75"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 75 Is Not implemented - Information communication.")

                Case "76"
                    bx = True
                    bAddFreetext = False
                    bAdd = False
                    Throw New System.Exception("Item type 76 Is Not implemented -  Information communication.")

                ' "80" closing record: Exit Do skips the tail and goes straight to NextBatch, with
                ' the "80" line still in sImportLineBuffer.
                Case "80"
                    'Slutlig
                    bx = False
                    bAddFreetext = False
                    bAdd = False

                    Exit Do

                Case Else
                    ' Unknown record types are passed to BabelError.BabelImportError together with
                    ' the import format, the input file name, the raw line and the code
                    ' "10010-007". The flags keep whatever values the previous pass left.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)
            End Select
            ' The tail runs after every line that does not leave earlier. Only the "65", "66" and
            ' "70" branches set bAddFreetext.
            If bAddFreetext Then
                ' Both texts are checked because a "70" line fills only sCompliantInfo and a "65"
                ' or "66" line fills only sFreetextInfo.
                If Not vb_Utils.EmptyString(sFreetextInfo) Or Not vb_Utils.EmptyString(sCompliantInfo) Then
                    ' A "30" payment creates no invoice in its own branch, so its first text line
                    ' creates one here. That invoice takes the amount and reference fields as they
                    ' stand at that moment.
                    If oInvoices.Count = 0 Then
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = nMON_TransferredAmount
                        oInvoice.REF_Own = sREF_Own
                    End If
                    ' sCompliantInfo is cleared once it is stored, so a later text line does not
                    ' write it again. Storing it also switches the pay code to "301".
                    If Not vb_Utils.EmptyString(sCompliantInfo) Then
                        oInvoice.Unique_Id = sCompliantInfo
                        sCompliantInfo = ""
                        sPayCode = CStr(301)
                    End If
                    If Not vb_Utils.EmptyString(sFreetextInfo) Then
                        ' Splits the text into 40-character lines: 119 characters give 40, 40 and
                        ' 39, and exactly 40 characters go to the Else branch as one line. The
                        ' loop allows at most 11 lines (440 characters), which text from "65" or
                        ' "66" records, at most 119 characters, never reaches.
                        For i = 0 To 10
                            If vb_Utils.EmptyString(sFreetextInfo) Then
                                Exit For
                            ElseIf sFreetextInfo.Length > 40 Then
                                oFreetext = oInvoice.Freetexts.Add("")
                                oFreetext.Text = sFreetextInfo.Substring(0, 40)
                                sFreetextInfo = sFreetextInfo.Substring(40)
                            Else
                                oFreetext = oInvoice.Freetexts.Add("")
                                oFreetext.Text = sFreetextInfo
                                sFreetextInfo = ""
                                Exit For
                            End If
                        Next i
                    End If
                End If
            End If

            ' Only the first "30" record of a call sets bAdd, so the account check runs once per
            ' "30" payment.
            If bAdd Then
                If bProfileInUse Then
                    ' CheckAccountNo gets sI_Account, sREF_Own and the profile, and its result
                    ' replaces any iFilenameOut_ID set earlier.
                    iFilenameOut_ID = resource.CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
                End If
            End If

            ' End of stream is checked before any read. The method then returns with the line just
            ' processed still in the buffer.
            If oFile.AtEndOfStream Then
                GoTo NextBatch
            End If

            ' Reached after an "01", "02" or "03" line, which all return without reading the next
            ' line.
            If bExitFunction Then
                GoTo NextBatch
            End If

            ' Reads the next record only when the branch asked for it. Every branch that reaches
            ' this point sets bx to True.
            If bx Then
                sImportLineBuffer = ReadRecords.ReadSwedbankSUSRecord(oFile)
            End If

        Loop

' Reached through Exit Do on "80", through the GoTo on a second "30", at end of stream, and after
' the "01" to "03" records.
NextBatch:
        ' The payment-level amount is zeroed before AddInvoiceAmountOnPayment is called. The
        ' amount parsed from the record therefore remains only on the invoices that were created
        ' from it.
        nMON_InvoiceAmount = 0
        AddInvoiceAmountOnPayment()

        ' Assigning to the function name sets the return value, which is the line the loop stopped
        ' on.
        ReadSwedbank_SUS = sImportLineBuffer

    End Function

End Class
