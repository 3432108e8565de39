' Reads one batch-level EDI node into this Batch and turns each sequence under it into a Payment.
' First it sets batch fields through GetPropValue with the mapping element: the shared oCargo
' bank, dates, pay type and paycode, charges, currencies and status code. It then walks the SEQ
' elements under GROUP. Each sequence's parent node goes to Payment.ImportEDI, either as a new
' payment or appended to the previous one. Batch totals are summed at the end. Option Compare Text
' makes every string comparison in the file case-insensitive, so "sek" matches "SEK".
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports valdeNia.DataLayer
Imports LohnDataBlockClass
Imports valdeNia.Scripting
Imports valdeNia.BabelFiles
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class Batch

    ''' <summary>
    ''' oLIN is the batch node and oEDIMapping the element GetPropValue uses to resolve paths such
    ''' as "batch/paytype". iFilesetup_ID is only used to look up the client for the debit account.
    ''' oCargo is changed here, and every payment created in this call gets the same oCargo object.
    ''' </summary>
    Private Function ReadEDIFile(ByRef oLIN As MSXML2.IXMLDOMNode, ByRef oEDIMapping As MSXML2.IXMLDOMElement, ByVal iFilesetup_ID As Integer) As Boolean

        Dim oInvoice As Invoice
        Dim oClient As Client
        Dim oAccount As Account
        Dim oPayment As Payment
        Dim bClientFound As Boolean
        Dim dDate_Value, dDate_Payment As Date
        Dim sI_Account As String
        Dim sI_Swift As String
        Dim sPayType As String
        Dim sPayCode As String
        Dim sPaytypespecifier As String
        Dim cCHG_Amount As Double
        Dim sCHG_Curr As String
        Dim bCHG_MeDom, bCHG_MeAbr As Boolean
        Dim sCHG_Who As String
        Dim sINV_Curr, sTRA_Curr, sERA_Deal As String
        Dim nERA_Rate As Double
        Dim sFRW_Contract As String
        Dim nFRW_Rate As Double
        Dim bWriteInvoice As Boolean
        Dim sDate As String
        Dim bFrw_UtlandsOverforsel As Boolean = False
        Dim bSkipOCR As Boolean = False 'Some Norgesgiro banks include a positive TG090-element when payment is due to payment-date (Failure)
        Dim oSEQNode As MSXML2.IXMLDOMNode
        Dim oTG020Node As MSXML2.IXMLDOMNode 'Sweden ZenmeTro
        Dim oTG090Nodes As MSXML2.IXMLDOMNodeList 'Sweden ZenmeTro
        Dim dTempAmount As Double
        Dim sText As String
        Dim oSequence As MSXML2.IXMLDOMNode
        Dim lCounter As Integer
        Dim bSkipRecord As Boolean
        Dim bTotalsAdded As Boolean

        ' bSkipRecord is reset again for each sequence inside the loop; bWriteInvoice only keeps
        ' the last ImportEDI result.
        bWriteInvoice = False
        bSkipRecord = False
        ' The bank is rewritten from the batch content. SEK with paytype DO gives DnBNOR_SE, any
        ' non-SEK value gives ZenmeTro, and SEK with another paytype leaves the bank as it was.
        If oCargo.Bank = BabelFiles.Bank.ZenmeTro Or oCargo.Bank = BabelFiles.Bank.DnBNOR_SE Then
            'Bankgirot
            If GetPropValue("batch/CONDITION_Is_DnBNOR_SE", oLIN, oEDIMapping) = "SEK" Then
                ' Both conditions must hold. A SEK batch whose paytype is not DO keeps whichever
                ' of the two banks it already had.
                If GetPropValue("batch/paytype", oLIN, oEDIMapping) = "DO" Then
                    oCargo.Bank = BabelFiles.Bank.DnBNOR_SE
                End If

            Else
                ' Any value other than SEK, including an empty one, switches the bank to ZenmeTro.
                ' Later branches such as the Telepayplus currency and REF_Bank handling depend on
                ' this choice.
                oCargo.Bank = BabelFiles.Bank.ZenmeTro
            End If


        End If

        'Set the enterprise no
        Me.sI_EnterpriseNo = GetPropValue("batch/i_enterpriseno", oLIN, oEDIMapping)

        ' Leverantorsbetalningar leaves dDATE_Production untouched; every other format sets it,
        ' falling back to today.
        If iImportFormat <> BabelFiles.FileType.Leverantorsbetalningar Then
            'Set the production date
            sDate = GetPropValue("batch/date_production", oLIN, oEDIMapping)
            If Not EmptyString(sDate) Then
                ' The date string must start with an eight-digit yyyyMMdd value: characters 1-4
                ' are the year, 5-6 the month and 7-8 the day. A shorter or non-numeric string
                ' makes CInt throw.
                dDATE_Production = DateSerial(CInt(Mid(sDate, 1, 4)), CInt(Mid(sDate, 5, 2)), CInt(Mid(sDate, 7, 2)))
            Else
                ' With no production date in the file, today is formatted to yyyyMMdd and parsed
                ' back so that both branches share the same DateSerial path.
                sDate = Format(Now(), "yyyyMMdd")
                dDATE_Production = DateSerial(CInt(Mid(sDate, 1, 4)), CInt(Mid(sDate, 5, 2)), CInt(Mid(sDate, 7, 2)))
            End If
        End If

        ' sDate is reused for each date field, so it is cleared between reads.
        sDate = ""
        'Set the Ref_Own
        Me.sREF_Own = GetPropValue("batch/ref_own", oLIN, oEDIMapping)

        'Find the date_value
        sDate = GetPropValue("batch/date_value", oLIN, oEDIMapping)
        ' Any non-empty value is parsed, so the yyyyMMdd layout is a precondition here as well.
        If Len(sDate) > 0 Then
            dDate_Value = DateSerial(CInt(Mid(sDate, 1, 4)), CInt(Mid(sDate, 5, 2)), CInt(Mid(sDate, 7, 2)))

        ElseIf iImportFormat = BabelFiles.FileType.FinnPlan Then
            ' For FinnPlan the value date defaults to today; splitting into year, month and day
            ' and rebuilding with DateSerial drops the time of day.
            dDate_Value = DateSerial(CInt(VB6.Format(Now(), "YYYY")), CInt(VB6.Format(Now(), "MM")), CInt(VB6.Format(Now(), "DD")))

        Else
            ' Other formats default the value date to yesterday. Subtracting 1 from the OLE
            ' Automation value moves back exactly one day before the time part is dropped.
            dDate_Value = DateSerial(CInt(VB6.Format(System.Date.FromOADate(Now.ToOADate - 1), "YYYY")), CInt(VB6.Format(System.Date.FromOADate(Now.ToOADate - 1), "MM")), CInt(VB6.Format(System.Date.FromOADate(Now.ToOADate - 1), "DD")))
        End If

        ' Find the date_Payment
        sDate = ""
        ' The payment date follows the same parse-or-default pattern as the value date, with one
        ' extra case for INPS.
        sDate = GetPropValue("batch/date_payment", oLIN, oEDIMapping)
        If Len(sDate) > 0 Then
            dDate_Payment = DateSerial(CInt(Mid(sDate, 1, 4)), CInt(Mid(sDate, 5, 2)), CInt(Mid(sDate, 7, 2)))

        ElseIf iImportFormat = BabelFiles.FileType.FinnPlan Then
            ' FinnPlan defaults the payment date to today, without a time part.
            dDate_Payment = DateSerial(CInt(VB6.Format(Now(), "YYYY")), CInt(VB6.Format(Now(), "MM")), CInt(VB6.Format(Now(), "DD")))

        ElseIf iImportFormat = BabelFiles.FileType.Telepayplus And oCargo.Bank = BabelFiles.Bank.DnBNOR_INPS Then
            ' Must overcome total missing date_payment from INPS
            dDate_Payment = DateSerial(CInt("1990"), CInt("01"), CInt("01"))

        Else
            ' The remaining formats default the payment date to yesterday, like the value date.
            dDate_Payment = DateSerial(CInt(VB6.Format(System.Date.FromOADate(Now.ToOADate - 1), "YYYY")), CInt(VB6.Format(System.Date.FromOADate(Now.ToOADate - 1), "MM")), CInt(VB6.Format(System.Date.FromOADate(Now.ToOADate - 1), "DD")))
        End If

        sDate = ""
        'Set the i_account and i_swift
        sI_Account = GetPropValue("batch/i_account", oLIN, oEDIMapping)
        ' The SWIFT code is kept here both for the country test in the paycode logic and for each
        ' payment.
        sI_Swift = GetPropValue("batch/i_swiftcode", oLIN, oEDIMapping)

        'Find payType
        sPayType = GetPropValue("batch/paytype", oLIN, oEDIMapping)
        If sPayType = "IN" Or sPayType = "SPA" Then
            sPayType = "I"

        ElseIf iImportFormat = BabelFiles.FileType.CREMUL Then
            ' For CREMUL - Sight Payment (SPA) and SCT shall be PayType = I
            ' ALL others shall be Type = D
            If sPayType = "SCT" Or sPayType = "SPA" Then
                ' Within CREMUL only SCT is still left to match here, because SPA was already
                ' mapped above.
                sPayType = "I"
            Else
                sPayType = "D"
            End If

        ElseIf iImportFormat = BabelFiles.FileType.Leverantorsbetalningar Then
            ' Leverantorsbetalningar gets an empty pay type, so the later 643-to-S rule cannot
            ' apply to it.
            sPayType = ""
        Else
            ' Every other format and pay type becomes domestic (D).
            sPayType = "D"
        End If

        'Find payCode
        If oCargo.Bank = BabelFiles.Bank.Miderel_eGateway And iImportFormat <> 502 Then
            ' This bank reads paycode2 rather than paycode; bbSetPayCode receives the pay type and
            ' the file type as well as the raw value.
            sPayCode = bb_utils.bbSetPayCode(GetPropValue("batch/paycode2", oLIN, oEDIMapping), sPayType, GetEnumFileType(iImportFormat), True)

            ' Paycodes that can not be used are changed to '150' (Domestic payments)
            If Not EmptyString(sPayCode) Then
                ' Only Z1, Z2 and 52 survive unchanged. Z1 sets the foreign-transfer flag, Z2 and
                ' 52 set the skip-OCR flag, and 10, 42 and any other code are replaced with 150.
                ' An empty paycode stays empty.
                Select Case sPayCode
                    Case "10"
                        sPayCode = "150"
                    Case "42"
                        sPayCode = "150"
                    Case "Z1"
                        bFrw_UtlandsOverforsel = True
                    Case "Z2", "52"
                        bSkipOCR = True
                    Case Else
                        sPayCode = "150"
                End Select
            End If

        Else
            ' A SWIFT/BIC code has 8 or 11 characters and holds the country code in positions 5-6.
            ' An 11-character code with SE in those positions therefore takes the Swedish branch.
            If Len(sI_Swift) = 8 Or Len(sI_Swift) = 11 Then

                ' Find the country code of the bank
                Select Case Mid$(sI_Swift, 5, 2)

                    Case "SE"
                        ' The paytype specifier is only read for Swedish banks and used only when
                        ' the cargo is flagged as VALROBEX_PAIN001.
                        sPaytypespecifier = GetPropValue("batch/paytypespecifier", oLIN, oEDIMapping)

                        ' Left(..., 16) is compared with a 16-character text, so this matches when
                        ' Special starts with that text, ignoring case under Option Compare
                        ' Text.
                        If Left(Me.oCargo.Special, 16) = "VALROBEX_PAIN001" Then
                            ' The specifier becomes the paycode without passing through
                            ' bbSetPayCode, and is stored on oCargo right away.
                            sPayCode = sPaytypespecifier
                            Me.oCargo.PayCode = sPaytypespecifier
                        Else
                            ' Swedish banks without that special flag use the normal mapping, the
                            ' same as non-Swedish banks.
                            sPayCode = bb_utils.bbSetPayCode(GetPropValue("batch/paycode", oLIN, oEDIMapping), sPayType, GetEnumFileType(iImportFormat), True)
                        End If

                    Case Else
                        sPayCode = bb_utils.bbSetPayCode(GetPropValue("batch/paycode", oLIN, oEDIMapping), sPayType, GetEnumFileType(iImportFormat), True)

                End Select
            Else
                ' If the SWIFT code is empty or has any other length, the country test is skipped
                ' and the normal mapping is used.
                sPayCode = bb_utils.bbSetPayCode(GetPropValue("batch/paycode", oLIN, oEDIMapping), sPayType, GetEnumFileType(iImportFormat), True)
            End If
        End If

        ' A domestic payment with paycode 643 is reclassified as pay type S. This runs after all
        ' paycode mapping, so a code mapped to 643 also qualifies.
        If (sPayCode = "643") And (sPayType = "D") Then
            sPayType = "S"
        End If

        ' The document-type override only applies to Telepayplus files for these two banks and
        ' runs after the normal paycode has been set.
        If oCargo.Bank = BabelFiles.Bank.SEB_NO Or oCargo.Bank = BabelFiles.Bank.Svenska_Valvoro Then
            If iImportFormat = BabelFiles.FileType.Telepayplus Then
                ' Only the first DOC's TG010/T1001 qualifier decides the override. YW3 gives 629
                ' when the sequence has more than one DOC, and 510 otherwise. Valvoro also
                ' maps 999 and leaves OCR paycodes untouched.
                oSEQNode = oLIN.selectSingleNode("child::*/child::*[name()='SEQ']")
                ' If there is no SEQ or no DOC/TG010/T1001 node, the paycode from bbSetPayCode is
                ' kept.
                If Not oSEQNode Is Nothing Then
                    oTG020Node = oSEQNode.parentNode.selectSingleNode("child::*/child::*/child::*[name()='DOC']")
                    If Not oTG020Node Is Nothing Then
                        oTG020Node = oTG020Node.selectSingleNode("TG010/T1001")
                        If Not oTG020Node Is Nothing Then
                            If oCargo.Bank = BabelFiles.Bank.SEB_NO Then
                                'SEB NO
                                If oTG020Node.nodeTypedValue = "YW3" Then
                                    ' Every DOC in the sequence is counted, not only the one with
                                    ' the YW3 qualifier. Two or more DOC elements give 629.
                                    oTG090Nodes = oSEQNode.parentNode.selectNodes("child::*/child::*/child::*[name()='DOC']")
                                    If oTG090Nodes.length > 1 Then
                                        sPayCode = "629"
                                    Else
                                        sPayCode = "510"
                                    End If
                                ElseIf oTG020Node.nodeTypedValue = "998" Then
                                    sPayCode = "629"
                                ElseIf oTG020Node.nodeTypedValue = "380" Then
                                    sPayCode = "629"
                                ElseIf oTG020Node.nodeTypedValue = "381" Then
                                    sPayCode = "629"
                                End If
                            Else
                                ' For Svenska_Valvoro an OCR paycode is never overridden, whatever
                                ' the qualifier is.
                                If Not IsOCR(sPayCode) Then
                                    If oTG020Node.nodeTypedValue = "YW3" Then
                                        oTG090Nodes = oSEQNode.parentNode.selectNodes("child::*/child::*/child::*[name()='DOC']")
                                        If oTG090Nodes.length > 1 Then
                                            sPayCode = "629"
                                        Else
                                            sPayCode = "510"
                                        End If
                                    ElseIf oTG020Node.nodeTypedValue = "998" Then
                                        sPayCode = "629"
                                    ElseIf oTG020Node.nodeTypedValue = "999" Then
                                        sPayCode = "629"
                                    ElseIf oTG020Node.nodeTypedValue = "380" Then
                                        sPayCode = "629"
                                    ElseIf oTG020Node.nodeTypedValue = "381" Then
                                        sPayCode = "629"
                                    End If
                                Else

                                End If
                            End If
                        End If
                    End If
                End If

                ' The XML node references are released once the override is decided; none of them
                ' is used again.
                If Not oSEQNode Is Nothing Then
                    oSEQNode = Nothing
                End If

                If Not oTG020Node Is Nothing Then
                    oTG020Node = Nothing
                End If

                If Not oTG090Nodes Is Nothing Then
                    oTG090Nodes = Nothing
                End If
            End If
        End If

        ' The final paycode is written to the shared cargo as well as to each payment later on.
        oCargo.PayCode = sPayCode

        If iImportFormat = BabelFiles.FileType.Telepayplus Then
            ' Gather totalrecord information
            Me.nMON_TransferredAmount = Val(GetPropValue("batch/mon_transferredamount", oLIN, oEDIMapping))
            ' This flag records that the transferred total came from the file. The charges amount
            ' below, by contrast, is divided by 100.
            bAmountSetTransferred = True
            'Set the reference number
            Me.sREF_Bank = GetPropValue("batch/ref_bank", oLIN, oEDIMapping)
            ' For Telepayplus the bank reference read from the file is also used as the batch ID.
            sBatch_ID = sREF_Bank

            'Find cCHG_Amount, sCHG_curr and sCHG_Who
            cCHG_Amount = Val(GetPropValue("batch/mon_chargesamount", oLIN, oEDIMapping)) / 100
            sCHG_Curr = GetPropValue("batch/mon_chargescurrency", oLIN, oEDIMapping)
            sCHG_Who = GetPropValue("batch/mon_chargewho", oLIN, oEDIMapping)

            ' Under Option Strict Off, a non-zero length converts to True, so this branch runs
            ' whenever a charge code is present.
            If Len(sCHG_Who) Then

                ' Code 13 charges both domestic and foreign costs to the payer, 14 only domestic,
                ' and 15 neither. Any other code leaves both flags at their default False.
                Select Case sCHG_Who
                    Case "13"
                        bCHG_MeDom = True
                        bCHG_MeAbr = True
                    Case "14"
                        bCHG_MeDom = True
                        bCHG_MeAbr = False
                    Case "15"
                        bCHG_MeDom = False
                        bCHG_MeAbr = False
                    Case Else
                        'Nothing to do
                End Select
            Else
                ' With no charge code, domestic charges go to the payer and foreign charges do
                ' not.
                bCHG_MeDom = True
                bCHG_MeAbr = False
            End If

            ' Which cargo field is filled depends on the bank chosen at the top of the method.
            If oCargo.Bank = BabelFiles.Bank.DnBNOR_SE Then
                oCargo.REF = sREF_Own

            ElseIf oCargo.Bank = BabelFiles.Bank.ZenmeTro Then
                oCargo.MONCurrency = GetPropValue("batch/mon_transferredcurrency", oLIN, oEDIMapping)

            ElseIf oCargo.Bank = BabelFiles.Bank.Fellesdata Then
                oCargo.MONCurrency = GetPropValue("batch/mon_transferredcurrency", oLIN, oEDIMapping)

            ElseIf oCargo.Bank = BabelFiles.Bank.Miderel_eGateway Then
                oCargo.MONCurrency = GetPropValue("batch/mon_transferredcurrency", oLIN, oEDIMapping)

            End If

        End If

        If iImportFormat = BabelFiles.FileType.Telepayplus Then
            If oCargo.Bank = BabelFiles.Bank.Danske_Bank_dk Then
                ' The debit-account lookup only happens when a profile is in use; otherwise
                ' oCargo.Temp is left as it is.
                If bProfileInUse Then
                    ' Check for existing Profile setup
                    bClientFound = False
                    ' The client is looked up by file setup and debit account, and then the
                    ' client's own account with the same number is searched.
                    oClient = FindExistingClient(oProfile, iFilesetup_ID, sI_Account)
                    If Not oClient Is Nothing Then
                        For Each oAccount In oClient.Accounts
                            If oAccount.Account = sI_Account Then
                                If EmptyString(oAccount.CurrencyCode) Then
                                    ' A matching account with no currency code stops the import
                                    ' with error 35049.
                                    Err.Raise(35049, "ReadEDIFile", LRS(35049, sI_Account))
                                Else
                                    oCargo.Temp = Trim(oAccount.CurrencyCode)
                                End If

                                If EmptyString(oAccount.DebitAccountCountryCode) Then
                                    Err.Raise(35050, "ReadEDIFile", LRS(35050, sI_Account))
                                Else
                                    ' oCargo.Temp ends up as currency and country joined by a
                                    ' semicolon, for example "DKK;DK".
                                    oCargo.Temp = oCargo.Temp & ";" & Trim(oAccount.DebitAccountCountryCode)
                                End If
                                bClientFound = True
                                Exit For
                            End If
                        Next
                    End If
                    ' An account that is missing only raises 35028 when RunTime() is true.
                    If Not bClientFound And RunTime() Then
                        ' Account must exist. Raise Error
                        Err.Raise(35028, "ReadEDIFile", LRS(35028, sI_Account))
                    End If
                End If
            End If
        End If

        If iImportFormat = BabelFiles.FileType.FinnPlan Or iImportFormat = BabelFiles.FileType.CREMUL Then
            ' The empty Then branch means CREMUL reads the invoice total only for Danske_Bank_NO,
            ' while FinnPlan always reads it. bAmountSetInvoice is set in both cases anyway.
            If iImportFormat = BabelFiles.FileType.CREMUL And oCargo.Bank <> BabelFiles.Bank.Danske_Bank_NO Then
            Else
                Me.nMON_InvoiceAmount = Val(GetPropValue("batch/mon_invoiceamount", oLIN, oEDIMapping))

            End If
            bAmountSetInvoice = True

            If iImportFormat = BabelFiles.FileType.CREMUL Then

                Me.sREF_Bank = GetPropValue("batch/ref_bank", oLIN, oEDIMapping)
                ' The status code depends on the format: 02 for CREMUL, 00 for FinnPlan, 01 for
                ' Leverantorsbetalningar. Other formats keep the sStatusCode already on the batch.
                sStatusCode = "02"

            Else
                sStatusCode = "00"

            End If

            ' Only internal transfers read currencies, exchange-rate deals and forward contracts.
            ' Those values are only copied to payments for FinnPlan and CREMUL.
            If sPayType = "I" Then
                'Internal transfer
                sINV_Curr = ""
                sINV_Curr = GetPropValue("batch/mon_invoicecurrency", oLIN, oEDIMapping)
                sTRA_Curr = ""
                sTRA_Curr = GetPropValue("batch/mon_transfercurrency", oLIN, oEDIMapping)

                'era_dealmadewith
                sERA_Deal = ""
                ' The agreed rate is only read when a deal counterpart is present; otherwise it is
                ' 0. The forward-contract rate follows the same rule.
                sERA_Deal = GetPropValue("payment/era_dealmadewith", oLIN, oEDIMapping)

                If Len(sERA_Deal) > 0 Then
                    'nERA_Rate
                    nERA_Rate = Val(GetPropValue("payment/era_exchrateagreed", oLIN, oEDIMapping))
                Else
                    nERA_Rate = 0
                End If

                'sFRW_Contract
                sFRW_Contract = ""
                sFRW_Contract = GetPropValue("payment/frw_forwardcontractno", oLIN, oEDIMapping)

                If Len(sFRW_Contract) > 0 Then
                    'nFRW_Rate
                    nFRW_Rate = Val(GetPropValue("payment/frw_forwardcontractrate", oLIN, oEDIMapping))
                Else
                    nFRW_Rate = 0
                End If

            ElseIf oCargo.Bank = BabelFiles.Bank.Miderel_eGateway Then
                ' The invoice currency is copied into the transfer currency whether it is empty or
                ' not.
                sINV_Curr = GetPropValue("batch/mon_invoicecurrency", oLIN, oEDIMapping)
                If EmptyString(sINV_Curr) Then
                    sTRA_Curr = sINV_Curr
                End If
                ' Miderel eGateway always transfers in the invoice currency.
                sTRA_Curr = sINV_Curr

            Else
                ' Any other non-internal FinnPlan or CREMUL batch is fixed to NOK for the invoice
                ' currency and leaves the transfer currency empty.
                sINV_Curr = "NOK"

            End If

        Else
            ' Leverantorsbetalningar takes its bank reference from the batch here rather than from
            ' the Telepayplus block above.
            If iImportFormat = BabelFiles.FileType.Leverantorsbetalningar Then
                'Set the Ref_Bank
                Me.sREF_Bank = GetPropValue("batch/ref_bank", oLIN, oEDIMapping)
                sStatusCode = "01"
            End If
        End If

        oSequence = oLIN
        ' The walk starts at the first GROUP/SEQ element under oLIN. Each SEQ stands for one
        ' payment sequence, and its parent node is what gets imported.
        oSequence = oLIN.selectSingleNode("GROUP/SEQ")
        lCounter = 0
        ' The loop only ends when no next sibling is found. A non-SEQ node is stepped over through
        ' its siblings until a SEQ or the end is reached.
        Do While True
            If oSequence.nodeName = "SEQ" Then
                ' Each sequence starts as a new payment unless the zero-amount merge rule below
                ' applies.
                bSkipRecord = False

                If iImportFormat = BabelFiles.FileType.Telepayplus Then
                    ' Zero-amount duplicate rule: for Telepay from BBS or Miderel_NO, a domestic
                    ' 601 or 603 line is merged into the previous payment instead of creating a
                    ' new one. This happens only when both invoice and transferred amounts are 0,
                    ' and name, account and adr1 match the last payment, which must still hold
                    ' exactly one invoice.
                    If oCargo.Bank = BabelFiles.Bank.BBS Or oCargo.Bank = BabelFiles.Bank.Miderel_NO Then
                        If sPayType = "D" Then
                            If sPayCode = "601" Or sPayCode = "603" Then
                                ' The amounts are read from the SEQ's parent node, which is the
                                ' sequence being imported, not from the batch node.
                                dTempAmount = Val(GetPropValue("payment/mon_invoiceamount", oSequence.parentNode, oEDIMapping))
                                If dTempAmount = 0 Then
                                    dTempAmount = Val(GetPropValue("payment/mon_transferredamount", oSequence.parentNode, oEDIMapping))
                                    If dTempAmount = 0 Then
                                        If Payments.Count > 0 Then
                                            'Check if this is the same receiver as the previous payment
                                            sText = GetPropValue("payment/e_name", oSequence.parentNode, oEDIMapping, 1)
                                            ' oPayment is the payment created most recently in
                                            ' this call, so the match is always against the
                                            ' payment just before this sequence.
                                            If sText = oPayment.E_Name Then
                                                sText = Trim(GetPropValue("payment/e_account", oSequence.parentNode, oEDIMapping))
                                                If sText = oPayment.E_Account Then
                                                    sText = GetPropValue("payment/e_adr1", oSequence.parentNode, oEDIMapping, 1)
                                                    If sText = oPayment.E_Adr1 Then
                                                        If oPayment.Invoices.Count = 1 Then
                                                            ' Setting the flag makes this sequence's invoices go
                                                            ' onto that previous payment, after which it has
                                                            ' more than one invoice.
                                                            bSkipRecord = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                If bSkipRecord = False Then

                    ' The new payment is added to the batch collection and gets the batch-level
                    ' values before ImportEDI fills in the sequence-level fields.
                    oPayment = oPayments.Add
                    oPayment.objFile = Me.oFile

                    oPayment.VB_Profile = Me.oProfile
                    oPayment.Cargo = oCargo
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = sStatusCode
                    ' The dates are stored as yyyyMMdd strings, not as Date values.
                    oPayment.DATE_Value = VB6.Format(dDate_Value, "YYYYMMDD")
                    oPayment.DATE_Payment = VB6.Format(dDate_Payment, "YYYYMMDD")
                    oPayment.PayType = sPayType
                    oPayment.PayCode = sPayCode

                    oPayment.I_Account = sI_Account
                    ' An empty SWIFT code leaves the payment's BANK_I_SWIFTCode untouched.
                    If Not EmptyString(sI_Swift) Then
                        oPayment.BANK_I_SWIFTCode = sI_Swift
                    End If

                    If iImportFormat = BabelFiles.FileType.Telepayplus Then
                        'Store information in each payment to keep summing variables
                        oPayment.MON_ChargesAmount = cCHG_Amount
                        oPayment.MON_ChargesCurrency = sCHG_Curr
                        oPayment.MON_ChargeMeDomestic = bCHG_MeDom
                        oPayment.MON_ChargeMeAbroad = bCHG_MeAbr
                    End If

                    If iImportFormat = BabelFiles.FileType.FinnPlan Then
                        oPayment.MON_InvoiceCurrency = sINV_Curr
                        oPayment.MON_TransferCurrency = sTRA_Curr

                        'era_dealmadewith,era_exchrateagreed
                        oPayment.ERA_DealMadeWith = sERA_Deal
                        oPayment.ERA_ExchRateAgreed = nERA_Rate

                        'frw_forwardcontractno,frw_forwardcontractrate
                        oPayment.FRW_ForwardContractNo = sFRW_Contract
                        oPayment.FRW_ForwardContractRate = nFRW_Rate

                        ' For Miderel_SE with FinnPlan, the same two flags that paycodes Z1, Z2
                        ' and 52 set are raised here.
                        If oCargo.Bank = BabelFiles.Bank.Miderel_SE Then
                            bFrw_UtlandsOverforsel = True
                            bSkipOCR = True
                        End If
                    End If

                    If iImportFormat = BabelFiles.FileType.CREMUL Then
                        'era_dealmadewith,era_exchrateagreed
                        oPayment.ERA_DealMadeWith = sERA_Deal
                        oPayment.ERA_ExchRateAgreed = nERA_Rate

                        'frw_forwardcontractno,frw_forwardcontractrate
                        oPayment.FRW_ForwardContractNo = sFRW_Contract
                        oPayment.FRW_ForwardContractRate = nFRW_Rate

                    End If

                    ' This checks the ImportFormat property, not the iImportFormat field used
                    ' elsewhere in the method.
                    If ImportFormat = 503 Then  'STL
                        oPayment.REF_Own = sREF_Own
                    End If

                    ' Passing False creates the payment from the sequence node; the merge branch
                    ' below passes True to add invoices to an existing payment.
                    bWriteInvoice = oPayment.ImportEDI(oSequence.parentNode, oEDIMapping, False)

                    If iImportFormat = BabelFiles.FileType.Telepayplus Then
                        'We have to keep the first REF_Bank
                        If oCargo.Bank = BabelFiles.Bank.ZenmeTro Then
                            ' Only the first payment that yields a reference fills sREF_Bank;
                            ' after that the value is no longer empty and stays as it is.
                            If EmptyString(sREF_Bank) Then
                                If EmptyString(oPayment.REF_Bank2) Then
                                    ' Without a second bank reference, the first one is converted
                                    ' with TransformDnBNORReference.
                                    Me.sREF_Bank = TransformDnBNORReference(oPayment.REF_Bank1)
                                Else
                                    If oCargo.Special = "CYRATIX" Then
                                        sREF_Bank = Trim(oPayment.REF_Bank2)
                                    Else
                                        ' Outside the CYRATIX special, only the last six
                                        ' characters are kept, so "AB1234567" becomes "234567".
                                        sREF_Bank = Right(Trim(oPayment.REF_Bank2), 6)
                                    End If

                                End If
                            End If
                        End If
                    End If

                Else
                    ' No new payment, the invoices are added to the previous payment
                    bWriteInvoice = oPayment.ImportEDI(oSequence.parentNode, oEDIMapping, True)

                End If

                ' go to next sequence
                oSequence = oSequence.parentNode.nextSibling
                If oSequence Is Nothing Then
                    Exit Do
                End If
                ' The first child of the next group is taken as its SEQ qualifier. If it is not a
                ' SEQ, the Else branch walks on through its siblings.
                oSequence = oSequence.childNodes(0) ' Go to qualifier node of sequence
            Else
                ' Non-SEQ nodes are skipped one sibling at a time; the loop ends when the list
                ' runs out.
                oSequence = oSequence.nextSibling
                If oSequence Is Nothing Then
                    Exit Do
                End If
            End If

            lCounter = lCounter + 1
        Loop


        ' CREMUL batches get both the transferred and the invoice totals added from their
        ' payments; every other format gets only the invoice total.
        If iImportFormat = BabelFiles.FileType.CREMUL Then
            bTotalsAdded = AddTransferredAmountOnBatch()
            bTotalsAdded = AddInvoiceAmountOnBatch()
        Else
            bTotalsAdded = AddInvoiceAmountOnBatch()
        End If

    End Function
End Class
