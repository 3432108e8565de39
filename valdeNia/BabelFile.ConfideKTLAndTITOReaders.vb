Option Compare Text
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports valdeNia.BabelFiles

Partial Public Class BabelFile

    ' Need this varaible to identify file format
    'NOTE Added the following:

    Public Delegate Sub ProgressUpdatedEventHandler(ByVal dblPercentageRead As Double)

    ''' <summary>
    ''' Reads the column layout from a setup text file. Each line has the form
    ''' KEYWORD;column[;format]. If that file is missing, fixed columns 1 to 9 are used. The Excel
    ''' rows are then imported in batches until Import returns an empty line. Any exception is
    ''' rethrown with the function name in front of its message.
    ''' </summary>
    Private Function ReadConfide_Excel() As Boolean
        Dim oFso As Scripting.FileSystemObject
        Dim sFilenameOnHarddrive As String
        Dim nAmountpos As Integer    'The position of the colum with 'Beløp'
        Dim iDatoPos As Integer      'The position of the colum with 'Dato'
        Dim iTekPos As Integer       'The position of the colum with 'Tekst'
        Dim iFirmaPos As Integer     'The position of the colum with 'Firmanavn'
        Dim nTransferdatePos As Integer = 0
        Dim iInvoicerPos As Integer 'The position of the colum with 'FakturaNr'
        Dim nPaymTypePos As Integer 'The position of the colum with 'Oppdragskoder'
        Dim iRefPos As Integer      'The position of the colum with 'EksterlReferanse'
        Dim iTransTypePos As Integer       'The position of the colum with 'Oppdragskoder'
        Dim sLine As String 'One line read from file.
        Dim nLastRowWithData As Long
        Dim iHeaderLines As Integer
        Dim sDateFormat As String = ""
        Dim bReturnValue As Boolean
        Dim oBatch As Batch
        Dim bLineCounted As Boolean
        Dim bOK As Boolean
        Dim lCounter As Integer
        Dim dDateValue As Date
        Dim bIsnumeric As Boolean
        Dim oTextStream As Scripting.TextStream
        Dim oImportedLine As ImportedLine

        oFso = New Scripting.FileSystemObject

        Try

            If Not oProfile Is Nothing Then
                sFilenameOnHarddrive = oProfile.Custom1Value.Trim
            End If
            ' The setup file path is the Custom1Value folder plus "\" plus the status code plus
            ' ".txt". For status "02" that ends in "\02.txt".
            sFilenameOnHarddrive = sFilenameOnHarddrive & "\" & sStatusCode.Trim & ".txt"

            If oFso.FileExists(sFilenameOnHarddrive) Then
                ' oFile stays on this file: Payment.ReadConfide_Excel ends on its end, and Import closes it.
                oFile = oFso.OpenTextFile(sFilenameOnHarddrive, Scripting.IOMode.ForReading)
                ' Default when the setup file has no HEADERLINES line. If there is no setup file
                ' at all, iHeaderLines stays 0.
                iHeaderLines = 1
                Do While Not oFile.AtEndOfStream

                    sLine = oFile.ReadLine
                    ' The keyword in field 1 is matched in upper case. Field 2 is the column
                    ' number. Only DATO also uses field 3, as the date format. Unknown keywords
                    ' set no position, but their field 2 still counts in the row maximum below.
                    Select Case xDelim(sLine, ";", 1, "", "", "").ToUpper
                        Case "REFERANSE"
                            iRefPos = xDelim(sLine, ";", 2, "", "", "")
                        Case "BELØP"
                            nAmountpos = xDelim(sLine, ";", 2, "", "", "")
                        Case "DATO"
                            iDatoPos = xDelim(sLine, ";", 2, "", "", "")
                            sDateFormat = xDelim(sLine, ";", 3, "", "", "")
                        Case "NAVN"
                            iFirmaPos = xDelim(sLine, ";", 2, "", "", "")
                        Case "BETALERKTO"
                            iTekPos = xDelim(sLine, ";", 2, "", "", "")
                        Case "KUNDENR"
                            iInvoicerPos = xDelim(sLine, ";", 2, "", "", "")
                        Case "BETALINGSREF"
                            nPaymTypePos = xDelim(sLine, ";", 2, "", "", "")
                        Case "PERSONNR"
                            iTransTypePos = xDelim(sLine, ";", 2, "", "", "")
                        Case "KID"
                            nTransferdatePos = xDelim(sLine, ";", 2, "", "", "")
                        Case "HEADERLINES"
                            iHeaderLines = xDelim(sLine, ";", 2, "", "", "")
                    End Select

                    ' Sjekkes innbyrdes antall rader som inneholder data.
                    ' Counting main 
                    If CLng(xDelim(sLine, ";", 2, "", "", "")) > nLastRowWithData Then
                        ' The row argument becomes the largest field 2 found in any line,
                        ' including the HEADERLINES line. A field 2 that CLng cannot convert
                        ' throws and ends the read through the Catch.
                        nLastRowWithData = CLng(xDelim(sLine, ";", 2, "", "", ""))
                    End If
                Loop
            Else
                ' File not found
                iRefPos = 1
                ' Defaults used when no setup file exists: 1 Referanse, 2 Beløp, 3 Dato, 4 Navn, 5
                ' Betalerkto, 6 Kundenr, 7 Betalingsref, 8 Personnr, 9 KID, and 10 as the row
                ' argument.
                nAmountpos = 2
                iDatoPos = 3
                iFirmaPos = 4
                iTekPos = 5
                iInvoicerPos = 6
                nPaymTypePos = 7
                iTransTypePos = 8
                nTransferdatePos = 9
                nLastRowWithData = 10   'Number
            End If

            'REMEMBER to give sDatoFormat a value, this cannot be done when arbitrary format is used
            'It could be done from Babelfile as for I-ID.

            ' Verify if sDateFormat set in profile; if not -Norway-YYYYMMDD
            If EmptyString(sDateFormat) Then
                ' Used when the DATO line gives no format, and also when there is no setup file.
                sDateFormat = "YYYYMMDD"
            End If

            ' XNET 03.04.2020
            oCargo.Special = UCase(sSpecial)

            ' Upper-cased only after oCargo.Special has already been set from it.
            sSpecial = UCase(sSpecial)

            ' The values carry no names, only their place in the list, so keep this order. With
            ' the defaults this gives "1;2;3;4;5;6;7;8;9;YYYYMMDD".
            oCargo.E_Name = iRefPos.ToString & ";" & _
                            nAmountpos.ToString & ";" & _
                            iDatoPos.ToString & ";" & _
                            iFirmaPos.ToString & ";" & _
                            iTekPos.ToString & ";" & _
                            iInvoicerPos.ToString & ";" & _
                            nPaymTypePos.ToString & ";" & _
                            iTransTypePos.ToString & ";" & _
                            nTransferdatePos.ToString & ";" & _
                            sDateFormat

            bLineCounted = True

            ' Reads iHeaderLines + 1 rows, and the last one read stays in the buffer as the first
            ' data row. HEADERLINES;2 reads three rows. With no setup file, one row is read.
            For lCounter = 1 To iHeaderLines + 1 '+1 added to skip the column header rows
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, nLastRowWithData, 99999999) 'Read the first line
            Next lCounter

            ' Each pass adds one batch with status "00". The loop ends when Import hands back an
            ' empty line.
            Do
                bLineCounted = False
                bFileFromBank = False
                'NOTE Added the following:
                sStatusCode = "00"
                oBatch = oBatches.Add("")
                oBatch.objXLSheet = oXLWSheet
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                'NOTE Added the following:
                oBatch.StatusCode = sStatusCode
                oBatch.objFile = oFile

                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                bLineCounted = False

                If Len(sImportLineBuffer) = 0 Then
                    Exit Do
                End If

                '... from here exit when end of range
            Loop Until sImportLineBuffer = ""

            '    'Avstemming - Total from file and calculated must be equal
            '    'Same with number of payments. NOT AVAILABLE

            'Avstemming - Determine number of records going to Matching
            '    '   AND number of records left behind and reduce number of records from File footer
            bOK = AddInvoiceAmountOnBabelFile()
            'WrongAmount handled in cargo
            'UPGRADE_NOTE: The expression oBABELFILE.WrongAmount() cannot be evaluated without possible side effects (except for calls to property procedures defined in VB) and was not processed.

            'Avstemming - Total amount transferred
            bOK = AddTransferredAmountOnBabelFile()
            'WrongTransferredAMount handled in cargo
            'UPGRADE_NOTE: The expression oBABELFILE.WrongTransferredAmount() cannot be evaluated without possible side effects (except for calls to property procedures defined in VB) and was not processed.

            bReturnValue = True

        Catch e As Exception
            Throw New Exception("Function: ReadConfide_Excel" & vbCrLf & e.Message)

        Finally


        End Try

        ' The Catch always rethrows, so this is only reached when the result is True.
        ReadConfide_Excel = bReturnValue


    End Function
    ''' <summary>
    ''' Same Excel loop as ReadConfide_Excel, but with a fixed layout: one header line plus the
    ''' column header row, and 20 as the row argument.
    ''' </summary>
    Private Function ReadVipps_Nets() As Boolean
        Dim nLastRowWithData As Long = 20
        Dim iHeaderLines As Integer = 1
        Dim bReturnValue As Boolean
        Dim oBatch As Batch
        Dim bLineCounted As Boolean
        Dim bOK As Boolean
        Dim lCounter As Integer

        Try

            bLineCounted = True
            iHeaderLines = 1

            ' Two rows are read. The second is kept as the first data row.
            For lCounter = 1 To iHeaderLines + 1
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, nLastRowWithData, 99999999) 'Read the first line
            Next lCounter

            Do
                bLineCounted = False
                bFileFromBank = False
                sStatusCode = "00"

                oBatch = oBatches.Add("")
                oBatch.objXLSheet = oXLWSheet
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat
                oBatch.StatusCode = sStatusCode
                oBatch.objFile = oFile

                sImportLineBuffer = oBatch.Import(sImportLineBuffer)

                bLineCounted = False

                If Len(sImportLineBuffer) = 0 Then
                    Exit Do
                End If

            Loop Until sImportLineBuffer = ""

            bOK = AddInvoiceAmountOnBabelFile()
            bOK = AddTransferredAmountOnBabelFile()

            bReturnValue = True

        Catch e As Exception
            Throw New Exception("Function: ReadVipps_Nets" & vbCrLf & e.Message)

        Finally


        End Try

        ReadVipps_Nets = bReturnValue


    End Function

    ''' <summary>
    ''' No setup file and no transferred-amount total. Only the invoice amount is added up.
    ''' </summary>
    Private Function ReadFactolink() As Boolean

        Dim bReturnValue As Boolean

        Dim oBatch As Batch
        Dim bLineCounted As Boolean
        Dim bOK As Boolean

        ' The first read passes the empty and column header rows. The second read leaves the first
        ' data row in the buffer.
        sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 30, 99999999) 'Read past the empty and column header rows

        sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 30, 99999999)

        ' Loop til EOR on Excel (Holds sImportLineBuffer = "ERROR")
        Do While True
            bLineCounted = False
            bFileFromBank = False
            'NOTE Added the following:
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objXLSheet = oXLWSheet
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            'NOTE Added the following:
            oBatch.StatusCode = sStatusCode

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bLineCounted = False

            ' "ERROR" ends the loop the same way as an empty line.
            If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        '    'Avstemming - Total from file and calculated must be equal
        '    'Same with number of payments. NOT AVAILABLE

        'Avstemming - Determine number of records going to Matching
        '    '   AND number of records left behind and reduce number of records from File footer
        bOK = AddInvoiceAmountOnBabelFile()
        'WrongAmount handled in cargo
        'UPGRADE_NOTE: The expression oBABELFILE.WrongAmount() cannot be evaluated without possible side effects (except for calls to property procedures defined in VB) and was not processed.

        bReturnValue = True

        ReadFactolink = bReturnValue

    End Function


    ''' <summary>
    ''' The debit account is taken from the setup for "Videotel_Bacs" before any batch is built. It
    ''' is not read from the file.
    ''' </summary>
    Private Function ReadVideotel_BACS() As Boolean
        '----- Read each line ------
        Dim oBatch As Batch
        Dim bLineCounted As Boolean
        Dim bOK As Boolean

        oCargo.I_Account = FindDebitAccountInSetup(oProfile, iFileSetup_ID, "Videotel_Bacs", False)

        '08.04.2019 - New format - starts with "D" / Previously no header record.
        sImportLineBuffer = Trim(ReadGenericRecord(oFile, False))

        Do
            bLineCounted = False
            bFileFromBank = False
            'NOTE Added the following:
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            'NOTE Added the following:
            oBatch.StatusCode = sStatusCode

            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bLineCounted = False

            If oFile.AtEndOfStream Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If

        Loop

        'Avstemming - Determine number of records going to Matching
        '              AND number of records left behind and reduce number of records from File footer
        bOK = AddInvoiceAmountOnBabelFile()

        'Return True if the file has been recognized as a valid file of this type, regardless of any errors in the file
        Return True

    End Function

    ''' <summary>
    ''' The record type is the first character: "0" heading, "9" footer. Any other record is either
    ''' reported as an error or treated as the end of the data.
    ''' </summary>
    Private Function ReadKTL() As Boolean

        '----- Read each line of this file ------
        Dim oBatch As Batch
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3AA045FA"'
        Dim bLineCounted As Boolean
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3AA045FA"'
        Dim bHeadingCountedAsPayment As Boolean
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3AA045FA"'
        Dim bCountHeadingAsPayment As Boolean
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3AA045FA"'
        Dim bOK As Boolean


        sImportLineBuffer = ReadKTLRecord(oFile) 'One row

        Do While Not oFile.AtEndOfStream

            bLineCounted = False

            ' based on returnstring from Looper, check if we have
            Select Case Left(sImportLineBuffer, 1)
                Case "0" 'Heading
                    bFileFromBank = True
                    ' First loop through, we shall have a mixture
                    'NOTE Added the following:
                    sStatusCode = "02"
                    ' Set date for production
                    dDATE_Production = DateSerial(CInt("20" & Mid(sImportLineBuffer, 2, 2)), CInt(Mid(sImportLineBuffer, 4, 2)), CInt(Mid(sImportLineBuffer, 6, 2)))
                    ' Set IDENT_Receiver (short = company no
                    sIDENT_Receiver = Mid(sImportLineBuffer, 14, 9)
                    ' The heading record is not passed to Import. The next record is read first,
                    ' below, and that record starts the batch.
                    bHeadingCountedAsPayment = True
                    bCountHeadingAsPayment = True
                Case "9" 'Footer
                    If oFile.atendofstream Then
                        Exit Do
                    Else
                        sImportLineBuffer = oFile.readline
                    End If

                Case Else ''New
                    ' Lines with more than five non-space characters are reported as error
                    ' 10010-010, and the loop goes on. Shorter lines make the reader run to the
                    ' end of the file and stop.
                    If Len(Replace(sImportLineBuffer, " ", "")) > 5 Then
                        '        'Factoring
                        BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-010", "", "", "", 0)
                    Else
                        sImportLineBuffer = sImportLineBuffer

                        ' Her bør det vel være en løkke, som kjøres så lenge man ikke ér nådd til neste batch? MHA
                        Do While Not oFile.AtEndOfStream
                            sImportLineBuffer = ReadKTLRecord(oFile)
                        Loop
                        Exit Do
                    End If

                    If oFile.AtEndOfStream Then
                        ' Comes here when 4 55 on end of last payment (usually 4 55 as header for new trans_type
                        Exit Do
                    End If

            End Select
            If bHeadingCountedAsPayment Then
                sImportLineBuffer = ReadKTLRecord(oFile)
                bHeadingCountedAsPayment = False
            End If
            ' Once a heading has been seen this stays True. From then on every pass imports a
            ' batch from the line in the buffer, also after a footer.
            If bCountHeadingAsPayment Then
                '----- Add a batch here
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat 'Keep the value
                'NOTE Added the following:
                oBatch.StatusCode = sStatusCode
                bLineCounted = True
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
            End If
        Loop

        '    'Avstemming - Determine number of records going to Matching
        '              AND number of records left behind and reduce number of records from File footer
        bOK = AddInvoiceAmountOnBabelFile()

        'Avstemming - Total amount transferred
        bOK = AddTransferredAmountOnBabelFile()

        ' Legg på smel, slik at dette ikke kan gjøres flere ganger.
        ' (Gjøres i AddInvoiceAmountOnBabelFile)

        'Return True if the file has been recognized as a valid file of this type, regardless of any errors in the file
        Return True

    End Function
    ''' <summary>
    ''' The record type is the first three characters. T00 and T10 start a batch. Payment and info
    ''' records are read past without a batch. Any other type is reported as error 10010-009.
    ''' </summary>
    Private Function ReadTITO() As Boolean
        '----- Read each line of this file ------
        Dim oBatch As Batch
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3AA045FA"'
        Dim bLineCounted As Boolean
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3AA045FA"'
        Dim bHeadingCountedAsPayment As Boolean
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3AA045FA"'
        Dim bCountHeadingAsPayment As Boolean
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3AA045FA"'
        Dim bOK As Boolean

        sImportLineBuffer = ReadTITORecord(oFile) 'One row

        Do While Not oFile.AtEndOfStream

            bLineCounted = False

            ' based on returnstring from Looper, check if we have
            Select Case Left(sImportLineBuffer, 3)
                Case "T00" ' Heading transactionreport for 1 company
                    bFileFromBank = True
                    'NOTE Added the following:
                    sStatusCode = "02"
                    ' The receiver is the 17 characters at positions 49 to 65, trimmed. T10 does
                    ' not change it.
                    sIDENT_Receiver = Mid(sImportLineBuffer, 49, 17).Trim

                    ' Unlike KTL, the heading itself is the first line passed to Import.
                    bHeadingCountedAsPayment = False
                    bCountHeadingAsPayment = True
                Case "T10" ' Heading transactionreport for paymentversion 1
                    ' done above
                    bHeadingCountedAsPayment = False
                    bCountHeadingAsPayment = True
                Case "T50", "T51", "T70", "T40", "T60" 'Payments or transactioninfo
                    If oFile.atendofstream Then
                        Exit Do
                    Else
                        sImportLineBuffer = oFile.readline
                        bCountHeadingAsPayment = False
                    End If
                Case Else '16-Traileren, 30-traileren
                    BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10010-009", "", "", "", 0)
                    If oFile.atendofstream Then
                        Exit Do
                    End If
            End Select

            If bHeadingCountedAsPayment Then
                sImportLineBuffer = ReadTITORecord(oFile)
                bHeadingCountedAsPayment = False
            End If
            If bCountHeadingAsPayment Then
                '----- Add a batch here
                oBatch = oBatches.Add("")
                oBatch.objFile = oFile
                oBatch.VB_Profile = oProfile
                oBatch.ImportFormat = iImportFormat 'Keep the value
                'NOTE Added the following:
                oBatch.StatusCode = sStatusCode
                bLineCounted = True
                sImportLineBuffer = oBatch.Import(sImportLineBuffer)
                'If covered by RETURNS in other file, USE the balance and interest from that one
                '24.01.2017 - Added If LastPayment_ID > 0 (found from returns in other file)
                If oCargo.LastPayment_ID > 0 Then
                    oBatches(Val(oCargo.Temp)).MON_BalanceOUT = oBatches(oCargo.LastPayment_ID).MON_BalanceOUT
                    oBatches(Val(oCargo.Temp)).MON_BalanceOUTInterest = oBatches(oCargo.LastPayment_ID).MON_BalanceOUTInterest
                End If

            End If
            If oFile.AtEndOfStream Then Exit Do
        Loop

        '------ END ReadTITO -------

        '    'Avstemming - Determine number of records going to Matching
        '              AND number of records left behind and reduce number of records from File footer
        bOK = AddInvoiceAmountOnBabelFile()

        'Avstemming - Total amount transferred
        bOK = AddTransferredAmountOnBabelFile()

        ' Legg på smel, slik at dette ikke kan gjøres flere ganger.
        ' (Gjøres i AddInvoiceAmountOnBabelFile)

        'Return True if the file has been recognized as a valid file of this type, regardless of any errors in the file
        Return True


    End Function
    ''' <summary>
    ''' Loads the file twice. The copy checked by SignedXml keeps whitespace, so the reference
    ''' digests are taken over the document as it was signed. The Signature element comes from the
    ''' second copy.
    ''' </summary>
    Public Function VerifySignedXML(nameofSignedXML As String, cert As Security.Cryptography.X509Certificates.X509Certificate2) As Boolean
        Dim objSignedDocument As System.Xml.XmlDocument
        Dim objOriginalDocument As System.Xml.XmlDocument
        Dim objSignedXml As System.Security.Cryptography.Xml.SignedXml

        Dim signedElementList As System.Xml.XmlNodeList = Nothing
        Dim bOK As Boolean


        objSignedDocument = New System.Xml.XmlDocument()
        ' Must be set before Load. Whitespace dropped on load would change the digests and make a
        ' valid signature fail.
        objSignedDocument.PreserveWhitespace = True

        objSignedDocument.Load(nameofSignedXML)

        objOriginalDocument = New System.Xml.XmlDocument()
        objOriginalDocument.PreserveWhitespace = True
        objOriginalDocument.Load(nameofSignedXML)

        Dim xmlnsm As New System.Xml.XmlNamespaceManager(objSignedDocument.NameTable)
        xmlnsm.AddNamespace("ISO", objSignedDocument.DocumentElement.NamespaceURI)

        objSignedXml = New System.Security.Cryptography.Xml.SignedXml(objSignedDocument)

        ' Find the "Signature" node and create a new XmlNodeList object.
        signedElementList = objOriginalDocument.GetElementsByTagName("ds:Signature")
        ' Load the signature node.
        objSignedXml.LoadXml(CType(signedElementList(0), System.Xml.XmlElement))

        ' Check the signature and return the result.
        bOK = objSignedXml.CheckSignature(cert, True)

        VerifySignedXML = bOK

    End Function


    ''' <summary>
    ''' The first record is a header that holds the debit account and reference. Batches start from
    ''' the second record. Returns the line left in the buffer, which is empty when the data ran
    ''' out.
    ''' </summary>
    Private Function ReadTrident_Salary() As String

        Dim oBatch As Batch
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3AA045FA"'
        Dim bLineCounted As Boolean
        'UPGRADE_WARNING: Dim has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="9B7D5ADD-D8FE-4819-A36C-6DEC3AA045FA"'
        Dim bOK As Boolean

        'Make a EQUALS-Payment from header info
        'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFile.ReadGenericRecord(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        sImportLineBuffer = ReadGenericRecord(oFile, False)
        'Structure from Transact
        'ReceiverID(001-010)(Ref from A-regnb in Transact)
        'KontoNavn (011-065)(Tekst from A-regnb in Transact)
        'Title     (066-073)(First rec-type in Transact)
        'OwnerID   (074-083)(Norwtransact no)
        'Account   (084-113)(debit account)
        'Currency  (114-116)NOK

        'Retrieve I_Account
        oCargo.I_Account = Trim(Mid(sImportLineBuffer, 84, 30)) 'was 1-30 in IMPORT. ONLY AvsenderKonto
        ' The first ten characters, trimmed.
        oCargo.REF = Trim(Mid(sImportLineBuffer, 1, 10)) 'used to allocate the correct Matchprofile to 81

        'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFile.ReadGenericRecord(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
        sImportLineBuffer = ReadGenericRecord(oFile, False) 'read first row with data from file from AutoPay
        'NOT ANY MORE!!!!!!!!

        '20-04-2020; Adding new "Do While”, so that we don't have to read the whole file before we write the "Autopay"s. 
        '            Reason for holding them back "until the end" has not been discovered, so we could experience errors.

        Do While Not oFile.AtEndOfStream Or Not EmptyString(sImportLineBuffer)
            bLineCounted = False
            bFileFromBank = False
            'NOTE Added the following:
            sStatusCode = "00"
            oBatch = oBatches.Add("")
            oBatch.objFile = oFile
            oBatch.VB_Profile = oProfile
            oBatch.ImportFormat = iImportFormat
            'NOTE Added the following:
            oBatch.StatusCode = sStatusCode
            sImportLineBuffer = oBatch.Import(sImportLineBuffer)

            bLineCounted = False

            ' Stops when Import returns an empty line, or when the stream is at its end after a
            ' non-empty one.
            If Not EmptyString(sImportLineBuffer) Then
                If oFile.atendofstream Then Exit Do
            Else
                Exit Do
            End If
        Loop

        bOK = AddInvoiceAmountOnBabelFile()

        Return sImportLineBuffer

    End Function

End Class
