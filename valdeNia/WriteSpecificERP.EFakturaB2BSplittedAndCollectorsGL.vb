' Splits each incoming B2B e-invoice XML interchange into one XML file per client, gathers the
' invoices no client claims into an error file, and builds semicolon-delimited, space-padded
' ledger lines for bank and posting records. The split first collects a client table from every
' file setup. Then, for each input file, it checks the interchange id for a repeat import and, for
' each client, copies the source envelope into a new document and appends each invoice whose
' delivery Address3 contains that client's company number. Matched invoices are flagged in the
' loaded source document, so the client pass must finish before the error pass reads those flags.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Module WriteSpecificERP
    ''' <summary>
    ''' Returns True unless a duplicate-import prompt was declined or an export path already
    ''' existed. Any other failure is rethrown wrapped in a PaymentException.
    ''' </summary>
    Function Write_eFaktura_b2b_Splitted(ByVal oBabelFiles As BabelFiles, ByVal sFilenameOutInSetup As String, ByVal iFormat_ID As Integer, Optional ByVal bFILE_OverWrite As Boolean = False, Optional ByVal bFILE_WarningIfExists As Boolean = False) As Boolean
        Dim oProfile As Profile
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oBabelFile As BabelFile
        Dim oBatches As Batches
        ' Client table with five rows per column: 0 is ClientNo, 1 the resolved export path, 2 and
        ' 3 counters started at "0", and 4 CompNo. It gets one column per distinct ClientNo.
        Dim sClientArray(,) As String
        Dim oFs As New Scripting.FileSystemObject

        Dim sFilename As String

        Dim bFound As Boolean
        Dim iMatches As Integer
        Dim iClientCounter As Integer
        Dim sErr As String
        Dim sScreenLogFilename As String
        Dim oFile2 As Scripting.TextStream
        Dim bLogFileIsOpen As Boolean = False

        Dim bFikstOK As Boolean
        ' Run state: 1 means continue and -1 means cancelled. It drives both the early loop exits
        ' and the return value.
        Dim iFiksjon As Integer = 1
        Dim sBackupPath As String = ""
        Dim bCreateBackup As Boolean = False
        Dim sTempMessageNoIn As String

        Dim oXMLDoc As XmlDocument
        Dim oExportXMLDoc As XmlDocument
        Dim oXMLDecl As System.Xml.XmlDeclaration
        Dim oXMLNamespaceManager As XmlNamespaceManager
        Dim oXMLNode As XmlNode
        Dim oFileNode As XmlNode
        Dim oFileElement As XmlElement
        Dim oExportFileElement As XmlElement

        Dim oXMLNodesList As XmlNodeList
        ' Counts the invoices appended to the current output document, and is then written into
        ' that document's NumberOfMessages element.
        Dim lbankinnskyt As Long

        Dim sTempClientNumber As String

        '********* START PROCEDURE *************

        Try
            ' Resolved once, before the client table is built, so every client's export path
            ' derives from the same resolved template.
            sFilenameOutInSetup = ReplaceDateTimeStamp(sFilenameOutInSetup, False)

            ' Sjekk først om det skal lages backup
            ' ------------------------------------
            oProfile = oBabelFiles.VB_Profile
            For Each oFilesetup In oProfile.FileSetups
                ' Backup settings come from the file setup whose ID matches the first input file's
                ' setup ID. A blank setup path falls back to the profile-level path.
                If oFilesetup.FileSetup_ID = oBabelFiles.Item(1).VB_FileSetupID Then
                    If oFilesetup.BackupOut Then
                        bCreateBackup = True
                        sBackupPath = oFilesetup.BackupPath
                        If EmptyString(sBackupPath) Then
                            sBackupPath = oProfile.BackupPath
                        End If
                    End If
                End If
            Next oFilesetup

            ' Fill arrays;
            ' ------------
            sErr = "Fyller opp arrayer."
            For Each oFilesetup In oProfile.FileSetups

                ' For each filesetup-in
                If oFilesetup.LogFilename <> "" Then
                    ' Logging needs both a path containing a backslash and the setup's Log flag.
                    ' If several setups qualify, each one closes the previous stream, and the last
                    ' one opened receives all later lines.
                    If InStr(oFilesetup.LogFilename, "\") > 0 And oFilesetup.Log Then
                        ' Create a textstream, and append it afterwards - keep it free;
                        sScreenLogFilename = oFilesetup.LogFilename
                        If InStr(sScreenLogFilename, ".") > 0 Then
                            ' Inserts the suffix before the first dot, so run.txt becomes
                            ' run_CremulSplit.txt. With no dot the suffix is simply appended.
                            sScreenLogFilename = Left(sScreenLogFilename, InStr(sScreenLogFilename, ".") - 1) & "_CremulSplit" & Mid(sScreenLogFilename, InStr(sScreenLogFilename, "."))
                        Else
                            sScreenLogFilename = sScreenLogFilename & "_CremulSplit"
                        End If
                        If Not oFile2 Is Nothing Then oFile2.Close()
                        ' An existing log with that name is deleted, so each run starts a fresh
                        ' file even though it is opened for appending.
                        If oFs.FileExists(sScreenLogFilename) Then oFs.DeleteFile(sScreenLogFilename, False)
                        oFile2 = oFs.OpenTextFile(sScreenLogFilename, Scripting.IOMode.ForAppending, True)
                        bLogFileIsOpen = True
                        oFile2.WriteLine(Now())
                    End If
                End If

                For Each oClient In oFilesetup.Clients
                    ' Clients are gathered across all file setups and the first occurrence of a
                    ' ClientNo wins. A later setup with the same ClientNo but a different CompNo
                    ' does not change the stored CompNo.
                    If Array_IsEmpty(sClientArray) Then
                        ReDim sClientArray(4, 0)
                        sClientArray(0, 0) = oClient.ClientNo ' ClientNo (total)
                        ' The export path for this client comes from ReplaceClientNumbers applied
                        ' to the resolved template with this ClientNo.
                        sClientArray(1, 0) = ReplaceClientNumbers(sFilenameOutInSetup, oClient.ClientNo) ' Filename to export to (total)
                        sClientArray(2, 0) = CStr(0) ' sClientCounter
                        sClientArray(3, 0) = CStr(0) '  sFileCounter
                        sClientArray(4, 0) = oClient.CompNo
                    Else
                        bFound = False
                        For iMatches = 0 To UBound(sClientArray, 2)
                            If sClientArray(0, iMatches) = oClient.ClientNo Then
                                bFound = True
                                Exit For
                            End If
                        Next iMatches

                        If Not bFound Then
                            ' ReDim Preserve can only grow the last dimension, which is why each
                            ' client is stored as a column rather than a row.
                            ReDim Preserve sClientArray(4, UBound(sClientArray, 2) + 1)
                            sClientArray(0, UBound(sClientArray, 2)) = oClient.ClientNo ' ClientNo (total)
                            sClientArray(1, UBound(sClientArray, 2)) = ReplaceClientNumbers(sFilenameOutInSetup, oClient.ClientNo) ' Filename to export to (total)
                            sClientArray(2, UBound(sClientArray, 2)) = CStr(0)
                            sClientArray(3, UBound(sClientArray, 2)) = CStr(0)
                            sClientArray(4, UBound(sClientArray, 2)) = oClient.CompNo
                        End If
                    End If
                Next oClient
            Next oFilesetup

            sErr = "Starter gjennomgang av importfiler."
            If bLogFileIsOpen Then
                oFile2.WriteLine(sErr)
            End If

            ' ****************************
            ' * Main run for each Client *
            ' ****************************
            ' ----Loop through all importfiles----
            For Each oBabelFile In oBabelFiles
                ' Connect a result-textstream to all files
                oBatches = New Batches
                ' Each input file gets a fresh, empty Batches collection. The split writes XML
                ' straight to disk and adds no batches here.
                oBabelFile.Batches = oBatches

                sFilename = oBabelFile.FilenameIn

                ' Check if we already have imported this file
                ' -------------------------------------------
                If oFs.FileExists(sFilename) Then
                    ' BB-XML
                    '
                    ' First make XMLDocument from XML-file
                    ' ------------------------------------
                    oXMLDoc = New XmlDocument
                    ' The whole input is loaded into memory. The root element's own namespace is
                    ' registered under the prefix e2b, so the XPath queries match whatever
                    ' namespace the file declares.
                    oXMLDoc.Load(sFilename)
                    oXMLNamespaceManager = New System.Xml.XmlNamespaceManager(oXMLDoc.NameTable)
                    oXMLNamespaceManager.AddNamespace("e2b", oXMLDoc.DocumentElement.NamespaceURI)

                    ' oXMLNode keeps the source Envelope for the rest of this file; its inner XML
                    ' is copied into every client file and into the error file. Both Envelope and
                    ' InterchangeId must exist, otherwise the null access falls into the Catch and
                    ' the run aborts.
                    oXMLNode = oXMLDoc.SelectSingleNode("//e2b:Interchange/e2b:Envelope", oXMLNamespaceManager)
                    sTempMessageNoIn = oXMLNode.SelectSingleNode("e2b:InterchangeId", oXMLNamespaceManager).InnerText

                    ' The InterchangeId serves as the message number for the repeat-import check.
                    ' A False result means that number was seen before.
                    bFikstOK = CheckForDoubleImport(oBabelFile.VB_Profile.Company_ID, oBabelFile.VB_FileSetupID, sTempMessageNoIn, oBabelFile.BankByCode, oBabelFile.ImportFormat, sFilename, False, False, DateToString(Now))

                    If Not bFikstOK Then
                        ' The prompt defaults to No, so pressing Enter cancels the run. Yes
                        ' continues the import despite the repeat.
                        Select Case MsgBox("En fil med identisk meldingsnummer " & sTempMessageNoIn & " ble importert " & Format(Now(), "Short Date") & ". Importfilnavn: " & sFilename & vbCrLf & vbCrLf & "Vil du allikevel importere filen?", MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "FILEN ER TIDLIGERE IMPORTERT!")
                            Case MsgBoxResult.Yes
                                ' do nothing
                            Case Else
                                iFiksjon = -1 ' cancel
                        End Select

                        If bLogFileIsOpen Then
                            oFile2.WriteLine("*****##### PelnoVik Error: #####*****" & "FILEN ER TIDLIGERE IMPORTERT!")
                            oFile2.WriteLine("En fil med identisk meldingsnummer " & sTempMessageNoIn & " ble importert " & Format(Now(), "Short Date") & ". Importfilnavn: " & sFilename)
                        End If

                        If iFiksjon = -1 Then
                            ' Leaves the file loop at once. The later cancel log line is not
                            ' written and no further input files are processed.
                            Exit For
                        End If
                    End If

                    oXMLNodesList = oXMLDoc.SelectNodes("//e2b:Interchange/e2b:Invoice", oXMLNamespaceManager)
                    ' Str puts a leading space before non-negative numbers, which LTrim removes,
                    ' so 5 invoices give "5".
                    oBabelFile.EDI_MessageNo = LTrim(Str(oXMLNodesList.Count))

                    ' Needs at least one client collected above; with none the array stays unset
                    ' and this bound lookup fails into the Catch. Inside the loop,
                    ' sTempClientNumber holds this client's export file path.
                    For iClientCounter = 0 To sClientArray.GetUpperBound(1)
                        '=====================================================================

                        sTempClientNumber = sClientArray(1, iClientCounter)

                        oExportXMLDoc = New XmlDocument
                        oExportXMLDoc.PreserveWhitespace = True

                        ' make an XML declaration and insert it to the beginning of the document
                        oXMLDecl = oExportXMLDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")

                        ' An existing export file cancels the whole run. Each client's file is
                        ' written before the next client is checked, so two clients resolving to
                        ' the same path make the second one trip this check.
                        If Not oFs.FileExists(sTempClientNumber) Then
                            oExportFileElement = oExportXMLDoc.CreateElement("Interchange")
                            oExportFileElement.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                            oExportFileElement.SetAttribute("xmlns", "http://www.e2b.no/XMLSchema")

                            ' The declaration is inserted while DocumentElement is still Nothing,
                            ' so it becomes the first child, ahead of the root appended next.
                            oExportXMLDoc.InsertBefore(oXMLDecl, oExportXMLDoc.DocumentElement)
                            oExportXMLDoc.AppendChild(oExportFileElement)

                            oFileNode = oExportXMLDoc.CreateElement("Envelope")
                            ' Removing the default-namespace declaration text leaves the copied
                            ' envelope children without a namespace, like the Envelope element
                            ' created here. That lets the NumberOfMessages lookup below use a
                            ' plain XPath with no namespace manager.
                            oFileNode.InnerXml = oXMLNode.InnerXml.Replace(" xmlns=" & Chr(34) & "http://www.e2b.no/XMLSchema" & Chr(34), "")  ' Skrur vekk xmlns, mye raskere enn å bruke Namespaces

                            oExportFileElement.AppendChild(oFileNode)
                        Else
                            MsgBox("En fil med samme eksportnavn " & sTempClientNumber & " finnes allerede. " & vbCrLf & "Fjern denne filen først!", MsgBoxStyle.Critical, "PelnoVik avbrytes!")
                            iFiksjon = -1 ' cancel
                            If bLogFileIsOpen Then
                                oFile2.WriteLine("*****##### PelnoVik Error: #####*****" & "Eksportfilen " & sTempClientNumber & "finnes fra før!")
                            End If
                            ' Leaves only the client loop. The error file below is still built
                            ' from every invoice not yet flagged, and the cancel is acted on after
                            ' that.
                            Exit For
                        End If


                        ' Multiple invoice nodes in B2B;    --> One import --> one export

                        ' *****************************************************
                        Dim sToCompNo As String
                        Dim sTempAddress3 As String
                        '*****************************************************
                        sToCompNo = sClientArray(4, iClientCounter)
                        '=====================================================================
                        lbankinnskyt = 0
                        ' Matching is a case-insensitive substring test, so CompNo 12 also claims
                        ' an invoice whose Address3 reads Dept 123, and one invoice can land in
                        ' several client files. A client with an empty CompNo receives none, and
                        ' invoices without Address3 are never matched.
                        For Each oFileElement In oXMLNodesList
                            ' Export only to selected CompNo
                            oFileNode = oFileElement.SelectSingleNode("e2b:InvoiceHeader/e2b:DeliveryPart/e2b:PostalAddress/e2b:Address3", oXMLNamespaceManager)
                            If Not oFileNode Is Nothing Then
                                sTempAddress3 = oFileElement.SelectSingleNode("e2b:InvoiceHeader/e2b:DeliveryPart/e2b:PostalAddress/e2b:Address3", oXMLNamespaceManager).InnerText
                                ' is this import intended for this export?
                                If sToCompNo <> "" AndAlso InStr(sTempAddress3, sToCompNo, CompareMethod.Text) > 0 Then   ' 2.Match
                                    ' ImportNode deep-copies the invoice into the export document
                                    ' and leaves the source node in place.
                                    oFileNode = oExportXMLDoc.ImportNode(oFileElement, True)
                                    oExportFileElement.AppendChild(oFileNode) ' Flytt hele nodeset til ny fil, Pkt 6 -
                                    oFileNode = oFileElement.SelectSingleNode("e2b:MessageTimestamp", oXMLNamespaceManager)
                                    ' Overwriting MessageTimestamp in the loaded source document
                                    ' is the marker the error pass checks, so each matched invoice
                                    ' must carry that element. Only the in-memory document
                                    ' changes, not the input file.
                                    oFileNode.InnerText = "Exported"
                                    lbankinnskyt = lbankinnskyt + 1
                                End If
                            End If
                        Next


                        ' Expects the copied envelope to contain NumberOfMessages. It is set to
                        ' the number of invoices appended for this client, so a client with no
                        ' matches still gets a file with a count of 0.
                        oFileNode = oExportXMLDoc.SelectSingleNode("//Interchange/Envelope/NumberOfMessages")
                        oFileNode.InnerText = lbankinnskyt.ToString

                        ' *****************************************************
                        ' changed 06.10.2010 - overwrites existing file!
                        ' *****************************************************
                        Using outfile As New IO.StreamWriter(sTempClientNumber)
                            ' StreamWriter creates or overwrites the path and writes UTF-8.
                            ' OuterXml includes the declaration inserted earlier.
                            outfile.Write(oExportXMLDoc.OuterXml)
                            outfile.Close()
                        End Using

                    Next
                    ' ERR file
                    ' ---------
                    ' Delete existing ERR file
                    oExportXMLDoc = New XmlDocument
                    oExportXMLDoc.PreserveWhitespace = True
                    ' make an XML declaration and insert it to the beginning of the document
                    oXMLDecl = oExportXMLDoc.CreateXmlDeclaration("1.0", "UTF-8", "yes")

                    ' The error file path is the input path plus _ERR, with every § replaced by 9;
                    ' for example, in§.xml becomes in9.xml_ERR.
                    sTempClientNumber = oBabelFile.FilenameIn & "_ERR"

                    sTempClientNumber = Replace(sTempClientNumber, "§", "9")
                    ' A leftover error file is removed first, so if every invoice was exported no
                    ' error file remains afterwards.
                    If oFs.FileExists(sTempClientNumber) Then
                        oFs.DeleteFile(sTempClientNumber)
                    End If
                    oExportFileElement = oExportXMLDoc.CreateElement("Interchange")
                    oExportFileElement.SetAttribute("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
                    oExportFileElement.SetAttribute("xmlns", "http://www.e2b.no/XMLSchema")

                    oExportXMLDoc.InsertBefore(oXMLDecl, oExportXMLDoc.DocumentElement)
                    oExportXMLDoc.AppendChild(oExportFileElement)

                    oFileNode = oExportXMLDoc.CreateElement("Envelope")
                    oFileNode.InnerXml = oXMLNode.InnerXml.Replace(" xmlns=" & Chr(34) & "http://www.e2b.no/XMLSchema" & Chr(34), "")  ' Skrur vekk xmlns, mye raskere enn å bruke Namespaces

                    oExportFileElement.AppendChild(oFileNode)

                    lbankinnskyt = 0
                    ' Write all remaining nodes to ERR file;
                    For Each oFileElement In oXMLNodesList
                        ' Export only those who's not allready exported, having MessageTimestamp = "Exported";
                        oFileNode = oFileElement.SelectSingleNode("e2b:MessageTimestamp", oXMLNamespaceManager)
                        ' Each invoice needs MessageTimestamp here as well. Invoices not flagged,
                        ' meaning no client's CompNo matched them, are copied into the error file.
                        If oFileNode.InnerText <> "Exported" Then
                            oFileNode = oExportXMLDoc.ImportNode(oFileElement, True)
                            oExportFileElement.AppendChild(oFileNode) ' Flytt hele nodeset til ny fil, Pkt 6
                            lbankinnskyt = lbankinnskyt + 1
                        End If
                    Next

                    oFileNode = oExportXMLDoc.SelectSingleNode("//Interchange/Envelope/NumberOfMessages")
                    oFileNode.InnerText = lbankinnskyt.ToString
                    ' The error file is written only when at least one invoice went unmatched.
                    If lbankinnskyt > 0 Then
                        Using outfile As New IO.StreamWriter(sTempClientNumber)
                            outfile.Write(oExportXMLDoc.OuterXml)
                            outfile.Close()
                        End Using
                    End If

                    oExportXMLDoc = Nothing

                End If

                ' A cancel caused by the export-path conflict is acted on here, after the error
                ' file is written. Otherwise CheckForDoubleImport is called again with its two
                ' Boolean flags set to True.
                If iFiksjon < 1 Then
                    ' PelnoVik Break-signal;
                    ' ----------------------
                    If bLogFileIsOpen Then
                        oFile2.WriteLine("PelnoVik avbrutt av bruker")
                    End If
                    Exit For
                Else
                    CheckForDoubleImport(oBabelFile.VB_Profile.Company_ID, oBabelFile.VB_FileSetupID, sTempMessageNoIn, oBabelFile.BankByCode, oBabelFile.ImportFormat, sFilename, True, True, DateToString(Now))
                End If
            Next oBabelFile

            If bLogFileIsOpen Then
                oFile2.WriteLine("Ferdig, filer lukket.")
                oFile2.WriteLine(Now())
                oFile2.Close()
                oFile2 = Nothing
            End If

        Catch ex As Exception
            ' Any failure, including a missing XML element, is rethrown as a PaymentException
            ' carrying the function name, the original message and the resolved output template.
            Throw New valdeNia.Payment.PaymentException("Function: Write_eFaktura_b2b_Splitted" & vbCrLf & ex.Message, ex, Nothing, "", sFilenameOutInSetup)
        Finally
            ' Closes the log on both the normal and the error path. After a normal finish oFile2
            ' is already Nothing, so this step does nothing.
            If Not oFile2 Is Nothing Then
                oFile2.Close()
                oFile2 = Nothing
            End If
        End Try

        ' Only the cancel value -1 yields False. A thrown error never reaches this point.
        If iFiksjon > 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Serializes the document, deletes every xmlns and xmlns:prefix attribute with a
    ''' case-insensitive regex, and reparses the text into a new document. Element and attribute
    ''' prefixes themselves are left untouched.
    ''' </summary>
    Private Function stripDocumentNamespace(ByVal oldDom As System.Xml.XmlDocument) As System.Xml.XmlDocument

        Dim newDom As New XmlDocument
        newDom.LoadXml(System.Text.RegularExpressions.Regex.Replace(oldDom.OuterXml, "(xmlns:?[^=]*=[""][^""]*[""])", "", System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline))

        Return newDom

    End Function
    ''' <summary>
    ''' Builds one semicolon-delimited bank line of space-padded fixed-width fields and returns it
    ''' as a string. The last field, 50 spaces, has no trailing delimiter. Record type C marks a
    ''' transfer to collection, and B marks a normal bank line.
    ''' </summary>
    Private Function WriteVismaCollectors_GLBankRecord(ByVal nAmount As Double, ByVal sReference As String, ByVal sVoucherNo As String, ByVal sDateValue As String, ByVal sDatePayment As String, ByVal sAccount As String, ByVal sCurrency As String, ByVal oClient As Client, ByVal sBatchRef As String, Optional ByVal bThisIsTransferToCollection As Boolean = False) As String
        Dim sTxt As String

        ' Visma Collectors uses virtual Lista for this
        If bThisIsTransferToCollection Then
            sTxt = "C;"
        Else
            sTxt = "B;"
        End If
        ' The second field is always a single space.
        sTxt = sTxt & " ;"

        ' Format of side is 80 characters. Added later space filling is not included, since field will be blanks;

        sTxt = sTxt & Space(8) & ";" 'Skipp

        ' An empty division becomes 8 spaces; otherwise the division is padded to 8.
        If Len(oClient.Division) = 0 Then
            sTxt = sTxt & Space(8) & ";" 'Avd
        Else
            sTxt = sTxt & PadRight(oClient.Division, 8, " ") & ";" 'Avd
        End If

        sTxt = sTxt & PadRight(oClient.VoucherType, 10, " ") & ";" 'bilagsart

        ' The voucher number goes through xDelim with a hyphen delimiter and position 1 before
        ' being padded to 20.
        If EmptyString(sVoucherNo) Then
            sTxt = sTxt & PadRight(xDelim(sVoucherNo, "-", 1, "", "", ""), 20, " ") & ";" 'bilagsnr
        Else
            sTxt = sTxt & PadRight(xDelim(sVoucherNo, "-", 1, "", "", ""), 20, " ") & ";" 'bilagsnr
        End If

        Dim sValutadato As String
        sValutadato = ""

        ' The value date prefers sDateValue, then sDatePayment, then today; a date equal to the
        ' literal compared here is passed over. The booking date below uses the opposite
        ' preference, so when only a payment date is set, both columns carry it.
        If sDateValue <> "19900101" Then
            sValutadato = sDateValue
        ElseIf sDatePayment <> "19900101" Then
            sValutadato = sDatePayment
        Else
            sValutadato = DateToString(Now()) ' Dagens dato
        End If

        sTxt = sTxt & sValutadato & ";"
        ' Bokføringsdato
        sValutadato = ""

        If sDatePayment <> "19900101" Then
            sValutadato = sDatePayment
        ElseIf sDateValue <> "19900101" Then
            sValutadato = sDateValue
        Else
            sValutadato = DateToString(Now()) ' Dagens dato
        End If
        sTxt = sTxt & sValutadato & ";"

        ' The account is trimmed and padded to 45. Account description, invoice number and
        ' customer number follow as blank fields of 25, 15 and 9 characters.
        sTxt = sTxt & PadRight(Trim(sAccount), 45, " ") & ";" 'Kontonummer
        sTxt = sTxt & Space(25) & ";" 'Kontobeskrivelse
        sTxt = sTxt & Space(15) & ";"  'Fakturanr
        sTxt = sTxt & Space(9) & ";" 'Kundenummer

        ' The batch reference fills the 30-character transaction id slot, or the slot stays blank.
        If Not EmptyString(sBatchRef) Then
            sTxt = sTxt & PadRight(sBatchRef, 30, " ") & ";" 'Veritransaksjonsid not used, instead the batch.id should be used instead
        Else
            sTxt = sTxt & Space(30) & ";" 'Veritransaksjonsid not used, instead the batch.id should be used instead
        End If

        ' The amount is converted with the current culture, its minus sign removed, and the result
        ' right-aligned in 23 characters. The sign moves to the next field: -150.5 gives 150.5 and
        ' C, while 150.5 gives D. This mapping is the reverse of the ledger record's.
        sTxt = sTxt & PadLeft(Trim(Replace(nAmount, "-", Nothing)), 23, " ") & ";" ' Beløp in NOK, amt. in 3.decimals, alt. i NOK, beløpet i Øre med decimaler
        If nAmount < 0 Then
            sTxt = sTxt & "C" & ";"  ' Transtype ("D" eller "C")
        Else
            sTxt = sTxt & "D" & ";"  ' Transtype ("D" eller "C")
        End If
        ' Any currency code that is not exactly three characters becomes NOK.
        If Len(sCurrency) = 3 Then
            sTxt = sTxt & sCurrency & ";" ' Currency
        Else
            sTxt = sTxt & "NOK" & ";"
        End If
        ' The foreign amount is fixed at 0, right-aligned in 23, and the rate is fixed at
        ' 0.00000000. The transcode and tracking number stay blank.
        sTxt = sTxt & Space(22) & "0;" ' Valutabeløp
        sTxt = sTxt & PadRight("0.00000000", 15, " ") & ";" ' Kurs
        sTxt = sTxt & Space(3) & ";" ' Editable Transcode
        sTxt = sTxt & Space(35) & ";"  ' Sporingsnr; Will be used by VC if avoid duplicate invoices

        ' Semicolons are stripped from the text so it cannot split the record into extra fields.
        sTxt = sTxt & PadRight(Trim(Replace(sReference, ";", Nothing)), 80, " ") & ";"  ' Tekst
        ' Mottakers navn og adresse:
        sTxt = sTxt & Space(50)

        WriteVismaCollectors_GLBankRecord = sTxt

    End Function
    ''' <summary>
    ''' Builds one H-type ledger line with the same leading layout and date fallback as the bank
    ''' line. It differs in splitting the match id into two columns, using the opposite debit/credit
    ''' mapping, formatting a real exchange rate and adding trailing recipient fields.
    ''' </summary>
    Private Function WriteVismaCollectors_GLRecord(ByVal nAmount As Double, ByVal sVoucherType As String, ByVal sDateValue As String, ByVal sDatePayment As String, ByVal sCurrency As String, ByVal nExchRate As Double, ByVal sE_Name As String, ByVal sVoucherNo As String, ByVal sFreetext As String, ByVal sSpecial As String, ByVal sDivision As String, ByVal sAccount As String, ByVal sMatchID As String, ByVal sBatchRef As String, ByVal sI_Account As String, ByVal sE_Account As String) As String
        Dim sTxt As String
        Dim sTmp As String

        ' Format of side is 80 characters. Added later space filling is not included, since field will be blanks;
        sTxt = "H;"
        sTxt = sTxt & " ;"
        sTxt = sTxt & Space(8) & ";" 'Skipp
        If Len(sDivision) = 0 Then
            sTxt = sTxt & Space(8) & ";" 'Avd
        Else
            sTxt = sTxt & PadRight(sDivision, 8, " ") & ";" 'Avd
        End If
        sTxt = sTxt & PadRight(sVoucherType, 10, " ") & ";" 'bilagsart

        ' Unlike the bank line, the voucher number is used exactly as given and padded to 20.
        sTxt = sTxt & PadRight(sVoucherNo, 20, " ") & ";" 'bilagsnr

        Dim sValutadato As String
        sValutadato = "" ' Must be set to blanks - if not 1990.01.01 will be exported
        If sDateValue <> "19900101" Then
            sValutadato = sDateValue
        ElseIf sDatePayment <> "19900101" Then
            sValutadato = sDatePayment
        Else
            sValutadato = DateToString(Now()) ' Dagens dato
        End If
        sTxt = sTxt & sValutadato & ";"
        ' Bokføringsdato
        sValutadato = ""

        If sDatePayment <> "19900101" Then
            sValutadato = sDatePayment
        ElseIf sDateValue <> "19900101" Then
            sValutadato = sDateValue
        Else
            sValutadato = DateToString(Now()) ' Dagens dato
        End If
        sTxt = sTxt & sValutadato & ";"

        sTxt = sTxt & PadRight(sAccount, 45, " ") & ";" 'Kontonummer

        sTxt = sTxt & Space(25) & ";" 'Kontobeskrivelse


        'Match_ID splittes i Versjon og Linje
        If Not EmptyString(sMatchID) Then
            ' All but the last three characters go right-aligned into 15, and the last three into
            ' 9: 12345007 gives 12345 and 007. The id needs at least three characters, since Left
            ' with a negative length raises an error.
            sTxt = sTxt & PadLeft(Left(sMatchID, Len(sMatchID) - 3), 15, " ") & ";" 'Item.Version
            sTxt = sTxt & PadLeft(Right(sMatchID, 3), 9, " ") & ";" 'Item.Linje 3 sifre siste 3 tegn i match_id
        Else
            sTxt = sTxt & Space(15) & ";" 'Item.Version
            sTxt = sTxt & Space(9) & ";" 'Item.Linje
        End If

        If Not EmptyString(sBatchRef) Then
            sTxt = sTxt & PadRight(sBatchRef, 30, " ") & ";" 'Veritransaksjonsid not used, instead the batch.id should be used instead
        Else
            sTxt = sTxt & Space(30) & ";" 'Veritransaksjonsid not used, instead the batch.id should be used instead
        End If


        ' A negative amount is written as D and anything else as C, so -200 gives 200 and D.
        sTxt = sTxt & PadLeft(Trim(Replace(nAmount, "-", "")), 23, " ") & ";" ' Beløp in NOK, amt. in 3.decimals, alt. i NOK, beløpet i Øre med decimaler
        If nAmount < 0 Then
            sTxt = sTxt & "D" & ";"  ' Transtype ("D" eller "C")
        Else
            sTxt = sTxt & "C" & ";"  ' Transtype ("D" eller "C")
        End If

        If sCurrency.Length = 3 Then
            sTxt = sTxt & sCurrency & ";" ' Currency
        Else
            sTxt = sTxt & "NOK" & ";"
        End If
        sTxt = sTxt & PadLeft("0", 23, " ") & ";" ' Valutabeløp
        ' Str always uses a period and puts a leading space before non-negatives, which Trim
        ' removes. The rate is then given eight decimals: 1.5 becomes 1.50000000 and 10 becomes
        ' 10.00000000, before padding to 15.
        sTmp = Replace(Trim(Str(nExchRate)), ",", ".") ' Kurs
        If InStr(1, sTmp, ".") > 0 Then
            sTmp = Left(sTmp, InStr(1, sTmp, ".") - 1) & PadRight(Mid(sTmp, InStr(1, sTmp, ".")), 9, "0")
        Else
            sTmp = sTmp & ".00000000"
        End If
        sTxt = sTxt & PadRight(sTmp, 15, " ") & ";" ' Kurs
        sTxt = sTxt & Space(3) & ";" ' Editable Transcode

        ' Semicolons and character code 157 are removed from the name and the free text so each
        ' stays inside its own field, padded to 35 and 80.
        sTxt = sTxt & PadRight(Replace(Replace(sE_Name, ";", ""), Chr(157), ""), 35, " ") & ";"  ' Tillegsinformasjon
        sTxt = sTxt & PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ") & ";"  ' Tekst

        ' Mottakers kontonummer
        If Len(sE_Account) = 11 And Mid$(sE_Account, 5, 1) <> "9" Then
            ' The recipient account is written only when it has exactly 11 characters and its
            ' fifth character is not 9; otherwise the field holds 50 blanks.
            sTxt = sTxt & PadRight(sE_Account, 50, " ") & ";"
        Else
            sTxt = sTxt & Space(50) & ";"
        End If

        ' Mottakers navn og adresse:
        If Not EmptyString(sI_Account) Then
            ' The final field, with no trailing semicolon, holds sI_Account padded to 50, or 50
            ' blanks when it is empty.
            sTxt = sTxt & PadRight(sI_Account, 50, " ")
        Else
            sTxt = sTxt & Space(50)
        End If

        WriteVismaCollectors_GLRecord = sTxt

    End Function
End Module
