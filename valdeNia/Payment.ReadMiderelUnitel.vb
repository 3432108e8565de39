' Parses one payment line of a comma-separated, quote-delimited import file into the current
' Payment, builds one Invoice from the lines that follow, and returns the next unread line to the
' caller. Each payment field is taken by position from sImportLineBuffer through xDelim. The
' Invoice then keeps reading through the shared oFile and hands back the line after its own
' records. Under Option Compare Text every string comparison here, including the Select Case codes
' and the charge flag, ignores case. Option Strict Off lets text fields be compared with and
' assigned to numbers.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports Scripting
Partial Public Class Payment

    '********* START PROPERTY SETTINGS ***********************

#Region "Readfunctions"


    ''' <summary>
    ''' The loop runs at most twice. The first pass fills the payment and imports its invoice. The
    ''' second pass exits at once because bFoundInvoiceRecord is then True, unless the first pass
    ''' already left on end of file with an empty buffer. After the loop, the invoice amounts are
    ''' summed onto the payment.
    ''' </summary>
    Private Function ReadMiderelUnitel() As String

        Dim oInvoice As Invoice
        Dim bFoundInvoiceRecord As Boolean
        Dim bx As Boolean
        Dim bAppendAmount As Boolean
        Dim sTmp As String
        Dim sRecordcode As String
        Dim bFoundPaymentRecord As Boolean
        Dim sDay As String
        Dim sMonth As String
        Dim sYear As String
        Dim bOCRPayment As Boolean

        bFoundInvoiceRecord = False

        bOCRPayment = False

        Do While True


            bAppendAmount = False
            bFoundPaymentRecord = False
            If Not bFoundInvoiceRecord Then

                'First record is Header and the rest are Statements
                sRecordcode = xDelim(sImportLineBuffer, ",", 2, """", "", "")

                sPayCode = Trim(xDelim(sImportLineBuffer, ",", 2, """", "", "")) 'The 2nd field contains Paymentcode - Type of transaction
                Select Case sPayCode
                    Case "5", "44", "46"
                        sPayCode = "301"
                        sPayType = "D"
                    ' Code 8 keeps its own pay code, and only the cheque delivery is set, from
                    ' field 43.
                    Case "8"
                        'Cheque
                        If xDelim(sImportLineBuffer, ",", 43, """", "", "") = 0 Then
                            eCheque = BabelFiles.ChequeType.SendToReceiver
                        Else
                            eCheque = BabelFiles.ChequeType.SendToPayer
                        End If
                        sPayType = "D"
                    Case "2", "4", "6", "7", "9", "45"
                        sPayCode = "150"
                        sPayType = "D"
                    Case "3"
                        sPayCode = "203"
                        sPayType = "S"
                        ' The pay code is also written to oCargo, not only to this payment.
                        oCargo.PayCode = "203"
                    Case "34", "36", "37", "39", "40", "43", "49"
                        'Drafts
                        sPayType = "I"
                    Case "38"
                        sPayType = "I"
                        ' Code 38 is an international payment that is also flagged as priority.
                        bPriority = True
                    Case "35"
                        'Cheque
                        sPayType = "I"
                        If xDelim(sImportLineBuffer, ",", 43, """", "", "") = 0 Then
                            eCheque = BabelFiles.ChequeType.SendToReceiver
                        Else
                            eCheque = BabelFiles.ChequeType.SendToPayer
                        End If
                    Case Else

                End Select

                sTmp = Trim(xDelim(sImportLineBuffer, ",", 34, """", "", "")) 'DateFormat = yyyymmdd
                ' The part names do not match their use, but DateSerial gets them in year, month,
                ' day order. The first four characters go to sDay and become the year, characters
                ' 5–6 give the month, and characters 7–8 (sYear) give the day. So yyyymmdd becomes
                ' DateSerial(yyyy, mm, dd).
                sYear = Mid$(sTmp, 7, 2)
                sMonth = Mid$(sTmp, 5, 2)
                sDay = Left$(sTmp, 4)
                ' If any part is empty, that is if the field is shorter than seven characters, the
                ' payment date falls back to today's date.
                If Not sDay = "" And Not sMonth = "" And Not sYear = "" Then
                    dDate_Payment = DateSerial(CInt(sDay), CInt(sMonth), CInt(sYear))
                Else
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.DateAndTime.Day(Now))
                End If

                sFormatType = "MiderelUnitel"

                ' Domestic types D and S are fixed to DKK with exchange rates of 100. Every other
                ' type reads its currency and bank details from the line.
                If sPayType = "D" Or sPayType = "S" Then
                    sMON_TransferCurrency = "DKK"
                    sMON_InvoiceCurrency = "DKK"
                    sMON_AccountCurrency = "DKK"
                    nMON_AccountExchRate = 100
                    nMON_LocalExchRate = 100

                    If Trim(xDelim(sImportLineBuffer, ",", 91, """", "", "")) = "1" Then
                        'Priority payment (not in use at this moment, but created to signal an import to Nets (MT)
                        bPriority = True
                    End If
                Else
                    ' Field 31 supplies all three currencies, upper-cased.
                    sMON_TransferCurrency = UCase(Trim(xDelim(sImportLineBuffer, ",", 31, """", "", "")))
                    sMON_InvoiceCurrency = UCase(Trim(xDelim(sImportLineBuffer, ",", 31, """", "", "")))
                    sMON_AccountCurrency = UCase(Trim(xDelim(sImportLineBuffer, ",", 31, """", "", "")))
                    sBANK_Name = Trim(xDelim(sImportLineBuffer, ",", 18, """", "", ""))
                    sBANK_Adr1 = Trim(xDelim(sImportLineBuffer, ",", 19, """", "", ""))
                    sBANK_Adr2 = Trim(xDelim(sImportLineBuffer, ",", 20, """", "", ""))
                    sBANK_Adr3 = Trim(xDelim(sImportLineBuffer, ",", 21, """", "", ""))
                    sBANK_SWIFTCode = Trim(xDelim(sImportLineBuffer, ",", 22, """", "", ""))
                    sFRW_ForwardContractNo = Trim(xDelim(sImportLineBuffer, ",", 44, """", "", ""))
                    If Len(xDelim(sImportLineBuffer, ",", 47, """", "", "")) > 0 Then
                        ' The rate is taken only if field 47 holds some character other than dots
                        ' and zeros. So "0.00" or "000" leaves nFRW_ForwardContractRate unchanged.
                        If Len(Replace(Replace(xDelim(sImportLineBuffer, ",", 47, """", "", ""), ".", ""), "0", "")) > 0 Then
                            nFRW_ForwardContractRate = Trim(xDelim(sImportLineBuffer, ",", 47, """", "", ""))
                        End If
                    End If
                End If

                sE_Name = xDelim(sImportLineBuffer, ",", 12, """", "", "")
                ' The receiver account is fields 16 and 17 joined with no separator.
                sE_Account = Trim(xDelim(sImportLineBuffer, ",", 16, """", "", "")) & Trim(xDelim(sImportLineBuffer, ",", 17, """", "", ""))
                If UCase(oCargo.Special) = "NATIONALOILWELL" Then
                    'Hardcoded to remove the first 'DK' from IBAN-numbers
                    If Left(sE_Account, 2) = "DK" Then
                        ' Mid$ from position 5 drops the first four characters, which are the
                        ' country letters and the two IBAN check digits. For example, "DK50..."
                        ' keeps only what follows "DK50".
                        sE_Account = Mid$(sE_Account, 5)
                    End If
                End If
                sE_Adr1 = xDelim(sImportLineBuffer, ",", 13, """", "", "")
                sE_Adr2 = xDelim(sImportLineBuffer, ",", 14, """", "", "")
                sE_Adr3 = xDelim(sImportLineBuffer, ",", 15, """", "", "")
                sREF_Own = xDelim(sImportLineBuffer, ",", 38, """", "", "") '39 bancomat.

                If UCase(oCargo.Special) = "EXPERT" Then
                    '20.01.2015 - Added this rule
                    'If account name is not found, then we will try the payer name
                    If EmptyString(sE_Name) Then
                        ' For this Special setting, an empty receiver name falls back to the own
                        ' reference from field 38.
                        sE_Name = sREF_Own
                    End If
                End If

                ' Field 48 with value "2" sets priority, separately from field 91 and pay code 38.
                ' Once True, the flag is not reset anywhere in this function.
                If Trim(xDelim(sImportLineBuffer, ",", 48, """", "", "")) = "2" Then
                    bPriority = True
                End If

                sNOTI_NotificationMessageToBank = Trim(xDelim(sImportLineBuffer, ",", 49, """", "", "")) & Trim(xDelim(sImportLineBuffer, ",", 50, """", "", ""))

                ' Field 94 decides who pays charges. A means both domestic and abroad, M means
                ' neither, and N means domestic only. Any other value leaves both flags as they
                ' were.
                If Trim(xDelim(sImportLineBuffer, ",", 94, """", "", "")) = "A" Then
                    bMON_ChargeMeDomestic = True
                    bMON_ChargeMeAbroad = True
                ElseIf Trim(xDelim(sImportLineBuffer, ",", 94, """", "", "")) = "M" Then
                    bMON_ChargeMeDomestic = False
                    bMON_ChargeMeAbroad = False
                ElseIf Trim(xDelim(sImportLineBuffer, ",", 94, """", "", "")) = "N" Then
                    bMON_ChargeMeDomestic = True
                    bMON_ChargeMeAbroad = False
                End If


                bFoundPaymentRecord = True
                bAppendAmount = True

                If bOCRPayment Then
                    Do While Not oFile.AtEndOfStream
                        oFile.SkipLine()
                    Loop
                    sImportLineBuffer = "ERROR"
                    Exit Do
                End If

            Else
                Exit Do
            End If

            If bFoundPaymentRecord Then
                If bProfileInUse Then
                    ' When a profile is in use, the debit account and own reference are passed to
                    ' CheckAccountNo, which gives the output file id.
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If

            If bAppendAmount Then
                ' The invoice gets the shared file object so its Import can read the following
                ' lines. Import receives the current line and returns the next unread one, which
                ' becomes sImportLineBuffer.
                oInvoice = oInvoices.Add("")
                'Set the reference to the file-object
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFoundInvoiceRecord = True


                ' Pay code 301, which comes from codes 5, 44 and 46, is refined from the first two
                ' characters of the invoice's Unique_Id, read after Import has run. Any other
                ' prefix keeps 301.
                If sPayCode = "301" Then
                    Select Case Left(oInvoice.Unique_Id, 2)
                        Case "01"
                            'Innbetalingskort-giro
                            sPayCode = "311"
                        Case "04"
                            'SB-giro/Avtalegiro
                            sPayCode = "304"
                        Case "15"
                            'SB-giro/Avtalegiro
                            sPayCode = "315"
                        Case "71"
                            'OCR-Norwegian bank giro
                            sPayCode = "371"
                        Case "73"
                            'OCR-Avtalegiro
                            sPayCode = "373"
                        Case "75"
                            'OCR_giro code. Used bank giro from collection file
                            sPayCode = "375"
                    End Select
                End If

            End If

            ' Leave only when the stream is exhausted and no line is waiting in the buffer.
            ' Otherwise the next pass exits through bFoundInvoiceRecord.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Then
                    Exit Do
                End If
            End If

        Loop

        'Append the amount now that we know the total
        bx = AddInvoiceAmountOnPayment()

        ' The caller receives the line after this payment's invoice records, or an empty buffer at
        ' end of file, to start its next read.
        ReadMiderelUnitel = sImportLineBuffer

    End Function

#End Region



End Class
