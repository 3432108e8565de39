Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Module WriteISO20022

    ''' <summary>
    ''' Writes every payment that is not yet exported and has a nonzero amount for iVB_Format_ID
    ''' into one pain.001.001.03 file at sFILE_Name. In multi-file mode, only payments for
    ''' sVB_ClientNo are included. GroupPayments groups the payments into PmtInf blocks. Each
    ''' written payment is marked Exported, and its references are stored in the database when the
    ''' profile saves data. Option Compare Text makes every string comparison here case-insensitive.
    ''' Problems are collected with AddToErrorArray and, under control, stop the export after
    ''' validation; some conditions stop it at once.
    ''' </summary>
    Public Function WriteISO_NordeaeGateway_Pain_001_001_03(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean
        ' The locals below live for the whole call, and many of them carry state from one payment
        ' to the next: the payer lookup results (name, company number, Division, BIC, currency and
        ' account country), eCountryName, the message reference, the GrpHdr and PmtInf flags and
        ' counters, and the cached regulatory code. A value that is not refreshed for a payment is
        ' simply reused from an earlier one, so moving or reordering the loops below can change
        ' what gets written.
        Dim xmlDocument As System.Xml.XmlDocument = Nothing
        Dim oXMLDeclaration As System.Xml.XmlDeclaration = Nothing
        ' oNode holds the Document root element. Its namespace attributes are set only after the
        ' writer has finished with the content.
        Dim oNode As System.Xml.XmlElement = Nothing
        ' xml_nodNew holds CstmrCdtTrfInitn, the element that the XmlWriter appends into.
        Dim xml_nodNew As System.Xml.XmlElement = Nothing
        ' xnErrElement carries only the NbOfTxs element, which is inserted into GrpHdr after all
        ' transactions have been counted.
        Dim xnErrElement As System.Xml.XmlElement = Nothing
        Dim xmlBabelRoot As System.Xml.XmlElement = Nothing
        Dim xmlE_elmGrpHdr As System.Xml.XmlElement = Nothing
        ' One GroupPayments instance serves every batch of every BabelFile. Its Batch property is
        ' reassigned before each grouping pass, so it never holds state across batches that the
        ' code here relies on.
        Dim oGroupPayment As GroupPayments = Nothing
        ' oFs is created when needed, for the debtor-id mapping file and for the final delete and
        ' XSD checks, and is dropped again after use.
        Dim oFs As Scripting.FileSystemObject = Nothing
        ' sClientAccount holds the country code of the matched debtor account. It feeds the
        ' RgltryRptg country and is cleared at every payer lookup.
        Dim sClientAccount As String = ""
        ' eCountryName is set only from the debtor BIC inside the profile check below. Until then
        ' it holds the enum's default value, and after that it keeps the last value from one
        ' payment to the next.
        Dim eCountryName As BabelFiles.CountryName
        Dim bUseSQLServer As Boolean
        Dim iCompany_ID As Integer
        ' sContinuousNumber holds the PmtInfId of the PmtInf that is currently open, so every
        ' payment written into that block is stored with the same id in the database.
        Dim sContinuousNumber As String = ""
        Dim oXMLNodes As System.Xml.XmlNodeList = Nothing
        Dim sNamespace As String
        Dim sSchemaLocation As String
        ' lCounter caps the number of grouping passes per batch at the number of payments in that
        ' batch.
        Dim lCounter As Long = 0
        ' lOrgNo is reused as a plain loop counter, both for the list of debtor ids and for the
        ' two creditor address lines.
        Dim lOrgNo As Long = 0
        ' bCreditTransfer stays False until the first PmtInf of the call is opened, and it never
        ' becomes False again. It tells whether an open PmtInf must be closed before the next one
        ' starts.
        Dim bCreditTransfer As Boolean = False
        ' bNewBatch is set at the start of each grouping pass and cleared as soon as that pass has
        ' opened its PmtInf.
        Dim bNewBatch As Boolean = False
        Dim bAddPayments As Boolean = False
        Dim sOldAccount As String = ""
        Dim sBankCurrency As String = ""
        ' These three flags are filled by the same eligibility test at three levels: BabelFile,
        ' batch and payment.
        Dim bExportoBabel As Boolean
        Dim bExportBatch As Boolean
        Dim bExportPayment As Boolean
        Dim bOKToExport As Boolean
        ' bExportContent turns True as soon as one payment is accepted for writing. It decides
        ' whether the last PmtInf is closed and whether the saved file is kept or deleted.
        Dim bExportContent As Boolean = False
        ' bGrpHdrWritten makes sure GrpHdr is written exactly once per call, from the first
        ' accepted payment.
        Dim bGrpHdrWritten As Boolean = False
        Dim sTmp As String = ""
        Dim bPstlAdrStarted As Boolean = False
        ' iError has two uses: the return value of IsIBANNumber, and the severity passed to
        ' AddToErrorArray, where the code labels 1 as a warning and also passes 0. Each use
        ' assigns it just before reading it, so neither meaning leaks into the other.
        Dim iError As Integer = -1
        ' nNoOfPayments counts CdtTrfTxInf elements and becomes NbOfTxs. nNoMerged adds up the
        ' amounts that were written as InstdAmt.
        Dim nNoOfPayments As Double = 0
        Dim nNoMerged As Double = 0
        ' sMessageReference is fixed when GrpHdr is written. It is then reused in every generated
        ' PmtInfId and EndToEndId and in the database update, so all of them share the same
        ' prefix.
        Dim sMessageReference As String = ""
        Dim sNewClientName As String = ""
        Dim sNewCompanyNo As String = ""
        Dim sNewDivision As String = ""
        ' This flag is set the first time any client is visited during a payer lookup and is never
        ' reset within the call. Later lookups that find no match therefore clear the payer name
        ' instead of falling back to the profile's company.
        Dim bUseVismaIntegrator As Boolean = False
        ' lNoOfTransactions counts accepted payments within the current grouping pass and restarts
        ' at 0 in each pass. lNoOfPayments counts PmtInf blocks across the whole call.
        Dim lNoOfTransactions As Long = 0
        Dim lNoOfPayments As Long = 0
        Dim bChangedName As Boolean = False
        ' sBIC is the debtor bank's BIC from the matched account. It decides eCountryName and SEPA
        ' status, fills DbtrAgt, and supplies derived country codes.
        Dim sBIC As String = ""
        Dim bIsSEPAPayment As Boolean = False
        Dim bShowCheque As Boolean = True
        Dim bIsSEPA As Boolean = False
        Dim bIsSWIFT As Boolean = False
        Dim sNationalCode As String = ""
        Dim sNationalText As String = ""
        Dim sStatebankCode As String = ""
        Dim sStatebankText As String = ""
        Dim bIsBopPayment As Boolean
        ' Once the file setup's regulatory code and text have been read, bStatebankFound keeps
        ' them for the rest of the call.
        Dim bStatebankFound As Boolean = False
        Dim bGrouped As Boolean = False
        ' These two flags choose the RmtInf content for each payment and are worked out again for
        ' every transaction.
        Dim bExportStructuredRemittanceInfo As Boolean = False
        Dim bExportFreeMessage As Boolean = False
        ' iNo_Of_Chars and iMaxLenPayeeMessage are reused with different meanings. For free text
        ' they are the total limit and the length of each element; for structured remittance they
        ' are the invoice count and the invoice-number length; for creditor org numbers,
        ' iNo_Of_Chars receives a length per country.
        Dim iNo_Of_Chars As Integer = 0
        Dim iMaxLenPayeeMessage As Integer = 0
        Dim sErrorList As String = ""
        Dim sTransactionCurrency As String = ""
        Dim sEndToEndId As String
        ' iNo_Of_Lines holds the maximum creditor reference length for structured remittance. It
        ' is not a line count.
        Dim iNo_Of_Lines As Integer
        Dim bUseBESTUSTRD As Boolean
        ' bUseDbtrAgent records whether CdtrAgt and its FinInstnId are open for the current
        ' transaction. The BIC, branch code and bank name blocks can then share one CdtrAgt
        ' element, which is closed exactly once.
        Dim bUseDbtrAgent As Boolean = False
        ' bUseParty marks domestic German and British payments, which should carry a branch code
        ' instead of a BIC.
        Dim bUseParty As Boolean
        Dim bCountryCodeGiven As Boolean
        Dim bExportId As Boolean
        Dim bMiderelSESS As Boolean = False
        ' bUseValrobexOW_tobank makes REF_Own the EndToEndId. It is set by the first special mode
        ' or by a BabelFile imported as PAYMUL.
        Dim bUseValrobexOW_tobank As Boolean = False
        Dim bUseValrobexCorrect As Boolean = False
        ' bUse_AddPayment lets free text be cut to its limit even when control is off.
        Dim bUse_AddPayment As Boolean = False
        ' oDAL exists only when the profile saves data. The Finally block closes it.
        Dim oDAL As DAL = Nothing
        Dim sSQL As String
        Dim sID As String
        Dim sSchemeName As String
        ' oXMLDocIDs holds the loaded debtor-id mapping file for the Dbtr block being written.
        Dim oXMLDocIDs As System.Xml.XmlDocument
        Dim oElement As System.Xml.XmlElement
        Dim lNoOfIDs As Long
        ' bContinuousNumberCreted is True when the single id from SocialSecurityNo is used, and
        ' False when the ids come from the mapping file.
        Dim bContinuousNumberCreted As Boolean
        Dim sMessageDomestic As String
        Dim sValidationError As String
        Dim sMessage As String

        bUseSQLServer = False
        ' Database use is decided from the first BabelFile's profile only.
        If oBabelFiles.Item(1).VB_ProfileInUse Then
            ' ClientSavesData reads the first profile's FileSetups, and its answer applies to
            ' every BabelFile in the call.
            bUseSQLServer = bb_utils.ClientSavesData(oBabelFiles.Item(1).VB_Profile.FileSetups)
        End If
        If bUseSQLServer Then
            oDAL = New DAL()
            oDAL.TypeOfDB = DAL.DatabaseType.BBDB
            If Not oDAL.ConnectToDB() Then
                ' A failed connection throws here, before the Try block. The caller then receives
                ' the DAL message without the source prefix that the Catch below adds, and the
                ' Finally cleanup does not run.
                Throw New System.Exception(oDAL.ErrorMessage)
            End If
            ' All payment updates run in one transaction, which is committed only after the file
            ' is saved and validated. Any exception before that point skips the commit.
            oDAL.TEST_UseCommitFromOutside = True
            oDAL.TEST_BeginTrans()
            ' Every UPDATE below filters on this company id.
            iCompany_ID = 1
        End If

        ' Both special modes switch validation off. The first one also cuts over-long free text
        ' and takes EndToEndId from REF_Own. The normal path uses NormalControl and passes True to
        ' MarkIdenticalPayments.
        If Left(sSpecial, 16) = "VALROBEX_PAIN001" Then
            bUseValrobexOW_tobank = True
            ' eControlLevel is not declared in this function, so the level chosen here is module
            ' state and stays set after the call returns.
            eControlLevel = BabelFiles.ControlLevel.NoControl
            bUseValrobexCorrect = False
            bUse_AddPayment = True
        ElseIf sSpecial = "VALROBEX_OW_TOBANK" Then
            ' In this mode, both the grouping argument and bUse_AddPayment keep their initial
            ' False. Free text over its limit is therefore written whole, in as many elements as
            ' it needs.
            eControlLevel = BabelFiles.ControlLevel.NoControl
        Else
            ' Under normal control, every check that tests for a level above NoControl adds an
            ' entry. Checks reserved for tight control stay silent, and several length limits cut
            ' the text instead.
            eControlLevel = BabelFiles.ControlLevel.NormalControl
            bUseValrobexCorrect = True
        End If

        Try

            oGroupPayment = New GroupPayments
            ' Cross-border grouping is switched on in every mode, before the grouping parameters
            ' are set.
            oGroupPayment.GroupCrossBorderPayments = True

            ' Only the eighth grouping flag differs between this mode and all others.
            If sSpecial = "VALROBEX_PAIN001_SE" Then
                oGroupPayment.SetGroupingParameters(True, True, False, True, False, True, False, False, False)
            Else
                ' New batch on ChrgBr, PmtMtd and ReqdExctnDt
                oGroupPayment.SetGroupingParameters(True, True, False, True, False, True, False, True, False)
            End If

            xmlDocument = New System.Xml.XmlDocument
            ' This stops Save from indenting, so the file is written exactly as the writer
            ' produced it.
            xmlDocument.PreserveWhitespace = True
            ' The declaration states UTF-8 and standalone yes, and Save writes it as the first
            ' line of the file.
            oXMLDeclaration = xmlDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")

            ' create root element
            oNode = xmlDocument.CreateElement("Document")
            ' The document is still empty, so the declaration becomes its first child and the root
            ' element follows it.
            xmlDocument.InsertBefore(oXMLDeclaration, xmlDocument.DocumentElement)
            xmlDocument.AppendChild(oNode)
            ' Building our file from here;
            xml_nodNew = xmlDocument.CreateElement("CstmrCdtTrfInitn")
            ' CstmrCdtTrfInitn is added through DOM calls, not through the writer. That is why the
            ' writer never writes its end tag.
            oNode.AppendChild(xml_nodNew)

            ' The writer appends into CstmrCdtTrfInitn, and that element is not opened through ow.
            ' So the single end call after the loop closes only the last PmtInf. Close flushes the
            ' written nodes into xmlDocument, so every lookup on the document must stay after this
            ' block.
            Using ow As XmlWriter = xml_nodNew.CreateNavigator().AppendChild()

                ' For each BabelFile there are three stages: a scan to see whether it holds
                ' anything to export, a scan per batch, and the grouping passes that write the
                ' payments.
                For Each oBabel In oBabelFiles
                    bExportoBabel = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' A BabelFile is processed only if it holds a payment for this format
                            ' id that is not yet exported and has a nonzero amount. In multi-file
                            ' mode, the payment's client number must also equal sVB_ClientNo,
                            ' compared without regard to case.
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                ' When multi-file mode is off, the client number is ignored, and
                                ' any payment for this format id that is not yet exported
                                ' qualifies.
                                If bVB_MultiFiles = False Then
                                    bExportoBabel = True
                                Else
                                    ' Under Option Compare Text this equality ignores case. Two
                                    ' empty client numbers also compare equal, so a payment
                                    ' without a client number matches an empty sVB_ClientNo.
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                bExportoBabel = True
                                            End If
                                        Else
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If
                            End If
                            ' Zero-amount payments never count, so a file holding only those is
                            ' skipped.
                            If oPayment.MON_InvoiceAmount = 0 Then
                                ' The loop leaves as soon as the flag becomes True, so this reset
                                ' can only cancel a match made by the same zero-amount payment.
                                bExportoBabel = False
                            End If
                            If bExportoBabel Then Exit For 'No need to search more
                        Next
                        If bExportoBabel Then Exit For
                    Next
                    If bExportoBabel Then
                        ' Set special if file has come from PAYMUL
                        If oBabel.ImportFormat = BabelFiles.FileType.PAYMUL Then
                            ' Once set, this flag stays set for every later BabelFile in this
                            ' call.
                            bUseValrobexOW_tobank = True
                        End If
                        ' The batch scan repeats the file-level test, so batches with nothing to
                        ' export skip the grouping loop completely.
                        For Each oBatch In oBabel.Batches
                            bExportBatch = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                    If bVB_MultiFiles = False Then
                                        bExportBatch = True
                                    Else
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bExportBatch = True
                                                End If
                                            Else
                                                bExportBatch = True
                                            End If
                                        End If
                                    End If
                                End If
                                If oPayment.MON_InvoiceAmount = 0 Then
                                    bExportBatch = False
                                End If
                                If bExportBatch Then Exit For
                            Next
                            If bExportBatch Then

                                ' Each pass writes one PmtInf holding the payments that
                                ' MarkIdenticalPayments marked as alike. Allowing at most one pass
                                ' per payment guarantees the loop ends even if some payment is
                                ' never marked. Normally it leaves early, once all payments are
                                ' exported.
                                For lCounter = 1 To oBatch.Payments.Count
                                    ' Each pass starts a fresh PmtInf. The flag is used up by the
                                    ' first accepted payment of the pass.
                                    bNewBatch = True
                                    ' Transaction numbering restarts at 0 in every pass. The first
                                    ' accepted payment of each pass therefore gets number 1, and a
                                    ' generated PmtInfId carries that number.
                                    lNoOfTransactions = 0

                                    oGroupPayment.Batch = oBatch 'Needed before MarkIdenticalPayments - must set exported to false
                                    ' The payments it marks through SpecialMark form the group
                                    ' that this pass writes. The argument is True only on the
                                    ' normal control path.
                                    oGroupPayment.MarkIdenticalPayments(bUseValrobexCorrect)

                                    ' The whole batch is walked in every pass. Only marked
                                    ' payments for this format id that are not yet exported are
                                    ' written.
                                    For Each oPayment In oBatch.Payments

                                        bExportPayment = False

                                        ' Exported payments fail this test. That is how payments
                                        ' written in an earlier pass, or by an earlier call, are
                                        ' skipped.
                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                            If bVB_MultiFiles = False Then
                                                bExportPayment = True
                                            Else
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                            bExportPayment = True
                                                        End If
                                                    Else
                                                        bExportPayment = True
                                                    End If
                                                End If
                                            End If
                                        End If

                                        If bExportPayment Then
                                            ' Only payments the grouping marked in this pass go
                                            ' into the current PmtInf.
                                            If oPayment.SpecialMark Then
                                                ' This payment is marked by the grouping
                                            Else
                                                bExportPayment = False
                                            End If
                                        End If

                                        ' Zero-amount payments are marked exported so that later
                                        ' passes and calls ignore them.
                                        If oPayment.MON_InvoiceAmount = 0 Then
                                            ' This runs for every payment in the batch, eligible
                                            ' or not. A zero-amount payment is therefore marked
                                            ' exported on the first pass, even when it belongs to
                                            ' another format id or client.
                                            oPayment.Exported = True
                                            ' Marks must be cleared before the next pass, or
                                            ' payments from this group would be picked again
                                            ' together with the next group.
                                            bExportPayment = False
                                        End If

                                        If bExportPayment Then

                                            ' The counter goes up before anything is written, so
                                            ' the generated PmtInfId and EndToEndId below already
                                            ' see this payment's number.
                                            lNoOfTransactions = lNoOfTransactions + 1

                                            ' Payer data (name, company number, BIC, currency and
                                            ' account country) is looked up again only when the
                                            ' debtor account differs from the previous exported
                                            ' payment's. sOldAccount is set even when no account
                                            ' matches.
                                            If oPayment.I_Account <> sOldAccount Then

                                                ' bAddPayments becomes True only when a client
                                                ' account equals the payment's debtor account,
                                                ' either directly or through its trimmed
                                                ' ConvertedAccount.
                                                bAddPayments = False
                                                sClientAccount = ""
                                                ' Without a profile in use, only bAddPayments and
                                                ' sClientAccount are reset. The name, company
                                                ' number, Division, BIC and currency keep the values
                                                ' of the previous lookup.
                                                If oPayment.VB_ProfileInUse Then
                                                    ' Find client which is the Payer of this transaction
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            ' This flag turns true as soon as any client is
                                                            ' visited. So the profile's company name is used
                                                            ' only when the file setups hold no clients at all.
                                                            ' When clients exist but no account matches, the
                                                            ' name and company number end up empty and the
                                                            ' export stops.
                                                            bUseVismaIntegrator = True
                                                            ' sBankCurrency is cleared for each client. When no
                                                            ' account matches anywhere, it ends empty, and the
                                                            ' currency checks below stop the export.
                                                            sBankCurrency = ""
                                                            For Each oAccount In oClient.Accounts
                                                                ' sOldAccount is updated only when some client has
                                                                ' at least one account. If no client has any
                                                                ' account, the lookup runs again for the next
                                                                ' payment.
                                                                sOldAccount = oPayment.I_Account
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bAddPayments = True
                                                                Else
                                                                    ' Under Option Compare Text this comparison ignores
                                                                    ' case. The payment's account is compared as it
                                                                    ' stands, without trimming, while the converted
                                                                    ' account is trimmed.
                                                                    If Not EmptyString(oAccount.ConvertedAccount) And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        bAddPayments = True
                                                                    End If
                                                                End If
                                                                If bAddPayments Then
                                                                    ' Currency, account country and BIC all come from
                                                                    ' the matched account, so they describe the payer's
                                                                    ' account and not the beneficiary's.
                                                                    sBankCurrency = oAccount.CurrencyCode
                                                                    sClientAccount = oAccount.AccountCountryCode
                                                                    sBIC = Trim(oAccount.SWIFTAddress)
                                                                    Exit For
                                                                End If
                                                            Next
                                                            If bAddPayments Then
                                                                Exit For
                                                            End If
                                                        Next
                                                        If bAddPayments Then
                                                            Exit For
                                                        End If
                                                    Next
                                                    If bAddPayments Then
                                                        ' After Exit For, oClient still refers to the
                                                        ' matching client. Its SocialSecurityNo is used
                                                        ' again when the Dbtr block is written.
                                                        sNewClientName = ValidateISO20022Characters(oClient.Name)
                                                        ' The company number becomes the InitgPty id and the
                                                        ' Division becomes the Dbtr OrgId. Both come from
                                                        ' the matched client.
                                                        sNewCompanyNo = oClient.CompNo
                                                        sNewDivision = oClient.Division
                                                        ' A Division is required because it becomes the Dbtr
                                                        ' OrgId below.
                                                        If EmptyString(sNewDivision) Then
                                                            ' An Err.Raise inside the Try block is caught below
                                                            ' and rethrown as a plain Exception with the source
                                                            ' prefix. Only the message reaches the caller; the
                                                            ' number 15154 does not.
                                                            Err.Raise(15154, "WriteISO_20022Miderel", LRS(15154, " "))
                                                        End If
                                                    ElseIf bUseVismaIntegrator Then
                                                        ' When clients exist but none of them owns the
                                                        ' account, both values are cleared. The checks below
                                                        ' then stop the export instead of reusing an earlier
                                                        ' payer.
                                                        sNewClientName = ""
                                                        sNewCompanyNo = ""
                                                    Else
                                                        ' When there are no clients at all, the profile's
                                                        ' own company name and number stand in for the
                                                        ' payer. sNewDivision is not touched on this path.
                                                        sNewClientName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName)
                                                        sNewCompanyNo = oPayment.VB_Profile.CompanyNo
                                                    End If
                                                    If EmptyString(sNewClientName) Then
                                                        ' Both checks run only with a profile in use, and
                                                        ' only when the debtor account has changed.
                                                        Err.Raise(35072, "WriteISO_20022Miderel", LRS(35072, oPayment.I_Account))
                                                    End If
                                                    If EmptyString(sNewCompanyNo) Then
                                                        Err.Raise(35073, "WriteISO_20022Miderel", LRS(35073, oPayment.I_Account))
                                                    End If
                                                End If
                                            End If

                                            ' SEPA status is decided per payment from the payment
                                            ' and the debtor BIC. It selects SLEV, the IBAN form
                                            ' and the CdtrAgt BIC below.
                                            bIsSEPAPayment = IsSEPAPayment(oPayment, sBIC, True)

                                            ' This tests the profile of the whole BabelFiles
                                            ' collection, not the payment's profile. A collection
                                            ' without a profile skips all three debtor checks, and
                                            ' eCountryName is then not updated for this payment.
                                            If Not oBabelFiles.VB_Profile Is Nothing Then
                                                If EmptyString(sBIC) Then
                                                    ' Error 15144 is raised with an empty detail when
                                                    ' the BIC is missing, and with the payment's
                                                    ' BANK_I_SWIFTCode when the BIC has the wrong
                                                    ' length.
                                                    Err.Raise(15144, "WriteISO_20022Miderel", LRS(15144, " "))
                                                End If
                                                ' A BIC must be 8 or 11 characters long. Characters
                                                ' 5–6 are its country code, which is used further
                                                ' down.
                                                If Not Len(sBIC) = 8 And Not Len(sBIC) = 11 Then
                                                    Err.Raise(15144, "WriteISO_20022Miderel", LRS(15144, oPayment.BANK_I_SWIFTCode))
                                                Else
                                                    ' eCountryName comes from the debtor's BIC. So every
                                                    ' country rule below follows the payer's bank
                                                    ' country, not the beneficiary's. Without a profile
                                                    ' these checks are skipped and eCountryName keeps
                                                    ' its previous value.
                                                    eCountryName = FindCountryNameFromSWIFT(sBIC)
                                                End If
                                                ' The debtor account's currency must be a 3-letter
                                                ' code, because it is written as DbtrAcct/Ccy.
                                                If Not Len(sBankCurrency) = 3 Then
                                                    ' For example, a currency of EURO, or an empty one,
                                                    ' stops the export here, because neither has exactly
                                                    ' three characters.
                                                    Err.Raise(15144, "WriteISO_20022Miderel", LRS(15145, oPayment.I_Account))
                                                End If
                                            End If

                                            ' Domestic Swedish payments to a non-IBAN account with
                                            ' no known account type are classified first. Under
                                            ' NoControl an account that cannot be classified is
                                            ' treated as bankgiro, so the payment can still be
                                            ' sent.
                                            If Not oPayment.PayType = "I" And eCountryName = BabelFiles.CountryName.Sweden Then
                                                ' The parentheses around the argument make VB pass a
                                                ' temporary copy, so this call cannot change
                                                ' E_Account even through a ByRef parameter.
                                                If Not IsIBANNumber((oPayment.E_Account), False, False, "") Then
                                                    ' check that account is not a traditional swedish giro-account
                                                    sMessageDomestic = ""
                                                    ' Payments whose account type is already set skip
                                                    ' the classification.
                                                    If oPayment.E_AccountType = BabelFiles.AccountType.NoAccountType Then
                                                        If Not FindTypeOfSwedishAccount(oPayment, sMessageDomestic) Then
                                                            If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                sValidationError = "E_Account"
                                                                sMessage = LRS(35024, oPayment.E_Account)
                                                                ' Under control, a Swedish account that cannot be
                                                                ' classified produces two entries: the E_Account
                                                                ' message and the classifier's own message.
                                                                iError = 0
                                                                AddToErrorArray(sValidationError, sMessage, iError)
                                                            Else
                                                                'No control, make sure payment is able to execute
                                                                oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                            End If
                                                            ' The classifier's own message is added at every
                                                            ' control level.
                                                            iError = 0
                                                            AddToErrorArray("E_Account", sMessageDomestic, iError)
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            bExportContent = True

                                            ' GrpHdr is written once per file, from the first
                                            ' payment actually exported. Its MsgId and its
                                            ' InitgPty name and number apply to the whole file.
                                            If Not bGrpHdrWritten Then
                                                ' Write GrpHdr
                                                ow.WriteStartElement("GrpHdr")

                                                sMessageReference = ""

                                                ' A message number taken from the import is used
                                                ' after character cleaning. Otherwise
                                                ' CreateMessageReference builds one from the
                                                ' BabelFile.
                                                If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                    sMessageReference = ValidateISO20022Characters(oBabel.EDI_MessageNo)
                                                Else
                                                    'Not set in file or manually set
                                                    sMessageReference = CreateMessageReference(oBabel)
                                                End If

                                                ' MsgId keeps the last 35 characters; for example, a
                                                ' 40-character reference loses its first 5.
                                                sTmp = Right(sMessageReference, 35)

                                                ow.WriteStartElement("MsgId")
                                                ow.WriteString(sTmp)
                                                ow.WriteEndElement() 'MsgId
                                                sTmp = ""

                                                ' This is local time with no UTC offset.
                                                Dim dNow As Date = Now
                                                ' The pattern gives yyyy-MM-ddTHH:mm:ss, with a
                                                ' 24-hour clock and no fractional seconds.
                                                sTmp = Format(dNow, "yyyy-MM-dd")
                                                sTmp = sTmp & "T"
                                                sTmp = sTmp & Format(dNow, "HH:mm:ss")
                                                ow.WriteStartElement("CreDtTm")
                                                ow.WriteString(sTmp)
                                                ow.WriteEndElement() 'CreDtTm
                                                ' The initiating party is the payer found for the
                                                ' first exported payment. A file that mixes several
                                                ' payers still names only that first one here.
                                                ow.WriteStartElement("InitgPty")
                                                ow.WriteStartElement("Nm")
                                                ow.WriteString(sNewClientName)
                                                ow.WriteEndElement() 'Nm
                                                ow.WriteStartElement("Id")
                                                ow.WriteStartElement("OrgId")
                                                ow.WriteStartElement("Othr")
                                                ow.WriteStartElement("Id")
                                                ' If the payer lookup ran with a profile,
                                                ' sNewCompanyNo cannot be empty here, because an
                                                ' empty value raises 35073 first.
                                                ow.WriteString(sNewCompanyNo)
                                                ow.WriteEndElement() 'Id
                                                ow.WriteStartElement("SchmeNm")
                                                ow.WriteStartElement("Cd")
                                                ' The InitgPty id and the Dbtr id both use the
                                                ' scheme code CUST.
                                                ow.WriteString("CUST")
                                                ow.WriteEndElement() 'Cd
                                                ow.WriteEndElement() 'SchmeNm
                                                ow.WriteEndElement() 'Othr
                                                ow.WriteEndElement() 'OrgId
                                                ow.WriteEndElement() 'Id
                                                ow.WriteEndElement() 'InitgPty
                                                ow.WriteEndElement() 'GrpHdr
                                                bGrpHdrWritten = True
                                            End If

                                            ' bCreditTransfer becomes true once any PmtInf has
                                            ' been opened, so the previous block is closed before
                                            ' the next one starts.
                                            If bNewBatch Then
                                                ' PmtInf elements are closed late. Each end tag is
                                                ' written only when the next PmtInf starts, or after
                                                ' the loops for the last one.
                                                If bCreditTransfer Then
                                                    ow.WriteEndElement() 'PmtInf
                                                End If
                                                bNewBatch = False

                                                ' write PmtInf
                                                ow.WriteStartElement("PmtInf")
                                                sTmp = ""

                                                ' The PmtInfId is built from the payment that opens
                                                ' the PmtInf, so its indexes belong to that first
                                                ' payment of the group.
                                                If Left(sSpecial, 16) = "VALROBEX_PAIN001" Then
                                                    ' Add paymentnumber to make unique, max 35 characters
                                                    If EmptyString(oBatch.REF_Own) Then
                                                        ' When there is no own batch reference in this mode,
                                                        ' uniqueness comes from the timestamp plus the
                                                        ' BabelFile, batch and payment indexes. Right keeps
                                                        ' the indexes when the result is longer than 35.
                                                        sTmp = Right(Format(Now, "yyMMddHHmmss") & "-" & ValidateISO20022Characters(oBabel.Index.ToString & "-" & oBatch.Index.ToString & "-" & oPayment.Index.ToString), 35)
                                                    Else
                                                        ' Here the characters are cleaned before Right is
                                                        ' applied, so the 35-character cut works on the
                                                        ' cleaned text. The indexes sit at the right end and
                                                        ' survive the cut.
                                                        sTmp = Right(ValidateISO20022Characters(Trim(oBatch.REF_Own) & "-" & oBabel.Index.ToString & "-" & oBatch.Index.ToString & "-" & oPayment.Index.ToString), 35)
                                                    End If
                                                ElseIf Len(oBatch.REF_Own) > 0 Then
                                                    ' For example, batch reference ABC and payment index
                                                    ' 7 give ABC-7. A long reference loses characters
                                                    ' from its left end.
                                                    sTmp = Right(ValidateISO20022Characters(Trim(oBatch.REF_Own) & "-" & oPayment.Index.ToString), 35)
                                                Else
                                                    ' Without an own batch reference, PmtInfId is built
                                                    ' from the message reference, the BabelFile index (4
                                                    ' digits), the PmtInf count so far (5 digits) and
                                                    ' the transaction count (8 digits). The right-most
                                                    ' 35 characters are kept, so the counters survive.
                                                    ' For example, reference "MSG42", index 1, first
                                                    ' PmtInf and first transaction give "MSG42" & "0001"
                                                    ' & "00000" & "00000001".
                                                    sTmp = Right(sMessageReference & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lNoOfPayments.ToString, 5, "0") & PadLeft(lNoOfTransactions.ToString, 8, "0"), 35)
                                                End If

                                                ' sContinuousNumber keeps the PmtInfId so that the
                                                ' database update can record it for each payment of
                                                ' this PmtInf.
                                                ow.WriteStartElement("PmtInfId")
                                                ' sContinuousNumber changes only here, so every
                                                ' payment written into this PmtInf is recorded with
                                                ' the same PmtInfId.
                                                sContinuousNumber = sTmp
                                                ow.WriteString(sTmp)
                                                ow.WriteEndElement() ' PmtInfId

                                                ' Code for creditTransfer
                                                sTmp = ""
                                                ' All PmtInf-level values come from the first
                                                ' payment of the pass: method, service level, local
                                                ' instrument, category, date and debtor. Payments
                                                ' grouped together must agree on these values.
                                                If oPayment.PayType = "I" Then
                                                    ' For international payments, any cheque type other
                                                    ' than noCheque gives method CHK.
                                                    If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                        sTmp = "TRF"
                                                    Else
                                                        sTmp = "CHK"
                                                    End If
                                                Else
                                                    ' Domestic cheques are sent as CHK only from British
                                                    ' or Danish debtor banks; every other domestic
                                                    ' payment is TRF.
                                                    If eCountryName = BabelFiles.CountryName.Great_Britain Or eCountryName = BabelFiles.CountryName.Denmark Then
                                                        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                            sTmp = "TRF"
                                                        Else
                                                            sTmp = "CHK"
                                                        End If
                                                    Else
                                                        sTmp = "TRF"
                                                    End If
                                                End If
                                                ow.WriteStartElement("PmtMtd")
                                                ow.WriteString(sTmp)
                                                ow.WriteEndElement() 'PmtMtd

                                                sTmp = ""

                                                ' PmtTpInf holds SvcLvl first, then the optional
                                                ' LclInstrm and CtgyPurp, in that order.
                                                ow.WriteStartElement("PmtTpInf")
                                                ' Service Level Code
                                                ow.WriteStartElement("SvcLvl")
                                                ow.WriteStartElement("Cd")
                                                ' For international payments, priority gives URGP,
                                                ' own-account gives SDVA and everything else NURG.
                                                ' Domestic codes follow the debtor bank's country in
                                                ' the table below.
                                                If oPayment.PayType = "I" Then
                                                    If oPayment.Priority Then
                                                        sTmp = "URGP"
                                                    Else
                                                        If oPayment.ToOwnAccount Then
                                                            sTmp = "SDVA"
                                                        Else
                                                            sTmp = "NURG"
                                                        End If
                                                    End If
                                                Else
                                                    Select Case eCountryName

                                                        ' Canadian and US debtor banks map priority to SDVA
                                                        ' and never use URGP.
                                                        Case BabelFiles.CountryName.Canada, BabelFiles.CountryName.USA
                                                            If oPayment.Priority Then
                                                                sTmp = "SDVA"
                                                            Else
                                                                sTmp = "NURG"
                                                            End If

                                                        ' Danish, Finnish and British debtor banks send both
                                                        ' priority and own-account payments as SDVA.
                                                        Case BabelFiles.CountryName.Denmark, BabelFiles.CountryName.Finland, BabelFiles.CountryName.Great_Britain
                                                            If oPayment.Priority Or oPayment.ToOwnAccount Then
                                                                sTmp = "SDVA"
                                                            Else
                                                                sTmp = "NURG"
                                                            End If

                                                        ' Norwegian and German debtor banks follow the same
                                                        ' rule as international payments.
                                                        Case BabelFiles.CountryName.Norway, BabelFiles.CountryName.Germany
                                                            If oPayment.Priority Then
                                                                sTmp = "URGP"
                                                            Else
                                                                If oPayment.ToOwnAccount Then
                                                                    sTmp = "SDVA"
                                                                Else
                                                                    sTmp = "NURG"
                                                                End If
                                                            End If

                                                        ' Polish debtor banks ignore priority, and only
                                                        ' own-account payments get SDVA.
                                                        Case BabelFiles.CountryName.Poland
                                                            If oPayment.ToOwnAccount Then
                                                                sTmp = "SDVA"
                                                            Else
                                                                sTmp = "NURG"
                                                            End If

                                                        ' Russian debtor banks always get NURG, whatever the
                                                        ' priority or own-account flags say.
                                                        Case BabelFiles.CountryName.Russia
                                                            sTmp = "NURG"

                                                        ' Any other debtor country maps priority to URGP and
                                                        ' ignores the own-account flag.
                                                        Case Else
                                                            If oPayment.Priority Then
                                                                sTmp = "URGP"
                                                            Else
                                                                sTmp = "NURG"
                                                            End If

                                                    End Select
                                                End If
                                                If EmptyString(sTmp) Then
                                                    ow.WriteString("NURG")
                                                Else
                                                    ow.WriteString(sTmp)
                                                End If
                                                ow.WriteEndElement() ' Cd
                                                ow.WriteEndElement() ' SvcLvl

                                                ' LclInstrm IN marks international payments, and the
                                                ' SALA category purpose marks salary payments. Under
                                                ' Option Compare Text, the PayType comparisons
                                                ' ignore case.
                                                If oPayment.PayType = "I" Then
                                                    ow.WriteStartElement("LclInstrm")
                                                    ow.WriteStartElement("Cd")
                                                    ow.WriteString("IN")
                                                    ow.WriteEndElement() ' Cd
                                                    ow.WriteEndElement() ' LclInstrm
                                                End If

                                                ' Salary payments are recognised by PayType S alone,
                                                ' in every country.
                                                If oPayment.PayType = "S" Then
                                                    ' Salary paymentcode
                                                    ow.WriteStartElement("CtgyPurp")
                                                    ow.WriteStartElement("Cd")
                                                    ow.WriteString("SALA")
                                                    ow.WriteEndElement() ' Cd
                                                    ow.WriteEndElement() ' CtgyPurp
                                                End If

                                                ow.WriteEndElement() ' PmtTpInf

                                                ' REQUESTED DATE
                                                sTmp = ""
                                                ' A payment date equal to the sentinel value tested
                                                ' here is replaced by today's date.
                                                If oPayment.DATE_Payment = "19900101" Then
                                                    ' Today's date is written in yyyy-MM-dd form.
                                                    sTmp = Format(Now, "yyyy-MM-dd")
                                                Else
                                                    If eBank = BabelFiles.Bank.Miderel_eGateway Then
                                                        ' For the bank tested here, a date more than 7 days
                                                        ' in the past becomes today unless control is tight.
                                                        ' For example, 10 days ago gives a DateDiff of 10
                                                        ' and is replaced, while 7 days ago is kept. Other
                                                        ' banks get the date unchanged.
                                                        If DateDiff(DateInterval.Day, StringToDate(oPayment.DATE_Payment), Now) > 7 Then
                                                            ' Under tight control sTmp stays empty on this path.
                                                            ' ReqdExctnDt is then written with no text, and the
                                                            ' warning is left for the final check.
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                sValidationError = "PAYMENTDATE"
                                                                sMessage = LRS(15192, "7")
                                                                iError = 1 'warning
                                                                AddToErrorArray(sValidationError, sMessage, iError)
                                                            Else
                                                                sTmp = Format(Now, "yyyy-MM-dd")
                                                            End If
                                                        Else
                                                            sTmp = FormatISO20022Date(oPayment.DATE_Payment)
                                                        End If
                                                    Else
                                                        sTmp = FormatISO20022Date(oPayment.DATE_Payment)
                                                    End If
                                                End If
                                                ow.WriteStartElement("ReqdExctnDt")
                                                ow.WriteString(sTmp)
                                                ow.WriteEndElement() 'ReqdExctnDt

                                                ' Sender
                                                ow.WriteStartElement("Dbtr")
                                                sTmp = ""
                                                bChangedName = False
                                                ' The payment's own payer name takes precedence over
                                                ' the client name. A name over 70 characters adds an
                                                ' error entry and is cut to 70.
                                                If Not EmptyString(oPayment.I_Name) Then
                                                    ' The second argument gives the field name, which
                                                    ' ValidateISO20022Characters receives along with the
                                                    ' text.
                                                    sTmp = ValidateISO20022Characters(oPayment.I_Name, "I_Name")
                                                    bChangedName = True
                                                Else
                                                    ' sNewClientName was cleaned during the payer
                                                    ' lookup, so it is not passed through
                                                    ' ValidateISO20022Characters again.
                                                    sTmp = sNewClientName
                                                End If

                                                If Not EmptyString(sTmp) Then
                                                    If Len(sTmp) > 70 Then
                                                        sValidationError = "I_Name"
                                                        sMessage = LRS(15141)
                                                        iError = 0
                                                        ' The entry is added before the cut, and the name is
                                                        ' still written at 70 characters.
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                    ow.WriteStartElement("Nm")
                                                    ow.WriteString(Left(sTmp, 70))
                                                    ow.WriteEndElement() 'Nm
                                                End If

                                                ' The Dbtr OrgId carries the client's Division with
                                                ' scheme CUST. Without a Division the export stops.
                                                If Not EmptyString(sNewDivision) Then
                                                    ' The Division becomes the first Othr under OrgId.
                                                    ' The debtor ids below add further Othr elements
                                                    ' inside the same OrgId.
                                                    ow.WriteStartElement("Id")
                                                    ow.WriteStartElement("OrgId")
                                                    ow.WriteStartElement("Othr")
                                                    ow.WriteStartElement("Id")
                                                    ow.WriteString(sNewDivision)
                                                    ow.WriteEndElement() 'Id
                                                    ow.WriteStartElement("SchmeNm")
                                                    ow.WriteStartElement("Cd")
                                                    ow.WriteString("CUST")
                                                    ow.WriteEndElement() 'Cd
                                                    ow.WriteEndElement() 'SchmeNm
                                                    ow.WriteEndElement() 'Othr

                                                    ' Identification number/dispositionnumber
                                                    If Not EmptyString(oClient.SocialSecurityNo) Then
                                                        sID = ""
                                                        sSchemeName = ""
                                                        ' The value FILE, in any case and ignoring spaces,
                                                        ' means the ids come from Mapping\DebtorID.xml in
                                                        ' the program folder, and that file must exist or
                                                        ' the export stops. Any other value is used as a
                                                        ' single id with scheme SOSE.
                                                        If oClient.SocialSecurityNo.Trim.ToUpper = "FILE" Then
                                                            If oFs Is Nothing Then
                                                                oFs = New Scripting.FileSystemObjectClass
                                                            End If
                                                            ' Both branches load the same mapping file in the
                                                            ' same way, and the file is read again for every
                                                            ' PmtInf that reaches this point.
                                                            If RunTime() Then
                                                                If oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\DebtorID.xml") = False Then
                                                                    Throw New System.Exception(LRS(15707, My.Application.Info.DirectoryPath & "\Mapping\DebtorID.xml")) ' File % couldn't be found.
                                                                Else
                                                                    oXMLDocIDs = New System.Xml.XmlDocument
                                                                    oXMLDocIDs.Load(My.Application.Info.DirectoryPath & "\Mapping\DebtorID.xml")
                                                                End If
                                                            Else
                                                                If oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\DebtorID.xml") = False Then
                                                                    Throw New System.Exception(LRS(15707, My.Application.Info.DirectoryPath & "\Mapping\DebtorID.xml")) ' File % couldn't be found.
                                                                Else
                                                                    oXMLDocIDs = New System.Xml.XmlDocument
                                                                    oXMLDocIDs.Load(My.Application.Info.DirectoryPath & "\Mapping\DebtorID.xml")
                                                                End If
                                                            End If

                                                            ' Each Document/ID node gives one id from its No and
                                                            ' Type children. A file with no ID nodes writes no
                                                            ' extra Othr pairs.
                                                            oXMLNodes = oXMLDocIDs.SelectNodes("Document/ID")
                                                            lNoOfIDs = oXMLNodes.Count
                                                            bContinuousNumberCreted = False
                                                            ' Dropping oFs means the next PmtInf recreates it
                                                            ' and reads the mapping file again.
                                                            oFs = Nothing
                                                        Else
                                                            ' A single SocialSecurityNo id counts as one entry
                                                            ' for the loop below, with the proprietary scheme
                                                            ' SOSE.
                                                            lNoOfIDs = 1
                                                            sID = oClient.SocialSecurityNo
                                                            sSchemeName = "SOSE"
                                                            bContinuousNumberCreted = True
                                                        End If
                                                        ' Each id is written as a pair: first the id with
                                                        ' its scheme, then the payment's REF_Own with scheme
                                                        ' XARF. For example, a mapping file with two ID
                                                        ' nodes gives four Othr elements, and REF_Own
                                                        ' appears twice.
                                                        For lOrgNo = 1 To lNoOfIDs
                                                            If Not bContinuousNumberCreted Then
                                                                ' The guard keeps Item inside the node list.
                                                                ' XmlNodeList is zero-based, hence lOrgNo - 1.
                                                                If Not oXMLNodes.Count < lOrgNo Then
                                                                    oElement = oXMLNodes.Item(lOrgNo - 1)
                                                                    ' GetInnerText reads the No and Type children of
                                                                    ' each ID node, giving the id and its proprietary
                                                                    ' scheme name.
                                                                    sID = GetInnerText(oElement, "No")
                                                                    sSchemeName = GetInnerText(oElement, "Type")
                                                                End If
                                                            End If

                                                            ow.WriteStartElement("Othr")
                                                            ow.WriteStartElement("Id")
                                                            ow.WriteString(sID)
                                                            ow.WriteEndElement() 'Id
                                                            ow.WriteStartElement("SchmeNm")
                                                            ow.WriteStartElement("Prtry")
                                                            ow.WriteString(sSchemeName)
                                                            ow.WriteEndElement() 'Prtry
                                                            ow.WriteEndElement() 'SchmeNm
                                                            ow.WriteEndElement() 'Othr

                                                            ow.WriteStartElement("Othr")
                                                            ow.WriteStartElement("Id")
                                                            ' REF_Own here comes from the payment that opened
                                                            ' the PmtInf, not from each payment inside it.
                                                            ow.WriteString(oPayment.REF_Own)
                                                            ow.WriteEndElement() 'Id
                                                            ow.WriteStartElement("SchmeNm")
                                                            ow.WriteStartElement("Prtry")
                                                            ow.WriteString("XARF")
                                                            ow.WriteEndElement() 'Prtry
                                                            ow.WriteEndElement() 'SchmeNm
                                                            ow.WriteEndElement() 'Othr

                                                        Next lOrgNo
                                                    End If

                                                    ow.WriteEndElement() 'OrgId
                                                    ow.WriteEndElement() 'Id
                                                Else
                                                    ' Without a Division, the export stops here with the
                                                    ' payment's BANK_I_SWIFTCode in the message. A
                                                    ' matched client without a Division has already
                                                    ' raised 15154 during the lookup.
                                                    Err.Raise(15157, "WriteISO_20022Miderel", LRS(15157, oPayment.BANK_I_SWIFTCode))
                                                End If

                                                ow.WriteEndElement() 'Dbtr

                                                ' SenderAccount
                                                ow.WriteStartElement("DbtrAcct")
                                                ow.WriteStartElement("Id")
                                                sTmp = ""
                                                sTmp = oPayment.I_Account

                                                ' IsIBANNumber returns -1 for a valid IBAN and -2
                                                ' for a valid country and check digit with the wrong
                                                ' length. Both are written as IBAN, and -2 also adds
                                                ' an error entry under control. Anything else is
                                                ' sent as BBAN.
                                                iError = IsIBANNumber(sTmp, True, False, "")
                                                If iError = -1 Then
                                                    ow.WriteStartElement("IBAN")
                                                    ow.WriteString(sTmp)
                                                    ow.WriteEndElement()  ' IBAN
                                                ElseIf iError = -2 Then
                                                    ow.WriteStartElement("IBAN")
                                                    ow.WriteString(sTmp)
                                                    ow.WriteEndElement()  ' IBAN
                                                    ' and give message
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        sValidationError = "I_Account"
                                                        sMessage = LRS(15142, sTmp)
                                                        iError = 0
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                Else
                                                    ' Any debtor account that IsIBANNumber does not
                                                    ' accept as an IBAN is written under Othr with code
                                                    ' BBAN.
                                                    ow.WriteStartElement("Othr")
                                                    ow.WriteStartElement("Id")
                                                    ow.WriteString(sTmp)
                                                    ow.WriteEndElement() ' Id
                                                    ow.WriteStartElement("SchmeNm")
                                                    ow.WriteStartElement("Cd")
                                                    If sBIC = "NDEASESS" Then
                                                        ow.WriteString("BBAN")
                                                    Else
                                                        ow.WriteString("BBAN")
                                                    End If
                                                    ow.WriteEndElement() 'Cd
                                                    ow.WriteEndElement() 'SchmeNm
                                                    ow.WriteEndElement() ' Othr
                                                End If

                                                ow.WriteEndElement() 'Id

                                                ' When the collection has a profile, an empty
                                                ' currency has already stopped the export with
                                                ' 15144. So this check catches the case where no
                                                ' profile check ran.
                                                If EmptyString(sBankCurrency) Then
                                                    Err.Raise(15158, "WriteISO_20022Miderel", LRS(15158, oPayment.BANK_I_SWIFTCode))
                                                Else
                                                    ow.WriteStartElement("Ccy")
                                                    ow.WriteString(sBankCurrency)
                                                    ow.WriteEndElement() 'Ccy
                                                End If

                                                ow.WriteEndElement() ' DbtrAcct

                                                ' DbtrAgt carries sBIC, the trimmed SWIFTAddress of
                                                ' the matched debtor account.
                                                ow.WriteStartElement("DbtrAgt")
                                                ow.WriteStartElement("FinInstnId")
                                                ' SWIFT code
                                                ow.WriteStartElement("BIC")
                                                ow.WriteString(sBIC)
                                                ow.WriteEndElement() 'BIC
                                                ow.WriteEndElement() 'FinInstnId
                                                ow.WriteEndElement() 'DbtrAgt

                                                ' lNoOfPayments counts PmtInf blocks and feeds the
                                                ' generated PmtInfId.
                                                lNoOfPayments = lNoOfPayments + 1
                                                ' From here on, each new PmtInf first closes this
                                                ' one.
                                                bCreditTransfer = True
                                            End If

                                            sEndToEndId = ""

                                            ' The order of precedence is as follows. First comes
                                            ' the id stored earlier in Ref_Own_PelnoVikGenerated,
                                            ' used only for the one sSpecial value tested. Next is
                                            ' REF_Own, used when the flag set by a special mode or
                                            ' a PAYMUL import is on. Otherwise a generated id is
                                            ' used.
                                            If Not EmptyString(oPayment.Ref_Own_PelnoVikGenerated) And sSpecial = "VALROBEX_OW_TOBANK" Then
                                                ' use the reference generated earlier
                                                sEndToEndId = oPayment.Ref_Own_PelnoVikGenerated
                                            ElseIf Len(oPayment.REF_Own) > 0 And bUseValrobexOW_tobank Then
                                                ' Right keeps the last 35 characters of the cleaned,
                                                ' trimmed reference.
                                                sEndToEndId = Right(ValidateISO20022Characters(Trim(oPayment.REF_Own), "PAYERSREFERENCE"), 35)
                                            Else
                                                ' The generated EndToEndId is the message reference
                                                ' plus the BabelFile index (4 digits), the batch
                                                ' index (5 digits) and the transaction number within
                                                ' this pass (8 digits), keeping the right-most 35
                                                ' characters. For example, "MSG42", 1, 3 and 2 give
                                                ' "MSG42000100003000000002". A 30-character
                                                ' reference would lose its first 12 characters here.
                                                sEndToEndId = Right(sMessageReference & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(oBatch.Index.ToString, 5, "0") & PadLeft(lNoOfTransactions.ToString, 8, "0"), 35)
                                            End If

                                            ' From here to the CdtTrfTxInf end tag, each payment
                                            ' writes PmtId, Amt, the optional exchange and charge
                                            ' data, the agents, Cdtr, CdtrAcct, instructions,
                                            ' purpose, regulatory reporting and RmtInf, in that
                                            ' order.
                                            ow.WriteStartElement("CdtTrfTxInf")

                                            ' nNoOfPayments goes up once for each CdtTrfTxInf
                                            ' opened, so NbOfTxs matches the number of transaction
                                            ' elements in the file.
                                            nNoOfPayments = nNoOfPayments + 1

                                            ' For ImportFormat 33, the first invoice's REF_Own is
                                            ' preferred as InstrId.
                                            If oPayment.ImportFormat = 33 Then
                                                ' Invoices is indexed from 1 here, so Invoices(1) is
                                                ' the first invoice.
                                                If oPayment.Invoices.Count > 0 Then
                                                    ' Reference on Invoicelevel
                                                    sTmp = Trim(oPayment.Invoices(1).REF_Own)
                                                Else
                                                    sTmp = Trim(oPayment.REF_Own)
                                                End If
                                            Else
                                                sTmp = Trim(oPayment.REF_Own)
                                            End If

                                            ow.WriteStartElement("PmtId")
                                            ' An empty reference leaves PmtId without an InstrId.
                                            ' EndToEndId is always written.
                                            If Not EmptyString(sTmp) Then
                                                ow.WriteStartElement("InstrId")
                                                sTmp = ValidateISO20022Characters(sTmp, "PAYERSREFERENCE")
                                                ' Under control, an InstrId over 35 characters only
                                                ' adds a warning and no text is written. Without
                                                ' control, the full value is written.
                                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                    If Len(sTmp) > 35 Then
                                                        sValidationError = "PAYERSREFERENCE"
                                                        sMessage = LRS(15183, 35)
                                                        iError = 1 'warning
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    Else
                                                        ow.WriteString(ValidateISO20022Characters(sTmp, "PAYERSREFERENCE"))
                                                    End If
                                                Else
                                                    ow.WriteString(ValidateISO20022Characters(sTmp, "PAYERSREFERENCE"))
                                                End If
                                                ow.WriteEndElement()
                                            End If

                                            ' A non-empty REF_EndToEnd on the payment takes
                                            ' precedence over every id built above.
                                            If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                ' Unlike the generated ids, this value is cleaned
                                                ' but not cut to 35 characters.
                                                sEndToEndId = ValidateISO20022Characters(oPayment.REF_EndToEnd)
                                            End If
                                            ow.WriteStartElement("EndToEndId")
                                            ow.WriteString(sEndToEndId)
                                            ow.WriteEndElement() ' EndToEndId

                                            ow.WriteEndElement() ' PmtId

                                            ' This writes back into the payment, so later code and
                                            ' callers see the invoice currency as the transfer
                                            ' currency.
                                            If EmptyString(oPayment.MON_TransferCurrency) Then
                                                ' After this line, the transfer currency is empty
                                                ' only when the invoice currency is empty too.
                                                oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency
                                            End If

                                            ' A transfer currency that is not three characters
                                            ' long adds a warning, but the amount is still
                                            ' written.
                                            If Not (Len(oPayment.MON_TransferCurrency) = 3) Then
                                                ' The message shows the invoice currency, which is
                                                ' also where the transfer currency was copied from
                                                ' when it was empty.
                                                sValidationError = "MON_TransferCurrency"
                                                sMessage = LRS(15147, oPayment.MON_InvoiceCurrency)
                                                iError = 1
                                                AddToErrorArray(sValidationError, sMessage, iError)
                                            End If

                                            ' SEPA payments must be in EUR; any other currency
                                            ' adds a warning.
                                            If bIsSEPAPayment Then
                                                ' check that TransferCurrency is given as EUR
                                                If oPayment.MON_TransferCurrency <> "EUR" Then
                                                    ' Under Option Compare Text, eur in lower case also
                                                    ' passes this test.
                                                    sValidationError = "MON_TransferCurrency"
                                                    sMessage = LRS(15155)
                                                    iError = 1
                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                End If
                                            End If

                                            sTransactionCurrency = ""
                                            ' Only payments whose two currencies match get an Amt.
                                            ' A different transfer currency adds a warning and no
                                            ' amount is written. sTransactionCurrency then stays
                                            ' empty for the structured amounts below.
                                            If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Or EmptyString(oPayment.MON_TransferCurrency) Then
                                                ow.WriteStartElement("Amt")
                                                ow.WriteStartElement("InstdAmt")
                                                ow.WriteStartAttribute("Ccy")
                                                If EmptyString(oPayment.MON_TransferCurrency) Then
                                                    ow.WriteValue(oPayment.MON_InvoiceCurrency)
                                                    sTransactionCurrency = oPayment.MON_InvoiceCurrency
                                                Else
                                                    ow.WriteValue(oPayment.MON_TransferCurrency)
                                                    sTransactionCurrency = oPayment.MON_TransferCurrency
                                                End If
                                                ow.WriteEndAttribute()
                                                ' The amount is formatted with a point as decimal
                                                ' separator, and MON_InvoiceAmount is used whatever
                                                ' the currency.
                                                ow.WriteString(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, , "."))
                                                nNoMerged = nNoMerged + oPayment.MON_InvoiceAmount
                                                ow.WriteEndElement() ' InstdAmt
                                                ow.WriteEndElement() 'Amt
                                            Else
                                                sValidationError = "MON_TransferCurrency"
                                                ' Pay amount currency is not the same as invoice amount currency
                                                sMessage = LRS(15159, oPayment.MON_TransferCurrency)
                                                iError = 1
                                                AddToErrorArray(sValidationError, sMessage, iError)
                                            End If

                                            ' Any nonzero forward contract rate stops the export
                                            ' with error 15146.
                                            If oPayment.FRW_ForwardContractRate <> 0 Then
                                                Err.Raise(15146, "WriteISO_20022Miderel", "ForwardContractRate: You've trying to create a sort of payment that is not possible in this format!" & vbCrLf & "Please contact Your dealer!")
                                                If EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                    sValidationError = "FRW_FORWARDCONTRACTNO"
                                                    sMessage = LRS(15132) 'Forward contract number cannot be empty when exchangerate is stated
                                                    iError = 1 'warning
                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                Else
                                                    ow.WriteStartElement("XchgRateInf")
                                                    ow.WriteStartElement("XchgRate")
                                                    ow.WriteString(ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, , "."))
                                                    ow.WriteEndElement() ' XchgRate
                                                    ow.WriteStartElement("RateTp")
                                                    ow.WriteString("SALE")
                                                    ow.WriteEndElement() ' RateTp
                                                    ow.WriteStartElement("CtrctId")
                                                    ow.WriteString(Trim(oPayment.FRW_ForwardContractNo))
                                                    ow.WriteEndElement() ' CtrctId
                                                    ow.WriteEndElement() ' XchgRateInf
                                                End If
                                            End If

                                            ' Any nonzero agreed exchange rate likewise stops the
                                            ' export.
                                            If oPayment.ERA_ExchRateAgreed <> 0 Then
                                                Err.Raise(15146, "WriteISO_20022Miderel", "ExchRateAgreed: You've trying to create a sort of payment that is not possible in this format!" & vbCrLf & "Please contact Your dealer!")
                                                If EmptyString(oPayment.ERA_DealMadeWith) Then
                                                    sValidationError = "ERA_DEALMADEWITH"
                                                    sMessage = LRS(15133) 'Deal made with cannot be empty when exchangerate is stated
                                                    iError = 1 'warning
                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                Else
                                                    ow.WriteStartElement("XchgRateInf")
                                                    ow.WriteStartElement("XchgRate")
                                                    ow.WriteString(ConvertFromAmountToString(oPayment.ERA_ExchRateAgreed, , "."))
                                                    ow.WriteEndElement() ' XchgRate
                                                    ow.WriteStartElement("RateTp")
                                                    ow.WriteString("AGRD")
                                                    ow.WriteEndElement() ' RateTp
                                                    ow.WriteStartElement("CtrctId")
                                                    ow.WriteString(ValidateISO20022Characters(Trim(oPayment.ERA_DealMadeWith), "ERA_DEALMADEWITH"))
                                                    ow.WriteEndElement() ' CtrctId
                                                    ow.WriteEndElement() ' XchgRateInf
                                                End If
                                            End If

                                            ' Charge bearer mapping: both flags give DEBT.
                                            ' Domestic only gives SLEV for SEPA payments and SHAR
                                            ' otherwise. Abroad only gives SHAR, and neither gives
                                            ' CRED.
                                            ow.WriteStartElement("ChrgBr")
                                            If oPayment.MON_ChargeMeDomestic Then
                                                If oPayment.MON_ChargeMeAbroad Then
                                                    ow.WriteString("DEBT")
                                                Else
                                                    If bIsSEPAPayment Then
                                                        ow.WriteString("SLEV")
                                                    Else
                                                        ow.WriteString("SHAR")
                                                    End If
                                                End If
                                            Else
                                                If oPayment.MON_ChargeMeAbroad Then
                                                    ow.WriteString("SHAR")
                                                Else
                                                    ow.WriteString("CRED")
                                                End If
                                            End If
                                            ow.WriteEndElement() ' ChrgBr

                                            ' An international payment with a correspondent BIC
                                            ' always stops the export. The country-specific
                                            ' message appears only for the listed countries under
                                            ' control.
                                            If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) And oPayment.PayType = "I" Then
                                                If eCountryName = BabelFiles.CountryName.Canada Or eCountryName = BabelFiles.CountryName.Denmark Or eCountryName = BabelFiles.CountryName.Germany Or eCountryName = BabelFiles.CountryName.Great_Britain Or eCountryName = BabelFiles.CountryName.Lithuania Or eCountryName = BabelFiles.CountryName.USA Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        Err.Raise(15146, "WriteISO_20022Miderel", "Intermediary bank: The use of intermediary bank is not allowed for Canada, Denmark, Germany, UK, Lithusania or USA!" & vbCrLf & "Please contact Your dealer!")
                                                    End If
                                                End If
                                                Err.Raise(15146, "WriteISO_20022Miderel", "Intermediary bank: You've trying to create a sort of payment that is not yet tested in PelnoVik!" & vbCrLf & "Please contact Your dealer!")
                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                    If Not Len(oPayment.BANK_SWIFTCodeCorrBank) = 8 And Not Len(oPayment.BANK_SWIFTCodeCorrBank) = 11 Then
                                                        ' Not a valid BIC-code
                                                        sValidationError = "BANK_I_SWIFTCODECORRBANK"
                                                        sMessage = LRS(15148, oPayment.BANK_SWIFTCodeCorrBank)
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                End If
                                                ow.WriteStartElement("IntrmyAgt1")
                                                ow.WriteStartElement("FinInstnId")
                                                ow.WriteStartElement("BIC")
                                                ow.WriteString(Trim(oPayment.BANK_SWIFTCodeCorrBank))
                                                ow.WriteEndElement() 'BIC
                                                ow.WriteEndElement() 'FinInstnId
                                                ow.WriteEndElement() 'IntrmyAgt1
                                            End If

                                            ' Beneficiary Bank
                                            bUseDbtrAgent = False
                                            bUseParty = False
                                            ' SEPA payments always name the creditor BIC, except
                                            ' Finnish domestic ones, which get it only when it is
                                            ' valid. An invalid BIC is still written here and only
                                            ' adds a warning.
                                            If bIsSEPAPayment And Not (eCountryName = BabelFiles.CountryName.Finland And oPayment.PayType = "D") Then
                                                ow.WriteStartElement("CdtrAgt")
                                                ow.WriteStartElement("FinInstnId")

                                                ' On the SEPA path, a creditor BIC of the wrong
                                                ' length only adds a warning under control, and it
                                                ' is still written.
                                                If Not Len(oPayment.BANK_SWIFTCode) = 8 And Not Len(oPayment.BANK_SWIFTCode) = 11 Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        ' Not a valid BIC-code
                                                        sValidationError = "BANK_SWIFTCODE"
                                                        sMessage = LRS(15148, oPayment.BANK_SWIFTCode)
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                End If
                                                ow.WriteStartElement("BIC")
                                                ow.WriteString(oPayment.BANK_SWIFTCode)
                                                ' From here the CdtrAgt/FinInstnId pair is open and
                                                ' must be closed by the shared end calls further
                                                ' down.
                                                bUseDbtrAgent = True
                                                ow.WriteEndElement() 'BIC
                                            Else
                                                ' International payments carry a BIC only when one
                                                ' is present. Under control, a BIC of the wrong
                                                ' length stops the export.
                                                If oPayment.PayType = "I" And EmptyString(oPayment.BANK_SWIFTCode) = False Then
                                                    ow.WriteStartElement("CdtrAgt")
                                                    ow.WriteStartElement("FinInstnId")
                                                    ow.WriteStartElement("BIC")
                                                    If (Not Len(oPayment.BANK_SWIFTCode) = 8 And Not Len(oPayment.BANK_SWIFTCode) = 11) And Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                            Err.Raise(15146, "WriteISO_20022Miderel", "No valid BIC-code is stated for this check-payment." & vbCrLf & "Please contact Your dealer!")
                                                        End If
                                                    End If

                                                    ' Under NoControl the BIC is written even when its
                                                    ' length is wrong.
                                                    ow.WriteString(oPayment.BANK_SWIFTCode)
                                                    bUseDbtrAgent = True
                                                    ow.WriteEndElement() ' BIC
                                                ElseIf oPayment.PayType = "D" Then
                                                    Select Case eCountryName
                                                        Case BabelFiles.CountryName.Finland
                                                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                                ' For Finland, only a BIC of 8 or 11 characters is
                                                                ' written. Any other length is left out, with a
                                                                ' warning only under tight control.
                                                                If Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                                                                    ow.WriteStartElement("CdtrAgt")
                                                                    ow.WriteStartElement("FinInstnId")
                                                                    ow.WriteStartElement("BIC")
                                                                    ow.WriteString(oPayment.BANK_SWIFTCode)
                                                                    bUseDbtrAgent = True
                                                                    ow.WriteEndElement() ' BIC
                                                                Else
                                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                        ' Not a valid BIC-code
                                                                        sValidationError = "BANK_SWIFTCODE"
                                                                        sMessage = LRS(15148, oPayment.BANK_SWIFTCode)
                                                                        iError = 1
                                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                                    End If
                                                                End If
                                                            End If
                                                        ' Domestic German and British payments rely on a
                                                        ' branch code instead of a BIC. bUseParty triggers a
                                                        ' warning below when no branch code is given.
                                                        Case BabelFiles.CountryName.Germany, BabelFiles.CountryName.Great_Britain
                                                            bUseParty = True
                                                    End Select
                                                End If
                                            End If

                                            ' Code for ClrSysId/MmbId - Branch Code
                                            If oPayment.BANK_BranchType > 1 Then
                                                If Not bUseDbtrAgent Then
                                                    ' Must add this header, if not already added
                                                    ow.WriteStartElement("CdtrAgt")
                                                    ow.WriteStartElement("FinInstnId")
                                                    bUseDbtrAgent = True
                                                End If
                                                ow.WriteStartElement("ClrSysMmbId")
                                                ow.WriteStartElement("ClrSysId")
                                                ow.WriteStartElement("Cd")
                                                sTmp = ""

                                                ' Fedwire and US_ABA both map to USABA, and Chips
                                                ' maps to USPID.
                                                Select Case oPayment.BANK_BranchType
                                                    Case BabelFiles.BankBranchType.Bankleitzahl
                                                        sTmp = "DEBLZ" ' Germany
                                                    Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                                                        sTmp = "ATBLZ" ' Austria
                                                    Case BabelFiles.BankBranchType.BSB
                                                        sTmp = "AUBSB" ' Australia
                                                    Case BabelFiles.BankBranchType.CC
                                                        sTmp = "CACPA" ' Canada
                                                    Case BabelFiles.BankBranchType.Chips
                                                        sTmp = "USPID"
                                                    Case BabelFiles.BankBranchType.Fedwire
                                                        sTmp = "USABA"
                                                    Case BabelFiles.BankBranchType.SortCode
                                                        sTmp = "GBDSC" ' UK
                                                    Case BabelFiles.BankBranchType.US_ABA
                                                        sTmp = "USABA"
                                                    Case Else
                                                        ' For a branch type not listed, sTmp stays empty. Cd
                                                        ' is then written with no text, next to the warning.
                                                        sValidationError = "BENBANKID_BRANCH"
                                                        sMessage = LRS(15161, Trim(Str(oPayment.BANK_BranchType)))
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                End Select
                                                ow.WriteString(sTmp)
                                                ' An empty branch number is still written as an
                                                ' empty MmbId, and under control it also adds a
                                                ' warning.
                                                If EmptyString(oPayment.BANK_BranchNo) Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        sValidationError = "BENBANKID_BRANCH"
                                                        sMessage = LRS(30011, oPayment.BANK_BranchNo)
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                End If
                                                ow.WriteEndElement() 'Cd
                                                ow.WriteEndElement() ' ClrSysId
                                                ow.WriteStartElement("MmbId")
                                                ow.WriteString(oPayment.BANK_BranchNo)
                                                ow.WriteEndElement() ' MmbId

                                                ow.WriteEndElement() 'ClrSysMmbId
                                            Else
                                                If bUseParty Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        sValidationError = "BENBANKID_BRANCH"
                                                        sMessage = LRS(15164)
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                End If
                                            End If

                                            ' bOKToExport is reused below with a different meaning
                                            ' for cheques, so it is reset here first.
                                            bOKToExport = False

                                            ' A bank name is written when present. For Finnish
                                            ' debtor banks, the bank country must also be two
                                            ' letters unless control is off.
                                            If Not EmptyString(oPayment.BANK_Name) Then
                                                If eCountryName = BabelFiles.CountryName.Finland Then
                                                    ' Under control, a Finnish debtor bank with a bank
                                                    ' country that is not two letters leaves out the
                                                    ' bank name and address completely, with no warning.
                                                    If Len(oPayment.BANK_CountryCode) <> 2 Then
                                                        If eControlLevel = BabelFiles.ControlLevel.NoControl Then
                                                            bOKToExport = True
                                                        Else
                                                            bOKToExport = False
                                                        End If
                                                    Else
                                                        bOKToExport = True
                                                    End If
                                                Else
                                                    bOKToExport = True
                                                End If
                                            End If

                                            If bOKToExport Then
                                                If Not bUseDbtrAgent Then
                                                    ow.WriteStartElement("CdtrAgt")
                                                    ow.WriteStartElement("FinInstnId")
                                                    bUseDbtrAgent = True
                                                End If
                                                ow.WriteStartElement("Nm")
                                                ow.WriteString(ValidateISO20022Characters(Trim(oPayment.BANK_Name)))
                                                ow.WriteEndElement() ' Nm

                                                ' The call comes before BANK_Adr1 to BANK_Adr3 are
                                                ' read, so the address written is the one present
                                                ' after it.
                                                RearrangeBankAddress(oPayment, True)

                                                ' Adr1–Adr3 are joined only to check the
                                                ' 140-character limit under tight control. Only Adr1
                                                ' is written, as StrtNm, cut to 140.
                                                If Not EmptyString(oPayment.BANK_Adr1) Then
                                                    sTmp = Trim(oPayment.BANK_Adr1) & " " & Trim(oPayment.BANK_Adr2) & " " & Trim(oPayment.BANK_Adr3)
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        If Len(sTmp) > 140 Then
                                                            sValidationError = "BENEFICIARYADDRESS2"
                                                            sMessage = LRS(15165)
                                                            iError = 1 ' warning
                                                            AddToErrorArray(sValidationError, sMessage, iError)
                                                        End If
                                                    End If
                                                    ow.WriteStartElement("PstlAdr")
                                                    ow.WriteStartElement("StrtNm")
                                                    ow.WriteString(ValidateISO20022Characters(Left(Trim(oPayment.BANK_Adr1), 140)))
                                                    ow.WriteEndElement() 'StrtNm
                                                    ' The bank country is written only inside PstlAdr,
                                                    ' and PstlAdr exists only when Adr1 is present.
                                                    If Not EmptyString(oPayment.BANK_CountryCode) Then
                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                            If Len(oPayment.BANK_CountryCode) <> 2 Then
                                                                sValidationError = "BENEFICIARYBANKCOUNTRY"
                                                                sMessage = LRS(15166)
                                                                iError = 1
                                                                AddToErrorArray(sValidationError, sMessage, iError)
                                                            End If
                                                        End If
                                                        ' Under normal control, a bank country of the wrong
                                                        ' length is still written.
                                                        ow.WriteStartElement("Ctry")
                                                        ow.WriteString(oPayment.BANK_CountryCode)
                                                        ow.WriteEndElement()
                                                    End If
                                                    ow.WriteEndElement() 'PstlAdr
                                                End If
                                            End If

                                            ' This is the only place that closes CdtrAgt,
                                            ' whichever block opened it.
                                            If bUseDbtrAgent Then
                                                ow.WriteEndElement() 'FinInstnId
                                                ow.WriteEndElement() 'CdtrAgt
                                            End If

                                            ' bShowCheque decides below whether a Cdtr block is
                                            ' written. It starts as False for every payment.
                                            bShowCheque = False

                                            ' Cheques need a creditor name, street and city. Under
                                            ' control, each one absent adds a warning. Without
                                            ' control, the Cdtr block is written anyway.
                                            If oPayment.Cheque > BabelFiles.ChequeType.noCheque Then
                                                ' Each missing part clears bOKToExport, so a cheque
                                                ' with all three parts present always gets a Cdtr
                                                ' block.
                                                bOKToExport = True
                                                If EmptyString(oPayment.E_Name) Then
                                                    bOKToExport = False
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        sValidationError = "BENEFICIARYADDRESS1"
                                                        sMessage = LRS(15167)
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                End If
                                                ' Must have a street address!
                                                If EmptyString(oPayment.E_Adr1) Then
                                                    bOKToExport = False
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        sValidationError = "BENEFICIARYADDRESS2"
                                                        sMessage = LRS(15168)
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                End If
                                                ' Must have city
                                                If EmptyString(oPayment.E_City) Then
                                                    bOKToExport = False
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        sValidationError = "BENEFICIARYADDRESS4"
                                                        sMessage = LRS(15169)
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                End If
                                                ' Under control, a cheque that lacks any of the
                                                ' three parts gets no Cdtr block, on top of the
                                                ' warnings.
                                                If bOKToExport Then
                                                    bShowCheque = True
                                                ElseIf eControlLevel = BabelFiles.ControlLevel.NoControl Then
                                                    bShowCheque = True
                                                End If

                                            Else
                                                ' International payments that are not cheques always
                                                ' get a Cdtr block when a name is present.
                                                If oPayment.PayType = "I" Then
                                                    bShowCheque = True
                                                Else
                                                    ' Domestic rules: a Swedish bankgiro needs a
                                                    ' creditor name, a Swedish plusgiro never gets a
                                                    ' Cdtr block, and everything else does.
                                                    Select Case eCountryName
                                                        Case BabelFiles.CountryName.Sweden
                                                            ' A bankgiro payment without a creditor name writes
                                                            ' no Cdtr, and no warning is raised for it.
                                                            If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                bOKToExport = True
                                                                If EmptyString(oPayment.E_Name) Then
                                                                    bOKToExport = False
                                                                End If
                                                                bShowCheque = bOKToExport
                                                            ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                                bShowCheque = False
                                                            Else
                                                                bShowCheque = True
                                                            End If
                                                        Case BabelFiles.CountryName.Finland
                                                            If Not EmptyString(oPayment.E_Name) Then
                                                                ' This writes FI into the payment itself, so the
                                                                ' address below and callers see it.
                                                                If EmptyString(oPayment.E_CountryCode) Or Len(oPayment.E_CountryCode) <> 2 Then
                                                                    ' Force Countrycode to be FI (Finland)
                                                                    oPayment.E_CountryCode = "FI"
                                                                End If
                                                            End If
                                                            bShowCheque = True
                                                        Case Else
                                                            bShowCheque = True
                                                    End Select
                                                End If
                                            End If

                                            If bShowCheque Then
                                                ' Without a creditor name, no part of Cdtr is
                                                ' written, including the address and the ids.
                                                If Not EmptyString(oPayment.E_Name) Then

                                                    ow.WriteStartElement("Cdtr")
                                                    ow.WriteStartElement("Nm")
                                                    ow.WriteString(ValidateISO20022Characters(oPayment.E_Name, "BENEFICIARYADDRESS1"))
                                                    ow.WriteEndElement() ' Nm
                                                    ' Creditor ids are exported for Finnish payments
                                                    ' that have an org number. They are also exported
                                                    ' for domestic Danish, Baltic, Polish and Russian
                                                    ' payments with an org number. Danish domestic
                                                    ' payments may use a social security number instead.
                                                    bExportId = False
                                                    If eCountryName = BabelFiles.CountryName.Finland Then
                                                        If Not EmptyString(oPayment.e_OrgNo) Then
                                                            bExportId = True
                                                        End If
                                                    ElseIf eCountryName = BabelFiles.CountryName.Denmark Or eCountryName = BabelFiles.CountryName.Baltic Or eCountryName = BabelFiles.CountryName.Poland Or eCountryName = BabelFiles.CountryName.Russia Then
                                                        If oPayment.PayType = "D" Then
                                                            If Not EmptyString(oPayment.e_OrgNo) Then
                                                                bExportId = True
                                                            ElseIf eCountryName = BabelFiles.CountryName.Denmark Then
                                                                If Not EmptyString(oPayment.e_Social_Security_Number) Then
                                                                    bExportId = True
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                    ' Domestic creditors with both a city and a zip get
                                                    ' a structured address (StrtNm, PstCd, TwnNm, Ctry).
                                                    ' All others get postcode, town and country plus
                                                    ' free address lines.
                                                    If Not EmptyString(oPayment.E_City) And Not EmptyString(oPayment.E_Zip) Then
                                                        ' International creditors always take the free-line
                                                        ' form, even when a city and a zip are present.
                                                        If oPayment.PayType = "I" Then
                                                            bGrouped = False
                                                        Else
                                                            bGrouped = True
                                                        End If
                                                    Else
                                                        bGrouped = False
                                                    End If

                                                    If bGrouped Then
                                                        ' In the structured form PstlAdr is always opened,
                                                        ' even if every part turns out empty after trimming.
                                                        ow.WriteStartElement("PstlAdr")
                                                        sTmp = ""
                                                        ' Adr1 to Adr3 are joined with single spaces into
                                                        ' one StrtNm. For example, Main St and Suite 4 give
                                                        ' Main St Suite 4.
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sTmp = Trim(oPayment.E_Adr1)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sTmp = sTmp & " " & Trim(oPayment.E_Adr2)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            sTmp = sTmp & " " & Trim(oPayment.E_Adr3)
                                                        End If
                                                        sTmp = Trim(sTmp)
                                                        ' Limits are 70 for street, 9 for zip and 35 for
                                                        ' town. Tight control adds a warning and keeps the
                                                        ' full text. Normal control cuts the text, and no
                                                        ' control writes it unchanged.
                                                        If Len(sTmp) > 70 Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                sValidationError = "BENEFICIARYADDRESS2"
                                                                sMessage = LRS(15170)
                                                                iError = 1 'warning
                                                                AddToErrorArray(sValidationError, sMessage, iError)
                                                            ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                sTmp = Left(sTmp, 70)
                                                            End If
                                                        End If
                                                        If Not EmptyString(sTmp) Then
                                                            ow.WriteStartElement("StrtNm")
                                                            ow.WriteString(ValidateISO20022Characters(sTmp, "BENEFICIARYADDRESS2"))
                                                            ow.WriteEndElement()
                                                        End If

                                                        ' The zip is trimmed before its length test, so
                                                        ' surrounding spaces do not count against the
                                                        ' 9-character limit.
                                                        sTmp = Trim(oPayment.E_Zip)
                                                        If Len(sTmp) > 9 Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                sValidationError = "BENEFICIARYZIP"
                                                                sMessage = LRS(15171)
                                                                iError = 1 'warning
                                                                AddToErrorArray(sValidationError, sMessage, iError)
                                                            ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                sTmp = Left(sTmp, 9)
                                                            End If
                                                        End If
                                                        If Not EmptyString(sTmp) Then
                                                            ow.WriteStartElement("PstCd")
                                                            ' Both zip and town are cleaned with the field name
                                                            ' BENEFICIARYADDRESS4.
                                                            ow.WriteString(ValidateISO20022Characters(sTmp, "BENEFICIARYADDRESS4"))
                                                            ow.WriteEndElement()
                                                        End If

                                                        sTmp = Trim(oPayment.E_City)
                                                        If Len(sTmp) > 35 Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                ' The warning for an over-long town uses the field
                                                                ' name BENEFICIARYZIP, with the limit 35 in its
                                                                ' message.
                                                                sValidationError = "BENEFICIARYZIP"
                                                                sMessage = LRS(15172, "35")
                                                                iError = 1 'warning
                                                                AddToErrorArray(sValidationError, sMessage, iError)
                                                            ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                sTmp = Left(sTmp, 35)
                                                            End If
                                                        End If
                                                        If Not EmptyString(sTmp) Then
                                                            ow.WriteStartElement("TwnNm")
                                                            ow.WriteString(ValidateISO20022Characters(sTmp, "BENEFICIARYADDRESS4"))
                                                            ow.WriteEndElement()
                                                        End If

                                                        ' A country code is written only when it is exactly
                                                        ' two characters long. No code is derived in this
                                                        ' form.
                                                        If Len(oPayment.E_CountryCode) = 2 Then
                                                            ow.WriteStartElement("Ctry")
                                                            ow.WriteString(ValidateISO20022Characters(oPayment.E_CountryCode, "BENEFICIARYADDRESS4"))
                                                            ow.WriteEndElement()
                                                        Else
                                                            If Not EmptyString(oPayment.E_CountryCode) Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    sValidationError = "BENEFICIARYCOUNTRY"
                                                                    sMessage = LRS(15173)
                                                                    iError = 1 'warning
                                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                                End If
                                                            End If
                                                        End If

                                                        ow.WriteEndElement() 'PstlAdr
                                                    Else
                                                        ' An absent or wrong-length country code is filled
                                                        ' from characters 5–6 of a BIC. For domestic
                                                        ' payments that is the payer's BIC. For
                                                        ' international payments it is the beneficiary
                                                        ' bank's BIC, when that is 8 or 11 characters long.
                                                        ' The value is written into the payment.
                                                        bCountryCodeGiven = False
                                                        ' The length test uses the trimmed code, but the
                                                        ' untrimmed value is the one written.
                                                        If Len(Trim(oPayment.E_CountryCode)) = 2 Then
                                                            bCountryCodeGiven = True
                                                        Else
                                                            If oPayment.PayType <> "I" Then
                                                                ' Mid(sBIC, 5, 2) takes characters 5 and 6 of the
                                                                ' payer BIC, so a BIC such as AAAASESS gives SE. The
                                                                ' result overwrites E_CountryCode on the payment.
                                                                oPayment.E_CountryCode = Mid(sBIC, 5, 2)
                                                                bCountryCodeGiven = True
                                                            Else
                                                                If Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                                                                    ' An international creditor without a usable country
                                                                    ' code takes it from the beneficiary bank's BIC, but
                                                                    ' only when that BIC is 8 or 11 characters long.
                                                                    oPayment.E_CountryCode = Mid(oPayment.BANK_SWIFTCode, 5, 2)
                                                                    bCountryCodeGiven = True
                                                                Else
                                                                    bCountryCodeGiven = False
                                                                End If
                                                            End If
                                                        End If

                                                        ' The first part that has content opens PstlAdr. An
                                                        ' address with no zip, town, country or lines
                                                        ' therefore writes no PstlAdr at all.
                                                        bPstlAdrStarted = False
                                                        ' Zip, town, country and address lines each open
                                                        ' PstlAdr if it is not open yet, so the first one
                                                        ' that has content opens it.
                                                        sTmp = Trim(oPayment.E_Zip)
                                                        If Not EmptyString(sTmp) Then
                                                            If Not bPstlAdrStarted Then
                                                                ow.WriteStartElement("PstlAdr")
                                                                bPstlAdrStarted = True
                                                            End If
                                                            If Len(sTmp) > 9 Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    sValidationError = "BENEFICIARYZIP"
                                                                    sMessage = LRS(15171)
                                                                    iError = 1 'warning
                                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                                ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                    sTmp = Left(sTmp, 9)
                                                                End If
                                                            End If
                                                            ow.WriteStartElement("PstCd")
                                                            ow.WriteString(ValidateISO20022Characters(sTmp, "BENEFICIARYADDRESS4"))
                                                            ow.WriteEndElement()
                                                        End If

                                                        sTmp = Trim(oPayment.E_City)
                                                        If Not EmptyString(sTmp) Then
                                                            If Not bPstlAdrStarted Then
                                                                ow.WriteStartElement("PstlAdr")
                                                                bPstlAdrStarted = True
                                                            End If
                                                            If Len(sTmp) > 35 Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    sValidationError = "BENEFICIARYZIP"
                                                                    sMessage = LRS(15172, "35")
                                                                    iError = 1 'warning
                                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                                ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                    sTmp = Left(sTmp, 35)
                                                                End If
                                                            End If
                                                            ow.WriteStartElement("TwnNm")
                                                            ow.WriteString(ValidateISO20022Characters(sTmp, "BENEFICIARYADDRESS4"))
                                                            ow.WriteEndElement()
                                                        End If

                                                        If bCountryCodeGiven Then
                                                            If Not bPstlAdrStarted Then
                                                                ow.WriteStartElement("PstlAdr")
                                                                bPstlAdrStarted = True
                                                            End If
                                                            ow.WriteStartElement("Ctry")
                                                            ow.WriteString(oPayment.E_CountryCode)
                                                            ow.WriteEndElement()
                                                        Else
                                                            ' An international creditor with no usable country
                                                            ' gets a warning under control. Domestic creditors
                                                            ' always have a derived country by this point.
                                                            If oPayment.PayType = "I" Then
                                                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                    sValidationError = "BENEFICIARYCOUNTRY"
                                                                    sMessage = LRS(15174)
                                                                    iError = 1
                                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                                End If
                                                            End If
                                                        End If

                                                        ' Address lines, 35 characters each
                                                        sTmp = ""
                                                        ' Each address line is padded to 35 characters, and
                                                        ' the result is sent as at most two 70-character
                                                        ' AdrLine elements. For example, Adr1 and Adr2 fill
                                                        ' the first line and Adr3 starts the second. Text
                                                        ' beyond 140 characters is dropped.
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            ' The address lines are passed to PadRight
                                                            ' untrimmed.
                                                            sTmp = PadRight(oPayment.E_Adr1, 35, " ")
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sTmp = sTmp & PadRight(oPayment.E_Adr2, 35, " ")
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            sTmp = sTmp & PadRight(oPayment.E_Adr3, 35, " ")
                                                        End If
                                                        ' Two passes write at most two AdrLine elements,
                                                        ' each taking the next 70 characters of the padded
                                                        ' text.
                                                        For lOrgNo = 0 To 1
                                                            If Not EmptyString(sTmp) Then
                                                                If Not bPstlAdrStarted Then
                                                                    ow.WriteStartElement("PstlAdr")
                                                                    bPstlAdrStarted = True
                                                                End If
                                                                ow.WriteStartElement("AdrLine")
                                                                ow.WriteString(ValidateISO20022Characters(Left(sTmp, 70), "BENEFICIARYADDRESS2"))
                                                                ow.WriteEndElement()
                                                                bPstlAdrStarted = True
                                                                If Len(sTmp) > 70 Then
                                                                    ' Mid from position 71 drops the 70 characters just
                                                                    ' written. For example, 105 characters of padded
                                                                    ' text give lines of 70 and 35.
                                                                    sTmp = Mid(sTmp, 71)
                                                                Else
                                                                    sTmp = ""
                                                                End If
                                                            End If
                                                        Next lOrgNo
                                                        ' PstlAdr is closed only if one of the parts above
                                                        ' opened it.
                                                        If bPstlAdrStarted Then
                                                            ow.WriteEndElement() 'PstlAdr
                                                        End If

                                                        ' Org numbers go under OrgId with scheme CUST for
                                                        ' Denmark, Russia, Estonia and Latvia. Poland and
                                                        ' Lithuania use scheme TXID.
                                                        If bExportId Then
                                                            ' An org number takes precedence over a social
                                                            ' security number, so at most one Id element is
                                                            ' written per creditor.
                                                            If Not EmptyString(oPayment.e_OrgNo) Then
                                                                ' Only the scheme code chosen here is written next
                                                                ' to the org number. A country without its own case
                                                                ' gets an empty code.
                                                                Select Case eCountryName
                                                                    Case BabelFiles.CountryName.Denmark
                                                                        iNo_Of_Chars = 35
                                                                        sTmp = "CUST"
                                                                    Case BabelFiles.CountryName.Estonia, BabelFiles.CountryName.Latvia
                                                                        iNo_Of_Chars = 15
                                                                        sTmp = "CUST"
                                                                    Case BabelFiles.CountryName.Poland
                                                                        iNo_Of_Chars = 25
                                                                        sTmp = "TXID"
                                                                    Case BabelFiles.CountryName.Lithuania
                                                                        iNo_Of_Chars = 28
                                                                        sTmp = "TXID"
                                                                    Case BabelFiles.CountryName.Russia
                                                                        iNo_Of_Chars = 10
                                                                        sTmp = "CUST"
                                                                    Case Else
                                                                        iNo_Of_Chars = 0
                                                                        sTmp = ""
                                                                End Select
                                                                ow.WriteStartElement("Id")
                                                                ow.WriteStartElement("OrgId")
                                                                ow.WriteStartElement("Othr")
                                                                ow.WriteStartElement("Id")
                                                                ow.WriteString(Trim(oPayment.e_OrgNo))
                                                                ow.WriteEndElement() 'Id
                                                                ow.WriteStartElement("SchmeNm")
                                                                ow.WriteStartElement("Cd")
                                                                ow.WriteString(sTmp)
                                                                ow.WriteEndElement() 'Cd
                                                                ow.WriteEndElement() 'SchmeNm
                                                                ow.WriteEndElement() 'Othr
                                                                ow.WriteEndElement() 'OrgId
                                                                ow.WriteEndElement() 'Id
                                                            Else
                                                                ' Social security numbers are sent only for Denmark.
                                                                ' They go under PrvtId with scheme SOSE and only
                                                                ' when 35 characters or shorter.
                                                                If Not EmptyString(oPayment.e_Social_Security_Number) Then
                                                                    sTmp = ""
                                                                    Select Case eCountryName
                                                                        Case BabelFiles.CountryName.Denmark
                                                                            iNo_Of_Chars = 35
                                                                            sTmp = "SOSE"
                                                                        Case Else
                                                                            iNo_Of_Chars = 0
                                                                            sTmp = ""
                                                                    End Select
                                                                    ' A Danish number longer than 35 characters after
                                                                    ' trimming is left out, with no warning.
                                                                    If Not EmptyString(sTmp) And oPayment.e_Social_Security_Number.Trim.Length <= iNo_Of_Chars Then
                                                                        ow.WriteStartElement("Id")
                                                                        ow.WriteStartElement("PrvtId")
                                                                        ow.WriteStartElement("Othr")
                                                                        ow.WriteStartElement("Id")
                                                                        ow.WriteString(Trim(oPayment.e_Social_Security_Number))
                                                                        ow.WriteEndElement() 'Id
                                                                        ow.WriteStartElement("SchmeNm")
                                                                        ow.WriteStartElement("Cd")
                                                                        ow.WriteString(sTmp)
                                                                        ow.WriteEndElement() 'Cd
                                                                        ow.WriteEndElement() 'SchmeNm
                                                                        ow.WriteEndElement() 'Othr
                                                                        ow.WriteEndElement() 'PrvtId
                                                                        ow.WriteEndElement() 'Id
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                    ow.WriteEndElement() 'Cdtr
                                                Else
                                                    'No name given
                                                    If eCountryName = BabelFiles.CountryName.Baltic Or eCountryName = BabelFiles.CountryName.USA Or eCountryName = BabelFiles.CountryName.Canada Then
                                                        sValidationError = "BENEFICIARYADDRESS1"
                                                        sMessage = LRS(15175)
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    ElseIf oPayment.PayType = "I" Then
                                                        sValidationError = "BENEFICIARYADDRESS1"
                                                        sMessage = LRS(15175)
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                End If
                                            End If

                                            ' How the creditor account is sent depends on country
                                            ' and SEPA status. Domestic payments from Russia,
                                            ' Canada and the USA are always sent as BBAN, and
                                            ' those from Latvia, Lithuania and Poland always as
                                            ' IBAN. Elsewhere, a SEPA payment goes as IBAN even
                                            ' when the check fails, with a warning under control.
                                            ' Other payments go as IBAN unless IsIBANNumber
                                            ' returns 0.
                                            If Not EmptyString(oPayment.E_Account) Then
                                                ' Must decide to write IBANAccount or BBANAccount
                                                bIsSWIFT = False
                                                ' Exactly one of the two flags ends up True. It
                                                ' chooses between the IBAN form and the Othr form of
                                                ' CdtrAcct.
                                                bIsSEPA = False
                                                sTmp = ""
                                                If Not oPayment.PayType = "I" Then
                                                    Select Case eCountryName

                                                        ' These three debtor countries send domestic
                                                        ' accounts as BBAN with no IBAN check at all.
                                                        Case BabelFiles.CountryName.Russia, BabelFiles.CountryName.Canada, BabelFiles.CountryName.USA
                                                            'Russia, Canada, USA - don't use IBAN
                                                            bIsSWIFT = True
                                                        ' These three debtor countries send domestic
                                                        ' accounts as IBAN with no check, so no warning is
                                                        ' added either.
                                                        Case BabelFiles.CountryName.Latvia, BabelFiles.CountryName.Lithuania, BabelFiles.CountryName.Poland
                                                            ' Latvia, Lithuania and Poland use IBAN
                                                            bIsSEPA = True
                                                        Case Else
                                                            ' SEPA status is worked out again here from the
                                                            ' payment and the payer BIC, with the same arguments
                                                            ' as before.
                                                            If IsSEPAPayment(oPayment, sBIC, True) Then
                                                                ' sTmp is passed to IsIBANNumber and then appended
                                                                ' to the warning text, so whatever the call leaves
                                                                ' in it becomes part of the message.
                                                                iError = IsIBANNumber(oPayment.E_Account, True, False, sTmp)
                                                                If Not iError = -1 Then
                                                                    ' not a valid IBAN
                                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                        sValidationError = "E_ACCOUNT"
                                                                        sMessage = LRS(15151, oPayment.E_Account) & vbCrLf & sTmp
                                                                        iError = 1 'warning
                                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                                    End If
                                                                End If
                                                                bIsSEPA = True
                                                            Else
                                                                iError = IsIBANNumber(oPayment.E_Account, True, False, sTmp)
                                                                Select Case iError
                                                                    ' Only a result of 0 sends the account as BBAN. The
                                                                    ' results -1, -2 and any other value all go as IBAN.
                                                                    Case 0
                                                                        ' Not a valid IBAN
                                                                        bIsSWIFT = True
                                                                    Case -2
                                                                        ' Valid countrycode and check-digit but wrong length
                                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                            sValidationError = "E_ACCOUNT"
                                                                            sMessage = LRS(15151, oPayment.E_Account) & vbCrLf & sTmp
                                                                            iError = 1 'warning
                                                                            AddToErrorArray(sValidationError, sMessage, iError)
                                                                        End If
                                                                        bIsSEPA = True
                                                                    Case Else
                                                                        bIsSEPA = True
                                                                End Select
                                                            End If
                                                    End Select
                                                Else
                                                    'International transactions
                                                    If IsSEPAPayment(oPayment, sBIC, True) Then
                                                        iError = IsIBANNumber(oPayment.E_Account, True, False, sTmp)
                                                        If Not iError = -1 Then
                                                            ' not a valid IBAN
                                                            If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                sValidationError = "E_ACCOUNT"
                                                                sMessage = LRS(15151, oPayment.E_Account) & vbCrLf & sTmp
                                                                iError = 1 'warning
                                                                AddToErrorArray(sValidationError, sMessage, iError)
                                                            End If
                                                        End If
                                                        bIsSEPA = True
                                                    Else
                                                        iError = IsIBANNumber(oPayment.E_Account, True, False, sTmp)
                                                        Select Case iError
                                                            Case 0
                                                                ' Not a valid IBAN
                                                                bIsSWIFT = True
                                                            Case -2
                                                                ' Valid countrycode and check-digit but wrong length
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    sValidationError = "E_ACCOUNT"
                                                                    sMessage = LRS(15151, oPayment.E_Account) & vbCrLf & sTmp
                                                                    iError = 1 'warning
                                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                                End If
                                                                bIsSEPA = True
                                                            Case Else
                                                                bIsSEPA = True
                                                        End Select
                                                    End If
                                                End If

                                                ' The IBAN is written trimmed but otherwise as it
                                                ' stands, even when the check above failed.
                                                If bIsSEPA Then
                                                    ow.WriteStartElement("CdtrAcct")
                                                    ow.WriteStartElement("Id")
                                                    ow.WriteStartElement("IBAN")
                                                    ow.WriteString(Trim(oPayment.E_Account))
                                                    ow.WriteEndElement() 'IBAN
                                                    ow.WriteEndElement() 'Id
                                                    ow.WriteEndElement() 'CdtrAcct

                                                ElseIf bIsSWIFT Then
                                                    ' Swedish domestic accounts lose their dashes, and
                                                    ' bankgiro numbers also lose leading zeros. For
                                                    ' example, "0123-4567" becomes "1234567". The
                                                    ' cleaned value is what gets written.
                                                    sTmp = oPayment.E_Account.Trim

                                                    If eCountryName = BabelFiles.CountryName.Sweden Then
                                                        If oPayment.PayType <> "I" Then
                                                            sTmp = Replace(sTmp, "-", "")
                                                            If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                ' Remove ANY leading zeros
                                                                sTmp = RemoveLeadingCharacters(sTmp, "0")
                                                            End If
                                                        End If
                                                    End If
                                                    ' Domestic length checks run only under tight
                                                    ' control and only add warnings. German accounts are
                                                    ' padded to 10 digits; for example, "12345" becomes
                                                    ' "0000012345".
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        ' Germany is the only country where the account
                                                        ' value is changed here, and only under tight
                                                        ' control. Under other levels a short German account
                                                        ' is sent without padding.
                                                        If Not oPayment.PayType = "I" Then 'Do only for domestic payments
                                                            Select Case eCountryName
                                                                Case BabelFiles.CountryName.Canada
                                                                    If Len(sTmp) > 10 Then
                                                                        sValidationError = "E_ACCOUNT"
                                                                        sMessage = LRS(15178, sTmp, "10")
                                                                        iError = 1 'warning
                                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                                    End If

                                                                Case BabelFiles.CountryName.Denmark
                                                                    If Not Len(sTmp) = 14 Then
                                                                        sValidationError = "E_ACCOUNT"
                                                                        sMessage = LRS(15176, sTmp, "14")
                                                                        iError = 1   'warning
                                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                                    End If
                                                                Case BabelFiles.CountryName.Estonia
                                                                    If Len(sTmp) < 4 Or Len(sTmp) > 20 Then
                                                                        sValidationError = "E_ACCOUNT"
                                                                        sMessage = LRS(15176, sTmp, "4", "20")
                                                                        iError = 1 'warning
                                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                                    End If
                                                                ' For Finland, Latvia, Lithuania and Poland, a
                                                                ' domestic account that is not an IBAN always gets a
                                                                ' warning.
                                                                Case BabelFiles.CountryName.Finland
                                                                    ' A Finnish domestic account that reaches this
                                                                    ' branch got 0 from IsIBANNumber, so the warning is
                                                                    ' unconditional.
                                                                    sValidationError = "E_ACCOUNT"
                                                                    sMessage = LRS(15177, sTmp)
                                                                    iError = 1 'warning
                                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                                Case BabelFiles.CountryName.Germany
                                                                    If Len(sTmp) < 10 Then
                                                                        ' add leading zeros
                                                                        sTmp = PadLeft(sTmp, 10, "0")
                                                                    ElseIf Len(sTmp) > 10 Then
                                                                        sValidationError = "E_ACCOUNT"
                                                                        sMessage = LRS(15176, sTmp, "10")
                                                                        iError = 1   'warning
                                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                                    End If
                                                                Case BabelFiles.CountryName.Latvia
                                                                    sValidationError = "E_ACCOUNT"
                                                                    sMessage = LRS(15177, sTmp)
                                                                    iError = 1 'warning
                                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                                Case BabelFiles.CountryName.Lithuania
                                                                    sValidationError = "E_ACCOUNT"
                                                                    sMessage = LRS(15177, sTmp)
                                                                    iError = 1 'warning
                                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                                Case BabelFiles.CountryName.Norway
                                                                    ' Accountnumber must have 11 digits
                                                                    If Not Len(sTmp) = 11 Then
                                                                        sValidationError = "E_ACCOUNT"
                                                                        sMessage = LRS(15176, sTmp, "11")
                                                                        iError = 1 'warning
                                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                                    End If
                                                                Case BabelFiles.CountryName.Poland
                                                                    sValidationError = "E_ACCOUNT"
                                                                    sMessage = LRS(15177, sTmp)
                                                                    iError = 1 'warning
                                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                                Case BabelFiles.CountryName.Russia
                                                                    If Not Len(sTmp) = 20 Then
                                                                        sValidationError = "E_ACCOUNT"
                                                                        sMessage = LRS(15176, sTmp, "20")
                                                                        iError = 1  'warning
                                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                                    End If

                                                                Case BabelFiles.CountryName.Sweden
                                                                    If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                        ' For example, a bankgiro number that is 6 digits
                                                                        ' long after the dashes and leading zeros are
                                                                        ' removed gets a warning.
                                                                        If Len(sTmp) < 7 Or Len(sTmp) > 8 Then
                                                                            sValidationError = "E_ACCOUNT"
                                                                            sMessage = LRS(15176, sTmp, "7", "8")
                                                                            iError = 1 'warning
                                                                            AddToErrorArray(sValidationError, sMessage, iError)
                                                                        End If
                                                                    ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                                        If Len(sTmp) < 2 Or Len(sTmp) > 8 Then
                                                                            sValidationError = "E_ACCOUNT"
                                                                            sMessage = LRS(15176, sTmp, "2", "8")
                                                                            iError = 1 'warning
                                                                            AddToErrorArray(sValidationError, sMessage, iError)
                                                                        End If
                                                                    ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                                        If Len(sTmp) < 11 Or Len(sTmp) > 16 Then
                                                                            sValidationError = "E_ACCOUNT"
                                                                            sMessage = LRS(15176, sTmp, "11", "16")
                                                                            iError = 1 'warning
                                                                            AddToErrorArray(sValidationError, sMessage, iError)
                                                                        End If
                                                                    End If
                                                                Case BabelFiles.CountryName.Great_Britain
                                                                    If Not Len(sTmp) = 8 Then
                                                                        sValidationError = "E_ACCOUNT"
                                                                        sMessage = LRS(15176, sTmp, "8")
                                                                        iError = 1  'warning
                                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                                    End If
                                                                Case BabelFiles.CountryName.USA
                                                                    If Not Len(sTmp) = 10 Then
                                                                        sValidationError = "E_ACCOUNT"
                                                                        sMessage = LRS(15178, sTmp, "10")
                                                                        iError = 1  'warning
                                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                                    End If
                                                                Case BabelFiles.CountryName.Iceland
                                                                    'No controls yet
                                                                Case BabelFiles.CountryName.Ireland
                                                                    'No controls yet
                                                                Case BabelFiles.CountryName.Netherlands
                                                                    'No controls yet
                                                                Case BabelFiles.CountryName.Belgium
                                                                    'No controls yet
                                                                Case BabelFiles.CountryName.Luxemburg
                                                                    'No controls yet
                                                                Case BabelFiles.CountryName.France
                                                                    'No controls yet
                                                            End Select
                                                        End If
                                                    End If

                                                    ' The cleaned or padded value in sTmp is written,
                                                    ' not the raw E_Account.
                                                    ow.WriteStartElement("CdtrAcct")
                                                    ow.WriteStartElement("Id")
                                                    ow.WriteStartElement("Othr")
                                                    ow.WriteStartElement("Id")
                                                    ow.WriteString(sTmp)
                                                    ow.WriteEndElement() 'Id
                                                    ow.WriteStartElement("SchmeNm")
                                                    ' Swedish bankgiro numbers use the proprietary
                                                    ' scheme BGNR, and every other account uses code
                                                    ' BBAN. The shared end call closes either element.
                                                    If eCountryName = BabelFiles.CountryName.Sweden Then
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                            ' BGNR is written under Prtry instead of Cd, and the
                                                            ' same WriteEndElement closes it.
                                                            ow.WriteStartElement("Prtry")
                                                            ow.WriteString("BGNR")
                                                        Else
                                                            ow.WriteStartElement("Cd")
                                                            ow.WriteString("BBAN")
                                                        End If
                                                    Else
                                                        ow.WriteStartElement("Cd")
                                                        ow.WriteString("BBAN")
                                                    End If
                                                    ow.WriteEndElement() 'Cd / Prtry
                                                    ow.WriteEndElement() 'SchmeNm
                                                    ow.WriteEndElement() 'Othr
                                                    ow.WriteEndElement() 'Id
                                                    ' Accounts sent as BBAN from US and Canadian debtor
                                                    ' banks, international ones included, get the
                                                    ' account type CACC.
                                                    If eCountryName = BabelFiles.CountryName.USA Or eCountryName = BabelFiles.CountryName.Canada Then
                                                        ow.WriteStartElement("Tp")
                                                        ow.WriteString("CACC")
                                                        ow.WriteEndElement() ' Tp
                                                    End If
                                                    ow.WriteEndElement() 'CdtrAcct

                                                End If

                                            Else
                                                ' A creditor with no account is accepted for
                                                ' cheques. Otherwise tight control adds a warning.
                                                If Not oPayment.Cheque > BabelFiles.ChequeType.noCheque Then
                                                    ' A missing creditor account never stops the export.
                                                    ' Under tight control it only adds a warning.
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        sValidationError = "E_ACCOUNT"
                                                        sMessage = LRS(15179)
                                                        iError = 1 'warning
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                End If
                                            End If

                                            If eCountryName = BabelFiles.CountryName.Sweden Then
                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount And oPayment.PayType = "D" Then
                                                    ' The TELB instruction needs the bMiderelSESS flag,
                                                    ' a Swedish domestic payment to an ordinary bank
                                                    ' account, and a payment that is not a cheque.
                                                    If bMiderelSESS Then
                                                        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                            ow.WriteStartElement("InstrForCdtrAgt")
                                                            ow.WriteStartElement("Cd")
                                                            ow.WriteString("TELB")
                                                            ow.WriteEndElement() 'Cd
                                                            ow.WriteEndElement() 'InstrForCdtrAgt
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' Purpose code for domestic payments
                                            If Not EmptyString(oPayment.Text_E_Statement) And oPayment.PayType <> "I" Then
                                                If eCountryName = BabelFiles.CountryName.Sweden Then
                                                    If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                        ' Swedish purpose text is written only for ordinary
                                                        ' bank accounts, and it is cut to 12 characters
                                                        ' before cleaning.
                                                        ow.WriteStartElement("Purp")
                                                        ow.WriteStartElement("Prtry")
                                                        ow.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 12)))
                                                        ow.WriteEndElement() 'Prtry
                                                        ow.WriteEndElement() 'Purp
                                                    End If
                                                ElseIf eCountryName = BabelFiles.CountryName.Denmark And oPayment.PayType = "D" Then
                                                    ow.WriteStartElement("Purp")
                                                    ow.WriteStartElement("Prtry")
                                                    ow.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 20)))
                                                    ow.WriteEndElement() 'Prtry
                                                    ow.WriteEndElement() 'Purp
                                                ElseIf eCountryName = BabelFiles.CountryName.Norway Then
                                                    ' For Norway the outer test already excludes I, so
                                                    ' Purp is written only for domestic PayTypes other
                                                    ' than D, such as S.
                                                    If oPayment.PayType <> "D" Then
                                                        ow.WriteStartElement("Purp")
                                                        ow.WriteStartElement("Prtry")
                                                        ow.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 20)))
                                                        ow.WriteEndElement() 'Prtry
                                                        ow.WriteEndElement() 'Purp
                                                    End If
                                                Else
                                                    ' Every other country writes up to 20 characters.
                                                    ' This includes Danish domestic payments whose
                                                    ' PayType is not D.
                                                    ow.WriteStartElement("Purp")
                                                    ow.WriteStartElement("Prtry")
                                                    ow.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 20)))
                                                    ow.WriteEndElement() 'Prtry
                                                    ow.WriteEndElement() 'Purp
                                                End If
                                            End If

                                            ' International payments from Norwegian, Swedish,
                                            ' Estonian and Latvian debtor banks carry a regulatory
                                            ' reporting code. The first invoice that has a code or
                                            ' a text supplies both. Failing that, the file setup's
                                            ' CodeNB and ExplanationNB are read once per call and
                                            ' reused, with CodeNB -1 meaning none.
                                            If oPayment.PayType = "I" Then
                                                ' Only these four debtor countries get the
                                                ' regulatory reporting block. International payments
                                                ' from elsewhere skip it without any check.
                                                If eCountryName = BabelFiles.CountryName.Norway Or eCountryName = BabelFiles.CountryName.Sweden Or eCountryName = BabelFiles.CountryName.Estonia Or eCountryName = BabelFiles.CountryName.Latvia Then

                                                    ' Balance of Payment code for International Transactions
                                                    bIsBopPayment = False
                                                    sNationalCode = ""
                                                    sNationalText = ""
                                                    ' The first invoice that has a code or a text ends
                                                    ' the search, and its other value may be empty.
                                                    For Each oInvoice In oPayment.Invoices
                                                        If Not EmptyString(oInvoice.STATEBANK_Code) Then
                                                            sNationalCode = Trim(oInvoice.STATEBANK_Code)
                                                            bIsBopPayment = True
                                                        End If
                                                        If Not EmptyString(oInvoice.STATEBANK_Text) Then
                                                            sNationalText = Trim(oInvoice.STATEBANK_Text)
                                                            bIsBopPayment = True
                                                        End If
                                                        If bIsBopPayment Then
                                                            Exit For
                                                        End If
                                                    Next
                                                    If Not bIsBopPayment Then
                                                        ' The file setup is read with iVB_Format_ID as its
                                                        ' key, and only when ExplanationNB is filled and
                                                        ' CodeNB is not -1. When nothing is found, the
                                                        ' lookup is tried again for the next payment.
                                                        If Not bStatebankFound Then
                                                            If oPayment.VB_ProfileInUse Then
                                                                If Not EmptyString(oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB) Then
                                                                    If Not oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB = -1 Then
                                                                        sStatebankCode = CStr(oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB)
                                                                        sStatebankText = oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB
                                                                        bStatebankFound = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                        ' When nothing was found, these stay empty, and the
                                                        ' control check below reports the missing code.
                                                        sNationalCode = sStatebankCode
                                                        sNationalText = sStatebankText
                                                    End If
                                                    ' Under control, an absent code adds an error entry
                                                    ' for all four countries. An absent text does so
                                                    ' only for Norway.
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        If EmptyString(sNationalCode) Then
                                                            sValidationError = "NATIONALCODE"
                                                            sMessage = LRS(15184)
                                                            iError = 1
                                                            AddToErrorArray(sValidationError, sMessage, iError)
                                                        End If
                                                        If EmptyString(sNationalText) Then
                                                            If eCountryName = BabelFiles.CountryName.Norway Then
                                                                sValidationError = "NATIONALNARR"
                                                                sMessage = LRS(15185)
                                                                iError = 1
                                                                AddToErrorArray(sValidationError, sMessage, iError)
                                                            End If
                                                        End If
                                                    End If
                                                    ' Without a code, no RgltryRptg is written. The
                                                    ' country is the debtor account's country, or else
                                                    ' characters 5–6 of the debtor BIC. The text is cut
                                                    ' to 35.
                                                    If Not EmptyString(sNationalCode) Then
                                                        ow.WriteStartElement("RgltryRptg")
                                                        ow.WriteStartElement("Dtls")
                                                        ' sClientAccount is the country code of the matched
                                                        ' debtor account.
                                                        sTmp = sClientAccount
                                                        ow.WriteStartElement("Ctry")
                                                        If EmptyString(sTmp) Then
                                                            sTmp = Mid(sBIC, 5, 2)
                                                        End If
                                                        ow.WriteString(sTmp)
                                                        ow.WriteEndElement() 'Ctry
                                                        ow.WriteStartElement("Cd")
                                                        ow.WriteString(Trim(sNationalCode))
                                                        ow.WriteEndElement() 'Cd
                                                        If Not EmptyString(sNationalText) Then
                                                            ow.WriteStartElement("Inf")
                                                            ow.WriteString(Trim(ValidateISO20022Characters(Left(sNationalText, 35), "INVOICE_STATEBANK_TEXT")))
                                                            ow.WriteEndElement() 'Inf
                                                        End If
                                                        ow.WriteEndElement() 'Dtls
                                                        ow.WriteEndElement() 'RgltryRptg
                                                    End If

                                                End If
                                            End If

                                            ' German, British, Polish and Russian debtor banks
                                            ' always get free text. Elsewhere, KID payments are
                                            ' structured, and Finland adds free text to them.
                                            ' Other structured payments get structured data only,
                                            ' and everything else gets free text only.
                                            If eCountryName = BabelFiles.CountryName.Germany Or eCountryName = BabelFiles.CountryName.Great_Britain Or eCountryName = BabelFiles.CountryName.Poland Or eCountryName = BabelFiles.CountryName.Russia Then
                                                bExportFreeMessage = True
                                                bExportStructuredRemittanceInfo = False
                                            Else
                                                ' IsOutgoingKIDPayment looks only at the PayCode.
                                                If IsOutgoingKIDPayment(oPayment.PayCode) Then
                                                    bExportStructuredRemittanceInfo = True
                                                    If eCountryName = BabelFiles.CountryName.Finland Then
                                                        bExportFreeMessage = True
                                                    Else
                                                        bExportFreeMessage = False
                                                    End If
                                                ElseIf IsStructuredPayment(oPayment) Then
                                                    bExportFreeMessage = False
                                                    bExportStructuredRemittanceInfo = True
                                                Else
                                                    bExportFreeMessage = True
                                                    bExportStructuredRemittanceInfo = False
                                                End If
                                            End If

                                            ' RmtInf is opened only when at least one form of
                                            ' remittance is chosen.
                                            If bExportStructuredRemittanceInfo Or bExportFreeMessage Then
                                                ow.WriteStartElement("RmtInf")
                                            End If

                                            sTmp = ""
                                            If bExportFreeMessage Then
                                                ' Append InvoiceTexts into one message. Max length is defined below
                                                If oPayment.Invoices.Count > 1 Then
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            If oFreetext.Index = 1 Then
                                                                sTmp = sTmp & " " & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, , ",") & ": " & Trim(oFreetext.Text)
                                                            Else
                                                                sTmp = sTmp & oFreetext.Text
                                                            End If
                                                        Next
                                                    Next
                                                    sTmp = LTrim(sTmp)
                                                Else
                                                    ' With one invoice or none, all free-text lines are
                                                    ' joined with single spaces.
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sTmp = sTmp & " " & Trim(oFreetext.Text)
                                                        Next
                                                    Next
                                                End If
                                                sTmp = Trim(sTmp)

                                                ' iMaxLenPayeeMessage is the length of each Ustrd
                                                ' element, and iNo_Of_Chars is the total allowed.
                                                ' For example, Norwegian PayType D allows 350 in
                                                ' total, split into up to five 70-character Ustrd
                                                ' elements.
                                                iMaxLenPayeeMessage = 0
                                                If oPayment.PayType = "I" Then
                                                    ' International payments allow 140 characters in
                                                    ' each Ustrd, and Russia caps the total at 130.
                                                    iMaxLenPayeeMessage = 140
                                                    If eCountryName = BabelFiles.CountryName.Russia Then
                                                        iNo_Of_Chars = 130
                                                    Else
                                                        iNo_Of_Chars = 140
                                                    End If
                                                Else
                                                    Select Case eCountryName
                                                        Case BabelFiles.CountryName.Sweden
                                                            iMaxLenPayeeMessage = 50
                                                            ' A limit of 0 means any text exceeds it. Normal
                                                            ' control then cuts the text to nothing, and no
                                                            ' Ustrd is written.
                                                            If oPayment.PayType <> "D" Then
                                                                iNo_Of_Chars = 0
                                                            Else
                                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                                    ' Swedish domestic payments to an ordinary bank
                                                                    ' account allow only 11 characters in total.
                                                                    iNo_Of_Chars = 11
                                                                Else
                                                                    iNo_Of_Chars = 1250
                                                                End If
                                                            End If
                                                        Case BabelFiles.CountryName.Finland
                                                            iMaxLenPayeeMessage = 140
                                                            iNo_Of_Chars = 140
                                                        Case BabelFiles.CountryName.Norway
                                                            iMaxLenPayeeMessage = 70
                                                            If oPayment.PayType <> "D" Then
                                                                iNo_Of_Chars = 0
                                                            Else
                                                                iNo_Of_Chars = 350
                                                            End If
                                                        Case BabelFiles.CountryName.Denmark
                                                            iMaxLenPayeeMessage = 140
                                                            If oPayment.PayType <> "D" Then
                                                                iNo_Of_Chars = 0
                                                            Else
                                                                If Not EmptyString(oPayment.E_Account) Then
                                                                    iNo_Of_Chars = 1400
                                                                Else
                                                                    iNo_Of_Chars = 140
                                                                End If
                                                            End If
                                                        Case BabelFiles.CountryName.Baltic
                                                            iMaxLenPayeeMessage = 140
                                                            iNo_Of_Chars = 140
                                                        Case BabelFiles.CountryName.Poland
                                                            iMaxLenPayeeMessage = 70
                                                            iNo_Of_Chars = 1680
                                                        Case BabelFiles.CountryName.Russia
                                                            iMaxLenPayeeMessage = 140
                                                            iNo_Of_Chars = 200
                                                        Case BabelFiles.CountryName.Germany
                                                            iMaxLenPayeeMessage = 70
                                                            iNo_Of_Chars = 140
                                                        Case BabelFiles.CountryName.USA
                                                            iMaxLenPayeeMessage = 70
                                                            iNo_Of_Chars = 70
                                                        Case BabelFiles.CountryName.Great_Britain
                                                            ' High-value (priority) payments allow longer text
                                                            If oPayment.Priority Then
                                                                iMaxLenPayeeMessage = 70
                                                                iNo_Of_Chars = 140
                                                            Else
                                                                ' British payments without priority allow 18
                                                                ' characters.
                                                                iMaxLenPayeeMessage = 18
                                                                iNo_Of_Chars = 18
                                                            End If
                                                        Case BabelFiles.CountryName.Canada
                                                            iMaxLenPayeeMessage = 140
                                                            ' Canada sets a total of 0, so any free text is over
                                                            ' the limit.
                                                            iNo_Of_Chars = 0
                                                        Case Else
                                                            iMaxLenPayeeMessage = 140
                                                            iNo_Of_Chars = 140
                                                    End Select
                                                End If

                                                ' Tight control adds a warning and keeps the full
                                                ' text, and normal control cuts it to the limit.
                                                ' Without control, the text is cut only when
                                                ' bUse_AddPayment is set; otherwise it goes out
                                                ' whole, in more chunks.
                                                If Len(sTmp) > iNo_Of_Chars Then
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        sValidationError = "INFOTOBENEFICIARY"
                                                        sMessage = LRS(15153, iNo_Of_Chars.ToString, Len(sTmp).ToString, oPayment.E_Name)
                                                        iError = 1
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                        sTmp = Left(sTmp, iNo_Of_Chars)
                                                    Else
                                                        If bUse_AddPayment Then
                                                            sTmp = Left(sTmp, iNo_Of_Chars)
                                                        End If
                                                    End If
                                                End If
                                                ' Replace all invalid characters
                                                sTmp = ValidateISO20022Characters(sTmp, "INFOTOBENEFICIARY")

                                                ' iMaxLenPayeeMessage must be positive, or Mid never
                                                ' shortens sTmp and the loop does not end. For
                                                ' example, 130 characters at 50 per element give
                                                ' Ustrd elements of 50, 50 and 30.
                                                Do While Len(sTmp) > 0
                                                    ' For example, Norwegian domestic text of 200
                                                    ' characters gives Ustrd elements of 70, 70 and 60.
                                                    ow.WriteStartElement("Ustrd")
                                                    ow.WriteString(Left(sTmp, iMaxLenPayeeMessage))
                                                    ow.WriteEndElement() 'Ustrd
                                                    sTmp = Mid(sTmp, iMaxLenPayeeMessage + 1)
                                                Loop

                                            End If

                                            If bExportStructuredRemittanceInfo Then

                                                ' For structured remittance, iNo_Of_Chars is the
                                                ' maximum number of invoices and iMaxLenPayeeMessage
                                                ' the maximum invoice-number length. For example,
                                                ' Swedish bankgiro allows 15 invoices with numbers
                                                ' cut to 25. Unlisted countries allow 9999 invoices
                                                ' of up to 35 characters.
                                                iNo_Of_Chars = 9999
                                                iMaxLenPayeeMessage = 35

                                                ' Max number of invoices and length of invoiceno per country
                                                Select Case eCountryName
                                                    Case BabelFiles.CountryName.Sweden
                                                        ' Swedish bankgiro allows 15 invoices with numbers
                                                        ' of up to 25 characters, and plusgiro allows 300
                                                        ' invoices of up to 35.
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                            iNo_Of_Chars = 15
                                                            iMaxLenPayeeMessage = 25
                                                        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                            iNo_Of_Chars = 300
                                                        End If
                                                    Case BabelFiles.CountryName.Finland
                                                        If bIsSEPAPayment Then
                                                            iNo_Of_Chars = 9
                                                        ElseIf oPayment.PayType <> "I" And oPayment.PayType <> "D" Then
                                                            iNo_Of_Chars = 1
                                                        Else
                                                            If EmptyString(oPayment.E_Account) Then
                                                                iNo_Of_Chars = 1
                                                            End If
                                                        End If
                                                    ' Norway keeps the defaults of 9999 invoices and 35
                                                    ' characters.
                                                    Case BabelFiles.CountryName.Norway
                                                    Case BabelFiles.CountryName.Denmark
                                                        iNo_Of_Chars = 1
                                                    Case BabelFiles.CountryName.Estonia, BabelFiles.CountryName.Latvia, BabelFiles.CountryName.Lithuania
                                                        iNo_Of_Chars = 1
                                                End Select

                                                ' Exceeding the invoice count only adds a warning;
                                                ' all invoices are still written.
                                                If oPayment.Invoices.Count > iNo_Of_Chars Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        sValidationError = "INFOTOBENEFICIARY"
                                                        sMessage = LRS(15152, oPayment.E_Name, CStr(iNo_Of_Chars))
                                                        iError = 1   'WARNING
                                                        AddToErrorArray(sValidationError, sMessage, iError)
                                                    End If
                                                End If

                                                For Each oInvoice In oPayment.Invoices
                                                    ' bOKToExport is reused once more here, as a flag
                                                    ' for each invoice.
                                                    bOKToExport = True
                                                    ' If no amount on an invoice, don't export, except for SE giro accounts
                                                    If oInvoice.MON_InvoiceAmount <> 0 Then
                                                        bOKToExport = True
                                                    Else
                                                        ' Zero-amount invoices are kept only for Swedish
                                                        ' bankgiro and plusgiro creditor accounts.
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Or oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                            bOKToExport = True
                                                        Else
                                                            bOKToExport = False
                                                        End If
                                                    End If

                                                    If bOKToExport Then

                                                        ow.WriteStartElement("Strd")
                                                        ' Domestic, non-Baltic invoices with a Unique_Id are
                                                        ' sent as a creditor reference (SCOR) instead of
                                                        ' document info. International and Baltic invoices
                                                        ' always use document info with the invoice number.
                                                        If oPayment.PayType = "I" Or IsBaltic(eCountryName) Then
                                                            ' IsBaltic is given the debtor country, so this test
                                                            ' follows the payer's bank.
                                                            bUseBESTUSTRD = False
                                                        Else
                                                            If Not EmptyString(oInvoice.Unique_Id) Then
                                                                bUseBESTUSTRD = True
                                                            Else
                                                                bUseBESTUSTRD = False
                                                            End If
                                                        End If
                                                        If Not bUseBESTUSTRD Then

                                                            ow.WriteStartElement("RfrdDocInf")
                                                            ow.WriteStartElement("Tp")
                                                            ow.WriteStartElement("CdOrPrtry")
                                                            ow.WriteStartElement("Cd")
                                                            ' The small negative threshold treats zero and
                                                            ' rounding noise as an invoice. Only clearly
                                                            ' negative amounts become credit notes (CREN). The
                                                            ' amount itself is always written as a positive
                                                            ' value.
                                                            If oInvoice.MON_InvoiceAmount > -0.0000000001 Then
                                                                ow.WriteString("CINV")
                                                            Else
                                                                ow.WriteString("CREN")
                                                            End If
                                                            ow.WriteEndElement() ' Cd
                                                            ow.WriteEndElement() ' CdOrPrtry
                                                            ow.WriteEndElement() ' Tp

                                                            ow.WriteStartElement("Nb")
                                                            ' The invoice number is cut to the length for its
                                                            ' country, with no cleaning and no warning.
                                                            ow.WriteString(Left(oInvoice.InvoiceNo, iMaxLenPayeeMessage))
                                                            ow.WriteEndElement() 'Nb
                                                            If eCountryName = BabelFiles.CountryName.Finland Or eCountryName = BabelFiles.CountryName.Sweden Then
                                                                ' Don't export RltdDt for Finnish and Swedish payments
                                                            Else
                                                                sTmp = oInvoice.InvoiceDate
                                                                If Not EmptyString(sTmp) Then
                                                                    ow.WriteStartElement("RltdDt")
                                                                    ' Invoice dates starting with 200 to 203 are read as
                                                                    ' year-first. Otherwise the year is the last four
                                                                    ' characters. A 10-character value such as
                                                                    ' dd.MM.yyyy takes the month from positions 4–5, and
                                                                    ' an 8-character ddMMyyyy takes it from positions
                                                                    ' 3–4.
                                                                    If Left(sTmp, 3) = "200" Or Left(oInvoice.InvoiceDate, 3) = "201" Or Left(oInvoice.InvoiceDate, 3) = "202" Or Left(oInvoice.InvoiceDate, 3) = "203" Then
                                                                        ow.WriteString(FormatISO20022Date(oInvoice.InvoiceDate))
                                                                    Else
                                                                        If sTmp.Length = 10 Then
                                                                            ow.WriteString(Right(sTmp, 4) & "-" & Mid(sTmp, 4, 2) & "-" & Left(sTmp, 2))
                                                                        Else
                                                                            ow.WriteString(Right(sTmp, 4) & "-" & Mid(sTmp, 3, 2) & "-" & Left(sTmp, 2))
                                                                        End If
                                                                    End If
                                                                    ow.WriteEndElement() 'RltdDt
                                                                End If
                                                            End If
                                                            ow.WriteEndElement() ' RfrdDocInf
                                                        End If

                                                        ' RfrdDocAmt is written for every exported invoice,
                                                        ' whether the invoice uses document info or a
                                                        ' creditor reference.
                                                        ow.WriteStartElement("RfrdDocAmt")

                                                        ' Use RmtdAmt for invoice, and CdtNoteAmt for CreditNote
                                                        If oInvoice.MON_InvoiceAmount > -0.0000000001 Then
                                                            ow.WriteStartElement("RmtdAmt")
                                                        Else
                                                            ow.WriteStartElement("CdtNoteAmt")
                                                        End If

                                                        ' This is the same currency written for InstdAmt. It
                                                        ' is empty when the payment's two currencies differ.
                                                        ow.WriteStartAttribute("Ccy")
                                                        ow.WriteValue(sTransactionCurrency)
                                                        ow.WriteEndAttribute()
                                                        ow.WriteString(ConvertFromAmountToString(Math.Abs(oInvoice.MON_InvoiceAmount), , "."))

                                                        ow.WriteEndElement() ' RmtdAmt / CdtNoteAmt
                                                        ow.WriteEndElement() ' RfrdDocAmt

                                                        If bUseBESTUSTRD Then

                                                            ' iNo_Of_Lines is the maximum reference length. It
                                                            ' is 16 for international payments, 25 for Swedish
                                                            ' bankgiro and Norway, 20 for Finland and Estonia,
                                                            ' and 35 otherwise. Longer references only add a
                                                            ' warning under tight control and are written in
                                                            ' full.
                                                            iNo_Of_Lines = 35
                                                            If oPayment.PayType = "I" Then
                                                                iNo_Of_Lines = 16
                                                            Else
                                                                Select Case eCountryName
                                                                    Case BabelFiles.CountryName.Sweden
                                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                            iNo_Of_Lines = 25
                                                                        End If
                                                                    Case BabelFiles.CountryName.Finland
                                                                        iNo_Of_Lines = 20
                                                                    Case BabelFiles.CountryName.Norway
                                                                        iNo_Of_Lines = 25
                                                                    Case BabelFiles.CountryName.Estonia
                                                                        iNo_Of_Lines = 20
                                                                    Case BabelFiles.CountryName.USA
                                                                        iNo_Of_Lines = 35
                                                                    Case BabelFiles.CountryName.Canada
                                                                        iNo_Of_Lines = 35
                                                                    Case Else
                                                                        iNo_Of_Lines = 35
                                                                End Select
                                                            End If

                                                            If Len(Trim(oInvoice.Unique_Id)) > iNo_Of_Lines Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    sValidationError = "INFOTOBENEFICIARY"
                                                                    sMessage = LRS(15163, iNo_Of_Lines.ToString, oInvoice.Unique_Id, oPayment.E_Name)
                                                                    iError = 1 'warning
                                                                    AddToErrorArray(sValidationError, sMessage, iError)
                                                                End If
                                                            End If

                                                            ' The reference is trimmed and written in full, with
                                                            ' the fixed type code SCOR.
                                                            ow.WriteStartElement("CdtrRefInf")
                                                            ow.WriteStartElement("Tp")
                                                            ow.WriteStartElement("CdOrPrtry")
                                                            ow.WriteStartElement("Cd")
                                                            ow.WriteString("SCOR")
                                                            ow.WriteEndElement() ' Cd
                                                            ow.WriteEndElement() ' CdOrPrtry
                                                            ow.WriteEndElement() ' Tp
                                                            ow.WriteStartElement("Ref")
                                                            ow.WriteString(Trim(oInvoice.Unique_Id))
                                                            ow.WriteEndElement() 'Ref
                                                            ow.WriteEndElement() 'CdtrRefInf
                                                        End If

                                                        ow.WriteEndElement() 'Strd
                                                    End If
                                                Next

                                            End If

                                            ' The same two flags that opened RmtInf close it, so
                                            ' the open and the close always pair up.
                                            If bExportFreeMessage Or bExportStructuredRemittanceInfo Then
                                                ow.WriteEndElement() 'RmtInf
                                            End If

                                            ow.WriteEndElement() ' CdtTrfTxInf

                                            ' This records the PmtInfId and MsgId against the
                                            ' payment's generated reference, inside the
                                            ' transaction opened at the start. A row count of zero
                                            ' is accepted. Single quotes are doubled so that
                                            ' values stay inside the SQL literals.
                                            If bUseSQLServer Then
                                                ' The value stored as the file reference is the last
                                                ' 35 characters of the message reference, the same
                                                ' text written as MsgId.
                                                sSQL = "UPDATE Payment SET Ref_Own_Batch_BBGenerated = '" & Replace(sContinuousNumber, "'", "''") & "'," & _
                                                    " Ref_Own_BabelFile_BBGenerated = '" & Replace(Right(sMessageReference, 35), "'", "''")
                                                sSQL = sSQL & "' WHERE Company_ID = " & iCompany_ID.ToString & _
                                                    " AND Ref_Own_PelnoVikGenerated = '" & Replace(oPayment.Ref_Own_PelnoVikGenerated.Trim, "'", "''") & "'"

                                                oDAL.SQL = sSQL
                                                If oDAL.ExecuteNonQuery Then
                                                    If oDAL.RecordsAffected = 0 Then
                                                    Else
                                                    End If
                                                Else
                                                    ' A failed update throws and leaves the transaction
                                                    ' uncommitted, and the Finally block then closes the
                                                    ' connection.
                                                    Throw New System.Exception(LRSCommon(45002) & oDAL.ErrorMessage)
                                                End If
                                            End If

                                            ' Exported is set after the database update, so a
                                            ' payment whose update failed is never marked.
                                            oPayment.Exported = True

                                        End If  ' If bExportPayment Then

                                    Next
                                    ' RemoveSpecialMark clears the marks set in this pass, so the
                                    ' next call to MarkIdenticalPayments starts with no marks.
                                    oGroupPayment.RemoveSpecialMark()
                                    ' Leaving as soon as every payment is exported avoids empty
                                    ' passes. Otherwise the loop stops after Payments.Count
                                    ' passes.
                                    If oGroupPayment.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If

                                Next lCounter
                            End If
                        Next
                    End If
                Next
                ' Each new PmtInf closes the one before it when it starts. So whenever anything
                ' was written, exactly one PmtInf is still open here.
                If bExportContent Then
                    ' This closes the last open PmtInf. CstmrCdtTrfInitn and Document were created
                    ' through the DOM and need no end call.
                    ow.WriteEndElement()
                End If
                ow.Close()
            End Using

            ' The namespace is declared only after all content is written, and only as plain
            ' attributes. The nodes themselves keep an empty namespace URI in memory, and the
            ' unprefixed XPath lookups below depend on that. When the file is saved, the xmlns
            ' attribute places every element in the pain.001.001.03 namespace for anyone reading
            ' the file.
            sNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"
            sSchemaLocation = "http://www.w3.org/2001/XMLSchema-instance"
            oNode.SetAttribute("xmlns", sNamespace)
            oNode.SetAttribute("xmlns:xsi", sSchemaLocation)
            ' sSchemaLocation holds the XML Schema instance namespace URI, not a location. Passing
            ' it as the namespace argument is what makes this attribute xsi:schemaLocation.
            oNode.SetAttribute("schemaLocation", sSchemaLocation, "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03 pain.001.001.03.xsd")

            ' find element to place NbOfTxs before
            xmlBabelRoot = xmlDocument.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr")
            ' Grpg is never written in this function, so the lookup falls back to InitgPty, and
            ' NbOfTxs lands between CreDtTm and InitgPty. Under Option Strict Off, the XmlNode
            ' results are cast to XmlElement implicitly.
            xmlE_elmGrpHdr = xmlDocument.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr/Grpg")
            If xmlE_elmGrpHdr Is Nothing Then
                xmlE_elmGrpHdr = xmlDocument.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr/InitgPty")
            End If

            xnErrElement = xmlDocument.CreateElement("NbOfTxs")
            ' nNoOfPayments counts CdtTrfTxInf elements across all PmtInf blocks. For example, two
            ' PmtInf blocks with 3 and 2 transactions give 5.
            xnErrElement.InnerText = nNoOfPayments.ToString

            ' When no payment was exported there is no GrpHdr, and nothing is inserted.
            If Not xmlBabelRoot Is Nothing Then xmlBabelRoot.InsertBefore(xnErrElement, xmlE_elmGrpHdr)
            xmlBabelRoot = Nothing
            xmlE_elmGrpHdr = Nothing
            xnErrElement = Nothing
            xml_nodNew = Nothing
            oNode = Nothing

            ' The file is always saved first. If nothing was exported it is deleted again, which
            ' also removes any earlier file at that path.
            xmlDocument.Save(sFILE_Name)

            xmlDocument = Nothing

            If Not bExportContent Then
                'Don't save document
                oFs = New Scripting.FileSystemObjectClass
                ' The second argument forces the delete even when the file is read-only.
                oFs.DeleteFile(sFILE_Name, True)

            Else
                oFs = New Scripting.FileSystemObjectClass
                ' At run time, the first XSD is used only under control. Otherwise the plain
                ' pain.001.001.03 XSD is used whenever it is present. If the XSD file is absent,
                ' validation is skipped without notice.
                If RunTime() Then
                    ' The XSD for this gateway is looked for only at run time, and under NoControl
                    ' it is not used even when present.
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.03_ValrobexeGateway.xsd") Then
                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                            ' Validate XML against XSD-file
                            XMLValidate(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.03_ValrobexeGateway.xsd", _
                                        "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03", sFILE_Name, False, Nothing)
                        End If
                    End If
                Else
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\mapping\pain.001.001.03.xsd") Then
                        XMLValidate(My.Application.Info.DirectoryPath & "\Mapping\pain.001.001.03.xsd", "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03", sFILE_Name, False, Nothing)
                    End If
                End If

                ' Warnings are as fatal as errors here. Under control, or outside run time, any
                ' entry in aValidationError stops the export with the collected list, after the
                ' file has already been saved.
                If bValidationErrorExists Then
                    ' aValidationError and the two flags are not declared here. They hold what was
                    ' collected through AddToErrorArray. At run time under NoControl the entries
                    ' are ignored and the saved file stays.
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Or Not RunTime() Then
                        ' Loop through all content of aValidationError
                        For Each sTmp In aValidationError
                            sErrorList = sErrorList & sTmp & vbCrLf
                        Next
                        'Bad format in the produced XML-file
                        Throw New System.Exception(LRS(35074, sErrorList))
                    End If
                ElseIf bValidationWarningExists Then
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Or Not RunTime() Then
                        ' Loop through all content of aValidationError
                        For Each sTmp In aValidationError
                            sErrorList = sErrorList & sTmp & vbCrLf
                        Next
                        'Bad format in the produced XML-file
                        Throw New System.Exception(LRS(35074, sErrorList))
                    End If
                End If

            End If

            ' The commit happens only after the file has passed validation.
            If bUseSQLServer Then
                If Not oDAL Is Nothing Then
                    ' TEST_CommitTrans makes all the payment updates of this call permanent at the
                    ' same time.
                    oDAL.TEST_CommitTrans()
                End If
            End If
            If Not oGroupPayment Is Nothing Then
                oGroupPayment = Nothing
            End If

        Catch ex As Exception

            ' The Catch only drops references. The database transaction is left uncommitted, and
            ' the connection is closed in Finally.
            If Not xmlBabelRoot Is Nothing Then
                xmlBabelRoot = Nothing
            End If
            If Not xmlE_elmGrpHdr Is Nothing Then
                xmlE_elmGrpHdr = Nothing
            End If
            If Not xnErrElement Is Nothing Then
                xnErrElement = Nothing
            End If
            If Not oNode Is Nothing Then
                oNode = Nothing
            End If
            If Not xml_nodNew Is Nothing Then
                xml_nodNew = Nothing
            End If
            If Not xmlDocument Is Nothing Then
                xmlDocument = Nothing
            End If
            If Not oGroupPayment Is Nothing Then
                oGroupPayment = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
            ' Callers receive a plain Exception whose message starts with the source tag and
            ' carries the original message.
            Throw New System.Exception("(BB)Source: WriteISO_20022NordeaeGateway" & vbCrLf & ex.Message)

        Finally
            ' Finally runs after success and after failure, once the Catch has rethrown.
            If Not xmlBabelRoot Is Nothing Then
                xmlBabelRoot = Nothing
            End If
            If Not xmlE_elmGrpHdr Is Nothing Then
                xmlE_elmGrpHdr = Nothing
            End If
            If Not xnErrElement Is Nothing Then
                xnErrElement = Nothing
            End If
            If Not oNode Is Nothing Then
                oNode = Nothing
            End If
            If Not xml_nodNew Is Nothing Then
                xml_nodNew = Nothing
            End If
            If Not oXMLDeclaration Is Nothing Then
                oXMLDeclaration = Nothing
            End If
            If Not xmlDocument Is Nothing Then
                xmlDocument = Nothing
            End If
            If Not oGroupPayment Is Nothing Then
                oGroupPayment = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
            If bUseSQLServer Then
                If Not oDAL Is Nothing Then
                    ' Close runs whether or not the commit happened.
                    oDAL.Close()
                    oDAL = Nothing
                End If
            End If
        End Try

        ' The function always returns True; every failure is reported by an exception instead.
        WriteISO_NordeaeGateway_Pain_001_001_03 = True

    End Function

End Module
