' Reads several bank and factoring import formats into the batch. Each reader loops over the
' current line held in sImportLineBuffer and decides from its record key or content whether that
' line starts a payment. If it does, the reader adds a Payment to oPayments, gives it the shared
' file, profile and import format, and hands it the line. Payment.Import consumes lines from oFile
' and returns the first line it did not use, which becomes the next line the reader examines, so
' readers and Import share one read position. Each reader stops on a trailer or end record, an
' "ERROR" or empty line, or end of stream, depending on the format, and returns the pending line
' to its caller. Option Compare Text makes every string comparison here, including the Select Case
' record keys, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Math
Imports valdeNia.DataLayer
Imports valdeNia.BabelFiles
Imports valdeNia.Bank

Partial Public Class Batch

    'Specials

    Private Function ReadMiderel_Innbet_Ktoinf_utl() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bVerifyCounterAccount As Boolean
        Dim bPaymentStarted As Boolean = False

        'Invoice
        Dim oInvoice As Invoice
        Dim bFoundInvoiceInfo As Boolean

        Dim sInvoiceNo As String
        Dim nInvoiceAmount As Double
        Dim bFoundCashDiscount As Boolean

        ' Reads Miderel records after a batch header: "25" records carry an amount and "27" ends
        ' the batch. A "21" header ends it only once a payment has been imported. Any other record
        ' is reported through BabelImportError with code 10010-001 and stops the loop. Both the
        ' invoice and the transferred totals are added to the batch after the loop.
        Do While True
            bFoundCashDiscount = False
            Select Case Left(sImportLineBuffer, 2)
                Case "21"
                    If bPaymentStarted Then Exit Do
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-001", "", "", "", 0)
                    Exit Do

                Case "25"
                    ' The 17 characters from position 19 are parsed as the amount, whatever the
                    ' variable name says. A trailing digit means a plain number, so
                    ' Val("00000000000012500") gives 12500; otherwise the text goes to
                    ' TranslateSignedAmount.
                    sInvoiceNo = Mid(sImportLineBuffer, 19, 17)

                    If IsNumeric(Right(sInvoiceNo, 1)) Then
                        nInvoiceAmount = Val(sInvoiceNo)
                    Else
                        nInvoiceAmount = TranslateSignedAmount(sInvoiceNo, BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                    End If

                    ' A negative amount is only added to the cargo's invoice total and no payment
                    ' is made from it. The lines after it are read here, skipping "26" lines,
                    ' until the next "25" or "27" record, which the outer loop handles on its next
                    ' pass.
                    If nInvoiceAmount < 0 Then
                        oCargo.MON_InvoiceAmount = oCargo.MON_InvoiceAmount + nInvoiceAmount
                        bFoundInvoiceInfo = False

                        Do While Not bFoundInvoiceInfo
                            sImportLineBuffer = oFile.ReadLine
                            Select Case Left(sImportLineBuffer, 2)
                                Case "25", "27"
                                    bFoundInvoiceInfo = True
                                    bFoundCashDiscount = False
                                    bCreatePayment = False
                                Case "26"
                                    'Do nothing
                                Case Else
                                    ' This Exit Do leaves only the inner loop. With bCreatePayment
                                    ' False, the outer loop then meets the same line in its own
                                    ' Case Else and stops there.
                                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-001", "", "", "", 0)
                                    Exit Do
                            End Select
                        Loop
                    Else
                        ' A zero or positive amount is added to the total, and the same "25" line
                        ' is handed to a new payment below. bCreatePayment is not reset at the top
                        ' of the loop, so it keeps this value until a negative amount clears it.
                        oCargo.MON_InvoiceAmount = oCargo.MON_InvoiceAmount + nInvoiceAmount
                        bFoundCashDiscount = False
                        bCreatePayment = True
                    End If
                Case "27"
                    Exit Do

                Case Else
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-001", "", "", "", 0)
                    Exit Do

            End Select

            If bFoundCashDiscount Then
                'Move one line ahead due to reading for CashDiscountinfo
                sImportLineBuffer = oFile.ReadLine
            End If

            ' This test runs before payment creation, so it only ends the loop here when no
            ' payment is pending for the current line.
            If oFile.AtEndOfStream And Not bCreatePayment Then Exit Do

            ' Import reads this payment's lines and returns the first one it did not use; an empty
            ' result ends the batch.
            If bCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bPaymentStarted = True
                If EmptyString(sImportLineBuffer) Then Exit Do
            End If
        Loop

        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()

        ReadMiderel_Innbet_Ktoinf_utl = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one ZenmeTro 940 statement. The SWI01 opening record sets account, currency,
    ''' enterprise number, batch id and opening balance. SWI02, SWI03 and SWI07 each start a
    ''' payment. The SWI05 trailer sets the production date and closing balance and ends the batch.
    ''' Unrecognised records are reported with code 10010-010 but do not stop the loop.
    ''' </summary>
    Private Function ReadDnBTBWK() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean

        'Invoice
        Dim oInvoice As Invoice
        Dim bTempCreateInvoice As Boolean
        Dim bCreateInvoice As Boolean
        Dim bTempVerifyCounterAccount As Boolean

        Dim sInvoiceNo As String
        Dim bFoundInvoiceInfo As Boolean

        Dim bGarbageCollection As Boolean

        Do While True

            bTempCreatePayment = False
            ' ZenmeTro records are keyed on the first eight characters. Only the 940SWI05 trailer ends
            ' the loop from inside the Select.
            Select Case Left(sImportLineBuffer, 8)
                'Balanceinfo
                Case "940SWI01"
                    ' The opening balance is the 15 digits from position 120, negated when
                    ' position 110 holds "D". For example, Val("000000000012345") with "D" gives
                    ' -12345.
                    nMON_BalanceIN = Val(Mid(sImportLineBuffer, 120, 15))
                    If Mid(sImportLineBuffer, 110, 1) = "D" Then
                        nMON_BalanceIN = nMON_BalanceIN * -1
                    End If
                    oCargo.I_Account = Mid(sImportLineBuffer, 42, 35)
                    oCargo.MONCurrency = Mid(sImportLineBuffer, 117, 3)
                    sI_EnterpriseNo = Mid(sImportLineBuffer, 9, 11)
                    sBatch_ID = Mid(sImportLineBuffer, 80, 8)

                    ' The opening record starts no payment; bTempCreatePayment makes the loop
                    ' fetch the following record with ReadDnBTBWKRecord instead.
                    bTempCreatePayment = True
                    bCreatePayment = False
                Case "940SWI02"
                    'Transactioninfo lines
                    bCreatePayment = True
                    bTempCreatePayment = False
                Case "940SWI03"
                    bTempCreatePayment = False
                    bCreatePayment = True
                    ' A modal message box is shown for this record type before the payment is
                    ' imported, so the import waits until it is dismissed.
                    MsgBox("Batch, SWI03!!")

                    'Trailerinfo
                Case "940SWI05"
                    ' Positions 120 to 125 hold two-digit year, month and day, and the century is
                    ' always taken as "20". Non-numeric characters there make CInt throw.
                    dDATE_Production = DateSerial(CInt("20" & Mid(sImportLineBuffer, 120, 2)), CInt(Mid(sImportLineBuffer, 122, 2)), CInt(Mid(sImportLineBuffer, 124, 2)))
                    ' The closing balance follows the opening-balance rule, taking its digits from
                    ' position 101 and the sign from position 91. It also becomes the batch's
                    ' transferred amount.
                    nMON_BalanceOUT = Val(Mid(sImportLineBuffer, 101, 15))
                    If Mid(sImportLineBuffer, 91, 1) = "D" Then
                        nMON_BalanceOUT = nMON_BalanceOUT * -1
                    End If
                    nMON_TransferredAmount = nMON_BalanceOUT

                    bCreatePayment = False
                    bTempCreatePayment = False
                    Exit Do

                Case "940SWI07"
                    bTempCreatePayment = False
                    bCreatePayment = True
                    ' Shows a message box, as for SWI03.
                    MsgBox("Batch, SWI07!!")

                Case Else
                    ' The loop goes on after the report. bCreatePayment is only changed in the
                    ' recognised cases, so the previous record's choice whether to import a
                    ' payment still applies to this line.
                    BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)

            End Select

            ' This test comes before payment creation, so a record left as the last line of the
            ' file is not imported.
            If oFile.AtEndOfStream Then Exit Do

            'Create payment if true in previous Case
            If bCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

            ' Checked again because Import may have consumed the rest of the file.
            If oFile.AtEndOfStream Then Exit Do

            'Read the next record if true in previous Case
            If bTempCreatePayment Then
                'Transactioninfo lines
                sImportLineBuffer = ReadDnBTBWKRecord(oFile)
            End If

        Loop

        ' Only the invoice total is added here; the transferred amount already came from the
        ' closing balance.
        AddInvoiceAmountOnBatch()

        ReadDnBTBWK = sImportLineBuffer

    End Function
    Private Function ReadVelrizaOutgoing() As String

        Dim bCreatePayment, bCreateInvoice As Boolean
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext

        Dim sInvoiceNo As String

        Dim bFileType_and_SWIFT As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim sPath As String

        Dim bError As Boolean
        Dim sUniqueID As String
        Dim iFreeText As Short
        Dim bIsDomestic As Boolean

        bCreateInvoice = False
        sFormatType = "VelrizaOutgoing"
        bError = False

        ' There is no record dispatch: every pass creates a payment from the current line and lets
        ' Import consume its lines, until Import returns an empty line or "ERROR".
        Do While True
            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bCreateInvoice = True

            ' Nå er det bare ETT invoice for hver payment
            If oPayment.Invoices.Count > 0 Then
                ' Invoices are indexed from 1. A non-empty Unique_Id on a payment that
                ' IsPaymentDomestic does not judge domestic is moved into a new free text on that
                ' invoice and then cleared, so only domestic payments keep it as Unique_Id.
                If Not EmptyString(oPayment.Invoices.Item(1).Unique_Id) Then
                    sInvoiceNo = ""
                    If Not IsPaymentDomestic(oPayment, sInvoiceNo, True, True, True, "") Then
                        ' Move SpecialID into a freetext - International payments
                        oFreeText = oPayment.Invoices.Item(1).Freetexts.Add("")
                        oFreeText.Text = oPayment.Invoices.Item(1).Unique_Id
                        ' and remove it from unique id
                        oPayment.Invoices.Item(1).Unique_Id = ""
                    End If
                End If
            End If

            If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        If bError = False Then
            AddInvoiceAmountOnBatch()
            ReadVelrizaOutgoing = sImportLineBuffer
        Else
            'User canceled the reading
            Err.Raise(10000, "ReadVelrizaOutgoing", "Brukeren har avbrutt prosessen")
        End If

    End Function
    Private Function ReadZalneniaFactoring() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean
        Dim bCreateInvoice As Boolean

        ' Each record beginning "F;" starts a payment and "S;" ends the file. Any other record is
        ' reported with code 10010-006 and stops the loop, as does an "ERROR" line.
        Do While True
            bCreatePayment = False
            Select Case sImportLineBuffer
                Case "ERROR"
                    Exit Do
                Case Else
                    Select Case Mid(sImportLineBuffer, 1, 2)
                        Case "F;"
                            bCreatePayment = False
                            bTempCreatePayment = True
                        Case "S;"
                            Exit Do
                        Case Else
                            BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                            Exit Do
                    End Select
            End Select

            ' bTempCreatePayment is never cleared, but every path that does not set it leaves the
            ' loop first, so a payment is made on each pass that gets here.
            If bTempCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                ' StatusCode is not set on factoring payments, unlike the Miderel, ZenmeTro and Velriza
                ' readers.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

            ' An empty line returned by Import ends the file.
            If EmptyString(sImportLineBuffer) Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()

        ReadZalneniaFactoring = sImportLineBuffer

    End Function
    Private Function ReadSG_0000778_TalviRaFactoringCustomerFile() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean
        Dim bCreateInvoice As Boolean

        Dim bGarbageCollection As Boolean

        Dim sLastFetured As String
        Dim lCounter As Integer
        Dim bBGMax As Boolean

        ' PayCode 710 is set on the cargo before any payment is created.
        oCargo.PayCode = "710"

        Do While True

            bCreatePayment = False
            ' Every line other than "ERROR" starts a payment; there is no record-type check. Only
            ' the line returned by Import is tested for emptiness, so an empty line on entry still
            ' starts a payment.
            Select Case sImportLineBuffer
                Case "ERROR"
                    Exit Do
                Case Else
                    bCreatePayment = False
                    bTempCreatePayment = True
            End Select

            If bTempCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

            If EmptyString(sImportLineBuffer) Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()

        ReadSG_0000778_TalviRaFactoringCustomerFile = sImportLineBuffer

    End Function
    Private Function ReadZalneniaFactoringCustomerFile() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean
        Dim bCreateInvoice As Boolean

        Dim bGarbageCollection As Boolean

        Dim sLastFetured As String
        Dim lCounter As Integer
        Dim bBGMax As Boolean

        ' PayCode 710 is set on the cargo before any payment is created, as in the TalviRa
        ' customer file reader.
        oCargo.PayCode = "710"

        Do While True

            bCreatePayment = False
            Select Case sImportLineBuffer
                ' Here an empty line also ends the loop before any payment is made. There is no
                ' emptiness test after Import, because this Select sees the returned line on the
                ' next pass.
                Case "ERROR", ""
                    Exit Do
                Case Else
                    Select Case Mid(sImportLineBuffer, 1, 2)
                        ' Lines starting "98" become payments and set the batch's format type to
                        ' Zalnenia. "S;" ends the file, and anything else is reported with code
                        ' 10010-006 and stops the loop.
                        Case "98"
                            sFormatType = "Zalnenia"
                            bCreatePayment = False
                            bTempCreatePayment = True
                        Case "S;"
                            Exit Do
                        Case Else
                            BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                            Exit Do
                    End Select
            End Select

            ' The last line is the sum row, which the payment reader ignores: it is not made a payment.
            If oFile.AtEndOfStream Then Exit Do

            If bCreatePayment Then
                sImportLineBuffer = ReadZalneniaCustomerRecord(oFile)
            End If

            If bTempCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

        Loop

        AddInvoiceAmountOnBatch()

        ReadZalneniaFactoringCustomerFile = sImportLineBuffer

    End Function
    Private Function ReadQuaneRiaFactoring() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean
        Dim bCreateInvoice As Boolean

        Dim bGarbageCollection As Boolean

        Do While True
            bCreatePayment = False
            ' Every line except "ERROR" starts a payment, whose import format is chosen from the
            ' line itself rather than from iImportFormat.
            Select Case sImportLineBuffer
                Case "ERROR"
                    Exit Do
                Case Else
                    bCreatePayment = False
                    bTempCreatePayment = True
            End Select

            If bTempCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                ' And binds tighter than Or, so any one of three tests picks format 1070: "K9409"
                ' at the start, "K" first with "9409" at positions 3 to 6, or "9409" at positions
                ' 5 to 8 whatever comes first. Anything else gets 1064. For example, "K 9409"
                ' matches the second test, and with Option Compare Text a lowercase "k" also
                ' matches.
                If Left$(sImportLineBuffer, 5) = "K9409" Or Left$(sImportLineBuffer, 1) = "K" And Mid$(sImportLineBuffer, 3, 4) = "9409" Or Mid$(sImportLineBuffer, 5, 4) = "9409" Then
                    oPayment.ImportFormat = 1070
                Else
                    oPayment.ImportFormat = 1064
                End If
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

            If EmptyString(sImportLineBuffer) Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()

        ReadQuaneRiaFactoring = sImportLineBuffer

    End Function
    Private Function ReadQuaneRiaCustomerFile() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean
        Dim bCreateInvoice As Boolean

        Dim bGarbageCollection As Boolean

        Dim sLastFetured As String
        Dim lCounter As Integer
        Dim bBGMax As Boolean

        Do While True

            bCreatePayment = False
            ' An empty line ends the loop as well as "ERROR"; every other line starts a payment
            ' and sets the format type label.
            Select Case sImportLineBuffer
                Case "ERROR", ""
                    Exit Do
                Case Else
                    sFormatType = "QuaneRia Kundefil"
                    bCreatePayment = False
                    bTempCreatePayment = True
            End Select

            If bTempCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                ' The patterns differ from the factoring reader: "9409" at positions 5 to 8 only
                ' counts with "K" in position 2, and "9409" at positions 4 to 7 is added. So "AB
                ' 9409" gets 1064 here but 1070 in ReadQuaneRiaFactoring.
                If Left$(sImportLineBuffer, 5) = "K9409" Or Left$(sImportLineBuffer, 1) = "K" And Mid$(sImportLineBuffer, 3, 4) = "9409" Or Mid$(sImportLineBuffer, 2, 1) = "K" And Mid$(sImportLineBuffer, 5, 4) = "9409" Or Mid$(sImportLineBuffer, 4, 4) = "9409" Then
                    oPayment.ImportFormat = 1070
                Else
                    oPayment.ImportFormat = 1064
                End If
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

            If EmptyString(sImportLineBuffer) Then Exit Do
        Loop

        ' No invoice total is added to the batch for QuaneRia customer files, unlike the QuaneRia
        ' factoring reader.
        ReadQuaneRiaCustomerFile = sImportLineBuffer

    End Function
    Private Function Read_0000127_MelnoVexFactoring() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean
        Dim bCreateInvoice As Boolean

        Dim bGarbageCollection As Boolean

        ' Every line but "ERROR" starts a payment using the batch's iImportFormat, until Import
        ' returns an empty line.
        Do While True
            bCreatePayment = False
            Select Case sImportLineBuffer
                Case "ERROR"
                    Exit Do
                Case Else
                    bCreatePayment = False
                    bTempCreatePayment = True
            End Select

            If bTempCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

            If EmptyString(sImportLineBuffer) Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()

        Read_0000127_MelnoVexFactoring = sImportLineBuffer

    End Function
    Private Function Read_0000127_MelnoVexCustomer() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean
        Dim bCreateInvoice As Boolean

        Dim bGarbageCollection As Boolean

        Dim sLastFetured As String
        Dim lCounter As Integer
        Dim bBGMax As Boolean

        Do While True

            bCreatePayment = False
            ' Stops on an empty line or "ERROR"; any other line starts a payment with
            ' iImportFormat.
            Select Case sImportLineBuffer
                Case "ERROR", ""
                    Exit Do
                Case Else
                    ' This customer file uses the same format type label as the QuaneRia customer
                    ' file.
                    sFormatType = "QuaneRia Kundefil"
                    bCreatePayment = False
                    bTempCreatePayment = True
            End Select

            If bTempCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

            If EmptyString(sImportLineBuffer) Then Exit Do

        Loop

        ' No invoice total is added to the batch by this customer-file reader.
        Read_0000127_MelnoVexCustomer = sImportLineBuffer

    End Function
    Private Function Read_0001471_DalrorelFactoring() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean
        Dim bCreateInvoice As Boolean

        Dim bGarbageCollection As Boolean

        ' Every line but "ERROR" starts a payment using iImportFormat; an empty line returned by
        ' Import ends the file.
        Do While True
            bCreatePayment = False
            Select Case sImportLineBuffer
                Case "ERROR"
                    Exit Do
                Case Else
                    bCreatePayment = False
                    bTempCreatePayment = True
            End Select

            If bTempCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

            If EmptyString(sImportLineBuffer) Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()

        Read_0001471_DalrorelFactoring = sImportLineBuffer

    End Function
    Private Function Read_0001471_DalrorelCustomer() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean
        Dim bCreateInvoice As Boolean

        Dim bGarbageCollection As Boolean

        Dim sLastFetured As String
        Dim lCounter As Integer
        Dim bBGMax As Boolean

        Do While True

            bCreatePayment = False
            ' Stops on an empty line or "ERROR"; other lines start payments under the "QuaneRia
            ' Kundefil" format type label, as in the MelnoVex customer reader.
            Select Case sImportLineBuffer
                Case "ERROR", ""
                    Exit Do
                Case Else
                    sFormatType = "QuaneRia Kundefil"
                    bCreatePayment = False
                    bTempCreatePayment = True
            End Select

            If bTempCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

            If EmptyString(sImportLineBuffer) Then Exit Do
        Loop

        ' No invoice total is added to the batch here.
        Read_0001471_DalrorelCustomer = sImportLineBuffer

    End Function

    Private Function Read_SG_NORFinans_Factoring() As String
        'Payment
        Dim bCreatePayment As Boolean
        Dim oPayment As Payment
        Dim bTempCreatePayment As Boolean
        Dim bVerifyCounterAccount As Boolean
        Dim bCreateInvoice As Boolean

        Dim bGarbageCollection As Boolean

        ' Every line but "ERROR" starts a payment using iImportFormat, and the invoice total is
        ' added after Import returns an empty line.
        Do While True
            bCreatePayment = False
            Select Case sImportLineBuffer
                Case "ERROR"
                    Exit Do
                Case Else
                    bCreatePayment = False
                    bTempCreatePayment = True
            End Select

            If bTempCreatePayment Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bCreateInvoice = True
            End If

            If EmptyString(sImportLineBuffer) Then Exit Do

        Loop

        AddInvoiceAmountOnBatch()

        Read_SG_NORFinans_Factoring = sImportLineBuffer

    End Function

End Class
