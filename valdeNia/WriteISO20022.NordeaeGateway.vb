' Writes the payments routed to one output format as a pain.001.001.02 credit-transfer XML file:
' one GrpHdr, then PmtInf blocks that each hold CdtTrfTxInf entries. Payments pass the same
' routing test three times, for the file, the batch and the payment. On each pass GroupPayments
' marks one group of payments, and that group gets its own PmtInf. Debtor data come from the
' profile account that matches I_Account and are reused until the debit account changes. After the
' writer closes, NbOfTxs and CtrlSum are inserted through the DOM and the file is saved. An empty
' file is then deleted; otherwise the file is checked against an XSD. Option Compare Text makes
' every string equality here case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Xml

Partial Module WriteISO20022
    ''' <summary>
    ''' Returns True only when the whole export finishes. Every failure, including the Err.Raise
    ''' calls inside, reaches the Catch block and is rethrown there. Payments that are written are
    ''' flagged Exported on the shared payment objects. A second call with the same format ID
    ''' therefore finds nothing to write and deletes its file again.
    ''' </summary>
    Public Function WriteISO_20022NordeaeGateway(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As valdeNia.BabelFiles.Bank) As Boolean

        Dim xDoc As XmlDocument
        Dim nDeclaration As XmlDeclaration
        Dim nDocument As XmlElement
        Dim nRoot As XmlElement
        Dim nChild As XmlElement
        Dim nGrpHdr As XmlElement
        Dim nGrpHdrChild As XmlElement
        Dim oGroupPayments As valdeNia.GroupPayments
        Dim oFs As Scripting.FileSystemObject
        Dim sNamespace As String
        Dim sSchemaInstanceNamespace As String
        Dim lCounter As Long
        ' bInDiv becomes True once any PmtInf has been opened. The next group then closes that
        ' PmtInf before it opens its own.
        Dim bInDiv As Boolean = False
        Dim bFirstInDiv As Boolean = False
        Dim bFound As Boolean = False
        Dim sI_Account As String = ""
        Dim sCurrency As String = ""
        Dim bExportoBabel As Boolean
        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim bExportInvoice As Boolean
        Dim bAnyExported As Boolean = False
        ' Makes sure GrpHdr is written only once. Its content comes from the file and the debtor
        ' of the first payment that is actually exported.
        Dim bGrpHdrWritten As Boolean = False
        ' A scratch string reused for most computed values below: ids, codes, dates, account
        ' numbers and validation lines. Read it only right after it has been assigned.
        Dim sDirectDebitCollection As String = ""
        Dim nBBANType As Integer = -1
        ' nTotal counts the CdtTrfTxInf elements and nTotalAmount sums the InstdAmt values. After
        ' writing ends, both are inserted into GrpHdr as NbOfTxs and CtrlSum.
        Dim nTotal As Double = 0
        Dim nTotalAmount As Double = 0
        Dim sMessageID As String = ""
        Dim sLegalName As String = ""
        Dim sCompNo As String = ""
        Dim sDivision As String = ""
        Dim bIAmAccountInventory As Boolean = False
        Dim lNoOfTransactions As Long = 0
        Dim lNoOfPmtInf As Long = 0
        Dim bDebtorNameFromPayment As Boolean = False
        Dim bCdtrAgtOpen As Boolean = False
        Dim sSWIFTAddress As String = ""
        Dim bSEPAPayment As Boolean = False
        Dim nNumberOfElements As Short = 0
        Dim bPayerAddress As Boolean = True
        Dim bIBANPayment As Boolean = False
        Dim bDomesticPayment As Boolean = False
        Dim sStateBankCode As String = ""
        Dim sStateBankText As String = ""
        Dim sDefaultStateBankCode As String = ""
        Dim sDefaultStateBankText As String = ""
        Dim bFoundStateBankCode As Boolean
        ' Set once the default regulatory code and text have been read from the file setup. Later
        ' payments then reuse sDefaultStateBankCode and sDefaultStateBankText without reading the
        ' setup again.
        Dim bDefaultStateBankRead As Boolean = False
        Dim bAddStructuredRemittance As Boolean = False
        Dim bAddUnstructuredRemittance As Boolean = False
        Dim sRemittanceText As String = ""
        Dim nLength As Integer = 0
        Dim sTmp As String = ""
        Dim sInvoiceCurrency As String = ""
        Dim sEndToEndId As String
        Dim nLineLength As Integer, nMaxNoOfStructuredRemittance As Integer, nMaxLenghtRefInfo As Integer
        Dim bIncludeUnique As Boolean
        Dim sCountryCode As String
        Dim eCountryName As BabelFiles.CountryName
        Dim sDummy As String
        ' When True, the payer's own reference becomes the EndToEndId. It is set by the two
        ' special values tested below or by any file imported from PAYMUL, and nothing in the call
        ' resets it.
        Dim bExportIsIPayType As Boolean = False

        ' The two VALROBEX specials force NoControl, which skips every check guarded by
        ' eControlLevel > NoControl or a specific control level. They also take EndToEndId from the
        ' payer's own reference. Every other value runs under NormalControl.
        If sSpecial = "VALROBEX_PAIN001" Then
            bExportIsIPayType = True
            ' "Force" NoControl to avoid errormessages
            eControlLevel = BabelFiles.ControlLevel.NoControl
        ElseIf sSpecial = "VALROBEX_PAIN001_UTBYTTENY" Then
            bExportIsIPayType = True
            ' "Force" NoControl to avoid errormessages
            eControlLevel = BabelFiles.ControlLevel.NoControl
        Else
            ' eControlLevel is not declared in this function, so the level set here stays in force
            ' after the function returns.
            eControlLevel = BabelFiles.ControlLevel.NormalControl
        End If

        Try

            oGroupPayments = New valdeNia.GroupPayments
            oGroupPayments.GroupCrossBorderPayments = True
            ' "Group all"
            oGroupPayments.SetGroupingParameters(True, True, True, True, False, False, False, False, False)

            xDoc = New XmlDocument()
            xDoc.PreserveWhitespace = True
            ' The declaration states UTF-8 and standalone. The document is still empty when it is
            ' inserted, so it lands first, and the Document element is appended after it.
            nDeclaration = xDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            nDocument = xDoc.CreateElement("Document")
            xDoc.InsertBefore(nDeclaration, xDoc.DocumentElement)
            xDoc.AppendChild(nDocument)

            ' The message element sits under Document without any namespace. The namespace
            ' attributes are added only after all content has been written.
            nRoot = xDoc.CreateElement("pain.001.001.02")
            nDocument.AppendChild(nRoot)

            ' The writer appends its output as children of nRoot, and those nodes reach the DOM
            ' when the writer closes. This is why the GrpHdr totals are patched in through the DOM
            ' only after this block.
            Using xTW As XmlWriter = nRoot.CreateNavigator().AppendChild()

                ' First scan. bExportoBabel turns True as soon as one payment in any batch of this
                ' file qualifies. Files with nothing to export are skipped whole.
                For Each oBabel In oBabelFiles
                    bExportoBabel = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' Scan thru first to see if anything is to be exported
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                If Not bVB_MultiFiles Then
                                    bExportoBabel = True
                                Else
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                bExportoBabel = True
                                            End If
                                        Else
                                            ' If no ClientNo in payment, then export
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If
                            End If
                            ' A zero amount clears the flag for this payment only. The loop leaves
                            ' on the first hit, so an earlier qualifying payment is never
                            ' overwritten.
                            If oPayment.MON_InvoiceAmount = 0 Then
                                ' No not export amounts of 0!
                                bExportoBabel = False
                            End If
                            If bExportoBabel Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oBatch
                    If bExportoBabel Then

                        If oBabel.ImportFormat = BabelFiles.FileType.PAYMUL Then
                            ' Should not be corporate payment if we have imported from PAYMUL, even if payments are cross-border
                            bExportIsIPayType = True
                        End If

                        ' Second scan, per batch. The same routing and zero-amount test decides
                        ' whether this batch gets any grouping passes at all.
                        For Each oBatch In oBabel.Batches
                            bExportoBatch = False

                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                    If Not bVB_MultiFiles Then
                                        bExportoBatch = True
                                    Else
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bExportoBatch = True
                                                End If
                                            Else
                                                ' If no ClientNo in payment, then export
                                                bExportoBatch = True
                                            End If
                                        End If
                                    End If
                                End If
                                If oPayment.MON_InvoiceAmount = 0 Then
                                    ' No not export amounts of 0!
                                    bExportoBatch = False
                                End If
                                If bExportoBatch Then
                                    Exit For
                                End If
                            Next oPayment

                            If bExportoBatch Then

                                ' Each pass exports one group. lCounter only caps the number of
                                ' passes at the payment count. The loop can end sooner once
                                ' AllPaymentsMarkedAsExported returns True.
                                For lCounter = 1 To oBatch.Payments.Count

                                    ' bFirstInDiv makes the first exported payment of this pass
                                    ' open a new PmtInf. lNoOfTransactions restarts at 0 for every
                                    ' pass, so it counts the payments inside one PmtInf.
                                    bFirstInDiv = True
                                    oGroupPayments.Batch = oBatch
                                    ' MarkIdenticalPayments sets SpecialMark on the payments of
                                    ' the next group. Only payments that carry the mark are
                                    ' written in this pass, and RemoveSpecialMark clears the marks
                                    ' afterwards.
                                    oGroupPayments.MarkIdenticalPayments(True)

                                    lNoOfTransactions = 0

                                    For Each oPayment In oBatch.Payments
                                        bExportoPayment = False

                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                            If Not bVB_MultiFiles Then
                                                bExportoPayment = True
                                            Else
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                            bExportoPayment = True
                                                        End If
                                                    Else
                                                        ' If no ClientNo in payment, then export
                                                        bExportoPayment = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' A payment that passes the routing test but is not in the
                                        ' current group waits for a later pass.
                                        If bExportoPayment Then
                                            If Not oPayment.SpecialMark Then
                                                bExportoPayment = False
                                            End If
                                        End If
                                        ' A zero-amount payment is flagged Exported without being
                                        ' written. It is never considered again and does not keep
                                        ' the passes going.
                                        If oPayment.MON_InvoiceAmount = 0 Then
                                            ' No not export amounts of 0!
                                            oPayment.Exported = True
                                            bExportoPayment = False
                                        End If
                                        If bExportoPayment Then

                                            ' Numbers the payments within this pass. The value
                                            ' feeds PmtInfId and the generated EndToEndId, so the
                                            ' first payment of each group sees 1.
                                            lNoOfTransactions = lNoOfTransactions + 1
                                            ' New debit account - find currency, country and BIC from the profile
                                            If oPayment.I_Account <> sI_Account Then
                                                bFound = False
                                                sCountryCode = ""
                                                If oPayment.VB_ProfileInUse Then
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            ' Set as soon as the profile has any client. This
                                                            ' separates two cases: clients exist but no account
                                                            ' matched (name and number left empty, giving errors
                                                            ' 35072 and 35073), and the profile has no clients
                                                            ' at all (company data taken from the profile).
                                                            bIAmAccountInventory = True
                                                            sCurrency = ""
                                                            For Each oAccount In oClient.Accounts
                                                                sI_Account = oPayment.I_Account
                                                                ' An account matches on Account or, when it is set,
                                                                ' on the trimmed ConvertedAccount. The first match
                                                                ' in file-setup, client, account order wins.
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bFound = True
                                                                ElseIf Not EmptyString(oAccount.ConvertedAccount) And Trim$(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                    ' Check also ConvertedAccount
                                                                    bFound = True
                                                                End If
                                                                If bFound Then
                                                                    sCurrency = oAccount.CurrencyCode
                                                                    ' Countrycode
                                                                    sCountryCode = oAccount.AccountCountryCode
                                                                    sSWIFTAddress = Trim$(oAccount.SWIFTAddress)
                                                                    Exit For
                                                                End If
                                                            Next oAccount
                                                            If bFound Then
                                                                Exit For
                                                            End If
                                                        Next oClient
                                                        If bFound Then
                                                            Exit For
                                                        End If
                                                    Next oFilesetup

                                                    ' After the chain of Exit For statements, oClient
                                                    ' still refers to the client that owns the matched
                                                    ' account. Its name, company number and division
                                                    ' therefore describe this debtor. A matched account
                                                    ' whose client has an empty Division stops the
                                                    ' export with error 15154.
                                                    If bFound Then
                                                        ' Debitors name
                                                        sLegalName = ValidateISO20022Characters(oClient.Name, "")
                                                        sCompNo = oClient.CompNo
                                                        sDivision = oClient.Division
                                                        If EmptyString(sDivision) Then
                                                            Err.Raise(15154, "WriteISO_20022Miderel", LRS(15154, " ", Nothing, Nothing))
                                                        End If
                                                    ElseIf bIAmAccountInventory Then
                                                        sLegalName = ""
                                                        sCompNo = ""
                                                    Else
                                                        sLegalName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                        sCompNo = oPayment.VB_Profile.CompanyNo
                                                    End If
                                                    ' These checks cover every branch above. A debit
                                                    ' account with no match among existing clients, or
                                                    ' an empty profile company name or number, ends the
                                                    ' export.
                                                    If EmptyString(sLegalName) Then
                                                        Err.Raise(35072, "WriteISO_20022Miderel", LRS(35072, oPayment.I_Account, Nothing, Nothing))
                                                    End If

                                                    If EmptyString(sCompNo) Then
                                                        Err.Raise(35073, "WriteISO_20022Miderel", LRS(35073, oPayment.I_Account, Nothing, Nothing))
                                                    End If
                                                End If

                                            End If
                                            ' The debtor bank BIC is required. An empty value
                                            ' stops the export with error 15144, and a value whose
                                            ' length is not 8 or 11 stops it with the same error
                                            ' carrying the BIC.
                                            If EmptyString(sSWIFTAddress) Then
                                                Err.Raise(15144, "WriteISO_20022Miderel", LRS(15144, " ", Nothing, Nothing))
                                            End If
                                            ' IsSEPAPayment decides from the payment and the
                                            ' debtor BIC. The result steers PmtTpInf, ChrgBr, the
                                            ' creditor agent, the EUR check and the Finnish
                                            ' structured-reference limit.
                                            bSEPAPayment = IsSEPAPayment(oPayment, sSWIFTAddress, True, False)

                                            If Not (Len(sSWIFTAddress) = 8 Or Len(sSWIFTAddress) = 11) Then
                                                Err.Raise(15144, "WriteISO_20022Miderel", LRS(15144, sSWIFTAddress, Nothing, Nothing))
                                            Else
                                                ' eCountryName is the country of the debtor bank's
                                                ' BIC, not the creditor's country. It decides every
                                                ' country-specific rule that follows.
                                                eCountryName = FindCountryNameFromSWIFT(sSWIFTAddress)
                                            End If

                                            ' ccy-tag
                                            '---------
                                            If Not Len(sCurrency) = 3 Then
                                                ' The account currency from the profile must be
                                                ' exactly three characters. Otherwise the export
                                                ' stops with error number 15144, carrying message
                                                ' 15145 and the debit account.
                                                Err.Raise(15144, "WriteISO_20022Miderel", LRS(15145, oPayment.I_Account, Nothing, Nothing))
                                            End If

                                            ' From here on this payment will be written, so the
                                            ' file is kept at the end.
                                            bAnyExported = True

                                            ' GrpHdr is written lazily at the first exported
                                            ' payment. That way it can use that payment's file
                                            ' (EDI_MessageNo) and debtor (sLegalName, sCompNo).
                                            If Not bGrpHdrWritten Then

                                                xTW.WriteStartElement("GrpHdr")
                                                sMessageID = ""
                                                If EmptyString(oBabel.EDI_MessageNo) Then
                                                    ' Without an EDI message number,
                                                    ' CreateMessageReference builds the id from the
                                                    ' file. sMessageID also prefixes the generated
                                                    ' PmtInfId and EndToEndId values, so it is kept for
                                                    ' the rest of the call.
                                                    sMessageID = CreateMessageReference(oBabel, 0)
                                                Else
                                                    sMessageID = ValidateISO20022Characters(oBabel.EDI_MessageNo, "")
                                                End If
                                                ' MsgId keeps the rightmost 35 characters, so a
                                                ' 40-character id loses its first 5.
                                                sDirectDebitCollection = Right(sMessageID, 35)
                                                xTW.WriteStartElement("MsgId")
                                                xTW.WriteString(sDirectDebitCollection)
                                                xTW.WriteEndElement()

                                                sDirectDebitCollection = ""
                                                ' CreDtTm is local time in the form
                                                ' yyyy-MM-ddTHH:mm:ss, with no zone offset.
                                                sDirectDebitCollection = Format(Now, "yyyy-MM-dd")
                                                sDirectDebitCollection = sDirectDebitCollection & "T"
                                                sDirectDebitCollection = sDirectDebitCollection & Format(Now, "HH:mm:ss")
                                                xTW.WriteStartElement("CreDtTm")
                                                xTW.WriteString(sDirectDebitCollection)
                                                xTW.WriteEndElement()

                                                ' Grpg MIXD is written here. NbOfTxs and CtrlSum are
                                                ' later inserted in front of it, which places them
                                                ' after MsgId and CreDtTm.
                                                xTW.WriteStartElement("Grpg")
                                                xTW.WriteString("MIXD")
                                                xTW.WriteEndElement()

                                                ' InitgPty carries the debtor name and company
                                                ' number of the first exported payment's account,
                                                ' and applies to the whole file.
                                                xTW.WriteStartElement("InitgPty")
                                                xTW.WriteStartElement("Nm")
                                                xTW.WriteString(sLegalName)
                                                xTW.WriteEndElement()
                                                xTW.WriteStartElement("Id")
                                                xTW.WriteStartElement("OrgId")
                                                xTW.WriteStartElement("BkPtyId")
                                                xTW.WriteString(sCompNo)
                                                xTW.WriteEndElement() ' BkPtyId
                                                xTW.WriteEndElement() ' OrgId
                                                xTW.WriteEndElement() ' Id
                                                xTW.WriteEndElement() ' InitgPty

                                                xTW.WriteEndElement() ' GrpHdr

                                                bGrpHdrWritten = True
                                            End If

                                            ' PmtInf
                                            If bFirstInDiv Then
                                                ' A new group first closes the PmtInf left open by
                                                ' the previous group. The last PmtInf is closed
                                                ' after all loops when anything was exported.
                                                If bInDiv Then
                                                    xTW.WriteEndElement() ' PmtInf
                                                End If
                                                bFirstInDiv = False
                                                xTW.WriteStartElement("PmtInf")

                                                sDirectDebitCollection = ""
                                                'PmtInfId
                                                If Len(oBatch.REF_Own) > 0 Then
                                                    ' With a batch own reference, the id is that
                                                    ' reference, a dash and the pass count padded to 8.
                                                    ' This runs only for the first payment of a pass, so
                                                    ' the count is 1, and REF_Own B7 gives B7-00000001.
                                                    ' Otherwise the id is the message id, the file index
                                                    ' padded to 4, the number of PmtInf already written
                                                    ' padded to 5, and the pass count padded to 8. For
                                                    ' example MSG1, index 2 and no earlier PmtInf give
                                                    ' MSG100020000000000001.
                                                    sDirectDebitCollection = Right$(ValidateISO20022Characters(Trim$(oBatch.REF_Own) & "-" & PadLeft(lNoOfTransactions.ToString, 8, "0"), ""), 35)
                                                Else
                                                    ' No more than 35 characters
                                                    sDirectDebitCollection = Right$(sMessageID & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lNoOfPmtInf.ToString, 5, "0") & PadLeft(lNoOfTransactions.ToString, 8, "0"), 35)
                                                End If
                                                xTW.WriteStartElement("PmtInfId")
                                                xTW.WriteString(sDirectDebitCollection)
                                                xTW.WriteEndElement()

                                                'PmtMtd
                                                sDirectDebitCollection = ""
                                                ' PmtMtd follows the group's first payment only. Any
                                                ' cheque type other than noCheque gives CHK,
                                                ' otherwise TRF.
                                                If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                    sDirectDebitCollection = "TRF"
                                                Else
                                                    sDirectDebitCollection = "CHK"
                                                End If
                                                xTW.WriteStartElement("PmtMtd")
                                                xTW.WriteString(sDirectDebitCollection)
                                                xTW.WriteEndElement()

                                                ' Group-level PmtTpInf also follows the first
                                                ' payment. SEPA gets priority NORM, plus SALA for
                                                ' salary (PayType S). International payments
                                                ' (PayType I) get HIGH or NORM from Priority and
                                                ' local instrument IN. Any other payment type writes
                                                ' PmtTpInf only for salary.
                                                If bSEPAPayment Then
                                                    xTW.WriteStartElement("PmtTpInf")
                                                    xTW.WriteStartElement("InstrPrty")
                                                    xTW.WriteString("NORM")
                                                    xTW.WriteEndElement() '"InstrPrty")
                                                    If oPayment.PayType = "S" Then
                                                        xTW.WriteStartElement("CtgyPurp")
                                                        xTW.WriteString("SALA")
                                                        xTW.WriteEndElement() '"CtgyPurp")
                                                    End If
                                                    xTW.WriteEndElement() '"PmtTpInf")

                                                ElseIf oPayment.PayType = "I" Then
                                                    xTW.WriteStartElement("PmtTpInf")
                                                    xTW.WriteStartElement("InstrPrty")
                                                    If oPayment.Priority Then
                                                        xTW.WriteString("HIGH")
                                                    Else
                                                        xTW.WriteString("NORM")
                                                    End If
                                                    xTW.WriteEndElement() '"InstrPrty")
                                                    xTW.WriteStartElement("LclInstrm")
                                                    xTW.WriteStartElement("Cd")
                                                    xTW.WriteString("IN")
                                                    xTW.WriteEndElement() ' "Cd")
                                                    xTW.WriteEndElement() ' "LclInstrm")
                                                    xTW.WriteEndElement() '"PmtTpInf")
                                                Else
                                                    If oPayment.PayType = "S" Then
                                                        xTW.WriteStartElement("PmtTpInf")
                                                        xTW.WriteStartElement("CtgyPurp")
                                                        xTW.WriteString("SALA")
                                                        xTW.WriteEndElement() '"CtgyPurp")
                                                        xTW.WriteEndElement() '"PmtTpInf")
                                                    End If
                                                End If

                                                ' ReqdExctnDt
                                                sDirectDebitCollection = ""
                                                ' A DATE_Payment equal to the literal compared here
                                                ' is replaced by today's date. Any other value goes
                                                ' through FormatISO20022Date.
                                                If oPayment.DATE_Payment = "19900101" Then
                                                    sDirectDebitCollection = Format(Now, "yyyy-MM-dd")
                                                Else
                                                    sDirectDebitCollection = FormatISO20022Date(oPayment.DATE_Payment)
                                                End If

                                                xTW.WriteStartElement("ReqdExctnDt")
                                                xTW.WriteString(sDirectDebitCollection)
                                                xTW.WriteEndElement() ' "ReqdExctnDt")

                                                ' Dbtr
                                                xTW.WriteStartElement("Dbtr")
                                                sDirectDebitCollection = ""
                                                bDebtorNameFromPayment = False
                                                ' The debtor name prefers the payment's own I_Name
                                                ' over the profile name. A name longer than 70
                                                ' characters logs error 15141 but is still written,
                                                ' cut to 70.
                                                If Not EmptyString(oPayment.I_Name) Then
                                                    sDirectDebitCollection = ValidateISO20022Characters(oPayment.I_Name, "I_Name")
                                                    bDebtorNameFromPayment = True
                                                Else
                                                    sDirectDebitCollection = sLegalName
                                                End If
                                                If Not EmptyString(sDirectDebitCollection) Then
                                                    If Len(sDirectDebitCollection) > 70 Then
                                                        AddToErrorArray("I_Name", LRS(15141, Nothing, Nothing, Nothing), "0")
                                                    End If
                                                    xTW.WriteStartElement("Nm")
                                                    xTW.WriteString(Left$(sDirectDebitCollection, 70))
                                                    xTW.WriteEndElement() ' "Nm")
                                                End If
                                                ' ID
                                                If Not EmptyString(sDivision) Then
                                                    xTW.WriteStartElement("Id")
                                                    xTW.WriteStartElement("OrgId")
                                                    xTW.WriteStartElement("BkPtyId")
                                                    xTW.WriteString(sDivision)
                                                    xTW.WriteEndElement() ' "BkPtyId")
                                                    xTW.WriteEndElement() ' "OrgId")
                                                    xTW.WriteEndElement() ' "Id")
                                                Else
                                                    If sCountryCode <> "DK" And sCountryCode <> "SE" And sCountryCode <> "NO" Then
                                                        Err.Raise(15157, "WriteISO_20022Miderel", LRS(15157, oPayment.BANK_I_SWIFTCode, Nothing, Nothing))
                                                    End If
                                                End If
                                                xTW.WriteEndElement() ' Dbtr

                                                xTW.WriteStartElement("DbtrAcct")
                                                xTW.WriteStartElement("Id")

                                                sDirectDebitCollection = ""
                                                sDirectDebitCollection = oPayment.I_Account
                                                ' If IsIBANNumber returns -1, the account is written
                                                ' as IBAN. A return of -2 also writes IBAN but logs
                                                ' error 15142 unless control is NoControl. Any other
                                                ' result writes the account as BBAN.
                                                nBBANType = IsIBANNumber(sDirectDebitCollection, True, False, "")
                                                If nBBANType = -1 Then
                                                    xTW.WriteStartElement("IBAN")
                                                    xTW.WriteString(sDirectDebitCollection)
                                                    xTW.WriteEndElement() ' "IBAN")
                                                ElseIf nBBANType = -2 Then
                                                    xTW.WriteStartElement("IBAN")
                                                    xTW.WriteString(sDirectDebitCollection)
                                                    xTW.WriteEndElement() ' "IBAN")
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("I_Account", LRS(15142, sDirectDebitCollection, Nothing, Nothing), "0")
                                                    End If
                                                Else
                                                    xTW.WriteStartElement("BBAN")
                                                    xTW.WriteString(sDirectDebitCollection)
                                                    xTW.WriteEndElement() ' "BBAN")
                                                End If
                                                xTW.WriteEndElement() ' "Id")

                                                ' The debit currency is written for international
                                                ' payments and for Swedish debit accounts with
                                                ' priority. If it is missing in those cases, error
                                                ' 15158 stops the export.
                                                If oPayment.PayType = "I" Then
                                                    If EmptyString(sCurrency) Then
                                                        Err.Raise(15158, "WriteISO_20022Miderel", LRS(15158, oPayment.BANK_I_SWIFTCode, Nothing, Nothing))
                                                    Else
                                                        xTW.WriteStartElement("Ccy")
                                                        xTW.WriteString(sCurrency)
                                                        xTW.WriteEndElement() 'Ccy
                                                    End If
                                                Else
                                                    If sCountryCode = "SE" And oPayment.Priority Then
                                                        If EmptyString(sCurrency) Then
                                                            Err.Raise(15158, "WriteISO_20022Miderel", LRS(15158, oPayment.BANK_I_SWIFTCode, Nothing, Nothing))
                                                        Else
                                                            xTW.WriteStartElement("Ccy")
                                                            xTW.WriteString(sCurrency)
                                                            xTW.WriteEndElement() 'Ccy
                                                        End If
                                                    End If
                                                End If

                                                xTW.WriteEndElement() ' DbtrAcct

                                                ' DbtrAgt always carries the debtor BIC taken from
                                                ' the profile account.
                                                xTW.WriteStartElement("DbtrAgt")
                                                xTW.WriteStartElement("FinInstnId")
                                                'BIC
                                                xTW.WriteStartElement("BIC")
                                                xTW.WriteString(sSWIFTAddress)
                                                xTW.WriteEndElement() 'BIC
                                                xTW.WriteEndElement() 'FinInstnId
                                                xTW.WriteEndElement() 'DbtrAgt
                                                ' lNoOfPmtInf feeds the next generated PmtInfId.
                                                ' bInDiv tells the next group to close this PmtInf.
                                                lNoOfPmtInf = lNoOfPmtInf + 1
                                                bInDiv = True
                                            End If

                                            'Transactionnumber
                                            sEndToEndId = ""
                                            ' The payer's own reference is used as EndToEndId only
                                            ' for the iPay-type exports (the VALROBEX specials, or
                                            ' a file imported from PAYMUL). Otherwise the id is
                                            ' built from the message id, then the babel index
                                            ' padded to 4 digits, then the batch index padded to
                                            ' 5, then the transaction count padded to 8, keeping
                                            ' the rightmost 35 characters. For example, "MSG1",
                                            ' index 2, batch 3 and transaction 7 give
                                            ' "MSG1000200003" followed by "00000007". A non-empty
                                            ' REF_EndToEnd replaces either form.
                                            If Len(oPayment.REF_Own) > 0 And bExportIsIPayType Then
                                                sEndToEndId = Right$(ValidateISO20022Characters(Trim$(oPayment.REF_Own), "PAYERSREFERENCE"), 35)
                                            Else
                                                sEndToEndId = Right$(sMessageID & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(oBatch.Index.ToString, 5, "0") & PadLeft(lNoOfTransactions.ToString, 8, "0"), 35)
                                            End If

                                            'CdtTrfTxInf starts
                                            xTW.WriteStartElement("CdtTrfTxInf")
                                            ' Each CdtTrfTxInf adds one to the count that becomes
                                            ' NbOfTxs in GrpHdr.
                                            nTotal = nTotal + 1

                                            xTW.WriteStartElement("PmtId")
                                            ' InstrId is the payer's own reference, validated and
                                            ' trimmed but not cut to 35 characters.
                                            If Not EmptyString(oPayment.REF_Own) Then
                                                xTW.WriteStartElement("InstrId")
                                                xTW.WriteString(ValidateISO20022Characters(Trim$(oPayment.REF_Own), "PAYERSREFERENCE"))
                                                xTW.WriteEndElement() '"InstrId")
                                            End If

                                            ' A non-empty REF_EndToEnd overrides whichever id was
                                            ' built above.
                                            If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                sEndToEndId = ValidateISO20022Characters(oPayment.REF_EndToEnd, "")
                                            End If

                                            xTW.WriteStartElement("EndToEndId")
                                            xTW.WriteString(sEndToEndId)
                                            xTW.WriteEndElement() '"EndToEndId")

                                            xTW.WriteEndElement() '"PmtId")

                                            ' PayCode is converted with CDbl, so a non-numeric
                                            ' code throws and ends the export. Codes 300 to 303
                                            ' from a Danish debtor bank get the proprietary local
                                            ' instrument IBK. Otherwise, a transfer to the payer's
                                            ' own account gets category purpose INTC.
                                            If CDbl(oPayment.PayCode) > 299 And CDbl(oPayment.PayCode) < 304 And eCountryName = BabelFiles.CountryName.Denmark Then
                                                xTW.WriteStartElement("PmtTpInf")
                                                xTW.WriteStartElement("LclInstrm")
                                                xTW.WriteStartElement("Prtry")
                                                xTW.WriteString("IBK")
                                                xTW.WriteEndElement() 'Prtry
                                                xTW.WriteEndElement() 'LclInstrm
                                                xTW.WriteEndElement() 'PmtTpInf

                                            ElseIf oPayment.ToOwnAccount Then
                                                'Export 'INTC' (Internal account transfer) for payments to own account
                                                xTW.WriteStartElement("PmtTpInf")
                                                xTW.WriteStartElement("CtgyPurp")
                                                xTW.WriteString("INTC")
                                                xTW.WriteEndElement() 'CtgyPurp
                                                xTW.WriteEndElement() 'PmtTpInf
                                            End If

                                            ' amt-tag
                                            '--------
                                            If EmptyString(oPayment.MON_TransferCurrency) Then
                                                ' An empty transfer currency is filled from the
                                                ' invoice currency on the payment object itself, so
                                                ' code after this point sees it set.
                                                oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                                            End If
                                            ' A transfer currency that is not three characters
                                            ' logs error 15147. A SEPA payment in any currency
                                            ' other than EUR logs error 15155.
                                            If Not Len(oPayment.MON_TransferCurrency) = 3 Then
                                                AddToErrorArray("MON_TransferCurrency", LRS(15147, oPayment.MON_InvoiceCurrency, Nothing, Nothing), "1")
                                            End If

                                            If bSEPAPayment And oPayment.MON_TransferCurrency <> "EUR" Then
                                                AddToErrorArray("MON_TransferCurrency", LRS(15155, Nothing, Nothing, Nothing), "1")
                                            End If

                                            sInvoiceCurrency = ""

                                            ' Amt is written only when the transfer and invoice
                                            ' currencies agree. A payment between two currencies
                                            ' logs error 15159 instead. sInvoiceCurrency keeps the
                                            ' Ccy used here for the RfrdDocAmt elements below, and
                                            ' stays empty when Amt is skipped.
                                            If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Or EmptyString(oPayment.MON_TransferCurrency) Then

                                                xTW.WriteStartElement("Amt")
                                                xTW.WriteStartElement("InstdAmt")

                                                xTW.WriteStartAttribute("Ccy")
                                                If EmptyString(oPayment.MON_TransferCurrency) Then
                                                    xTW.WriteValue(oPayment.MON_InvoiceCurrency)
                                                    sInvoiceCurrency = oPayment.MON_InvoiceCurrency
                                                Else
                                                    xTW.WriteValue(oPayment.MON_TransferCurrency)
                                                    sInvoiceCurrency = oPayment.MON_TransferCurrency
                                                End If
                                                xTW.WriteEndAttribute()

                                                ' The amount text uses a dot as decimal separator.
                                                ' The same amount is added to nTotalAmount, which
                                                ' becomes CtrlSum.
                                                xTW.WriteString(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "."))

                                                nTotalAmount = nTotalAmount + oPayment.MON_InvoiceAmount

                                                xTW.WriteEndElement() ' InstdAmt
                                                xTW.WriteEndElement() ' Amt
                                            Else
                                                AddToErrorArray("MON_TransferCurrency", LRS(15159, oPayment.MON_TransferCurrency, Nothing, Nothing), "1")
                                            End If

                                            ' A non-zero forward contract rate stops the export
                                            ' with error 15146.
                                            If Not oPayment.FRW_ForwardContractRate = 0 Then
                                                Err.Raise(15146, "WriteISO_20022Miderel", "ForwardContractRate: You've trying to create a sort of payment that is not yet implemented in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                If EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                    AddToErrorArray("FRW_FORWARDCONTRACTNO", LRS(15132, Nothing, Nothing, Nothing), "1")
                                                Else
                                                    xTW.WriteStartElement("XchgRateInf")
                                                    xTW.WriteStartElement("XchgRate")
                                                    xTW.WriteString(ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", "."))
                                                    xTW.WriteEndElement() ' XchgRate
                                                    xTW.WriteStartElement("RateTp")
                                                    xTW.WriteString("SALE")
                                                    xTW.WriteEndElement() ' RateTp
                                                    xTW.WriteStartElement("CtrctId")
                                                    xTW.WriteString(Trim$(oPayment.FRW_ForwardContractNo))
                                                    xTW.WriteEndElement() ' CtrctId
                                                    xTW.WriteEndElement()   ' XchgRateInf
                                                End If

                                            End If

                                            ' A non-zero agreed exchange rate stops the export the
                                            ' same way, with error 15146.
                                            If Not oPayment.ERA_ExchRateAgreed = 0 Then
                                                Err.Raise(15146, "WriteISO_20022Miderel", "ExchRateAgreed: You've trying to create a sort of payment that is not yet implemented in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                If EmptyString(oPayment.ERA_DealMadeWith) Then
                                                    AddToErrorArray("ERA_DEALMADEWITH", LRS(15133, Nothing, Nothing, Nothing), "1")
                                                Else
                                                    xTW.WriteStartElement("XchgRateInf")
                                                    xTW.WriteStartElement("XchgRate")
                                                    xTW.WriteString(ConvertFromAmountToString(oPayment.ERA_ExchRateAgreed, "", "."))
                                                    xTW.WriteEndElement() ' XchgRate
                                                    xTW.WriteStartElement("RateTp")
                                                    xTW.WriteString("AGRD")
                                                    xTW.WriteEndElement() ' RateTp
                                                    xTW.WriteStartElement("CtrctId")
                                                    xTW.WriteString(ValidateISO20022Characters(Trim$(oPayment.ERA_DealMadeWith), "ERA_DEALMADEWITH"))
                                                    xTW.WriteEndElement() ' CtrctId
                                                    xTW.WriteEndElement()   ' XchgRateInf
                                                End If

                                            End If
                                            ' ChrgBr
                                            xTW.WriteStartElement("ChrgBr")
                                            ' The charge bearer comes from the two flags. Both set
                                            ' gives DEBT. Domestic only gives SLEV for SEPA and
                                            ' SHAR otherwise. Abroad only gives SHAR, and neither
                                            ' gives CRED.
                                            If oPayment.MON_ChargeMeDomestic Then
                                                If oPayment.MON_ChargeMeAbroad Then
                                                    xTW.WriteString("DEBT")
                                                Else
                                                    If bSEPAPayment Then
                                                        xTW.WriteString("SLEV") 'Follow service level
                                                    Else
                                                        xTW.WriteString("SHAR")    'shared
                                                    End If
                                                End If
                                            Else
                                                If oPayment.MON_ChargeMeAbroad Then
                                                    xTW.WriteString("SHAR")    'shared
                                                Else
                                                    xTW.WriteString("CRED")    'Beneficiary takes the cost
                                                End If
                                            End If
                                            xTW.WriteEndElement() ' "ChrgBr")

                                            ' Intermediary bank
                                            If Not EmptyString(oPayment.BANK_I_SWIFTCode) Then
                                                ' Positions 5 and 6 of a BIC hold its country code.
                                                ' With an intermediary BIC, a DK or LT debtor bank
                                                ' stops the export when control is above NoControl.
                                                ' Any intermediary BIC then stops it with error
                                                ' 15146 at the next raise, whatever the control
                                                ' level.
                                                If Mid$(sSWIFTAddress, 5, 2) = "DK" Or Mid$(sSWIFTAddress, 5, 2) = "LT" Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        Err.Raise(15146, "WriteISO_20022Miderel", "Intermediary bank: The use of intermediary bank is not allowed for Denmark and Lithuania!" & vbCrLf & "Please contact Your dealer!")
                                                    End If
                                                End If
                                                Err.Raise(15146, "WriteISO_20022Miderel", "Intermediary bank: You've trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                    If Not (Len(oPayment.BANK_I_SWIFTCode) = 8 Or Len(oPayment.BANK_I_SWIFTCode) = 11) Then
                                                        AddToErrorArray("BANK_I_SWIFTCODE", LRS(15148, oPayment.BANK_I_SWIFTCode, Nothing, Nothing), "1")
                                                    End If
                                                End If
                                                xTW.WriteStartElement("IntrmyAgt1") 'Intermediary Agent, Option 1
                                                xTW.WriteStartElement("FinInstnId")
                                                xTW.WriteStartElement("BIC")
                                                xTW.WriteString(Trim$(oPayment.BANK_I_SWIFTCode))
                                                xTW.WriteEndElement() 'BIC
                                                xTW.WriteEndElement() 'FinInstnId
                                                xTW.WriteEndElement() 'Intermediary Agent, Option 1
                                            End If

                                            ' CdtrAgt
                                            If EmptyString(oPayment.E_Account) And oPayment.PayCode <> "160" Then
                                                ' This branch handles payments with no creditor
                                                ' account and a PayCode other than 160. A creditor
                                                ' BIC that is not 8 or 11 characters stops the
                                                ' export when control is above NoControl.
                                                If (Len(oPayment.BANK_SWIFTCode) <> 8 And Len(oPayment.BANK_SWIFTCode) <> 11) Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        Err.Raise(15146, "WriteISO_20022Miderel", "No valid BIC-code is stated for this check-payment." & vbCrLf & "Please contact Your dealer!")
                                                    End If
                                                End If
                                                xTW.WriteStartElement("CdtrAgt")
                                                xTW.WriteStartElement("FinInstnId")
                                                xTW.WriteString(oPayment.BANK_SWIFTCode)
                                                xTW.WriteEndElement() ' End FinInstnId
                                                xTW.WriteEndElement() ' End CdtrAgt
                                            Else
                                                bCdtrAgtOpen = False
                                                ' bCdtrAgtOpen records whether CdtrAgt and
                                                ' FinInstnId are open, so the bank name and the
                                                ' closing tags below work after every branch. A
                                                ' Finnish debtor bank with no valid-length creditor
                                                ' BIC writes no BIC at all.
                                                If eCountryName = BabelFiles.CountryName.Finland And (Len(oPayment.BANK_SWIFTCode) <> 8 And Len(oPayment.BANK_SWIFTCode) <> 11) Then
                                                    ' No BIC for Finland
                                                ElseIf bSEPAPayment Then
                                                    ' SEPA payments always write a BIC element, even an
                                                    ' invalid one. An invalid length logs error 15148
                                                    ' when control is above NoControl.
                                                    xTW.WriteStartElement("CdtrAgt")
                                                    xTW.WriteStartElement("FinInstnId")
                                                    bCdtrAgtOpen = True
                                                    If (Len(oPayment.BANK_SWIFTCode) <> 8 And Len(oPayment.BANK_SWIFTCode) <> 11) Then
                                                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                            AddToErrorArray("BANK_SWIFTCODE", LRS(15148, oPayment.BANK_SWIFTCode, Nothing, Nothing), "1")
                                                        End If
                                                    End If
                                                    xTW.WriteStartElement("BIC")
                                                    xTW.WriteString(oPayment.BANK_SWIFTCode)
                                                    xTW.WriteEndElement() ' End BIC
                                                ElseIf oPayment.PayType = "I" Then
                                                    xTW.WriteStartElement("CdtrAgt")
                                                    xTW.WriteStartElement("FinInstnId")
                                                    bCdtrAgtOpen = True
                                                    ' International payments need a BIC or a bank name.
                                                    ' With neither, error 15160 is logged unless control
                                                    ' is NoControl, and FinInstnId stays empty.
                                                    If EmptyString(oPayment.BANK_SWIFTCode) And EmptyString(oPayment.BANK_Name) Then
                                                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                            AddToErrorArray("BANK_SWIFTCODE", LRS(15160, Nothing, Nothing, Nothing), "1")
                                                        End If
                                                    Else
                                                        ' A BIC alone, with no bank name and no branch type
                                                        ' above NoBranchType, is written as a plain BIC. Any
                                                        ' other combination goes into CmbndId.
                                                        If EmptyString(oPayment.BANK_Name) And Not EmptyString(oPayment.BANK_SWIFTCode) And oPayment.BANK_BranchType <= BabelFiles.BankBranchType.NoBranchType Then
                                                            'Only BIC
                                                            If (Len(oPayment.BANK_SWIFTCode) <> 8 And Len(oPayment.BANK_SWIFTCode) <> 11) Then
                                                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                    AddToErrorArray("BANK_SWIFTCODE", LRS(15148, oPayment.BANK_SWIFTCode, Nothing, Nothing), "1")
                                                                End If
                                                            End If
                                                            xTW.WriteStartElement("BIC")
                                                            xTW.WriteString(oPayment.BANK_SWIFTCode)
                                                            xTW.WriteEndElement() ' End BIC
                                                        Else
                                                            xTW.WriteStartElement("CmbndId")
                                                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                                If (Len(oPayment.BANK_SWIFTCode) <> 8 And Len(oPayment.BANK_SWIFTCode) <> 11) Then
                                                                    ' Inside CmbndId, a BIC of the wrong length is
                                                                    ' reported only under TightControl, a looser rule
                                                                    ' than in the plain-BIC branch.
                                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                        AddToErrorArray("BANK_SWIFTCODE", LRS(15148, oPayment.BANK_SWIFTCode, Nothing, Nothing), "1")
                                                                    End If
                                                                End If
                                                                xTW.WriteStartElement("BIC")
                                                                xTW.WriteString(oPayment.BANK_SWIFTCode)
                                                                xTW.WriteEndElement() ' End BIC
                                                            End If
                                                            If Not (oPayment.BANK_BranchType > BabelFiles.BankBranchType.NoBranchType) Then
                                                                xTW.WriteStartElement("ClrSysMmbId")
                                                                sDirectDebitCollection = ""
                                                                ' The clearing prefix is joined directly to
                                                                ' BANK_BranchNo, so a SortCode branch 123456 becomes
                                                                ' GBDSC123456. An unknown branch type logs error
                                                                ' 15161 and leaves the prefix empty.
                                                                Select Case oPayment.BANK_BranchType
                                                                    Case BabelFiles.BankBranchType.Bankleitzahl
                                                                        sDirectDebitCollection = "DEBLZ"
                                                                    Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                                                                        sDirectDebitCollection = "ATBLZ"
                                                                    Case BabelFiles.BankBranchType.BSB
                                                                        sDirectDebitCollection = "AUBSB" 'Australia
                                                                    Case BabelFiles.BankBranchType.CC
                                                                        sDirectDebitCollection = "CACPA" 'Canada
                                                                    Case BabelFiles.BankBranchType.Chips
                                                                        sDirectDebitCollection = "USPID" 'US
                                                                    Case BabelFiles.BankBranchType.Fedwire
                                                                        sDirectDebitCollection = "USABA"
                                                                    Case BabelFiles.BankBranchType.SortCode
                                                                        sDirectDebitCollection = "GBDSC"
                                                                    Case BabelFiles.BankBranchType.US_ABA
                                                                        sDirectDebitCollection = "USABA"
                                                                    Case Else
                                                                        AddToErrorArray("BENBANKID_BRANCH", LRS(15161, Trim(Str(oPayment.BANK_BranchType)), Nothing, Nothing), "1")
                                                                End Select
                                                                ' An empty branch number logs error 30011 unless
                                                                ' control is NoControl. The Id is still written,
                                                                ' holding only the prefix.
                                                                If EmptyString(oPayment.BANK_BranchNo) Then
                                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                        AddToErrorArray("BENBANKID_BRANCH", LRS(30011, oPayment.BANK_BranchNo, Nothing, Nothing), "1")
                                                                    End If
                                                                End If
                                                                xTW.WriteStartElement("Id")
                                                                xTW.WriteString(sDirectDebitCollection & oPayment.BANK_BranchNo)
                                                                xTW.WriteEndElement() '"Id")
                                                                xTW.WriteEndElement() '"ClrSysMmbId")
                                                            End If
                                                            xTW.WriteEndElement() 'End CmbndId
                                                        End If
                                                    End If
                                                Else
                                                    ' Payment types other than SEPA and international
                                                    ' add a trimmed BIC only when one is present.
                                                    If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                        If Not bCdtrAgtOpen Then
                                                            xTW.WriteStartElement("CdtrAgt")
                                                            xTW.WriteStartElement("FinInstnId")
                                                            bCdtrAgtOpen = True
                                                        End If
                                                        xTW.WriteStartElement("BIC")
                                                        xTW.WriteString(Trim$(oPayment.BANK_SWIFTCode))
                                                        xTW.WriteEndElement() ' End BIC
                                                    End If
                                                End If
                                                ' A bank name opens the agent elements if no branch
                                                ' above did, so a payment with only a bank name
                                                ' still gets CdtrAgt.
                                                If Not EmptyString(oPayment.BANK_Name) Then
                                                    If Not bCdtrAgtOpen Then
                                                        xTW.WriteStartElement("CdtrAgt")
                                                        xTW.WriteStartElement("FinInstnId")
                                                        bCdtrAgtOpen = True
                                                    End If
                                                    xTW.WriteStartElement("Nm")
                                                    xTW.WriteString(ValidateISO20022Characters(Trim$(oPayment.BANK_Name), "BENEFICIARYBANKADDRESS1"))
                                                    xTW.WriteEndElement()
                                                    sDirectDebitCollection = ""
                                                    ' The three address lines are joined only to test
                                                    ' whether any address exists. PstlAdr is written
                                                    ' only when there is both an address and a country
                                                    ' code, after RearrangeBankAddress has run, and it
                                                    ' holds just Ctry.
                                                    sDirectDebitCollection = Trim$(oPayment.BANK_Adr1) & " " & Trim$(oPayment.BANK_Adr2) & " " & Trim$(oPayment.BANK_Adr3)

                                                    If Not EmptyString(sDirectDebitCollection) And Not EmptyString(oPayment.BANK_CountryCode) Then
                                                        'Try to rearrange
                                                        RearrangeBankAddress(oPayment, True, False)
                                                        xTW.WriteStartElement("PstlAdr")

                                                        If Not EmptyString(oPayment.BANK_CountryCode) Then
                                                            xTW.WriteStartElement("Ctry")
                                                            xTW.WriteString(oPayment.BANK_CountryCode)
                                                            xTW.WriteEndElement() 'End Ctry")
                                                        End If
                                                        xTW.WriteEndElement() 'End of PstlAdr")
                                                    End If
                                                End If
                                                ' Closes exactly the two elements opened above, as
                                                ' recorded in bCdtrAgtOpen.
                                                If bCdtrAgtOpen Then
                                                    xTW.WriteEndElement() 'End FinInstnId")
                                                    xTW.WriteEndElement() 'End CdtrAgt")
                                                End If
                                            End If

                                            ' Cdtr
                                            '--------------------------
                                            If Not EmptyString(oPayment.E_Name) Or Not EmptyString(oPayment.E_OrgNo) Then
                                                ' Cdtr is written when there is a creditor name or
                                                ' an organisation number. bPayerAddress decides
                                                ' whether a PstlAdr may follow.
                                                bPayerAddress = True

                                                ' A missing or non-two-letter country code is
                                                ' handled by control level. Under TightControl it
                                                ' logs 15149 and drops the address. Otherwise a
                                                ' non-international payment takes the country from
                                                ' the debtor BIC (positions 5 and 6) and stores it
                                                ' on the payment. An international payment drops the
                                                ' address instead, logging 15149 under
                                                ' NormalControl.
                                                If EmptyString(oPayment.E_CountryCode) Or Not Len(oPayment.E_CountryCode) = 2 Then
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        AddToErrorArray("E_COUNTRYCODE", LRS(15149, oPayment.E_Name, Nothing, Nothing), "1")
                                                        bPayerAddress = False
                                                    Else
                                                        If oPayment.PayType <> "I" Then
                                                            oPayment.E_CountryCode = Mid$(sSWIFTAddress, 5, 2)
                                                        Else
                                                            bPayerAddress = False
                                                            If eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                AddToErrorArray("E_COUNTRYCODE", LRS(15149, oPayment.E_Name, Nothing, Nothing), "1")
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                xTW.WriteStartElement("Cdtr")
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    xTW.WriteStartElement("Nm")
                                                    xTW.WriteString(ValidateISO20022Characters(oPayment.E_Name, "BENEFICIARYADDRESS1"))
                                                    xTW.WriteEndElement()
                                                End If

                                                ' PstlAdr is written only when at least one of Adr1,
                                                ' Adr2, Adr3 or Zip has text.
                                                If Not EmptyString(oPayment.E_Adr1 & oPayment.E_Adr2 & oPayment.E_Adr3 & oPayment.E_Zip) And bPayerAddress Then
                                                    nNumberOfElements = 0

                                                    xTW.WriteStartElement("PstlAdr")

                                                    If Not EmptyString(oPayment.E_Adr1) Then
                                                        nNumberOfElements = nNumberOfElements + 1
                                                        xTW.WriteStartElement("AdrLine")
                                                        xTW.WriteString(ValidateISO20022Characters(oPayment.E_Adr1, "BENEFICIARYADDRESS2"))
                                                        xTW.WriteEndElement() 'End AdrLine")
                                                    End If

                                                    If Not EmptyString(oPayment.E_Adr2) Then
                                                        nNumberOfElements = nNumberOfElements + 1
                                                        xTW.WriteStartElement("AdrLine")
                                                        xTW.WriteString(ValidateISO20022Characters(oPayment.E_Adr2, "BENEFICIARYADDRESS3"))
                                                        xTW.WriteEndElement() 'End AdrLine")
                                                    End If
                                                    ' At most two AdrLine elements are written, so Adr3
                                                    ' goes out only when Adr1 or Adr2 was empty. With
                                                    ' all three filled, Adr3 is dropped and error 15150
                                                    ' is logged unless control is NoControl.
                                                    If Not EmptyString(oPayment.E_Adr3) Then
                                                        If nNumberOfElements < 2 Then
                                                            xTW.WriteStartElement("AdrLine")
                                                            xTW.WriteString(ValidateISO20022Characters(oPayment.E_Adr3, "BENEFICIARYADDRESS4"))
                                                            xTW.WriteEndElement() 'End AdrLine")
                                                        Else
                                                            If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                AddToErrorArray("BENEFICIARYADDRESS4", LRS(15150, oPayment.E_Name, Nothing, Nothing), "1")
                                                            End If
                                                        End If
                                                    End If
                                                    If Not EmptyString(oPayment.E_Zip) Then
                                                        xTW.WriteStartElement("PstCd")
                                                        xTW.WriteString(oPayment.E_Zip)
                                                        xTW.WriteEndElement() 'End PstCd")
                                                    End If
                                                    If Not EmptyString(oPayment.E_City) Then
                                                        xTW.WriteStartElement("TwnNm")
                                                        xTW.WriteString(ValidateISO20022Characters(oPayment.E_City, ""))
                                                        xTW.WriteEndElement() 'End TwnNm")
                                                    End If

                                                    If Not EmptyString(oPayment.E_CountryCode) Then
                                                        xTW.WriteStartElement("Ctry")
                                                        xTW.WriteString(oPayment.E_CountryCode)
                                                        xTW.WriteEndElement() 'End Ctry")
                                                    End If

                                                    xTW.WriteEndElement() 'End PstlAdr")
                                                End If

                                                xTW.WriteEndElement() 'End Cdtr")
                                            End If

                                            ' CdtrAcct
                                            If Not EmptyString(oPayment.E_Account) Then
                                                ' Swedish accounts: Bankgiro, Plusgiro or bank account
                                                If oPayment.PayType <> "I" And eCountryName = BabelFiles.CountryName.Sweden Then
                                                    ' Swedish non-international accounts that are not
                                                    ' IBANs get an account type and a branch number.
                                                    ' These come from BANK_SWIFTCode or, without one,
                                                    ' from the account length.
                                                    sDummy = oPayment.E_Account
                                                    If Not IsIBANNumber(sDummy, False, False, "") Then
                                                        sDummy = oPayment.BANK_SWIFTCode
                                                        If Not EmptyString(sDummy) Then

                                                            ' The literal BANKGIRO marks a Bankgiro account,
                                                            ' whose first four characters become BANK_BranchNo.
                                                            ' The second literal marks a PlusGiro account. Any
                                                            ' other code is treated as a bank account, again
                                                            ' with the first four characters as branch.
                                                            Select Case oPayment.BANK_SWIFTCode
                                                                Case "BANKGIRO"
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                                    oPayment.BANK_BranchNo = Left$(oPayment.E_Account, 4)

                                                                Case "NDEASESS"
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro
                                                                    oPayment.E_Account = Trim$(oPayment.E_Account)

                                                                Case Else
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                                                    oPayment.E_Account = Trim$(oPayment.E_Account)
                                                                    ' Expects the first 4 in the account to be BankId
                                                                    oPayment.BANK_BranchNo = Left$(oPayment.E_Account, 4)
                                                            End Select

                                                        Else
                                                            oPayment.E_Account = Trim$(oPayment.E_Account)
                                                            ' Without a code, the trimmed length decides. Seven
                                                            ' or 8 characters clear BANK_BranchNo, and 11 to 16
                                                            ' take the first four characters as branch. Any
                                                            ' other length logs error 35024 unless control is
                                                            ' NoControl.
                                                            Select Case Len(oPayment.E_Account)
                                                                Case 7, 8
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                                    oPayment.BANK_BranchNo = ""

                                                                Case 11 To 16
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                                                    ' Expects the first 4 in the account to be BankId
                                                                    oPayment.BANK_BranchNo = Left$(oPayment.E_Account, 4)

                                                                Case Else
                                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                        AddToErrorArray("E_Account", LRS(35024, oPayment.E_Account, Nothing, Nothing), "0")
                                                                    Else
                                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                                    End If
                                                            End Select
                                                            oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro

                                                        End If
                                                    End If
                                                End If

                                                ' SEPA payments, and payments from Finnish, Latvian
                                                ' or Lithuanian debtor banks, always send the
                                                ' creditor account as IBAN. They log error 15151
                                                ' when IsIBANNumber does not return TristateTrue.
                                                ' For all other payments, TristateFalse means BBAN
                                                ' and any other result means IBAN.
                                                bDomesticPayment = False
                                                bIBANPayment = False
                                                sDirectDebitCollection = ""
                                                If IsSEPAPayment(oPayment, sSWIFTAddress, True, False) Or eCountryName = BabelFiles.CountryName.Finland Or eCountryName = BabelFiles.CountryName.Latvia Or eCountryName = BabelFiles.CountryName.Lithuania Then
                                                    If Not (IsIBANNumber(oPayment.E_Account, True, False, sDirectDebitCollection) = Scripting.Tristate.TristateTrue) Then
                                                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                            AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account, Nothing, Nothing), "1")
                                                        End If
                                                    End If
                                                    bIBANPayment = True
                                                Else
                                                    If IsIBANNumber(oPayment.E_Account, True, False, sDirectDebitCollection) = Scripting.Tristate.TristateFalse Then
                                                        bDomesticPayment = True
                                                    Else
                                                        bIBANPayment = True
                                                    End If
                                                End If

                                                xTW.WriteStartElement("CdtrAcct")
                                                xTW.WriteStartElement("Id")

                                                If bIBANPayment Then
                                                    xTW.WriteStartElement("IBAN")
                                                    xTW.WriteString(Trim$(oPayment.E_Account))
                                                    xTW.WriteEndElement()
                                                ElseIf bDomesticPayment Then
                                                    xTW.WriteStartElement("BBAN")
                                                    xTW.WriteString(Trim$(oPayment.E_Account))
                                                    xTW.WriteEndElement()
                                                End If

                                                ' For a Bankgiro account, PrtryAcct drops the first
                                                ' four characters, so 12345678 gives 5678. A
                                                ' PlusGiro account is sent whole.
                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                    xTW.WriteStartElement("PrtryAcct") 'Class:Cash Account by Proprietary  ID
                                                    xTW.WriteStartElement("Id")
                                                    xTW.WriteString(Mid(Trim$(oPayment.E_Account), 5))
                                                    xTW.WriteEndElement() 'End Id")
                                                    xTW.WriteEndElement() 'End PrtryAcct")
                                                ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                    xTW.WriteStartElement("PrtryAcct") 'Class:Cash Account by Proprietary  ID
                                                    xTW.WriteStartElement("Id")
                                                    xTW.WriteString(Trim$(oPayment.E_Account))
                                                    xTW.WriteEndElement() 'End Id")
                                                    xTW.WriteEndElement() 'End PrtryAcct")
                                                End If
                                                xTW.WriteEndElement() ' Id
                                                xTW.WriteEndElement() ' CdtrAcct
                                            End If

                                            If eCountryName = BabelFiles.CountryName.Sweden Then
                                                ' Swedish bank accounts on domestic payments
                                                ' (PayType D) get the instruction code TELB.
                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount And oPayment.PayType = "D" Then
                                                    xTW.WriteStartElement("InstrForCdtrAgt")
                                                    xTW.WriteStartElement("Cd")
                                                    xTW.WriteString("TELB")
                                                    xTW.WriteEndElement() ' Cd
                                                    xTW.WriteEndElement() ' InstrForCdtrAgt
                                                End If
                                            End If

                                            ' Narrative to Creditor
                                            '----------------------
                                            If Not EmptyString(oPayment.Text_E_Statement) And oPayment.PayType <> "I" Then
                                                ' Purp carries the statement text for
                                                ' non-international payments, cut by debtor country.
                                                ' Norway gets 35 characters, Swedish bank accounts
                                                ' 12, and Danish domestic payments 20. All other
                                                ' cases write no Purp.
                                                If eCountryName = BabelFiles.CountryName.Norway Then
                                                    xTW.WriteStartElement("Purp")
                                                    xTW.WriteStartElement("Prtry")
                                                    xTW.WriteString(ValidateISO20022Characters(Left$(oPayment.Text_E_Statement, 35), ""))
                                                    xTW.WriteEndElement() ' End Prtry")
                                                    xTW.WriteEndElement() ' End Purp")
                                                ElseIf eCountryName = BabelFiles.CountryName.Sweden Then
                                                    If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                        xTW.WriteStartElement("Purp")
                                                        xTW.WriteStartElement("Prtry")
                                                        xTW.WriteString(ValidateISO20022Characters(Left$(oPayment.Text_E_Statement, 12), ""))
                                                        xTW.WriteEndElement() ' End Prtry")
                                                        xTW.WriteEndElement() ' End Purp")
                                                    End If
                                                ElseIf eCountryName = BabelFiles.CountryName.Denmark And oPayment.PayType = "D" Then
                                                    xTW.WriteStartElement("Purp")
                                                    xTW.WriteStartElement("Prtry")
                                                    xTW.WriteString(ValidateISO20022Characters(Left$(oPayment.Text_E_Statement, 20), ""))
                                                    xTW.WriteEndElement() ' End Prtry")
                                                    xTW.WriteEndElement() ' End Purp")
                                                End If
                                            End If

                                            ' Regulatory reporting
                                            ' =======================
                                            If oPayment.PayType = "I" Then
                                                ' Regulatory reporting applies only to international
                                                ' payments from Norwegian, Swedish, Estonian or
                                                ' Latvian debtor banks.
                                                If eCountryName = BabelFiles.CountryName.Norway Or eCountryName = BabelFiles.CountryName.Sweden Or eCountryName = BabelFiles.CountryName.Estonia Or eCountryName = BabelFiles.CountryName.Latvia Then

                                                    bFoundStateBankCode = False
                                                    ' The first invoice with a code or a text supplies
                                                    ' the values, and later invoices are not read.
                                                    For Each oInvoice In oPayment.Invoices
                                                        If Not EmptyString(oInvoice.STATEBANK_Code) Then
                                                            sStateBankCode = Trim$(oInvoice.STATEBANK_Code)
                                                            bFoundStateBankCode = True
                                                        End If
                                                        If Not EmptyString(oInvoice.STATEBANK_Text) Then
                                                            sStateBankText = Trim$(oInvoice.STATEBANK_Text)
                                                            bFoundStateBankCode = True
                                                        End If

                                                        If bFoundStateBankCode Then
                                                            Exit For
                                                        End If
                                                    Next oInvoice

                                                    ' When no invoice has values, the file setup's
                                                    ' CodeNB and ExplanationNB are used. The setup
                                                    ' values are taken only when the explanation is
                                                    ' non-empty and CodeNB is not -1. Otherwise both
                                                    ' values stay empty and no RgltryRptg is written.
                                                    If Not bFoundStateBankCode Then
                                                        If Not bDefaultStateBankRead Then
                                                            'Only the first time
                                                            If oPayment.VB_ProfileInUse Then
                                                                ' The file setup is looked up by using iVB_Format_ID
                                                                ' as its index in FileSetups.
                                                                If Not EmptyString(oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB) Then
                                                                    If Not (oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB = -1) Then
                                                                        sDefaultStateBankCode = CStr(oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB)
                                                                        sDefaultStateBankText = oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB
                                                                        bDefaultStateBankRead = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                        sStateBankCode = sDefaultStateBankCode
                                                        sStateBankText = sDefaultStateBankText
                                                    End If

                                                    If Not EmptyString(sStateBankCode) Or Not EmptyString(sStateBankText) Then
                                                        xTW.WriteStartElement("RgltryRptg")
                                                        xTW.WriteStartElement("RgltryDtls")
                                                        'Code
                                                        If Not EmptyString(sStateBankCode) Then
                                                            xTW.WriteStartElement("Cd")
                                                            xTW.WriteString(Trim$(sStateBankCode))
                                                            xTW.WriteEndElement() '"Cd")
                                                        End If
                                                        'Inf
                                                        If Not EmptyString(sStateBankText) Then
                                                            xTW.WriteStartElement("Inf")
                                                            ' Inf is cut to 35 characters before character
                                                            ' validation and trimmed afterwards.
                                                            xTW.WriteString(Trim$(ValidateISO20022Characters(Left$(sStateBankText, 35), "INVOICE_STATEBANK_TEXT")))
                                                            xTW.WriteEndElement() '"Inf")
                                                        End If

                                                        xTW.WriteEndElement() '"RgltryDtls")
                                                        xTW.WriteEndElement() '"RgltryRptg")
                                                    End If
                                                End If
                                            End If

                                            ' Remittance information
                                            If CDbl(oPayment.PayCode) > 299 And CDbl(oPayment.PayCode) < 304 Then
                                                ' PayCode 300 to 303 means structured remittance,
                                                ' and Finland adds unstructured text as well. All
                                                ' other codes send unstructured text only.
                                                bAddStructuredRemittance = True
                                                If eCountryName = BabelFiles.CountryName.Finland Then
                                                    bAddUnstructuredRemittance = True
                                                Else
                                                    bAddUnstructuredRemittance = False
                                                End If
                                            Else
                                                bAddUnstructuredRemittance = True
                                                bAddStructuredRemittance = False
                                            End If

                                            ' Every path above sets at least one of the two flags,
                                            ' so RmtInf is always opened here and closed after the
                                            ' structured part.
                                            If bAddStructuredRemittance Or bAddUnstructuredRemittance Then
                                                xTW.WriteStartElement("RmtInf")
                                            End If

                                            sRemittanceText = ""

                                            ' Unstructured text
                                            '------------------
                                            If bAddUnstructuredRemittance Then

                                                ' With several invoices, each freetext with Index 1
                                                ' is preceded by a space and message 35002, built
                                                ' from that invoice's amount with a comma as decimal
                                                ' separator. This marks where each invoice's text
                                                ' starts, and LTrim then removes the first leading
                                                ' space. With a single invoice the texts are simply
                                                ' joined.
                                                If oPayment.Invoices.Count > 1 Then
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            If oFreetext.Index = 1 Then
                                                                sRemittanceText = sRemittanceText & " " & LRS(35002, ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ","), Nothing, Nothing) & oFreetext.Text
                                                            Else
                                                                sRemittanceText = sRemittanceText & oFreetext.Text
                                                            End If
                                                        Next oFreetext
                                                    Next oInvoice
                                                    sRemittanceText = LTrim$(sRemittanceText)
                                                Else
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sRemittanceText = sRemittanceText & oFreetext.Text
                                                        Next
                                                    Next
                                                End If
                                                sRemittanceText = Trim$(sRemittanceText)

                                                ' The text limit depends on payment type and debtor
                                                ' country. International payments share 140
                                                ' characters with the EndToEndId, so a 21-character
                                                ' id leaves 119. For Sweden and Norway only domestic
                                                ' payments (PayType D) may carry text. Danish
                                                ' payments get 1400 characters with a creditor
                                                ' account and 140 without.
                                                If oPayment.PayType = "I" Then
                                                    nLength = 140 - Len(sEndToEndId)
                                                Else
                                                    Select Case eCountryName

                                                        Case BabelFiles.CountryName.Sweden
                                                            If oPayment.PayType <> "D" Then
                                                                nLength = 0
                                                            ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                                nLength = 11
                                                            Else
                                                                nLength = 350
                                                            End If
                                                        Case BabelFiles.CountryName.Finland
                                                            nLength = 140
                                                        Case BabelFiles.CountryName.Norway
                                                            If oPayment.PayType <> "D" Then
                                                                nLength = 0
                                                            Else
                                                                nLength = 350
                                                            End If
                                                        Case BabelFiles.CountryName.Denmark
                                                            If Not EmptyString(oPayment.E_Account) Then
                                                                nLength = 1400
                                                            Else
                                                                nLength = 140
                                                            End If
                                                        Case BabelFiles.CountryName.Estonia, BabelFiles.CountryName.Latvia, BabelFiles.CountryName.Lithuania
                                                            nLength = 140
                                                    End Select
                                                End If

                                                ' Characters are validated before the length test,
                                                ' so the limit applies to the validated text.
                                                sRemittanceText = ValidateISO20022Characters(sRemittanceText, "INFOTOBENEFICIARY")

                                                ' Text that is too long is reported under
                                                ' TightControl, cut under NormalControl and left
                                                ' whole under NoControl. A Swedish bank-account
                                                ' limit of 11 cuts "Invoice 12345 paid" to "Invoice
                                                ' 123". A limit of 0 cuts everything, so no Ustrd
                                                ' follows.
                                                If Len(sRemittanceText) > nLength Then
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        AddToErrorArray("INFOTOBENEFICIARY", LRS(15153, nLength.ToString, Len(sRemittanceText).ToString, oPayment.E_Name), "1")
                                                    ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                        sRemittanceText = Left$(sRemittanceText, nLength)
                                                    End If
                                                End If

                                                ' Write to XML
                                                If eCountryName = BabelFiles.CountryName.Sweden Then
                                                    ' The text is split into Ustrd chunks of 50
                                                    ' characters for Sweden and 140 elsewhere. For
                                                    ' example, 120 Swedish characters give chunks of 50,
                                                    ' 50 and 20.
                                                    nLineLength = 50
                                                Else
                                                    nLineLength = 140
                                                End If

                                                Do While Len(sRemittanceText) > 0
                                                    xTW.WriteStartElement("Ustrd")
                                                    xTW.WriteString(Left$(sRemittanceText, nLineLength))
                                                    xTW.WriteEndElement() '"Ustrd")
                                                    sRemittanceText = Mid$(sRemittanceText, nLineLength + 1)
                                                Loop
                                            End If

                                            If bAddStructuredRemittance Then
                                                ' Structured info
                                                '----------------
                                                nMaxNoOfStructuredRemittance = 9999
                                                ' nMaxNoOfStructuredRemittance caps the invoice
                                                ' count and nMaxLenghtRefInfo caps the RfrdDocNb
                                                ' length. The values 9999 and 35 hold unless the
                                                ' debtor country lowers them: Swedish Bankgiro
                                                ' allows 15 invoices with 25-character numbers, and
                                                ' PlusGiro allows 300.
                                                nMaxLenghtRefInfo = 35
                                                Select Case eCountryName
                                                    Case BabelFiles.CountryName.Sweden
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                            nMaxNoOfStructuredRemittance = 15
                                                            nMaxLenghtRefInfo = 25
                                                        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                            nMaxNoOfStructuredRemittance = 300
                                                        End If
                                                    Case BabelFiles.CountryName.Finland
                                                        If bSEPAPayment Then
                                                            nMaxNoOfStructuredRemittance = 9
                                                        ElseIf oPayment.PayType <> "I" And oPayment.PayType <> "D" Then
                                                            nMaxNoOfStructuredRemittance = 1
                                                        Else
                                                            If EmptyString(oPayment.E_Account) Then
                                                                nMaxNoOfStructuredRemittance = 1
                                                            End If
                                                        End If
                                                    Case BabelFiles.CountryName.Norway
                                                    Case BabelFiles.CountryName.Denmark
                                                        nMaxNoOfStructuredRemittance = 1
                                                    Case BabelFiles.CountryName.Estonia, BabelFiles.CountryName.Latvia, BabelFiles.CountryName.Lithuania
                                                        nMaxNoOfStructuredRemittance = 1
                                                End Select
                                                ' Too many invoices log error 15152 unless control
                                                ' is NoControl. All invoices are still written.
                                                If oPayment.Invoices.Count > nMaxNoOfStructuredRemittance Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("INFOTOBENEFICIARY", LRS(15152, oPayment.E_Name, CStr(nMaxNoOfStructuredRemittance), Nothing), "1")
                                                    End If
                                                End If

                                                For Each oInvoice In oPayment.Invoices
                                                    ' Do not export if amount is zero, except for bankgiro and plusgiro
                                                    bExportInvoice = True
                                                    ' Zero-amount invoices are skipped, except on
                                                    ' Bankgiro and PlusGiro accounts.
                                                    If oInvoice.MON_InvoiceAmount <> 0 Then
                                                        bExportInvoice = True
                                                    Else
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Or oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                            bExportInvoice = True
                                                        Else
                                                            bExportInvoice = False
                                                        End If
                                                    End If

                                                    If bExportInvoice Then

                                                        xTW.WriteStartElement("Strd")

                                                        ' A creditor reference replaces the invoice number
                                                        ' only under three conditions: the payment is not
                                                        ' international, the debtor bank is outside Denmark
                                                        ' and the Baltic countries, and the invoice has a
                                                        ' Unique_Id. In every other case RfrdDocInf with the
                                                        ' invoice number is written.
                                                        If oPayment.PayType = "I" Or eCountryName = BabelFiles.CountryName.Denmark Or IsBaltic(eCountryName) Then
                                                            bIncludeUnique = False
                                                        Else
                                                            If EmptyString(oInvoice.Unique_Id) = False Then
                                                                bIncludeUnique = True
                                                            Else
                                                                bIncludeUnique = False
                                                            End If
                                                        End If

                                                        If Not bIncludeUnique Then
                                                            xTW.WriteStartElement("RfrdDocInf")
                                                            xTW.WriteStartElement("RfrdDocTp")
                                                            xTW.WriteStartElement("Cd")
                                                            ' The tiny negative threshold treats zero and
                                                            ' rounding noise as an invoice (CINV). Only clearly
                                                            ' negative amounts become credit notes (CREN).
                                                            ' RfrdDocNb is the invoice number cut to
                                                            ' nMaxLenghtRefInfo.
                                                            If oInvoice.MON_InvoiceAmount > -0.0000000001 Then
                                                                xTW.WriteString("CINV")
                                                            Else
                                                                xTW.WriteString("CREN")
                                                            End If
                                                            xTW.WriteEndElement() '"Cd")
                                                            xTW.WriteEndElement() '"RfrdDocTp")
                                                            xTW.WriteStartElement("RfrdDocNb")
                                                            xTW.WriteString(Left$(oInvoice.InvoiceNo, nMaxLenghtRefInfo))
                                                            xTW.WriteEndElement() '"RfrdDocNb")
                                                            xTW.WriteEndElement() '"RfrdDocInf")
                                                        End If

                                                        'line with invoice date
                                                        '-----------------------
                                                        If Not (eCountryName = BabelFiles.CountryName.Sweden) Then
                                                            ' Invoice dates are left out for Swedish debtor
                                                            ' banks.
                                                            If Not EmptyString(oInvoice.InvoiceDate) Then
                                                                xTW.WriteStartElement("RfrdDocRltdDt")
                                                                ' A value starting with 200 to 203 is taken as
                                                                ' year-first and passed to FormatISO20022Date.
                                                                ' Anything else is read as day-first, with the last
                                                                ' four characters as the year. A 10-character value
                                                                ' in the form dd.MM.yyyy takes the month from
                                                                ' positions 4 and 5; a shorter one such as ddMMyyyy
                                                                ' takes it from positions 3 and 4.
                                                                If Left$(oInvoice.InvoiceDate, 3) = "200" Or Left$(oInvoice.InvoiceDate, 3) = "201" Or Left$(oInvoice.InvoiceDate, 3) = "202" Or Left$(oInvoice.InvoiceDate, 3) = "203" Then
                                                                    xTW.WriteString(FormatISO20022Date(oInvoice.InvoiceDate))
                                                                Else
                                                                    sDirectDebitCollection = oInvoice.InvoiceDate
                                                                    If sDirectDebitCollection.Length = 10 Then
                                                                        xTW.WriteString(Right(sDirectDebitCollection, 4) & "-" & Mid(sDirectDebitCollection, 4, 2) & "-" & Left$(sDirectDebitCollection, 2))
                                                                    Else
                                                                        xTW.WriteString(Right(sDirectDebitCollection, 4) & "-" & Mid(sDirectDebitCollection, 3, 2) & "-" & Left$(sDirectDebitCollection, 2))
                                                                    End If
                                                                End If
                                                                xTW.WriteEndElement() '"RfrdDocRltdDt")
                                                            End If
                                                        End If

                                                        'line with amount
                                                        '----------------
                                                        xTW.WriteStartElement("RfrdDocAmt")
                                                        ' Negative amounts go out as CdtNoteAmt. The
                                                        ' currency is sInvoiceCurrency, set in the Amt block
                                                        ' of this payment.
                                                        If oInvoice.MON_InvoiceAmount > -0.0000000001 Then
                                                            xTW.WriteStartElement("RmtdAmt")
                                                        Else
                                                            xTW.WriteStartElement("CdtNoteAmt")
                                                        End If
                                                        xTW.WriteStartAttribute("Ccy")
                                                        xTW.WriteValue(sInvoiceCurrency)
                                                        xTW.WriteEndAttribute()
                                                        xTW.WriteString(ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", "."))
                                                        xTW.WriteEndElement() '"RmtdAmt")
                                                        xTW.WriteEndElement() '"RfrdDocAmt")

                                                        'reference (KID/OCR) from Unique_Id
                                                        '-----------------------------------------------------------
                                                        If bIncludeUnique Then
                                                            ' Reference length limits are 25 for Swedish
                                                            ' Bankgiro and for Norway, 20 for Finland and 35
                                                            ' otherwise. A longer Unique_Id logs error 15163
                                                            ' only under TightControl. The trimmed Unique_Id is
                                                            ' always written whole as a reference of type SCOR.
                                                            nLength = 35
                                                            Select Case eCountryName
                                                                Case BabelFiles.CountryName.Sweden
                                                                    If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                        nLength = 25
                                                                    End If
                                                                Case BabelFiles.CountryName.Finland
                                                                    nLength = 20
                                                                Case BabelFiles.CountryName.Norway
                                                                    nLength = 25
                                                                Case Else
                                                                    nLength = 35
                                                            End Select
                                                            If Len(oInvoice.Unique_Id) > nLength Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    AddToErrorArray("INFOTOBENEFICIARY", LRS(15163, nLength.ToString, oInvoice.Unique_Id, oPayment.E_Name), "1")
                                                                End If
                                                            End If

                                                            xTW.WriteStartElement("CdtrRefInf")
                                                            xTW.WriteStartElement("CdtrRefTp")
                                                            xTW.WriteStartElement("Cd")
                                                            xTW.WriteString("SCOR")
                                                            xTW.WriteEndElement() '"Cd")
                                                            xTW.WriteEndElement() '"CdtrRefTp")
                                                            xTW.WriteStartElement("CdtrRef")
                                                            xTW.WriteString(Trim$(oInvoice.Unique_Id))
                                                            xTW.WriteEndElement() '"CdtrRef")
                                                            xTW.WriteEndElement() '"CdtrRefInf")
                                                        End If
                                                        xTW.WriteEndElement() '"Strd")
                                                    End If

                                                Next oInvoice
                                            End If

                                            If bAddStructuredRemittance Or bAddUnstructuredRemittance Then
                                                xTW.WriteEndElement() ' RmtInf
                                            End If

                                            xTW.WriteEndElement() ' CdtTrfTxInf
                                            ' Marking the payment Exported keeps it out of later
                                            ' passes and later calls, and counts towards
                                            ' AllPaymentsMarkedAsExported.
                                            oPayment.Exported = True
                                        End If

                                    Next oPayment

                                    ' The group marks are cleared before the next pass calls
                                    ' MarkIdenticalPayments again.
                                    oGroupPayments.RemoveSpecialMark()
                                    If oGroupPayments.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If
                                Next lCounter
                            End If
                        Next oBatch
                    End If
                Next oBabel

                ' The last PmtInf is still open. bAnyExported is True exactly when at least one
                ' PmtInf was opened, so this close always has a matching start.
                If bAnyExported Then
                    xTW.WriteEndElement() ' PmtInf
                End If

                xTW.Close()
            End Using

            ' The namespace is added as plain attributes after every element was created without
            ' one, so the in-memory tree stays namespace-free. This lets the unprefixed XPath
            ' below find GrpHdr. In the saved text, every element then reads as part of the
            ' pain.001.001.02 namespace.
            sNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02"
            sSchemaInstanceNamespace = "http://www.w3.org/2001/XMLSchema-instance"

            nDocument.SetAttribute("xmlns", sNamespace)
            nDocument.SetAttribute("xmlns:xsi", sSchemaInstanceNamespace)
            ' schemaLocation is created in the schema-instance namespace and pairs the message
            ' namespace with the file name pain.001.001.02.xsd.
            nDocument.SetAttribute("schemaLocation", sSchemaInstanceNamespace, "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02 pain.001.001.02.xsd")

            ' NbOfTxs and CtrlSum are inserted in front of Grpg, or of InitgPty if Grpg is
            ' missing, so they follow MsgId and CreDtTm. When nothing was exported there is no
            ' GrpHdr, and this step is skipped.
            nGrpHdr = xDoc.SelectSingleNode("/Document/pain.001.001.02/GrpHdr")
            nGrpHdrChild = xDoc.SelectSingleNode("/Document/pain.001.001.02/GrpHdr/Grpg")
            If nGrpHdrChild Is Nothing Then
                nGrpHdrChild = xDoc.SelectSingleNode("/Document/pain.001.001.02/GrpHdr/InitgPty")
            End If
            If Not nGrpHdr Is Nothing Then
                nChild = xDoc.CreateElement("NbOfTxs")
                nChild.InnerText = nTotal.ToString
                nGrpHdr.InsertBefore(nChild, nGrpHdrChild)

                nChild = xDoc.CreateElement("CtrlSum")
                nChild.InnerText = ConvertFromAmountToString(nTotalAmount, "", ".")
                nGrpHdr.InsertBefore(nChild, nGrpHdrChild)
            End If

            nGrpHdr = Nothing
            nGrpHdrChild = Nothing
            nChild = Nothing
            nRoot = Nothing
            nDocument = Nothing

            ' The document is saved even when it is empty and removed below. StreamWriter on a
            ' path overwrites any existing file, and its default UTF-8 encoding matches the
            ' declaration.
            Using outputFile As New StreamWriter(sFILE_Name)
                outputFile.Write(xDoc.OuterXml)
                outputFile.Close()
            End Using

            xDoc = Nothing

            ' An export with no qualifying payment leaves no file behind. DeleteFile is forced, so
            ' a read-only file is removed too.
            If Not bAnyExported Then
                ' Nothing exported, delete the file
                oFs = New Scripting.FileSystemObject
                oFs.DeleteFile(sFILE_Name, True)
            Else
                ' XSD Validation
                oFs = New Scripting.FileSystemObject
                ' RunTime() decides whether the schema is looked up in the Mapping subfolder or
                ' directly in the application folder. Validation runs only when the schema file
                ' exists and control is above NoControl, so the two special values that force
                ' NoControl skip it.
                If RunTime() Then
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.02_ValrobexeGateway.xsd") Then
                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                            XMLValidate(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.02_ValrobexeGateway.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02", sFILE_Name, False, Nothing)
                        End If
                    End If
                Else
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\pain.001.001.02_ValrobexeGateway.xsd") Then
                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                            XMLValidate(My.Application.Info.DirectoryPath & "\pain.001.001.02_ValrobexeGateway.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.02", sFILE_Name, False, Nothing)
                        End If
                    End If
                End If

                ' The results come from bValidationErrorExists, bValidationWarningExists and
                ' aValidationError, none of which is local. Errors or warnings end the export with
                ' message 35074 listing every collected line, again only when control is above
                ' NoControl.
                If bValidationErrorExists Then
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                        For Each sDirectDebitCollection In aValidationError
                            sTmp = sTmp & sDirectDebitCollection & vbCrLf
                        Next
                        Throw New System.Exception(LRS(35074, sTmp, Nothing, Nothing))
                    End If
                ElseIf bValidationWarningExists Then
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                        For Each sDirectDebitCollection In aValidationError
                            sTmp = sTmp & sDirectDebitCollection & vbCrLf
                        Next
                        Throw New System.Exception(LRS(35074, sTmp, Nothing, Nothing))
                    End If
                End If

            End If
            If Not oGroupPayments Is Nothing Then
                oGroupPayments = Nothing
            End If

        Catch ex As Exception

            If Not nGrpHdr Is Nothing Then
                nGrpHdr = Nothing
            End If
            If Not nGrpHdrChild Is Nothing Then
                nGrpHdrChild = Nothing
            End If
            If Not nChild Is Nothing Then
                nChild = Nothing
            End If
            If Not nDocument Is Nothing Then
                nDocument = Nothing
            End If
            If Not nRoot Is Nothing Then
                nRoot = Nothing
            End If
            If Not xDoc Is Nothing Then
                xDoc = Nothing
            End If
            If Not oGroupPayments Is Nothing Then
                oGroupPayments = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

            ' Every failure arrives here, including the Err.Raise calls and the validation
            ' exception. It is passed on with the function name in front of its message, so the
            ' caller never receives False from this function.
            Throw New System.Exception("Function: WriteISO_20022NordeaeGateway" & vbCrLf & ex.Message)

        Finally

            If Not nGrpHdr Is Nothing Then
                nGrpHdr = Nothing
            End If
            If Not nGrpHdrChild Is Nothing Then
                nGrpHdrChild = Nothing
            End If
            If Not nChild Is Nothing Then
                nChild = Nothing
            End If
            If Not nDocument Is Nothing Then
                nDocument = Nothing
            End If
            If Not nRoot Is Nothing Then
                nRoot = Nothing
            End If
            If Not xDoc Is Nothing Then
                xDoc = Nothing
            End If
            If Not oGroupPayments Is Nothing Then
                oGroupPayments = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when nothing was thrown, because the Catch block always throws again.
        WriteISO_20022NordeaeGateway = True

    End Function

End Module
