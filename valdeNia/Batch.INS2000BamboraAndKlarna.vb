' These Batch methods each read one batch of an import, either from text lines held in
' sImportLineBuffer or from an XML node, and add one Payment to oPayments per transaction. Each
' payment is given the shared file, profile, import format and status code (and for most formats
' the cargo) before a Payment import method parses its records. The text readers dispatch on
' record prefixes: Payment.Import consumes its own lines and returns the first line it did not
' use, and the buffer left at the end is returned so the caller can go on from there. The XML
' readers walk child nodes and stop at the first payment whose importer returns False. After its
' loop each reader calls AddInvoiceAmountOnBatch. Option Compare Text makes all string comparisons
' here case-insensitive, so "ERROR", "HH" or "EOF" also match lower case.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Batch

    ''' <summary>
    ''' A "21" record is passed on unchanged to a new Payment, which imports it. A "31" record adds
    ''' to the batch totals and reads the next line. A "41" record or an unknown prefix ends the
    ''' batch.
    ''' </summary>
    Private Function ReadABNAmroBTL91() As String

        ' *** Used by NORWEGIAN ABN AMRO

        Dim oPayment As Payment
        Dim bReadLine As Boolean
        Dim bImported As Boolean = False
        Dim bContinue As Boolean


        Do While True

            bReadLine = False

            ' The buffer holds the literal "ERROR" when the record reader reports a failed record,
            ' and the batch then stops without adding anything.
            If sImportLineBuffer = "ERROR" Then
                ' Error import record, do not add
                Exit Do
            Else
                Select Case Mid(sImportLineBuffer, 1, 2)

                    Case "21" 'Batch

                        bReadLine = False
                        bContinue = True

                    Case "31" 'Transaction

                        ' Sum invoices
                        nMON_InvoiceAmount = nMON_InvoiceAmount + Val(Mid(sImportLineBuffer, 6, 14))
                        bAmountSetInvoice = True
                        ' Transferred is overwritten with the running invoice total on each "31"
                        ' record, so both totals end up equal.
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        bAmountSetTransferred = True

                        ' The transaction count also accumulates, from the 4 characters at
                        ' position 21.
                        nNo_Of_Transactions = nNo_Of_Transactions + Val(Mid(sImportLineBuffer, 21, 4))

                        bReadLine = True
                        bContinue = False
                        bImported = True

                    Case "41" 'Free text if bankgiro kid
                        ' Not any more
                        Exit Do

                    Case Else
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-006", "", "", "", 0)
                        Exit Do
                End Select

            End If

            ' End of stream is tested before a payment is created, so when the stream is already
            ' exhausted a "21" line still in the buffer is not imported.
            If oFile.AtEndOfStream Then Exit Do

            If bReadLine Then
                sImportLineBuffer = ReadABNAmroBTL91Record(oFile)
            End If

            ' Create payment
            If bContinue Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                ' Import returns the first unconsumed line, and the next pass of the loop
                ' dispatches on it.
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bImported = True
            End If

        Loop

        Call AddInvoiceAmountOnBatch()
        ReadABNAmroBTL91 = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Summary records ("S-" for NOK, "VS" for foreign currency) set the batch balances and the
    ''' cargo account and currency. "VT" and "T-" lines are imported as payments. An "HH" record
    ''' ends the batch.
    ''' </summary>
    Private Function ReadValvoro_Bankavstemming() As String

        Dim oPayment As Payment
        Dim bReadLine As Boolean
        Dim bImported As Boolean = False
        ' bContinue is not reset at the top of the loop, so a record that sets neither flag keeps
        ' the value left by the previous record.
        Dim bContinue As Boolean = False


        Do While True

            bReadLine = False

            Select Case Left$(sImportLineBuffer, 2)

                Case "HH" 'Starts with HH. 

                    ' Only the first "HH" in a batch with no payments yet creates a payment. That
                    ' payment is filled from the cargo values that earlier summary records set,
                    ' and Import is not called for it.
                    If oPayments.Count = 0 Then
                        oPayment = oPayments.Add("")
                        oPayment.objFile = oFile
                        oPayment.VB_Profile = oProfile
                        oPayment.ImportFormat = iImportFormat
                        oPayment.StatusCode = sStatusCode
                        If bProfileInUse Then
                            ' When a profile is active, CheckAccountNo maps the account to the
                            ' output-file ID of the payment.
                            oPayment.VB_FilenameOut_ID = CheckAccountNo(oCargo.I_Account, "", oProfile, False)
                        End If
                        oPayment.I_Account = oCargo.I_Account
                        oPayment.DATE_Payment = oCargo.DATE_Payment
                        oPayment.DATE_Value = oCargo.DATE_Payment
                        oPayment.MON_AccountCurrency = oCargo.MONCurrency
                        oPayment.MON_InvoiceCurrency = oCargo.MONCurrency
                    Else
                        ' Currently only one payment per batch
                        ' do nothing
                    End If

                    Exit Do

                Case "S-" 'NOK Summary record

                    ' The account is the 11 characters at position 3, and the NOK balance is the
                    ' 13 digits at position 15. The sign is a separate character at position 14,
                    ' so "-" followed by "0000000012345" gives -12345.
                    oCargo.I_Account = Mid$(sImportLineBuffer, 3, 11)
                    sI_Branch = oCargo.I_Account
                    nMON_BalanceOUT = Val(Mid$(sImportLineBuffer, 15, 13))
                    If Mid$(sImportLineBuffer, 14, 1) = "-" Then
                        nMON_BalanceOUT = nMON_BalanceOUT * -1
                    End If
                    ' Interest uses the same layout, with the sign at position 28 and the 13
                    ' digits at 29.
                    nMON_BalanceOUTInterest = Val(Mid$(sImportLineBuffer, 29, 13))
                    If Mid$(sImportLineBuffer, 28, 1) = "-" Then
                        nMON_BalanceOUTInterest = nMON_BalanceOUTInterest * -1
                    End If

                    dDATE_Production = StringToDate(oCargo.DATE_Payment)

                    oCargo.MONCurrency = "NOK"
                    sREF_Bank = "NOK"
                    sVersion = "Domestic"

                    bReadLine = True
                    bContinue = False

                Case "VS" 'Valuta Summary record

                    oCargo.I_Account = Mid$(sImportLineBuffer, 3, 11)
                    sI_Branch = oCargo.I_Account
                    ' In a "VS" record the NOK balances sit at the same positions as in "S-". The
                    ' currency-denominated balances follow at 55/56 and 69/70, and the currency
                    ' code is at 42.
                    nMON_BalanceOUTNOK = Val(Mid$(sImportLineBuffer, 15, 13))
                    If Mid$(sImportLineBuffer, 14, 1) = "-" Then
                        nMON_BalanceOUTNOK = nMON_BalanceOUTNOK * -1
                    End If
                    nMON_BalanceOUTInterestNOK = Val(Mid$(sImportLineBuffer, 29, 13))
                    If Mid$(sImportLineBuffer, 28, 1) = "-" Then
                        nMON_BalanceOUTInterestNOK = nMON_BalanceOUTInterestNOK * -1
                    End If

                    dDATE_Production = StringToDate(oCargo.DATE_Payment)

                    ' The rate is the 9 characters at position 46, read with Val.
                    nCurrencyRate = Val(Mid$(sImportLineBuffer, 46, 9))
                    nMON_BalanceOUT = Val(Mid$(sImportLineBuffer, 56, 13))
                    If Mid$(sImportLineBuffer, 55, 1) = "-" Then
                        nMON_BalanceOUT = nMON_BalanceOUT * -1
                    End If
                    nMON_BalanceOUTInterest = Val(Mid$(sImportLineBuffer, 70, 13))
                    If Mid$(sImportLineBuffer, 69, 1) = "-" Then
                        nMON_BalanceOUTInterest = nMON_BalanceOUTInterest * -1
                    End If

                    oCargo.MONCurrency = Mid$(sImportLineBuffer, 42, 3)
                    sREF_Bank = oCargo.MONCurrency
                    sVersion = "International"

                    bReadLine = True
                    bContinue = False

                Case "VT"

                    bContinue = True
                    bReadLine = False

                Case "T-"

                    bContinue = True
                    bReadLine = False

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)

            End Select


            ' Create payment
            If bContinue Then
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bImported = True
            End If

            ' An empty buffer means Payment.Import reached the end of the input, so the batch ends
            ' there.
            If EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

            ' Only the two summary records advance the reader here. Payment records are advanced
            ' by Payment.Import itself.
            If bReadLine Then
                sImportLineBuffer = ReadValvoro_BankavstemmingRecord(oFile)
            End If

        Loop

        Call AddInvoiceAmountOnBatch()

        ReadValvoro_Bankavstemming = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Lines starting with "1" become payments, "4" (summary) ends the batch, and all other lines
    ''' are skipped one at a time.
    ''' </summary>
    Private Function ReadLanvitix_Salary_FI() As String

        Dim oPayment As Payment
        Dim bReadLine As Boolean

        bReadLine = False
        bProfileInUse = True 'Not needed but informative

        ' StartDate
        sFormatType = GetEnumFileType(iImportFormat)
        ' Rebuilding the date from year, month and day drops the time part of Now, so 14:30 on a
        ' given day becomes midnight of that day.
        dDATE_Production = DateSerial(CInt(Format(Now, "yyyy")), CInt(Format(Now, "MM")), CInt(Format(Now, "dd")))
        sStatusCode = "00"


        Do While oFile.AtEndOfStream = False

            If Left$(sImportLineBuffer, 1) = "4" Then
                ' summary record, do nothing
                Exit Do
            End If

            If Left$(sImportLineBuffer, 1) = "1" Then
                ' Create payment
                oPayment = oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)

                bReadLine = True
            Else

                ' The skip loop stops when the stream is exhausted, or when the buffer is empty or
                ' "EOF", so that no read is attempted past the end.
                If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Or sImportLineBuffer = "EOF" Then
                    Exit Do
                End If
                sImportLineBuffer = ReadGenericRecord(oFile, False)
            End If

        Loop

        AddInvoiceAmountOnBatch()

        ReadLanvitix_Salary_FI = sImportLineBuffer
    End Function

    ''' <summary>
    ''' Creates one payment per ACCOUNT element and returns the result of the last ImportINS2000
    ''' call. It returns False when the list is empty, and stops at the first False.
    ''' </summary>
    Private Function ReadINS2000(nodBatch As System.Xml.XmlNode) As Boolean

        Dim oPayment As Payment
        Dim lCounter As Long
        Dim bReturnValue As Boolean = False
        Dim nodAccount As System.Xml.XmlNode
        Dim nodList As System.Xml.XmlNodeList

        ' An XPath starting with "//" searches the whole owning document from the root, so it
        ' matches ACCOUNT elements outside nodBatch as well.
        nodList = nodBatch.SelectNodes("//ACCOUNT")

        sFormatType = "INS2000"

        For lCounter = 0 To nodList.Count - 1
            nodAccount = nodList.Item(lCounter)

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.Cargo = oCargo
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode

            bReturnValue = oPayment.ImportINS2000(nodAccount)
            If bReturnValue = False Then
                Exit For
            End If

        Next lCounter

        AddInvoiceAmountOnBatch()

        ReadINS2000 = bReturnValue

    End Function 'ReadINS2000

    ''' <summary>
    ''' The merchantid attribute becomes the branch, and each direct ReconciliationItem child
    ''' becomes one payment. The return value is the last item's ImportBambora_XML result, or False
    ''' when there are no items.
    ''' </summary>
    Private Function ReadBambora_XML(nodeBatch As System.Xml.XmlNode) As Boolean

        ' Returns True if more transactions on same batch
        '--------------------------------------------------------
        ' Name : ReadBambora_XML
        '--------------------------------------------------------

        ' *** BAMBORA

        Dim sDescription As String = ""

        On Error GoTo ERR_ReadBambora_XML

        Dim oPayment As Payment
        Dim bContinue As Boolean
        Dim lReconciliationItemCounter As Long
        Dim nodeReconciliationList As System.Xml.XmlNodeList
        Dim nodeReconciliationItem As System.Xml.XmlNode

        bContinue = False
        sFormatType = "Bambora_XML"   'Not needed but informative

        ' MerchantId
        If Not GetInnerText(nodeBatch, "@merchantid", Nothing) Is Nothing Then
            sI_Branch = GetInnerText(nodeBatch, "@merchantid", Nothing).Trim
        End If

        ' Description
        If Not GetInnerText(nodeBatch, "@description", Nothing) Is Nothing Then
            ' If funksjon GetInnerText kan sende <TAGNAVN ATTRIBUTT="VERDI"/>
            ' ved å sende inn i feltet for TAGNAVN      TAGNAVN ATTRIBUTT
            ' For å finne TAGNAVN . ATTRIBUTT
            ' ev også en dimensjon for annen streng : 'ReconciliationItem' : I eksempel under
            sDescription = GetInnerText(nodeBatch, "@description", Nothing).Trim
        End If

        ' The relative path matches only direct children of nodeBatch.
        nodeReconciliationList = nodeBatch.SelectNodes("ReconciliationItem")

        For lReconciliationItemCounter = 0 To nodeReconciliationList.Count - 1
            nodeReconciliationItem = nodeReconciliationList.Item(lReconciliationItemCounter)


            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.Cargo = oCargo
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            bContinue = oPayment.ImportBambora_XML(nodeReconciliationItem)
            If bContinue = False Then
                Exit For
            End If

        Next lReconciliationItemCounter

        AddInvoiceAmountOnBatch()
        ' Transferred amount is set equal to the invoice total only after AddInvoiceAmountOnBatch
        ' has updated it.
        nMON_TransferredAmount = nMON_InvoiceAmount

        ReadBambora_XML = bContinue
        On Error GoTo 0

        '------------------------------------------------------------------------------------

        Exit Function

' The handler drops the node references and then raises the error again.
ERR_ReadBambora_XML:
        If Not nodeReconciliationList Is Nothing Then
            nodeReconciliationList = Nothing
        End If
        If Not nodeReconciliationItem Is Nothing Then
            nodeReconciliationItem = Nothing
        End If
        If Not nodeBatch Is Nothing Then
            nodeBatch = Nothing
        End If

        ' A description shorter than 11 characters cannot hold the "ReadBambora" prefix. Length >
        ' 10 also keeps Substring(0, 11) in range.
        If Err.Description.Length > 10 Then
            ' Messages already tagged by a ReadBambora routine keep their source, so the prefix is
            ' not added twice.
            If Err.Description.Substring(0, 11) = "ReadBambora" Then
                ' Do not add this function to errormessage
                Err.Raise(Err.Number, Err.Source, Err.Description)
            Else
                Err.Raise(Err.Number, "ReadBambora_XML - Batch", Err.Description)
            End If
        Else
            Err.Raise(Err.Number, "ReadBambora_XML - Batch", Err.Description)
        End If

    End Function    'ReadBambora_XML

    ''' <summary>
    ''' Consecutive CSV lines with the same account in field 7 form one batch. Lines whose field 12
    ''' is "ADJUSTMENT" are skipped, and the first line with another account is returned as the
    ''' start of the next batch.
    ''' </summary>
    Private Function ReadBambora_CSV() As Object

        ' Hentet fra Klarna_XML, der det nå sikret at flere filer kan leses.
        ' hvis objFile brukes, må denne lukkes før vi går ut av en Batch (se Import)
        ' Babel leser da en og en linje, og får slik ikke med seg flere filer

        Dim oPayment As Payment
        Dim bContinue As Boolean
        Dim sDelimiter As String = ";"
        Dim sEnds As String = ""

        ' For the GARTEVO special the file is comma-delimited with double-quoted fields, while the
        ' default is semicolon-delimited without enclosing quotes.
        If oCargo.Special = "GARTEVO" Then
            sDelimiter = ","
            sEnds = """"
        End If

        bContinue = False

        sFormatType = "Bambora_XML"   'Not needed but informative

        ' MerchantId
        sI_Branch = xDelim(sImportLineBuffer, sDelimiter, 7, sEnds, "", "")  'Getting ACCOUNT ID

        Do While True
            bContinue = False

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            oPayment.Cargo = oCargo
            ' Import consumes the current line and returns the next one, which the checks below
            ' inspect.
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bContinue = True


            ' Comparing the next line's account with the payment just imported decides the batch
            ' boundary. For example, lines for accounts A, A, B give two payments here, and the B
            ' line is handed back.
            If oPayment.I_Account = xDelim(sImportLineBuffer, sDelimiter, 7, sEnds, "", "") Then    'Getting ACCOUNT ID
                If Not EmptyString(sImportLineBuffer) Then

                    ' Finner vi ADJUSTMENT her, skal vi la være å ta med denne ved inport mot systemet.
                    Do While (xDelim(sImportLineBuffer, sDelimiter, 12, sEnds, "", "").ToUpper() = "ADJUSTMENT")
                        ' ADJUSTMENT lines are read past one at a time. When the stream runs out,
                        ' the buffer is cleared so that nothing further is imported.
                        If Not oFile.AtEndOfStream Then
                            sImportLineBuffer = ReadGenericRecord(oFile, False)
                        Else
                            sImportLineBuffer = ""
                            Exit Do
                        End If
                    Loop

                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If

            ' This check stops the loop after the last line has been consumed, even when the
            ' accounts still match.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBatch()
        nMON_TransferredAmount = nMON_InvoiceAmount

        ReadBambora_CSV = sImportLineBuffer

    End Function    'ReadBambora_CSV

    ''' <summary>
    ''' Each direct "transaction" child of nodeBatch becomes one payment. Import stops at the first
    ''' transaction whose ImportKlarna_XML returns False, and that result, or False for an empty
    ''' batch, is returned.
    ''' </summary>
    Private Function ReadKlarna_XML(nodeBatch As System.Xml.XmlNode) As Boolean
        ' Returns True if more transactions on same batch
        '--------------------------------------------------------
        ' Name : ReadKlarna_XML
        '--------------------------------------------------------

        Dim sDescription As String = ""

        On Error GoTo ERR_ReadKlarna_XML

        Dim oPayment As Payment
        Dim bContinue As Boolean
        Dim lTransactionCounter As Long
        Dim nodeTransactionList As System.Xml.XmlNodeList
        Dim nodeTransaction As System.Xml.XmlNode

        bContinue = False
        sFormatType = "Klarna_XML"    'Not needed but informative


        nodeTransactionList = nodeBatch.SelectNodes("transaction")

        For lTransactionCounter = 0 To nodeTransactionList.Count - 1
            nodeTransaction = nodeTransactionList.Item(lTransactionCounter)

            oPayment = oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.Cargo = oCargo
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            bContinue = oPayment.ImportKlarna_XML(nodeTransaction)
            If bContinue = False Then
                Exit For
            End If

        Next lTransactionCounter

        AddInvoiceAmountOnBatch()
        ' Transferred amount is copied from the invoice total that AddInvoiceAmountOnBatch has
        ' just updated.
        nMON_TransferredAmount = nMON_InvoiceAmount

        ReadKlarna_XML = bContinue
        On Error GoTo 0

        Exit Function

ERR_ReadKlarna_XML:
        If Not nodeTransactionList Is Nothing Then
            nodeTransactionList = Nothing
        End If
        If Not nodeTransaction Is Nothing Then
            nodeTransaction = Nothing
        End If
        If Not nodeBatch Is Nothing Then
            nodeBatch = Nothing
        End If

        ' The length check keeps Substring(0, 10) in range. Descriptions already starting with
        ' "ReadKlarna" keep their source, and all others get this function as the source.
        If Err.Description.Length > 9 Then
            If Err.Description.Substring(0, 10) = "ReadKlarna" Then
                ' Do no add this function to errormessage
                Err.Raise(Err.Number, Err.Source, Err.Description)
            Else
                Err.Raise(Err.Number, "ReadKlarna_XML - Batch", Err.Description)
            End If
        Else
            Err.Raise(Err.Number, "ReadKlarna_XML - Batch", Err.Description)
        End If

    End Function    'ReadKlarna_XML

End Class
