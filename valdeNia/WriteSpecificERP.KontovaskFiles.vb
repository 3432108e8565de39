' Writes account-verification export files from a BabelFiles tree of files, batches and payments,
' with one XML writer and one fixed-width text writer. Both walk files, then batches, then
' payments, and use the same filter. When bMultiFiles is False every payment qualifies. Otherwise
' a payment qualifies if its I_Account equals sI_Account or sI_Account is empty, and, when the
' payment has a VB_ClientNo, that number equals sClientNo. Every payment written is flagged
' Exported, and any failure is rethrown as a Payment.PaymentException carrying the output
' filename. Option Compare Text makes all these string comparisons case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math

Imports valdeNia.BabelFiles
Imports Scripting

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Builds one XML document in memory and saves it to sFilenameOut only if at least one payment
    ''' was written. The root element and the per-payment content depend on eTypeOfFile. The header
    ''' (MsgId, CreDtTm, Fr, To) and the FinInstn block are filled once, from the setup found
    ''' through the first qualifying payment. Each qualifying payment then adds one Vrfctn element,
    ''' and NbOfEntTot is appended last. Returns True when no exception occurs, including when
    ''' nothing matched and no file was saved.
    ''' </summary>
    Public Function WriteKAR_Kontovask_Nets(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFileSetup_ID As Integer, ByRef sI_Account As String, ByRef sClientNo As String, ByRef eTypeOfFile As BabelFiles.FileType) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oFreetext As Freetext
        Dim oInvoice As Invoice
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account

        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim bExportoInvoice As Boolean

        Dim sLine As String
        Dim nCheckSum As Double
        Dim sLastCheckSum As String
        Dim sImporterID As String = String.Empty
        Dim sTmp As String

        ' These setup values come from the first account in the matching file setup whose
        ' ConvertedAccount equals the importer id. They stay empty if no account matches, and then
        ' the Fr and To ids fall back to fixed literals and MmbId is written empty.
        Dim sContractNo As String = String.Empty
        Dim sAvtaleID As String = String.Empty
        Dim sSWIFTAdr As String = String.Empty
        Dim sGLAccount As String = String.Empty
        ' Set True on the first matching account so the Exit For cascade can leave the account,
        ' client and file setup loops. It is never reset, but the lookup only runs once anyway.
        Dim bUsesSameBankAccount As Boolean = False

        Dim oXMLDocument As New MSXML2.DOMDocument40Class
        Dim oXMLProcessingInstruction As MSXML2.IXMLDOMProcessingInstruction
        Dim oXMLElementRoot As MSXML2.IXMLDOMElement
        Dim oXMLElement As MSXML2.IXMLDOMElement
        Dim oXMLElementGrpHdr As MSXML2.IXMLDOMElement
        Dim oXMLElementFrom As MSXML2.IXMLDOMElement
        Dim oXMLElementOwner As MSXML2.IXMLDOMElement
        Dim oXMLElementAcct As MSXML2.IXMLDOMElement
        Dim oXMLElementPtyAndAcctId As MSXML2.IXMLDOMElement
        Dim oXMLElementVrfctn As MSXML2.IXMLDOMElement
        Dim bNewFile As Boolean
        ' Counts the Vrfctn elements written. It becomes the NbOfEntTot value and also decides
        ' whether the document is saved at all.
        Dim nNoOfTransactions As Double = 0
        ' Guards the header block so that MsgId, CreDtTm, Fr, To and FinInstn are created exactly
        ' once, for the first payment exported across all files.
        Dim bCreatedFromNodes As Boolean = False
        ' Refreshed for every exported payment, so an exception message describes the payment
        ' being processed when the failure happened.
        Dim sMyErrorString As String = String.Empty

        Try

            bNewFile = False
            nNoOfTransactions = 0

            oXMLDocument.preserveWhiteSpace = True
            oXMLDocument.async = False
            ' Picks the root name by file type. Only the owner variant later adds a CustomerId to
            ' each Vrfctn, while the payment variant writes the account id alone.
            If eTypeOfFile = FileType.KAR_kontovask_Nets_AccountOwner Then
                oXMLElementRoot = oXMLDocument.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "KARVerifyAccountOwnerV01", "")
            ElseIf eTypeOfFile = FileType.KAR_kontovask_Nets_AccountPayment Then
                oXMLElementRoot = oXMLDocument.createNode(MSXML2.tagDOMNodeType.NODE_ELEMENT, "KARVerifyAccountPaymentV01", "")
            End If
            ' After this the root is reached through documentElement, which is why the local
            ' reference can be cleared on the next lines.
            oXMLDocument.documentElement = oXMLElementRoot
            oXMLDocument.documentElement.setAttribute("xmlns:ns", "http://www.w3.org/2001/XMLSchema")
            oXMLElementRoot = Nothing
            ' The declaration is inserted before childNodes.Item(0), which is the root, so
            ' afterwards the root sits at childNodes.Item(1). The save check at the end relies on
            ' that index.
            oXMLProcessingInstruction = oXMLDocument.createProcessingInstruction("xml", " version='1.0' encoding='UTF-8'")
            oXMLDocument.insertBefore(oXMLProcessingInstruction, oXMLDocument.childNodes.Item(0))

            ' Create GrpHdr
            oXMLElement = oXMLDocument.createElement("GrpHdr")
            ' GrpHdr is appended first so that it precedes FinInstn and every Vrfctn in document
            ' order. Its children are only added once a qualifying payment is found.
            oXMLDocument.documentElement.appendChild(oXMLElement)
            oXMLElementGrpHdr = oXMLElement

            ' Neste sjekk om det finnes noen transer for riktig kunde, og sett importist/exportist ut i fra oppsettet
            ' må være det samme for alle oppdrag!
            For Each oFile In oBabelFiles
                bExportoBatch = False
                For Each oBatch In oFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Without multi-file splitting, any payment at all is enough to select the
                        ' file.
                        If bMultiFiles = False Then
                            bExportoBatch = True
                            Exit For
                        Else
                            ' Or evaluates both sides, and an empty sI_Account acts as a wildcard.
                            ' Example: sI_Account empty, payment client "A1", sClientNo "B2" gives
                            ' no match. The same payment with an empty client number matches
                            ' whatever sClientNo is.
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                ' 01.10.2020 changed to include - must be combo of I_Account and ClientNo!
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBatch = True
                                        Exit For
                                    End If
                                Else
                                    bExportoBatch = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next oPayment
                    ' Leaves the batch loop as soon as one matching payment is found, since one
                    ' match is enough to include the file.
                    If bExportoBatch = True Then Exit For
                Next oBatch

                If bExportoBatch Then
                    For Each oBatch In oFile.Batches
                        ' Second pass: a batch is processed if any of its payments qualifies, so
                        ' each batch is re-checked independently.
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments
                            If bMultiFiles = False Then
                                bExportoBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    ' 01.10.2020 changed to include - must be combo of I_Account and ClientNo!
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatch = True
                                        End If
                                    Else
                                        bExportoBatch = True
                                    End If
                                End If
                            End If
                        Next oPayment
                        If bExportoBatch = True Then

                            For Each oPayment In oBatch.Payments

                                ' The same test is repeated per payment because a selected batch
                                ' can still hold payments for other accounts or clients, and these
                                ' must be left out.
                                bExportoPayment = False
                                If bMultiFiles = False Then
                                    bExportoPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        ' 01.10.2020 changed to include - must be combo of I_Account and ClientNo!
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        Else
                                            bExportoPayment = True
                                        End If
                                    End If
                                End If


                                If bExportoPayment = True Then

                                    ' Captured before any XML work so that a failure further down
                                    ' reports this payment's details.
                                    sMyErrorString = CreateStandardErrorText(oPayment, Nothing)

                                    ' Finn avtalenr - benytt første vi finner
                                    If bCreatedFromNodes = False Then
                                        ' The importer id is resolved from the profile of the
                                        ' first qualifying payment only. Later payments reuse the
                                        ' header built from it.
                                        sImporterID = FindDebitAccountInSetup(oPayment.VB_Profile, iFileSetup_ID, "WriteKAR_Kontovask_Nets", False)

                                        ' get ContractNo (avtaleno) from pelnovik setup
                                        For Each oFilesetup In oFile.VB_Profile.FileSetups
                                            If oFilesetup.FileSetup_ID = iFileSetup_ID Then
                                                For Each oClient In oFilesetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If sImporterID = oaccount.ConvertedAccount Then
                                                            sContractNo = oaccount.ContractNo.Trim
                                                            sAvtaleID = oaccount.AvtaleGiroID.Trim
                                                            sSWIFTAdr = oaccount.SWIFTAddress.Trim
                                                            sGLAccount = oaccount.GLAccount.Trim
                                                            bUsesSameBankAccount = True
                                                            Exit For
                                                        End If
                                                    Next
                                                    If bUsesSameBankAccount Then
                                                        Exit For
                                                    End If
                                                Next
                                                If bUsesSameBankAccount Then
                                                    Exit For
                                                End If
                                            End If
                                        Next

                                        ' <MsgId>Name or ident of senders system or transaction type menu</MsgId>
                                        oXMLElement = oXMLDocument.createElement("MsgId")
                                        ' Contract and importer id joined by a semicolon. Example:
                                        ' "C1" and "9999" give "C1;9999", and an empty contract
                                        ' gives ";9999".
                                        oXMLElement.nodeTypedValue = sContractNo & ";" & sImporterID
                                        oXMLElementGrpHdr.appendChild(oXMLElement)

                                        ' <CreDtTm>2018-01-01T12:30:00.555</CreDtTm>
                                        oXMLElement = oXMLDocument.createElement("CreDtTm")
                                        sTmp = ""
                                        ' Now is formatted into a date part and a time part with
                                        ' milliseconds, joined by "T", giving the form
                                        ' yyyy-MM-ddTHH:mm:ss.fff.
                                        sTmp = Format(Now, "yyyy-MM-dd")
                                        sTmp = sTmp & "T"
                                        sTmp = sTmp & Format(Now, "HH:mm:ss.fff")
                                        oXMLElement.nodeTypedValue = sTmp
                                        oXMLElementGrpHdr.appendChild(oXMLElement)


                                        oXMLElement = oXMLDocument.createElement("Fr")
                                        oXMLElementGrpHdr.appendChild(oXMLElement)

                                        ' Set missing 080 for Initiating party
                                        oXMLElementFrom = oXMLElement
                                        oXMLElement = oXMLDocument.createElement("Othr")
                                        oXMLElementFrom.appendChild(oXMLElement)
                                        oXMLElementFrom = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("Id")
                                        ' The SWIFT address from the matched account is used when
                                        ' present. Otherwise the fixed value is written.
                                        If EmptyString(sSWIFTAdr) Then
                                            oXMLElement.nodeTypedValue = "080"
                                        Else
                                            oXMLElement.nodeTypedValue = sSWIFTAdr
                                        End If
                                        oXMLElementFrom.appendChild(oXMLElement)

                                        oXMLElement = oXMLDocument.createElement("SchmeNm")
                                        oXMLElementFrom.appendChild(oXMLElement)
                                        oXMLElementFrom = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("Prtry")
                                        oXMLElement.nodeTypedValue = "BSK"
                                        oXMLElementFrom.appendChild(oXMLElement)

                                        ' The To block has the same shape as Fr, but its Id is
                                        ' taken from the GL account, with its own fixed fallback.
                                        oXMLElement = oXMLDocument.createElement("To")
                                        oXMLElementGrpHdr.appendChild(oXMLElement)
                                        oXMLElementFrom = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("Othr")
                                        oXMLElementFrom.appendChild(oXMLElement)
                                        oXMLElementFrom = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("Id")
                                        If EmptyString(sGLAccount) Then
                                            oXMLElement.nodeTypedValue = "015"
                                        Else
                                            oXMLElement.nodeTypedValue = sGLAccount
                                        End If
                                        oXMLElementFrom.appendChild(oXMLElement)

                                        oXMLElement = oXMLDocument.createElement("SchmeNm")
                                        oXMLElementFrom.appendChild(oXMLElement)
                                        oXMLElementFrom = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("Prtry")
                                        oXMLElement.nodeTypedValue = "BSK"
                                        oXMLElementFrom.appendChild(oXMLElement)

                                        ' FinInstn is appended to the root, not to GrpHdr. Because
                                        ' this runs before the first Vrfctn is added, it sits
                                        ' between the header and all verifications.
                                        oXMLElement = oXMLDocument.createElement("FinInstn")
                                        oXMLDocument.documentElement.appendChild(oXMLElement)
                                        oXMLElementFrom = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("FinInstnId")
                                        oXMLElementFrom.appendChild(oXMLElement)
                                        oXMLElementFrom = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("ClrSysMmbId")
                                        oXMLElementFrom.appendChild(oXMLElement)
                                        ' ClrSysMmbId is kept in its own variable so that ClrSysId
                                        ' and MmbId become siblings under it, while the cursor
                                        ' variable moves down into ClrSysId.
                                        oXMLElementOwner = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("ClrSysId")
                                        oXMLElementOwner.appendChild(oXMLElement)
                                        oXMLElementFrom = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("Prtry")
                                        oXMLElement.nodeTypedValue = "NICS"
                                        oXMLElementFrom.appendChild(oXMLElement)

                                        oXMLElement = oXMLDocument.createElement("MmbId")
                                        oXMLElement.nodeTypedValue = sAvtaleID
                                        oXMLElementOwner.appendChild(oXMLElement)

                                        ' From here on, payments skip the setup lookup and header
                                        ' creation and only add their own Vrfctn.
                                        bCreatedFromNodes = True
                                    End If

                                    ' Create Verification
                                    oXMLElement = oXMLDocument.createElement("Vrfctn")
                                    oXMLDocument.documentElement.appendChild(oXMLElement)
                                    oXMLElementFrom = oXMLElement


                                    oXMLElement = oXMLDocument.createElement("PtyAndAcctId")
                                    oXMLElementFrom.appendChild(oXMLElement)
                                    oXMLElementPtyAndAcctId = oXMLElement

                                    oXMLElement = oXMLDocument.createElement("Acct")
                                    oXMLElementPtyAndAcctId.appendChild(oXMLElement)
                                    oXMLElementFrom = oXMLElement

                                    oXMLElement = oXMLDocument.createElement("Id")
                                    ' The account number is left-padded with zeros to 11
                                    ' positions. For example, "1234567890" becomes "01234567890".
                                    oXMLElement.nodeTypedValue = PadLeft(oPayment.E_Account.Trim, 11, "0")
                                    oXMLElementFrom.appendChild(oXMLElement)

                                    ' Only the owner-verification type identifies the customer. It
                                    ' adds the payment's organisation number, zero-padded to 11,
                                    ' under the scheme name "CustomerNumber".
                                    If eTypeOfFile = FileType.KAR_kontovask_Nets_AccountOwner Then

                                        oXMLElement = oXMLDocument.createElement("CustomerId")
                                        oXMLElementPtyAndAcctId.appendChild(oXMLElement)
                                        oXMLElementFrom = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("Id")
                                        oXMLElement.nodeTypedValue = PadLeft(oPayment.e_OrgNo.Trim, 11, "0")
                                        oXMLElementFrom.appendChild(oXMLElement)

                                        oXMLElement = oXMLDocument.createElement("SchmeNm")
                                        oXMLElementFrom.appendChild(oXMLElement)
                                        oXMLElementFrom = oXMLElement

                                        oXMLElement = oXMLDocument.createElement("Prtry")
                                        oXMLElement.nodeTypedValue = "CustomerNumber"
                                        oXMLElementFrom.appendChild(oXMLElement)

                                    End If

                                    ' The flag is set as soon as the element is built, before the
                                    ' document is saved.
                                    oPayment.Exported = True

                                    ' One is added per Vrfctn, so the total written to NbOfEntTot
                                    ' equals the number of verification elements.
                                    nNoOfTransactions = nNoOfTransactions + 1

                                End If ' If bExportoPayment = True Then

                            Next
                        End If
                    Next
                End If

            Next

            ' Item(1) is the root because the declaration sits at index 0. The root always holds
            ' GrpHdr, so in practice the count decides whether anything is saved. When it is zero
            ' no file is written, yet the function still returns True.
            If oXMLDocument.childNodes.Item(1).hasChildNodes = True AndAlso nNoOfTransactions > 0 Then

                ' NbOfEntTot
                oXMLElement = oXMLDocument.createElement("NbOfEntTot")
                ' Appended after the last Vrfctn, so the total closes the document.
                oXMLElement.nodeTypedValue = nNoOfTransactions.ToString
                oXMLDocument.documentElement.appendChild(oXMLElement)

                ' Writes the whole document to sFilenameOut in one call.
                oXMLDocument.save(sFilenameOut)
                ' 08.10.2018 prepare for multifiles
                oXMLDocument = Nothing
                oXMLDocument = New MSXML2.DOMDocument40Class
                oXMLDocument.async = False

            End If

        Catch ex As System.Exception

            ' The message combines the function name, the original message and the last payment's
            ' error text. The last payment iterated is also passed, and it is Nothing if the
            ' failure came before any payment was read.
            Throw New Payment.PaymentException("Function: WriteKAR_Kontovask_Nets" & vbCrLf & ex.Message & vbCrLf & vbCrLf & sMyErrorString, ex, oPayment, "", sFilenameOut)

        Finally

            ' Releases the COM references whether or not an exception occurred.
            If Not oXMLDocument Is Nothing Then
                oXMLDocument = Nothing
            End If
            If Not oXMLProcessingInstruction Is Nothing Then
                oXMLProcessingInstruction = Nothing
            End If
            If Not oXMLElementRoot Is Nothing Then
                oXMLElementRoot = Nothing
            End If
            If Not oXMLElementVrfctn Is Nothing Then
                oXMLElementVrfctn = Nothing
            End If
            If Not oXMLElementGrpHdr Is Nothing Then
                oXMLElementGrpHdr = Nothing
            End If
            If Not oXMLElementOwner Is Nothing Then
                oXMLElementOwner = Nothing
            End If
            If Not oXMLElementPtyAndAcctId Is Nothing Then
                oXMLElementPtyAndAcctId = Nothing
            End If
            If Not oXMLElementFrom Is Nothing Then
                oXMLElementFrom = Nothing
            End If
            If Not oXMLElement Is Nothing Then
                oXMLElement = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Only reached without an exception, because every failure is rethrown from the Catch
        ' block.
        Return True

    End Function
    ''' <summary>
    ''' Appends one fixed-width text line per qualifying payment to sFilenameOut, creating the file
    ''' if needed. It uses the same file, batch and payment filter as the XML writer. Lines
    ''' accumulate across calls because the file is opened for appending, never truncated. Returns
    ''' True unless an exception is rethrown.
    ''' </summary>
    Public Function WriteValrobex_Kontovask(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFileSetup_ID As Integer, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oFreetext As Freetext
        Dim oInvoice As Invoice
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim oTS As Scripting.TextStream

        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim bExportoInvoice As Boolean

        Dim sLine As String = String.Empty
        Dim nCheckSum As Double
        Dim sLastCheckSum As String
        Dim sImporterID As String
        Dim sNewSenderID As String
        Dim sTmp As String

        Dim sSetNo As String = String.Empty ' 54 char - trimmet eller padded med space!
        Dim sFreetext, sTmpFreetext As String
        Dim bUsesSameBankAccount As Boolean = False


        Dim bNewFile As Boolean
        Dim nNoOfTransactions As Double = 0
        Dim bCreatedFromNodes As Boolean = False

        Try

            bNewFile = False

            oFs = New Scripting.FileSystemObject

            ' Opened for appending, with create set to True, in non-Unicode mode. Earlier content
            ' in the file is kept, and each call adds its lines after it.
            oTS = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)


            ' Neste sjekk om det finnes noen transer for riktig kunde, og sett importist/exportist ut i fra oppsettet
            ' må være det samme for alle oppdrag!
            For Each oFile In oBabelFiles
                ' First pass per file: the file is processed only if at least one payment
                ' qualifies under the shared filter.
                bExportoBatch = False
                For Each oBatch In oFile.Batches
                    For Each oPayment In oBatch.Payments
                        If bMultiFiles = False Then
                            bExportoBatch = True
                            Exit For
                        Else
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                ' 01.10.2020 changed to include - must be combo of I_Account and ClientNo!
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBatch = True
                                        Exit For
                                    End If
                                Else
                                    bExportoBatch = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next oPayment
                    If bExportoBatch = True Then Exit For
                Next oBatch

                If bExportoBatch Then
                    For Each oBatch In oFile.Batches
                        ' Per batch, the flag is reset and set again if any payment in that batch
                        ' qualifies.
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments
                            If bMultiFiles = False Then
                                bExportoBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    ' 01.10.2020 changed to include - must be combo of I_Account and ClientNo!
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatch = True
                                        End If
                                    Else
                                        bExportoBatch = True
                                    End If
                                End If
                            End If
                        Next oPayment
                        If bExportoBatch = True Then

                            For Each oPayment In oBatch.Payments

                                ' Per payment the filter is applied once more, so a selected batch
                                ' still writes only the matching payments.
                                bExportoPayment = False
                                If bMultiFiles = False Then
                                    bExportoPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        ' 01.10.2020 changed to include - must be combo of I_Account and ClientNo!
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        Else
                                            bExportoPayment = True
                                        End If
                                    End If
                                End If


                                If bExportoPayment = True Then

                                    sLine = String.Empty
                                    ' Every line starts with 10 blank positions before the date
                                    ' field.
                                    sLine = Space(10)
                                    'Date of examination
                                    sTmp = String.Empty
                                    ' A production date of exactly 8 characters is read as year,
                                    ' month and day. Positions 0-3, 4-5 and 6-7 are rearranged
                                    ' into day.month.year with dots, 10 characters in total. Any
                                    ' other length writes 10 spaces, so the later columns keep
                                    ' their positions.
                                    sTmp = oFile.DATE_Production
                                    If sTmp.Length = 8 Then ' 30.06.2022 - kan være begge formatene
                                        sLine = sLine & sTmp.Substring(6, 2) & "." & sTmp.Substring(4, 2) & "." & sTmp.Substring(0, 4)
                                    Else
                                        sLine = sLine & Space(10)
                                    End If

                                    ' Set orgnumber
                                    sLine = sLine & PadRight(oPayment.e_OrgNo.Trim, 15, " ")

                                    ' acctNo
                                    sLine = sLine & PadRight(oPayment.E_Account.Trim, 11, " ")

                                    ' Debitor ID. Renter preset
                                    sLine = sLine & PadRight(oPayment.REF_Bank1.Trim, 11, " ")

                                    ' Statuskode. 0 = Landeskode. For eksempel 20 for Tyskland. Kan sende kun kundens landskode
                                    ' 2 (0) = kundetype - privat eller bedrift, 00 for privat, 20 for bedrift
                                    ' 3 (-) = kunde status - svart eller hvit, 0 = null for hvit (OK), andre tall angir teknisk årsak til sort status
                                    ' (da vil årsaken stå foran frilinjene)
                                    sLine = sLine & PadLeft(oPayment.StatusCode.Trim, 2, "0")

                                    ' The statement text is followed by every free text of every
                                    ' invoice, each joined with one space and trimmed after each
                                    ' invoice. Example: an empty statement and free texts "A" and
                                    ' "B" give "A B".
                                    sTmp = oPayment.Text_E_Statement.Trim
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreetext In oInvoice.Freetexts
                                            sTmp = sTmp & " " & oFreetext.Text.Trim
                                        Next
                                        sTmp = sTmp.Trim
                                    Next

                                    ' Freetext
                                    sLine = sLine & PadRight(sTmp, 40, " ")

                                    ' Fill first 8 pos with space - reserved for Additional codes
                                    sLine = sLine & Space(8)
                                    ' Fill last 5 pos with space - reserved for future use
                                    sLine = sLine & Space(5)

                                    ' One line is written per exported payment, so the file gains
                                    ' exactly as many lines as payments flagged below.
                                    oTS.WriteLine(sLine)

                                    oPayment.Exported = True

                                End If
                            Next
                        End If
                    Next

                End If

            Next


        Catch ex As System.Exception

            ' The original exception is wrapped together with the last payment iterated and the
            ' output filename.
            Throw New Payment.PaymentException("Function: WriteValrobex_Kontovask" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' The stream is closed even when an exception occurs, so the lines written before the
            ' failure stay in the file.
            If Not oTS Is Nothing Then
                oTS.Close()
                oTS = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Only reached without an exception. A call with no qualifying payments still returns
        ' True, having written no lines.
        Return True

    End Function

End Module
