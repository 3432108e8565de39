' Reads one payment at a time into this Payment from three import formats: a fixed-width bank
' reconciliation text file, a fixed-width Finnish salary file, and an XML INS2000 payment node.
' Each reader fills the payment's own fields and adds Invoice objects to oInvoices. Each then
' calls AddInvoiceAmountOnPayment so the payment totals follow from its invoices. The two text
' readers work on the line already held in sImportLineBuffer, read the next line only when they
' consumed a record, and return the buffer so the caller can route it. When a profile is in use,
' CheckAccountNo sets iFilenameOut_ID once the debit account is known.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports System.Xml
Imports valdeNia.BabelFiles

Partial Public Class Payment

#Region "Declarations"

    ' Used by all payments

#End Region

#Region "Read functions"

    ''' <summary>
    ''' The record type comes from the first two characters of sImportLineBuffer. Only "T-" (NOK)
    ''' and "VT" (foreign currency) records fill the payment and add one invoice. For "HH", "S-",
    ''' "VS" or any other prefix, the buffer is returned unread for the caller to handle.
    ''' </summary>
    Private Function ReadValvoro_Bankavstemming() As String

        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim bFreeTextAdded As Boolean = False
        Dim bCurrencyEncountered As Boolean
        Dim bReadNextLine As Boolean
        Dim bInvoice As Boolean
        Dim bCreateNewPayment As Boolean
        Dim sTxt As String = ""

        bCurrencyEncountered = False
        bInvoice = False
        bCreateNewPayment = False
        bReadNextLine = False

        ' Option Compare Text is on, so this prefix match ignores case, and "t-" is treated as
        ' "T-".
        Select Case Left$(sImportLineBuffer, 2)
            Case "HH"
                bReadNextLine = False
                bInvoice = False
                bCreateNewPayment = False
            Case "S-", "VS"
                ' Overføring/Betaling i Fremmed valuta
                bReadNextLine = False
                bInvoice = False
                bCreateNewPayment = False
            Case "T-"
                ' Overføring/Betaling i NOK
                sFormatType = "Valvoro_Bankavstemming"

                ' Mid positions are 1-based, so the account is taken from columns 3 to 13,
                ' followed by two yyyymmdd dates in columns 14 to 21 and 22 to 29.
                sI_Account = Trim(Mid(sImportLineBuffer, 3, 11))

                sTxt = Mid(sImportLineBuffer, 14, 8)
                ' The date text is split as year, month and day, so "20111130" gives
                ' DateSerial(2011, 11, 30). Non-digit text makes CInt throw.
                dDate_Payment = DateSerial(CInt(Left(sTxt, 4)), CInt(Mid(sTxt, 5, 2)), CInt(Mid(sTxt, 7, 2)))

                sTxt = Mid(sImportLineBuffer, 22, 8)
                dDATE_Value = DateSerial(CInt(Left(sTxt, 4)), CInt(Mid(sTxt, 5, 2)), CInt(Mid(sTxt, 7, 2)))

                sText_I_Statement = Mid(sImportLineBuffer, 30, 9)
                sREF_Bank1 = Trim(Mid(sImportLineBuffer, 39, 11))
                sREF_Bank2 = Trim(Mid(sImportLineBuffer, 50, 11))

                ' The amount is in columns 62 to 74 and its sign is in column 61. Val reads the
                ' leading numeric part and gives 0 for blank text, so "-" followed by
                ' "0000000012500" ends as -12500.
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 62, 13))
                If Trim(Mid(sImportLineBuffer, 61, 1)) = "-" Then
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If
                ' A NOK record has one currency, so the account amount equals the invoice amount.
                ' The local amount is not set in this branch and keeps its current value.
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_AccountCurrency = "NOK"
                sMON_InvoiceCurrency = "NOK"

                ' The pay code is taken from columns 75 to 77. The 19 characters that follow
                ' become the invoice's free text.
                sPayCode = Mid(sImportLineBuffer, 75, 3)

                sTxt = Mid(sImportLineBuffer, 78, 19)

                ' These three flags decide the rest of the method: look up the profile account,
                ' create the invoice and advance the buffer.
                bCreateNewPayment = True
                bReadNextLine = True
                bInvoice = True

            Case "VT"
                ' Overføring/Betaling i fremmed valuta
                ' Kun eldre dato 992 000, ikke 201201
                sPayCode = "601"
                ' In this layout the NOK amount has the same columns as in "T-". The currency code
                ' then takes columns 75 to 77, which pushes the foreign amount and the text
                ' further right.
                sFormatType = "Valvoro_Bankavstemming"

                sI_Account = Trim(Mid(sImportLineBuffer, 3, 11))

                sTxt = Mid(sImportLineBuffer, 14, 8)
                dDate_Payment = DateSerial(CInt(Left(sTxt, 4)), CInt(Mid(sTxt, 5, 2)), CInt(Mid(sTxt, 7, 2)))

                sTxt = Mid(sImportLineBuffer, 22, 8)
                dDATE_Value = DateSerial(CInt(Left(sTxt, 4)), CInt(Mid(sTxt, 5, 2)), CInt(Mid(sTxt, 7, 2)))

                sText_I_Statement = Mid(sImportLineBuffer, 30, 9)
                sREF_Bank1 = Trim(Mid(sImportLineBuffer, 39, 11))
                sREF_Bank2 = Trim(Mid(sImportLineBuffer, 50, 11))

                ' The local (NOK) amount is in columns 62 to 74, with its sign in column 61.
                nMON_LocalAmount = Val(Mid(sImportLineBuffer, 62, 13))
                If Trim(Mid(sImportLineBuffer, 61, 1)) = "-" Then
                    nMON_LocalAmount = nMON_LocalAmount * -1
                End If

                ' The foreign amount is in columns 89 to 101, with its sign in column 88. Both
                ' account and invoice amounts use the currency from columns 75 to 77.
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 89, 13))
                If Trim(Mid(sImportLineBuffer, 88, 1)) = "-" Then
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_AccountCurrency = Mid(sImportLineBuffer, 75, 3)
                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 75, 3)

                ' The rate is in columns 78 to 87. CDbl, unlike Val, throws on blank or
                ' non-numeric text and follows the current culture's decimal separator.
                nMON_LocalExchRate = CDbl(Mid(sImportLineBuffer, 78, 10))

                sTxt = Mid(sImportLineBuffer, 102, 19)

                bCreateNewPayment = True
                bReadNextLine = True
                bInvoice = True

            Case Else
                bReadNextLine = False
                bInvoice = False
                bCreateNewPayment = False
        End Select

        ' The profile lookup needs sI_Account, so it runs only after a "T-" or "VT" record has set
        ' it.
        If bCreateNewPayment Then
            If bProfileInUse Then
                iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile, False)
            End If
        End If

        ' Each payment record gives exactly one invoice carrying all three amounts and one
        ' free-text line.
        If bInvoice Then
            oInvoice = oInvoices.Add("")
            oInvoice.objFile = oFile
            oInvoice.VB_Profile = oProfile
            oInvoice.ImportFormat = iImportFormat
            oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
            oInvoice.MON_AccountAmount = nMON_AccountAmount
            oInvoice.MON_LocalAmount = nMON_LocalAmount
            oFreeText = oInvoice.Freetexts.Add("")
            oFreeText.Text = sTxt
            bFreeTextAdded = True
        End If

        ' At end of stream the buffer is cleared so the caller sees an empty line and stops. The
        ' invoice from the last record has already been added, so it is kept.
        If oFile.AtEndOfStream = True Then
            sImportLineBuffer = ""
            bCreateNewPayment = False
            bInvoice = False
            bReadNextLine = False
        End If

        ' The buffer advances only after a record was consumed. Otherwise the same line is
        ' returned to the caller.
        If bReadNextLine = True Then
            sImportLineBuffer = ReadValvoro_BankavstemmingRecord(oFile)
        End If

        ' 30.11.2011 - Added due to GL on import
        AddInvoiceAmountOnPayment()
        ' This is read after AddInvoiceAmountOnPayment, so it reflects whatever that call leaves
        ' in nMON_InvoiceAmount.
        nMON_TransferredAmount = nMON_InvoiceAmount
        ' 30.11.11 - End add

        ReadValvoro_Bankavstemming = sImportLineBuffer

    End Function

    ''' <summary>
    ''' Only a record starting with "1" produces a payment, and that payment carries one EUR salary
    ''' invoice. Records starting with "4", and any other record, leave the buffer unchanged, so the
    ''' caller must move past them.
    ''' </summary>
    Private Function ReadLanvitix_Salary_FI() As String
        Dim oInvoice As valdeNia.Invoice
        Dim bFirstBatch As Boolean = False
        Dim bFirstPayment As Boolean = True
        Dim bAmountAdded As Boolean

        ' For a "1" record, the payment date is yymmdd in columns 2 to 7 with the century fixed to
        ' "20", so "170308" gives 8 March 2017.
        If Left(Me.sImportLineBuffer, 1) = "4" Then
            ' Discard this record
        ElseIf Left(Me.sImportLineBuffer, 1) = "1" Then
            ' Payment info
            ' -----------
            Me.dDate_Payment = DateSerial(CInt("20" & Mid(Me.sImportLineBuffer, 2, 2)), CInt(Mid(Me.sImportLineBuffer, 4, 2)), CInt(Mid(Me.sImportLineBuffer, 6, 2)))
            ' NOT KNOWN IF FORMAT IS OK:
            Me.sE_Account = Trim$(Mid$(Me.sImportLineBuffer, 10, 14))
            ' The debit account is not read from the record. It comes from oCargo, so oCargo must
            ' be set before this reader runs.
            Me.sI_Account = Me.oCargo.I_Account
            ' The name is in columns 46 to 64 and the organisation number in columns 65 to 75.
            ' Both are trimmed.
            Me.sE_Name = Trim$(Mid$(Me.sImportLineBuffer, 46, 19))
            Me.sE_OrgNo = Trim$(Mid$(Me.sImportLineBuffer, 65, 11))
            ' The amount is in columns 34 to 45. CDbl throws if this field is blank or not
            ' numeric.
            Me.nMON_InvoiceAmount = CDbl(Mid$(Me.sImportLineBuffer, 34, 12))

            Me.sMON_InvoiceCurrency = "EUR"


            ' Every record in this format is imported as a new salary payment with pay code 203.
            Me.sPayType = "S" 'Salary
            Me.sPayCode = "203"
            Me.sStatusCode = "00" 'New

            oInvoice = Me.oInvoices.Add("")
            oInvoice.objFile = Me.oFile
            oInvoice.VB_Profile = Me.oProfile
            oInvoice.ImportFormat = Me.iImportFormat
            oInvoice.StatusCode = Me.sStatusCode
            oInvoice.MON_InvoiceAmount = Me.nMON_InvoiceAmount
            ' bFirstPayment is initialised True and never cleared here, so the account lookup runs
            ' for each "1" record when a profile is in use.
            If bFirstPayment = True Then
                If bProfileInUse Then
                    Me.iFilenameOut_ID = CheckAccountNo(Me.I_Account, Me.sREF_Own, Me.oProfile, False)
                End If
            End If

            ' The buffer advances only after a payment record was consumed.
            Me.sImportLineBuffer = ReadGenericRecord(Me.oFile, False)

        Else
            ' Doesn't start with 4 or 1.  Probably error record.
        End If

        ' 08.03.2017
        bAmountAdded = AddInvoiceAmountOnPayment()

        ' The caller receives the next unprocessed line, or the same line if nothing was consumed.
        ReadLanvitix_Salary_FI = Me.sImportLineBuffer

    End Function

    ''' <summary>
    ''' Payment-level data is read from nodPayment, while charges, priority and, for status "02",
    ''' the local amount, bank reference and rate come from its first PAYMENT child. Every PAYMENT
    ''' child becomes an invoice through Invoice.ImportINS2000. Elements read through
    ''' SelectSingleNode without a count check are required, because a missing one gives Nothing and
    ''' the access throws. Every error surfaces as a PaymentException.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining Or MethodImplOptions.NoOptimization)> Private Function ReadINS2000(ByRef nodPayment As System.Xml.XmlNode) As Boolean

        Dim i As Integer
        Dim nodeListINS2000 As System.Xml.XmlNodeList 'These are the invoices
        Dim nodeINS2000 As System.Xml.XmlNode 'One invoice
        Dim nodeListCatchAll As System.Xml.XmlNodeList 'To be used for catchall-tags
        Dim oInvoice As valdeNia.Invoice

        Dim bFreeTextAdded As Boolean
        Dim sBankCode As String
        Dim i1 As Short
        Dim i2 As Short
        Dim sTxt1 As String
        Dim sTxt2 As String
        Dim sTxt3 As String
        Dim sTxt4 As String
        Dim bool1 As Boolean
        Dim bool2 As Boolean

        Try
            ' To obtain all Field-Nodes below current record use the Selectnodes method
            nodeListINS2000 = nodPayment.SelectNodes("child::*[name()='PAYMENT']")


            ' Each item in the INS2000node is a line in the REMITTANCE_Advice_data.
            If nodeListINS2000.Count = 0 Then
                ' This is raised inside the Try, so it also leaves the method as a
                ' PaymentException.
                Err.Raise(11111, "ReadINS2000", "No statement is found for this payment")
            End If

            bFreeTextAdded = False
            sFormatType = "INS2000"

            sMON_InvoiceCurrency = nodPayment.SelectSingleNode("child::*[name()='CCYCODE']").InnerText
            sMON_TransferCurrency = sMON_InvoiceCurrency

            '-----------------------------------------------
            ' New code 15.09.2017
            ' Helps avoid error on fields that are absent from INS2000
            If sStatusCode = "02" Then
                ' Dates are expected as yyyy-mm-dd, so "2017-09-15" yields year 2017, month 09 and
                ' day 15.
                sTxt1 = nodPayment.SelectSingleNode("child::*[name()='VALUEDATE']").InnerText
                If sTxt1 <> "" Then
                    dDATE_Value = DateSerial(CInt(Left(sTxt1, 4)), CInt(Mid(sTxt1, 6, 2)), CInt(Right(sTxt1, 2)))
                Else
                    ' No date given, use the program date
                    dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
                End If

                ' Val always uses "." as the decimal separator, so "1234.56" gives 123456 after
                ' the multiplication.
                nMON_LocalAmount = Val(nodeListINS2000.Item(0).SelectSingleNode("child::*[name()='AMOUNTLOCAL']").InnerText) * 100
                sREF_Bank1 = nodeListINS2000.Item(0).SelectSingleNode("child::*[name()='BANKREF']").InnerText
                sTxt1 = nodeListINS2000.Item(0).SelectSingleNode("child::*[name()='CCYRATE']").InnerText
                If sTxt1 <> "" Then
                    ' An empty CCYRATE leaves the previous exchange rate in place.
                    nMON_AccountExchRate = Val(sTxt1)
                End If
                '- end code
                '-------------------------------------------------

            End If


            ' Only "BEN" clears domestic charges, and Option Compare Text makes that match
            ' case-insensitive. Any other value, including an empty one, charges the sender.
            If nodeListINS2000.Item(0).SelectSingleNode("child::*[name()='EXPENSESDOMESTIC']").InnerText = "BEN" Then
                bMON_ChargeMeDomestic = False
            Else
                bMON_ChargeMeDomestic = True
            End If

            ' Only "OUR" charges the sender abroad.
            If nodeListINS2000.Item(0).SelectSingleNode("child::*[name()='EXPENSESFOREIGN']").InnerText = "OUR" Then
                bMON_ChargeMeAbroad = True
            Else
                bMON_ChargeMeAbroad = False
            End If

            ' An empty PRIORITY makes CDbl throw. Only a value equal to 1, such as "1" or "1.0",
            ' sets priority.
            If CDbl(nodeListINS2000.Item(0).SelectSingleNode("child::*[name()='PRIORITY']").InnerText) = 1 Then
                bPriority = True
            Else
                bPriority = False
            End If

            ' removes "." and " " from foreign accounts ("R.E.G.  VWXYZ" will be "REGVWXYZ")
            sI_Account = Replace(Replace(nodPayment.SelectSingleNode("child::*[name()='BANACCSENDER']").InnerText, ".", ""), " ", "")
            ' When the cleaned sender account is an IBAN, only the account part is kept.
            If vb_Utils.IsIBANNumber(sI_Account, False, True, "") Then
                sI_Account = vb_Utils.ExtractAccountFromIBAN(sI_Account, "", True, "")
            End If

            sTxt1 = nodPayment.SelectSingleNode("child::*[name()='PAYDATE']").InnerText
            If sTxt1 <> "" Then
                ' Text longer than 10 characters is treated as a timestamp such as
                ' "2017-09-15T00:00:00", with the day in characters 9 and 10. Otherwise the last
                ' two characters are the day.
                If Len(sTxt1) > 10 Then
                    dDate_Payment = DateSerial(CInt(Left(sTxt1, 4)), CInt(Mid(sTxt1, 6, 2)), CInt(Mid(sTxt1, 9, 2)))
                Else
                    dDate_Payment = DateSerial(CInt(Left(sTxt1, 4)), CInt(Mid(sTxt1, 6, 2)), CInt(Right(sTxt1, 2)))
                End If
            Else
                ' No date given, use the program date
                dDate_Payment = DateSerial(Year(Now), Month(Now), Day(Now))
            End If
            ' 20071228
            'NB! NB! IMPORTANT!
            ' fjernet første innsetting av E_Account og SWIFT her. Den var veldig feil!

            ' removes " " from foreign accounts ("REGA  VWXYZ" will be "REGAVWXYZ")
            sE_Account = Replace(nodPayment.SelectSingleNode("child::*[name()='BANACCRECEIVER']").InnerText.ToUpper(), " ", "")

            ' SWIFTCode
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERSWIFT']")
            ' RECEIVERSWIFT is optional. When it is absent, sBANK_SWIFTCode keeps its previous
            ' value, and the branch logic below uses that value.
            If nodeListCatchAll.Count > 0 Then
                sBANK_SWIFTCode = nodPayment.SelectSingleNode("child::*[name()='RECEIVERSWIFT']").InnerText.ToUpper()
            End If

            ' Bankleitzal
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERBANKCODE']")
            If nodeListCatchAll.Count > 0 Then
                sBankCode = nodPayment.SelectSingleNode("child::*[name()='RECEIVERBANKCODE']").InnerText

            Else
                sBankCode = ""
            End If
            ' Changed 24.01.2020
            ' To cope with possible new fields in the format, check if the content of sBankCode
            ' has 2 letters in the beginning. If so, we now for sure that BranchType is sent.
            If Len(sBankCode) > 2 Then
                ' A two-letter prefix names the branch type. For example, "SC401234" gives branch
                ' "401234" as a SortCode. Any other code is classified by the country letters in
                ' characters 5 and 6 of the SWIFT code, so "ABCDGB2L" makes the whole code a
                ' SortCode. Countries other than GB, US and DE leave the branch untouched.
                Select Case Left(sBankCode, 2)
                    Case "SC"
                        sBANK_BranchNo = Mid(sBankCode, 3)
                        eBANK_BranchType = BankBranchType.SortCode

                    Case "FW"
                        sBANK_BranchNo = Mid(sBankCode, 3)
                        eBANK_BranchType = BankBranchType.Fedwire

                    Case "BL"
                        sBANK_BranchNo = Mid(sBankCode, 3)
                        eBANK_BranchType = BankBranchType.Bankleitzahl

                    Case "CH"
                        sBANK_BranchNo = Mid(sBankCode, 3)
                        eBANK_BranchType = BankBranchType.Chips

                    Case "ME"
                        sBANK_BranchNo = Mid(sBankCode, 3)
                        eBANK_BranchType = BankBranchType.MEPS

                    Case Else
                        ' if structure was given without BranchType
                        Select Case Mid(sBANK_SWIFTCode, 5, 2)
                            Case "GB"
                                sBANK_BranchNo = sBankCode
                                eBANK_BranchType = BankBranchType.SortCode
                            Case "US"
                                sBANK_BranchNo = sBankCode
                                eBANK_BranchType = BankBranchType.Fedwire
                            Case "DE"
                                sBANK_BranchNo = sBankCode
                                eBANK_BranchType = BankBranchType.Bankleitzahl
                            Case Else
                                '??? where to put it???
                        End Select
                End Select
            Else
                ' A bank code of two characters or fewer is ignored. The branch type becomes SWIFT
                ' only when a SWIFT code is present.
                If EmptyString(sBANK_SWIFTCode) = False Then
                    eBANK_BranchType = BankBranchType.SWIFT
                End If

            End If

            ' Receiver
            sE_Name = nodPayment.SelectSingleNode("child::*[name()='RECEIVERNAME']").InnerText

            ' Receivers address
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERADDRESS1']")
            ' Each address line is optional. Lines that are absent keep their previous values.
            If nodeListCatchAll.Count > 0 Then
                sE_Adr1 = nodPayment.SelectSingleNode("child::*[name()='RECEIVERADDRESS1']").InnerText
            End If
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERADDRESS2']")
            If nodeListCatchAll.Count > 0 Then
                sE_Adr2 = nodPayment.SelectSingleNode("child::*[name()='RECEIVERADDRESS2']").InnerText
            End If
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERADDRESS3']")
            If nodeListCatchAll.Count > 0 Then
                sE_Adr3 = nodPayment.SelectSingleNode("child::*[name()='RECEIVERADDRESS3']").InnerText
            End If
            ' Receivers countrycode
            sE_CountryCode = nodPayment.SelectSingleNode("child::*[name()='RECEIVERCOUNTRY']").InnerText

            ' Receivers bank
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERBANKNAME']")
            If nodeListCatchAll.Count > 0 Then
                sBANK_Name = nodPayment.SelectSingleNode("child::*[name()='RECEIVERBANKNAME']").InnerText

            End If
            ' Receivers bankaddress
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERBANKADDRESS1']")
            If nodeListCatchAll.Count > 0 Then
                sBANK_Adr1 = nodPayment.SelectSingleNode("child::*[name()='RECEIVERBANKADDRESS1']").InnerText
            End If
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERBANKADDRESS2']")
            If nodeListCatchAll.Count > 0 Then
                sBANK_Adr2 = nodPayment.SelectSingleNode("child::*[name()='RECEIVERBANKADDRESS2']").InnerText
            End If
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERBANKADDRESS3']")
            If nodeListCatchAll.Count > 0 Then
                sBANK_Adr3 = nodPayment.SelectSingleNode("child::*[name()='RECEIVERBANKADDRESS3']").InnerText
            End If
            ' Receivers bankcountry
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERBANKCOUNTRY']")
            If nodeListCatchAll.Count > 0 Then
                sBANK_CountryCode = nodPayment.SelectSingleNode("child::*[name()='RECEIVERBANKCOUNTRY']").InnerText
            End If

            ' Receivers bank corresp.
            nodeListCatchAll = nodPayment.SelectNodes("child::*[name()='RECEIVERCORRESPONDENCE']")
            If nodeListCatchAll.Count > 0 Then
                ' Spaces are removed and the value is cut to 11 characters, the longest form of a
                ' SWIFT/BIC code.
                sBANK_SWIFTCodeCorrBank = nodPayment.SelectSingleNode("child::*[name()='RECEIVERCORRESPONDENCE']").InnerText
                ' XNET 17.10.2011
                sBANK_SWIFTCodeCorrBank = Left(Replace(sBANK_SWIFTCodeCorrBank, " ", ""), 11)

            End If

            ' sREF_Own and bFreeTextAdded are overwritten on each pass, so both end with the last
            ' invoice's values.
            For i = 0 To nodeListINS2000.Count - 1
                nodeINS2000 = nodeListINS2000.Item(i)

                oInvoice = Me.oInvoices.Add("")
                oInvoice.objFile = Me.oFile
                oInvoice.VB_Profile = Me.oProfile
                oInvoice.Cargo = Me.oCargo
                oInvoice.ImportFormat = Me.iImportFormat
                oInvoice.StatusCode = sStatusCode
                bFreeTextAdded = oInvoice.ImportINS2000(nodeINS2000)
                sREF_Own = oInvoice.REF_Own
            Next i ' Invoice

            ' The lookup runs after the loop because it needs sREF_Own, which only the invoices
            ' supply.
            If bProfileInUse = True Then
                iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
            End If

            ' The payment totals are recomputed from the invoices added above.
            AddInvoiceAmountOnPayment()

        Catch ex As Exception

            ' Every failure in this method, including the missing-statement error, is rethrown
            ' with this payment and the imported file name attached.
            Throw New PaymentException(ex.Message, ex, Me, "", FilenameImported(""))

        End Try

        ' The value comes from the last ImportINS2000 call, and stays False only if that call
        ' returned False.
        ReadINS2000 = bFreeTextAdded

    End Function

#End Region ' Read functions

End Class
