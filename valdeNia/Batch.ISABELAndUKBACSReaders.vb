' Imports payment batches in many bank and ERP layouts, one reader per layout, plus a routine that
' renumbers the payments. Each reader starts with the batch's first line in the shared buffer
' sImportLineBuffer. It adds a Payment to oPayments, passes it oFile (or the worksheet), oProfile,
' iImportFormat and often sStatusCode, and hands it the current line. Payment.Import consumes
' lines and returns the next line it did not use. The reader checks that line to decide whether to
' stop, then totals the batch and returns the leftover line so the caller can go on from there.
' Option Compare Text makes every "=" and Select Case string test here case-insensitive, so
' "error" and "ERROR" are treated alike.
Option Compare Text
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.Fonn
Imports System.Math
Imports System.Linq
Imports valdeNia.DataAccessLayer
Partial Public Class Batch


    'SAP_PAYEXT_PEXR2002
    Private Function ReadSAP_PAYEXT_PEXR2002() As String

        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim oClient As Client
        Dim oaccount As Account
        Dim oFreetext As Freetext
        Dim oInvoice As Invoice
        Dim oLastPayment As Payment
        Dim sTempLineBuffer As String
        Dim bReadNewLine As Boolean
        Dim bCreate As Boolean
        Dim sCurrentBankAccount As String
        Dim sCurrentPaymentVID As String
        Dim sCurrentIDENT_SENDER As String
        Dim sCurrentSAP_Reference As String
        Dim iStart As Integer

        bFirstRecord = False

        ' Both values are set before any line is read, so every payment created below gets status
        ' "00".
        sFormatType = "SAP_PAYEXT_PEXR2002"
        sStatusCode = "00"

        Do While True

            bCreate = False
            bReadNewLine = False

            ' The segment name is the first ten characters, trimmed; for example "E2IDKU1   ..."
            ' yields "E2IDKU1". Shorter lines give whatever characters they have.
            sTempLineBuffer = Trim$(Mid$(sImportLineBuffer, 1, 10))
            Select Case sTempLineBuffer
                Case "EDI_DC40" ' Control header
                    ' For the control and document headers, the next line is read first and the
                    ' payment is created from that new line, so the header line itself is never
                    ' passed to Payment.Import.
                    bReadNewLine = True
                    bCreate = True
                Case "E2IDKU1" ' Document header
                    bReadNewLine = True
                    bCreate = True
                Case "E2IDB02002" ' Broker number assignment
                    ' This and the other listed segments set both flags false, so on such a pass
                    ' only the end-of-stream test below acts.
                    bReadNewLine = False
                    bCreate = False
                Case "E2IDPU1" ' My own bank account
                    bReadNewLine = False
                    bCreate = False
                Case "E2IDKU3002" ' Sender name and address
                    bReadNewLine = False
                    bCreate = False
                Case "E2IDKU5" ' Payer bank account
                    bReadNewLine = False
                    bCreate = False
                Case "E2IDPU5" ' Payee bank account
                    bReadNewLine = False
                    bCreate = False
                Case "E2EDKA1003" ' Free text
                    bReadNewLine = False
                    bCreate = False
                Case "E2IDB02002" ' Broker/Vendor
                    bReadNewLine = False
                    bCreate = False
                Case Else
            End Select


            ' End of stream is tested before anything is read or created, so once the file is
            ' exhausted the loop stops even if the buffer still holds an unprocessed line.
            If oFile.AtEndOfStream = False Then

                If bReadNewLine Then
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                End If

                If bCreate Then
                    oPayment = Me.oPayments.Add("")
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = sStatusCode
                    ' Import receives the line just read and returns the first line it did not
                    ' consume, which the Select Case above classifies on the next pass.
                    sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                    bFirstRecord = True
                End If

            Else
                Exit Do

            End If

        Loop

        ' Sums the invoice amounts onto the batch. The transferred amount is then copied from that
        ' total, and both flags are raised so the batch counts both amounts as set.
        AddInvoiceAmountOnBatch()
        bAmountSetInvoice = True
        nMON_TransferredAmount = nMON_InvoiceAmount
        bAmountSetTransferred = True

        ReadSAP_PAYEXT_PEXR2002 = sImportLineBuffer

    End Function

    Private Function ReadDnBNOR_Connect_Test() As String
        Dim bOK As Boolean
        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim sTempLineBuffer As String


        bFirstRecord = False

        sFormatType = "ZenmeTro_Connect_Test"

        ' NEW 16.04.2009
        ' The first line contains the REF_OWN and nothing else;
        sREF_Own = xDelim(sImportLineBuffer, ";", 40, """", "", "")

        Do While True
            oPayment = Me.oPayments.Add("")
            ' Payments in this layout read from the batch worksheet instead of oFile, so the loop
            ' never tests oFile for end of stream.
            oPayment.objXLSheet = Me.oXLWSheet

            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirstRecord = True

            ReadDnBNOR_Connect_Test = sImportLineBuffer

            ' Compared with "=", vbNullString also equals "", so an empty returned line ends the
            ' batch as well as Nothing or "ERROR".
            If sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop

        ' Only the invoice total is summed here; the transferred amount is left as it was.
        bOK = AddInvoiceAmountOnBatch()
    End Function

    'GC_Girodirekt_Plusgiro
    Private Function ReadGirodirekt_Plusgiro() As String

        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim oClient As Client
        Dim oaccount As Account
        Dim oFreetext As Freetext
        Dim oInvoice As Invoice
        Dim oLastPayment As Payment
        Dim sTempLineBuffer As String
        Dim bReadNewLine As Boolean
        Dim bCreate As Boolean
        Dim sCurrentBankAccount As String
        Dim sCurrentPaymentVID As String
        Dim sCurrentIDENT_SENDER As String
        Dim sCurrentSAP_Reference As String
        Dim iStart As Integer


        bFirstRecord = False

        Do While True

            bReadNewLine = False

            ' The record type is the first four characters of the line.
            sTempLineBuffer = Left$(sImportLineBuffer, 4)
            Select Case sTempLineBuffer
                ' The MH00 header is skipped by reading the next record. bCreate is not reset at
                ' the top of each pass, so a later line of an unlisted type keeps the previous
                ' pass's choice; after a PI00 line, such a line still creates a payment.
                Case "MH00" ' Control header
                    bReadNewLine = True
                    bCreate = False
                Case "PI00" ' Payment/invoice/credit note info
                    sFormatType = "Girodirekt"
                    bReadNewLine = False
                    bCreate = True
                    sStatusCode = "00"
                ' The MT00 trailer ends the batch before the stream check and stays in the buffer,
                ' so the caller receives it as the return value.
                Case "MT00"
                    Exit Do
                Case Else
            End Select


            ' As in the SAP reader, an exhausted file ends the loop before the current line is
            ' read or turned into a payment.
            If oFile.AtEndOfStream = False Then

                If bReadNewLine Then
                    sImportLineBuffer = ReadRecords.ReadGiroDirektRecord(oFile)
                End If

                ' sStatusCode is not copied onto the payment here; only a PI00 line sets the batch
                ' status to "00".
                If bCreate Then
                    oPayment = Me.oPayments.Add("")
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                    bFirstRecord = True
                End If

            Else
                Exit Do

            End If

        Loop

        AddInvoiceAmountOnBatch()

        ReadGirodirekt_Plusgiro = sImportLineBuffer

    End Function
    'GC_Gardavex_Ralvinex
    Private Function ReadGardavex_Ralvinex() As String

        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim sTempLineBuffer As String
        Dim bReadNewLine As Boolean
        Dim bCreate As Boolean

        bFirstRecord = False


        Do While True

            bReadNewLine = False
            bCreate = True

            ' Stops at once on "ERROR" or an empty buffer, before another payment is added.
            If sImportLineBuffer = "ERROR" Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If
            ' A line containing "TOTAL" anywhere, in any case, ends the batch; for example "Total
            ' 1250" stops it. That line is left in the buffer for the caller.
            If InStr(1, sImportLineBuffer, "TOTAL", CompareMethod.Text) > 0 Then
                Exit Do
            End If

            If bCreate Then
                ' Create Payment object then Invoice and finaly Freetext

                oPayment = Me.oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstRecord = True
            End If
            ' Checked after Import, so a payment that consumed the last lines ends the loop
            ' without adding an empty payment on the next pass.
            If EmptyString(sImportLineBuffer) Then
                Exit Do
            End If

        Loop

        ' Unlike the SAP reader, this layout sums the transferred amount separately instead of
        ' copying the invoice total.
        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()
        ReadGardavex_Ralvinex = sImportLineBuffer

    End Function
    'GC_ISABEL_APS130_FOREIGN
    Private Function ReadISABEL_APS130_Foreign() As String

        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim oClient As Client
        Dim oaccount As Account
        Dim oFreetext As Freetext
        Dim oInvoice As Invoice
        Dim oLastPayment As Payment
        Dim sTempLineBuffer As String
        Dim bReadNewLine As Boolean
        Dim bCreate As Boolean
        Dim sCurrentBankAccount As String
        Dim sCurrentPaymentVID As String
        Dim sCurrentIDENT_SENDER As String
        Dim sCurrentSAP_Reference As String
        Dim iStart As Integer


        bFirstRecord = False

        Do While True

            bReadNewLine = False

            ' The record type is the first character of the line: "0" header, "1" payment, "9"
            ' trailer.
            sTempLineBuffer = Left$(sImportLineBuffer, 1)
            Select Case sTempLineBuffer
                Case "0"
                    bReadNewLine = True
                    bCreate = False
                ' The format type and status are set only when a payment record appears. As in the
                ' Girodirekt reader, bCreate carries over between passes for unlisted record
                ' types.
                Case "1"
                    sFormatType = "Isabel_APS130"
                    bReadNewLine = False
                    bCreate = True
                    sStatusCode = "00"
                ' The "9" trailer line is returned unconsumed to the caller.
                Case "9"
                    Exit Do
                Case Else
            End Select


            If oFile.AtEndOfStream = False Then

                If bReadNewLine Then
                    ' Header lines are skipped with the format's own record reader instead of the
                    ' generic one.
                    sImportLineBuffer = ReadRecords.ReadISABEL_APS130_ForeignRecord(oFile)
                End If

                If bCreate Then
                    oPayment = Me.oPayments.Add("")
                    oPayment.objFile = oFile
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                    bFirstRecord = True
                End If

            Else
                Exit Do

            End If

        Loop

        AddInvoiceAmountOnBatch()

        ReadISABEL_APS130_Foreign = sImportLineBuffer

    End Function

    Private Function ReadSEBScreen_Finland() As String

        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim oClient As Client
        Dim oaccount As Account
        Dim oFreetext As Freetext
        Dim oInvoice As Invoice
        Dim oLastPayment As Payment
        Dim sTempLineBuffer As String
        Dim bReadNewLine As Boolean
        Dim bCreate As Boolean
        Dim sCurrentBankAccount As String
        Dim sCurrentPaymentVID As String
        Dim sCurrentIDENT_SENDER As String
        Dim sCurrentSAP_Reference As String
        Dim iStart As Integer

        bFirstRecord = False
        bReadNewLine = False

        sFormatType = "SEBScreen_Finland"

        bFirstRecord = False

        Do While True

            bCreate = True

            If bReadNewLine Then
                sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
            End If

            ' A line starting ":Z1:" ends the batch before a payment is created and is returned to
            ' the caller. Because of Option Compare Text, ":z1:" matches too.
            If Left$(sImportLineBuffer, 4) = ":Z1:" Then
                Exit Do
            End If

            If bCreate Then
                oPayment = Me.oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstRecord = True
            End If

            ' "ERROR" from Import ends the loop whether or not the file has more lines.
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            ' At end of stream the loop stops only when the buffer is empty. A non-empty last line
            ' is still passed to another payment on the next pass.
            If oFile.AtEndOfStream Then
                'Handled
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If


        Loop


        ' NOT DONE IN VB6
        AddInvoiceAmountOnBatch()
        ' NOT DONE IN VB6
        AddTransferredAmountOnBatch()

        ReadSEBScreen_Finland = sImportLineBuffer

    End Function

    Private Function ReadGC_Galtarel_UK() As String

        Dim bOK As Boolean
        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim iAcceptVat As Integer


        bFirstRecord = False

        sFormatType = "GC_Galtarel_UK"

        Do While True
            oPayment = Me.oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirstRecord = True

            ReadGC_Galtarel_UK = sImportLineBuffer

            ' Leaving the loop needs both conditions: the file must be exhausted, and the returned
            ' buffer must be empty or "ERROR".
            If oFile.AtEndOfStream AndAlso (sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop

        bOK = AddInvoiceAmountOnBatch()

    End Function
    ''' <summary>
    ''' Numbers the payments 1, 2, 3 and so on in the order the Payments collection enumerates them;
    ''' for example three payments get 1, 2 and 3. Returns True when all are numbered.
    ''' </summary>
    Public Function ReIndexPayments() As Boolean
        On Error GoTo errReIndexPayments
        Dim bx As Boolean
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim i As Double

        i = 0
        For Each oPayment In Me.Payments

            i = i + 1
            oPayment.Index = i
        Next oPayment

        ReIndexPayments = True
        Exit Function

' Any runtime error returns False; indexes already assigned before the error stay as set.
errReIndexPayments:

        ReIndexPayments = False
    End Function


    Private Function ReadBACSTel() As String
        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim oClient As Client
        Dim oaccount As Account
        Dim oFreeText As Freetext
        Dim oInvoice As Invoice
        Dim oLastPayment As Payment
        Dim sTempLineBuffer As String
        Dim bReadNewLine As Boolean
        Dim bCreate As Boolean
        Dim sCurrentBankAccount As String
        Dim sCurrentPaymentVID As String
        Dim sCurrentIDENT_SENDER As String
        Dim sCurrentSAP_Reference As String
        Dim iStart As Integer

        Dim bFirstRecordOK As Boolean = False
        Dim bReadEOF As Boolean = False
        Dim iBeningPosition As Integer

        bFirstRecord = False
        bCreate = True
        sFormatType = "BACSTel"

        ' bCreate starts True, so the first pass always creates a payment from the incoming line.
        Do While True


            If bCreate Then
                oPayment = Me.oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstRecord = True
            End If

            ' The return value is taken before the trailer read below, so after the first skip
            ' pass it lags one line behind the buffer.
            ReadBACSTel = sImportLineBuffer
            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            ' Once a trailer has been seen, each pass reads the next line instead of creating a
            ' payment, and at end of stream the buffer is set to "". This lets the loop walk past
            ' the trailer lines to the exit test below.
            If bReadEOF Then
                If oFile.AtEndOfStream Then
                    sImportLineBuffer = ""
                Else
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                End If
            End If

            ' An empty line, or one starting EOF1 or EOF2, stops payment creation. An empty buffer
            ' satisfies both tests, with the same effect.
            If EmptyString(sImportLineBuffer) Or Left$(sImportLineBuffer, 4) = "EOF1" Then
                bCreate = False
                bReadEOF = True
            End If
            If EmptyString(sImportLineBuffer) Or Left$(sImportLineBuffer, 4) = "EOF2" Then
                bCreate = False
                bReadEOF = True
            End If

            ' The loop ends only when the file is exhausted and the buffer is empty, "ERROR", or
            ' starts with UTL1.
            If oFile.AtEndOfStream Then
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Or Left$(sImportLineBuffer, 4) = "UTL1" Then
                    Exit Do
                End If
            End If

        Loop

        AddInvoiceAmountOnBatch()

    End Function

    Private Function ReadFenbeZa_UK() As String
        ' Any runtime error jumps to the handler, which raises it again with this function's name
        ' as the source.
        On Error GoTo Read_MelveNix_Err
        Dim bOK As Boolean
        Dim bFirstRecord As Boolean
        Dim oPayment As Payment


        bFirstRecord = False

        sFormatType = "FenbeZa_UK"

        Do While True
            oPayment = Me.oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirstRecord = True

            ReadFenbeZa_UK = sImportLineBuffer


            If oFile.AtEndOfStream AndAlso (sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR") Then
                Exit Do
            End If

        Loop

        bOK = AddInvoiceAmountOnBatch()
        Exit Function

Read_MelveNix_Err:
        ' Raising again keeps the error number and description but replaces the source, so the
        ' caller can see which reader failed.
        Err.Raise(Err.Number, "ReadFenbeZa_UK - Batch", Err.Description)
    End Function



    'MT942
    Private Function ReadMT942_Odin() As String

        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim oClient As Client
        Dim oaccount As Account
        Dim oFreeText As Freetext
        Dim oInvoice As Invoice
        Dim oLastPayment As Payment
        Dim sTempLineBuffer As String
        Dim bReadNewLine As Boolean
        Dim bCreate As Boolean
        Dim sCurrentBankAccount As String
        Dim sCurrentPaymentVID As String
        Dim sCurrentIDENT_SENDER As String
        Dim sCurrentSAP_Reference As String
        Dim iStart As Integer

        bFirstRecord = False

        sFormatType = "MT942_Odin"

        bFirstRecord = False

        Do While True

            bCreate = False

            ' The tag is read at characters 9 to 11, after an eight-character prefix; for example
            ' a line with "61:" there is a statement line.
            sTempLineBuffer = Mid$(sImportLineBuffer, 9, 3)
            Select Case sTempLineBuffer
                ' A second transaction-ID tag after any payment ends the batch, so each call
                ' imports one statement.
                Case "20:" ' Transaction ID (TRN)
                    If bFirstRecord Then
                        Exit Do
                    End If
                    ' sREF_Bank is taken from character 13 on of the line after the tag line.
                    ' bReadNewLine then reads one line further with the MT940 reader before the
                    ' next pass.
                    sImportLineBuffer = ReadRecords.ReadGenericRecord(oFile, False)
                    sREF_Bank = Trim$(Mid$(sImportLineBuffer, 13))
                    bReadNewLine = True
                    bCreate = False
                Case "25:" ' Account number
                    bReadNewLine = False
                    bCreate = True
                Case "61:" ' Statement line
                    bReadNewLine = False
                    bCreate = True
                ' The credit and debit summary tags end the batch and stay in the buffer for the
                ' caller.
                Case "90C" ' Summary of total credit transactions (Sum credit trans)
                    bReadNewLine = False
                    bCreate = False
                    Exit Do
                Case "90D" ' Summary of total debet transactions (Sum debet trans)
                    bReadNewLine = False
                    bCreate = False
                    Exit Do
                Case Else
                    ' An unlabelled line is treated as a statement line when characters 13 to 18
                    ' are numeric and the line contains "#". Otherwise nothing is created, and
                    ' bReadNewLine keeps its value from the previous pass because it is not reset
                    ' there.
                    If IsNumeric(Mid$(sImportLineBuffer, 9 + 4, 6)) And InStr(sImportLineBuffer, "#") > 0 Then
                        bReadNewLine = False
                        bCreate = True
                    End If


            End Select


            ' Lines are advanced with the MT940 record reader here, while the tag-20 branch above
            ' uses the generic reader.
            If bReadNewLine Then
                sImportLineBuffer = ReadRecords.ReadMT940Record(oFile, False)
            End If


            If bCreate Then
                oPayment = Me.oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstRecord = True
            End If

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            If oFile.AtEndOfStream Then
                'Handled
                If sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Then
                    Exit Do
                End If
            End If


        Loop

        AddInvoiceAmountOnBatch()
        AddTransferredAmountOnBatch()

        ReadMT942_Odin = sImportLineBuffer

    End Function

    Private Function Read_MelveNix_UK_BACS() As String
        On Error GoTo Read_MelveNix_Err
        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim oClient As Client
        Dim oaccount As Account
        Dim oFreeText As Freetext
        Dim oInvoice As Invoice
        Dim oLastPayment As Payment
        Dim sTempLineBuffer As String
        Dim bReadNewLine As Boolean
        Dim bCreate As Boolean
        Dim sCurrentBankAccount As String
        Dim sCurrentPaymentVID As String
        Dim sCurrentIDENT_SENDER As String
        Dim sCurrentSAP_Reference As String
        Dim iStart As Integer

        bFirstRecord = False
        sFormatType = "MelveNix_UK_Bacs"
        Do While True
            ' Account section
            oPayment = Me.oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirstRecord = True
            Read_MelveNix_UK_BACS = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            ' At end of stream, a line with "CONTRA" at characters 65 to 70 also ends the batch,
            ' as do an empty buffer and "ERROR".
            If oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR" Or Mid$(sImportLineBuffer, 65, 6) = "CONTRA") Then

                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBatch()
        Exit Function

Read_MelveNix_Err:
        ' Raises the error again under this reader's name, keeping its number and description.
        Err.Raise(Err.Number, "Read_MelveNix_UK_Bacs - Batch", Err.Description)

    End Function
    Private Function Read_Zaldenia_UK_BACS() As String
        On Error GoTo Read_Zaldenia_Err
        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim oClient As Client
        Dim oaccount As Account
        Dim oFreeText As Freetext
        Dim oInvoice As Invoice
        Dim oLastPayment As Payment
        Dim sTempLineBuffer As String
        Dim bReadNewLine As Boolean
        Dim bCreate As Boolean
        Dim sCurrentBankAccount As String
        Dim sCurrentPaymentVID As String
        Dim sCurrentIDENT_SENDER As String
        Dim sCurrentSAP_Reference As String
        Dim iStart As Integer

        bFirstRecord = False

        sFormatType = "Zaldenia_UK_Bacs"

        Do While True
            ' Account section
            oPayment = Me.oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirstRecord = True
            Read_Zaldenia_UK_BACS = sImportLineBuffer

            If sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

            ' "ERROR" already exits above, so this test stops the loop only for an empty buffer at
            ' end of stream.
            If oFile.AtEndOfStream AndAlso (sImportLineBuffer = "" Or sImportLineBuffer = "ERROR") Then

                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBatch()
        Exit Function
Read_Zaldenia_Err:
        Err.Raise(Err.Number, "Read_Zaldenia_UK_Bacs - Batch", Err.Description)

    End Function
    Private Function ReadGivertelefon() As String


        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim oLastPayment As Payment
        Dim sTempLineBuffer As String
        Dim bReadNewLine As Boolean
        Dim bCreate As Boolean
        Dim sCurrentBankAccount As String
        Dim sCurrentPaymentVID As String
        Dim sCurrentIDENT_SENDER As String
        Dim sCurrentSAP_Reference As String
        Dim iStart As Integer

        Dim sTheCurrentPaymentKAR As String

        bFirstRecord = False

        sFormatType = "Givertelefon"

        ' The ten characters from position 169 of the first line form the batch key. Mid$ returns
        ' "" when the line is shorter than 169 characters.
        sTheCurrentPaymentKAR = Mid$(sImportLineBuffer, 169, 10)

        Do While True
            ' A line whose key differs from the first line's key ends the batch and is left for
            ' the next call; for example, key "0000000001" followed by "0000000002" closes the
            ' batch. An empty buffer differs from any non-empty key, so it stops the loop too.
            If sTheCurrentPaymentKAR <> Mid$(sImportLineBuffer, 169, 10) Then
                Exit Do
            Else
                oPayment = Me.oPayments.Add("")
                oPayment.objFile = oFile
                oPayment.VB_Profile = oProfile
                oPayment.ImportFormat = iImportFormat
                oPayment.StatusCode = sStatusCode
                sImportLineBuffer = oPayment.Import(sImportLineBuffer)
                bFirstRecord = True

                ReadGivertelefon = sImportLineBuffer

                If oFile.AtEndOfStream AndAlso (sImportLineBuffer = vbNullString Or sImportLineBuffer = "ERROR") Then
                    Exit Do
                End If
            End If

        Loop

        AddInvoiceAmountOnBatch()
        ' The transferred amount is copied from the invoice total, but unlike the SAP reader the
        ' amount-set flags are not raised.
        nMON_TransferredAmount = nMON_InvoiceAmount

    End Function

    Private Function ReadZalraVio_UK() As String
        On Error GoTo Read_Zaldenia_Err
        Dim bOK As Boolean
        Dim bFirstRecord As Boolean
        Dim oPayment As Payment
        Dim pos As Integer


        bFirstRecord = False

        sFormatType = "ZalraVio_UK"

        Do While True
            oPayment = Me.oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirstRecord = True

            ' Only a zero-length buffer ends the loop; Len of Nothing is also 0. A returned
            ' "ERROR" does not stop it.
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBatch()
        ReadZalraVio_UK = sImportLineBuffer
        Exit Function

Read_Zaldenia_Err:
        ' The error is raised again with source "ReadZalraVio_UK - BabelFile", keeping its number
        ' and description.
        Err.Raise(Err.Number, "ReadZalraVio_UK - BabelFile", Err.Description)

    End Function
    Private Function ReadGarnoto_Migrering() As String
        Dim bOK As Boolean
        Dim bFirstRecord As Boolean
        Dim oPayment As Payment


        bFirstRecord = False

        sFormatType = "Garnoto Migrering"

        Do While True
            oPayment = Me.oPayments.Add("")
            oPayment.objFile = oFile
            oPayment.VB_Profile = oProfile
            oPayment.ImportFormat = iImportFormat
            oPayment.StatusCode = sStatusCode
            sImportLineBuffer = oPayment.Import(sImportLineBuffer)
            bFirstRecord = True

            ' As in ZalraVio, only an empty buffer returned by Payment.Import ends the batch.
            If Len(sImportLineBuffer) = 0 Then
                Exit Do
            End If

        Loop

        AddInvoiceAmountOnBatch()
        ' The transferred amount is set equal to the invoice total just summed, without raising
        ' the amount-set flags.
        nMON_TransferredAmount = nMON_InvoiceAmount
        ReadGarnoto_Migrering = sImportLineBuffer

    End Function
End Class
