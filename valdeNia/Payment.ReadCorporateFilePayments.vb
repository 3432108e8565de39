' Parses one payment from a fixed-width corporate payment file into this Payment and its Invoices,
' then hands back the line that ended it. Records arrive one at a time in sImportLineBuffer. The
' first four characters choose a branch that copies fixed columns into payment fields, invoices or
' freetexts, and then the next line is read from oFile. The first PI00 or DR00 record opens the
' payment; a second one, or an MH/MT record, stops the loop and stays in the buffer for the
' caller. Values missing from a line fall back to oCargo, so oCargo must be set before the call.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility

Imports System.IO
Imports valdeNia.DAL

Partial Public Class Payment
#Region "Declaration of variables"
    ' Payment-properties

#End Region
#Region "Corporate specific code"

    ''' <summary>
    ''' Expects sImportLineBuffer to already hold the first record of this payment when called.
    ''' Returns the line that ended the payment, or the last line processed if the file ran out, so
    ''' the caller can act on it next.
    ''' </summary>
    Private Function ReadCorporateFilePayments() As String
        ' Read from file til new "Tag", Cargo, Batch, Payment or Invoice
        ' When finished importing then exit loop
        Dim oInvoice As Invoice

        ' Column substrings are held here. Because Option Compare Text is on, comparisons such as
        ' sTmp = "O" also match lower case.
        Dim sTmp As String
        Dim bLastPostWasPayment As Boolean = False
        Dim bHaveReadPaymentRecord As Boolean
        Dim bHaveReadInvoiceRecord As Boolean
        ' Counts CNDB/CNKR records within this call and decides when a new invoice is needed. It
        ' starts at 0 on every call.
        Dim iCounter As Integer
        Dim oFreeText As Freetext
        '-------------------
        Dim bIsPaymentAdded As Boolean = False
        ' Ends only through Exit Do: on a header record, on a second payment record, or at end of
        ' stream.
        Do While True

            ' These flags are cleared for every record, so each branch states afresh whether a
            ' payment record was read and whether the next line should be fetched.
            bLastPostWasPayment = False
            bHaveReadPaymentRecord = False
            bHaveReadInvoiceRecord = False

            ' The record type is the first four characters. With Option Compare Text the match
            ' ignores case.
            Select Case Left(sImportLineBuffer, 4)

                ' Header and trailer records belong to the caller. The loop stops without reading
                ' further, so the line is returned unchanged.
                Case "MH00", "MH01", "MH10"
                    Exit Do

                Case "MT00", "MT01"
                    Exit Do

                ' PI00 opens a payment. The same flag is also set by DR00, so whichever comes
                ' first claims this Payment object.
                Case "PI00"
                    ' New payment
                    ' Add new payment
                    If bIsPaymentAdded = True Then
                        ' A second PI00 (or DR00) starts the next payment. It is left in the
                        ' buffer, and the amounts below are totalled for this one only.
                        Exit Do
                    End If
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = True
                    bIsPaymentAdded = True

                    ' Account and status are inherited from the cargo before the line is parsed.
                    sI_Account = oCargo.I_Account
                    sStatusCode = oCargo.StatusCode

                    ' Columns 5-6 give the payment subtype. For example, a line starting "PI0005"
                    ' selects the Bankgiro case.
                    sTmp = Mid$(sImportLineBuffer, 5, 2)

                    Select Case sTmp
                        Case "00"
                            ' Kontobetaling
                            Me.E_AccountType = BabelFiles.AccountType.SE_PlusGiro
                            Me.sPayType = "D"
                            Me.sPayCode = "150"
                            ' The account number is taken from columns 12-22 with the surrounding
                            ' blanks trimmed.
                            Me.sE_Account = Trim(Mid$(sImportLineBuffer, 12, 11))

                        Case "02"
                            ' Uteblivelse
                            Me.E_AccountType = BabelFiles.AccountType.NoAccountType
                            Me.sPayType = "D"
                            Me.sPayCode = "160"
                            Me.sE_Account = ""

                        Case "05"
                            ' Kontobetalig v/ Bankgiro
                            Me.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                            Me.sPayType = "D"
                            Me.sPayCode = "150"
                            Me.sE_Account = Trim(Mid$(sImportLineBuffer, 12, 11))

                        Case "06"
                            ' Kundehemmelig
                            Me.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            Me.sPayType = "D"
                            Me.sPayCode = "201" '_ Konto, 201_Eget konto
                            ' Columns 7-22 hold a bank account. All spaces are removed, not only
                            ' leading and trailing ones.
                            Me.sE_Account = Replace(Mid$(sImportLineBuffer, 7, 16), " ", "")

                        Case "08"
                            ' Konto til konto
                            Me.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            Me.sPayType = "D"
                            Me.sPayCode = "203" '203_KOBA overf.inkl.IBANbetalingstip
                            Me.sE_Account = Replace(Mid$(sImportLineBuffer, 7, 16), " ", "")

                        Case "09"
                            ' Aksjehemmelig
                            Me.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            Me.sPayType = "D"
                            Me.sPayCode = "150" '150_Innbetaling
                            Me.sE_Account = Replace(Mid$(sImportLineBuffer, 7, 16), " ", "")
                        ' Only this subtype makes the payment international. Later branches test
                        ' sPayType = "I" to read currency and charge columns.
                        Case "03" 'Betal til bank
                            Me.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            Me.sPayType = "I"
                            Me.sPayCode = "150"

                        ' Unknown subtypes take the pay type from the cargo and leave sE_Account
                        ' as it was.
                        Case Else
                            ' Konto til konto
                            Me.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                            Me.sPayType = oCargo.PayType
                            Me.sPayCode = "150" '150_Innbetaling
                    End Select

                    ' Columns 25-32 hold the date as YYYYMMDD. If blank, the cargo date is used,
                    ' and failing that, today's date.
                    sTmp = Mid$(sImportLineBuffer, 25, 8)
                    If EmptyString(sTmp) Then
                        ' 09.11.2015
                        ' No date - use cargo-date
                        If EmptyString(oCargo.DATE_Payment) Then
                            ' No date - no problem, use day now
                            Me.dDate_Payment = DateSerial(Year(Now), Month(Now), Microsoft.VisualBasic.Day(Now))
                        Else
                            Me.dDate_Payment = StringToDate(oCargo.DATE_Payment)
                        End If
                    Else
                        ' Option Strict Off lets the substrings convert implicitly. For example,
                        ' "20150312" gives DateSerial(2015, 3, 12).
                        Me.dDate_Payment = DateSerial(Left$(sTmp, 4), Mid$(sTmp, 5, 2), Right$(sTmp, 2))
                    End If
                    Me.dDATE_Value = Me.dDate_Payment
                    ' International payments take no freetext from columns 46-70, because those
                    ' positions carry currency and charge data further on.
                    If Me.sPayType <> "I" Then
                        sTmp = Trim$(Mid$(sImportLineBuffer, 46, 25))
                    Else
                        sTmp = ""
                    End If
                    ' Add one invoice record on the payment
                    ' Fill with data;
                    If oInvoices.Count = 0 Then
                        ' Add new Invoice
                        oInvoice = oInvoices.Add
                        ' An invoice is created here only when the payment has none yet. Its
                        ' amount comes from columns 33-45 through Val, which stops at the first
                        ' non-digit and gives 0 for a blank field.
                        oInvoice.StatusCode = oCargo.StatusCode
                        oInvoice.MON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 33, 13))
                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    End If
                    ' The freetext goes on the invoice held in oInvoice, which is assigned in the
                    ' block above.
                    If Not EmptyString(sTmp) Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sTmp
                    End If

                    ' For international payments the state bank code is read from columns 67-69
                    ' and the invoice currency from columns 72-74, with the cargo currency as
                    ' fallback.
                    If Me.sPayType = "I" Then
                        oInvoice.STATEBANK_Code = Mid$(sImportLineBuffer, 67, 3)
                        sTmp = Mid$(sImportLineBuffer, 72, 3)
                        If EmptyString(sTmp) Then
                            Me.sMON_InvoiceCurrency = oCargo.MONCurrency
                        Else
                            Me.sMON_InvoiceCurrency = sTmp
                        End If
                        sTmp = Mid$(sImportLineBuffer, 77, 1)
                        ' Domestic charges are always set for international payments. Abroad
                        ' charges are added only when column 77 is "O". Otherwise
                        ' bMON_ChargeMeAbroad keeps its earlier value.
                        Me.bMON_ChargeMeDomestic = True 'Besparelser - kunde henter selv
                        If sTmp = "O" Then
                            Me.bMON_ChargeMeAbroad = True 'Omkostninger - kunde sender regning
                        End If

                        ' The transfer currency comes from columns 78-80. When they are blank, it
                        ' equals the invoice currency.
                        sTmp = Mid$(sImportLineBuffer, 78, 3)
                        If Not EmptyString(sTmp) Then
                            Me.sMON_TransferCurrency = sTmp
                        Else
                            Me.sMON_TransferCurrency = Me.sMON_InvoiceCurrency
                        End If

                    Else
                        ' Domestic payments use the cargo currency, defaulting to SEK when the
                        ' cargo has none. Invoice and transfer currency are always equal here.
                        Me.sMON_InvoiceCurrency = oCargo.MONCurrency
                        ' 30.06.2017 added next test
                        If EmptyString(Me.sMON_InvoiceCurrency) Then
                            sMON_InvoiceCurrency = "SEK"
                        End If
                        Me.sMON_TransferCurrency = Me.sMON_InvoiceCurrency
                    End If

                    ' bLastPostWasPayment = True makes the account-profile lookup after the Select
                    ' run for this record.
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False
                    bLastPostWasPayment = True

                Case "BA00"
                    '1st freetext, or Ref_Own
                    sTmp = Trim(Mid$(sImportLineBuffer, 32, 35))
                    If Not EmptyString(sTmp) Then
                        Me.sREF_Own = Trim$(sTmp)
                    Else
                        sTmp = Trim(Mid$(sImportLineBuffer, 5, 18))
                        Me.sREF_Own = Trim$(sTmp)
                    End If
                    ' An invoice is guaranteed to exist, so the reference can always be copied to
                    ' the first invoice below.
                    If oInvoices.Count = 0 Then
                        ' Add new Invoice
                        oInvoice = oInvoices.Add
                        oInvoice.StatusCode = oCargo.StatusCode
                    End If
                    ' endret 21.10.04 - var tidligere oInvoice.REF_Own = ....
                    oInvoices.Item(1).REF_Own = Me.sREF_Own
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False
                    bLastPostWasPayment = False

                Case "BA01"
                    '2nd freetext, or set UltimateName, or REF_Bank1
                    sUltimateI_Name = Trim$(Mid$(sImportLineBuffer, 23, 35))
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False
                    bLastPostWasPayment = False

                Case "BA02"
                    '3rd freetext
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False
                    bLastPostWasPayment = False

                Case "BA03"
                    '4th freetext
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False
                    bLastPostWasPayment = False

                Case "BE00"
                    'Payee account
                    sE_Account = Trim$(Mid$(sImportLineBuffer, 46, 35))
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False
                    bLastPostWasPayment = False

                Case "BE01"
                    'Payer's name and address
                    sE_Name = Trim$(Mid$(sImportLineBuffer, 23, 35))
                    ' Her er det problemer. Coutrycode vil komme sammen med spesifikke rader.
                    ' Det var feil å sette countrycode, som vel gjelder bankkonto, til å være CountryCode som vel
                    ' skal være den utenlandske?
                    sE_CountryCode = Mid$(sImportLineBuffer, 58, 2)
                    ' 04.11.2019 added next line?
                    sREF_Bank2 = Trim$(Mid$(sImportLineBuffer, 61, 17))
                    ' Columns 58-59 hold the country code and columns 61-77 the second bank
                    ' reference.
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                Case "BE02"
                    'Payer's address, Zip, Region, Location
                    sE_Zip = Trim$((Mid$(sImportLineBuffer, 5, 9)))
                    sE_City = Trim$(Mid$(sImportLineBuffer, 14, 25))
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                Case "BE03"
                    'Payer's address, Freetexts
                    sE_Adr1 = Trim$(Mid$(sImportLineBuffer, 5, 35))
                    sE_Adr2 = Trim$(Mid$(sImportLineBuffer, 40, 35))
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                ' Bank messages can repeat over several records. Each record adds up to two
                ' freetexts, and blank halves are skipped.
                Case "BM99"
                    ' Message from bank.
                    ' Can span over many records
                    If oInvoices.Count = 0 Then
                        ' Add new Invoice
                        oInvoice = oInvoices.Add
                        oInvoice.StatusCode = oCargo.StatusCode
                        ' An invoice created here takes the amount already held on the payment,
                        ' since the BM99 line carries no amount.
                        oInvoice.MON_InvoiceAmount = Me.nMON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = Me.nMON_InvoiceAmount
                    End If
                    ' When the invoice already existed, these freetexts go on the invoice object
                    ' that oInvoice last referred to in this call.
                    sTmp = Trim$(Mid$(sImportLineBuffer, 5, 35))
                    If Not EmptyString(sTmp) Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sTmp
                    End If
                    sTmp = Trim$(Mid$(sImportLineBuffer, 40, 35))
                    If Not EmptyString(sTmp) Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sTmp
                    End If
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                Case "CNDB"
                    'Invoice info CreditNote
                    ' For the moment I will assume that we always put this data on first invoice
                    iCounter = iCounter + 1
                    ' The first note record reuses an existing invoice. Later ones add invoices.
                    ' For example, with one invoice from DR00, the first CNDB gives 1 < 1 false
                    ' and updates that invoice, while the second gives 1 < 2 and adds one.
                    If oInvoices.Count < iCounter Then
                        oInvoice = oInvoices.Add
                        oInvoice.StatusCode = oCargo.StatusCode
                    End If
                    ' Assumes that we only write freetext 1
                    sTmp = Trim$(Mid$(sImportLineBuffer, 5, 35))
                    If Not EmptyString(sTmp) Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sTmp
                    End If
                    ' The debit amount is in columns 40-52 and is stored as a positive value. The
                    ' reference in columns 53-80 is kept untrimmed here, unlike in CNKR.
                    oInvoice.MON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 40, 13))
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.REF_Own = Mid$(sImportLineBuffer, 53, 28)

                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                ' Uses the same counter and layout as CNDB, so debit and credit notes share one
                ' sequence of invoices.
                Case "CNKR"
                    'Invoice info CreditNote
                    ' For the moment I will assume that we always put this data on first invoice
                    iCounter = iCounter + 1
                    If oInvoices.Count < iCounter Then
                        oInvoice = oInvoices.Add
                        oInvoice.StatusCode = oCargo.StatusCode
                    End If
                    ' Assumes that we only write freetext 1

                    sTmp = Trim$(Mid$(sImportLineBuffer, 5, 35))
                    If Not EmptyString(sTmp) Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sTmp
                    End If
                    ' Credit amounts are negated. For example, "0000000005000" becomes -5000,
                    ' which reduces the totals computed after the loop.
                    oInvoice.MON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 40, 13)) * -1
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.REF_Own = Trim$(Mid$(sImportLineBuffer, 53, 28))

                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                ' DR00 is the other record that opens a payment. It follows the same rule that a
                ' second opening record ends the loop.
                Case "DR00"
                    ' Add new cargo
                    ' Add one cargo record.
                    ' Fill with data;

                    If bIsPaymentAdded = True Then
                        Exit Do
                    End If

                    ' initialize some values
                    sI_Account = oCargo.I_Account
                    sStatusCode = oCargo.StatusCode

                    ' Sjekk og mereninger fra bruker om destinasjonsvalutaer brukes avhengig avland
                    If Mid$(sImportLineBuffer, 5, 6) = "UTLAND" Then
                        ' This pay type is always replaced by the column-75 test below. Only the
                        ' priority, own-account, state bank code and charge settings of the UTLAND
                        ' block remain.
                        Me.sPayType = "I"

                        ' Sjekke ut hva som ER aktuelt. Trenger vi det?
                        sTmp = Mid$(sImportLineBuffer, 70, 1)
                        ' Column 70: "E" or "F" marks priority, and "S" marks a transfer to the
                        ' payer's own account abroad.
                        Select Case sTmp
                            Case "E", "F"
                                Me.bPriority = True '_ Ikke oppgitt-Normal
                                'Hastepostforsendelse
                            Case "S"
                                bToOwnAccount = True 'Eget Bankkonto i utlandet
                        End Select

                        ' set statecode on invoice (shall we have this info on invoice?)
                        For Each oInvoice In oInvoices
                            ' Only invoices that already exist get the code from columns 72-74.
                            ' The invoice that DR00 creates further down does not get it.
                            oInvoice.STATEBANK_Code = Mid$(sImportLineBuffer, 72, 3)
                        Next

                        ' Column 76 "B" means domestic charges only. Any other value sets both
                        ' domestic and abroad charges.
                        If Mid$(sImportLineBuffer, 76, 1) = "B" Then
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = False
                        Else
                            bMON_ChargeMeDomestic = True
                            bMON_ChargeMeAbroad = True
                        End If
                    End If

                    ' Set Cargo-currency
                    If Not EmptyString(oCargo.MONCurrency) Then
                        ' Currencies change only when the cargo has one. Otherwise any values
                        ' already on the payment stay.
                        sMON_InvoiceCurrency = oCargo.MONCurrency
                        sMON_TransferCurrency = oCargo.MONCurrency
                    End If
                    ' Improved by using cargodate to avoid errors when only consisting of invoices (no payments)
                    dDate_Payment = StringToDate(oCargo.DATE_Payment)
                    ' Set ValueDate in Payment
                    dDATE_Value = dDate_Payment
                    ' Set Payment-record values

                    Me.sE_Account = Replace(Mid$(sImportLineBuffer, 5, 18), " ", "")
                    ' The bank reference is in columns 52-66. The account in columns 5-22 just
                    ' above has every space removed.
                    Me.sREF_Bank1 = Trim$(Mid$(sImportLineBuffer, 52, 15))

                    ' Betalingstype i pos 75
                    If Mid$(sImportLineBuffer, 75, 1) = "I" Then
                        sPayType = "D"
                    ElseIf Mid$(sImportLineBuffer, 75, 1) = "U" Then
                        sPayType = "I"
                    Else
                        sPayType = "D"
                    End If
                    'Set ToOwnAccount
                    If Mid$(sImportLineBuffer, 78, 1) = "I" Then
                        'ToOwnAccount
                        bToOwnAccount = True
                    End If

                    'Set Priority
                    If Mid$(sImportLineBuffer, 79, 1) <> "N" And Mid$(sImportLineBuffer, 79, 1) <> " " Then
                        ' Any character other than "N" or a blank in column 79 marks the payment
                        ' as priority.
                        bPriority = True
                    End If

                    ' The amount in columns 23-35 fills the invoice, transferred and account
                    ' amounts of a new invoice. An existing invoice is left untouched.
                    If oInvoices.Count = 0 Then
                        ' Add new Invoice
                        oInvoice = oInvoices.Add
                        oInvoice.StatusCode = oCargo.StatusCode
                        oInvoice.MON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 23, 13))
                        oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                        oInvoice.MON_AccountAmount = Val(Mid$(sImportLineBuffer, 23, 13))
                    End If

                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False
                    bLastPostWasPayment = True
                    bIsPaymentAdded = True

                Case "DR01"
                    ' New record(s) DR01, Transfer back - 08.01.2015
                    ' The "DR01 is placed between DRO0 and BA00"
                    oInvoice.MON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 23, 13))
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    ' The rate is built from five integer digits and four decimals, and Val always
                    ' reads "." as the decimal point. For example, "00010" and "5000" give
                    ' "00010.5000", which is 10.5.
                    nMON_AccountExchRate = Val(Mid$(sImportLineBuffer, 36, 5) & "." & Mid$(sImportLineBuffer, 41, 4))
                    ' The currency is in columns 45-47 and is used for both invoice and transfer,
                    ' replacing what DR00 set from the cargo.
                    sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 45, 3)
                    sMON_TransferCurrency = sMON_InvoiceCurrency

                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                Case "FE00"
                    ' Batch datarecord
                    ' There is one in cargo on incoming, or a FE after a batch.
                    sStatusCode = Trim(Mid$(sImportLineBuffer, 5, 2))
                    sStatusText = Trim(Mid$(sImportLineBuffer, 7, 68))
                    ' Set statuscode on every invoice.
                    For Each oInvoice In Me.Invoices
                        oInvoice.StatusCode = sStatusCode
                    Next oInvoice
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                Case "IB01"
                    ' bank information for payee
                    ' vbNew 21.02.05 - added swiftcode
                    sBANK_SWIFTCode = Trim$(Mid$(sImportLineBuffer, 8, 11))
                    sBANK_Name = Mid$(sImportLineBuffer, 28, 35)
                    ' The branch number comes from columns 63-77 with "/" removed. The bank name
                    ' is taken untrimmed from columns 28-62.
                    sBANK_BranchNo = Replace(Mid$(sImportLineBuffer, 63, 15), "/", "")
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                Case "IB02"
                    ' bank information for payee
                    If sStatusCode = "02" Then
                        ' The layout depends on the status from FE00 or the cargo. Status "02"
                        ' carries two address lines at columns 5 and 40, while any other status
                        ' puts one line at column 18.
                        sBANK_Adr1 = Trim$(Mid$(sImportLineBuffer, 5, 35))
                        sBANK_Adr2 = Trim$(Mid$(sImportLineBuffer, 40, 35))
                    Else
                        ' sBANK_Adr1 and sBANK_Adr2 are not touched here, so an IB03 record can
                        ' still fill them.
                        sBANK_Adr3 = Trim$(Mid$(sImportLineBuffer, 18, 35))
                    End If

                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                Case "IB03"
                    ' bank information for payee
                    sBANK_Adr1 = Trim$(Mid$(sImportLineBuffer, 5, 35))
                    sBANK_Adr2 = Trim$(Mid$(sImportLineBuffer, 40, 35))
                    bHaveReadPaymentRecord = True
                    bHaveReadInvoiceRecord = False

                ' Unrecognised records are reported with the file name and the line.
                ' bHaveReadPaymentRecord stays False from the reset at the top of the loop, so no
                ' new line is fetched in this branch.
                Case Else
                    ' not defined datarecord;
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)

            End Select

            ' The end-of-stream test comes after the current line has been handled, so the last
            ' line in the file is still processed before the loop ends.
            If Me.oFile.AtEndOfStream = True Then
                Exit Do
            End If

            If bLastPostWasPayment Then
                If bProfileInUse Then
                    ' Runs only right after a PI00 or DR00 record and only when a profile is
                    ' active. It therefore uses sREF_Own as it stands before any following BA00
                    ' record changes it.
                    Me.iFilenameOut_ID = CheckAccountNo(Me.sI_Account, Me.sREF_Own, Me.oProfile, False)
                End If
            End If

            If bHaveReadPaymentRecord Then ' Existing payment, continue
                ' Replaces the buffer with the next record from oFile, which the next pass of the
                ' loop parses.
                sImportLineBuffer = ReadCorporateFilePayments_Record(oFile)
            End If

        Loop

        ' These run after the loop, so every invoice amount set or negated by the records above is
        ' final before the payment totals are computed.
        AddInvoiceAmountOnPayment()
        AddTransferredAmountOnPayment()
        ' Returns the line the loop stopped on, so the caller can pass it to the next payment,
        ' batch or header reader.
        ReadCorporateFilePayments = Me.sImportLineBuffer

    End Function

#End Region

    ''' <summary>
    ''' Prefers sRef_Own_PelnoVikGenerated when it holds anything other than blanks, and otherwise
    ''' falls back to the reference read from BA00.
    ''' </summary>
    Public Function VB_GetModifiedRef_Own() As String
        If Len(sRef_Own_PelnoVikGenerated.trim) > 0 Then
            VB_GetModifiedRef_Own = sRef_Own_PelnoVikGenerated
        Else
            VB_GetModifiedRef_Own = sREF_Own
        End If
    End Function

End Class
