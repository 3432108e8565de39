' Parses two import formats into the current Payment: a fixed-length factoring line and a tagged
' multi-record bank layout. Each read routine starts from the line already held in
' sImportLineBuffer, fills the class-level payment fields, adds Invoice objects to oInvoices and
' returns the next unconsumed line so the caller can continue from it. When a profile is in use,
' CheckAccountNo picks the export file ID once per call. Option Compare Text makes the string
' comparisons, including the Select Case on record tags, case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.ServiceModel
Imports System.Xml.XPath
Imports System.IO
Imports DGVPrinterHelper

Partial Public Class Payment

#Region "Local variables used by Payment class"


    ' Local variables for fieldcontent, used by more than one import format
#End Region


#Region "Read routines"
    ''' <summary>
    ''' Handles one line per call: the Do loop always exits after one pass, so each call adds one
    ''' invoice, reads one further record and returns that new line.
    ''' </summary>
    Private Function Read_0001327_StrandCoFactoring() As String
        ' Strand&Co Factoring
        ' Records:
        ' 000001: 1
        '               [2-4]SenderID,
        '               3
        '               [4-9]File,
        '               [10-16]Posting,
        '               [17-23]Date,
        '               [24-33]SeqNo,
        '               [34-38]"00100";
        ' 000002: 2
        '               [2-8]FakturaKundeNr,
        '               [9-14]FakturaFakturaNr,
        '               [15-23]Blank,
        '               [24-29]FakturaValutaDato
        '               [30-33]Blank,
        '               [34-38]"00110";
        ' 000003: 5
        '               [2-20]EngangsBel?b,
        '               [21-23]EngangsBel?bValuta,
        '               [24-38]"00110";
        ' 000004: 9
        '               [2-11]AntalWord,
        '               [12-18]AntalCWord,
        '               [19-21]Blank,
        '               [22-33]AdditionsSum,
        '               [34-38]"00999";

        Dim bx As Invoice
        Dim bContinue As Boolean
        Dim bNewFiletransfer As Boolean = False
        Dim bNewBatch As Boolean
        Dim bNewInvoice As Boolean = True
        Dim bNewPayment As Boolean

        Do

            bContinue = False
            bNewBatch = False
            bNewPayment = True

            ' A line counts as fixed length when it holds fewer than 10 semicolons and fewer than
            ' 10 tabs; each count is the length lost by removing that character, so a line with 3
            ' semicolons gives 3. Other lines skip this block and keep the amount, dates and
            ' client number from before.
            If Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, ";", "")) < 10 And Len(sImportLineBuffer) - Len(Replace(sImportLineBuffer, vbTab, "")) < 10 Then
                ' Fixed recordlength
                If Mid(sImportLineBuffer, 39, 2) = "22" Then
                    ' Characters 39-40 equal to "22" select code 709, whose amount is negated
                    ' below; any other value gives 701.
                    sPayCode = "709" ' Accountcredited
                Else
                    sPayCode = "701" ' Credittransfer domestic
                End If
                ' The client number is "0001" followed by the line's first three characters, and
                ' the same value becomes the receiving account.
                sVB_ClientNo = "0001" & Mid(sImportLineBuffer, 1, 3)
                sI_Account = sVB_ClientNo
                ' Both dates are six-character fields prefixed with "20" to supply the century
                ' before conversion.
                dDate_Payment = StringToDate("20" & Mid(sImportLineBuffer, 16, 6))
                dDATE_Value = StringToDate("20" & Mid(sImportLineBuffer, 22, 6))
                ' Val reads the eleven characters from position 41 as a number, so "00000012345"
                ' gives 12345, and with code 709 it becomes -12345.
                nMON_InvoiceAmount = Val(Mid(sImportLineBuffer, 41, 11))
                If sPayCode = "709" Then
                    ' if 709 make amount negative!
                    nMON_InvoiceAmount = nMON_InvoiceAmount * -1
                End If
            End If

            ' These flags are set unconditionally, so every pass checks the export file, builds an
            ' invoice and reads the next record.
            sStatusCode = "02"
            bContinue = True
            bNewBatch = True

            ' Check which file shall be used as export-file
            If bNewPayment Then
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
            End If


            If bNewBatch Then
                ' Always create a new invoice on the payment
                bx = oInvoices.Add("")

                '- Set reference to current object
                bx.objFile = oFile
                ' - Set reference to the profile
                bx.VB_Profile = oProfile
                ' Assign values
                bx.CustomerNo = Mid(sImportLineBuffer, 4, 6)
                ' Customer number (positions 4-9) and invoice number (10-15) are kept as text, and
                ' the one amount fills the invoice, transferred and account amounts alike.
                bx.InvoiceNo = Mid(sImportLineBuffer, 10, 6)
                bx.MON_InvoiceAmount = nMON_InvoiceAmount
                bx.MON_TransferredAmount = nMON_InvoiceAmount
                bx.MON_AccountAmount = nMON_InvoiceAmount
                bx.ImportFormat = iImportFormat

                bNewFiletransfer = True
                bNewInvoice = True
            End If

            ' The next line comes from the PelleVex record reader using the client number, and it
            ' is what this function returns.
            If bContinue Then
                ' Continue to read next record
                ' ------------------------
                sImportLineBuffer = ReadRecords.Read_0001327_PelleVexFakturaRecord(oFile, sVB_ClientNo, False)
            End If

            Exit Do
        Loop

        Read_0001327_StrandCoFactoring = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads tagged records, keyed on their first three characters, until a P80 line, end of
    ''' stream, or a CRF line arriving after freetext has already produced an invoice.
    ''' </summary>
    Private Function ReadBankOfAmerica_UK() As String
        Dim o_Invoice As Invoice
        Dim o_Freetext As Freetext
        Dim bNewFiletransfer As Boolean = False
        Dim bFirstRecord As Boolean = True
        Dim bContinue As Boolean
        Dim bFreetext As Boolean
        Dim sFreetext As String = Nothing

        Do
            bContinue = False
            bFreetext = False

            Select Case Mid(sImportLineBuffer, 1, 3)

                Case "CRF" ' Sutartynes nr.
                    ' A CRF seen after an invoice was built belongs to the next payment, so the
                    ' loop stops without reading past it.
                    If bNewFiletransfer Then Exit Do
                    sI_Account = Trim(Mid(sImportLineBuffer, 20, 35))
                    bFreetext = False
                    bContinue = True

                Case "P20" ' Operacijos data
                    dDate_Payment = StringToDate(Mid(sImportLineBuffer, 40, 8))
                    ' Dots are removed and the text is converted implicitly under Option Strict
                    ' Off, so "1234.56" becomes 123456.
                    nMON_InvoiceAmount = Replace(Mid(sImportLineBuffer, 48, 18), ".", "")
                    sMON_InvoiceCurrency = Mid(sImportLineBuffer, 66, 3)
                    bFreetext = False
                    bContinue = True

                Case "P40"
                    ' P40 overwrites the account taken from CRF and sets the payment type.
                    sI_Account = Trim(Mid(sImportLineBuffer, 4, 35))
                    sPayType = "D" ' Infrabank Payment Transaction
                    bFreetext = False
                    bContinue = True

                Case "P41"
                    sE_Account = Trim(Mid(sImportLineBuffer, 21, 35))
                    bFreetext = False
                    bContinue = True

                ' P42 and P50 carry nothing used here and are only stepped over.
                Case "P42"
                    bFreetext = False
                    bContinue = True

                Case "P50"
                    bFreetext = False
                    bContinue = True

                Case "P53"
                    sE_Name = Trim(Mid(sImportLineBuffer, 4, 35))
                    bFreetext = False
                    bContinue = True

                Case "P55"
                    sE_Adr1 = Trim(Mid(sImportLineBuffer, 4, 35))
                    sE_Adr2 = Trim(Mid(sImportLineBuffer, 39, 35))
                    bFreetext = False
                    bContinue = True

                Case "P56"
                    sE_City = Trim(Mid(sImportLineBuffer, 4, 30))
                    sE_Zip = Trim(Mid(sImportLineBuffer, 36, 11))
                    bFreetext = False
                    bContinue = True

                Case "P70"
                    ' Only 30 characters from position 7 are kept; the text is attached to the
                    ' invoice further down.
                    sFreetext = Mid(sImportLineBuffer, 7, 30)
                    bFreetext = True
                    bContinue = True

                Case "P80"
                    ' P80 ends the payment without reading on, so the P80 line itself is returned.
                    Exit Do

                Case Else
                    ' Unknown tags are reported, and bContinue stays False, so no new line is read
                    ' for them.
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)

            End Select


            ' At end of stream the loop ends before the export-file, invoice and freetext steps
            ' for the current record.
            If oFile.AtEndOfStream Then
                Exit Do
            End If

            ' Check which file shall be used as export-file
            If bFirstRecord Then
                ' The export-file lookup runs once, after the first record of the call, so it uses
                ' whatever account that record set.
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo(I_Account, sREF_Own, oProfile, False)
                End If
                bFirstRecord = False
            End If

            ' The first P70 line adds one invoice carrying the full payment amount; each P70
            ' line adds one freetext line to that invoice.
            If bFreetext Then
                If Not bNewFiletransfer Then
                    o_Invoice = oInvoices.Add("")
                    o_Invoice.objFile = oFile
                    o_Invoice.ImportFormat = iImportFormat
                    o_Invoice.VB_Profile = oProfile
                    o_Invoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    o_Invoice.MON_TransferredAmount = nMON_InvoiceAmount
                End If
                o_Freetext = o_Invoice.Freetexts.Add("")
                o_Freetext.Text = sFreetext
                bNewFiletransfer = True
            End If

            If bContinue Then
                ' The next line is read only for handled tags, keeping the buffer aligned with the
                ' tag tested on the next pass.
                sImportLineBuffer = ReadBankOfAmerica_UKRecord(oFile)
            End If

        Loop

        ' Runs once, after every invoice and freetext line for this payment has been added.
        AddInvoiceAmountOnPayment()
        ReadBankOfAmerica_UK = sImportLineBuffer

    End Function
#End Region

End Class
