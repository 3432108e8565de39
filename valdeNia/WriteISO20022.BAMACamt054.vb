' Builds a camt.054 bank-to-customer debit/credit notification in XML from the payments held in a
' BabelFiles collection and writes it to one file. A single function does all the work. It filters
' files, batches and payments by output format, client number and account. It streams GrpHdr,
' Ntfctn, Ntry and TxDtls elements through an XmlWriter attached to the document's
' BkToCstmrDbtCdtNtfctn element, then reopens the finished DOM to insert each Ntry total and the
' namespace attributes. Account, organisation and currency data come from the profile's
' FileSetups, Clients and Accounts, and each payment is split into signed posting rows whose
' positive and negative amounts go into separate Ntry elements.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Diagnostics
Imports System.Xml
Imports System.IO
Imports System.Runtime.InteropServices
Imports valdeNia.BabelFiles

Partial Module WriteISO20022
    ''' <summary>
    ''' Returns True only when it runs to the end. Every failure, including the Err.Raise calls
    ''' below, comes out of the Catch as a PaymentException, so callers never receive False.
    ''' iVB_Format_ID is matched against each payment's VB_FilenameOut_ID and is also used as an
    ''' index into the profile's FileSetups. bVB_MultiFiles switches on the client and account
    ''' filters given by sVB_ClientNo and sVB_I_Account. sSpecial is compared with two fixed values,
    ''' and eBank selects bank-specific elements and schema attributes. Each written payment is
    ''' marked Exported, which keeps it out of later grouping rounds and later calls.
    ''' </summary>
    Function WriteBAMA_CAMT_054_001_02(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean

        ' Norway (Type of payments: 230 - "Kontantkassa/Kassainnskudd")

        Dim xmlDOC As System.Xml.XmlDocument
        Dim XMLDec As XmlDeclaration
        Dim xmlBody As System.Xml.XmlElement
        Dim xmlSAmtEl As XmlElement
        Dim nodelist As System.Xml.XmlNodeList
        Dim nodelistNtry As System.Xml.XmlNodeList
        Dim nodelistAmt As System.Xml.XmlNodeList
        Dim xmlLinje As XmlElement
        Dim xmlTverrsnitt As XmlElement
        Dim xmlOrgTAmtEl As XmlElement
        Dim xmlConvAtt As XmlAttribute
        Dim sNamespace As String
        Dim sSchemaNamespace As String
        Dim oFs As Scripting.FileSystemObject
        Dim sErrString As String
        Dim sVersion As String
        Dim oGroupPayments As GroupPayments
        Dim bExportoBabel As Boolean
        Dim bExportBatch As Boolean
        Dim bIncludeThisBatch As Boolean
        Dim lPaymentCounter As Int64 = 0
        Dim lBatchCounter As Int64 = 0
        Dim bFileStartWritten As Boolean
        Dim bAccountFound As Boolean = False
        Dim bClientExists As Boolean = False
        Dim sLocalAccountInUse As String = ""
        Dim bFirstPassDone As Boolean
        Dim bAdjustForSchemaValidation As Boolean
        Dim bSEB As Boolean = False
        Dim bDNBNO_TBIW As Boolean = False
        Dim bVismaIntegrator As Boolean = False
        ' Starts at NormalControl but is forced to NoControl before any work and then overwritten
        ' by each matched client's ValidationLevel. The level tested after schema validation is
        ' therefore that of the last client whose account matched.
        Dim eLocalControlLevel As BabelFiles.ControlLevel = BabelFiles.ControlLevel.NormalControl
        Dim lCounter As Int64 = 0
        Dim lAmountCounter As Int64 = 0
        Dim sTmp As String
        Dim bInvoiceRemittance As Boolean
        Dim sTxt As String = ""
        Dim bAddGrpHdr As Boolean
        Dim sI_OrgNo As String = ""
        Dim sDivision As String = ""
        Dim sI_OrgName As String = ""
        Dim sI_Branch As String = ""
        Dim sTagAttributt As String = ""
        Dim sClientnoAttributt As String = ""
        Dim sI_CountryCode As String
        Dim eI_Country As BabelFiles.CountryName
        Dim sCurrency As String = ""
        Dim sI_SWIFTCode As String = ""
        ' Holds the client's MsgID_Variable as a number. It is added to the numeric tail of
        ' EDI_MessageNo, or passed to CreateMessageReference, when the GrpHdr is written.
        Dim nMessageNo As Double
        Dim sDC_OrgNo As String = ""
        Dim sDC_Division As String = ""
        Dim bISORemoveBICInSEPA As Boolean
        Dim sMessageReference As String
        Dim nValidationIDLen As Double
        Dim sValidationID As String
        ' nMaxNo and nLineNo count written TxDtls rows. When nLineNo passes 9999, the next row
        ' opens a new Ntfctn and the counter restarts at 1.
        Dim nMaxNo As Integer
        Dim nLineNo As Integer
        ' True means the next written row must open a new Ntfctn. It starts True so the first row
        ' opens one, and it is set again whenever a payment's account differs from the account
        ' last looked up.
        Dim bFirstLine As Boolean = True
        ' Records that an Ntfctn, with an Ntry and NtryDtls inside it, is open and must be closed
        ' before the next Ntfctn starts.
        Dim bNtfctnStarted As Boolean
        ' True means the next written row must open a new Ntry. It is set at the start of each
        ' grouping round, at each new Ntfctn, and at each switch between positive and negative
        ' rows.
        Dim bFirstBatchLine As Boolean = True
        ' Tracks whether an Ntry and its NtryDtls are currently open, so they are closed before
        ' the next Ntry opens and once more at the end of the document.
        Dim bSECTIONSTOP As Boolean = False
        Dim sPmtInfId As String
        Dim sOldCurrency As String
        Dim bFoundParty As Boolean
        Dim bBreakdown As Boolean
        ' nBatchAmount and nNokBatchAmount are reset and reused in the final pass over the DOM, as
        ' each Ntry's amount total and as the count of Amt nodes read for it.
        Dim nBatchAmount As Double
        Dim nNokBatchAmount As Double
        Dim bAmountSetInTransferCurrency As Boolean
        Dim eTypeOfTransaction As BabelFiles.TypeOfTransaction = TypeOfTransaction.TransactionType_Unknown
        Dim oDAL As DAL
        Dim lNoMatchAccountType As Int64 = -1
        ' Filled per matched client. It is passed to the posting-array builder and identifies the
        ' rows and open-invoice matches that belong under the no-match account.
        Dim sMyLocalNoMatchAccount As String = ""
        ' Row 0 of the first dimension is compared with invoice customer numbers and with
        ' sMyLocalNoMatchAccount. Row 1 is read with CDbl as the signed amount. The second
        ' dimension indexes one payment's posting rows.
        Dim aArray(,) As String
        Dim iNoOfLoops As Integer
        Dim i As Integer
        Dim bAmountOK As Boolean
        ' Carries over from one payment to the next: True after a negative row was written, False
        ' after a positive one. A change of sign between consecutive written rows therefore opens
        ' a new Ntry.
        Dim bFirstAmount As Boolean = False
        Dim bFoundE_Address As Boolean

        Try

            'Check if this is SEB
            If IsThisSEBIntegrator() Then
                bSEB = True
            End If

            ' Enables the extra fallbacks for organisation name, number and division further down.
            If IsThisZENMETROIntegrator() Or IsThisDNBXMLIntegrator() Then
                bDNBNO_TBIW = True
            End If
            bVismaIntegrator = IsThisVismaIntegrator()

            ' With the level at NoControl until a client account matches, the IBAN length error
            ' below stays off. The closing validation exception is then raised only outside
            ' RunTime().
            eLocalControlLevel = BabelFiles.ControlLevel.NoControl

            nMaxNo = 9999
            nLineNo = 0

            ' One GroupPayments instance serves every batch. Its grouping parameters stay fixed
            ' for the run, and its Batch is reassigned at the start of each round before
            ' MarkIdenticalPayments.
            oGroupPayments = New GroupPayments
            oGroupPayments.GroupCrossBorderPayments = True
            oGroupPayments.SetGroupingParameters(True, True, True, True, True, True, True, False, False)

            ' Validation is done towards a local copy of camt.054.001.02.xsd,
            ' if this file is located in the application path

            '-----------------------------------------------------------------------
            ' Create XML Document
            xmlDOC = New System.Xml.XmlDocument()
            ' Keeps whitespace text nodes instead of discarding them. This code adds none, so
            ' OuterXml is written without indentation.
            xmlDOC.PreserveWhitespace = True

            ' XML Declaration:
            XMLDec = xmlDOC.CreateXmlDeclaration("1.0", "UTF-8", "yes")

            ' GetVersionInfo throws FileNotFoundException when valdeNia.dll is not in the
            ' application directory, which ends in the Catch before anything is written. That DLL
            ' must therefore sit next to the executable.
            sVersion = Replace(FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".")

            ' Create root element and add it to the document:
            xmlBody = xmlDOC.CreateElement("Document")
            ' The document is still empty here, so DocumentElement is Nothing and InsertBefore
            ' appends. The declaration comes first and Document follows it.
            xmlDOC.InsertBefore(XMLDec, xmlDOC.DocumentElement)
            xmlDOC.AppendChild(xmlBody)

            ' Write Batch
            xmlSAmtEl = xmlDOC.CreateElement("BkToCstmrDbtCdtNtfctn")
            ' This element is Document's only child, and everything the XmlWriter below produces
            ' is placed inside it.
            xmlBody.AppendChild(xmlSAmtEl)

            ' A writer from CreateNavigator.AppendChild adds its nodes to the DOM only when it is
            ' closed. That is why the Ntry totals are computed after this Using block and not
            ' while the entries are streamed.
            Using xmlWriter As System.Xml.XmlWriter = xmlSAmtEl.CreateNavigator.AppendChild

                ' All files feed the same document. GrpHdr is written once, from the first file
                ' that produces a row.
                For Each oBabel In oBabelFiles

                    ' For each file with a profile, any previous DAL connection is closed and a
                    ' new one opened. The last connection is closed in Finally. The query only
                    ' decides eTypeOfTransaction, which matters only for the AddtlInf written in
                    ' GrpHdr.
                    If oBabel.VB_ProfileInUse Then
                        If Not oDAL Is Nothing Then
                            oDAL.Close()
                        End If
                        oDAL = New DAL

                        oDAL.TypeOfDB = DAL.DatabaseType.BBDB
                        If oDAL.ConnectToDB() = False Then
                            Throw New Exception(oDAL.ErrorMessage)
                        End If

                        ' New 30.09.2019
                        ' Added IF to check if we have either a Camt053 or a Camt054 or not
                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Unknown
                        ' Joins Format and FileSetup on Format_ID for the file's VB_FileSetupID,
                        ' an integer appended to the SQL as text.
                        Dim sSQL As String = "SELECT PaymentOut, FromAccountingSystem FROM Format F, FileSetup Fi WHERE FI.Format_ID = F.Format_ID AND FI.Filesetup_ID = " & oBabel.VB_FileSetupID.ToString
                        oDAL.SQL = sSQL
                        If oDAL.Reader_Execute(-1) Then
                            If oDAL.Reader_HasRows = True Then
                                Do While oDAL.Reader_ReadRecord

                                    ' Under Option Strict Off the text read here converts to
                                    ' Boolean by the usual VB rules. "True", "False" or a number
                                    ' (nonzero meaning True) are accepted, and any other text
                                    ' throws InvalidCastException, which ends in the Catch.
                                    Dim bFromAccountingSystem As Boolean = oDAL.Reader_GetString("FromAccountingSystem", True)
                                    Dim bPaymentOut As Boolean = oDAL.Reader_GetString("PaymentOut", True)
                                    If bPaymentOut Then
                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Outgoing
                                    Else
                                        eTypeOfTransaction = BabelFiles.TypeOfTransaction.TransactionType_Incoming
                                    End If
                                    ' Only the first returned row is used.
                                    Exit Do
                                Loop
                                ' A file imported as Camt053 or Camt054 overrides the PaymentOut
                                ' flag. In the AddtlInf below, that type does not count as
                                ' incoming and produces "/DEBT/".
                                If oBabel.ImportFormat = BabelFiles.FileType.Camt053 Or oBabel.ImportFormat = BabelFiles.FileType.Camt054 Then
                                    eTypeOfTransaction = TypeOfTransaction.TransactionType_OutgoingAndIncoming
                                End If
                            End If
                        End If
                    End If

                    ' Pre-scan: does this file hold any not-yet-exported payment for this output
                    ' format? In multi-file mode only a client-number match sets the flag, and
                    ' string comparisons follow Option Compare Text, so "ab12" equals "AB12". The
                    ' account check inside the client check can confirm the file but never reject
                    ' it.
                    bExportoBabel = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                If bVB_MultiFiles = False Then
                                    bExportoBabel = True
                                Else
                                    ' if filenameout2 has value, then one client pr grp
                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                        '23.03.2009 - Added next If
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                bExportoBabel = True
                                            End If
                                        Else
                                            ' just one client, so it is ok, but check account
                                            bExportoBabel = True
                                        End If
                                        If sVB_I_Account <> "" Then
                                            If oPayment.I_Account = sVB_I_Account Then
                                                bExportoBabel = True
                                            Else
                                                bIncludeThisBatch = False
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bExportoBabel Then Exit For
                        Next oPayment
                        If bExportoBabel Then Exit For
                    Next oBatch

                    If bExportoBabel = True Then

                        ' Restarts for every file. Generated references therefore stay distinct
                        ' only together with oBabel.Index, and both are padded into Ntfctn Id and
                        ' NtryRef.
                        lBatchCounter = 0

                        If oBabel.ImportFormat = BabelFiles.FileType.CREMUL Or oBabel.ImportFormat = BabelFiles.FileType.Camt054 Then
                            bFirstPassDone = True
                        End If

                        ' Batch scan. In multi-file mode a batch qualifies when one of its pending
                        ' payments matches the client number, or when an account filter is given
                        ' and a payment's I_Account equals it. A mismatching account never rejects
                        ' a batch at this level.
                        For Each oBatch In oBabel.Batches
                            bExportBatch = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                    If bVB_MultiFiles = False Then
                                        bExportBatch = True
                                    Else
                                        ' Check of client NO
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then

                                            '23.03.2009 - Added next If
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bExportBatch = True
                                                End If
                                            Else
                                                ' just one client, so it is ok, but check account
                                                bExportBatch = True
                                            End If
                                        End If

                                        If sVB_I_Account <> "" Then
                                            If oPayment.I_Account = sVB_I_Account Then
                                                bExportBatch = True
                                            Else
                                                bIncludeThisBatch = False
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportBatch Then Exit For
                            Next oPayment
                            If bExportBatch Then

                                ' Counts only batches that are written. For example, the third
                                ' written batch of a file with Index 2 gives the reference suffix
                                ' "0002" & "00003" = "000200003".
                                lBatchCounter = lBatchCounter + 1
                                lPaymentCounter = 0

                                sTxt = ""

                                ' Repeats up to Payments.Count rounds. Each round, oGroupPayments groups
                                ' the batch, only the payments it marks are written, and the
                                ' round ends with RemoveSpecialMark. The loop stops early once
                                ' every payment is exported.
                                For lCounter = 1 To oBatch.Payments.Count

                                    ' Each grouping round starts a fresh Ntry for its first
                                    ' written row, so payments from different rounds never share
                                    ' an Ntry.
                                    bFirstBatchLine = True

                                    lPaymentCounter = 0

                                    sTxt = ""

                                    oGroupPayments.Batch = oBatch
                                    oGroupPayments.MarkIdenticalPayments(False)

                                    ' With this sSpecial value a full garbage collection runs at
                                    ' the start of every round, not just once per batch.
                                    If sSpecial = "VALROBEX_UTBYTTE" Then
                                        ' For some reason, the payments array tends to grow immensely. 500.000 x 2K -> 1GB of memory!
                                        ' Therfore, spend som CPU cycles on cleaning up every payment, in order to keep the memory footprint low
                                        System.GC.Collect()
                                    End If

                                    For Each oPayment In oBatch.Payments

                                        ' Payment filter, reset for each payment. In multi-file
                                        ' mode a given account filter decides on its own: a
                                        ' matching account includes the payment even if its client
                                        ' number differs, and a different account excludes it even
                                        ' if the client matches. Without an account filter, the
                                        ' client number decides.
                                        bIncludeThisBatch = False
                                        If oPayment.VB_FilenameOut_ID = iVB_Format_ID And Not oPayment.Exported Then
                                            If bVB_MultiFiles = False Then
                                                bIncludeThisBatch = True
                                            Else
                                                ' Check of clientnumber
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    '23.03.2009 - Added next If
                                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                            bIncludeThisBatch = True
                                                        End If
                                                    Else
                                                        ' just one client, so it is ok, but check account
                                                        bIncludeThisBatch = True
                                                    End If
                                                End If

                                                ' Check of I_account
                                                If sVB_I_Account <> "" Then
                                                    If oPayment.I_Account = sVB_I_Account Then
                                                        bIncludeThisBatch = True
                                                    Else
                                                        bIncludeThisBatch = False
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' Avoid running "old" exported payments again, for Visma Global
                                        If bIncludeThisBatch Then
                                            ' Payments left unmarked by this round's
                                            ' MarkIdenticalPayments are skipped now and may be
                                            ' picked up in a later round after the marks are
                                            ' cleared.
                                            If Not oPayment.SpecialMark Then
                                                bIncludeThisBatch = False
                                            End If
                                        End If

                                        If bIncludeThisBatch Then

                                            ' Standard error text for this payment, appended to
                                            ' every Err.Raise message below so a failure names the
                                            ' payment.
                                            sTxt = CreateStandardErrorText(oPayment, Nothing)

                                            lPaymentCounter = lPaymentCounter + 1

                                            ' check to see if we are using local account, or have we switched the account in a filesetup-loop
                                            ' also check if I_Account are "new" from previous payment

                                            sDC_OrgNo = ""
                                            sDC_Division = ""

                                            ' The profile lookup runs only when the account
                                            ' differs from the last one looked up. Consecutive
                                            ' payments on the same account reuse sCurrency,
                                            ' sI_SWIFTCode, sI_OrgNo and the rest.
                                            ' sLocalAccountInUse is assigned only inside the
                                            ' account loop, so without a profile it stays empty,
                                            ' and each payment with an account re-enters this
                                            ' block and opens a new Ntfctn.
                                            If oPayment.I_Account <> sLocalAccountInUse Then

                                                bAccountFound = False
                                                sI_CountryCode = ""

                                                ' Without a profile no lookup happens.
                                                ' sI_CountryCode has just been cleared, and
                                                ' sCurrency and sI_SWIFTCode keep whatever they
                                                ' held, so the BIC and currency checks below decide
                                                ' whether the payment can be written.
                                                If oPayment.VB_ProfileInUse Then

                                                    'nPhase 1. *** Find Profile ****
                                                    ' Loop through all Filesetup until we reach the
                                                    ' one we are exporting;

                                                    For Each oFilesetup In oBatch.VB_Profile.FileSetups

                                                        For Each oClient In oFilesetup.Clients
                                                            ' Becomes True as soon as any client is seen and is
                                                            ' never reset. After the first profile with clients,
                                                            ' the last fallback below (the profile's company
                                                            ' name) is no longer reached.
                                                            bClientExists = True

                                                            ' Cleared for each client. When a profile has
                                                            ' clients but none holds the account, sCurrency ends
                                                            ' empty and the three-letter check below raises.
                                                            sCurrency = ""

                                                            For Each oAccount In oClient.Accounts

                                                                ' Assigned for every account visited, even without a
                                                                ' match. Once a profile has any account, the next
                                                                ' payment on the same I_Account skips this lookup.
                                                                sLocalAccountInUse = oPayment.I_Account

                                                                ' Matches on Account as stored, or on the trimmed
                                                                ' ConvertedAccount when that is not empty. Under
                                                                ' Option Compare Text, letters in account strings
                                                                ' match regardless of case.
                                                                If oAccount.Account = oPayment.I_Account Then
                                                                    bAccountFound = True
                                                                ElseIf Not EmptyString(oAccount.ConvertedAccount) And Trim$(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                    bAccountFound = True
                                                                End If

                                                                If bAccountFound Then
                                                                    sCurrency = oAccount.CurrencyCode
                                                                    sI_CountryCode = oAccount.DebitAccountCountryCode
                                                                    sI_SWIFTCode = Trim$(oAccount.SWIFTAddress)

                                                                    If EmptyString(sI_CountryCode) Then
                                                                        ' Falls back to characters 5 and 6 of the BIC, which
                                                                        ' hold its country code: "ABCDNOKK" gives "NO".
                                                                        sI_CountryCode = Mid(sI_SWIFTCode, 5, 2)
                                                                    End If

                                                                    ' used for outpayments - when we search for correct account on a payment
                                                                    lNoMatchAccountType = GetNoMatchAccountType(oPayment.VB_Profile.Company_ID, oClient.Client_ID)
                                                                    ' 09.01.2020
                                                                    ' Changed GetNoMatchAccount to a Function, to set unknown and unmatched account
                                                                    sMyLocalNoMatchAccount = GetNoMatchAccount(oPayment.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", "")

                                                                    If EmptyString(oClient.MsgID_Variable) Then
                                                                        nMessageNo = 0
                                                                    Else
                                                                        ' CDbl throws on non-numeric text, which ends in the
                                                                        ' Catch. An empty value gives 0, which leaves
                                                                        ' EDI_MessageNo unchanged when the GrpHdr reference
                                                                        ' is built.
                                                                        nMessageNo = CDbl(oClient.MsgID_Variable)
                                                                    End If

                                                                    ' Only 0, 2 and 4 are mapped. Any other value, such
                                                                    ' as 1 or 3, gives NoControl.
                                                                    Select Case oClient.ValidationLevel
                                                                        Case 0
                                                                            eLocalControlLevel = ControlLevel.NoControl
                                                                        Case 2
                                                                            eLocalControlLevel = ControlLevel.NormalControl
                                                                        Case 4
                                                                            eLocalControlLevel = ControlLevel.TightControl
                                                                        Case Else
                                                                            eLocalControlLevel = ControlLevel.NoControl
                                                                    End Select
                                                                    bAdjustForSchemaValidation = oClient.AdjustForSchemaValidation

                                                                    bISORemoveBICInSEPA = oClient.ISORemoveBICInSEPA

                                                                    ' Leaves oAccount on the matching account. The
                                                                    ' bAccountFound checks at the client and FileSetup
                                                                    ' levels then exit those loops as well.
                                                                    Exit For
                                                                End If

                                                            Next oAccount

                                                            If bAccountFound Then
                                                                Exit For
                                                            End If
                                                        Next oClient

                                                        If bAccountFound Then
                                                            ' These fallbacks come from the FileSetup indexed by
                                                            ' iVB_Format_ID, not from the setup in which the
                                                            ' account was found.
                                                            sDC_OrgNo = oBatch.VB_Profile.FileSetups(iVB_Format_ID).CompanyNo
                                                            sDC_Division = oBatch.VB_Profile.FileSetups(iVB_Format_ID).Division
                                                            Exit For
                                                        End If

                                                    Next oFilesetup

                                                    ' In this branch the profile's CompanyNo and
                                                    ' Division take priority. The matching client's
                                                    ' values are used only when both profile fields are
                                                    ' empty and the account was found.
                                                    If IsZenmeTro(eBank) Then

                                                        'Obs! Never mind if the Division is not existing at D&B.
                                                        ' They will soon remove the Division from the Account Number
                                                        sTagAttributt = ""
                                                        sClientnoAttributt = ""

                                                        sI_OrgNo = oBatch.VB_Profile.CompanyNo
                                                        sDivision = oBatch.VB_Profile.Division ' Sometimes tha Branch number is stored here!

                                                        ' bAccountFound is required because only then does
                                                        ' oClient reliably point to the client that holds
                                                        ' the account.
                                                        If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) And bAccountFound Then
                                                            sI_OrgNo = oClient.CompNo
                                                            sDivision = oClient.Division ' Sometimes tha Branch number is stored here!
                                                        End If

                                                        ' If no division is known yet, the batch's I_Branch
                                                        ' fills it.
                                                        If EmptyString(sDivision) Then
                                                            sDivision = oBatch.I_Branch
                                                        End If

                                                        sI_OrgName = oBatch.VB_Profile.CompanyName

                                                        If bAccountFound Then
                                                            If EmptyString(oBatch.VB_Profile.CompanyNo) And EmptyString(oBatch.VB_Profile.Division) Then
                                                                sTagAttributt = ""
                                                                sClientnoAttributt = ""
                                                                sI_Branch = ""
                                                            Else
                                                                sTagAttributt = oClient.CompNo
                                                                sClientnoAttributt = oClient.Division
                                                                sI_Branch = oClient.Name.Trim
                                                            End If
                                                        End If

                                                    Else

                                                        ' Outside that branch, a found account gives the
                                                        ' client's name (filtered by
                                                        ' ValidateISO20022Characters), number and division.
                                                        ' A profile that has clients but no match gives
                                                        ' blanks, which raise below unless a later fallback
                                                        ' fills them. A profile without any client gives the
                                                        ' profile's company name and number.
                                                        If bAccountFound Then
                                                            sI_OrgName = ValidateISO20022Characters(oClient.Name, "")
                                                            sI_OrgNo = oClient.CompNo
                                                            sDivision = oClient.Division
                                                        ElseIf bClientExists Then
                                                            sI_OrgName = ""
                                                            sI_OrgNo = ""
                                                        Else
                                                            sI_OrgName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")

                                                            sI_OrgNo = oPayment.VB_Profile.CompanyNo
                                                        End If

                                                    End If

                                                    ' Empty values fall back to the
                                                    ' FileSetups(iVB_Format_ID) values read when the
                                                    ' account was found. Otherwise those are empty too
                                                    ' and nothing changes.
                                                    If EmptyString(sI_OrgNo) Then
                                                        sI_OrgNo = sDC_OrgNo
                                                    End If
                                                    If EmptyString(sDivision) Then
                                                        sDivision = sDC_Division
                                                    End If

                                                    ' Under bDNBNO_TBIW, the remaining gaps are filled
                                                    ' from the profile's company name, from the setup
                                                    ' where the FileSetup loop stopped, and from the
                                                    ' division of the FileSetup its FileSetupOut refers
                                                    ' to.
                                                    If bDNBNO_TBIW Then
                                                        If EmptyString(sI_OrgName) Then
                                                            sI_OrgName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                        End If
                                                        If EmptyString(sI_OrgNo) Then
                                                            sI_OrgNo = oFilesetup.CompanyNo
                                                        End If
                                                        If EmptyString(sDivision) Then
                                                            sDivision = oBatch.VB_Profile.FileSetups(oFilesetup.FileSetupOut).Division '30.05.2019 - sDivision = oBatch.VB_Profile.FileSetups(iVB_Format_ID).Division is not always correct
                                                        End If
                                                    End If

                                                    ' An empty name after all fallbacks raises 35072,
                                                    ' and an empty organisation number raises 35073.
                                                    ' Both messages carry the account and sTxt and end
                                                    ' in the Catch as a PaymentException. An empty
                                                    ' division is allowed.
                                                    If EmptyString(sI_OrgName) Then

                                                        ' If sI_OrgName is empty at this point, user has not defined client names / divisions,
                                                        ' or there is no real defined profile in PelnoVik.
                                                        ' In Case of special case for importing manual payments in ZENMETRO, no profile exists
                                                        Err.Raise(35072, "WriteISO_Camt_054_001_02", LRS(35072, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sTxt & vbCrLf & sTxt)
                                                    End If

                                                    If EmptyString(sI_OrgNo) Then

                                                        ' If sI_OrgNo is empty at this point, user have not defined correct clientnumbers in filesetup for Company Account
                                                        Err.Raise(35073, "WriteISO_Camt_054_001_02", LRS(35073, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sTxt & vbCrLf & sTxt)
                                                    End If

                                                End If

                                                ' Forces a new Ntfctn at the next written row,
                                                ' because Ntfctn/Acct holds a single account,
                                                ' currency and BIC.
                                                bFirstLine = True

                                            End If

                                            ' A proposed match is undone and reset before the
                                            ' posting rows are built. The invoice loop below only
                                            ' uses invoices flagged MATCH_Final.
                                            If oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.ProposedMatched Then
                                                oPayment.MATCH_Undo()
                                                oPayment.MATCH_Reset()
                                            End If

                                            ' Builds the payment's posting rows, for example
                                            ' ("10023", "1500") and (sMyLocalNoMatchAccount,
                                            ' "-200") for one positive and one negative row. Each
                                            ' row becomes its own TxDtls below.
                                            aArray = Alretix_CreateCustomerPostingArray(oPayment, sMyLocalNoMatchAccount)

                                            ' The servicer BIC must be present and 8 or 11
                                            ' characters long. The message for a wrong length
                                            ' quotes oPayment.BANK_I_SWIFTCode, not sI_SWIFTCode.
                                            If EmptyString(sI_SWIFTCode) Then
                                                Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15144, " ", Nothing, Nothing) & vbCrLf & sTxt & vbCrLf & sTxt)
                                            End If
                                            If Not Len(sI_SWIFTCode) = 8 And Not Len(sI_SWIFTCode) = 11 Then
                                                Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15144, oPayment.BANK_I_SWIFTCode, Nothing, Nothing) & vbCrLf & sTxt & vbCrLf & sTxt)
                                            Else
                                                ' A two-letter country code from the account takes
                                                ' priority. Otherwise the whole BIC is passed to
                                                ' FindCountryNameFromSWIFT.
                                                If Len(sI_CountryCode) = 2 Then
                                                    eI_Country = FindCountryNameFromSWIFT(sI_CountryCode)
                                                Else
                                                    eI_Country = FindCountryNameFromSWIFT(sI_SWIFTCode)
                                                End If
                                            End If

                                            ' The account currency must be three characters, such
                                            ' as "NOK". Otherwise the 15145 text is raised under
                                            ' error number 15144.
                                            If Not Len(sCurrency) = 3 Then
                                                Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15145, oPayment.I_Account, Nothing, Nothing) & vbCrLf & sTxt & vbCrLf & sTxt)
                                            End If

                                            ' Two passes over the same rows: the first writes
                                            ' amounts above -0.0001 (zero included), the second
                                            ' amounts below 0. Rows +1500, -200 and +300 are
                                            ' written in the order row 0, row 2, row 1, so a
                                            ' payment's positive rows always come first.
                                            For iNoOfLoops = 1 To 2

                                                For i = 0 To UBound(aArray, 2)

                                                    bAmountOK = False
                                                    If iNoOfLoops = 1 Then
                                                        ' In first loop, export debits (positive)
                                                        If CDbl(aArray(1, i)) > -0.0001 Then
                                                            bAmountOK = True
                                                        End If
                                                    Else
                                                        ' In second loop, export Credits (negative)
                                                        If CDbl(aArray(1, i)) < 0 Then
                                                            bAmountOK = True
                                                        End If
                                                    End If

                                                    If bAmountOK Then
                                                        ' Sign-switch trace: payment A has rows +1500 and
                                                        ' -200, then payment B has +700, all in one round.
                                                        ' A+1500 goes into the round's first Ntry. A-200
                                                        ' opens a second Ntry because bFirstAmount was
                                                        ' False. B+700 opens a third because bFirstAmount is
                                                        ' now True.
                                                        If iNoOfLoops = 1 Then
                                                            If bFirstAmount Then
                                                                bFirstBatchLine = True
                                                            End If
                                                            bFirstAmount = False
                                                        Else
                                                            If bFirstAmount Then

                                                            Else
                                                                bFirstBatchLine = True
                                                            End If
                                                            bFirstAmount = True
                                                        End If

                                                        ' Set by the first written row. It controls closing
                                                        ' the open elements, computing totals, adding
                                                        ' namespace attributes, deleting an empty file and
                                                        ' running validation.
                                                        bFileStartWritten = True
                                                        ' Written once per document, since bAddGrpHdr is
                                                        ' never reset. It uses the EDI_MessageNo, sI_OrgNo
                                                        ' and eTypeOfTransaction current at the first
                                                        ' written row.
                                                        If bAddGrpHdr = False Then
                                                            '-----------------------------------------------------------------------
                                                            ' Write GrpHdr for ISO-file
                                                            xmlWriter.WriteStartElement("GrpHdr")

                                                            ' sMessageReference is set only here. The Ntfctn Id
                                                            ' and NtryRef of later files reuse this reference
                                                            ' and differ only by oBabel.Index and lBatchCounter.
                                                            sMessageReference = ""

                                                            If Not EmptyString(oBabel.EDI_MessageNo) Then
                                                                sMessageReference = ValidateISO20022Characters(oBabel.EDI_MessageNo, "EDI_MessageNo")
                                                                ' XNET 15.12.2011 added next IF
                                                                If bVismaIntegrator Then
                                                                    ' DO NOT ADJUST MESSAGEID FIELDS with Visma
                                                                Else
                                                                    If nMessageNo = 0 Then
                                                                    Else
                                                                        ' increases the trailing numeric part of the message reference
                                                                        If FindNumericPartOfString(sMessageReference, nValidationIDLen, sValidationID) Then

                                                                            ' Adds the client's message number to the numeric
                                                                            ' tail found in the reference and joins it back to
                                                                            ' the prefix. If the call returns "MSG" and 120 and
                                                                            ' nMessageNo is 5, the reference becomes "MSG125".
                                                                            nValidationIDLen = nValidationIDLen + nMessageNo

                                                                            sMessageReference = sValidationID & nValidationIDLen.ToString

                                                                        End If
                                                                    End If
                                                                End If
                                                            Else
                                                                ' With no EDI_MessageNo on the file, the reference
                                                                ' comes from CreateMessageReference using the
                                                                ' client's message number.
                                                                sMessageReference = CreateMessageReference(oBabel, nMessageNo)
                                                            End If

                                                            ' Keeps the last 35 characters, the Max35Text limit
                                                            ' of the schema. A 40-character reference loses its
                                                            ' first five characters.
                                                            sTmp = Right$(sMessageReference, 35)
                                                            xmlWriter.WriteStartElement("MsgId")
                                                            xmlWriter.WriteString(sTmp)
                                                            xmlWriter.WriteEndElement()

                                                            sTmp = ""
                                                            sTmp = Format(Now, "yyyy-MM-dd")
                                                            sTmp = sTmp & "T"
                                                            ' Local time in the pattern yyyy-MM-ddTHH:mm:ss,
                                                            ' without fractions or a UTC offset.
                                                            sTmp = sTmp & Format(Now, "HH") & ":" & Format(Now, "mm") & ":" & Format(Now, "ss")

                                                            xmlWriter.WriteStartElement("CreDtTm")
                                                            xmlWriter.WriteString(sTmp)
                                                            xmlWriter.WriteEndElement()

                                                            ' MsgRcpt carries two Othr identifications: the
                                                            ' organisation number under scheme code CUST, and a
                                                            ' fixed identifier under scheme code BANK.
                                                            xmlWriter.WriteStartElement("MsgRcpt")
                                                            xmlWriter.WriteStartElement("Id")
                                                            xmlWriter.WriteStartElement("OrgId")
                                                            xmlWriter.WriteStartElement("Othr")
                                                            xmlWriter.WriteStartElement("Id")
                                                            xmlWriter.WriteString(sI_OrgNo.Trim)
                                                            xmlWriter.WriteEndElement() ' Id
                                                            xmlWriter.WriteStartElement("SchmeNm")
                                                            xmlWriter.WriteStartElement("Cd")
                                                            xmlWriter.WriteString("CUST")
                                                            xmlWriter.WriteEndElement() ' Cd
                                                            xmlWriter.WriteEndElement() ' SchmeNm
                                                            xmlWriter.WriteEndElement() ' Othr
                                                            xmlWriter.WriteStartElement("Othr")
                                                            xmlWriter.WriteStartElement("Id")
                                                            xmlWriter.WriteString("ZenmeTro")
                                                            xmlWriter.WriteEndElement() ' Id
                                                            xmlWriter.WriteStartElement("SchmeNm")
                                                            xmlWriter.WriteStartElement("Cd")
                                                            xmlWriter.WriteString("BANK")
                                                            xmlWriter.WriteEndElement() ' Cd
                                                            xmlWriter.WriteEndElement() ' SchmeNm
                                                            xmlWriter.WriteEndElement() ' Othr
                                                            xmlWriter.WriteEndElement() ' OrgId
                                                            xmlWriter.WriteEndElement() ' Id
                                                            xmlWriter.WriteEndElement() ' MsgRcpt

                                                            ' 02.03.2017 - Handle Code word for Miderel
                                                            ' bankcode = "/CRED/" for incoming...
                                                            ' bankcode = "/DEBT/" for outgoing...
                                                            If eBank = BabelFiles.Bank.Miderel_eGateway Then

                                                                xmlWriter.WriteStartElement("AddtlInf")
                                                                ' Only TransactionType_Incoming writes "/CRED/".
                                                                ' Outgoing, OutgoingAndIncoming and Unknown all
                                                                ' write "/DEBT/".
                                                                If eTypeOfTransaction = TypeOfTransaction.TransactionType_Incoming Then
                                                                    xmlWriter.WriteString("/CRED/")
                                                                Else
                                                                    xmlWriter.WriteString("/DEBT/")
                                                                End If
                                                                xmlWriter.WriteEndElement() ' AddtlInf

                                                            End If

                                                            xmlWriter.WriteEndElement() ' GrpHdr

                                                            bAddGrpHdr = True
                                                        End If

                                                        ' Counts rows over the whole document and is not
                                                        ' reset when the account changes. If 9000 rows were
                                                        ' written on one account, the next account's Ntfctn
                                                        ' splits after another 999 rows.
                                                        nLineNo = nLineNo + 1

                                                        If nLineNo > nMaxNo Then
                                                            bFirstLine = True
                                                            nLineNo = 1
                                                        End If

                                                        If bFirstLine Then

                                                            ' Closes the previous Ntfctn and its open Ntry.
                                                            ' bSECTIONSTOP is reset so the Ntry opened next is
                                                            ' not closed a second time.
                                                            If bNtfctnStarted Then
                                                                ' close off NtryDtls, Ntry and Ntfctn
                                                                xmlWriter.WriteEndElement() ' NtryDtls
                                                                xmlWriter.WriteEndElement() ' Ntry
                                                                xmlWriter.WriteEndElement() ' Ntfctn
                                                                bSECTIONSTOP = False
                                                            End If

                                                            bFirstLine = False
                                                            bNtfctnStarted = True
                                                            ' The first row of a new Ntfctn always opens an Ntry
                                                            ' as well.
                                                            bFirstBatchLine = True

                                                            '-----------------------------------------------------------------------
                                                            ' Write Ntfctn

                                                            xmlWriter.WriteStartElement("Ntfctn")

                                                            sTmp = ""

                                                            ' With a batch REF_Own of "R1" and payment Index 7,
                                                            ' the Id is "R1-7". Otherwise it is the message
                                                            ' reference followed by the padded file index and
                                                            ' batch counter, cut to its last 35 characters.
                                                            ' Under bVismaIntegrator the Id is written empty.
                                                            If Len(oBatch.REF_Own) > 0 And Not bBreakdown Then
                                                                sTmp = Right$(ValidateISO20022Characters(Trim$(oBatch.REF_Own) & "-" & oPayment.Index.ToString, ""), 35)
                                                            Else

                                                                If bVismaIntegrator Then
                                                                    ' DO NOT ADJUST MESSAGEID FIELDS with Visma
                                                                Else
                                                                    sTmp = Right$(sMessageReference & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lBatchCounter.ToString, 5, "0"), 35)
                                                                End If

                                                            End If

                                                            xmlWriter.WriteStartElement("Id")
                                                            sPmtInfId = sTmp
                                                            xmlWriter.WriteString(sTmp)
                                                            xmlWriter.WriteEndElement()

                                                            sTmp = ""
                                                            sTmp = Format(Now, "yyyy-MM-dd")
                                                            sTmp = sTmp & "T"
                                                            sTmp = sTmp & Format(Now, "HH") & ":" & Format(Now, "mm") & ":" & Format(Now, "ss")

                                                            xmlWriter.WriteStartElement("CreDtTm")
                                                            xmlWriter.WriteString(sTmp)
                                                            xmlWriter.WriteEndElement()

                                                            xmlWriter.WriteStartElement("Acct")

                                                            xmlWriter.WriteStartElement("Id")

                                                            sTmp = ""
                                                            sTmp = oPayment.I_Account

                                                            ' Allow longer accountno, but not for IBAN
                                                            Select Case IsIBANNumber(sTmp, True, False, "")
                                                                Case -1
                                                                    xmlWriter.WriteStartElement("IBAN")
                                                                    xmlWriter.WriteString(sTmp)
                                                                    xmlWriter.WriteEndElement()
                                                                Case -2
                                                                    xmlWriter.WriteStartElement("IBAN")
                                                                    xmlWriter.WriteString(sTmp)
                                                                    xmlWriter.WriteEndElement()
                                                                    If eLocalControlLevel > ControlLevel.NoControl Then
                                                                        ' Length error.
                                                                        AddToErrorArray("I_Account", LRS(15142, sTmp, Nothing, Nothing), "0")
                                                                    End If
                                                                Case Else
                                                                    xmlWriter.WriteStartElement("Othr")
                                                                    xmlWriter.WriteStartElement("Id")
                                                                    xmlWriter.WriteString(sTmp)
                                                                    xmlWriter.WriteEndElement() ' Id
                                                                    xmlWriter.WriteStartElement("SchmeNm")
                                                                    xmlWriter.WriteStartElement("Cd")
                                                                    xmlWriter.WriteString("BBAN")
                                                                    xmlWriter.WriteEndElement()
                                                                    xmlWriter.WriteEndElement()
                                                                    xmlWriter.WriteEndElement()
                                                            End Select

                                                            xmlWriter.WriteEndElement() ' Id

                                                            ' The currency of the matched account, already
                                                            ' checked to be three characters long.
                                                            xmlWriter.WriteStartElement("Ccy")
                                                            xmlWriter.WriteString(sCurrency)
                                                            xmlWriter.WriteEndElement()

                                                            xmlWriter.WriteStartElement("Svcr")
                                                            xmlWriter.WriteStartElement("FinInstnId")

                                                            xmlWriter.WriteStartElement("BIC")
                                                            xmlWriter.WriteString(sI_SWIFTCode)
                                                            xmlWriter.WriteEndElement()

                                                            ' added 14.12.2011. Specially for Miderel
                                                            If eBank = BabelFiles.Bank.Miderel_eGateway Then
                                                                If Not EmptyString(sI_CountryCode) Then
                                                                    xmlWriter.WriteStartElement("PstlAdr")
                                                                    xmlWriter.WriteStartElement("Ctry")
                                                                    xmlWriter.WriteString(sI_CountryCode)
                                                                    xmlWriter.WriteEndElement()
                                                                    xmlWriter.WriteEndElement()
                                                                End If
                                                            End If

                                                            xmlWriter.WriteEndElement() ' FinInstnId
                                                            xmlWriter.WriteEndElement() ' Svcr

                                                            xmlWriter.WriteEndElement() ' Acct

                                                            bFirstLine = False
                                                        End If

                                                        If bFirstBatchLine Then
                                                            bFirstBatchLine = False

                                                            ' An Ntry and NtryDtls left open by the previous
                                                            ' entry are closed before the new Ntry starts.
                                                            If bSECTIONSTOP = True Then
                                                                xmlWriter.WriteEndElement() ' NtryDtls
                                                                xmlWriter.WriteEndElement() ' Ntry
                                                            End If
                                                            bSECTIONSTOP = True

                                                            xmlWriter.WriteStartElement("Ntry")

                                                            sTmp = ""

                                                            ' Whether REF_Bank exists is tested on the batch,
                                                            ' but the value written is the payment's REF_Bank1.
                                                            ' With sSpecial "DRADERA_CAMT054" the composed reference
                                                            ' is always used.
                                                            If Len(oBatch.REF_Bank) > 0 And sSpecial <> "DRADERA_CAMT054" Then
                                                                sTmp = Right$(ValidateISO20022Characters(Trim$(oPayment.REF_Bank1), ""), 35)
                                                            Else
                                                                If bVismaIntegrator Then
                                                                    ' DO NOT ADJUST MESSAGEID FIELDS with Visma
                                                                Else
                                                                    '17.08.2017 Added MessageNo.index to avoid doublettes.
                                                                    sTmp = Right$(sMessageReference & PadLeft(oBabel.Index.ToString, 4, "0") & PadLeft(lBatchCounter.ToString, 5, "0"), 35)
                                                                End If
                                                            End If

                                                            xmlWriter.WriteStartElement("NtryRef")
                                                            xmlWriter.WriteString(sTmp)
                                                            xmlWriter.WriteEndElement()

                                                            ' New 13.11.2018
                                                            bAmountSetInTransferCurrency = False

                                                            ' Fixed when the Ntry opens and then used as Ccy for
                                                            ' every amount in its TxDtls, including rows from
                                                            ' later payments that share this Ntry.
                                                            If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                                sOldCurrency = sCurrency
                                                            Else
                                                                sOldCurrency = oPayment.MON_InvoiceCurrency
                                                            End If

                                                            nBatchAmount = nBatchAmount + oPayment.MON_TransferredAmount

                                                            xmlWriter.WriteStartElement("CdtDbtInd")
                                                            ' Takes the sign of the row that opens the Ntry:
                                                            ' +1500 gives CRDT, -200 gives DBIT. Rows of one
                                                            ' sign share an Ntry, so the indicator applies to
                                                            ' all of them.
                                                            If CDbl(aArray(1, i)) > -0.0001 Then
                                                                xmlWriter.WriteString("CRDT")
                                                            Else
                                                                xmlWriter.WriteString("DBIT")
                                                            End If
                                                            xmlWriter.WriteEndElement()

                                                            xmlWriter.WriteStartElement("Sts")
                                                            xmlWriter.WriteString("BOOK")
                                                            xmlWriter.WriteEndElement()

                                                            ' Avoid writing the default date in BookgDt
                                                            sTmp = ""
                                                            ' DATE_Payment is used unless it holds the default
                                                            ' "19900101"; DATE_Value is tried next. If both hold
                                                            ' the default, today's date is used under
                                                            ' TightControl of the module's eControlLevel, not
                                                            ' eLocalControlLevel. Otherwise an error is logged
                                                            ' and an empty Dt is written.
                                                            If oPayment.DATE_Payment = "19900101" Then
                                                                If oPayment.DATE_Value = "19900101" Then
                                                                    If eControlLevel = ControlLevel.TightControl Then
                                                                        sTmp = Format(Now(), "yyyy-MM-dd")
                                                                    Else
                                                                        AddToErrorArray("PAYMENTDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                                    End If
                                                                Else
                                                                    sTmp = FormatISO20022Date(oPayment.DATE_Value)
                                                                End If
                                                            Else
                                                                sTmp = FormatISO20022Date(oPayment.DATE_Payment)
                                                            End If
                                                            xmlWriter.WriteStartElement("BookgDt")
                                                            xmlWriter.WriteStartElement("Dt")
                                                            xmlWriter.WriteString(sTmp)
                                                            xmlWriter.WriteEndElement() ' end Dt
                                                            xmlWriter.WriteEndElement() ' end BookgDt

                                                            ' Avoid writing the default date in ValDt
                                                            sTmp = ""
                                                            ' Same rule in the other order: DATE_Value first,
                                                            ' then DATE_Payment, then today or a logged error.
                                                            If oPayment.DATE_Value = "19900101" Then
                                                                If oPayment.DATE_Payment = "19900101" Then
                                                                    If eControlLevel = ControlLevel.TightControl Then
                                                                        sTmp = Format(Now(), "yyyy-MM-dd")
                                                                    Else
                                                                        AddToErrorArray("VALUEDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                                    End If
                                                                Else
                                                                    sTmp = FormatISO20022Date(oPayment.DATE_Payment)
                                                                End If
                                                            Else
                                                                sTmp = FormatISO20022Date(oPayment.DATE_Value)
                                                            End If
                                                            xmlWriter.WriteStartElement("ValDt")
                                                            xmlWriter.WriteStartElement("Dt")
                                                            xmlWriter.WriteString(sTmp)
                                                            xmlWriter.WriteEndElement() ' end Dt
                                                            xmlWriter.WriteEndElement() ' end ValDt

                                                            ' 29.01.2020
                                                            sTmp = Right$(ValidateISO20022Characters(Trim$(oBatch.REF_Bank), ""), 35)
                                                            ' Chaged 2020.01.29, from oPayment.REF_Bank1 to oBatch.REF_Bank
                                                            If Not EmptyString(sTmp) Then
                                                                xmlWriter.WriteStartElement("AcctSvcrRef")
                                                                xmlWriter.WriteString(sTmp)
                                                                xmlWriter.WriteEndElement() ' AcctSvcrRef
                                                            End If

                                                            ' The bank transaction code is fixed for every Ntry
                                                            ' whatever its sign: domain PMNT, family RCDT,
                                                            ' sub-family VCOM, plus proprietary code 230 with a
                                                            ' fixed issuer.
                                                            xmlWriter.WriteStartElement("BkTxCd")
                                                            xmlWriter.WriteStartElement("Domn")
                                                            xmlWriter.WriteStartElement("Cd")
                                                            xmlWriter.WriteString("PMNT")
                                                            xmlWriter.WriteEndElement() ' Cd
                                                            xmlWriter.WriteStartElement("Fmly")
                                                            xmlWriter.WriteStartElement("Cd")
                                                            xmlWriter.WriteString("RCDT")
                                                            xmlWriter.WriteEndElement() ' Cd
                                                            xmlWriter.WriteStartElement("SubFmlyCd")
                                                            xmlWriter.WriteString("VCOM")
                                                            xmlWriter.WriteEndElement() ' SubFmlyCd
                                                            xmlWriter.WriteEndElement() ' Fmly
                                                            xmlWriter.WriteEndElement() ' Domn

                                                            xmlWriter.WriteStartElement("Prtry")
                                                            xmlWriter.WriteStartElement("Cd")
                                                            xmlWriter.WriteString("230")
                                                            xmlWriter.WriteEndElement() ' Cd
                                                            xmlWriter.WriteStartElement("Issr")
                                                            xmlWriter.WriteString("NETS")
                                                            xmlWriter.WriteEndElement() ' Issr
                                                            xmlWriter.WriteEndElement() ' Prtry

                                                            xmlWriter.WriteEndElement() ' End BkTxCd

                                                            ' Left open. Each following row of the same sign
                                                            ' adds its TxDtls here until a new Ntry, a new
                                                            ' Ntfctn or the end of the document closes it.
                                                            xmlWriter.WriteStartElement("NtryDtls")

                                                        End If

                                                        '-----------------------------------------------------------------------
                                                        ' Write <TxDtls>
                                                        xmlWriter.WriteStartElement("TxDtls")

                                                        ' --------------------------- Writing TxsDtls/Refs ---------------------------
                                                        xmlWriter.WriteStartElement("Refs")

                                                        ' Outside RunTime(), an empty REF_Bank1 is replaced
                                                        ' with a fixed value and stored back on the payment
                                                        ' object, so the references below are always written
                                                        ' there.
                                                        If Not RunTime() Then
                                                            If EmptyString(oPayment.REF_Bank1) Then oPayment.REF_Bank1 = "08001931853"
                                                        End If

                                                        '23.09.2010 - Changed to make sure TxRef only is written once
                                                        If Not EmptyString(oPayment.REF_Bank1) Then
                                                            ' The same REF_Bank1, trimmed, filtered and cut to
                                                            ' 35 characters, is written as both AcctSvcrRef and
                                                            ' ClrSysRef. Refs is still written, empty, when
                                                            ' there is no reference.
                                                            xmlWriter.WriteStartElement("AcctSvcrRef")
                                                            xmlWriter.WriteString(Right$(ValidateISO20022Characters(Trim$(oPayment.REF_Bank1), ""), 35))
                                                            xmlWriter.WriteEndElement() ' AcctSvcrRef
                                                            xmlWriter.WriteStartElement("ClrSysRef")
                                                            xmlWriter.WriteString(Right$(ValidateISO20022Characters(Trim$(oPayment.REF_Bank1), ""), 35))
                                                            xmlWriter.WriteEndElement() ' ClrSysRef
                                                        End If
                                                        xmlWriter.WriteEndElement() ' Refs

                                                        ' ********************************************************************************************
                                                        xmlWriter.WriteStartElement("AmtDtls")

                                                        ' Compared case-insensitively under Option Compare
                                                        ' Text. Only INTERNATIONAL payments get InstdAmt and
                                                        ' PrtryAmt (type IBS), which carry the payment's
                                                        ' whole MON_TransferredAmount with its sign, while
                                                        ' TxAmt carries only this row.
                                                        If oPayment.PayType = "INTERNATIONAL" Then

                                                            ' <InstdAmt>
                                                            xmlWriter.WriteStartElement("InstdAmt")
                                                            ' <Amt Ccy="SEK">1000,00</Amt>
                                                            xmlWriter.WriteStartElement("Amt")
                                                            xmlWriter.WriteStartAttribute("Ccy")
                                                            ' Every Ccy in TxDtls comes from
                                                            ' MON_InvoiceCurrency, not from the account currency
                                                            ' checked above. An empty invoice currency gives the
                                                            ' account currency.
                                                            xmlWriter.WriteValue(sOldCurrency)
                                                            xmlWriter.WriteEndAttribute()
                                                            xmlWriter.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                                            xmlWriter.WriteEndElement()
                                                            xmlWriter.WriteEndElement()
                                                        End If

                                                        '  <TxAmt>
                                                        xmlWriter.WriteStartElement("TxAmt")
                                                        '    <Amt Ccy="DKK">3124,00</Amt>
                                                        xmlWriter.WriteStartElement("Amt")
                                                        xmlWriter.WriteStartAttribute("Ccy")
                                                        xmlWriter.WriteValue(sOldCurrency)
                                                        xmlWriter.WriteEndAttribute()
                                                        ' The row's magnitude is written: a row of "-200"
                                                        ' passes 200 to ConvertFromAmountToString, and the
                                                        ' sign is shown by the Ntry's CdtDbtInd. The "."
                                                        ' separator matters because the totals pass reads
                                                        ' these texts back with Val, which accepts only a
                                                        ' period.
                                                        xmlWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(CDbl(aArray(1, i))), "", "."))
                                                        xmlWriter.WriteEndElement() ' Amt
                                                        xmlWriter.WriteEndElement() ' TxAmt

                                                        If oPayment.PayType = "INTERNATIONAL" Then
                                                            ' <PrtryAmt>
                                                            xmlWriter.WriteStartElement("PrtryAmt")
                                                            ' <Tp>IBS</Tp>
                                                            xmlWriter.WriteStartElement("Tp")
                                                            xmlWriter.WriteString("IBS")
                                                            xmlWriter.WriteEndElement()
                                                            ' <Amt Ccy="SEK">1000,00</Amt>
                                                            xmlWriter.WriteStartElement("Amt")
                                                            xmlWriter.WriteStartAttribute("Ccy")
                                                            xmlWriter.WriteValue(sOldCurrency)
                                                            xmlWriter.WriteEndAttribute()
                                                            xmlWriter.WriteString(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                                            xmlWriter.WriteEndElement()
                                                            xmlWriter.WriteEndElement()
                                                        End If

                                                        xmlWriter.WriteEndElement() ' AmtDtls

                                                        '--------------------------- Writing RltdPties ---------------------------

                                                        bFoundE_Address = False

                                                        '  <RltdPties>
                                                        xmlWriter.WriteStartElement("RltdPties")

                                                        bFoundParty = False

                                                        ' A Dbtr element is written only if at least one E_
                                                        ' field has content. Name and address are then each
                                                        ' optional.
                                                        If Not EmptyString(oPayment.E_Name) _
                                                        OrElse Not EmptyString(oPayment.E_Adr1) _
                                                        OrElse Not EmptyString(oPayment.E_Adr2) _
                                                        OrElse Not EmptyString(oPayment.E_Adr3) _
                                                        OrElse Not EmptyString(oPayment.E_City) _
                                                        OrElse Not EmptyString(oPayment.E_Zip) _
                                                        OrElse Not EmptyString(oPayment.E_CountryCode) Then
                                                            bFoundParty = True
                                                        Else
                                                            bFoundParty = False
                                                        End If

                                                        If bFoundParty Then

                                                            xmlWriter.WriteStartElement("Dbtr")
                                                            If Not EmptyString(oPayment.E_Name) Then
                                                                xmlWriter.WriteStartElement("Nm")
                                                                xmlWriter.WriteString(oPayment.E_Name.Trim)
                                                                xmlWriter.WriteEndElement() ' Nm
                                                                bFoundParty = True
                                                            End If

                                                            ' bFoundParty is reused here to mean that at least
                                                            ' one address field is present.
                                                            bFoundParty = False

                                                            If Not EmptyString(oPayment.E_Adr1) _
                                                            OrElse Not EmptyString(oPayment.E_Adr2) _
                                                            OrElse Not EmptyString(oPayment.E_Adr3) _
                                                            OrElse Not EmptyString(oPayment.E_City) _
                                                            OrElse Not EmptyString(oPayment.E_Zip) _
                                                            OrElse Not EmptyString(oPayment.E_CountryCode) Then
                                                                bFoundParty = True
                                                            Else
                                                                bFoundParty = False
                                                            End If

                                                            If bFoundParty Then
                                                                ' The children follow the schema's sequence PstCd,
                                                                ' TwnNm, Ctry, AdrLine. Changing that order would
                                                                ' break schema validation.
                                                                xmlWriter.WriteStartElement("PstlAdr")
                                                                If Not EmptyString(oPayment.E_Zip) Then
                                                                    xmlWriter.WriteStartElement("PstCd")
                                                                    xmlWriter.WriteString(oPayment.E_Zip.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If
                                                                If Not EmptyString(oPayment.E_City) Then
                                                                    xmlWriter.WriteStartElement("TwnNm")
                                                                    xmlWriter.WriteString(oPayment.E_City.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If
                                                                If Not EmptyString(oPayment.E_CountryCode) Then
                                                                    xmlWriter.WriteStartElement("Ctry")
                                                                    xmlWriter.WriteString(oPayment.E_CountryCode.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If

                                                                If Not EmptyString(oPayment.E_Adr1) Then
                                                                    xmlWriter.WriteStartElement("AdrLine")
                                                                    xmlWriter.WriteString(oPayment.E_Adr1.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If
                                                                If Not EmptyString(oPayment.E_Adr2) Then
                                                                    xmlWriter.WriteStartElement("AdrLine")
                                                                    xmlWriter.WriteString(oPayment.E_Adr2.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If
                                                                If Not EmptyString(oPayment.E_Adr3) Then
                                                                    xmlWriter.WriteStartElement("AdrLine")
                                                                    xmlWriter.WriteString(oPayment.E_Adr3.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If

                                                                xmlWriter.WriteEndElement() ' PstlAdr
                                                            End If

                                                            xmlWriter.WriteEndElement() 'Debitor
                                                        End If

                                                        ' E_Account is written as Othr/Id with scheme code
                                                        ' IBAN when IsIBANNumber returns a positive result,
                                                        ' and BBAN otherwise.
                                                        If Not EmptyString(oPayment.E_Account) Then

                                                            '   <DbtrAcct>
                                                            xmlWriter.WriteStartElement("DbtrAcct")
                                                            xmlWriter.WriteStartElement("Id")
                                                            xmlWriter.WriteStartElement("Othr")
                                                            xmlWriter.WriteStartElement("Id")
                                                            xmlWriter.WriteString(oPayment.E_Account.Trim)
                                                            xmlWriter.WriteEndElement() ' Id
                                                            xmlWriter.WriteStartElement("SchmeNm")
                                                            xmlWriter.WriteStartElement("Cd")

                                                            If IsIBANNumber(oPayment.E_Account, False, False, "") > 0 Then
                                                                xmlWriter.WriteString("IBAN")
                                                            Else
                                                                xmlWriter.WriteString("BBAN")
                                                            End If

                                                            xmlWriter.WriteEndElement() ' Cd
                                                            xmlWriter.WriteEndElement() ' SchmeNm
                                                            xmlWriter.WriteEndElement() ' Othr
                                                            xmlWriter.WriteEndElement() ' Id
                                                            '   </DbtrAcct>
                                                            xmlWriter.WriteEndElement()

                                                        End If

                                                        ' The creditor is built from the I_ fields with the
                                                        ' same structure and the same ordering rules as the
                                                        ' debtor above.
                                                        bFoundParty = False

                                                        ' Some banks require Name/Adr2/Adr3 fields, even if Adr2/3 is filled with spaces
                                                        If Not EmptyString(oPayment.I_Name) _
                                                        OrElse Not EmptyString(oPayment.I_Adr1) _
                                                        OrElse Not EmptyString(oPayment.I_Adr2) _
                                                        OrElse Not EmptyString(oPayment.I_Adr3) _
                                                        OrElse Not EmptyString(oPayment.I_City) _
                                                        OrElse Not EmptyString(oPayment.I_Zip) _
                                                        OrElse Not EmptyString(oPayment.I_CountryCode) Then
                                                            bFoundParty = True
                                                        Else
                                                            bFoundParty = False
                                                        End If

                                                        If bFoundParty Then
                                                            xmlWriter.WriteStartElement("Cdtr")
                                                            If Not EmptyString(oPayment.I_Name) Then
                                                                xmlWriter.WriteStartElement("Nm")
                                                                xmlWriter.WriteString(oPayment.I_Name.Trim)
                                                                xmlWriter.WriteEndElement() ' Nm
                                                                bFoundParty = True
                                                            End If

                                                            bFoundParty = False

                                                            If Not EmptyString(oPayment.I_Adr1) _
                                                            OrElse Not EmptyString(oPayment.I_Adr2) _
                                                            OrElse Not EmptyString(oPayment.I_Adr3) _
                                                            OrElse Not EmptyString(oPayment.I_City) _
                                                            OrElse Not EmptyString(oPayment.I_Zip) _
                                                            OrElse Not EmptyString(oPayment.I_CountryCode) Then
                                                                bFoundParty = True
                                                            Else
                                                                bFoundParty = False
                                                            End If

                                                            If bFoundParty Then
                                                                'New WAY(07.01.14)
                                                                xmlWriter.WriteStartElement("PstlAdr")
                                                                If Not EmptyString(oPayment.I_Zip) Then
                                                                    xmlWriter.WriteStartElement("PstCd")
                                                                    xmlWriter.WriteString(oPayment.I_Zip.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If
                                                                If Not EmptyString(oPayment.I_City) Then
                                                                    xmlWriter.WriteStartElement("TwnNm")
                                                                    xmlWriter.WriteString(oPayment.I_City.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If
                                                                If Not EmptyString(oPayment.I_CountryCode) Then
                                                                    xmlWriter.WriteStartElement("Ctry")
                                                                    xmlWriter.WriteString(oPayment.I_CountryCode.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If

                                                                If Not EmptyString(oPayment.I_Adr1) Then
                                                                    xmlWriter.WriteStartElement("AdrLine")
                                                                    xmlWriter.WriteString(oPayment.I_Adr1.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If
                                                                If Not EmptyString(oPayment.I_Adr2) Then
                                                                    xmlWriter.WriteStartElement("AdrLine")
                                                                    xmlWriter.WriteString(oPayment.I_Adr2.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If
                                                                If Not EmptyString(oPayment.I_Adr3) Then
                                                                    xmlWriter.WriteStartElement("AdrLine")
                                                                    xmlWriter.WriteString(oPayment.I_Adr3.Trim)
                                                                    xmlWriter.WriteEndElement()
                                                                End If
                                                                xmlWriter.WriteEndElement() ' PstlAdr
                                                            End If

                                                            xmlWriter.WriteEndElement() 'Creditor
                                                        End If

                                                        ' CdtrAcct carries the same I_Account as the
                                                        ' Ntfctn's Acct, always under Othr, with the scheme
                                                        ' code chosen by a positive IsIBANNumber result.
                                                        If Not EmptyString(oPayment.I_Account) Then

                                                            ' Write
                                                            ' <CdtrAcct>
                                                            ' <Id>12349443443</Id>
                                                            ' </CdtrAcct>
                                                            xmlWriter.WriteStartElement("CdtrAcct")
                                                            xmlWriter.WriteStartElement("Id")
                                                            xmlWriter.WriteStartElement("Othr")
                                                            xmlWriter.WriteStartElement("Id")
                                                            xmlWriter.WriteString(oPayment.I_Account.Trim)
                                                            xmlWriter.WriteEndElement() ' Id
                                                            xmlWriter.WriteStartElement("SchmeNm")
                                                            xmlWriter.WriteStartElement("Cd")
                                                            If IsIBANNumber(oPayment.I_Account, False, False, "") > 0 Then
                                                                xmlWriter.WriteString("IBAN")
                                                            Else
                                                                xmlWriter.WriteString("BBAN")
                                                            End If
                                                            xmlWriter.WriteEndElement() ' Cd
                                                            xmlWriter.WriteEndElement() ' SchmeNm
                                                            xmlWriter.WriteEndElement() 'Othr
                                                            xmlWriter.WriteEndElement() 'Id
                                                            xmlWriter.WriteEndElement() 'CdtrAcct
                                                        End If

                                                        xmlWriter.WriteEndElement() 'End RltdPties

                                                        ' These fields are compared with "" rather than
                                                        ' through EmptyString, and their values are written
                                                        ' without trimming. BANK_Adr2 and BANK_Adr3 alone do
                                                        ' not trigger the block but are written when it is.
                                                        ' PstlAdr is always written inside it, even if
                                                        ' empty.
                                                        If Not oPayment.BANK_SWIFTCode = "" Or Not oPayment.BANK_Name = "" Or Not oPayment.BANK_Adr1 = "" Or Not oPayment.BANK_CountryCode = "" Then
                                                            ' Only written if the payer has stated this.
                                                            xmlWriter.WriteStartElement("RltdAgts")
                                                            xmlWriter.WriteStartElement("DbtrAgt")

                                                            xmlWriter.WriteStartElement("FinInstnId")
                                                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                                xmlWriter.WriteStartElement("BIC")
                                                                xmlWriter.WriteString(oPayment.BANK_SWIFTCode)
                                                                xmlWriter.WriteEndElement()
                                                            End If

                                                            If Not EmptyString(oPayment.BANK_Name) Then
                                                                xmlWriter.WriteStartElement("Nm")
                                                                xmlWriter.WriteString(oPayment.BANK_Name)
                                                                xmlWriter.WriteEndElement()
                                                            End If
                                                            ' Ctry comes before AdrLine, as the schema sequence
                                                            ' requires.
                                                            xmlWriter.WriteStartElement("PstlAdr")
                                                            If Not EmptyString(oPayment.BANK_CountryCode) Then
                                                                xmlWriter.WriteStartElement("Ctry")
                                                                xmlWriter.WriteString(oPayment.BANK_CountryCode)
                                                                xmlWriter.WriteEndElement()
                                                            End If
                                                            If Not EmptyString(oPayment.BANK_Adr1) Then
                                                                xmlWriter.WriteStartElement("AdrLine")
                                                                xmlWriter.WriteString(oPayment.BANK_Adr1)
                                                                xmlWriter.WriteEndElement()
                                                            End If

                                                            If Not EmptyString(oPayment.BANK_Adr2) Then
                                                                xmlWriter.WriteStartElement("AdrLine")
                                                                xmlWriter.WriteString(oPayment.BANK_Adr2)
                                                                xmlWriter.WriteEndElement()
                                                            End If

                                                            If Not EmptyString(oPayment.BANK_Adr3) Then
                                                                xmlWriter.WriteStartElement("AdrLine")
                                                                xmlWriter.WriteString(oPayment.BANK_Adr3)
                                                                xmlWriter.WriteEndElement()
                                                            End If
                                                            xmlWriter.WriteEndElement() '.BANK.PstlAdr

                                                            xmlWriter.WriteEndElement() ' FinInstnId
                                                            xmlWriter.WriteEndElement() ' DbtrAgt
                                                            xmlWriter.WriteEndElement() ' RltdAgts

                                                        End If

                                                        ' True means no RmtInf is open yet. RmtInf opens at
                                                        ' the first qualifying invoice and is closed after
                                                        ' the loop only if it was opened, so a row with no
                                                        ' qualifying invoice gets no RmtInf.
                                                        bInvoiceRemittance = True

                                                        For Each oInvoice In oPayment.Invoices
                                                            If oInvoice.MATCH_Final Then
                                                                ' An invoice is listed under a row when it is final
                                                                ' and either its CustomerNo equals the row's key, or
                                                                ' the row is the no-match account row and the
                                                                ' invoice matched as OpenInvoice. For example, a row
                                                                ' keyed "10023" lists the final invoices of customer
                                                                ' 10023.
                                                                If oInvoice.CustomerNo = aArray(0, i) Or (aArray(0, i) = sMyLocalNoMatchAccount And oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice) Then

                                                                    ' 09.01.2020 - aArray(0, i) = sMyLocalNoMatchAccount, and then treat as OpenInvoice. To capture old way of matching

                                                                    ' only match customerno for this account
                                                                    If bInvoiceRemittance Then
                                                                        'Add a Remittance element
                                                                        xmlWriter.WriteStartElement("RmtInf")
                                                                        bInvoiceRemittance = False
                                                                    End If

                                                                    xmlWriter.WriteStartElement("Strd")
                                                                    xmlWriter.WriteStartElement("RfrdDocInf")

                                                                    xmlWriter.WriteStartElement("Tp")
                                                                    xmlWriter.WriteStartElement("CdOrPrtry")

                                                                    xmlWriter.WriteStartElement("Cd")
                                                                    ' An invoice amount above -0.000001 (zero included)
                                                                    ' is written as CINV with RmtdAmt. A negative amount
                                                                    ' is written as CREN with CdtNoteAmt. Both are
                                                                    ' written as magnitudes with the Ntry's currency.
                                                                    If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                                        xmlWriter.WriteString("CINV")
                                                                    Else
                                                                        xmlWriter.WriteString("CREN")
                                                                    End If
                                                                    xmlWriter.WriteEndElement()
                                                                    xmlWriter.WriteEndElement()
                                                                    xmlWriter.WriteEndElement()

                                                                    xmlWriter.WriteStartElement("Nb")
                                                                    ' Open-invoice matches carry the no-match account as
                                                                    ' document number. All other matches carry their
                                                                    ' MATCH_ID.
                                                                    If oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                                        xmlWriter.WriteString(sMyLocalNoMatchAccount)
                                                                    Else
                                                                        xmlWriter.WriteString(oInvoice.MATCH_ID)
                                                                    End If

                                                                    xmlWriter.WriteEndElement() ' Nb
                                                                    xmlWriter.WriteEndElement() ' RfrdDocInf

                                                                    xmlWriter.WriteStartElement("RfrdDocAmt")

                                                                    If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                                        xmlWriter.WriteStartElement("RmtdAmt")
                                                                    Else
                                                                        ' Use of CdtNoteAmt is subject to local restrictions
                                                                        xmlWriter.WriteStartElement("CdtNoteAmt")
                                                                    End If
                                                                    xmlWriter.WriteStartAttribute("Ccy")
                                                                    xmlWriter.WriteValue(sOldCurrency)
                                                                    xmlWriter.WriteEndAttribute()
                                                                    xmlWriter.WriteString(ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                                    xmlWriter.WriteEndElement() ' RmtdAmt
                                                                    xmlWriter.WriteEndElement() ' RfrdDocAmt
                                                                    xmlWriter.WriteEndElement() ' Strd
                                                                End If
                                                            End If
                                                        Next oInvoice

                                                        If Not bInvoiceRemittance Then
                                                            xmlWriter.WriteEndElement() ' RmtInf
                                                        End If

                                                        xmlWriter.WriteEndElement() ' TxDtls

                                                        ' Set after each written row. The payment's
                                                        ' remaining rows are still written in this loop
                                                        ' because the filter was checked once per payment,
                                                        ' and later rounds skip the payment.
                                                        oPayment.Exported = True
                                                    End If

                                                Next ' i = 0 To UBound(aArray, 2)

                                            Next iNoOfLoops

                                        End If

                                    Next

                                    ' Marks are cleared so the next round can group again.
                                    ' Payments that are never marked stay unexported once
                                    ' Payments.Count rounds have run.
                                    oGroupPayments.RemoveSpecialMark()
                                    If oGroupPayments.AllPaymentsMarkedAsExported Then
                                        Exit For
                                    End If
                                Next

                            End If
                        Next  ' oBatch

                    End If  'Is Export to oBabel on
                    ' XNET Visma Global adds filenumber to EdiMsgNo
                    If bVismaIntegrator Then
                        If Not bExportoBabel Then
                            ' Reset only when skipping files only, ie. when user
                            ' has reworked the file from the errordir
                            oBabel.EDI_MessageNo = ""
                        End If
                    End If
                Next ' oBabel

                ' Closes whatever is still open at the end. If no row was written, nothing was
                ' opened and BkToCstmrDbtCdtNtfctn stays empty.
                If bFileStartWritten Then
                    If bSECTIONSTOP Then
                        xmlWriter.WriteEndElement() ' NtryDtls
                        xmlWriter.WriteEndElement() ' Ntry
                    End If
                    xmlWriter.WriteEndElement() ' Ntfctn

                End If

                ' Closing the writer commits the streamed nodes to xmlDOC. The SelectNodes pass
                ' below depends on that.
                xmlWriter.Close()

            End Using

            ' The namespaces are added as plain attributes after the fact. The elements keep an
            ' empty namespace in the DOM, which is why the unprefixed XPath below still finds
            ' them, while the serialized text carries the default namespace.
            If bFileStartWritten Then
                ' One bank value switches to a national variant namespace. All others get the
                ' standard camt.054.001.02 namespace.
                If eBank = BabelFiles.Bank.UBS_Bank_Switzerland Then
                    sNamespace = "http://www.six-interbank-clearing.com/de/camt.054.001.02.ch.02.xsd"
                Else
                    sNamespace = "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02"
                End If
                sSchemaNamespace = "http://www.w3.org/2001/XMLSchema-instance"

                xmlBody.SetAttribute("xmlns", sNamespace)

                ' XNET - 11.03.2013 - added translation of xsi:namespace
                If Not eBank = BabelFiles.Bank.Miderel_eGateway Then
                    xmlBody.SetAttribute("xmlns:xsi", sSchemaNamespace)
                End If

                If Not eBank = BabelFiles.Bank.Swedbank And Not eBank = BabelFiles.Bank.Miderel_eGateway Then
                    If eBank = BabelFiles.Bank.UBS_Bank_Switzerland Then
                        xmlBody.SetAttribute("schemaLocation", sSchemaNamespace, "http://www.six-interbank-clearing.com/de/camt.054.001.02.ch.02.xsd  camt.054.001.02.ch.02.xsd")
                    Else
                        xmlBody.SetAttribute("schemaLocation", sSchemaNamespace, "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02 camt.054.001.02.xsd")
                    End If
                End If
            End If

            xmlTverrsnitt = Nothing
            xmlLinje = Nothing
            xmlOrgTAmtEl = Nothing
            xmlSAmtEl = Nothing
            xmlBody = Nothing
            XMLDec = Nothing
            nodelist = Nothing

            If bFileStartWritten Then

                ' XNET 12.02.2014 - Added Loop because of multiple Ntry
                nodelistNtry = xmlDOC.SelectNodes("/Document/BkToCstmrDbtCdtNtfctn/Ntfctn/Ntry")

                ' Each Ntry gets an Amt total built from its TxAmt values, because the total was
                ' not known while the entry was being streamed.
                For lCounter = 0 To nodelistNtry.Count - 1

                    ' 29.01.2020
                    nNokBatchAmount = 0
                    nBatchAmount = 0

                    sTmp = ""

                    ' XNET - 12.02.2014
                    ' Added next loop, to write correct sums on Ntry
                    nodelistAmt = nodelistNtry.Item(lCounter).SelectNodes("NtryDtls/TxDtls/AmtDtls/TxAmt/Amt")
                    For lAmountCounter = 0 To nodelistAmt.Count - 1
                        ' TxAmt texts "15.00" and "2.00" give 1500 + 200 = 1700, which is
                        ' formatted by the same converter as the rows. Each TxAmt holds a
                        ' magnitude, so the total is never reduced by the sign.
                        nBatchAmount = nBatchAmount + (Val(nodelistAmt.Item(lAmountCounter).InnerText) * 100)
                        ' Only the first Amt's Ccy is taken, with nNokBatchAmount serving as a
                        ' counter. All amounts in one Ntry share the currency fixed when the Ntry
                        ' opened.
                        If nNokBatchAmount = 0 Then
                            sTmp = nodelistAmt.Item(lAmountCounter).Attributes.GetNamedItem("Ccy").Value
                        End If
                        nNokBatchAmount = nNokBatchAmount + 1
                    Next

                    ' Every Ntry has a CdtDbtInd, so Amt is placed right after NtryRef, where
                    ' camt.054 expects the entry amount.
                    xmlLinje = nodelistNtry.Item(lCounter).SelectSingleNode("CdtDbtInd")

                    xmlOrgTAmtEl = xmlDOC.CreateElement("Amt") 'Must add this element in front of <CdtDbtInd>
                    If Not EmptyString(sTmp) Then
                        xmlConvAtt = xmlDOC.CreateAttribute("Ccy")
                        xmlConvAtt.Value = sTmp
                        xmlOrgTAmtEl.SetAttributeNode(xmlConvAtt)
                    End If

                    xmlOrgTAmtEl.InnerText = ConvertFromAmountToString(nBatchAmount, "", ".")
                    nodelistNtry.Item(lCounter).InsertBefore(xmlOrgTAmtEl, xmlLinje)

                Next lCounter

            End If

            ' StreamWriter(path) overwrites any existing file and writes UTF-8 without a
            ' byte-order mark, matching the declaration. OuterXml includes that declaration.
            Using outFile As StreamWriter = New StreamWriter(sFILE_Name)

                outFile.Write(xmlDOC.OuterXml)

                outFile.Close()

            End Using

            xmlDOC = Nothing

            ' When no row was written, the file just created is deleted again, so an empty run
            ' leaves no file behind. The True argument also removes a read-only file.
            If bFileStartWritten = False Then
                oFs = New Scripting.FileSystemObjectClass
                oFs.DeleteFile(sFILE_Name, True)
            Else
                oFs = New Scripting.FileSystemObjectClass
                ' ************* Validate the xml-file here if there is an xsd-file in the program folder ***************
                If RunTime() Then
                    If oFs.FileExists(My.Application.Info.DirectoryPath & "\" & "camt.054.001.02.xsd") Then
                        XMLValidate(My.Application.Info.DirectoryPath & "\" & "camt.054.001.02.xsd", "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02", sFILE_Name, False, Nothing)
                    End If
                End If
                ' ********************************************************************************************************************
                If bValidationErrorExists Then
                    If eLocalControlLevel > ControlLevel.NoControl Or Not RunTime() Then
                        For Each sTmp In aValidationError
                            sErrString = sErrString & sTmp & vbCrLf
                        Next
                        Throw New Exception(LRS(35074, sErrString, sFILE_Name, Nothing))
                    End If
                Else
                    If bValidationWarningExists Then
                        If eLocalControlLevel > ControlLevel.NoControl Or Not RunTime() Then
                            For Each sTmp In aValidationError
                                sErrString = sErrString & sTmp & vbCrLf
                            Next
                            Throw New Exception(LRS(35074, sErrString, sFILE_Name, Nothing))
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            ' Every failure, including the Err.Raise errors above, is wrapped with the function
            ' name, the original exception, the payment being handled and the file name. A file
            ' already written before the failure is not deleted here.
            Throw New Payment.PaymentException("Function: WriteISO_Camt_054_001_02" & vbCrLf & ex.Message, ex, oPayment, "", sFILE_Name)
        Finally
            ' The database connection opened for the last profile is closed whether the export
            ' succeeded or failed.
            If Not oDAL Is Nothing Then
                oDAL.Close()
                oDAL = Nothing
            End If
            ' New 02.02.2011 - Added oFS = Nothing
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

            If Not xmlTverrsnitt Is Nothing Then
                xmlTverrsnitt = Nothing
            End If
            If Not xmlLinje Is Nothing Then
                xmlLinje = Nothing
            End If
            If Not xmlOrgTAmtEl Is Nothing Then
                xmlOrgTAmtEl = Nothing
            End If
            If Not xmlBody Is Nothing Then
                xmlBody = Nothing
            End If
            If Not xmlSAmtEl Is Nothing Then
                xmlSAmtEl = Nothing
            End If
            If Not XMLDec Is Nothing Then
                XMLDec = Nothing
            End If
            If Not xmlDOC Is Nothing Then
                xmlDOC = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when no exception was thrown.
        WriteBAMA_CAMT_054_001_02 = True

    End Function

End Module
