Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
Partial Module WriteISO20022

    ''' <summary>
    ''' Returns True only when the whole file was built and saved; every failure reaches the caller
    ''' as an exception rethrown from the Catch block with this method's name in front of the
    ''' message. Of the ByRef inputs, the code reads oBabelFiles, bVB_MultiFiles, sFILE_Name,
    ''' iVB_Format_ID, sVB_ClientNo, sSpecial and eBank, and it changes properties on the payment
    ''' objects themselves, such as Exported, IsSEPA, E_Account, E_CountryCode, E_AccountType and
    ''' MON_TransferCurrency, so callers see those changes after the call.
    ''' </summary>
    Public Function WriteISO_20022SEB_Pain_001_001_03(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean

        ' Payment-information
        Dim oXmlDocument As System.Xml.XmlDocument
        Dim oXmlDeclaration As System.Xml.XmlDeclaration
        Dim oXmlComment As System.Xml.XmlComment
        ' oXmlGrpHdr, oXmlGrpg and oXmlNbOfTxs are used only in the post-processing after the
        ' writer closes; oXmlGrpg is first the node NbOfTxs is inserted before in GrpHdr, then
        ' PmtTpInf in each PmtInf, and oXmlNbOfTxs holds first NbOfTxs and then CtrlSum elements.
        Dim oXmlElement, oXmlMainElement, oXmlGrpHdr, oXmlGrpg, oXmlNbOfTxs As System.Xml.XmlElement
        Dim sNamespace, sXsiNamespace As String
        ' Per-PmtInf amount total, rebuilt from the InstdAmt texts already in the tree rather than
        ' from the payment objects, so it always matches what the file actually contains.
        Dim nCtrlSum As Double
        ' oXmlNodeList holds every PmtInf node; oXmlNodeListPmtInf holds the InstdAmt nodes of the
        ' PmtInf currently being totalled.
        Dim oXmlNodeList, oXmlNodeListPmtInf As System.Xml.XmlNodeList
        Dim oGroupPayments As GroupPayments
        ' lPmtInfCounter is reused: first as the grouping-pass counter for each batch, later as
        ' the index over the PmtInf nodes during post-processing; lPaymentCounter only indexes
        ' InstdAmt nodes there.
        Dim lPmtInfCounter As Long = 0
        Dim lPaymentCounter As Long = 0
        ' Becomes True when the first PmtInf header is written and is never set back, so every
        ' later header first closes the PmtInf before it; the last one is closed once after all
        ' loops.
        Dim bPmtInfIsOpenForNewPayments As Boolean = False
        ' Set True at the start of each grouping pass and when the per-PmtInf payment cap is
        ' exceeded; the next written payment then opens a new PmtInf and clears it.
        Dim bPmtInfExported As Boolean = False
        Dim bAccountOK As Boolean = False
        ' Debtor account of the last profile lookup; the lookup is repeated only when a payment's
        ' I_Account differs from it, so consecutive payments from the same account reuse the
        ' company name, currency, country and BIC found before.
        Dim sI_Account As String = ""
        Dim sClientCurrencyCode As String = ""
        ' The same selection test is applied at three levels: bFileNameOut for a whole babel file,
        ' bCargoExported for a batch, bCdtInfExported for a single payment within a grouping pass.
        Dim bFileNameOut, bCargoExported, bCdtInfExported As Boolean

        ' Used only at the end, to delete an empty output file or to check whether a schema file
        ' exists.
        Dim oFs As Scripting.FileSystemObject
        Dim bPrintBankAdress As Boolean
        Dim bExportoBabel As Boolean = False
        ' False until GrpHdr is written for the first exported payment, so a file holds at most
        ' one GrpHdr, taken from that payment's babel file and company.
        Dim bMultiOrGrouped As Boolean = False

        Dim sTxt As String = ""
        Dim bPstAdrAdded As Boolean = False
        Dim nPos As Integer = -1
        ' Counts every CdtTrfTxInf written; after the writer closes it becomes GrpHdr/NbOfTxs and
        ' is then reused as the per-PmtInf transaction counter.
        Dim nSum As Double = 0
        Dim nSumOneBatch As Double = 0
        ' MsgId of the group header; also the prefix of generated PmtInfIds and the file reference
        ' stored back to the database for each payment.
        Dim sMsgId As String = ""
        Dim sCompanyName As String = ""
        Dim sCompanyNo As String = ""
        Dim sDivision As String = ""
        ' Set as soon as any client is met in the profile search; it separates "clients exist but
        ' none owns the account" from "no clients at all".
        Dim bClientFound As Boolean = False
        ' 1-based position of the payment among those written in the current grouping pass; reset
        ' at the start of each pass and used in the generated PmtInfId.
        Dim lCargoBatchCounter As Long = 0
        ' Number of PmtInf headers written so far, so it is 0 while the first header's PmtInfId is
        ' built.
        Dim lPmtInfNumber As Long = 0
        ' Holds the PmtInfId of the open PmtInf; each payment written under it stores this value
        ' in the database.
        Dim sCustomerReference As String
        Dim bPayeeAdded As Boolean = False
        ' Holds the SWIFTAddress of the matched debtor account: it is written as DbtrAgt/BIC,
        ' decides sCountryCode, and its characters 5-6 act as a fallback country code for Ctry
        ' elements.
        Dim sCdtrAgtFinInstnIdClrSysMmbIdMmbId As String = ""
        Dim bSEPAPayment As Boolean = False
        Dim bAddCdtr As Boolean = True
        Dim bOK_IBAN As Boolean = False
        Dim bIBANCorrect As Boolean = False
        ' sNationalCode and sNationalText are what RgltryRptg finally writes for the current
        ' payment; sNBCode and sNBText keep the profile's values across payments.
        Dim sNationalCode As String = "", sNationalText As String = ""
        Dim sNBCode As String = "", sNBText As String = ""
        ' bStateBankCode marks that an invoice supplied a code or text; bStateBankCodeRead stays
        ' True for the rest of the run once the profile values were loaded, so the setup is not
        ' read again.
        Dim bStateBankCode As Boolean
        Dim bStateBankCodeRead As Boolean = False
        ' True selects the structured postal address (StrtNm, PstCd, TwnNm, Ctry); False selects
        ' the AdrLine form with the derived country.
        Dim bChequeTransfer As Boolean = False
        ' Choose the remittance form: bUseOKNumber writes unstructured Ustrd text, bAddRgltryRptg
        ' writes structured Strd blocks per invoice; either one opens RmtInf.
        Dim bAddRgltryRptg As Boolean = False
        Dim bUseOKNumber As Boolean = False
        Dim sInvoiceText As String = ""
        ' iMaxLenInfo caps the total length of a text field; iMaxLines is the size of each Ustrd
        ' piece the text is cut into.
        Dim iMaxLenInfo As Integer = 0, iMaxLines As Integer = 0
        ' Collects the validation messages, one per line, for the exception thrown after schema
        ' validation.
        Dim sStartElements As String = ""
        ' Currency written on InstdAmt; reused for the Ccy of structured invoice amounts and left
        ' empty when the payment's Amt could not be written.
        Dim sPayCurrency As String = ""
        ' sEndToEndName is the InstrId text; sEndToEnd is the EndToEndId, falling back to
        ' sEndToEndName.
        Dim sEndToEnd As String, sEndToEndName As String
        Dim sI_Country As String = ""
        ' Country derived from the debtor bank's BIC, not from the creditor; every
        ' country-specific Select Case below keys off it.
        Dim sCountryCode As BabelFiles.CountryName
        ' Used as the largest number of invoices allowed in the structured block for this payment.
        Dim iFreetext1CharacterCount As Integer
        ' Used as the number of characters of an invoice number that are written to Nb.
        Dim iEnderType As Integer
        ' True when an invoice with a Unique_Id is described by a creditor reference instead of
        ' invoice number and date.
        Dim bUseCommonReference As Boolean
        ' True means CdtrAgt and FinInstnId are open in the writer; later steps append
        ' ClrSysMmbId, Nm and PstlAdr into them, and both elements are closed together once.
        Dim bAddedCreditorBank As Boolean = False
        ' Set for debtor-bank countries that need a clearing code; when no branch type is given an
        ' error is logged under control.
        Dim bAddCrdtrAgt As Boolean
        ' In the creditor address block this only records that a two-letter country code is
        ' available for Ctry.
        Dim bIsIBAN As Boolean
        ' When True, the creditor's e_OrgNo is written as Cdtr/Id after the postal address.
        Dim bOrgNoNotUsed As Boolean
        ' Receives IsIBANNumber's integer result through Option Strict Off's implicit conversion;
        ' it is compared with 0 and -2 below.
        Dim nError As Scripting.Tristate
        Dim bAddInstrForCdtrAgt As Boolean = False
        ' bDomestic, bFIK and bUseClrSysMmbId are reset for each PmtInf header and, together with
        ' sTxt, decide whether PmtTpInf gets SvcLvl/Cd, SvcLvl/Prtry or no service level, and
        ' which LclInstrm follows.
        Dim bDomestic As Boolean = False
        Dim bFIK As Boolean = False
        Dim sLocalInstrument As String = ""
        Dim bUseClrSysMmbId As Boolean = False
        Dim bReportIsValid As Boolean = False
        ' Passed to MarkIdenticalPayments on every grouping pass; set only on the production path.
        Dim bInProduction As Boolean = False
        ' True in licensed runs; then over-long unstructured text is cut even with no control,
        ' where it would otherwise be written in full.
        Dim bIsUnitTest As Boolean = False
        Dim sOwnRef As String
        Dim sE_Account As String
        Dim sClearingCode As String
        ' Scheme code for the creditor's organisation number, chosen by debtor-bank country.
        Dim sPurpCd As String
        ' When True the current invoice gets a Strd block; it is False only for a zero-amount
        ' invoice on an account type other than bankgiro or plusgiro.
        Dim bDontOutputNothing As Boolean
        ' Limits the AdrLine split to two rounds, so at most two AdrLine elements are written per
        ' creditor.
        Dim iAdrLineCounter As Integer
        Dim sVersion As String = ""

        ' Opened only in licensed runs; its transaction is rolled back in Catch and committed in
        ' Finally.
        Dim oMyDal As DAL = Nothing
        Dim sSQL As String = ""
        Dim bOK As Boolean = True
        ' Set to 1 only in licensed runs and used as Company_ID in the reference update.
        Dim iVB_Company_ID As Integer
        Dim bObjLicensed As Boolean = False

        ' InStr follows Option Compare Text, so the marker is found regardless of case; a licensed
        ' installation also writes the generated references back to the database.
        Dim oLicense As New License
        If InStr(oLicense.LicServicesAvailable, "SEB") <> 0 Then
            bObjLicensed = True
        End If

        ' One particular sSpecial value selects normal control; licensed and production runs both
        ' use no control. eControlLevel is not declared here, so the level set now also governs
        ' every AddToErrorArray and Err.Raise check below and any code that reads it afterwards.
        If sSpecial = "VECTOR" Then
            bReportIsValid = True
            eControlLevel = BabelFiles.ControlLevel.NormalControl
        ElseIf bObjLicensed Then
            ' Running automaticly scheduled, use some other checks
            bIsUnitTest = True
            bReportIsValid = True
            eControlLevel = BabelFiles.ControlLevel.NoControl
            oMyDal = New DAL
            oMyDal.TypeOfDB = DAL.DatabaseType.BBDB
            ' A failed connection throws before the Try block starts, so neither Catch nor Finally
            ' runs for it and no transaction is open.
            If Not oMyDal.ConnectToDB() Then
                Throw New System.Exception(oMyDal.ErrorMessage)
            End If
            oMyDal.TEST_UseCommitFromOutside = True
            oMyDal.TEST_BeginTrans()
            iVB_Company_ID = 1
        Else
            ' in Production, when running from VB.NET
            eControlLevel = BabelFiles.ControlLevel.NoControl
            ' Only the production path sets this, so MarkIdenticalPayments gets False in the other
            ' two modes.
            bInProduction = True
        End If

        ' Cap on payments in one PmtInf; once more than this many are counted, the next payment
        ' opens a new PmtInf and the counter restarts at 1.
        Dim iPmtInfCount As Integer = 9999
        ' Counts written payments since the last cap-triggered split; it is not reset when a new
        ' group opens its own PmtInf, so the cap applies to that running count.
        Dim iCurrentPaymentInPmtInfCount As Integer = 0

        Try

            ' Initialize groupingobject
            oGroupPayments = New GroupPayments
            ' The grouper keeps these settings for the whole run; each batch is handed to it below
            ' before MarkIdenticalPayments is called.
            oGroupPayments.GroupCrossBorderPayments = True
            If sSpecial = "VALROBEX_PAIN001_SE" Then
                ' Grouping rules as standard pain.001
                oGroupPayments.SetGroupingParameters(True, True, False, True, False, True, False, False, False)
            Else
                oGroupPayments.SetGroupingParameters(True, True, False, True, False, True, False, False, False)
            End If

            oXmlDocument = New System.Xml.XmlDocument()
            ' Set PreserveWhitespace to keep CRLFs
            oXmlDocument.PreserveWhitespace = True

            ' At this point there is no root, so DocumentElement is Nothing and InsertBefore with
            ' a null reference node appends; the declaration therefore becomes the document's
            ' first child.
            oXmlDeclaration = oXmlDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            oXmlMainElement = oXmlDocument.CreateElement("Document")
            oXmlDocument.InsertBefore(oXmlDeclaration, oXmlDocument.DocumentElement)

            ' RunTime() picks where the product version is read: next to the running application,
            ' or from a fixed build-output path during development.
            If RunTime() Then
                Dim oFileInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll")
                ' Temporary. remove .0. from 3.0.0.0 for interim versions
                sVersion = Replace(oFileInfo.ProductVersion, ".0.", ".")
            Else
                Dim oFileInfo As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo("C:\Projects.net\PelnoVik\Bin\x86\release\vbbabel.dll")
                ' Temporary. remove .0. from 3.0.0.0 for interim versions
                sVersion = Replace(oFileInfo.ProductVersion, ".0.", ".")
            End If

            ' Set a reference to the root.
            oXmlMainElement = oXmlDocument.CreateElement("Document")
            ' Insert the root into the document and after the declaration node.
            oXmlDocument.InsertBefore(oXmlDeclaration, oXmlDocument.DocumentElement)
            ' The creator comment carrying sVersion is added for every bank value except the one
            ' tested here; it is appended before the root, so it precedes Document in the output.
            If eBank <> BabelFiles.Bank.Ing_Bank_NL Then
                oXmlComment = oXmlDocument.CreateComment("Created by PelnoVik from Example Vendor AS, version " & sVersion)
                oXmlDocument.AppendChild(oXmlComment)
            End If
            ' Order of children after this line: declaration, optional comment, then Document.
            oXmlDocument.AppendChild(oXmlMainElement)


            ' CstmrCdtTrfInitn is the parent under which the writer appends GrpHdr and every
            ' PmtInf.
            oXmlElement = oXmlDocument.CreateElement("CstmrCdtTrfInitn")
            oXmlMainElement.AppendChild(oXmlElement)

            ' The writer appends nodes under CstmrCdtTrfInitn; every WriteStartElement below needs
            ' a matching WriteEndElement on the same path, because the open elements are tracked
            ' only by the writer's nesting. The tree is queried only after this Using block, once
            ' the writer is closed.
            Using oXmlWriter As System.Xml.XmlWriter = oXmlElement.CreateNavigator().AppendChild()
                ' First pass per babel file: decide whether it holds anything for this output
                ' before any of its batches is processed.
                For Each oBabel In oBabelFiles
                    bFileNameOut = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' Selection rule shared by all three levels: same output format, not
                            ' yet exported and, in multi-file mode, the same client number
                            ' compared case-insensitively. The inner length test does not change
                            ' the outcome: any payment whose VB_ClientNo equals sVB_ClientNo is
                            ' selected, empty or not.
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                If Not bVB_MultiFiles Then
                                    bFileNameOut = True
                                Else
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                bFileNameOut = True
                                            End If
                                        Else
                                            bFileNameOut = True
                                        End If
                                    End If
                                End If
                            End If
                            ' A zero-amount payment clears the flag, so a babel file whose only
                            ' candidates have zero amounts is skipped; the search stops at the
                            ' first payment that leaves the flag True.
                            If oPayment.MON_InvoiceAmount = 0 Then
                                bFileNameOut = False
                            End If
                            If bFileNameOut Then
                                Exit For
                            End If
                        Next oPayment
                        If bFileNameOut Then
                            Exit For
                        End If
                    Next oBatch
                    ' Only babel files with at least one selectable payment reach the writing
                    ' code.
                    If bFileNameOut Then
                        If oBabel.ImportFormat = BabelFiles.FileType.PAYMUL Then
                            ' Spesial code for PayMul DK
                            bReportIsValid = True
                        End If

                        ' Second pass, per batch: the same selection decides whether this batch
                        ' has anything to write, again ignoring zero amounts.
                        For Each oBatch In oBabel.Batches
                            bCargoExported = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                    If Not bVB_MultiFiles Then
                                        bCargoExported = True
                                    Else
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bCargoExported = True
                                                End If
                                            Else
                                                bCargoExported = True
                                            End If
                                        End If
                                    End If
                                End If

                                If oPayment.MON_InvoiceAmount = 0 Then
                                    bCargoExported = False
                                End If
                                If bCargoExported Then
                                    Exit For
                                End If
                            Next oPayment
                            If bCargoExported Then
                                ' SEPA classification is computed once per batch and stored on
                                ' each payment; IsSEPAPaymentSet stops it being recomputed on a
                                ' later call. The BIC passed in is whatever the last account
                                ' lookup left, empty before the first lookup.
                                If Not oBatch.IsSEPAPaymentSet Then
                                    oBatch.IsSEPAPaymentSet = True
                                    ' IsSEPAPayment attribute set both foreach payment and for the batch
                                    For Each oPayment In oBatch.Payments
                                        If IsSEPAPayment(oPayment, sCdtrAgtFinInstnIdClrSysMmbIdMmbId, True, False) Then
                                            oPayment.IsSEPA = True
                                        Else
                                            oPayment.IsSEPA = False
                                        End If
                                    Next oPayment
                                End If

                                ' First we have to mark all payments due to Grouping:
                                For lPmtInfCounter = 1 To oBatch.Payments.Count
                                    ' Each pass of the enclosing loop writes one group:
                                    ' bPmtInfExported forces a fresh PmtInf, the grouper marks the
                                    ' payments of the next group with SpecialMark, and only marked
                                    ' payments are written. The number of passes is capped at the
                                    ' batch's payment count, and the loop ends early once the
                                    ' grouper reports all payments exported.
                                    bPmtInfExported = True
                                    lCargoBatchCounter = 0
                                    oGroupPayments.Batch = oBatch
                                    ' Must run after the batch is assigned to the grouper on the
                                    ' line above; RemoveSpecialMark is called after the pass,
                                    ' before the next MarkIdenticalPayments.
                                    oGroupPayments.MarkIdenticalPayments(bInProduction)
                                    For Each oPayment In oBatch.Payments
                                        bCdtInfExported = False
                                        ' Same selection rule as in the two scans above, now per
                                        ' payment inside the grouping pass.
                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And oPayment.Exported = False Then
                                            If Not bVB_MultiFiles Then
                                                bCdtInfExported = True
                                            Else
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                            bCdtInfExported = True
                                                        End If
                                                    Else
                                                        bCdtInfExported = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If bCdtInfExported Then
                                            ' Payments without SpecialMark belong to another group
                                            ' and are left for a later pass.
                                            If oPayment.SpecialMark Then
                                                'OK
                                            Else
                                                'A "brother" has earlier marked this Payment as an exported
                                                bCdtInfExported = False
                                            End If
                                        End If

                                        ' Any zero-amount payment met in the batch is flagged
                                        ' Exported and never written, whether or not it belongs to
                                        ' this output.
                                        If oPayment.MON_InvoiceAmount = 0 Then
                                            oPayment.Exported = True
                                            bCdtInfExported = False
                                        End If

                                        If bCdtInfExported Then
                                            ' Counted before the PmtInf header is built, so the
                                            ' first payment of a pass contributes 1 to a generated
                                            ' PmtInfId.
                                            lCargoBatchCounter = lCargoBatchCounter + 1
                                            'Accountnumber changed
                                            If oPayment.I_Account <> sI_Account Then
                                                bAccountOK = False
                                                sI_Country = ""
                                                If oPayment.VB_ProfileInUse Then
                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups
                                                        For Each oClient In oFilesetup.Clients
                                                            bClientFound = True
                                                            ' Cleared for each client searched, so a currency is
                                                            ' left only by the client that owns the matching
                                                            ' account.
                                                            sClientCurrencyCode = ""
                                                            For Each oAccount In oClient.Accounts
                                                                ' Always set I_Account, even if not matching
                                                                sI_Account = oPayment.I_Account
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bAccountOK = True
                                                                Else
                                                                    sE_Account = oAccount.ConvertedAccount
                                                                    If Not EmptyString(sE_Account) And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                        bAccountOK = True
                                                                    End If
                                                                End If
                                                                ' The three Exit For steps leave the account, client
                                                                ' and file-setup loops at the first match, keeping
                                                                ' the loop variables on the matching objects.
                                                                If bAccountOK Then
                                                                    sClientCurrencyCode = oAccount.CurrencyCode
                                                                    sI_Country = oAccount.AccountCountryCode
                                                                    sCdtrAgtFinInstnIdClrSysMmbIdMmbId = Trim(oAccount.SWIFTAddress)
                                                                    Exit For
                                                                End If
                                                            Next
                                                            If bAccountOK Then
                                                                Exit For
                                                            End If
                                                        Next
                                                        If bAccountOK Then
                                                            Exit For
                                                        End If
                                                    Next

                                                    ' oClient still refers to the client that owned the
                                                    ' match. With clients present but no match, the
                                                    ' names are blanked and error 35072 is raised below;
                                                    ' with no clients at all, the profile's own company
                                                    ' name and number are used.
                                                    If bAccountOK Then
                                                        sCompanyName = ValidateISO20022Characters(oClient.Name, "")
                                                        sCompanyNo = oClient.CompNo
                                                        ' 03.09.2019 - new extension
                                                        sDivision = oClient.Division
                                                    ElseIf bClientFound Then
                                                        sCompanyName = ""
                                                        sCompanyNo = ""
                                                    Else
                                                        sCompanyName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                        sCompanyNo = oPayment.VB_Profile.CompanyNo
                                                    End If

                                                    ' Both company name and number are required;
                                                    ' Err.Raise jumps to the Catch block, which rolls
                                                    ' back and rethrows, so one missing value stops the
                                                    ' whole file.
                                                    If EmptyString(sCompanyName) Then
                                                        Err.Raise(35072, "WriteISO_20022SEB_Pain_001_001_03", LRS(35072, oPayment.I_Account))
                                                    End If
                                                    If EmptyString(sCompanyNo) Then
                                                        Err.Raise(35073, "WriteISO_20022SEB_Pain_001_001_03", LRS(35073, oPayment.I_Account))
                                                    End If
                                                End If
                                            End If

                                            ' The debtor BIC is checked for every written payment,
                                            ' including those that reused an earlier lookup; a
                                            ' value left by a previous payment passes.
                                            If EmptyString(sCdtrAgtFinInstnIdClrSysMmbIdMmbId) Then
                                                Err.Raise(15144, "WriteISO_20022SEB_Pain_001_001_03", LRS(15144, " "))
                                            End If
                                            ' Taken from the per-batch classification stored on
                                            ' the payment above.
                                            bSEPAPayment = oPayment.IsSEPA

                                            ' Only 8- or 11-character BICs are accepted; the
                                            ' debtor bank's country is then derived from it and
                                            ' drives the country-specific choices for this
                                            ' payment.
                                            If Len(sCdtrAgtFinInstnIdClrSysMmbIdMmbId) <> 8 And Len(sCdtrAgtFinInstnIdClrSysMmbIdMmbId) <> 11 Then
                                                Err.Raise(15144, "WriteISO_20022SEB_Pain_001_001_03", LRS(15144, oPayment.BANK_I_SWIFTCode))
                                            Else
                                                sCountryCode = FindCountryNameFromSWIFT(sCdtrAgtFinInstnIdClrSysMmbIdMmbId)
                                            End If

                                            ' The debtor account currency must have exactly three
                                            ' characters, for example "EUR"; an empty value also
                                            ' raises.
                                            If Len(sClientCurrencyCode) <> 3 Then
                                                Err.Raise(15144, "WriteISO_20022SEB_Pain_001_001_03", LRS(15145, oPayment.I_Account))
                                            End If

                                            ' For a Swedish debtor bank and a non-"I" payment to a
                                            ' non-IBAN account with no account type,
                                            ' FindTypeOfSwedishAccount tries to classify the
                                            ' creditor account. If it cannot, control above none
                                            ' logs error 35024, no control falls back to bankgiro,
                                            ' and sClearingCode is logged in both cases.
                                            If oPayment.PayType <> "I" And sCountryCode = BabelFiles.CountryName.Sweden Then
                                                sE_Account = oPayment.E_Account
                                                ' Under Option Strict Off the integer result is used
                                                ' as a Boolean, so any non-zero code, -1 or -2
                                                ' included, counts as IBAN.
                                                If Not IsIBANNumber(sE_Account, False, False, "") Then
                                                    'Check if we could find the type of account
                                                    sClearingCode = ""
                                                    If oPayment.E_AccountType = BabelFiles.AccountType.NoAccountType Then
                                                        If Not FindTypeOfSwedishAccount(oPayment, sClearingCode) Then
                                                            If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                AddToErrorArray("E_Account", LRS(35024, oPayment.E_Account), "0")
                                                            Else
                                                                oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                            End If
                                                            AddToErrorArray("E_Account", sClearingCode, "0")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            ' Marks that something was written: it decides whether
                                            ' the last PmtInf is closed after the loops and
                                            ' whether the file is kept or deleted.
                                            bExportoBabel = True

                                            '******* Start of Header for batch
                                            If Not bMultiOrGrouped Then

                                                ' The group header is written once, for the first
                                                ' payment that reaches this point; its name and
                                                ' organisation number come from that payment's
                                                ' account lookup. NbOfTxs is not written here but
                                                ' inserted into GrpHdr after the writer closes.
                                                oXmlWriter.WriteStartElement("GrpHdr")

                                                sMsgId = ""

                                                ' A present EDI_MessageNo becomes MsgId after
                                                ' character validation; otherwise
                                                ' CreateMessageReference builds one from the babel
                                                ' file.
                                                If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                    sMsgId = ValidateISO20022Characters(oBabel.EDI_MessageNo, "")
                                                Else
                                                    sMsgId = CreateMessageReference(oBabel, 0)
                                                End If
                                                ' Right keeps the last 35 characters, so a
                                                ' 40-character value loses its first 5.
                                                sTxt = Right(sMsgId, 35)

                                                oXmlWriter.WriteStartElement("MsgId")
                                                oXmlWriter.WriteString(sTxt)
                                                oXmlWriter.WriteEndElement()

                                                sTxt = ""
                                                ' One Now value feeds both parts so date and time
                                                ' cannot straddle midnight; the result is local time
                                                ' as yyyy-MM-ddTHH:mm:ss with no zone offset.
                                                Dim dNow As Date = Now
                                                sTxt = Format(dNow, "yyyy-MM-dd")
                                                sTxt = sTxt & "T"
                                                sTxt = sTxt & Format(dNow, "HH:mm:ss")
                                                oXmlWriter.WriteStartElement("CreDtTm")
                                                oXmlWriter.WriteString(sTxt)
                                                oXmlWriter.WriteEndElement()

                                                ' InitgPty carries the company name and its number
                                                ' under OrgId/Othr with scheme code CUST; the seven
                                                ' end calls below close Cd, SchmeNm, Othr, OrgId,
                                                ' Id, InitgPty and GrpHdr in that order.
                                                oXmlWriter.WriteStartElement("InitgPty")
                                                oXmlWriter.WriteStartElement("Nm")
                                                oXmlWriter.WriteString(sCompanyName)
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteStartElement("Id")
                                                oXmlWriter.WriteStartElement("OrgId")
                                                oXmlWriter.WriteStartElement("Othr")
                                                oXmlWriter.WriteStartElement("Id")
                                                oXmlWriter.WriteString(sCompanyNo)
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteStartElement("SchmeNm")
                                                oXmlWriter.WriteStartElement("Cd")
                                                oXmlWriter.WriteString("CUST")
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()

                                                ' Blocks any further GrpHdr for the rest of the
                                                ' file, across all babel files and batches.
                                                bMultiOrGrouped = True

                                            End If

                                            ' Once the running count passes iPmtInfCount, a new
                                            ' PmtInf starts with this payment counted as 1; for
                                            ' example the 10000th counted payment starts a new
                                            ' header.
                                            iCurrentPaymentInPmtInfCount = iCurrentPaymentInPmtInfCount + 1
                                            If iCurrentPaymentInPmtInfCount > iPmtInfCount Then
                                                bPmtInfExported = True
                                                iCurrentPaymentInPmtInfCount = 1
                                            End If

                                            '******* Start of Header for each PmtInf
                                            If bPmtInfExported Then
                                                ' Closes the previous PmtInf; only the very first
                                                ' header skips this, because the flag stays True
                                                ' from then on.
                                                If bPmtInfIsOpenForNewPayments Then oXmlWriter.WriteEndElement()

                                                bPmtInfExported = False
                                                oXmlWriter.WriteStartElement("PmtInf")

                                                sTxt = ""
                                                ' PmtInfId takes one of three forms, each cut to its
                                                ' last 35 characters: for sSpecial values with the
                                                ' tested prefix, the batch's own reference if any
                                                ' plus babel, batch and payment indexes; otherwise
                                                ' the batch reference plus the payment index;
                                                ' otherwise MsgId followed by zero-padded counters.
                                                If Left(sSpecial, 16) = "VALROBEX_PAIN001" Then
                                                    ' Must include FileNumber
                                                    If EmptyString(oBatch.REF_Own) Then
                                                        sOwnRef = Right(ValidateISO20022Characters(oBabel.Index.ToString & "-" & oBatch.Index.ToString & "-" & oPayment.Index.ToString, ""), 35)
                                                    Else
                                                        sOwnRef = Right(ValidateISO20022Characters(Trim$(oBatch.REF_Own) & "-" & oBabel.Index.ToString & "-" & oBatch.Index.ToString & "-" & oPayment.Index.ToString, ""), 35)
                                                    End If
                                                ElseIf Len(oBatch.REF_Own) > 0 Then
                                                    sOwnRef = Right(ValidateISO20022Characters(Trim$(oBatch.REF_Own) & "-" & oPayment.Index.ToString, ""), 35)
                                                Else
                                                    ' MsgId is followed by the babel index padded to 4
                                                    ' digits, the PmtInf number to 5 and the payment
                                                    ' position to 8. Example: babel index 1, first
                                                    ' PmtInf, first payment of the pass appends "0001",
                                                    ' "00000", "00000001"; with a long MsgId only the
                                                    ' rightmost 35 characters remain, so the start of
                                                    ' MsgId is dropped.
                                                    sOwnRef = Right$(sMsgId & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lPmtInfNumber.ToString, 5, "0") & PadLeft(lCargoBatchCounter.ToString, 8, "0"), 35)
                                                End If
                                                oXmlWriter.WriteStartElement("PmtInfId")
                                                ' Kept so that every payment written under this
                                                ' PmtInf stores the same PmtInfId in the database.
                                                sCustomerReference = sOwnRef
                                                oXmlWriter.WriteString(sOwnRef)
                                                oXmlWriter.WriteEndElement()

                                                sTxt = ""
                                                ' The payment method is CHK only when a cheque type
                                                ' is set and the payment is "I" or comes from a
                                                ' British or Danish debtor bank; every other case,
                                                ' cheque or not, becomes TRF.
                                                If oPayment.PayType = "I" Then
                                                    If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                        sTxt = "TRF"
                                                    Else
                                                        sTxt = "CHK"
                                                    End If
                                                Else
                                                    If sCountryCode = BabelFiles.CountryName.Great_Britain Or sCountryCode = BabelFiles.CountryName.Denmark Then
                                                        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                            sTxt = "TRF"
                                                        Else
                                                            sTxt = "CHK"
                                                        End If
                                                    Else
                                                        sTxt = "TRF"
                                                    End If
                                                End If
                                                oXmlWriter.WriteStartElement("PmtMtd")
                                                oXmlWriter.WriteString(sTxt)
                                                oXmlWriter.WriteEndElement()

                                                oXmlWriter.WriteStartElement("BtchBookg")
                                                ' BtchBookg is "false" when the profile asks for
                                                ' single bookings and "true" otherwise.
                                                If oPayment.VB_Profile.SEPASingle Then
                                                    oXmlWriter.WriteString("false")
                                                Else
                                                    oXmlWriter.WriteString("true")
                                                End If
                                                oXmlWriter.WriteEndElement()

                                                ' sTxt starts empty so that a branch that sets no
                                                ' service level, the Danish FIK case, still ends
                                                ' with SvcLvl/Cd NURG below.
                                                sTxt = ""
                                                ' Tag PmtTpInf
                                                oXmlWriter.WriteStartElement("PmtTpInf")
                                                ' PmtTpInf is built from the payment that opens the
                                                ' PmtInf; later payments in the same group share it.
                                                bDomestic = False
                                                bFIK = False
                                                bUseClrSysMmbId = False
                                                ' SEPA payments use SEPA, "I" payments choose URGP,
                                                ' SDVA or NURG from Priority and ToOwnAccount, and
                                                ' all other payments follow the debtor bank's
                                                ' country.
                                                If bSEPAPayment Then
                                                    sTxt = "SEPA"
                                                    bDomestic = True
                                                ElseIf oPayment.PayType = "I" Then
                                                    If oPayment.Priority Then
                                                        sTxt = "URGP"
                                                    ElseIf oPayment.ToOwnAccount Then
                                                        sTxt = "SDVA"
                                                    Else
                                                        sTxt = "NURG"
                                                    End If
                                                    bDomestic = True
                                                Else  '(Inland) 
                                                    ' Each country branch sets a code and whether it
                                                    ' goes out as SvcLvl/Cd through bDomestic. Swedish
                                                    ' payments get MPNS or SDVA but bDomestic stays
                                                    ' False, so no SvcLvl is written for them; Norwegian
                                                    ' payments that are neither priority nor own-account
                                                    ' go out as SvcLvl/Prtry MPNS.
                                                    Select Case sCountryCode
                                                        Case BabelFiles.CountryName.Canada, BabelFiles.CountryName.USA
                                                            If oPayment.Priority Then
                                                                sTxt = "SDVA"
                                                            Else
                                                                sTxt = "NURG"
                                                            End If
                                                            bDomestic = True
                                                        Case BabelFiles.CountryName.Finland
                                                            If oPayment.Priority Or oPayment.ToOwnAccount Then
                                                                sTxt = "SDVA"
                                                            Else
                                                                sTxt = "NURG"
                                                            End If
                                                            bDomestic = True
                                                        Case BabelFiles.CountryName.Denmark
                                                            If oPayment.Priority Or oPayment.ToOwnAccount Then
                                                                sTxt = "SDVA"
                                                                bDomestic = True
                                                            Else
                                                                ' Danish FIK pay codes select a proprietary local
                                                                ' instrument written as LclInstrm/Prtry; for example
                                                                ' pay code "311" gives IBK01, and bDomestic False
                                                                ' together with the empty sTxt yields SvcLvl/Cd
                                                                ' NURG.
                                                                If IsFIK(oPayment.PayCode) Then
                                                                    bFIK = True
                                                                    Select Case oPayment.PayCode
                                                                        Case "304"
                                                                            sLocalInstrument = "IBK04"
                                                                        Case "311"
                                                                            sLocalInstrument = "IBK01"
                                                                        Case "315"
                                                                            sLocalInstrument = "IBK15"
                                                                        Case "371"
                                                                            sLocalInstrument = "IBK71"
                                                                        Case "373"
                                                                            sLocalInstrument = "IBK73"
                                                                        Case "375"
                                                                            sLocalInstrument = "IBK75"
                                                                    End Select
                                                                    bDomestic = False
                                                                Else
                                                                    ' Standard giro,
                                                                    sTxt = "MPNS"
                                                                    bDomestic = True
                                                                End If

                                                            End If

                                                        Case BabelFiles.CountryName.Great_Britain
                                                            If oPayment.Priority Then
                                                                sTxt = "URGP"
                                                            ElseIf oPayment.ToOwnAccount Then
                                                                sTxt = "SDVA"
                                                            Else
                                                                sTxt = "MPNS"
                                                            End If
                                                            bDomestic = True
                                                        Case BabelFiles.CountryName.Germany
                                                            If oPayment.Priority Then
                                                                sTxt = "URGP"
                                                            ElseIf oPayment.ToOwnAccount Then
                                                                sTxt = "SDVA"
                                                            Else
                                                                sTxt = "NURG"
                                                            End If
                                                            bDomestic = True

                                                        Case BabelFiles.CountryName.Norway
                                                            If oPayment.Priority Then
                                                                sTxt = "URGP"
                                                                bDomestic = True
                                                            ElseIf oPayment.ToOwnAccount Then
                                                                sTxt = "SDVA"
                                                                bDomestic = True
                                                            Else
                                                                sTxt = "MPNS"
                                                                bUseClrSysMmbId = True
                                                            End If

                                                        Case BabelFiles.CountryName.Poland
                                                            If oPayment.Priority Then
                                                                sTxt = "URGP"
                                                            ElseIf oPayment.ToOwnAccount Then
                                                                sTxt = "SDVA"
                                                            Else
                                                                sTxt = "MPNS"
                                                            End If
                                                            bDomestic = True
                                                        Case BabelFiles.CountryName.Russia
                                                            sTxt = "NURG"
                                                            bDomestic = True
                                                        Case BabelFiles.CountryName.Sweden
                                                            If oPayment.Priority Then
                                                                sTxt = "SDVA"
                                                            Else
                                                                sTxt = "MPNS"
                                                            End If
                                                        Case Else
                                                            If oPayment.Priority Then
                                                                sTxt = "URGP"
                                                            Else
                                                                sTxt = "NURG"
                                                            End If
                                                            bDomestic = True
                                                    End Select
                                                End If
                                                ' Decision: bDomestic or an empty sTxt gives
                                                ' SvcLvl/Cd with sTxt or NURG; otherwise
                                                ' bUseClrSysMmbId gives SvcLvl/Prtry; otherwise
                                                ' nothing is written. Example: a Swedish domestic
                                                ' non-priority payment has MPNS but neither flag, so
                                                ' it gets no SvcLvl.
                                                If bDomestic Or EmptyString(sTxt) Then
                                                    oXmlWriter.WriteStartElement("SvcLvl")
                                                    oXmlWriter.WriteStartElement("Cd")
                                                    If EmptyString(sTxt) Then
                                                        oXmlWriter.WriteString("NURG")
                                                    Else
                                                        oXmlWriter.WriteString(sTxt)
                                                    End If
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement() ' End SvcLvl
                                                ElseIf bUseClrSysMmbId Then
                                                    oXmlWriter.WriteStartElement("SvcLvl")
                                                    oXmlWriter.WriteStartElement("Prtry")
                                                    oXmlWriter.WriteString(sTxt)
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement() ' End SvcLvl
                                                Else
                                                    ' International, but not SEPA
                                                    ' Do nothing
                                                End If

                                                ' SEPA payments get no LclInstrm; FIK payments their
                                                ' proprietary code, "I" payments Cd IN, and all
                                                ' others Cd DO.
                                                If bSEPAPayment Then
                                                    ' Do nothing
                                                ElseIf bFIK Then
                                                    oXmlWriter.WriteStartElement("LclInstrm")
                                                    oXmlWriter.WriteStartElement("Prtry")
                                                    oXmlWriter.WriteString(sLocalInstrument)
                                                    oXmlWriter.WriteEndElement() ' End Prtry
                                                    oXmlWriter.WriteEndElement()
                                                ElseIf oPayment.PayType = "I" Then
                                                    oXmlWriter.WriteStartElement("LclInstrm")
                                                    oXmlWriter.WriteStartElement("Cd")
                                                    oXmlWriter.WriteString("IN")
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                Else
                                                    oXmlWriter.WriteStartElement("LclInstrm")
                                                    oXmlWriter.WriteStartElement("Cd")
                                                    oXmlWriter.WriteString("DO")
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                End If
                                                ' PayType "S" adds category purpose SALA whether or
                                                ' not the payment is SEPA.
                                                If oPayment.PayType = "S" Then
                                                    oXmlWriter.WriteStartElement("CtgyPurp")
                                                    oXmlWriter.WriteStartElement("Cd")
                                                    oXmlWriter.WriteString("SALA")
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                End If

                                                oXmlWriter.WriteEndElement() ' End PmtTpInf

                                                sTxt = ""
                                                ' The sentinel payment date tested here is replaced
                                                ' by today's local date; any other value goes
                                                ' through FormatISO20022Date.
                                                If oPayment.DATE_Payment = "19900101" Then
                                                    sTxt = Format(Now, "yyyy-MM-dd")
                                                Else
                                                    sTxt = FormatISO20022Date(oPayment.DATE_Payment)
                                                End If
                                                oXmlWriter.WriteStartElement("ReqdExctnDt")
                                                oXmlWriter.WriteString(sTxt)
                                                oXmlWriter.WriteEndElement() ' End ReqdExctnDt

                                                'Senders name
                                                oXmlWriter.WriteStartElement("Dbtr")

                                                sTxt = ""
                                                bPayeeAdded = False
                                                ' The debtor name is the payer name when given, else
                                                ' the company name from the lookup. More than 40
                                                ' characters logs error 15141, but the name is still
                                                ' written, cut to 70.
                                                If Not EmptyString(oPayment.I_Name) Then
                                                    sTxt = ValidateISO20022Characters(oPayment.I_Name, "I_Name")
                                                    bPayeeAdded = True
                                                Else
                                                    sTxt = sCompanyName
                                                End If

                                                If Not EmptyString(sTxt) Then
                                                    If Len(sTxt) > 40 Then
                                                        AddToErrorArray("I_Name", LRS(15141), "0")
                                                    End If
                                                    oXmlWriter.WriteStartElement("Nm")
                                                    oXmlWriter.WriteString(Left(sTxt, 70))
                                                    oXmlWriter.WriteEndElement()
                                                End If

                                                ' Except for Finnish debtor banks, a non-empty
                                                ' client division becomes Dbtr/Id under OrgId/Othr
                                                ' with scheme CUST.
                                                If sCountryCode <> BabelFiles.CountryName.Finland Then
                                                    If Not EmptyString(sDivision) Then
                                                        oXmlWriter.WriteStartElement("Id")
                                                        oXmlWriter.WriteStartElement("OrgId")
                                                        oXmlWriter.WriteStartElement("Othr")
                                                        oXmlWriter.WriteStartElement("Id")
                                                        oXmlWriter.WriteString(sDivision)
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteStartElement("SchmeNm")
                                                        oXmlWriter.WriteStartElement("Cd")
                                                        oXmlWriter.WriteString("CUST")
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                End If

                                                oXmlWriter.WriteEndElement() '  End Dbtr

                                                oXmlWriter.WriteStartElement("DbtrAcct")
                                                oXmlWriter.WriteStartElement("Id")
                                                sTxt = ""
                                                sTxt = oPayment.I_Account

                                                ' IsIBANNumber returns -1 for an IBAN and -2 for one
                                                ' that is logged as error 15142 under control; both
                                                ' are written as IBAN. Any other result writes the
                                                ' account under Othr with a scheme code.
                                                nPos = IsIBANNumber(sTxt, True, False, "")
                                                ' We use IBAN for all international payments and where the given entry is IBAN by nature
                                                If nPos = -1 Then
                                                    oXmlWriter.WriteStartElement("IBAN")
                                                    oXmlWriter.WriteString(sTxt)
                                                    oXmlWriter.WriteEndElement()
                                                ElseIf nPos = -2 Then
                                                    oXmlWriter.WriteStartElement("IBAN")
                                                    oXmlWriter.WriteString(sTxt)
                                                    oXmlWriter.WriteEndElement()
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("I_Account", LRS(15142, sTxt), "0")
                                                    End If
                                                Else
                                                    oXmlWriter.WriteStartElement("Othr")
                                                    oXmlWriter.WriteStartElement("Id")
                                                    oXmlWriter.WriteString(sTxt)
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteStartElement("SchmeNm")
                                                    oXmlWriter.WriteStartElement("Cd")
                                                    ' The scheme code for a non-IBAN debtor account
                                                    ' depends on the debtor BIC. For the first BIC
                                                    ' tested, pay codes 341 to 350 give BBAN and
                                                    ' anything else BGNR, so an empty pay code, Val 0,
                                                    ' gives BGNR; the two BICs in the next test always
                                                    ' give BGNR, other BICs BBAN.
                                                    If sCdtrAgtFinInstnIdClrSysMmbIdMmbId = "NDEASESS" Then
                                                        If Val(oPayment.PayCode) > 340 And Val(oPayment.PayCode) < 351 Then
                                                            oXmlWriter.WriteString("BBAN")
                                                        Else
                                                            oXmlWriter.WriteString("BGNR")
                                                        End If
                                                    ElseIf sCdtrAgtFinInstnIdClrSysMmbIdMmbId = "BGABSESG" Or sCdtrAgtFinInstnIdClrSysMmbIdMmbId = "BGABSESS" Then
                                                        oXmlWriter.WriteString("BGNR")
                                                    Else
                                                        oXmlWriter.WriteString("BBAN")
                                                    End If


                                                    ' These three ends close Cd, SchmeNm and Othr; Id
                                                    ' and DbtrAcct are closed after the If for both
                                                    ' branches.
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                End If
                                                oXmlWriter.WriteEndElement()  'End Id
                                                oXmlWriter.WriteEndElement()  'End DbtrAcct

                                                oXmlWriter.WriteStartElement("DbtrAgt")
                                                oXmlWriter.WriteStartElement("FinInstnId")
                                                'SEPA is sensitive for lower/upper case
                                                oXmlWriter.WriteStartElement("BIC")
                                                ' The debtor agent is the matched account's BIC,
                                                ' written exactly as stored after Trim.
                                                oXmlWriter.WriteString(sCdtrAgtFinInstnIdClrSysMmbIdMmbId)
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement() '  End DbtrAgt

                                                ' Advanced after the header so the next PmtInfId
                                                ' uses the next number; bPmtInfIsOpenForNewPayments
                                                ' now makes the next header close this PmtInf first.
                                                lPmtInfNumber = lPmtInfNumber + 1
                                                bPmtInfIsOpenForNewPayments = True
                                            End If


                                            ' Children of CdtTrfTxInf are written in the order the
                                            ' pain.001.001.03 sequence requires (PmtId, Amt,
                                            ' XchgRateInf, ChrgBr, IntrmyAgt1, CdtrAgt, Cdtr,
                                            ' CdtrAcct, InstrForCdtrAgt, Purp, RgltryRptg,
                                            ' RmtInf), so a new element must be inserted at its
                                            ' matching point.
                                            oXmlWriter.WriteStartElement("CdtTrfTxInf")
                                            ' Counts transactions for GrpHdr/NbOfTxs across the
                                            ' whole file, not per PmtInf.
                                            nSum = nSum + 1

                                            ' InstrId comes from the generated own reference when
                                            ' it exists and the profile's end-to-end setting is
                                            ' on, otherwise from the trimmed REF_Own.
                                            If Not EmptyString(oPayment.Ref_Own_PelnoVikGenerated) And oPayment.VB_Profile.EndToEndRefFromPelnoVik Then
                                                sEndToEndName = oPayment.Ref_Own_PelnoVikGenerated.Trim
                                            Else
                                                sEndToEndName = Trim(oPayment.REF_Own)
                                            End If

                                            oXmlWriter.WriteStartElement("PmtId")
                                            If Not EmptyString(sEndToEndName) Then
                                                oXmlWriter.WriteStartElement("InstrId")
                                                sEndToEndName = ValidateISO20022Characters(sEndToEndName, "PAYERSREFERENCE")
                                                ' Under control a validated reference longer than 35
                                                ' characters is logged as error 15183 instead of
                                                ' being written; with no control it is written at
                                                ' any length.
                                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                    ' New 250518
                                                    If Len(sEndToEndName) > 35 Then
                                                        AddToErrorArray("PAYERSREFERENCE", LRS(15183, 35), "1")
                                                    Else
                                                        oXmlWriter.WriteString(sEndToEndName)
                                                    End If
                                                Else
                                                    oXmlWriter.WriteString(sEndToEndName)
                                                End If
                                                oXmlWriter.WriteEndElement()
                                            End If
                                            ' EndToEndId prefers REF_EndToEnd and falls back to
                                            ' the validated InstrId text; with neither, no
                                            ' EndToEndId is written.
                                            If Not EmptyString(oPayment.REF_EndToEnd) Then
                                                sEndToEnd = ValidateISO20022Characters(oPayment.REF_EndToEnd, "")
                                            Else
                                                sEndToEnd = sEndToEndName
                                            End If
                                            If Not EmptyString(sEndToEnd) Then
                                                oXmlWriter.WriteStartElement("EndToEndId")
                                                oXmlWriter.WriteString(sEndToEnd)
                                                oXmlWriter.WriteEndElement()
                                            End If


                                            oXmlWriter.WriteEndElement() ' End PmtId

                                            '******* Start of Amount
                                            ' Changed 04.03.2019
                                            If EmptyString(oPayment.MON_TransferCurrency) Then oPayment.MON_TransferCurrency = oPayment.MON_InvoiceCurrency

                                            ' An empty transfer currency has just been filled from
                                            ' the invoice currency on the payment itself, so this
                                            ' check only catches codes whose length is not three.
                                            If Len(oPayment.MON_TransferCurrency) <> 3 Then
                                                AddToErrorArray("MON_TransferCurrency", LRS(15147, oPayment.MON_InvoiceCurrency), "1")
                                            End If

                                            ' A SEPA payment in any currency other than EUR is
                                            ' logged as error 15155 but still written.
                                            If bSEPAPayment And oPayment.MON_TransferCurrency <> "EUR" Then
                                                AddToErrorArray("MON_TransferCurrency", LRS(15155), "1")
                                            End If
                                            sPayCurrency = ""
                                            ' Amt is written only when invoice and transfer
                                            ' currency agree; otherwise error 15159 is logged, the
                                            ' transaction has no Amt, and sPayCurrency stays empty
                                            ' for its structured amounts.
                                            If oPayment.MON_InvoiceCurrency = oPayment.MON_TransferCurrency Or EmptyString(oPayment.MON_TransferCurrency) Then
                                                oXmlWriter.WriteStartElement("Amt")
                                                oXmlWriter.WriteStartElement("InstdAmt")
                                                oXmlWriter.WriteStartAttribute("Ccy")
                                                ' Because the transfer currency was filled above,
                                                ' this branch is taken only when the invoice
                                                ' currency is empty as well.
                                                If EmptyString(oPayment.MON_TransferCurrency) Then
                                                    oXmlWriter.WriteValue(oPayment.MON_InvoiceCurrency)
                                                    sPayCurrency = oPayment.MON_InvoiceCurrency
                                                Else
                                                    oXmlWriter.WriteValue(oPayment.MON_TransferCurrency)
                                                    sPayCurrency = oPayment.MON_TransferCurrency
                                                End If
                                                oXmlWriter.WriteEndAttribute()
                                                ' The amount is formatted by
                                                ' ConvertFromAmountToString with "." as decimal
                                                ' sign; the post-processing reads this text back to
                                                ' build CtrlSum.
                                                oXmlWriter.WriteString(ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "."))
                                                nSumOneBatch = nSumOneBatch + oPayment.MON_InvoiceAmount
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                            Else
                                                AddToErrorArray("MON_TransferCurrency", LRS(15159, oPayment.MON_TransferCurrency), "1")
                                            End If

                                            'Brukerstyrt valuta - Forward contractnumber
                                            If oPayment.FRW_ForwardContractRate <> 0 Then

                                                ' Any payment with a forward contract rate aborts
                                                ' the whole file here: Err.Raise goes to the Catch
                                                ' block, which rolls back and rethrows.
                                                Err.Raise(15146, "WriteISO_20022SEB_Pain_001_001_03", "ForwardContractRate: You've trying to create a sort of payment that is not possible in this format!" & vbCrLf & "Please contact Your dealer!")

                                                If EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                    AddToErrorArray("FRW_FORWARDCONTRACTNO", LRS(15132), "1")
                                                Else
                                                    oXmlWriter.WriteStartElement("XchgRateInf")
                                                    oXmlWriter.WriteStartElement("XchgRate")
                                                    oXmlWriter.WriteString(ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", "."))
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteStartElement("RateTp")
                                                    oXmlWriter.WriteString("SALE")
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteStartElement("CtrctId")
                                                    oXmlWriter.WriteString(Trim(oPayment.FRW_ForwardContractNo))
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()

                                                End If

                                                'Brukerstyrt valuta - Rate Agreed 
                                            ElseIf oPayment.ERA_ExchRateAgreed <> 0 Then

                                                ' An agreed exchange rate aborts the whole file in
                                                ' the same way.
                                                Err.Raise(15146, "WriteISO_20022SEB_Pain_001_001_03", "ExchangerateAgreed: You've trying to create a sort of payment that is not possible in this format!" & vbCrLf & "Please contact Your dealer!")

                                                If EmptyString(oPayment.ERA_DealMadeWith) Then
                                                    AddToErrorArray("ERA_DEALMADEWITH", LRS(15133), "1")
                                                Else

                                                    oXmlWriter.WriteStartElement("XchgRateInf")
                                                    oXmlWriter.WriteStartElement("XchgRate")
                                                    oXmlWriter.WriteString(ConvertFromAmountToString(oPayment.FRW_ForwardContractRate, "", "."))
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteStartElement("RateTp")
                                                    oXmlWriter.WriteString("AGRD")
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteStartElement("CtrctId")
                                                    oXmlWriter.WriteString(ValidateISO20022Characters(Trim(oPayment.ERA_DealMadeWith), "ERA_DEALMADEWITH"))
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                End If
                                            End If

                                            '***** Start of Charges
                                            oXmlWriter.WriteStartElement("ChrgBr")

                                            ' For Norwegian, Swedish, Danish and British debtor
                                            ' banks, "D" payments always get SHAR. Otherwise the
                                            ' two charge flags decide: both set gives DEBT, either
                                            ' one alone gives SHAR, neither gives CRED.
                                            If sCountryCode = BabelFiles.CountryName.Norway And oPayment.PayType = "D" Then
                                                ' Seems as SEB always put in SHAR
                                                oXmlWriter.WriteString("SHAR")
                                            ElseIf sCountryCode = BabelFiles.CountryName.Sweden And oPayment.PayType = "D" Then
                                                ' Seems as SEB always put in SHAR
                                                oXmlWriter.WriteString("SHAR")
                                                ' 17.12.2019
                                            ElseIf sCountryCode = BabelFiles.CountryName.Denmark And oPayment.PayType = "D" Then
                                                ' Seems as SEB always put in SHAR
                                                oXmlWriter.WriteString("SHAR")
                                                ' 15.01.2020
                                            ElseIf sCountryCode = BabelFiles.CountryName.Great_Britain And oPayment.PayType = "D" Then
                                                ' Seems as SEB always put in SHAR
                                                oXmlWriter.WriteString("SHAR")
                                            Else

                                                If oPayment.MON_ChargeMeDomestic Then
                                                    If oPayment.MON_ChargeMeAbroad Then
                                                        oXmlWriter.WriteString("DEBT")
                                                    Else
                                                        ' New 22.02.2018
                                                        If bSEPAPayment Then
                                                            oXmlWriter.WriteString("SHAR")
                                                        Else
                                                            oXmlWriter.WriteString("SHAR")
                                                        End If
                                                    End If
                                                Else
                                                    If oPayment.MON_ChargeMeAbroad Then
                                                        oXmlWriter.WriteString("SHAR")
                                                    Else
                                                        oXmlWriter.WriteString("CRED")
                                                    End If
                                                End If
                                            End If

                                            oXmlWriter.WriteEndElement()
                                            '***** End of Charges

                                            'Intermediary Bank
                                            If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) And oPayment.PayType = "I" Then
                                                ' An intermediary bank on an "I" payment from a
                                                ' debtor bank in any of the six listed countries
                                                ' aborts the file when control is on; with no
                                                ' control it is written like any other.
                                                If sCountryCode = BabelFiles.CountryName.Canada Or sCountryCode = BabelFiles.CountryName.Denmark Or sCountryCode = BabelFiles.CountryName.Germany Or sCountryCode = BabelFiles.CountryName.Great_Britain Or sCountryCode = BabelFiles.CountryName.Lithuania Or sCountryCode = BabelFiles.CountryName.USA Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        Err.Raise(15146, "WriteISO_20022SEB_Pain_001_001_03", "Intermediary bank: The use of intermediary bank is not allowed for Canada, Denmark, Germany, UK, Lithusania or USA!" & vbCrLf & "Please contact Your dealer!")
                                                    End If
                                                End If
                                                ' Only tight control checks the intermediary BIC
                                                ' length, and then only logs it; the BIC is written
                                                ' trimmed either way.
                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                    If Len(oPayment.BANK_SWIFTCodeCorrBank) <> 8 And Len(oPayment.BANK_SWIFTCodeCorrBank) <> 11 Then
                                                        AddToErrorArray("BANK_SWIFTCODECORRBANK", LRS(15148, oPayment.BANK_SWIFTCodeCorrBank), "1")
                                                    End If
                                                End If
                                                oXmlWriter.WriteStartElement("IntrmyAgt1")
                                                oXmlWriter.WriteStartElement("FinInstnId")
                                                'SEPA is sensitive for lower/upper case
                                                oXmlWriter.WriteStartElement("BIC")
                                                oXmlWriter.WriteString(Trim(oPayment.BANK_SWIFTCodeCorrBank))
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                            End If

                                            'CreditorBank
                                            bAddedCreditorBank = False
                                            ' bAddCrdtrAgt is reset per payment, so only the
                                            ' current payment's country branch can demand a
                                            ' clearing code.
                                            bAddCrdtrAgt = False
                                            ' SEPA payments, except Finnish "D" ones, name the
                                            ' creditor bank by BIC; a wrong length is logged under
                                            ' control but still written.
                                            If bSEPAPayment And Not (sCountryCode = BabelFiles.CountryName.Finland And oPayment.PayType = "D") Then
                                                oXmlWriter.WriteStartElement("CdtrAgt")
                                                oXmlWriter.WriteStartElement("FinInstnId")
                                                If Len(oPayment.BANK_SWIFTCode) <> 8 And Len(oPayment.BANK_SWIFTCode) <> 11 Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BANK_SWIFTCODE", LRS(15148, oPayment.BANK_SWIFTCode), "1")
                                                    End If
                                                End If
                                                oXmlWriter.WriteStartElement("BIC")
                                                oXmlWriter.WriteString(oPayment.BANK_SWIFTCode)
                                                ' From here CdtrAgt and FinInstnId stay open; they
                                                ' are closed after the clearing-code and
                                                ' bank-address steps.
                                                bAddedCreditorBank = True
                                                oXmlWriter.WriteEndElement()
                                            Else
                                                ' For "I" payments with a creditor BIC the BIC is
                                                ' written, and a length other than 8 or 11 aborts
                                                ' the file under control.
                                                If oPayment.PayType = "I" And Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                    oXmlWriter.WriteStartElement("CdtrAgt")
                                                    oXmlWriter.WriteStartElement("FinInstnId")
                                                    oXmlWriter.WriteStartElement("BIC")
                                                    If Len(oPayment.BANK_SWIFTCode) <> 8 And Len(oPayment.BANK_SWIFTCode) <> 11 And Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                        If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                            Err.Raise(15146, "WriteISO_20022SEB_Pain_001_001_03", "No valid BIC-code is stated for this check-payment." & vbCrLf & "Please contact Your dealer!")
                                                        End If
                                                    End If
                                                    oXmlWriter.WriteString(oPayment.BANK_SWIFTCode)
                                                    bAddedCreditorBank = True
                                                    oXmlWriter.WriteEndElement()
                                                ElseIf oPayment.PayType = "D" Then
                                                    ' Domestic creditor-bank rules by debtor-bank
                                                    ' country: Finland and Poland write a BIC only when
                                                    ' it has 8 or 11 characters, Germany and Britain
                                                    ' only demand a clearing code, and Sweden uses a
                                                    ' clearing-system member id for non-IBAN accounts.
                                                    Select Case sCountryCode
                                                        Case BabelFiles.CountryName.Finland
                                                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                                If Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                                                                    oXmlWriter.WriteStartElement("CdtrAgt")
                                                                    oXmlWriter.WriteStartElement("FinInstnId")
                                                                    oXmlWriter.WriteStartElement("BIC")
                                                                    oXmlWriter.WriteString(oPayment.BANK_SWIFTCode)
                                                                    bAddedCreditorBank = True
                                                                    oXmlWriter.WriteEndElement()
                                                                Else
                                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                        AddToErrorArray("BANK_SWIFTCODE", LRS(15148, oPayment.BANK_SWIFTCode), "1")
                                                                    End If
                                                                End If
                                                            End If

                                                        Case BabelFiles.CountryName.Germany
                                                            bAddCrdtrAgt = True

                                                        Case BabelFiles.CountryName.Great_Britain
                                                            'Must have CdtrAgt
                                                            bAddCrdtrAgt = True
                                                        Case BabelFiles.CountryName.Poland
                                                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                                If Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                                                                    oXmlWriter.WriteStartElement("CdtrAgt")
                                                                    oXmlWriter.WriteStartElement("FinInstnId")
                                                                    oXmlWriter.WriteStartElement("BIC")
                                                                    oXmlWriter.WriteString(oPayment.BANK_SWIFTCode)
                                                                    bAddedCreditorBank = True
                                                                    oXmlWriter.WriteEndElement()
                                                                Else
                                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                        AddToErrorArray("BANK_SWIFTCODE", LRS(15148, oPayment.BANK_SWIFTCode), "1")
                                                                    End If
                                                                End If
                                                            End If
                                                        Case BabelFiles.CountryName.Sweden
                                                            ' A Swedish IBAN creditor account gets no CdtrAgt
                                                            ' from this step.
                                                            If IsIBANNumber(oPayment.E_Account, False, False, "") Then
                                                                bAddedCreditorBank = False
                                                            Else
                                                                oXmlWriter.WriteStartElement("CdtrAgt")
                                                                oXmlWriter.WriteStartElement("FinInstnId")
                                                                oXmlWriter.WriteStartElement("ClrSysMmbId")
                                                                oXmlWriter.WriteStartElement("ClrSysId")
                                                                oXmlWriter.WriteStartElement("Cd")
                                                                oXmlWriter.WriteString("SESBA")
                                                                bAddedCreditorBank = True
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("MmbId")
                                                                ' 26.02.2019 - bg start with 90
                                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                    oXmlWriter.WriteString("9900")
                                                                ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                                    oXmlWriter.WriteString("9960")
                                                                Else
                                                                    If Not EmptyString(oPayment.E_AccountPrefix) Then
                                                                        ' Under tight control a prefix that is not 4
                                                                        ' characters long aborts the file.
                                                                        If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                            If Len(oPayment.E_AccountPrefix) <> 4 Then
                                                                                Err.Raise(15146, "WriteISO_20022SEB_Pain_001_001_03", "No valid BIC-code is stated for this check-payment." & vbCrLf & "Please contact Your dealer!")
                                                                            End If
                                                                        End If
                                                                        oXmlWriter.WriteString(oPayment.E_AccountPrefix)
                                                                    Else
                                                                        ' An account of 5 characters or fewer with no prefix
                                                                        ' leaves MmbId empty and the account unchanged.
                                                                        If oPayment.E_Account.Length > 5 Then
                                                                            oXmlWriter.WriteString(oPayment.E_Account.Substring(0, 4))
                                                                            ' This changes the payment object itself, so the
                                                                            ' shortened account is what CdtrAcct and any later
                                                                            ' reader of E_Account see.
                                                                            oPayment.E_Account = oPayment.E_Account.Substring(4)
                                                                        End If
                                                                    End If
                                                                End If
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                            End If

                                                    End Select
                                                End If
                                            End If

                                            'UsClearing og UkClearing 
                                            If oPayment.BANK_BranchType > 1 Then
                                                ' A branch type above 1 adds ClrSysMmbId, opening
                                                ' CdtrAgt and FinInstnId first when no earlier step
                                                ' did.
                                                If Not bAddedCreditorBank Then
                                                    ' added 19.11.2019 to give a CrtrAgt/FinInst if none is set, but branchNo
                                                    oXmlWriter.WriteStartElement("CdtrAgt")
                                                    oXmlWriter.WriteStartElement("FinInstnId")
                                                    bAddedCreditorBank = True
                                                End If
                                                oXmlWriter.WriteStartElement("ClrSysMmbId")
                                                oXmlWriter.WriteStartElement("ClrSysId")
                                                oXmlWriter.WriteStartElement("Cd")
                                                sTxt = ""
                                                ' Branch types map to clearing system codes; Fedwire
                                                ' and US_ABA both give USABA. An unknown type logs
                                                ' error 15161 and writes an empty code.
                                                Select Case oPayment.BANK_BranchType

                                                    Case BabelFiles.BankBranchType.Bankleitzahl
                                                        sTxt = "DEBLZ"
                                                    Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                                                        sTxt = "ATBLZ"
                                                    Case BabelFiles.BankBranchType.BSB
                                                        sTxt = "AUBSB"
                                                    Case BabelFiles.BankBranchType.CC
                                                        sTxt = "CACPA"
                                                    Case BabelFiles.BankBranchType.Chips
                                                        sTxt = "USPID"
                                                    Case BabelFiles.BankBranchType.Fedwire
                                                        sTxt = "USABA"
                                                    Case BabelFiles.BankBranchType.SortCode
                                                        sTxt = "GBDSC"
                                                    Case BabelFiles.BankBranchType.US_ABA
                                                        sTxt = "USABA"
                                                    Case Else
                                                        AddToErrorArray("BENBANKID_BRANCH", LRS(15161, Trim$(Str(oPayment.BANK_BranchType))), "1")
                                                End Select
                                                oXmlWriter.WriteString(sTxt)
                                                ' A missing branch number is logged under control,
                                                ' and MmbId is then written empty.
                                                If EmptyString(oPayment.BANK_BranchNo) Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BENBANKID_BRANCH", LRS(30011, oPayment.BANK_BranchNo), "1")
                                                    End If
                                                End If
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteStartElement("MmbId")

                                                oXmlWriter.WriteString(oPayment.BANK_BranchNo)

                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()

                                            Else
                                                ' Countries that set bAddCrdtrAgt log error 15164
                                                ' under control when no clearing code was given.
                                                If bAddCrdtrAgt Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BENBANKID_BRANCH", LRS(15164), "1")
                                                    End If
                                                End If
                                            End If

                                            'Check if we are going to print BankName and address
                                            bPrintBankAdress = False
                                            ' The bank name and country are written unless the
                                            ' debtor bank is Finnish, the bank country is not two
                                            ' letters and control is on.
                                            If Not EmptyString(oPayment.BANK_Name) Then
                                                If sCountryCode = BabelFiles.CountryName.Finland Then
                                                    ' 26.02.2019 - Added check for 2-cars landcode
                                                    If Len(oPayment.BANK_CountryCode) <> 2 Then
                                                        If eControlLevel = BabelFiles.ControlLevel.NoControl Then
                                                            bPrintBankAdress = True
                                                        Else
                                                            bPrintBankAdress = False
                                                        End If

                                                    Else
                                                        bPrintBankAdress = True
                                                    End If
                                                Else
                                                    bPrintBankAdress = True
                                                End If
                                            End If
                                            If bPrintBankAdress Then
                                                ' Opens CdtrAgt and FinInstnId only when no earlier
                                                ' step did, so Nm and PstlAdr land inside the same
                                                ' FinInstnId after any BIC or ClrSysMmbId.
                                                If Not bAddedCreditorBank Then
                                                    oXmlWriter.WriteStartElement("CdtrAgt")
                                                    oXmlWriter.WriteStartElement("FinInstnId")
                                                    bAddedCreditorBank = True
                                                End If
                                                If Not EmptyString(oPayment.BANK_Name) Then
                                                    oXmlWriter.WriteStartElement("Nm")
                                                    oXmlWriter.WriteString(ValidateISO20022Characters(Trim(oPayment.BANK_Name), ""))
                                                    oXmlWriter.WriteEndElement()
                                                End If
                                                ' Tight control logs a bank country code that is not
                                                ' two letters; it is still written as Ctry.
                                                If Not EmptyString(oPayment.BANK_CountryCode) Then
                                                    oXmlWriter.WriteStartElement("PstlAdr")
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        If Len(oPayment.BANK_CountryCode) <> 2 Then
                                                            '10.04.2018 - This shall be a fatal error
                                                            AddToErrorArray("BENEFICIARYBANKCOUNTRY", LRS(15166), "1")
                                                        End If
                                                    End If
                                                    oXmlWriter.WriteStartElement("Ctry")
                                                    oXmlWriter.WriteString(oPayment.BANK_CountryCode)
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                End If
                                            End If

                                            ' Closes FinInstnId and CdtrAgt opened by whichever
                                            ' step started them, so these two ends run once per
                                            ' open CdtrAgt.
                                            If bAddedCreditorBank Then
                                                oXmlWriter.WriteEndElement()
                                                oXmlWriter.WriteEndElement()
                                            End If

                                            ' bAddCdtr decides whether Cdtr is written. For
                                            ' cheques bPrintBankAdress is reused to record whether
                                            ' name, first address line and city are all present;
                                            ' each missing one is logged under control, and with
                                            ' no control Cdtr is written anyway.
                                            bAddCdtr = False
                                            If oPayment.Cheque > 0 Then
                                                bPrintBankAdress = True

                                                'Added 27.03.2019
                                                If EmptyString(oPayment.E_Name) Then
                                                    bPrintBankAdress = False
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BENEFICIARYADDRESS1", LRS(15167), "1")
                                                    End If
                                                End If
                                                If EmptyString(oPayment.E_Adr1) Then
                                                    bPrintBankAdress = False
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BENEFICIARYADDRESS2", LRS(15168), "1")
                                                    End If
                                                End If
                                                If EmptyString(oPayment.E_City) Then
                                                    bPrintBankAdress = False
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("BENEFICIARYADDRESS4", LRS(15169), "1")
                                                    End If
                                                End If
                                                'End added 27.03.2019
                                                If bPrintBankAdress Then
                                                    bAddCdtr = True
                                                ElseIf eControlLevel = BabelFiles.ControlLevel.NoControl Then
                                                    bAddCdtr = True
                                                End If
                                            Else
                                                ' Non-cheque payments: "I" always adds Cdtr; Swedish
                                                ' bankgiro and plusgiro add it only when a name
                                                ' exists; Finnish payments with a name get
                                                ' E_CountryCode set to FI on the payment when it is
                                                ' not two letters.
                                                If oPayment.PayType = "I" Then
                                                    bAddCdtr = True
                                                Else
                                                    Select Case sCountryCode
                                                        Case BabelFiles.CountryName.Sweden
                                                            If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                bPrintBankAdress = True
                                                                If EmptyString(oPayment.E_Name) Then
                                                                    bPrintBankAdress = False
                                                                End If
                                                                bAddCdtr = bPrintBankAdress
                                                            ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                                bPrintBankAdress = True
                                                                If EmptyString(oPayment.E_Name) Then
                                                                    bPrintBankAdress = False
                                                                End If
                                                                bAddCdtr = bPrintBankAdress
                                                            Else
                                                                bAddCdtr = True
                                                            End If
                                                        Case BabelFiles.CountryName.Finland
                                                            If Not EmptyString(oPayment.E_Name) Then
                                                                If EmptyString(oPayment.E_CountryCode) Or Len(oPayment.E_CountryCode) <> 2 Then
                                                                    oPayment.E_CountryCode = "FI"
                                                                End If
                                                            End If
                                                            bAddCdtr = True
                                                        Case Else
                                                            bAddCdtr = True
                                                    End Select
                                                End If
                                            End If

                                            If bAddCdtr Then

                                                ' Cdtr is written only with a creditor name; without
                                                ' one, error 15175 is logged for Baltic, US and
                                                ' Canadian debtor banks and for "I" payments.
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    oXmlWriter.WriteStartElement("Cdtr")
                                                    oXmlWriter.WriteStartElement("Nm")
                                                    oXmlWriter.WriteString(ValidateISO20022Characters(oPayment.E_Name, "BENEFICIARYADDRESS1"))
                                                    oXmlWriter.WriteEndElement()
                                                    bOrgNoNotUsed = False
                                                    ' The organisation number is flagged for Finland,
                                                    ' and for "D" payments from Danish, Baltic, Polish
                                                    ' and Russian debtor banks, when present.
                                                    If sCountryCode = BabelFiles.CountryName.Finland Then
                                                        If Not EmptyString(oPayment.e_OrgNo) Then
                                                            bOrgNoNotUsed = True
                                                        End If
                                                    ElseIf sCountryCode = BabelFiles.CountryName.Denmark Or sCountryCode = BabelFiles.CountryName.Baltic Or sCountryCode = BabelFiles.CountryName.Poland Or sCountryCode = BabelFiles.CountryName.Russia Then
                                                        If oPayment.PayType = "D" Then
                                                            If Not EmptyString(oPayment.e_OrgNo) Then
                                                                bOrgNoNotUsed = True
                                                            End If
                                                        End If

                                                    End If


                                                    'PstlAdr
                                                    If Not EmptyString(oPayment.E_City) And Not EmptyString(oPayment.E_Zip) Then
                                                        If oPayment.PayType = "I" Then
                                                            bChequeTransfer = False
                                                        Else
                                                            bChequeTransfer = True
                                                        End If
                                                    Else
                                                        bChequeTransfer = False
                                                    End If

                                                    If bChequeTransfer Then
                                                        oXmlWriter.WriteStartElement("PstlAdr")
                                                        sTxt = ""
                                                        ' Address lines are trimmed and joined with single
                                                        ' spaces. Over 70 characters: tight control logs it,
                                                        ' normal control cuts to 70, no control writes it
                                                        ' whole; zip with a limit of 9 and city with 35
                                                        ' follow the same rule.
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sTxt = Trim(oPayment.E_Adr1)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sTxt = sTxt & " " & Trim(oPayment.E_Adr2)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            sTxt = sTxt & " " & Trim(oPayment.E_Adr3)
                                                        End If
                                                        sTxt = Trim(sTxt)
                                                        If Len(sTxt) > 70 Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                AddToErrorArray("BENEFICIARYADDRESS2", LRS(15170), "1")
                                                            ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                sTxt = Left$(sTxt, 70)
                                                            Else
                                                                ' Do not shorten
                                                            End If
                                                        End If
                                                        If Not EmptyString(sTxt) Then
                                                            oXmlWriter.WriteStartElement("StrtNm")
                                                            oXmlWriter.WriteString(ValidateISO20022Characters(sTxt, "BENEFICIARYADDRESS2"))
                                                            oXmlWriter.WriteEndElement()
                                                        End If
                                                        sTxt = Trim(oPayment.E_Zip)
                                                        If Len(sTxt) > 9 Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                AddToErrorArray("BENEFICIARYZIP", LRS(15171), "1")

                                                            ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                sTxt = Left$(sTxt, 9)
                                                            Else
                                                                ' Do not shorten
                                                            End If
                                                        End If
                                                        If Not EmptyString(sTxt) Then
                                                            oXmlWriter.WriteStartElement("PstCd")
                                                            oXmlWriter.WriteString(ValidateISO20022Characters(sTxt, "BENEFICIARYADDRESS4"))
                                                            oXmlWriter.WriteEndElement()
                                                        End If
                                                        sTxt = Trim(oPayment.E_City)

                                                        If Len(sTxt) > 35 Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                AddToErrorArray("BENEFICIARYZIP", LRS(15172, "35"), "1")
                                                            ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                sTxt = Left$(sTxt, 35)
                                                            Else
                                                                ' Do not shorten
                                                            End If
                                                        End If
                                                        If Not EmptyString(sTxt) Then
                                                            oXmlWriter.WriteStartElement("TwnNm")
                                                            oXmlWriter.WriteString(ValidateISO20022Characters(sTxt, "BENEFICIARYADDRESS4"))
                                                            oXmlWriter.WriteEndElement()
                                                        End If
                                                        ' Only a two-letter country is written; any other
                                                        ' non-empty value is logged under tight control.
                                                        If Len(oPayment.E_CountryCode) = 2 Then
                                                            oXmlWriter.WriteStartElement("Ctry")
                                                            oXmlWriter.WriteString(ValidateISO20022Characters(oPayment.E_CountryCode, "BENEFICIARYADDRESS4"))
                                                            oXmlWriter.WriteEndElement()
                                                        ElseIf Not EmptyString(oPayment.E_CountryCode) Then
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                AddToErrorArray("BENEFICIARYCOUNTRY", LRS(15173), "1")
                                                            End If
                                                        End If
                                                        oXmlWriter.WriteEndElement()
                                                    Else
                                                        ' Country for Ctry: the creditor's own two-letter
                                                        ' code; else for non-"I" payments characters 5-6 of
                                                        ' the debtor BIC; else for "I" payments characters
                                                        ' 5-6 of a valid creditor BIC. The derived code is
                                                        ' stored on the payment. Example: a BIC with SE at
                                                        ' positions 5-6 gives Ctry SE.
                                                        bIsIBAN = False

                                                        If Len(oPayment.E_CountryCode) = 2 Then
                                                            bIsIBAN = True
                                                        Else
                                                            If oPayment.PayType <> "I" Then
                                                                oPayment.E_CountryCode = Mid(sCdtrAgtFinInstnIdClrSysMmbIdMmbId, 5, 2)
                                                                bIsIBAN = True
                                                            Else
                                                                If Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                                                                    oPayment.E_CountryCode = Mid(oPayment.BANK_SWIFTCode, 5, 2)
                                                                    bIsIBAN = True
                                                                Else
                                                                    bIsIBAN = False
                                                                End If
                                                            End If
                                                        End If

                                                        ' PstlAdr is opened by the first part that has
                                                        ' content and closed once at the end, so a creditor
                                                        ' with no zip, city, country or address gets no
                                                        ' PstlAdr.
                                                        bPstAdrAdded = False
                                                        sTxt = Trim$(oPayment.E_Zip)
                                                        If Not EmptyString(sTxt) Then
                                                            If Not bPstAdrAdded Then
                                                                oXmlWriter.WriteStartElement("PstlAdr")
                                                                bPstAdrAdded = True
                                                            End If
                                                            If Len(sTxt) > 9 Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    AddToErrorArray("BENEFICIARYZIP", LRS(15171), "1")
                                                                ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                    sTxt = Left$(sTxt, 9)
                                                                Else
                                                                    ' Do not shorten
                                                                End If
                                                            End If
                                                            oXmlWriter.WriteStartElement("PstCd")
                                                            oXmlWriter.WriteString(ValidateISO20022Characters(sTxt, "BENEFICIARYADDRESS4"))
                                                            oXmlWriter.WriteEndElement()
                                                        End If

                                                        sTxt = Trim$(oPayment.E_City)
                                                        If Not EmptyString(sTxt) Then
                                                            If Not bPstAdrAdded Then
                                                                oXmlWriter.WriteStartElement("PstlAdr")
                                                                bPstAdrAdded = True
                                                            End If
                                                            If Len(sTxt) > 35 Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    AddToErrorArray("BENEFICIARYZIP", LRS(15172, "35"), "1")
                                                                ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                                    sTxt = Left$(sTxt, 35)
                                                                Else
                                                                    ' Do not shorten
                                                                End If
                                                            End If
                                                            oXmlWriter.WriteStartElement("TwnNm")
                                                            oXmlWriter.WriteString(ValidateISO20022Characters(sTxt, "BENEFICIARYADDRESS4"))
                                                            oXmlWriter.WriteEndElement()
                                                        End If

                                                        If bIsIBAN Then
                                                            If Not bPstAdrAdded Then
                                                                oXmlWriter.WriteStartElement("PstlAdr")
                                                                bPstAdrAdded = True
                                                            End If
                                                            oXmlWriter.WriteStartElement("Ctry")
                                                            oXmlWriter.WriteString(oPayment.E_CountryCode)
                                                            oXmlWriter.WriteEndElement()
                                                        Else
                                                            If oPayment.PayType = "I" Then
                                                                ' An international creditor without a derivable
                                                                ' country is reported under normal and tight
                                                                ' control, and no Ctry is written.
                                                                If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                    AddToErrorArray("BENEFICIARYCOUNTRY", LRS(15174), "1")
                                                                End If
                                                            End If
                                                        End If

                                                        ' Each address line is padded to 35 characters and
                                                        ' concatenated, then split into at most two
                                                        ' 70-character AdrLine elements. Example with lines
                                                        ' of up to 35 characters: two lines give 70
                                                        ' characters and one AdrLine; three give 105, so the
                                                        ' second AdrLine holds the third line.
                                                        sTxt = ""
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sTxt = PadRight(oPayment.E_Adr1, 35, " ")
                                                        End If

                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sTxt = sTxt & PadRight(oPayment.E_Adr2, 35, " ")
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            sTxt = sTxt & PadRight(oPayment.E_Adr3, 35, " ")
                                                        End If
                                                        iAdrLineCounter = 0

                                                        Do While iAdrLineCounter < 2

                                                            If Not EmptyString(sTxt) Then
                                                                ' Validation runs on the remaining text at each
                                                                ' round, before the 70-character cut, and text
                                                                ' beyond the second AdrLine is dropped.
                                                                sTxt = ValidateISO20022Characters(sTxt, "BENEFICIARYADDRESS2")
                                                                If Not bPstAdrAdded Then
                                                                    oXmlWriter.WriteStartElement("PstlAdr")
                                                                    bPstAdrAdded = True
                                                                End If
                                                                oXmlWriter.WriteStartElement("AdrLine")
                                                                If sTxt.Length > 70 Then
                                                                    oXmlWriter.WriteString(sTxt.Substring(0, 70))
                                                                Else
                                                                    oXmlWriter.WriteString(sTxt)
                                                                End If
                                                                oXmlWriter.WriteEndElement()
                                                                bPstAdrAdded = True
                                                                If Len(sTxt) > 70 Then
                                                                    sTxt = sTxt.Substring(70)
                                                                Else
                                                                    sTxt = ""
                                                                End If
                                                            End If
                                                            iAdrLineCounter = iAdrLineCounter + 1
                                                        Loop

                                                        If bPstAdrAdded Then
                                                            oXmlWriter.WriteEndElement()
                                                        End If
                                                        ' Organisation numbers are written only in this
                                                        ' AdrLine branch; a creditor with a structured
                                                        ' address gets no Id. The scheme code is CUST for
                                                        ' Denmark, Estonia, Latvia and Russia, TXID for
                                                        ' Poland and Lithuania, and empty otherwise, Finland
                                                        ' included.
                                                        If bOrgNoNotUsed Then
                                                            If Not EmptyString(oPayment.e_OrgNo) Then
                                                                Select Case sCountryCode
                                                                    Case BabelFiles.CountryName.Denmark
                                                                        iMaxLenInfo = 35
                                                                        sPurpCd = "CUST"
                                                                    Case BabelFiles.CountryName.Estonia, BabelFiles.CountryName.Latvia
                                                                        iMaxLenInfo = 15
                                                                        sPurpCd = "CUST"
                                                                    Case BabelFiles.CountryName.Poland
                                                                        iMaxLenInfo = 25
                                                                        sPurpCd = "TXID"
                                                                    Case BabelFiles.CountryName.Lithuania
                                                                        iMaxLenInfo = 28
                                                                        sPurpCd = "TXID"
                                                                    Case BabelFiles.CountryName.Russia
                                                                        iMaxLenInfo = 10
                                                                        sPurpCd = "CUST"
                                                                    Case Else
                                                                        iMaxLenInfo = 0
                                                                        sPurpCd = ""
                                                                End Select
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteStartElement("OrgId")
                                                                oXmlWriter.WriteStartElement("Othr")
                                                                oXmlWriter.WriteStartElement("Id")
                                                                oXmlWriter.WriteString(Trim(oPayment.e_OrgNo))
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteStartElement("SchmeNm")
                                                                oXmlWriter.WriteStartElement("Cd")
                                                                oXmlWriter.WriteString(sPurpCd)
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                                oXmlWriter.WriteEndElement()
                                                            End If
                                                        End If 'bOrgNoNotUsed
                                                    End If
                                                    ' Closes Cdtr in both address branches.
                                                    oXmlWriter.WriteEndElement() ' End Cdtr

                                                Else
                                                    If sCountryCode = BabelFiles.CountryName.Baltic Or sCountryCode = BabelFiles.CountryName.USA Or sCountryCode = BabelFiles.CountryName.Canada Then
                                                        AddToErrorArray("BENEFICIARYADDRESS1", LRS(15175), "1")
                                                    ElseIf oPayment.PayType = "I" Then
                                                        AddToErrorArray("BENEFICIARYADDRESS1", LRS(15175), "1")
                                                    End If
                                                End If 'E_Name
                                            End If 'bAddCdtr

                                            'CdtrAcct
                                            If Not EmptyString(oPayment.E_Account) Then
                                                ' For the creditor account, bOK_IBAN writes it under
                                                ' IBAN and bIBANCorrect under Othr with a scheme
                                                ' code; if neither is set no CdtrAcct is written.
                                                bIBANCorrect = False
                                                bOK_IBAN = False
                                                sTxt = ""

                                                ' Non-"I" payments: Russian, Canadian and US debtor
                                                ' banks use Othr, Latvian, Lithuanian and Polish
                                                ' ones IBAN. Elsewhere, and for "I" payments, SEPA
                                                ' payments always use IBAN, logging an account not
                                                ' accepted as IBAN under control, while non-SEPA
                                                ' payments use Othr when IsIBANNumber returns 0 and
                                                ' IBAN for any other result.
                                                If oPayment.PayType <> "I" Then
                                                    Select Case sCountryCode
                                                        Case BabelFiles.CountryName.Russia, BabelFiles.CountryName.Canada, BabelFiles.CountryName.USA
                                                            bIBANCorrect = True
                                                        Case BabelFiles.CountryName.Latvia, BabelFiles.CountryName.Lithuania, BabelFiles.CountryName.Poland
                                                            bOK_IBAN = True
                                                        Case Else
                                                            ' Should check if IBAN is required for SEPA payment
                                                            If IsSEPAPayment(oPayment, sCdtrAgtFinInstnIdClrSysMmbIdMmbId, True, False) Then
                                                                ' sTxt goes in empty, and whatever it holds after
                                                                ' the call is appended to the error text.
                                                                If IsIBANNumber(oPayment.E_Account, True, False, sTxt) <> -1 Then
                                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account) & vbCrLf & sTxt, "1")
                                                                    End If
                                                                End If
                                                                bOK_IBAN = True
                                                            Else
                                                                nError = IsIBANNumber(oPayment.E_Account, True, False, sTxt)
                                                                If nError = 0 Then
                                                                    bIBANCorrect = True
                                                                Else
                                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                        If nError = -2 Then
                                                                            AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account) & vbCrLf & sTxt, "1")
                                                                        End If
                                                                    End If
                                                                    bOK_IBAN = True
                                                                End If
                                                            End If
                                                    End Select
                                                Else
                                                    ' Payments to internal accounts from foreign countries or Internations
                                                    If IsSEPAPayment(oPayment, sCdtrAgtFinInstnIdClrSysMmbIdMmbId, True, False) Then
                                                        If IsIBANNumber(oPayment.E_Account, True, False, sTxt) <> -1 Then
                                                            If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                                AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account) & vbCrLf & sTxt, "1")
                                                            End If
                                                        End If
                                                        bOK_IBAN = True
                                                    Else
                                                        nError = IsIBANNumber(oPayment.E_Account, True, False, sTxt)
                                                        If nError = 0 Then
                                                            bIBANCorrect = True
                                                        Else
                                                            If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                If nError = -2 Then
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15151, oPayment.E_Account) & vbCrLf & sTxt, "1")
                                                                End If
                                                            End If
                                                            bOK_IBAN = True
                                                        End If
                                                    End If

                                                End If
                                                If bOK_IBAN Then
                                                    oXmlWriter.WriteStartElement("CdtrAcct")
                                                    oXmlWriter.WriteStartElement("Id")
                                                    oXmlWriter.WriteStartElement("IBAN")
                                                    oXmlWriter.WriteString(Trim(oPayment.E_Account))
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                ElseIf bIBANCorrect Then
                                                    sTxt = Trim$(oPayment.E_Account)
                                                    ' Moved here 29.06.2018
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        If oPayment.PayType <> "I" Then
                                                            Select Case sCountryCode
                                                                Case BabelFiles.CountryName.Canada
                                                                    If Len(sTxt) > 10 Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15178, sTxt, "10"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Denmark
                                                                    If Not Len(sTxt) = 14 Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTxt, "14"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Estonia
                                                                    If Len(sTxt) < 4 Or Len(sTxt) > 20 Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTxt, "4", "20"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Finland
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15177, sTxt), "1")
                                                                Case BabelFiles.CountryName.Germany
                                                                    If Len(sTxt) < 10 Then
                                                                        sTxt = PadLeft(sTxt, 10, "0")
                                                                    ElseIf Len(sTxt) > 10 Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTxt, "10"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Latvia
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15177, sTxt), "1")
                                                                Case BabelFiles.CountryName.Lithuania
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15177, sTxt), "1")
                                                                Case BabelFiles.CountryName.Norway
                                                                    If Not Len(sTxt) = 11 Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTxt, "11"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.Poland
                                                                    AddToErrorArray("E_ACCOUNT", LRS(15177, sTxt), "1")
                                                                Case BabelFiles.CountryName.Russia
                                                                    If Not Len(sTxt) = 20 Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTxt, "20"), "1")
                                                                    End If
                                                                ' Swedish limits depend on account type: bankgiro
                                                                ' 7-8 characters, plusgiro 2-8, bank account 11-16,
                                                                ' after any clearing number was cut off above.
                                                                Case BabelFiles.CountryName.Sweden
                                                                    If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                        If Len(sTxt) < 7 Or Len(sTxt) > 8 Then
                                                                            AddToErrorArray("E_ACCOUNT", LRS(15176, sTxt, "7", "8"), "1")
                                                                        End If
                                                                    ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                                        If Len(sTxt) < 2 Or Len(sTxt) > 8 Then
                                                                            AddToErrorArray("E_ACCOUNT", LRS(15176, sTxt, "2", "8"), "1")
                                                                        End If
                                                                    ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                                        If Len(sTxt) < 11 Or Len(sTxt) > 16 Then
                                                                            AddToErrorArray("E_ACCOUNT", LRS(15176, sTxt, "11", "16"), "1")
                                                                        End If
                                                                    End If
                                                                Case BabelFiles.CountryName.Great_Britain
                                                                    If Not Len(sTxt) = 8 Then
                                                                        AddToErrorArray("E_ACCOUNT", LRS(15176, sTxt, "8"), "1")
                                                                    End If
                                                                Case BabelFiles.CountryName.USA
                                                                    ' Account will be local/national, not IBAN
                                                                Case BabelFiles.CountryName.Iceland
                                                                    ' 29.06.2018 Looks as Iceland is not IBAN-based yet.
                                                                Case BabelFiles.CountryName.Ireland
                                                                Case BabelFiles.CountryName.Netherlands
                                                                Case BabelFiles.CountryName.Belgium
                                                                Case BabelFiles.CountryName.Luxemburg
                                                                Case BabelFiles.CountryName.France
                                                            End Select
                                                        End If
                                                    End If
                                                    oXmlWriter.WriteStartElement("CdtrAcct")
                                                    oXmlWriter.WriteStartElement("Id")
                                                    oXmlWriter.WriteStartElement("Othr")
                                                    oXmlWriter.WriteStartElement("Id")
                                                    oXmlWriter.WriteString(sTxt)
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteStartElement("SchmeNm")
                                                    oXmlWriter.WriteStartElement("Cd")
                                                    ' Scheme code: BGNR for Swedish bankgiro, BBAN for
                                                    ' other Swedish accounts, NETS for non-"I" Danish
                                                    ' payments, BBAN otherwise.
                                                    If sCountryCode = BabelFiles.CountryName.Sweden Then
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                            oXmlWriter.WriteString("BGNR")
                                                        Else
                                                            oXmlWriter.WriteString("BBAN")
                                                        End If
                                                    ElseIf sCountryCode = BabelFiles.CountryName.Denmark And oPayment.PayType <> "I" Then
                                                        oXmlWriter.WriteString("NETS")
                                                    Else
                                                        oXmlWriter.WriteString("BBAN")
                                                    End If
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                    ' US and Canadian debtor banks add a Tp element
                                                    ' after Id, before CdtrAcct closes.
                                                    If sCountryCode = BabelFiles.CountryName.USA Or sCountryCode = BabelFiles.CountryName.Canada Then
                                                        'Account type Checking
                                                        oXmlWriter.WriteStartElement("Tp")
                                                        oXmlWriter.WriteString("CACC")
                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                    oXmlWriter.WriteEndElement()
                                                End If

                                            Else
                                                ' A missing creditor account is accepted for cheques
                                                ' and, for other payments, logged only under tight
                                                ' control.
                                                If oPayment.Cheque > 0 Then
                                                    ' OK with blank accountnumber for cheque
                                                Else
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        AddToErrorArray("E_ACCOUNT", LRS(15179), "1")
                                                    End If

                                                End If
                                            End If

                                            'Instruction for CreditorBank for Sweden, national
                                            If sCountryCode = BabelFiles.CountryName.Sweden Then
                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount And oPayment.PayType = "D" Then
                                                    If bAddInstrForCdtrAgt Then
                                                        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
                                                            oXmlWriter.WriteStartElement("InstrForCdtrAgt")
                                                            oXmlWriter.WriteStartElement("Cd")
                                                            oXmlWriter.WriteString("TELB")
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' Statement text becomes Purp/Prtry for non-"I"
                                            ' payments: Swedish bank accounts get 12 characters,
                                            ' Danish "D" payments 20, Norwegian payments only when
                                            ' not "D", and every other case 20.
                                            If Not EmptyString(oPayment.Text_E_Statement) And oPayment.PayType <> "I" Then
                                                If sCountryCode = BabelFiles.CountryName.Sweden Then
                                                    If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                        oXmlWriter.WriteStartElement("Purp")
                                                        oXmlWriter.WriteStartElement("Prtry")
                                                        oXmlWriter.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 12), ""))
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                ElseIf sCountryCode = BabelFiles.CountryName.Denmark And oPayment.PayType = "D" Then
                                                    oXmlWriter.WriteStartElement("Purp")
                                                    oXmlWriter.WriteStartElement("Prtry")
                                                    oXmlWriter.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 20), ""))
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                ElseIf sCountryCode = BabelFiles.CountryName.Norway Then
                                                    If oPayment.PayType <> "D" Then
                                                        oXmlWriter.WriteStartElement("Purp")
                                                        oXmlWriter.WriteStartElement("Prtry")
                                                        oXmlWriter.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 20), ""))
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                Else
                                                    oXmlWriter.WriteStartElement("Purp")
                                                    oXmlWriter.WriteStartElement("Prtry")
                                                    oXmlWriter.WriteString(ValidateISO20022Characters(Left(oPayment.Text_E_Statement, 20), ""))
                                                    oXmlWriter.WriteEndElement()
                                                    oXmlWriter.WriteEndElement()
                                                End If
                                            End If

                                            ' Regulatory reporting is added for "I" payments from
                                            ' Norwegian, Swedish, Estonian and Latvian debtor
                                            ' banks. The first invoice with a state bank code or
                                            ' text supplies them; otherwise the values read from
                                            ' the profile's file setup are used.
                                            If oPayment.PayType = "I" Then
                                                If sCountryCode = BabelFiles.CountryName.Norway Or sCountryCode = BabelFiles.CountryName.Sweden Or sCountryCode = BabelFiles.CountryName.Estonia Or sCountryCode = BabelFiles.CountryName.Latvia Then
                                                    bStateBankCode = False
                                                    sNationalCode = ""
                                                    sNationalText = ""

                                                    For Each oInvoice In oPayment.Invoices
                                                        If Not EmptyString(oInvoice.STATEBANK_Code) Then
                                                            sNationalCode = Trim(oInvoice.STATEBANK_Code)
                                                            bStateBankCode = True
                                                        End If
                                                        If Not EmptyString(oInvoice.STATEBANK_Text) Then
                                                            sNationalText = Trim(oInvoice.STATEBANK_Text)
                                                            bStateBankCode = True
                                                        End If
                                                        If bStateBankCode Then
                                                            Exit For
                                                        End If
                                                    Next oInvoice

                                                    If Not bStateBankCode Then
                                                        If Not bStateBankCodeRead Then
                                                            ' The setup is read at most once per run; with no
                                                            ' profile, an empty explanation or a CodeNB of -1,
                                                            ' sNBCode and sNBText keep their values, initially
                                                            ' empty, and the read is tried again for the next
                                                            ' payment.
                                                            If oPayment.VB_ProfileInUse Then
                                                                'From setup
                                                                If Not EmptyString(oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB) Then
                                                                    If Not oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB = -1 Then
                                                                        sNBCode = oPayment.VB_Profile.FileSetups(iVB_Format_ID).CodeNB
                                                                        sNBText = oPayment.VB_Profile.FileSetups(iVB_Format_ID).ExplanationNB
                                                                        bStateBankCodeRead = True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                        sNationalCode = sNBCode
                                                        sNationalText = sNBText
                                                    End If

                                                    If sCountryCode = BabelFiles.CountryName.Sweden Then
                                                        'Translates Norwegian codes to Swedish
                                                        sNationalCode = TranslateFromNorgesBankCodesToRiksbankCodes((sNationalCode))
                                                    End If

                                                    ' Under control a missing code is logged, and a
                                                    ' missing text only for Norwegian debtor banks.
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        If EmptyString(sNationalCode) Then
                                                            ' 10.01.2019 - Changed from 0 to 1
                                                            AddToErrorArray("NATIONALCODE", LRS(15176, sTxt, "11", "16"), "1")
                                                        End If
                                                        If EmptyString(sNationalText) Then
                                                            If sCountryCode = BabelFiles.CountryName.Norway Then
                                                                AddToErrorArray("NATIONALNARR", LRS(15176, sTxt, "11", "16"), "1")
                                                            End If
                                                        End If
                                                    End If

                                                    ' RgltryRptg is written only when a code exists;
                                                    ' Ctry is the debtor account's country from the
                                                    ' lookup, or characters 5-6 of the debtor BIC when
                                                    ' that is empty, and Inf holds at most 35 characters
                                                    ' of the text.
                                                    If Not EmptyString(sNationalCode) Then
                                                        oXmlWriter.WriteStartElement("RgltryRptg")
                                                        oXmlWriter.WriteStartElement("DbtCdtRptgInd")
                                                        oXmlWriter.WriteString("DEBT")
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteStartElement("Dtls")
                                                        sTxt = sI_Country
                                                        oXmlWriter.WriteStartElement("Ctry")
                                                        If EmptyString(sTxt) Then
                                                            sTxt = Mid$(sCdtrAgtFinInstnIdClrSysMmbIdMmbId, 5, 2)
                                                        End If
                                                        oXmlWriter.WriteString(sTxt)
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteStartElement("Cd")
                                                        oXmlWriter.WriteString(Trim$(sNationalCode))
                                                        oXmlWriter.WriteEndElement()
                                                        If Not EmptyString(sNationalText) Then
                                                            oXmlWriter.WriteStartElement("Inf")
                                                            oXmlWriter.WriteString(Trim$(ValidateISO20022Characters(Left(sNationalText, 35), "INVOICE_STATEBANK_TEXT")))
                                                            oXmlWriter.WriteEndElement()
                                                        End If
                                                        oXmlWriter.WriteEndElement()
                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                End If

                                            End If

                                            ' Remittance form: German, British, Polish and Russian
                                            ' debtor banks use unstructured text only. Elsewhere a
                                            ' KID pay code or structured payment gets structured
                                            ' invoices, Finnish ones getting both forms; all other
                                            ' payments get unstructured text.
                                            If sCountryCode = BabelFiles.CountryName.Germany Or sCountryCode = BabelFiles.CountryName.Great_Britain Or sCountryCode = BabelFiles.CountryName.Poland Or sCountryCode = BabelFiles.CountryName.Russia Then
                                                bUseOKNumber = True
                                                bAddRgltryRptg = False
                                            Else
                                                If IsOutgoingKIDPayment(oPayment.PayCode) Or IsStructuredPayment(oPayment) Then
                                                    bAddRgltryRptg = True
                                                    If sCountryCode = BabelFiles.CountryName.Finland Then
                                                        bUseOKNumber = True
                                                    Else
                                                        bUseOKNumber = False
                                                    End If
                                                Else
                                                    ' Just structured info
                                                    bUseOKNumber = True
                                                    bAddRgltryRptg = False
                                                End If
                                            End If
                                            ' RmtInf wraps both forms and is closed after the
                                            ' structured block.
                                            If bAddRgltryRptg Or bUseOKNumber Then
                                                oXmlWriter.WriteStartElement("RmtInf")
                                            End If

                                            sInvoiceText = ""
                                            '******* Start of unstructured message
                                            If bUseOKNumber Then
                                                ' With several invoices, each invoice's first
                                                ' freetext is preceded by a space and an amount
                                                ' label from LRS 35002 using a comma decimal sign,
                                                ' later freetexts by a space; a single invoice's
                                                ' freetexts are joined with no separator.
                                                If oPayment.Invoices.Count > 1 Then
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            If oFreetext.Index = 1 Then
                                                                sInvoiceText = sInvoiceText & " " & LRS(35002, ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ",")) & " " & oFreetext.Text.Trim
                                                            Else
                                                                sInvoiceText = sInvoiceText & " " & oFreetext.Text.Trim
                                                            End If
                                                        Next
                                                    Next
                                                    sInvoiceText = LTrim$(sInvoiceText)
                                                Else ' only 1 invoice
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sInvoiceText = sInvoiceText & Trim$(oFreetext.Text)
                                                        Next
                                                    Next
                                                End If

                                                sInvoiceText = Trim$(sInvoiceText)

                                                ' iMaxLenInfo caps the whole text and iMaxLines
                                                ' sizes each Ustrd piece. "I" payments allow 140,
                                                ' Russian ones 130. Non-"D" Swedish, Norwegian and
                                                ' Danish payments and Canadian ones get a cap of 0,
                                                ' so any text is over the limit.
                                                iMaxLines = 0
                                                If oPayment.PayType = "I" Then
                                                    iMaxLines = 140
                                                    If sCountryCode = BabelFiles.CountryName.Russia Then
                                                        iMaxLenInfo = 130
                                                    Else
                                                        iMaxLenInfo = 140
                                                    End If
                                                Else
                                                    Select Case sCountryCode
                                                        Case BabelFiles.CountryName.Sweden
                                                            iMaxLines = 50
                                                            If oPayment.PayType <> "D" Then
                                                                iMaxLenInfo = 0
                                                            Else
                                                                If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                                    iMaxLenInfo = 50
                                                                Else
                                                                    iMaxLenInfo = 1250
                                                                End If
                                                            End If
                                                        Case BabelFiles.CountryName.Finland
                                                            iMaxLines = 140
                                                            iMaxLenInfo = 140
                                                        Case BabelFiles.CountryName.Norway
                                                            iMaxLines = 70
                                                            If oPayment.PayType <> "D" Then
                                                                iMaxLenInfo = 0
                                                            Else
                                                                iMaxLenInfo = 350
                                                            End If
                                                        Case BabelFiles.CountryName.Denmark
                                                            iMaxLines = 140
                                                            If oPayment.PayType <> "D" Then
                                                                iMaxLenInfo = 0
                                                            Else
                                                                ' Strukturert betalingsdata
                                                                If Not EmptyString(oPayment.E_Account) Then
                                                                    iMaxLenInfo = 1400
                                                                Else
                                                                    ' Manglende kontonummer (NOA)
                                                                    iMaxLenInfo = 140
                                                                End If
                                                            End If
                                                        Case BabelFiles.CountryName.Baltic
                                                            iMaxLines = 140
                                                            iMaxLenInfo = 140
                                                        Case BabelFiles.CountryName.Poland
                                                            iMaxLines = 70
                                                            iMaxLenInfo = 1680
                                                        Case BabelFiles.CountryName.Russia
                                                            iMaxLines = 140
                                                            iMaxLenInfo = 200
                                                        Case BabelFiles.CountryName.Germany
                                                            iMaxLines = 70
                                                            iMaxLenInfo = 140
                                                        Case BabelFiles.CountryName.USA
                                                            iMaxLines = 70
                                                            iMaxLenInfo = 70
                                                        ' British priority payments get 140 characters in
                                                        ' 70-character pieces; others 18 in a single piece.
                                                        Case BabelFiles.CountryName.Great_Britain
                                                            If oPayment.Priority Then
                                                                iMaxLines = 70
                                                                iMaxLenInfo = 140
                                                            Else
                                                                iMaxLines = 18
                                                                iMaxLenInfo = 18
                                                            End If
                                                        Case BabelFiles.CountryName.Canada
                                                            iMaxLines = 140
                                                            iMaxLenInfo = 0
                                                        Case Else
                                                            iMaxLines = 140
                                                            iMaxLenInfo = 140
                                                    End Select
                                                End If

                                                sInvoiceText = ValidateISO20022Characters(sInvoiceText, "INFOTOBENEFICIARY")
                                                ' Over-long text: tight control logs error 15153 and
                                                ' writes it whole, normal control cuts it to the
                                                ' cap, and no control cuts it only in unit-test
                                                ' runs. Example: a cap of 0 under normal control
                                                ' empties the text, so no Ustrd is written.
                                                If Len(sInvoiceText) > iMaxLenInfo Then
                                                    If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                        AddToErrorArray("INFOTOBENEFICIARY", LRS(15153, iMaxLenInfo.ToString, Len(sInvoiceText).ToString, oPayment.E_Name), "1")
                                                    ElseIf eControlLevel = BabelFiles.ControlLevel.NormalControl Then
                                                        sInvoiceText = Left$(sInvoiceText, iMaxLenInfo)
                                                    Else
                                                        If bIsUnitTest Then
                                                            sInvoiceText = Left$(sInvoiceText, iMaxLenInfo)
                                                        Else
                                                            ' Do not shorten
                                                        End If
                                                    End If
                                                End If
                                                ' Splits the text into pieces of iMaxLines
                                                ' characters; Mid from iMaxLines + 1 returns the
                                                ' rest, so iMaxLines must stay above 0 or the loop
                                                ' never ends. Example: 200 characters in pieces of
                                                ' 70 give Ustrd of 70, 70 and 60.
                                                Do While Len(sInvoiceText) > 0
                                                    oXmlWriter.WriteStartElement("Ustrd")
                                                    oXmlWriter.WriteString(Left$(sInvoiceText, iMaxLines))
                                                    oXmlWriter.WriteEndElement()
                                                    sInvoiceText = Mid(sInvoiceText, iMaxLines + 1)
                                                Loop
                                            End If

                                            '*** Structured message block
                                            If bAddRgltryRptg Then
                                                ' Defaults are 9999 invoices and 35-character
                                                ' invoice numbers; Swedish bankgiro allows 15
                                                ' invoices with 25-character numbers, plusgiro 300,
                                                ' Finnish SEPA 9, Finnish payments with another type
                                                ' or no account 1, Danish 999, and Estonian, Latvian
                                                ' and Lithuanian 1.
                                                iFreetext1CharacterCount = 9999
                                                iEnderType = 35
                                                Select Case sCountryCode
                                                    Case BabelFiles.CountryName.Sweden
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                            iFreetext1CharacterCount = 15
                                                            iEnderType = 25
                                                        ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                            iFreetext1CharacterCount = 300
                                                        End If
                                                    Case BabelFiles.CountryName.Finland
                                                        If bSEPAPayment Then
                                                            iFreetext1CharacterCount = 9
                                                        ElseIf oPayment.PayType <> "I" And oPayment.PayType <> "D" Then
                                                            iFreetext1CharacterCount = 1
                                                        ElseIf EmptyString(oPayment.E_Account) Then
                                                            iFreetext1CharacterCount = 1
                                                        End If
                                                    Case BabelFiles.CountryName.Norway
                                                    Case BabelFiles.CountryName.Denmark
                                                        iFreetext1CharacterCount = 999
                                                    Case BabelFiles.CountryName.Estonia, BabelFiles.CountryName.Latvia, BabelFiles.CountryName.Lithuania
                                                        ' 1 per transaction
                                                        iFreetext1CharacterCount = 1
                                                End Select
                                                ' Too many invoices only log error 15152 under
                                                ' control; every invoice is still processed below.
                                                If oPayment.Invoices.Count > iFreetext1CharacterCount Then
                                                    If eControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                        AddToErrorArray("INFOTOBENEFICIARY", LRS(15152, oPayment.E_Name, iFreetext1CharacterCount), "1")
                                                    End If
                                                End If
                                                For Each oInvoice In oPayment.Invoices
                                                    bDontOutputNothing = True
                                                    ' Invoices with a non-zero amount always get a Strd
                                                    ' block; zero-amount ones only on bankgiro and
                                                    ' plusgiro accounts.
                                                    If oInvoice.MON_InvoiceAmount <> 0 Then
                                                        bDontOutputNothing = True
                                                    Else
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Or oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                            ' Allways output for Bg and Pg
                                                            bDontOutputNothing = True
                                                        Else
                                                            bDontOutputNothing = False
                                                        End If
                                                    End If
                                                    If bDontOutputNothing Then
                                                        oXmlWriter.WriteStartElement("Strd")
                                                        ' "I" payments and Baltic debtor banks always
                                                        ' describe the invoice by number and date; other
                                                        ' payments use a creditor reference instead whenever
                                                        ' the invoice has a Unique_Id.
                                                        If oPayment.PayType = "I" Or IsBaltic(sCountryCode) Then
                                                            bUseCommonReference = False
                                                        Else
                                                            If Not EmptyString(oInvoice.Unique_Id) Then
                                                                bUseCommonReference = True
                                                            Else
                                                                bUseCommonReference = False
                                                            End If
                                                        End If
                                                        If Not bUseCommonReference Then
                                                            oXmlWriter.WriteStartElement("RfrdDocInf")
                                                            oXmlWriter.WriteStartElement("Tp")
                                                            oXmlWriter.WriteStartElement("CdOrPrtry")
                                                            oXmlWriter.WriteStartElement("Cd")
                                                            ' The small negative threshold treats zero and
                                                            ' positive amounts as invoices (CINV) and only
                                                            ' negative amounts as credit notes (CREN).
                                                            If oInvoice.MON_InvoiceAmount > -0.0000000001 Then
                                                                oXmlWriter.WriteString("CINV")
                                                            Else
                                                                oXmlWriter.WriteString("CREN")
                                                            End If
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteStartElement("Nb")
                                                            oXmlWriter.WriteString(Left$(oInvoice.InvoiceNo, iEnderType))
                                                            oXmlWriter.WriteEndElement()
                                                            ' RltdDt is left out for Finnish and Swedish debtor
                                                            ' banks. A date starting with 200 to 203 goes
                                                            ' through FormatISO20022Date; otherwise a
                                                            ' 10-character day-first date takes the year from
                                                            ' its last four characters, month from characters
                                                            ' 4-5 and day from 1-2, while other lengths take the
                                                            ' month from characters 3-4.
                                                            If sCountryCode <> BabelFiles.CountryName.Finland And sCountryCode <> BabelFiles.CountryName.Sweden Then
                                                                sTxt = oInvoice.InvoiceDate
                                                                If Not EmptyString(sTxt) Then
                                                                    oXmlWriter.WriteStartElement("RltdDt")
                                                                    If Left$(sTxt, 3) = "200" Or Left$(oInvoice.InvoiceDate, 3) = "201" Or Left$(oInvoice.InvoiceDate, 3) = "202" Or Left$(oInvoice.InvoiceDate, 3) = "203" Then
                                                                        oXmlWriter.WriteString(FormatISO20022Date(oInvoice.InvoiceDate))
                                                                    Else
                                                                        If sTxt.Length = 10 Then
                                                                            ' yyyy-mm-dd
                                                                            oXmlWriter.WriteString(Right(sTxt, 4) & "-" & Mid(sTxt, 4, 2) & "-" & Left(sTxt, 2))
                                                                        Else
                                                                            oXmlWriter.WriteString(Right(sTxt, 4) & "-" & Mid(sTxt, 3, 2) & "-" & Left(sTxt, 2))
                                                                        End If
                                                                    End If
                                                                    oXmlWriter.WriteEndElement()
                                                                End If
                                                            End If
                                                            oXmlWriter.WriteEndElement()
                                                        End If

                                                        ' Negative amounts go out as CdtNoteAmt with their
                                                        ' absolute value; the currency is sPayCurrency,
                                                        ' which is empty when the payment's Amt was not
                                                        ' written.
                                                        oXmlWriter.WriteStartElement("RfrdDocAmt")
                                                        If oInvoice.MON_InvoiceAmount > -0.0000000001 Then
                                                            oXmlWriter.WriteStartElement("RmtdAmt")
                                                        Else
                                                            oXmlWriter.WriteStartElement("CdtNoteAmt")
                                                        End If
                                                        oXmlWriter.WriteStartAttribute("Ccy")
                                                        oXmlWriter.WriteValue(sPayCurrency)
                                                        oXmlWriter.WriteEndAttribute()
                                                        oXmlWriter.WriteString(ConvertFromAmountToString(Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                        oXmlWriter.WriteEndElement() ' End RmtdAmt/CdtNoteAmt
                                                        oXmlWriter.WriteEndElement() 'End RfrdDocAmt

                                                        ' The reference limit depends on debtor-bank
                                                        ' country: 20 for Finland and Estonia, 25 for
                                                        ' Norway, Denmark and Swedish bankgiro, 35
                                                        ' otherwise. Exceeding it is logged only under tight
                                                        ' control, and the reference is written whole.
                                                        If bUseCommonReference Then
                                                            ' Must also find max length for message, this depends on creditor
                                                            iMaxLenInfo = 35
                                                            If oPayment.PayType = "I" Then
                                                                iMaxLenInfo = 16
                                                            Else
                                                                Select Case sCountryCode
                                                                    Case BabelFiles.CountryName.Sweden
                                                                        If oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro Then
                                                                            iMaxLenInfo = 25
                                                                        End If
                                                                    Case BabelFiles.CountryName.Finland
                                                                        iMaxLenInfo = 20
                                                                    Case BabelFiles.CountryName.Norway
                                                                        iMaxLenInfo = 25
                                                                    Case BabelFiles.CountryName.Denmark
                                                                        iMaxLenInfo = 25
                                                                    Case BabelFiles.CountryName.Estonia
                                                                        iMaxLenInfo = 20
                                                                    Case BabelFiles.CountryName.USA
                                                                        iMaxLenInfo = 35
                                                                    Case BabelFiles.CountryName.Canada
                                                                        iMaxLenInfo = 35
                                                                    Case Else
                                                                        iMaxLenInfo = 35
                                                                End Select
                                                            End If
                                                            If Len(Trim$(oInvoice.Unique_Id)) > iMaxLenInfo Then
                                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                                    AddToErrorArray("INFOTOBENEFICIARY", LRS(15163, iMaxLenInfo.ToString, oInvoice.Unique_Id, oPayment.E_Name), "1")
                                                                Else
                                                                    'Don't jam the user with unnecessary warnings
                                                                End If

                                                            End If

                                                            ' CdtrRefInf with type SCOR carries the trimmed
                                                            ' Unique_Id, after RfrdDocAmt as the Strd sequence
                                                            ' expects.
                                                            oXmlWriter.WriteStartElement("CdtrRefInf")
                                                            oXmlWriter.WriteStartElement("Tp")
                                                            oXmlWriter.WriteStartElement("CdOrPrtry")
                                                            oXmlWriter.WriteStartElement("Cd")
                                                            oXmlWriter.WriteString("SCOR")
                                                            oXmlWriter.WriteEndElement() '  End Cd
                                                            oXmlWriter.WriteEndElement() '  End CdOrPrtry
                                                            oXmlWriter.WriteEndElement() '  End Tp
                                                            oXmlWriter.WriteStartElement("Ref")
                                                            oXmlWriter.WriteString(Trim$(oInvoice.Unique_Id))
                                                            oXmlWriter.WriteEndElement()
                                                            oXmlWriter.WriteEndElement()
                                                        End If ' bUseCommonReference

                                                        oXmlWriter.WriteEndElement()
                                                    End If
                                                Next                'Invoice
                                            End If 'Structured close block

                                            ' Closes RmtInf when it was opened; the next end
                                            ' closes CdtTrfTxInf.
                                            If bAddRgltryRptg Or bUseOKNumber Then
                                                oXmlWriter.WriteEndElement()
                                            End If
                                            oXmlWriter.WriteEndElement()

                                            ' Update table Payment with the generated references
                                            If bObjLicensed Then
                                                ' In licensed runs the payment row with Company_ID 1
                                                ' and the same generated own reference gets the
                                                ' PmtInfId and MsgId stored; single quotes are
                                                ' doubled inside each SQL literal. A failing
                                                ' statement throws, sending control to the Catch
                                                ' block that rolls back the whole run.
                                                sSQL = "UPDATE Payment SET Ref_Own_Batch_BBGenerated = '" & Replace(sCustomerReference, "'", "''") & "', Ref_Own_BabelFile_BBGenerated = '" & Replace(sMsgId, "'", "''")
                                                sSQL = sSQL & "' WHERE Company_ID = " & iVB_Company_ID.ToString & " AND Ref_Own_PelnoVikGenerated = '" & Replace(oPayment.Ref_Own_PelnoVikGenerated.Trim, "'", "''") & "'"
                                                oMyDal.SQL = sSQL
                                                If oMyDal.ExecuteNonQuery Then
                                                    If oMyDal.RecordsAffected = 0 Then
                                                        bOK = False
                                                    Else
                                                        bOK = True
                                                    End If
                                                Else
                                                    Throw New System.Exception(LRSCommon(45002) & oMyDal.ErrorMessage)
                                                End If
                                            End If

                                            ' Marks the payment done, so later passes, batches and
                                            ' calls skip it.
                                            oPayment.Exported = True
                                        End If
                                    Next oPayment
                                    ' Clears this pass's marks before asking whether all payments
                                    ' are exported, so the next pass starts from unmarked
                                    ' payments.
                                    oGroupPayments.RemoveSpecialMark()
                                    If oGroupPayments.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If
                                Next lPmtInfCounter
                            End If
                        Next oBatch
                    End If
                Next oBabel
                ' Closes the last PmtInf; earlier ones were closed when the next header started.
                If bExportoBabel Then
                    oXmlWriter.WriteEndElement() ' Close PmtInf
                End If


                'Close the XmlWriter
                oXmlWriter.Close()

            End Using

            ' 1st, namespace:
            sNamespace = "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03"
            sXsiNamespace = "http://www.w3.org/2001/XMLSchema-instance"
            ' The namespace is added as plain attributes after the tree is built. The elements
            ' were created without a namespace, so the unprefixed XPath paths below still find
            ' them.
            oXmlMainElement.SetAttribute("xmlns", sNamespace)
            oXmlMainElement.SetAttribute("xmlns:xsi", sXsiNamespace)
            ' This overload places schemaLocation in the XML Schema instance namespace declared on
            ' the line above.
            oXmlMainElement.SetAttribute("schemaLocation", sXsiNamespace, "urn:iso:std:iso:20022:tech:xsd:pain.001.001.03 pain.001.001.03.xsd")


            ' Grpg is not written by this method, so the lookup falls back to InitgPty and NbOfTxs
            ' lands between CreDtTm and InitgPty, holding the total number of transactions.
            oXmlGrpHdr = oXmlDocument.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr")
            oXmlGrpg = oXmlDocument.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr/Grpg")
            If oXmlGrpg Is Nothing Then
                oXmlGrpg = oXmlDocument.SelectSingleNode("/Document/CstmrCdtTrfInitn/GrpHdr/InitgPty")
            End If
            oXmlNbOfTxs = oXmlDocument.CreateElement("NbOfTxs")
            oXmlNbOfTxs.InnerText = nSum.ToString
            oXmlGrpHdr.InsertBefore(oXmlNbOfTxs, oXmlGrpg)

            oXmlNodeList = oXmlDocument.SelectNodes("/Document/CstmrCdtTrfInitn/PmtInf")
            ' For each PmtInf, NbOfTxs and CtrlSum are counted from its own InstdAmt elements and
            ' inserted before PmtTpInf, which puts them after BtchBookg as the schema sequence
            ' expects. A transaction without Amt adds nothing here.
            For lPmtInfCounter = 0 To oXmlNodeList.Count - 1

                nCtrlSum = 0
                nSum = 0
                oXmlNodeListPmtInf = oXmlNodeList.Item(lPmtInfCounter).SelectNodes("CdtTrfTxInf/Amt/InstdAmt")
                For lPaymentCounter = 0 To oXmlNodeListPmtInf.Count - 1
                    ' Each amount text is read with Val and multiplied by 100 before summing; the
                    ' total is then formatted by the same helper and decimal sign that formatted
                    ' the individual amounts.
                    nCtrlSum = nCtrlSum + Val(oXmlNodeListPmtInf.Item(lPaymentCounter).InnerText) * 100
                    nSum = nSum + 1
                Next

                oXmlGrpg = oXmlNodeList.Item(lPmtInfCounter).SelectSingleNode("PmtTpInf")
                oXmlNbOfTxs = oXmlDocument.CreateElement("NbOfTxs")
                oXmlNbOfTxs.InnerText = nSum.ToString
                oXmlNodeList.Item(lPmtInfCounter).InsertBefore(oXmlNbOfTxs, oXmlGrpg)

                ' Setting ctrlSum
                oXmlNbOfTxs = oXmlDocument.CreateElement("CtrlSum")
                oXmlNbOfTxs.InnerText = ConvertFromAmountToString(nCtrlSum, "", ".")
                ' CtrlSum is inserted after NbOfTxs because both are placed before the same
                ' PmtTpInf node in turn.
                oXmlNodeList.Item(lPmtInfCounter).InsertBefore(oXmlNbOfTxs, oXmlGrpg)

            Next
            oXmlGrpHdr = Nothing
            oXmlGrpg = Nothing
            oXmlNbOfTxs = Nothing

            oXmlElement = Nothing
            oXmlMainElement = Nothing
            oXmlDeclaration = Nothing
            oXmlNodeListPmtInf = Nothing

            ' XNET 26.04.2018 - Rewrite all saveAs into the use of streams - to avoid the problem with locking by the virusscan Trend Micro
            Using oStreamWriter As New System.IO.StreamWriter(sFILE_Name)
                oStreamWriter.Write(oXmlDocument.OuterXml)
                oStreamWriter.Close()
            End Using

            oXmlDocument = Nothing

            ' With nothing written the output file is removed; otherwise it is checked against a
            ' schema file, only if that file exists at the location RunTime() selects and control
            ' is on.
            If Not bExportoBabel Then
                oFs = New Scripting.FileSystemObject
                oFs.DeleteFile(sFILE_Name, True)
            Else
                oFs = New Scripting.FileSystemObject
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

                ' bValidationErrorExists, bValidationWarningExists and aValidationError are not
                ' declared in this method; any error or warning is joined line by line into one
                ' exception when control is on or when not at run time.
                If bValidationErrorExists Then
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Or Not RunTime() Then
                        For Each sTxt In aValidationError
                            sStartElements = sStartElements & sTxt & vbCrLf
                        Next
                        Throw New System.Exception(LRS(35074, sStartElements))
                    End If
                ElseIf bValidationWarningExists Then
                    If eControlLevel > BabelFiles.ControlLevel.NoControl Or Not RunTime() Then
                        For Each sTxt In aValidationError
                            sStartElements = sStartElements & sTxt & vbCrLf
                        Next
                        Throw New System.Exception(LRS(35074, sStartElements))
                    End If
                End If
            End If
            If Not oGroupPayments Is Nothing Then
                oGroupPayments = Nothing
            End If

        Catch exCollection As Exception
            ' Drops the XML, grouping and file references before rethrowing; the Finally block
            ' runs after this and repeats the same clearing.
            If Not oXmlGrpHdr Is Nothing Then
                oXmlGrpHdr = Nothing
            End If
            If Not oXmlGrpg Is Nothing Then
                oXmlGrpg = Nothing
            End If
            If Not oXmlNbOfTxs Is Nothing Then
                oXmlNbOfTxs = Nothing
            End If
            If Not oXmlMainElement Is Nothing Then
                oXmlMainElement = Nothing
            End If
            If Not oXmlElement Is Nothing Then
                oXmlElement = Nothing
            End If
            If Not oXmlDocument Is Nothing Then
                oXmlDocument = Nothing
            End If
            If Not oGroupPayments Is Nothing Then
                oGroupPayments = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
            ' The rollback must happen here: setting oMyDal to Nothing stops the Finally block
            ' from committing, so only a run that reached the end commits its reference updates.
            If bObjLicensed Then
                If Not oMyDal Is Nothing Then
                    oMyDal.TEST_Rollback()
                    oMyDal.Close()
                    oMyDal = Nothing
                End If
            End If

            ' Callers get a plain Exception whose message is this method's source tag followed by
            ' the original message.
            Throw New System.Exception("(BB)Source: WriteISO_20022SEB_Pain_001_001_03" & vbCrLf & exCollection.Message)

        Finally
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
            If Not oXmlGrpHdr Is Nothing Then
                oXmlGrpHdr = Nothing
            End If
            If Not oXmlGrpg Is Nothing Then
                oXmlGrpg = Nothing
            End If
            If Not oXmlNbOfTxs Is Nothing Then
                oXmlNbOfTxs = Nothing
            End If
            If Not oXmlMainElement Is Nothing Then
                oXmlMainElement = Nothing
            End If
            If Not oXmlElement Is Nothing Then
                oXmlElement = Nothing
            End If
            If Not oXmlDeclaration Is Nothing Then
                oXmlDeclaration = Nothing
            End If
            If Not oXmlDocument Is Nothing Then
                oXmlDocument = Nothing
            End If
            If Not oGroupPayments Is Nothing Then
                oGroupPayments = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
            ' Commits the licensed transaction on the success path; after a Catch the DAL
            ' reference is already Nothing and this is skipped.
            If bObjLicensed Then
                If Not oMyDal Is Nothing Then
                    oMyDal.TEST_CommitTrans()
                    oMyDal.Close()
                    oMyDal = Nothing
                End If
            End If

        End Try
        ' Reached only when no exception escaped, so the function returns True or throws, never
        ' False.
        WriteISO_20022SEB_Pain_001_001_03 = True

    End Function

End Module
