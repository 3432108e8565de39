' Writes the payments held in a BabelFiles collection as one camt.054.001.02 debit/credit
' notification XML file at sFILE_Name. An in-memory XmlDocument gets a Document root and a
' BkToCstmrDbtCdtNtfctn node, and an XmlWriter appended to that node streams the content: one
' GrpHdr, then Ntfctn blocks holding one Ntry per written payment. A new Ntfctn opens when the
' payment's own account differs from the last one looked up, or after 9999 entries. Payments are
' chosen by output format ID and export flag, and in multi-file mode also by client number and
' account; each one written is marked Exported. Afterwards the namespace attributes are set and
' the document is saved, deleted again if empty, and optionally checked against an XSD, with any
' failure rethrown as a PaymentException.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Text

Partial Module WriteISO20022

    ''' <summary>
    ''' All arguments are ByRef, but only oBabelFiles is changed here: payments get Exported set
    ''' and, for one integrator, EDI_MessageNo may be cleared. The function returns True on every
    ''' normal exit. Every failure, including the Err.Raise checks and schema validation errors,
    ''' leaves through the Catch as a PaymentException, so callers must catch that rather than test
    ''' the result. It also reads module-level state it does not set: eControlLevel,
    ''' bValidationErrorExists, bValidationWarningExists and aValidationError.
    ''' </summary>
    Function WriteISO_CAMT_054_001_02_Old(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String, ByRef iVB_Format_ID As Integer, ByRef sVB_I_Account As String, ByRef sVB_AdditionalID As String, ByRef sVB_CompanyNo As String, ByRef sVB_Branch As String, ByRef sVB_ClientNo As String, ByRef sSpecial As String, ByRef eBank As BabelFiles.Bank) As Boolean
        Dim oXmldoc As System.Xml.XmlDocument
        Dim oXMLDeclaration As System.Xml.XmlDeclaration
        Dim oAppNode As System.Xml.XmlElement
        Dim BkToCstmrDbtCdtNtfctnNode As System.Xml.XmlElement
        Dim oNodeList As System.Xml.XmlNodeList
        Dim oGrpHdrNode As System.Xml.XmlElement
        Dim oNtfctnNode As System.Xml.XmlElement
        Dim oNtryNode As System.Xml.XmlElement
        Dim sXmlns As String
        Dim sXmlnsXsi As String
        Dim oFilesystem As Scripting.FileSystemObject
        Dim sStrErr As String
        Dim FromBabelSoftware As String
        Dim bTransactionOK As Boolean
        Dim bStatementOK As Boolean
        Dim bIsSEPAFormat As Boolean
        ' Counts the payments written for the current batch and is reset to 0 each time a new
        ' qualifying batch starts.
        Dim lCounter As Long = 0
        ' Counts the batches in the current BabelFile that hold at least one qualifying payment,
        ' restarting at 0 for each BabelFile. Its zero-padded value is the last part of the
        ' generated Ntfctn Id and NtryRef, which keeps those references distinct between batches.
        Dim lBatchCounter As Long = 0
        ' Becomes True as soon as one payment passes all checks. After the loops it decides three
        ' things: whether the last Ntfctn is closed, whether the namespace attributes are set, and
        ' whether the saved file is kept and validated or deleted.
        Dim bPaymentsExported As Boolean
        ' bClientFound marks a profile account that matches the payment's I_Account. bAccountInUse
        ' ends up True whenever the profile had any client at all, which picks the fallback branch
        ' for the company name and number.
        Dim bClientFound As Boolean = False
        Dim bAccountInUse As Boolean = False
        ' Holds the I_Account of the last payment whose client lookup ran. A payment on a
        ' different account repeats the lookup and starts a new Ntfctn, while payments on the same
        ' account reuse the stored company, currency and BIC values.
        Dim sI_Account As String = ""
        Dim bUseNorwegianGiro As Boolean
        Dim bAdjust As Boolean
        Dim bSEBIntegrated As Boolean = False
        Dim bZENMETROIntegrated As Boolean = False
        Dim bThisIsVisma As Boolean = False
        ' Starts as NormalControl but is set to NoControl before the loops. Unless a matched
        ' client supplies a ValidationLevel of 2 or 4, IBAN warnings are not queued, and schema
        ' errors only throw when not in runtime mode.
        Dim eClientControlLevel As BabelFiles.ControlLevel = BabelFiles.ControlLevel.NormalControl

        Dim lTransactionCounter As Long = 0
        Dim sLocalEntityValue As String
        Dim iIBANCheck As Integer
        Dim sTransactionREF As String
        Dim bIncludeOCRInfo As Boolean
        Dim sErrorString As String = ""
        Dim bXMLExported As Boolean
        Dim sCompNo As String = ""
        Dim sCompDivision As String = ""
        Dim sCompanyName As String = ""
        Dim sFromName As String = ""
        Dim sFromCompanyNo As String = ""
        Dim sFromAccountNo As String = ""

        Dim sCountryCode As String
        Dim eBankCountry As BabelFiles.CountryName
        Dim sCurrencyCode As String = ""
        Dim sSwiftCode As String = ""
        ' Numeric offset taken from the matched client's MsgID_Variable, or 0 when that is empty.
        ' CDbl throws on non-numeric text, and the Catch turns that into a PaymentException. The
        ' offset is added to the numeric part of EDI_MessageNo or passed to CreateMessageReference
        ' when the GrpHdr MsgId is built.
        Dim dMsgID_Variable As Double
        Dim sI_Branch As String = ""
        Dim sI_Division As String = ""
        Dim bRemoveBICInSEPA As Boolean

        ' Holds the message id written in GrpHdr/MsgId. It is also the prefix of the generated
        ' Ntfctn Id and NtryRef, so it must be set before the first Ntfctn, which the header-first
        ' order guarantees.
        Dim sMsgID_Variable As String

        Dim nMsgID_Variable As Double
        Dim sNonNumericPart As String
        ' True at the start so the first written payment opens an Ntfctn. It is set again on every
        ' account change and when the 9999-entry limit is passed, and cleared once the new Ntfctn
        ' has been opened.
        Dim bNewStatement As Boolean = True

        ' These integrator checks are made once per call. Only the ZenmeTro flag and bThisIsVisma
        ' change the output below: the first fills empty company values, the second changes
        ' message id and reference handling.
        If bb_utils.IsThisSEBIntegrator Then
            bSEBIntegrated = True
        End If

        ' Either of the two integrator checks turns on the extra fallbacks that fill an empty
        ' company name, number or division before the errors are raised.
        If bb_utils.IsThisZENMETROIntegrator Or bb_utils.IsThisDNBXMLIntegrator Then
            bZENMETROIntegrated = True
        End If

        bThisIsVisma = bb_utils.IsThisVismaIntegrator

        'Use the Validationlevel from the client
        eClientControlLevel = BabelFiles.ControlLevel.NoControl


        ' Limit on entries per Ntfctn. The counter is incremented before the test, so the 10000th
        ' entry raises it to 10000, which is more than 9999; that closes the current Ntfctn, opens
        ' a new one, and sets the counter to 1 for that entry.
        Dim iMaxNoOfTransactions As Integer = 9999
        Dim iTransactionCounter As Integer = 0
        ' False until the first Ntfctn has been opened, then True for the rest of the call. It
        ' tells the code that an Ntfctn element is open and must be closed before another one
        ' starts.
        Dim bExportMultiStatements As Boolean
        Dim sId As String
        Dim sCurrNoChg As String
        Dim bLocalCriteria As Boolean
        Dim bUsePayReferenceAsStatementID As Boolean
        Dim dAmount2 As Double

        ' Everything up to the file validation runs inside this Try, so any Err.Raise or exception
        ' stops the export. The Catch then reports it together with the payment that was current
        ' at that moment.
        Try

            'Create an xml document in memory
            oXmldoc = New System.Xml.XmlDocument
            oXmldoc.PreserveWhitespace = True
            'Create an xml definition part.
            'XML declaration is of the form <?xml version="1.0" encoding="UTF-8"?>
            oXMLDeclaration = oXmldoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")

            ' GetVersionInfo throws when valdeNia.dll is missing from the application folder, and
            ' the Catch below turns that into a PaymentException before any file is written.
            ' Replace turns every ".0." in the product version into a single ".".
            FromBabelSoftware = Replace(System.Diagnostics.FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\valdeNia.dll").ProductVersion, ".0.", ".")

            'Add an element "Document"
            oAppNode = oXmldoc.CreateElement("Document")
            'Add the root node to the document
            oXmldoc.InsertBefore(oXMLDeclaration, oXmldoc.DocumentElement)
            ' DocumentElement is still Nothing here, and InsertBefore with a Nothing reference
            ' node appends. The declaration therefore becomes the first child, and the Document
            ' root appended next follows it, as XML requires.
            oXmldoc.AppendChild(oAppNode)

            'Create a node
            BkToCstmrDbtCdtNtfctnNode = oXmldoc.CreateElement("BkToCstmrDbtCdtNtfctn")
            'Then append it to the appnode
            oAppNode.AppendChild(BkToCstmrDbtCdtNtfctnNode)

            ' This writer inserts its output as children of BkToCstmrDbtCdtNtfctnNode in the DOM.
            ' One Ntfctn stays open across payments, batches and BabelFiles, so every
            ' WriteStartElement below must be matched by exactly one WriteEndElement on every
            ' path. Otherwise later elements nest in the wrong parent.
            Using oWriter As System.Xml.XmlWriter = BkToCstmrDbtCdtNtfctnNode.CreateNavigator().AppendChild()

                'Go through each batch and write payments
                For Each oBabel In oBabelFiles
                    ' Reset for each BabelFile. It also decides whether EDI_MessageNo is cleared
                    ' for the bThisIsVisma integrator at the end of this iteration.
                    bTransactionOK = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' A payment qualifies when its VB_FilenameOut_ID equals iVB_Format_ID
                            ' and it is not yet exported. In single-file mode nothing else is
                            ' checked. Under Option Compare Text the client and account
                            ' comparisons below ignore case.
                            If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                If oPayment.Exported = False Then
                                    If Not bVB_MultiFiles Then
                                        bTransactionOK = True
                                    Else
                                        ' In this scan the account test is nested inside the
                                        ' client test and runs after the client check has already
                                        ' set the flag. A matching client number is therefore
                                        ' enough to mark the BabelFile, and an account mismatch
                                        ' only touches bIsSEPAFormat. An empty VB_ClientNo matches
                                        ' only when sVB_ClientNo is empty too.
                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    bTransactionOK = True
                                                End If
                                            Else
                                                bTransactionOK = True
                                            End If
                                            If sVB_I_Account <> "" Then
                                                If oPayment.I_Account = sVB_I_Account Then
                                                    bTransactionOK = True
                                                Else
                                                    'Do not export
                                                    bIsSEPAFormat = False
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                            ' Stops at the first qualifying payment. Only the flag matters here,
                            ' not which payment set it.
                            If bTransactionOK = True Then
                                Exit For
                            End If
                        Next oPayment
                        If bTransactionOK = True Then
                            Exit For
                        End If
                    Next oBatch

                    'New block
                    If bTransactionOK Then
                        ' lBatchCounter restarts for every BabelFile that has work, so generated
                        ' references repeat the batch numbers 00001, 00002 and so on under a new
                        ' BabelFile index.
                        lBatchCounter = 0
                        'New 31.01.2008
                        If oBabel.ImportFormat = BabelFiles.FileType.CREMUL Or oBabel.ImportFormat = BabelFiles.FileType.Camt054 Then
                            bUseNorwegianGiro = True
                        End If
                        ' Repeats the qualifying test per batch so that batches without any
                        ' qualifying payment are skipped and not counted in lBatchCounter.
                        For Each oBatch In oBabel.Batches
                            bStatementOK = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                    If oPayment.Exported = False Then
                                        If Not bVB_MultiFiles Then
                                            bStatementOK = True
                                        Else
                                            If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                If Len(oPayment.VB_ClientNo) > 0 Then
                                                    If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                        bStatementOK = True
                                                    End If
                                                Else
                                                    bStatementOK = True
                                                End If
                                            End If
                                            ' Here the account test sits beside the client test,
                                            ' not inside it. A payment on sVB_I_Account marks the
                                            ' batch even when its client number differs, and a
                                            ' client match still stands when the account differs.
                                            If sVB_I_Account <> "" Then
                                                If oPayment.I_Account = sVB_I_Account Then
                                                    bStatementOK = True
                                                Else
                                                    'Do not export
                                                    bIsSEPAFormat = False
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                If bStatementOK = True Then
                                    Exit For
                                End If
                            Next oPayment
                            ' A qualifying batch is counted before its payments are written. Its
                            ' number is the value that goes into the generated Ntfctn Id and
                            ' NtryRef for this batch.
                            If bStatementOK Then
                                lBatchCounter = lBatchCounter + 1
                                lCounter = 0
                                'Added var sErrorString to hold the accumulated errorstrings
                                sErrorString = ""
                                For Each oPayment In oBatch.Payments
                                    ' Reset for each payment; in this loop it is the flag that
                                    ' decides whether the payment is written.
                                    bIsSEPAFormat = False
                                    If oPayment.VB_FilenameOut_ID = iVB_Format_ID Then
                                        If oPayment.Exported = False Then
                                            If Not bVB_MultiFiles Then
                                                bIsSEPAFormat = True
                                            Else
                                                If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                                        If oPayment.VB_ClientNo = sVB_ClientNo Then
                                                            bIsSEPAFormat = True
                                                        End If
                                                    Else
                                                        bIsSEPAFormat = True
                                                    End If
                                                End If
                                                ' In this final test an account mismatch clears the
                                                ' flag even after a client match. A given
                                                ' sVB_I_Account therefore limits the written
                                                ' payments to that account, and a matching account
                                                ' alone is enough to write a payment.
                                                If sVB_I_Account <> "" Then
                                                    If oPayment.I_Account = sVB_I_Account Then
                                                        bIsSEPAFormat = True
                                                    Else
                                                        'Do not export
                                                        bIsSEPAFormat = False
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    If bIsSEPAFormat Then

                                        ' The standard error text for this payment is appended to
                                        ' each error raised below, so a message names the payment
                                        ' that failed.
                                        sErrorString = bb_utils.CreateStandardErrorText(oPayment, Nothing)

                                        lCounter = lCounter + 1
                                        sI_Branch = ""
                                        sI_Division = ""
                                        ' The lookup runs only when the account differs from the
                                        ' last one looked up. Payments on accounts A, A, B give
                                        ' two lookups and two Ntfctn blocks. sI_Account is only
                                        ' updated inside the profile's account loop, so without a
                                        ' profile in use, or with a profile that has no accounts,
                                        ' every payment repeats this block and opens its own
                                        ' Ntfctn.
                                        If oPayment.I_Account <> sI_Account Then
                                            bClientFound = False
                                            sCountryCode = ""
                                            ' Without a profile in use, no client is found,
                                            ' sCountryCode stays empty, and sSwiftCode and
                                            ' sCurrencyCode keep whatever they held before. On the
                                            ' first payment these are empty, which raises the BIC
                                            ' error below.
                                            If oPayment.VB_ProfileInUse Then
                                                ' Searches file setups, then clients, then accounts.
                                                ' The first account whose Account or trimmed
                                                ' ConvertedAccount equals the payment's I_Account
                                                ' wins, and the three Exit For statements leave
                                                ' oFilesetup, oClient and oAccount on that match for
                                                ' the code below.
                                                For Each oFilesetup In oBatch.VB_Profile.FileSetups

                                                    For Each oClient In oFilesetup.Clients
                                                        ' Set for every client visited, so after the loop it
                                                        ' is True whenever any file setup had a client. The
                                                        ' last Else branch further down is therefore reached
                                                        ' only when no file setup had any client.
                                                        bAccountInUse = True
                                                        ' Cleared per client and set only on a match. When
                                                        ' no account matches, the currency is empty and the
                                                        ' three-character currency check below raises.
                                                        sCurrencyCode = ""
                                                        For Each oAccount In oClient.Accounts
                                                            sI_Account = oPayment.I_Account
                                                            If oAccount.Account = oPayment.I_Account Then
                                                                bClientFound = True
                                                            ElseIf vb_Utils.EmptyString(oAccount.ConvertedAccount) = False And Trim(oAccount.ConvertedAccount) = oPayment.I_Account Then
                                                                bClientFound = True
                                                            End If
                                                            If bClientFound Then
                                                                sCurrencyCode = oAccount.CurrencyCode
                                                                ' Uses the account's DebitAccountCountryCode. When
                                                                ' that is empty, it takes characters 5 and 6 of the
                                                                ' BIC, which hold the country in a SWIFT code; for
                                                                ' example "ABCDSEXX" gives "SE".
                                                                sCountryCode = oAccount.DebitAccountCountryCode
                                                                sSwiftCode = Trim(oAccount.SWIFTAddress)

                                                                If vb_Utils.EmptyString(sCountryCode) Then
                                                                    sCountryCode = Mid(sSwiftCode, 5, 2)
                                                                End If

                                                                'Get the MsgID_Variable
                                                                If vb_Utils.EmptyString(oClient.MsgID_Variable) Then
                                                                    dMsgID_Variable = 0
                                                                Else
                                                                    dMsgID_Variable = CDbl(oClient.MsgID_Variable)
                                                                End If
                                                                'Controllevel
                                                                Select Case oClient.ValidationLevel
                                                                    'None
                                                                    Case 0
                                                                        eClientControlLevel = BabelFiles.ControlLevel.NoControl
                                                                        'Normal
                                                                    Case 2
                                                                        eClientControlLevel = BabelFiles.ControlLevel.NormalControl
                                                                        'Tight
                                                                    Case 4
                                                                        eClientControlLevel = BabelFiles.ControlLevel.TightControl
                                                                        'Default
                                                                    Case Else
                                                                        ' Any other ValidationLevel, such as 1 or 3, falls
                                                                        ' back to NoControl, just like 0.
                                                                        eClientControlLevel = BabelFiles.ControlLevel.NoControl
                                                                End Select
                                                                bAdjust = oClient.AdjustForSchemaValidation
                                                                bRemoveBICInSEPA = oClient.ISORemoveBICInSEPA
                                                                Exit For
                                                            End If
                                                        Next oAccount
                                                        If bClientFound Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                    If bClientFound Then
                                                        ' The fallback branch and division come from the
                                                        ' file setup indexed by iVB_Format_ID, not from the
                                                        ' matched oFilesetup. They are only used when the
                                                        ' client gives no company number or division.
                                                        sI_Branch = oBatch.VB_Profile.FileSetups(iVB_Format_ID).CompanyNo
                                                        sI_Division = oBatch.VB_Profile.FileSetups(iVB_Format_ID).Division
                                                        Exit For
                                                    End If
                                                Next oFilesetup


                                                'Check if the above clientnumbers are set (need to do this to be backward compatible)
                                                If bb_utils.IsZenmeTro(eBank) Then
                                                    ' ZenmeTro: the profile's CompanyNo and Division take
                                                    ' priority. The client values are used only when
                                                    ' both profile values are empty and a client
                                                    ' matched. An empty division then falls back to the
                                                    ' batch I_Branch.
                                                    sFromCompanyNo = ""
                                                    sFromAccountNo = ""
                                                    sCompNo = oBatch.VB_Profile.CompanyNo
                                                    sCompDivision = oBatch.VB_Profile.Division
                                                    If vb_Utils.EmptyString(oBatch.VB_Profile.CompanyNo) And vb_Utils.EmptyString(oBatch.VB_Profile.Division) And bClientFound Then
                                                        'Get the Companyno and division from the client
                                                        sCompNo = oClient.CompNo
                                                        sCompDivision = oClient.Division
                                                    End If
                                                    If vb_Utils.EmptyString(sCompDivision) Then
                                                        sCompDivision = oBatch.I_Branch
                                                    End If
                                                    sCompanyName = oBatch.VB_Profile.CompanyName
                                                    'Added in version 2.2.19.0
                                                    If bClientFound Then
                                                        If vb_Utils.EmptyString(oBatch.VB_Profile.CompanyNo) And vb_Utils.EmptyString(oBatch.VB_Profile.Division) Then
                                                            'Do not export with wrong CompanyNo
                                                            sFromCompanyNo = ""
                                                            sFromAccountNo = ""
                                                            sFromName = ""
                                                        Else
                                                            'Using the client information
                                                            sFromCompanyNo = oClient.CompNo
                                                            sFromAccountNo = oClient.Division
                                                            sFromName = oClient.Name.Trim
                                                        End If
                                                    End If
                                                Else
                                                    If bClientFound Then
                                                        ' Outside the ZenmeTro case, a matched client
                                                        ' supplies the name, passed through
                                                        ' ValidateISO20022Characters, plus the company
                                                        ' number and division used in the header.
                                                        sCompanyName = ValidateISO20022Characters(oClient.Name, "")
                                                        sCompNo = oClient.CompNo
                                                        sCompDivision = oClient.Division
                                                    ElseIf bAccountInUse Then
                                                        ' Clients existed but none matched. Name and number
                                                        ' are blanked while sCompDivision keeps its earlier
                                                        ' value. Unless the integrator fallback below fills
                                                        ' the name and number, the empty-value checks raise.
                                                        sCompanyName = ""
                                                        sCompNo = ""
                                                    Else
                                                        ' Reached only when no file setup had any client;
                                                        ' the payment's own profile then provides the name
                                                        ' and company number.
                                                        sCompanyName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                        sCompNo = oPayment.VB_Profile.CompanyNo
                                                    End If
                                                End If
                                                ' Empty number or division is filled from the branch
                                                ' and division of the file setup at iVB_Format_ID,
                                                ' which are themselves empty when no client matched.
                                                If vb_Utils.EmptyString(sCompNo) Then
                                                    sCompNo = sI_Branch
                                                End If
                                                If vb_Utils.EmptyString(sCompDivision) Then
                                                    sCompDivision = sI_Division
                                                End If
                                                ' ZenmeTro integrator only: any still-empty value is
                                                ' taken from the profile name, oFilesetup.CompanyNo,
                                                ' or the division of the file setup that
                                                ' oFilesetup.FileSetupOut points to.
                                                If bZENMETROIntegrated Then
                                                    If vb_Utils.EmptyString(sCompanyName) Then
                                                        sCompanyName = ValidateISO20022Characters(oPayment.VB_Profile.CompanyName, "")
                                                    End If
                                                    If vb_Utils.EmptyString(sCompNo) Then
                                                        sCompNo = oFilesetup.CompanyNo
                                                    End If
                                                    If vb_Utils.EmptyString(sCompDivision) Then
                                                        sCompDivision = oBatch.VB_Profile.FileSetups(oFilesetup.FileSetupOut).Division
                                                    End If
                                                End If
                                                'Raise the errors
                                                If vb_Utils.EmptyString(sCompanyName) Then
                                                    ' A raise here reaches the Catch before the
                                                    ' StreamWriter runs, so no output file is written in
                                                    ' this call. The empty-name check comes before the
                                                    ' empty-number check, so when both are empty only
                                                    ' error 35072 is reported.
                                                    Err.Raise(35072, "WriteISO_Camt_054_001_02", LRS(35072, oPayment.I_Account, Nothing, Nothing) & vbNewLine & sErrorString & vbNewLine & sErrorString)
                                                End If
                                                If vb_Utils.EmptyString(sCompNo) Then
                                                    Err.Raise(35073, "WriteISO_Camt_054_001_02", LRS(35073, oPayment.I_Account, Nothing, Nothing) & vbNewLine & sErrorString & vbNewLine & sErrorString)
                                                End If
                                            End If
                                            ' Marks that an Ntfctn must be opened for this
                                            ' payment, because the account differs from the
                                            ' previous one.
                                            bNewStatement = True
                                        End If

                                        ' The BIC checks run for every written payment, using the
                                        ' values kept from the last lookup, not only when the
                                        ' account changes.
                                        If vb_Utils.EmptyString(sSwiftCode) Then
                                            Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15144, " ", Nothing, Nothing) & vbNewLine & sErrorString & vbNewLine & sErrorString)
                                        End If
                                        ' A BIC must have 8 or 11 characters. For a valid one the
                                        ' country name is taken from the two-letter country code
                                        ' when that code has exactly two characters, otherwise
                                        ' from the BIC itself.
                                        If (Len(sSwiftCode) <> 8 And Len(sSwiftCode) <> 11) Then
                                            Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15144, oPayment.BANK_I_SWIFTCode, Nothing, Nothing) & vbNewLine & sErrorString & vbNewLine & sErrorString)
                                        Else
                                            If Len(sCountryCode) = 2 Then
                                                eBankCountry = bb_utils.FindCountryNameFromSWIFT(sCountryCode)
                                            Else
                                                eBankCountry = bb_utils.FindCountryNameFromSWIFT(sSwiftCode)
                                            End If
                                        End If

                                        ' The account currency from the lookup must be exactly
                                        ' three characters. It is written as Acct/Ccy and is the
                                        ' default for entry amounts.
                                        If Len(sCurrencyCode) <> 3 Then
                                            Err.Raise(15144, "WriteISO_Camt_054_001_02", LRS(15145, oPayment.I_Account, Nothing, Nothing) & vbNewLine & sErrorString & vbNewLine & sErrorString)
                                        End If
                                        ' Set before any element of this payment is written. From
                                        ' here on the final Ntfctn end tag and the namespace
                                        ' attributes are emitted.
                                        bPaymentsExported = True

                                        'Write the header
                                        If Not bXMLExported Then

                                            oWriter.WriteStartElement("GrpHdr")

                                            'Message ID - 35 characters, unique
                                            sMsgID_Variable = ""
                                            ' A present EDI_MessageNo is cleaned and used as
                                            ' MsgId. With a non-zero offset, and outside
                                            ' bThisIsVisma, the helper splits it into a text part
                                            ' and a numeric part, and the numeric part plus the
                                            ' offset is appended to the text part. Because the sum
                                            ' is a Double, ToString drops leading zeros: text
                                            ' "AB", number 7 and offset 5 give "AB12".
                                            If Not vb_Utils.EmptyString(oBabel.EDI_MessageNo) Then
                                                sMsgID_Variable = ValidateISO20022Characters(oBabel.EDI_MessageNo, "EDI_MessageNo")
                                                If Not bThisIsVisma Then
                                                    If dMsgID_Variable = 0 Then
                                                        'Do not increment MsgID_Variable
                                                    Else
                                                        'Increment MsgID_Variable
                                                        If bb_utils.FindNumericPartOfString(sMsgID_Variable, nMsgID_Variable, sNonNumericPart) Then
                                                            nMsgID_Variable = nMsgID_Variable + dMsgID_Variable
                                                            sMsgID_Variable = sNonNumericPart & nMsgID_Variable.ToString
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Without an EDI_MessageNo, the id is built by
                                                ' CreateMessageReference from the BabelFile and the
                                                ' offset.
                                                sMsgID_Variable = bb_utils.CreateMessageReference(oBabel, dMsgID_Variable)
                                            End If
                                            ' Right keeps the last 35 characters, which is the
                                            ' MsgId length limit; a 40-character id loses its
                                            ' first 5 characters.
                                            sLocalEntityValue = Right(sMsgID_Variable, 35)

                                            oWriter.WriteStartElement("MsgId")
                                            oWriter.WriteString(sLocalEntityValue)
                                            oWriter.WriteEndElement()

                                            sLocalEntityValue = ""
                                            Dim dNow As Date = Now
                                            ' dNow is read once so that date and time come from
                                            ' the same moment. The result has the form
                                            ' yyyy-MM-ddTHH:mm:ss in local time with no zone
                                            ' offset, which matches the pattern given for the
                                            ' Ntfctn timestamp below.
                                            sLocalEntityValue = Format(dNow, "yyyy-MM-dd")
                                            sLocalEntityValue = sLocalEntityValue & "T"
                                            sLocalEntityValue = sLocalEntityValue & Format(dNow, "HH") & ":" & Format(dNow, "mm") & ":" & Format(dNow, "ss")

                                            oWriter.WriteStartElement("CreDtTm")
                                            oWriter.WriteString(sLocalEntityValue)
                                            oWriter.WriteEndElement()

                                            ' The recipient is identified twice under OrgId: the
                                            ' company number with scheme code CUST and the
                                            ' division with scheme code BANK. Both are trimmed,
                                            ' and an empty division still produces an empty Id
                                            ' element.
                                            oWriter.WriteStartElement("MsgRcpt")

                                            oWriter.WriteStartElement("Id")

                                            oWriter.WriteStartElement("OrgId")
                                            oWriter.WriteStartElement("Othr")

                                            oWriter.WriteStartElement("Id")
                                            oWriter.WriteString(sCompNo.Trim)
                                            oWriter.WriteEndElement()

                                            oWriter.WriteStartElement("SchmeNm")
                                            oWriter.WriteStartElement("Cd")
                                            oWriter.WriteString("CUST")
                                            oWriter.WriteEndElement()
                                            oWriter.WriteEndElement()

                                            oWriter.WriteEndElement()

                                            oWriter.WriteStartElement("Othr")

                                            oWriter.WriteStartElement("Id")
                                            oWriter.WriteString(sCompDivision.Trim)
                                            oWriter.WriteEndElement()

                                            oWriter.WriteStartElement("SchmeNm")
                                            oWriter.WriteStartElement("Cd")
                                            oWriter.WriteString("BANK")
                                            oWriter.WriteEndElement()
                                            oWriter.WriteEndElement()

                                            oWriter.WriteEndElement()

                                            ' These four close OrgId, Id, MsgRcpt and GrpHdr in
                                            ' that order, leaving the writer directly inside
                                            ' BkToCstmrDbtCdtNtfctn, ready for the first Ntfctn.
                                            oWriter.WriteEndElement()
                                            oWriter.WriteEndElement()
                                            oWriter.WriteEndElement()
                                            oWriter.WriteEndElement()

                                            bXMLExported = True
                                        End If

                                        'If running multi statements and we have reached maxnooftransactions,
                                        '  then start a new Ntfctn node and reset the transactioncounter
                                        iTransactionCounter = iTransactionCounter + 1
                                        ' Counts every entry across the whole call, not per
                                        ' Ntfctn. An account change opens a new Ntfctn without
                                        ' resetting it, so the 9999 limit can cut in earlier than
                                        ' 9999 entries into that Ntfctn.
                                        If iTransactionCounter > iMaxNoOfTransactions Then
                                            bNewStatement = True
                                            iTransactionCounter = 1
                                        End If
                                        If bNewStatement Then
                                            ' Closes the previous Ntfctn before opening the next
                                            ' one. The first Ntfctn has nothing to close, and the
                                            ' last one is closed after all BabelFiles.
                                            If bExportMultiStatements Then
                                                'The Ntfctn structure must be ended
                                                oWriter.WriteEndElement()

                                            End If
                                            bNewStatement = False
                                            bExportMultiStatements = True

                                            oWriter.WriteStartElement("Ntfctn")

                                            'Id - Max 35 characters, Must be unique, can not be all zeros
                                            sLocalEntityValue = ""
                                            ' The Id is the batch REF_Own plus "-" plus the
                                            ' payment Index, cleaned and cut to its last 35
                                            ' characters. Without REF_Own it is MsgId, the
                                            ' BabelFile index padded to 4 and the batch counter
                                            ' padded to 5; for example "M1", 3 and 2 give
                                            ' "M1000300002". For bThisIsVisma without REF_Own the
                                            ' Id is written empty.
                                            If Len(oBatch.REF_Own) > 0 And Not bUsePayReferenceAsStatementID Then
                                                sLocalEntityValue = Right(ValidateISO20022Characters(Trim(oBatch.REF_Own) & "-" & oPayment.Index.ToString, ""), 35)
                                            Else
                                                If bThisIsVisma Then
                                                Else
                                                    sLocalEntityValue = Right(sMsgID_Variable & vb_Utils.PadLeft(oBabel.Index.ToString, 4, "0") & vb_Utils.PadLeft(lBatchCounter.ToString, 5, "0"), 35)
                                                End If
                                            End If
                                            oWriter.WriteStartElement("Id")
                                            sId = sLocalEntityValue
                                            oWriter.WriteString(sLocalEntityValue)
                                            oWriter.WriteEndElement()

                                            'Creation Date Time - ISODateTime - Restriction Pattern: '\d{4}-[01]\d-[0-3]\dT[0-2]\d:[0-5]\d:[0-5]\d'
                                            sLocalEntityValue = ""
                                            Dim dNow As Date = Now
                                            sLocalEntityValue = Format(dNow, "yyyy-MM-dd")
                                            sLocalEntityValue = sLocalEntityValue & "T"
                                            sLocalEntityValue = sLocalEntityValue & Format(dNow, "HH") & ":" & Format(dNow, "mm") & ":" & Format(dNow, "ss")

                                            oWriter.WriteStartElement("CreDtTm")
                                            oWriter.WriteString(sLocalEntityValue)
                                            oWriter.WriteEndElement()

                                            oWriter.WriteStartElement("Acct")

                                            oWriter.WriteStartElement("Id")
                                            sLocalEntityValue = ""

                                            sLocalEntityValue = oPayment.I_Account
                                            ' The IsIBANNumber result picks the form. -1 writes
                                            ' the account as IBAN. -2 also writes IBAN but queues
                                            ' message 15142 when the client control level is above
                                            ' NoControl. Any other result writes it under Othr
                                            ' with scheme code BBAN.
                                            iIBANCheck = vb_Utils.IsIBANNumber(sLocalEntityValue, True, False, "")
                                            'Export as IBAN is correct
                                            If iIBANCheck = -1 Then
                                                oWriter.WriteStartElement("IBAN")
                                                oWriter.WriteString(sLocalEntityValue)
                                                oWriter.WriteEndElement()

                                            ElseIf iIBANCheck = -2 Then
                                                oWriter.WriteStartElement("IBAN")
                                                oWriter.WriteString(sLocalEntityValue)
                                                oWriter.WriteEndElement()
                                                'Write errormessage to check the account
                                                If eClientControlLevel > BabelFiles.ControlLevel.NoControl Then
                                                    ' Queued with AddToErrorArray rather than raised, so
                                                    ' writing this payment goes on.
                                                    Call AddToErrorArray("I_Account", LRS(15142, sLocalEntityValue, Nothing, Nothing), "0")
                                                End If
                                            Else
                                                oWriter.WriteStartElement("Othr")
                                                oWriter.WriteStartElement("Id")
                                                oWriter.WriteString(sLocalEntityValue)
                                                oWriter.WriteEndElement()
                                                oWriter.WriteStartElement("SchmeNm")

                                                oWriter.WriteStartElement("Cd")
                                                oWriter.WriteString("BBAN")
                                                oWriter.WriteEndElement()
                                                oWriter.WriteEndElement()
                                                oWriter.WriteEndElement()
                                            End If
                                            ' Closes Acct/Id; Ccy and Svcr still belong to the
                                            ' Acct element.
                                            oWriter.WriteEndElement()

                                            ' The currency and BIC here are the ones from the last
                                            ' account lookup, which belong to this Ntfctn's
                                            ' account.
                                            oWriter.WriteStartElement("Ccy")
                                            oWriter.WriteString(sCurrencyCode)
                                            oWriter.WriteEndElement()

                                            oWriter.WriteStartElement("Svcr")
                                            oWriter.WriteStartElement("FinInstnId")

                                            oWriter.WriteStartElement("BIC")
                                            oWriter.WriteString(sSwiftCode)
                                            oWriter.WriteEndElement()

                                            oWriter.WriteEndElement()
                                            oWriter.WriteEndElement()

                                            ' Closes Acct. The Ntfctn itself stays open so that
                                            ' this and the following entries are written into it.
                                            oWriter.WriteEndElement()

                                            bNewStatement = False

                                        End If

                                        'Build up each entry
                                        oWriter.WriteStartElement("Ntry")

                                        sLocalEntityValue = ""
                                        ' This tests the batch REF_Bank but writes the payment's
                                        ' REF_Bank1, cut to its last 35 characters. With sSpecial
                                        ' "DRADERA_CAMT054", or with no batch reference, every entry
                                        ' of the batch gets the same generated reference as the
                                        ' Ntfctn Id.
                                        If Len(oBatch.REF_Bank) > 0 And sSpecial <> "DRADERA_CAMT054" Then
                                            sLocalEntityValue = Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank1), ""), 35)
                                        Else
                                            If bThisIsVisma Then

                                            Else
                                                sLocalEntityValue = Right(sMsgID_Variable & vb_Utils.PadLeft(oBabel.Index.ToString, 4, "0") & vb_Utils.PadLeft(lBatchCounter.ToString, 5, "0"), 35)
                                            End If
                                        End If

                                        oWriter.WriteStartElement("NtryRef")
                                        oWriter.WriteString(sLocalEntityValue)
                                        oWriter.WriteEndElement()

                                        'Amount
                                            ' Written for every entry, from the payment's own
                                            ' amount, whatever the sign of the batch total.
                                            oWriter.WriteStartElement("Amt")
                                            ' The Ccy attribute is the payment's invoice currency
                                            ' in upper case when set, otherwise the account
                                            ' currency. sCurrNoChg keeps the value without case
                                            ' change for all later amounts of this payment.
                                            oWriter.WriteStartAttribute("Ccy")
                                            If vb_Utils.EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                oWriter.WriteValue(sCurrencyCode)
                                                sCurrNoChg = sCurrencyCode
                                            Else
                                                oWriter.WriteValue(oPayment.MON_InvoiceCurrency.ToUpper)
                                                sCurrNoChg = oPayment.MON_InvoiceCurrency
                                            End If
                                            oWriter.WriteEndAttribute()
                                            ' Written as an absolute value; the direction goes
                                            ' into CdtDbtInd below. The same signed amount is also
                                            ' added to dAmount2.
                                            oWriter.WriteString(vb_Utils.ConvertFromAmountToString(System.Math.Abs(oPayment.MON_TransferredAmount), "", "."))
                                            'Add total amount
                                            dAmount2 = dAmount2 + oPayment.MON_TransferredAmount
                                            oWriter.WriteEndElement()

                                        oWriter.WriteStartElement("CdtDbtInd")

                                        'Debit or credit
                                        If oPayment.MON_InvoiceAmount > -0.000001 Then
                                            oWriter.WriteString("CRDT")
                                        Else
                                            oWriter.WriteString("DBIT")
                                        End If

                                        oWriter.WriteEndElement()

                                        oWriter.WriteStartElement("Sts")
                                        ' Every entry is reported with the fixed status BOOK.
                                        oWriter.WriteString("BOOK")
                                        oWriter.WriteEndElement()

                                        'Book date (payment) and Value date (settlement)
                                        sLocalEntityValue = ""
                                        ' The booking date is the payment date, otherwise the
                                        ' value date. When both equal 19900101, today's date is
                                        ' used only when eControlLevel, not the client level, is
                                        ' TightControl; otherwise an error is queued and an empty
                                        ' Dt is written.
                                        If oPayment.DATE_Payment = "19900101" Then
                                            If oPayment.DATE_Value = "19900101" Then
                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                    'OK, use current date
                                                    sLocalEntityValue = Format(Now, "yyyy-MM-dd")
                                                Else
                                                    Call AddToErrorArray("PAYMENTDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                End If
                                            Else
                                                sLocalEntityValue = FormatISO20022Date(oPayment.DATE_Value)
                                            End If
                                        Else
                                            sLocalEntityValue = FormatISO20022Date(oPayment.DATE_Payment)
                                        End If
                                        oWriter.WriteStartElement("BookgDt")
                                        oWriter.WriteStartElement("Dt")
                                        oWriter.WriteString(sLocalEntityValue)
                                        oWriter.WriteEndElement()
                                        oWriter.WriteEndElement()

                                        sLocalEntityValue = ""
                                        ' Mirror of the booking date with the roles swapped: value
                                        ' date first, then payment date, then today's date under
                                        ' TightControl.
                                        If oPayment.DATE_Value = "19900101" Then
                                            If oPayment.DATE_Payment = "19900101" Then
                                                If eControlLevel = BabelFiles.ControlLevel.TightControl Then
                                                    'OK, use current date
                                                    sLocalEntityValue = Format(Now, "yyyy-MM-dd")
                                                Else
                                                    Call AddToErrorArray("VALUEDATE", LRS(15192, "7", Nothing, Nothing), "1")
                                                End If
                                            Else
                                                sLocalEntityValue = FormatISO20022Date(oPayment.DATE_Payment)
                                            End If
                                        Else
                                            sLocalEntityValue = FormatISO20022Date(oPayment.DATE_Value)
                                        End If
                                        oWriter.WriteStartElement("ValDt")
                                        oWriter.WriteStartElement("Dt")
                                        oWriter.WriteString(sLocalEntityValue)
                                        oWriter.WriteEndElement()
                                        oWriter.WriteEndElement()

                                        'Supplementary ID - Optional
                                        sLocalEntityValue = Right(ValidateISO20022Characters(Trim(oBatch.REF_Bank), ""), 35)
                                        ' The batch REF_Bank, cleaned and cut to 35 characters,
                                        ' becomes the entry-level AcctSvcrRef and is left out when
                                        ' it is empty.
                                        If Not vb_Utils.EmptyString(sLocalEntityValue) Then
                                            oWriter.WriteStartElement("AcctSvcrRef")
                                            oWriter.WriteString(sLocalEntityValue)
                                            oWriter.WriteEndElement()

                                        End If

                                        'MessageType 1 Mandatory Bank Transaction Code
                                        '-----------------------------------------------------------
                                        'Transaction code for this transaction
                                        oWriter.WriteStartElement("BkTxCd")
                                        'Can also be given as GSS - used to be PCD/PTC (Pain002)
                                        sLocalEntityValue = bb_utils.bbGetPayCode(oPayment.PayCode, "ISO20022", "", True, "", False)

                                        ' bbGetPayCode returns up to three "&"-separated codes.
                                        ' Each level is written only when the one before is
                                        ' present, so "PMNT&RCDT&ESCT" gives Domn/Cd PMNT, Fmly/Cd
                                        ' RCDT and SubFmlyCd ESCT. An empty first part leaves out
                                        ' Domn completely.
                                        If Not vb_Utils.EmptyString(vb_Utils.xDelim(sLocalEntityValue, "&", 1, "", "", "")) Then
                                            oWriter.WriteStartElement("Domn")
                                            oWriter.WriteStartElement("Cd")
                                            oWriter.WriteString(vb_Utils.xDelim(sLocalEntityValue, "&", 1, "", "", ""))
                                            oWriter.WriteEndElement()
                                            If Not vb_Utils.EmptyString(vb_Utils.xDelim(sLocalEntityValue, "&", 2, "", "", "")) Then
                                                oWriter.WriteStartElement("Fmly")
                                                oWriter.WriteStartElement("Cd")
                                                oWriter.WriteString(vb_Utils.xDelim(sLocalEntityValue, "&", 2, "", "", ""))
                                                oWriter.WriteEndElement()
                                                If Not vb_Utils.EmptyString(vb_Utils.xDelim(sLocalEntityValue, "&", 3, "", "", "")) Then
                                                    oWriter.WriteStartElement("SubFmlyCd")
                                                    oWriter.WriteString(vb_Utils.xDelim(sLocalEntityValue, "&", 3, "", "", ""))
                                                    oWriter.WriteEndElement()
                                                End If
                                                oWriter.WriteEndElement()
                                            End If
                                            oWriter.WriteEndElement()
                                        End If
                                        ' The proprietary code is always written, taking the first
                                        ' non-empty of Text_E_Statement, REF_Bank1 and REF_Bank2,
                                        ' otherwise "TRANSFER.". Unlike the references below, it
                                        ' is neither cleaned nor cut to 35 characters.
                                        oWriter.WriteStartElement("Prtry")
                                        oWriter.WriteStartElement("Cd")
                                        If vb_Utils.EmptyString(oPayment.Text_E_Statement) Then
                                            If vb_Utils.EmptyString(oPayment.REF_Bank1) Then
                                                If vb_Utils.EmptyString(oPayment.REF_Bank2) Then
                                                    oWriter.WriteString("TRANSFER.")
                                                Else
                                                    oWriter.WriteString(oPayment.REF_Bank2)
                                                End If
                                            Else
                                                oWriter.WriteString(oPayment.REF_Bank1)
                                            End If
                                        Else
                                            oWriter.WriteString(oPayment.Text_E_Statement)
                                        End If
                                        oWriter.WriteEndElement()
                                        oWriter.WriteEndElement()

                                        oWriter.WriteEndElement()  'End BkTxCd

                                        'End of transaction part
                                        '----------------------------------------------------

                                        oWriter.WriteStartElement("NtryDtls")
                                        ' Each entry carries exactly one TxDtls; the party roles
                                        ' are written inside it in a fixed order.
                                        oWriter.WriteStartElement("TxDtls")


                                        'We have to start with these so that the Name, Address, Account and Bank are with correct orientation.
                                        '--------------------------------------------------------------------------------------------------
                                        'Payee
                                        '-----
                                        'References
                                        oWriter.WriteStartElement("Refs")
                                        'Ending to End Id
                                        oWriter.WriteStartElement("EndToEndId")
                                        ' EndToEndId must never be empty, so "NOTPROVIDED" is
                                        ' written when the payment has no end-to-end reference.
                                        If Not vb_Utils.EmptyString(oPayment.REF_EndToEnd) Then
                                            oWriter.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_EndToEnd), ""), 35))
                                        Else
                                            oWriter.WriteString("NOTPROVIDED")
                                        End If
                                        oWriter.WriteEndElement()

                                        'If REF_BANK2 exists, this is used as AccountsServicerReference
                                        If Not vb_Utils.EmptyString(oPayment.REF_Bank2) Then
                                            oWriter.WriteStartElement("AcctSvcrRef")
                                            oWriter.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank2), ""), 35))
                                            oWriter.WriteEndElement()
                                        End If

                                        'Transaction ID
                                        oWriter.WriteStartElement("TxId")
                                        ' TxId is written even when REF_Bank1 is empty, and then
                                        ' it is an empty element.
                                        oWriter.WriteString(Right(ValidateISO20022Characters(Trim(oPayment.REF_Bank1), ""), 35))
                                        oWriter.WriteEndElement()
                                        oWriter.WriteEndElement()

                                        'Amount Details
                                        oWriter.WriteStartElement("AmtDtls")
                                        ' InstdAmt, TxAmt and PrtryAmt all carry the signed
                                        ' transferred amount in sCurrNoChg. A payment of -100
                                        ' therefore shows 100 in Ntry/Amt but -100 here.
                                        oWriter.WriteStartElement("InstdAmt")
                                        oWriter.WriteStartElement("Amt")
                                        oWriter.WriteStartAttribute("Ccy")
                                        oWriter.WriteValue(sCurrNoChg)
                                        oWriter.WriteEndAttribute()
                                        oWriter.WriteString(vb_Utils.ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                        oWriter.WriteEndElement()
                                        oWriter.WriteEndElement()

                                        oWriter.WriteStartElement("TxAmt")
                                        oWriter.WriteStartElement("Amt")
                                        oWriter.WriteStartAttribute("Ccy")
                                        oWriter.WriteValue(sCurrNoChg)
                                        oWriter.WriteEndAttribute()
                                        oWriter.WriteString(vb_Utils.ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                        oWriter.WriteEndElement()
                                        oWriter.WriteEndElement()

                                        oWriter.WriteStartElement("PrtryAmt")
                                        oWriter.WriteStartElement("Tp")
                                        ' The proprietary amount type is always the fixed code
                                        ' IBS.
                                        oWriter.WriteString("IBS")
                                        oWriter.WriteEndElement()
                                        oWriter.WriteStartElement("Amt")
                                        oWriter.WriteStartAttribute("Ccy")
                                        oWriter.WriteValue(sCurrNoChg)
                                        oWriter.WriteEndAttribute()
                                        oWriter.WriteString(vb_Utils.ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", "."))
                                        oWriter.WriteEndElement()
                                        oWriter.WriteEndElement()

                                        oWriter.WriteEndElement() 'AmtDtls

                                        'Amount detail
                                        'Charges
                                        If oPayment.MON_ChargesAmount <> 0 Then
                                            oWriter.WriteStartElement("Chrgs")
                                            oWriter.WriteStartElement("Amt")
                                            oWriter.WriteStartAttribute("Ccy")
                                            oWriter.WriteValue(oPayment.MON_ChargesCurrency)
                                            oWriter.WriteEndAttribute()
                                            oWriter.WriteString(vb_Utils.ConvertFromAmountToString(oPayment.MON_ChargesAmount, "", "."))
                                            oWriter.WriteEndElement()
                                            oWriter.WriteEndElement()
                                        End If

                                        oWriter.WriteStartElement("RltdPties")
                                        bLocalCriteria = False
                                        ' The nested checks amount to this: the Dbtr block is
                                        ' written when any of E_Name, E_Adr1 to E_Adr3, E_City,
                                        ' E_Zip or E_CountryCode is non-empty.
                                        If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                            bLocalCriteria = True
                                        Else
                                            If Not vb_Utils.EmptyString(oPayment.E_Adr1) Then
                                                bLocalCriteria = True
                                            Else
                                                If Not vb_Utils.EmptyString(oPayment.E_Adr2) Then
                                                    bLocalCriteria = True
                                                Else
                                                    If Not vb_Utils.EmptyString(oPayment.E_Adr3) Then
                                                        bLocalCriteria = True
                                                    Else
                                                        If Not vb_Utils.EmptyString(oPayment.E_City) Then
                                                            bLocalCriteria = True
                                                        Else
                                                            If Not vb_Utils.EmptyString(oPayment.E_Zip) Then
                                                                bLocalCriteria = True
                                                            Else
                                                                If Not vb_Utils.EmptyString(oPayment.E_CountryCode) Then
                                                                    bLocalCriteria = True
                                                                Else
                                                                    bLocalCriteria = False
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        'Money going out from your company to another one, E is the other company IF BUY
                                        If bLocalCriteria Then
                                            ' The E_ fields fill the debtor party: name first,
                                            ' then a postal address if any address field is
                                            ' present.
                                            oWriter.WriteStartElement("Dbtr")
                                            If Not vb_Utils.EmptyString(oPayment.E_Name) Then
                                                oWriter.WriteStartElement("Nm")
                                                oWriter.WriteString(oPayment.E_Name.Trim)
                                                oWriter.WriteEndElement()
                                                bLocalCriteria = True
                                            End If

                                            ' bLocalCriteria is reused and recomputed without the
                                            ' name, so a name alone gives a Dbtr with Nm and no
                                            ' PstlAdr.
                                            bLocalCriteria = False
                                            If Not vb_Utils.EmptyString(oPayment.E_Adr1) Then
                                                bLocalCriteria = True
                                            Else
                                                If Not vb_Utils.EmptyString(oPayment.E_Adr2) Then
                                                    bLocalCriteria = True
                                                Else
                                                    If Not vb_Utils.EmptyString(oPayment.E_Adr3) Then
                                                        bLocalCriteria = True
                                                    Else
                                                        If Not vb_Utils.EmptyString(oPayment.E_City) Then
                                                            bLocalCriteria = True
                                                        Else
                                                            If Not vb_Utils.EmptyString(oPayment.E_Zip) Then
                                                                bLocalCriteria = True
                                                            Else
                                                                If Not vb_Utils.EmptyString(oPayment.E_CountryCode) Then
                                                                    bLocalCriteria = True
                                                                Else
                                                                    bLocalCriteria = False
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            If bLocalCriteria Then

                                                ' Inside PstlAdr the order is PstCd, TwnNm, Ctry and
                                                ' then up to three AdrLine elements. The schema
                                                ' prescribes the sequence of these children, so keep
                                                ' the order when adding fields.
                                                oWriter.WriteStartElement("PstlAdr")

                                                If Not vb_Utils.EmptyString(oPayment.E_Zip) Then
                                                    oWriter.WriteStartElement("PstCd")
                                                    oWriter.WriteString(oPayment.E_Zip.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                If Not vb_Utils.EmptyString(oPayment.E_City) Then
                                                    oWriter.WriteStartElement("TwnNm")
                                                    oWriter.WriteString(oPayment.E_City.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                If Not vb_Utils.EmptyString(oPayment.E_CountryCode) Then
                                                    oWriter.WriteStartElement("Ctry")
                                                    oWriter.WriteString(oPayment.E_CountryCode.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                If Not vb_Utils.EmptyString(oPayment.E_Adr1) Then
                                                    oWriter.WriteStartElement("AdrLine")
                                                    oWriter.WriteString(oPayment.E_Adr1.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                If Not vb_Utils.EmptyString(oPayment.E_Adr2) Then
                                                    oWriter.WriteStartElement("AdrLine")
                                                    oWriter.WriteString(oPayment.E_Adr2.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                If Not vb_Utils.EmptyString(oPayment.E_Adr3) Then
                                                    oWriter.WriteStartElement("AdrLine")
                                                    oWriter.WriteString(oPayment.E_Adr3.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                oWriter.WriteEndElement() 'PstlAdr

                                            End If

                                            oWriter.WriteEndElement()  'End Dbtr
                                        End If

                                        'Payee account
                                        If Not vb_Utils.EmptyString(oPayment.E_Account) Then
                                            oWriter.WriteStartElement("DbtrAcct")

                                            oWriter.WriteStartElement("Id")

                                            oWriter.WriteStartElement("Othr")

                                            oWriter.WriteStartElement("Id")
                                            oWriter.WriteString(oPayment.E_Account.Trim)
                                            oWriter.WriteEndElement()
                                            oWriter.WriteStartElement("SchmeNm")
                                            oWriter.WriteStartElement("Cd")
                                            ' An IsIBANNumber result other than TristateFalse
                                            ' yields the code IBAN; TristateFalse yields BBAN.
                                            If vb_Utils.IsIBANNumber(oPayment.E_Account, False, False, "") <> Scripting.Tristate.TristateFalse Then
                                                oWriter.WriteString("IBAN")
                                            Else
                                                oWriter.WriteString("BBAN")
                                            End If
                                            oWriter.WriteEndElement()
                                            oWriter.WriteEndElement()

                                            oWriter.WriteEndElement() 'Othr
                                            oWriter.WriteEndElement() 'Id

                                            oWriter.WriteEndElement() 'DbtrAcct
                                        End If

                                        'Payer
                                        '-----
                                        bLocalCriteria = False
                                        ' Same test as for the debtor, applied to the I_ fields;
                                        ' any non-empty one causes a Cdtr block.
                                        If Not vb_Utils.EmptyString(oPayment.I_Name) Then
                                            bLocalCriteria = True
                                        Else
                                            If Not vb_Utils.EmptyString(oPayment.I_Adr1) Then
                                                bLocalCriteria = True
                                            Else
                                                If Not vb_Utils.EmptyString(oPayment.I_Adr2) Then
                                                    bLocalCriteria = True
                                                Else
                                                    If Not vb_Utils.EmptyString(oPayment.I_Adr3) Then
                                                        bLocalCriteria = True
                                                    Else
                                                        If Not vb_Utils.EmptyString(oPayment.I_City) Then
                                                            bLocalCriteria = True
                                                        Else
                                                            If Not vb_Utils.EmptyString(oPayment.I_Zip) Then
                                                                bLocalCriteria = True
                                                            Else
                                                                If Not vb_Utils.EmptyString(oPayment.I_CountryCode) Then
                                                                    bLocalCriteria = True
                                                                Else
                                                                    bLocalCriteria = False
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        'Money going from a foreign company to your company, I is the other company IF SELL
                                        If bLocalCriteria Then
                                            ' The I_ fields fill the creditor party the same way:
                                            ' Nm first, then PstlAdr only when an address field is
                                            ' present.
                                            oWriter.WriteStartElement("Cdtr")

                                            If Not vb_Utils.EmptyString(oPayment.I_Name) Then
                                                oWriter.WriteStartElement("Nm")
                                                oWriter.WriteString(oPayment.I_Name.Trim)
                                                oWriter.WriteEndElement()
                                                bLocalCriteria = True
                                            End If

                                            bLocalCriteria = False
                                            If Not vb_Utils.EmptyString(oPayment.I_Adr1) Then
                                                bLocalCriteria = True
                                            Else
                                                If Not vb_Utils.EmptyString(oPayment.I_Adr2) Then
                                                    bLocalCriteria = True
                                                Else
                                                    If Not vb_Utils.EmptyString(oPayment.I_Adr3) Then
                                                        bLocalCriteria = True
                                                    Else
                                                        If Not vb_Utils.EmptyString(oPayment.I_City) Then
                                                            bLocalCriteria = True
                                                        Else
                                                            If Not vb_Utils.EmptyString(oPayment.I_Zip) Then
                                                                bLocalCriteria = True
                                                            Else
                                                                If Not vb_Utils.EmptyString(oPayment.I_CountryCode) Then
                                                                    bLocalCriteria = True
                                                                Else
                                                                    bLocalCriteria = False
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            If bLocalCriteria Then
                                                oWriter.WriteStartElement("PstlAdr")
                                                If Not vb_Utils.EmptyString(oPayment.I_Zip) Then
                                                    oWriter.WriteStartElement("PstCd")
                                                    oWriter.WriteString(oPayment.I_Zip.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                If Not vb_Utils.EmptyString(oPayment.I_City) Then
                                                    oWriter.WriteStartElement("TwnNm")
                                                    oWriter.WriteString(oPayment.I_City.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                If Not vb_Utils.EmptyString(oPayment.I_CountryCode) Then
                                                    oWriter.WriteStartElement("Ctry")
                                                    oWriter.WriteString(oPayment.I_CountryCode.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                If Not vb_Utils.EmptyString(oPayment.I_Adr1) Then
                                                    oWriter.WriteStartElement("AdrLine")
                                                    oWriter.WriteString(oPayment.I_Adr1.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                If Not vb_Utils.EmptyString(oPayment.I_Adr2) Then
                                                    oWriter.WriteStartElement("AdrLine")
                                                    oWriter.WriteString(oPayment.I_Adr2.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                If Not vb_Utils.EmptyString(oPayment.I_Adr3) Then
                                                    oWriter.WriteStartElement("AdrLine")
                                                    oWriter.WriteString(oPayment.I_Adr3.Trim)
                                                    oWriter.WriteEndElement()
                                                End If
                                                oWriter.WriteEndElement() 'PstlAdr
                                            End If
                                            oWriter.WriteEndElement() 'End Cdtr
                                        End If

                                        'Payer account
                                        If Not vb_Utils.EmptyString(oPayment.I_Account) Then
                                            oWriter.WriteStartElement("CdtrAcct")

                                            oWriter.WriteStartElement("Id")

                                            oWriter.WriteStartElement("Othr")

                                            oWriter.WriteStartElement("Id")
                                            oWriter.WriteString(oPayment.I_Account.Trim)
                                            oWriter.WriteEndElement()
                                            oWriter.WriteStartElement("SchmeNm")
                                            oWriter.WriteStartElement("Cd")
                                            If vb_Utils.IsIBANNumber(oPayment.I_Account, False, False, "") <> Scripting.Tristate.TristateFalse Then
                                                oWriter.WriteString("IBAN")
                                            Else
                                                oWriter.WriteString("BBAN")
                                            End If
                                            oWriter.WriteEndElement()
                                            oWriter.WriteEndElement()

                                            oWriter.WriteEndElement()
                                            oWriter.WriteEndElement()

                                            oWriter.WriteEndElement()
                                        End If

                                        oWriter.WriteEndElement() 'RltdPties

                                        'Payee bank
                                        If oPayment.BANK_SWIFTCode <> "" Or oPayment.BANK_Name <> "" Or oPayment.BANK_Adr1 <> "" Or oPayment.BANK_CountryCode <> "" Then
                                            oWriter.WriteStartElement("RltdAgt")

                                            oWriter.WriteStartElement("DbtrAgt")

                                            oWriter.WriteStartElement("FinInstnId")

                                            'BICFI
                                            If Not vb_Utils.EmptyString(oPayment.BANK_SWIFTCode) Then
                                                oWriter.WriteStartElement("BIC")
                                                oWriter.WriteString(oPayment.BANK_SWIFTCode)
                                                oWriter.WriteEndElement()
                                            End If

                                            'CTRY and THE REST BELOW, NO BIC
                                            If Not vb_Utils.EmptyString(oPayment.BANK_Name) Then
                                                oWriter.WriteStartElement("Nm")
                                                oWriter.WriteString(oPayment.BANK_Name)
                                                oWriter.WriteEndElement()
                                            End If

                                            oWriter.WriteStartElement("PstlAdr")
                                            If Not vb_Utils.EmptyString(oPayment.BANK_Adr1) Then
                                                oWriter.WriteStartElement("AdrLine")
                                                oWriter.WriteString(oPayment.BANK_Adr1)
                                                oWriter.WriteEndElement()
                                            End If
                                            If Not vb_Utils.EmptyString(oPayment.BANK_Adr2) Then
                                                oWriter.WriteStartElement("AdrLine")
                                                oWriter.WriteString(oPayment.BANK_Adr2)
                                                oWriter.WriteEndElement()
                                            End If
                                            If Not vb_Utils.EmptyString(oPayment.BANK_Adr3) Then
                                                oWriter.WriteStartElement("AdrLine")
                                                oWriter.WriteString(oPayment.BANK_Adr3)
                                                oWriter.WriteEndElement()
                                            End If
                                            If Not vb_Utils.EmptyString(oPayment.BANK_CountryCode) Then
                                                oWriter.WriteStartElement("Ctry")
                                                oWriter.WriteString(oPayment.BANK_CountryCode)
                                                oWriter.WriteEndElement()
                                            End If

                                            oWriter.WriteEndElement() 'PstlAdr

                                            oWriter.WriteEndElement() 'FinInstnId
                                            oWriter.WriteEndElement() 'DbtrAgt
                                            oWriter.WriteEndElement() 'RltdAgt
                                        End If

                                        'Ref. RemittanceInformation / Strd/CreditorReferenceInformation/Ref)
                                        bIncludeOCRInfo = True
                                        ' OCR and autogiro pay codes, and the codes 610, 629 and
                                        ' 801, get structured remittance per invoice; every other
                                        ' payment gets its free-text lines as unstructured
                                        ' remittance.
                                        If vb_Utils.IsOCR(oPayment.PayCode) Or vb_Utils.IsAutogiro(oPayment.PayCode) Or oPayment.PayCode = "610" Or oPayment.PayCode = "629" Or oPayment.PayCode = "801" Then
                                            For Each oInvoice In oPayment.Invoices
                                                ' RmtInf is opened on the first invoice and closed
                                                ' after the loop only if it was opened, so a payment
                                                ' without invoices has no RmtInf. Each invoice gets
                                                ' its own Strd.
                                                If bIncludeOCRInfo Then
                                                    'Since AmtDtls is reported as mandatory on R and S statements (card and interst charge) and optional on T, there seems
                                                    'to be no way to avoid reporting both AmtDtls/InstdAmt and RmtInf/Strd/RfrdDocAmt/RmtdAmt fields. In camt.053 I will however
                                                    'still skip these two when exporting T statements.
                                                    oWriter.WriteStartElement("RmtInf")
                                                    bIncludeOCRInfo = False
                                                End If
                                                oWriter.WriteStartElement("Strd")
                                                ' An invoice with a Unique_Id writes its signed
                                                ' amount as RmtdAmt and the id as a creditor
                                                ' reference of type SCOR. RfrdDocAmt comes before
                                                ' CdtrRefInf.
                                                If Not vb_Utils.EmptyString(oInvoice.Unique_Id) Then
                                                    oWriter.WriteStartElement("RfrdDocAmt")
                                                    oWriter.WriteStartElement("RmtdAmt")
                                                    oWriter.WriteStartAttribute("Ccy")
                                                    oWriter.WriteValue(sCurrNoChg)
                                                    oWriter.WriteEndAttribute()
                                                    oWriter.WriteString(vb_Utils.ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", "."))
                                                    oWriter.WriteEndElement()
                                                    oWriter.WriteEndElement()

                                                    oWriter.WriteStartElement("CdtrRefInf")
                                                    oWriter.WriteStartElement("Tp")
                                                    oWriter.WriteStartElement("CdOrPrtry")
                                                    oWriter.WriteStartElement("Cd")
                                                    oWriter.WriteString("SCOR")
                                                    oWriter.WriteEndElement()
                                                    oWriter.WriteEndElement()
                                                    oWriter.WriteEndElement()
                                                    oWriter.WriteStartElement("Ref")
                                                    oWriter.WriteString(oInvoice.Unique_Id)
                                                    oWriter.WriteEndElement()
                                                    oWriter.WriteEndElement()
                                                Else
                                                    ' Without a Unique_Id, the document number is the
                                                    ' trimmed InvoiceNo or, failing that, the trimmed
                                                    ' CustomerNo. When both are empty only the amount
                                                    ' part is written.
                                                    sTransactionREF = ""
                                                    If Not oInvoice.InvoiceNo Is Nothing Then
                                                        If oInvoice.InvoiceNo.Length > 0 Then
                                                            sTransactionREF = oInvoice.InvoiceNo.Trim
                                                        End If
                                                    End If
                                                    If sTransactionREF = "" Then
                                                        If Not oInvoice.CustomerNo Is Nothing Then
                                                            If oInvoice.CustomerNo.Length > 0 Then
                                                                sTransactionREF = oInvoice.CustomerNo.Trim
                                                            End If
                                                        End If
                                                    End If

                                                    If Not vb_Utils.EmptyString(sTransactionREF) Then
                                                        oWriter.WriteStartElement("RfrdDocInf")
                                                        oWriter.WriteStartElement("Tp")
                                                        oWriter.WriteStartElement("CdOrPrtry")
                                                        oWriter.WriteStartElement("Cd")
                                                        ' The document type follows the invoice sign: from
                                                        ' -0.000001 upwards it is CINV, below that CREN. So
                                                        ' -200 gives CREN here and a CdtNoteAmt of 200
                                                        ' below.
                                                        If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                            oWriter.WriteString("CINV")
                                                        Else
                                                            oWriter.WriteString("CREN")
                                                        End If
                                                        oWriter.WriteEndElement()
                                                        oWriter.WriteEndElement()
                                                        oWriter.WriteEndElement()
                                                        oWriter.WriteStartElement("Nb")
                                                        oWriter.WriteString(sTransactionREF)
                                                        oWriter.WriteEndElement()
                                                        oWriter.WriteEndElement()

                                                    End If

                                                    oWriter.WriteStartElement("RfrdDocAmt")
                                                    If oInvoice.MON_InvoiceAmount > -0.000001 Then
                                                        oWriter.WriteStartElement("RmtdAmt")
                                                    Else
                                                        oWriter.WriteStartElement("CdtNoteAmt")
                                                    End If
                                                    oWriter.WriteStartAttribute("Ccy")
                                                    oWriter.WriteValue(sCurrNoChg)
                                                    oWriter.WriteEndAttribute()
                                                    ' The amount is absolute because the element name,
                                                    ' RmtdAmt or CdtNoteAmt, already carries the
                                                    ' direction.
                                                    oWriter.WriteString(vb_Utils.ConvertFromAmountToString(System.Math.Abs(oInvoice.MON_InvoiceAmount), "", "."))
                                                    oWriter.WriteEndElement()
                                                    oWriter.WriteEndElement()
                                                End If
                                                oWriter.WriteEndElement() 'Strd
                                            Next oInvoice
                                            If Not bIncludeOCRInfo Then
                                                oWriter.WriteEndElement() 'RmtInf
                                            End If
                                        Else
                                            'Free-text - Optional
                                            bIncludeOCRInfo = True
                                            ' RmtInf is opened on the first non-empty free text of
                                            ' any invoice. Each non-empty text becomes one trimmed
                                            ' Ustrd and is not cut to a length, so lines "A", ""
                                            ' and "B" give two Ustrd elements.
                                            For Each oInvoice In oPayment.Invoices
                                                For Each oFreetext In oInvoice.Freetexts
                                                    If bIncludeOCRInfo Then
                                                        If Not vb_Utils.EmptyString(oFreetext.Text) Then
                                                            oWriter.WriteStartElement("RmtInf")
                                                            bIncludeOCRInfo = False
                                                        End If
                                                    End If

                                                    If Not vb_Utils.EmptyString(oFreetext.Text) Then
                                                        oWriter.WriteStartElement("Ustrd")
                                                        oWriter.WriteString(oFreetext.Text.Trim)
                                                        oWriter.WriteEndElement()
                                                    End If
                                                Next oFreetext
                                            Next oInvoice
                                            If Not bIncludeOCRInfo Then
                                                oWriter.WriteEndElement() 'RmtInf
                                            End If
                                        End If

                                        oWriter.WriteEndElement() 'End TxDtls

                                        ' Setting Exported makes later calls with the same format
                                        ' ID skip this payment. It is set only after its details
                                        ' have been written.
                                        oPayment.Exported = True

                                        ' These close NtryDtls and Ntry; the open Ntfctn takes the
                                        ' next entry or is closed later.
                                        oWriter.WriteEndElement() 'End NtryDtls
                                        oWriter.WriteEndElement() 'End Ntry

                                    End If
                                Next oPayment
                            End If
                        Next oBatch
                    End If
                    'We must force an EDI_MessageNo from each BabelFile to avoid duplicates in PelnoVik.
                    '   but, will skip if we have multifiles (we must then assume that we have called from
                    '   GetFilePerRequest
                    If bThisIsVisma Then
                        ' bTransactionOK still holds this BabelFile's scan result, so only
                        ' BabelFiles with no qualifying payment lose their EDI_MessageNo.
                        If Not bTransactionOK Then
                            'BB Export process. Make sure that the step that puts different BabelFiles i to different
                            '  files does not reset the MessageNo.
                            oBabel.EDI_MessageNo = ""
                        End If
                    End If

                Next oBabel

                If bPaymentsExported Then

                    ' Closes the last Ntfctn that is still open. BkToCstmrDbtCdtNtfctn and
                    ' Document are DOM nodes and were never opened through the writer.
                    oWriter.WriteEndElement()  'End Ntfctn

                End If

                ' Closing the writer finishes its output into the DOM; this must happen before the
                ' attributes are set and OuterXml is read.
                oWriter.Close()
            End Using

            ' set a few parameters to make it validate against XSD, MUST be in this order!
            If bPaymentsExported Then
                ' One bank value gets the Swiss namespace; every other bank gets the ISO
                ' camt.054.001.02 namespace. The attributes are set only when something was
                ' exported.
                If eBank = BabelFiles.Bank.UBS_Bank_Switzerland Then
                    sXmlns = "http://www.six-interbank-clearing.com/de/camt.054.001.02.ch.02.xsd"
                Else
                    sXmlns = "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02"
                End If
                sXmlnsXsi = "http://www.w3.org/2001/XMLSchema-instance"
                oAppNode.SetAttribute("xmlns", sXmlns)
                oAppNode.SetAttribute("xmlns:xsi", sXmlnsXsi)
                ' schemaLocation is added in the XML Schema instance namespace for every bank
                ' except one, which gets only the xmlns attributes.
                If eBank <> BabelFiles.Bank.Swedbank Then
                    If eBank = BabelFiles.Bank.UBS_Bank_Switzerland Then
                        oAppNode.SetAttribute("schemaLocation", sXmlnsXsi, "http://www.six-interbank-clearing.com/de/camt.054.001.02.ch.02.xsd  camt.054.001.02.ch.02.xsd")
                    Else
                        oAppNode.SetAttribute("schemaLocation", sXmlnsXsi, "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02 camt.054.001.02.xsd")
                    End If
                End If
            End If

            'Clean up
            oNtfctnNode = Nothing
            oGrpHdrNode = Nothing
            oNtryNode = Nothing
            BkToCstmrDbtCdtNtfctnNode = Nothing
            oAppNode = Nothing
            oXMLDeclaration = Nothing
            oNodeList = Nothing

            ' The whole document is written in one call, overwriting any existing file.
            ' StreamWriter's default UTF-8 encoding matches the encoding in the declaration.
            Using sw As New System.IO.StreamWriter(sFILE_Name)
                sw.Write(oXmldoc.OuterXml)
                sw.Close()
            End Using

            'Clean up
            oXmldoc = Nothing

            ' When nothing was exported, the file written above is deleted again, forced, so an
            ' empty run leaves no output file.
            If Not bPaymentsExported Then
                oFilesystem = New Scripting.FileSystemObject
                oFilesystem.DeleteFile(sFILE_Name, True)

            Else

                'Validate the export
                oFilesystem = New Scripting.FileSystemObject
                ' Schema validation runs only in runtime mode and only when camt.054.001.02.xsd is
                ' in the application folder, always with the ISO namespace. Its results arrive in
                ' the module-level flags and aValidationError.
                If vb_Utils.RunTime() Then
                    If oFilesystem.FileExists(My.Application.Info.DirectoryPath & "\camt.054.001.02.xsd") Then
                        Call XMLValidate(My.Application.Info.DirectoryPath & "\camt.054.001.02.xsd", "urn:iso:std:iso:20022:tech:xsd:camt.054.001.02", sFILE_Name, False, Nothing)
                    End If
                End If

                ' If errors, raise an error
                If bValidationErrorExists Then
                    ' Validation errors and warnings both throw only when the client level is
                    ' above NoControl or when not in runtime mode. Both gather their text from
                    ' aValidationError, and the file already written stays on disk.
                    If eClientControlLevel > BabelFiles.ControlLevel.NoControl Or Not vb_Utils.RunTime() Then
                        For Each sLocalEntityValue In aValidationError
                            sStrErr = sStrErr & sLocalEntityValue & vbNewLine
                        Next sLocalEntityValue
                        Throw New System.Exception(LRS(35074, sStrErr, sFILE_Name, Nothing))
                    End If
                ElseIf bValidationWarningExists Then
                    If eClientControlLevel > BabelFiles.ControlLevel.NoControl Or Not vb_Utils.RunTime() Then
                        For Each sLocalEntityValue In aValidationError
                            sStrErr = sStrErr & sLocalEntityValue & vbNewLine
                        Next sLocalEntityValue
                        Throw New System.Exception(LRS(35074, sStrErr, sFILE_Name, Nothing))
                    End If
                End If
            End If
        Catch ex As System.Exception
            ' Every failure is wrapped with the function name, the original message and inner
            ' exception, the payment that was current when it happened, and the file name.
            Throw New Payment.PaymentException("Function: WriteISO_Camt_054_001_02" & vbNewLine & ex.Message, ex, oPayment, "", sFILE_Name)
        Finally
            ' Releases the references in every case; it does not close or delete the file.
            If Not oFilesystem Is Nothing Then
                oFilesystem = Nothing
            End If
            If Not oNtfctnNode Is Nothing Then
                oNtfctnNode = Nothing
            End If
            If Not oGrpHdrNode Is Nothing Then
                oGrpHdrNode = Nothing
            End If
            If Not oNtryNode Is Nothing Then
                oNtryNode = Nothing
            End If
            If Not oAppNode Is Nothing Then
                oAppNode = Nothing
            End If
            If Not BkToCstmrDbtCdtNtfctnNode Is Nothing Then
                BkToCstmrDbtCdtNtfctnNode = Nothing
            End If
            If Not oXMLDeclaration Is Nothing Then
                oXMLDeclaration = Nothing
            End If
            If Not oXmldoc Is Nothing Then
                oXmldoc = Nothing
            End If
            If Not oFilesystem Is Nothing Then
                oFilesystem = Nothing
            End If

        End Try

        ' Reached only when no exception was thrown, so the result is always True.
        WriteISO_CAMT_054_001_02_Old = True

    End Function

End Module
