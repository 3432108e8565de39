' Reads three kinds of input files into the Batch collection of the partial BabelFile class, and
' each reader first reads one line ahead into sImportLineBuffer. The MT940 reader handles the
' header and tag lines itself, keeping opening balance, debit total and closing balance in locals
' so the statement can be reconciled. It hands each credit statement line to a new Batch whose
' Import consumes lines and returns the first one it did not use. The other two readers loop the
' same way, creating a batch per pass until the stream ends or a sentinel line appears. Each
' reader finishes with AddInvoiceAmountOnBabelFile, which totals the imported amounts on the file
' object.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.Constants
Imports valdeNia.DataAccess
Imports valdeNia.BabelFiles
Imports valdeNia.Enums

Partial Public Class BabelFile

    'XNET - 26.09.2014 added next to row
    ' 08.11.2012 - new variable to hold imported line

#Region "Private/friend methods"

    ''' <summary>
    ''' Reads one line ahead with ReadGenericRecord, then loops creating one batch per pass. Each
    ''' batch's Import starts from the buffered line and returns the next line it did not consume,
    ''' so the buffer stays owned by the batch until Import returns.
    ''' </summary>
    Private Function ReadSGFinans_FakturaHistorikkAq() As Boolean
        Dim oBatch As Batch
        Dim bOK As Boolean
        Dim bPayToOwnAccount As Boolean
        Dim bLastWasCreditpayment As Boolean
        Dim oPayment As Payment

        'Read the file into memory

        'Read the first line before looping
        sImportLineBuffer = ReadGenericRecord(oFile, False)

        ' Unlike the other readers, this loop stops only on end of stream, checked after each
        ' batch import; an empty or "ERROR" buffer does not end it.
        Do While True

            bLastWasCreditpayment = False

            ' Sender and receiver get the same fixed text on every pass.
            sIDENT_Sender = "SG Finans"
            sIDENT_Receiver = "SG Finans"

            bLastWasCreditpayment = False

            ' Because the flag is set just before it is tested, every pass creates a batch.
            bPayToOwnAccount = True 'Make sure nothing is added earlier
            If bPayToOwnAccount Then
                'INPUT-record
                oBatch = oBatches.Add("")
                With oBatch
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    sImportLineBuffer = .Import(sImportLineBuffer)
                End With 'oBatch'
                bPayToOwnAccount = True
            End If

            If oFile.AtEndOfStream Then
                Exit Do
            End If
        Loop 'Loop for several Batches/Payments

        ' Add MON_TransferredAmount and MON_InvoiceAmount to Babelfile object
        AddInvoiceAmountOnBabelFile()

    End Function
    ''' <summary>
    ''' Parses an MT940 statement tag by tag. When bBothCreditAndDebit is False, only credit
    ''' statement lines become batches, and debit amounts are parsed here and subtracted from
    ''' dDebitTransferredSum. When it is True, every statement line becomes a batch, and with a
    ''' profile in use the closing-balance tag adds one more batch with a single payment that
    ''' carries the balances and account.
    ''' </summary>
    Private Function ReadMT940E_Valvoro(ByVal bBothCreditAndDebit As Boolean) As Boolean

        ' added 01.11.2017
        ' Option for a "dummy"-payment for both creditpayments and debitpayments
        ' and then keep the balance.
        Dim oBatch As Batch
        Dim bOK As Boolean
        Dim bPayToOwnAccount As Boolean
        Dim bLastWasCreditpayment As Boolean
        Dim dOpeningBalance As Double
        Dim bDebitPayment As Boolean
        Dim sDateProduction As String
        Dim dClosingBalance As Double
        Dim dDebitTransferredSum As Double
        Dim bIsDateProductionSet As Boolean
        Dim sNoOfTransactions As String
        Dim oPayment As Payment
        Dim bNoOpeningForAccount As Boolean
        Dim bIsInvoiceAmountOK As Boolean
        Dim iWantedPosition As Integer
        Dim iPos As Integer
        Dim sSumAmountText As String
        Dim bReverseBalance As Boolean
        Dim bAddedPayment As Boolean


        'Read the file into memory
        bNoOpeningForAccount = False

        sImportLineBuffer = vbNullString

        'Read the first line before looping
        sImportLineBuffer = ReadMT940Record(oFile, True)

        ' XokNET 24.10.2011
        If Left$(sImportLineBuffer, 3) <> "ä4:" And Left$(sImportLineBuffer, 5) <> "-åä4:" And Left$(sImportLineBuffer, 3) <> "{1:" Then
            BabelError.BabelImportError(iImportFormat, FilenameIn, sImportLineBuffer, "10011", "", "", "", 0)
        End If
        ' When the first record is not the "{1:" block, one more record is read, so the sender and
        ' receiver below come from that second line.
        If Left$(sImportLineBuffer, 3) <> "{1:" Then
            ' Added 03.10.2019, sometimes strange first line
            sImportLineBuffer = ReadMT940Record(oFile, False)
        End If

        ' In a "{1:F01..." basic header, positions 1-6 hold "{1:F01", so the eight characters from
        ' position 7 are the sender identifier.
        sIDENT_Sender = Mid$(sImportLineBuffer, 7, 8)
        ' A recognised identifier fixes the bank value; otherwise oCargo.Bank takes eBank, and an
        ' unspecified eBank gives an unspecified bank.
        Select Case sIDENT_Sender

            Case "ABNANL2A"
                oCargo.Bank = BabelFiles.Bank.ABN_Amro_NL

            Case Else
                If eBank = BabelFiles.Bank.No_Bank_Specified Then
                    oCargo.Bank = BabelFiles.Bank.No_Bank_Specified
                Else
                    oCargo.Bank = eBank
                End If
        End Select

        ' A twelve-character identifier overrides the choice above, and a second identifier found
        ' anywhere on the line picks between two bank values. For these files the message number
        ' is the ten characters from position 19.
        If Mid$(sImportLineBuffer, 7, 12) = "ODFONOKKAXXX" Then
            If InStr(sImportLineBuffer, "NDEAFIHH") > 0 Then
                oCargo.Bank = BabelFiles.Bank.Miderel_FI
            Else
                oCargo.Bank = BabelFiles.Bank.Valvoro
            End If
            sEDI_MessageNo = Mid$(sImportLineBuffer, 19, 10)
        End If

        ' Receiver is the 11 characters from position 47 of the header line.
        sIDENT_Receiver = Mid$(sImportLineBuffer, 47, 11)

        bAddedPayment = False

        ' Each pass handles the line in the buffer. bPayToOwnAccount means the reader consumed the
        ' line and must read the next one. bLastWasCreditpayment means a batch import must take
        ' the line instead. Tags that set neither flag keep the values from the previous pass.
        Do While True

            bFileFromBank = True
            sStatusCode = "02"

            Select Case Left$(sImportLineBuffer, 4)
                ' A new message header clears the credit state, so a closing balance that follows
                ' will not be written into an earlier batch.
                Case "{1:F"
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False
                    bIsInvoiceAmountOK = False
                    ' 20.11.2019
                    ' new code for Miderel_NO; use SWIFT-part of headerline, got no tag 20:
                    ' {2:O9400719191212KREDNONBXXXX01217188431912120719N}
                    If oCargo.Bank = BabelFiles.Bank.Miderel_NO Then
                        Dim iNo As Integer
                        iNo = 0
                        ' If "2:O940" is not found, InStr gives 0 and the Mid below starts at
                        ' position 10.
                        iNo = InStr(1, sImportLineBuffer, "2:O940", CompareMethod.Text)
                        ' Skips the six matched characters and the four after them, then takes 28
                        ' characters as the message number.
                        sEDI_MessageNo = Mid$(sImportLineBuffer, iNo + 10, 28)
                    End If

                Case ":13D"
                    ' ":13D:" is five characters long, so positions 6-7, 8-9 and 10-11 are year,
                    ' month and day. The year is prefixed with "20", so only 2000-2099 can result.
                    dDATE_Production = DateSerial(CInt("20" & Mid$(sImportLineBuffer, 6, 2)), CInt(Mid$(sImportLineBuffer, 8, 2)), CInt(Mid$(sImportLineBuffer, 10, 2)))
                    sDateProduction = "20" & Mid$(sImportLineBuffer, 6, 6)
                Case ":20:"
                    ' New:
                    sEDI_MessageNo = Trim$(Mid$(sImportLineBuffer, 5))
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False

                Case ":21:"
                    ' XokNET 09.05.2012
                    bPayToOwnAccount = True 'Make sure nothing is added earlier
                    bLastWasCreditpayment = False

                Case ":25:"
                    oCargo.I_Account = Trim$(Mid$(sImportLineBuffer, 5))
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False
                Case ":28C"
                    ' New
                    oCargo.REF = Trim$(Mid$(sImportLineBuffer, 6))
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False
                ' The tag is accepted without action, so the flags from the previous pass decide
                ' what happens next.
                Case ":34F"

                ' Layout is ":60F:", then the D/C mark at position 6, the date at 7-12, the
                ' currency at 13-15 and the amount from 16. For "1234,56" the comma is at 20, so
                ' the length is 20+3-16 = 7 and the whole amount is taken. A trailing comma gets
                ' "00" appended, and a missing comma raises error 1.
                Case ":60F", ":60M"
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False

                    ' Opening balance
                    ' XNET 13.11.2012
                    dDebitTransferredSum = 0

                    ' XokNET 23.01.2012
                    sDateProduction = "20" & Mid$(sImportLineBuffer, 7, 6)
                    ' XokNET - 28.09.2014
                    oCargo.MONCurrency = Mid$(sImportLineBuffer, 13, 3)
                    iWantedPosition = InStr(16, sImportLineBuffer, ",")
                    If iWantedPosition = 0 Then
                        Err.Raise(1, "ReadMT940 Valvoro,", "No opening balance found")
                    Else
                        sSumAmountText = Mid$(sImportLineBuffer, 16, iWantedPosition + 3 - 16)
                        ' XNET 06.02.2014
                        If Right$(sSumAmountText, 1) = "," Then
                            sSumAmountText = sSumAmountText & "00"
                        End If
                        dOpeningBalance = CDbl(ConvertToAmount(sSumAmountText, vbNullString, ",", False, False))
                        ' A "D" mark makes the balance negative, so it can be compared with a
                        ' negative closing balance.
                        If Mid$(sImportLineBuffer, 6, 1) = "D" Then
                            dOpeningBalance = dOpeningBalance * -1 'New code added 16.05.2006
                        End If
                    End If

                    ' Until a credit line creates a batch, the closing balance has no batch to be
                    ' written into.
                    bIsInvoiceAmountOK = False


                ' ":61:" plus a six-digit value date fill positions 1-10. A digit at position 11
                ' means a four-digit entry date fills 11-14, so the mark is read at 15; otherwise
                ' it is read at 11. "D" is a debit. "R" followed by "D" is treated as a credit,
                ' and "R" followed by anything else as a debit. Any other mark is a credit, which
                ' hands the line to a batch import.
                Case ":61:"
                    ' XNET 23.10.2013
                    If IsNumeric(Mid$(sImportLineBuffer, 11, 1)) Then
                        ' first char numeric, "old" format - with valuta and dispositingsdate, one pos for D
                        If Mid$(sImportLineBuffer, 15, 1) = "D" Then
                            bDebitPayment = True
                            bPayToOwnAccount = True
                            bLastWasCreditpayment = False
                        ElseIf Mid$(sImportLineBuffer, 15, 1) = "R" Then
                            'Reverering or negative korreksjon
                            If Mid$(sImportLineBuffer, 16, 1) = "D" Then
                                bDebitPayment = False
                                bPayToOwnAccount = False
                                bLastWasCreditpayment = True
                                bIsInvoiceAmountOK = True
                            Else
                                bDebitPayment = True
                                bPayToOwnAccount = True
                                bLastWasCreditpayment = False
                            End If
                        Else
                            bDebitPayment = False
                            bPayToOwnAccount = False
                            bLastWasCreditpayment = True
                            bIsInvoiceAmountOK = True
                        End If
                    Else
                        ' no valuta and avistering in the begning of the line
                        If Mid$(sImportLineBuffer, 11, 1) = "D" Then
                            bDebitPayment = True
                            bPayToOwnAccount = True
                            bLastWasCreditpayment = False
                        ElseIf Mid$(sImportLineBuffer, 11, 1) = "R" Then
                            'Reverering or negative korreksjon
                            If Mid$(sImportLineBuffer, 12, 1) = "D" Then
                                bDebitPayment = False
                                bPayToOwnAccount = False
                                bLastWasCreditpayment = True
                                bIsInvoiceAmountOK = True
                            Else
                                bDebitPayment = True
                                bPayToOwnAccount = True
                                bLastWasCreditpayment = False
                            End If
                        Else
                            bDebitPayment = False
                            bPayToOwnAccount = False
                            bLastWasCreditpayment = True
                            bIsInvoiceAmountOK = True
                        End If
                    End If
                    ' In both-directions mode debits also go to a batch import, so
                    ' dDebitTransferredSum is built only from batch invoice amounts.
                    If bBothCreditAndDebit Then
                        bPayToOwnAccount = False
                        bLastWasCreditpayment = True
                        bIsInvoiceAmountOK = True
                    Else
                        ' iPos is 4 when an entry date is present, plus 1 for an "R" mark at 15.
                        ' If position 12+iPos is not a digit, such as a third currency letter, one
                        ' more character is skipped. With an entry date and a "D" at 15, iPos is 4
                        ' and the amount starts at 16.
                        If bDebitPayment Then
                            ' 23.10.2013
                            ' This might not work if the companies have payments in foreign currencies
                            If IsNumeric(Mid$(sImportLineBuffer, 11, 1)) Then
                                ' 04.07.2012 - changed from 2 to 4
                                iPos = 4
                            Else
                                iPos = 0
                            End If
                            If Mid$(sImportLineBuffer, 15, 1) = "R" Then
                                iPos = iPos + 1
                            End If
                            If Mid$(sImportLineBuffer, 11 + iPos, 1) = "C" Then
                                bReverseBalance = False
                            Else
                                bReverseBalance = True
                            End If
                            If Not IsNumeric(Mid$(sImportLineBuffer, 12 + iPos, 1)) Then
                                iPos = iPos + 1
                            End If
                            ' For "1234,56" starting at 16 with the comma at 20, the length is
                            ' 20+3-12-4 = 7. The slice may also take up to two characters after a
                            ' shorter decimal part.
                            iWantedPosition = InStr(12 + iPos, sImportLineBuffer, ",")
                            ' XNET - 01.11.2012
                            If iWantedPosition = 0 Then
                                Err.Raise(1, "ReadMT940,", "No amount found")
                            Else
                                sSumAmountText = Mid$(sImportLineBuffer, 12 + iPos, iWantedPosition + 3 - 12 - iPos)
                                ' Fix added 07.06.2011 - sometimes the amount only has one decimal
                                If Not vbIsNumeric(Mid$(sSumAmountText, Len(sSumAmountText) - 1, 1), "0123456789") Then
                                    sSumAmountText = Left$(sSumAmountText, Len(sSumAmountText) - 2) & "00"
                                ElseIf Not vbIsNumeric(Right$(sSumAmountText, 1), "0123456789") Then
                                    sSumAmountText = Left$(sSumAmountText, Len(sSumAmountText) - 1) & "0"
                                End If

                                ' XNET - 17.06.2013 - read the amount as string, not long. If not, will have problem with large numbers
                                dDebitTransferredSum = dDebitTransferredSum - CDbl(ConvertToAmount(sSumAmountText, vbNullString, ",", False, False))
                            End If

                        End If ' bDebitPayment

                    End If ' bBothCreditAndDebit

                ' Parsed like the opening balance, except that no "00" is appended after a
                ' trailing comma.
                Case ":62F", ":62M"
                    iWantedPosition = InStr(16, sImportLineBuffer, ",")
                    ' XNET - 01.11.2012
                    If iWantedPosition = 0 Then
                        Err.Raise(1, "ReadMT940,", "No closing balance found")
                    Else
                        sSumAmountText = Mid$(sImportLineBuffer, 16, iWantedPosition + 3 - 16)
                        ' XNET - 17.06.2013
                        dClosingBalance = CDbl(ConvertToAmount(sSumAmountText, vbNullString, ",", False, False))

                        ' XNET 22.06.2012
                        If Mid$(sImportLineBuffer, 6, 1) = "D" Then
                            dClosingBalance = dClosingBalance * -1
                        End If
                    End If

                    ' XNET 22.02.2012
                    If dClosingBalance - dOpeningBalance <> dDebitTransferredSum Then
                        Err.Raise(1, "ReadMT940,", "The total sum of imported amounts, differs from the difference between the opening balance and the closing balance.")
                    End If

                    ' bIsInvoiceAmountOK is set only on a credit line, which creates a batch in
                    ' the same pass, so oBatch exists here. That batch already holds the opening
                    ' balance in No_Of_Records.
                    If bIsInvoiceAmountOK Then
                        ' Writes closing balance in the last batch
                        oBatch.No_Of_Transactions = dClosingBalance
                    ElseIf bBothCreditAndDebit And bProfileInUse Then
                        ' we allow both credit and debit in same batch
                        oBatch = oBatches.Add("")
                        oBatch.objFile = oFile
                        oBatch.VB_Profile = oProfile
                        oBatch.ImportFormat = iImportFormat
                        oBatch.StatusCode = sStatusCode
                        oBatch.REF_Bank = oCargo.REF
                        oBatch.DATE_Production = sDateProduction
                        oBatch.No_Of_Transactions = dClosingBalance
                        oBatch.No_Of_Records = dOpeningBalance

                        ' XNET 30.01.2014
                        oPayment = oBatch.Payments.Add("")
                        oPayment.objFile = oFile
                        oPayment.VB_Profile = oProfile
                        oPayment.I_Account = oCargo.I_Account
                        oPayment.REF_Bank2 = oCargo.REF
                        oPayment.MON_AccountCurrency = oCargo.MONCurrency
                        oPayment.MON_InvoiceCurrency = oCargo.MONCurrency
                        oPayment.ImportFormat = iImportFormat
                        oPayment.StatusCode = sStatusCode
                        ' XNET - 14.11.2013 - added test to get check for correct account_nr
                        oPayment.VB_FilenameOut_ID = resource.CheckAccountNo(oCargo.I_Account, oCargo.REF, oProfile, False)

                    End If
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False
                Case ":64:"
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False
                Case ":86:"
                    ' av og til 2 linjer med innhold
                    If bAddedPayment Then
                        bPayToOwnAccount = True
                        bLastWasCreditpayment = False
                        bAddedPayment = False
                    Else
                        If bDebitPayment Then
                            bPayToOwnAccount = True
                            bLastWasCreditpayment = False
                        Else
                            bPayToOwnAccount = True
                            bLastWasCreditpayment = False
                        End If
                    End If 'bAddedPayment
                Case ":90C"
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False
                Case ":90D"
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False
                Case "-å "
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False
                Case "-}{5"
                    bPayToOwnAccount = True
                    bLastWasCreditpayment = False

                ' An unknown tag reports import error 10010-029. The flags keep their previous
                ' values, which decide whether the reader advances.
                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-029", "", "", "", 0)
            End Select

            ' The reader advances only when this pass's line was consumed here, never when a batch
            ' import must still read it.
            If bPayToOwnAccount Then
                sImportLineBuffer = ReadMT940Record(oFile, False)
            End If

            ' The new batch receives the ":61:" line still in the buffer, together with the
            ' opening balance and production date. Import returns the first line it did not use.
            ' Its MON_InvoiceAmount is added to the sum so the closing-balance check includes
            ' credits.
            If bLastWasCreditpayment Then

                oBatch = oBatches.Add("")
                With oBatch
                    .objFile = oFile
                    .VB_Profile = oProfile
                    .ImportFormat = iImportFormat
                    .StatusCode = sStatusCode
                    .REF_Bank = oCargo.REF
                    .No_Of_Records = dOpeningBalance
                    .DATE_Production = sDateProduction
                    sImportLineBuffer = .Import(sImportLineBuffer)
                End With
                dDebitTransferredSum = dDebitTransferredSum + oBatch.MON_InvoiceAmount
                bAddedPayment = True

            End If

            'We must never read more if AtEndOfStream = True
            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then
                Exit Do
            ElseIf sImportLineBuffer = "ERROR" Then
                Exit Do
            End If

        Loop 'Loop for several Batches/Payments

        ' Add MON_TransferredAmount and MON_InvoiceAmount to Babelfile object
        bOK = AddInvoiceAmountOnBabelFile()

    End Function

    ''' <summary>
    ''' Loads the mapping file named in the profile's file setup and shows a message when the file
    ''' is missing. It then passes the number of header lines given by the mapping to
    ''' PassHeaderline, from an Excel sheet or from the text file. Each remaining record is then
    ''' imported through batches that share the mapping object.
    ''' </summary>
    Private Function ReadPelnoVikMappingOut() As Boolean
        'Read mapped customized format
        '
        Dim sTemp As String
        Dim oBatch As Batch
        Dim bOK As Boolean
        Dim i As Short
        Dim iHeaderLine As Short

        'Get the name of the mappingfile from the profile
        If bProfileInUse Then
            sTemp = oProfile.FileSetups(iFileSetup_ID).MappingFileName
        End If

        'Stop if the mappingfile is not found
        If Dir$(sTemp, FileAttribute.Normal) = "" Then
            MsgBox(LRS(60177, sTemp, Nothing, Nothing), MsgBoxStyle.OkOnly, "ReadPelnoVikMappingOut")
            ReadPelnoVikMappingOut = False
            Exit Function
        End If

        ' XokNET 15.02.2013
        oMapping = New Mapping

        'Initializing the mapping object
        oMapping.Init(sTemp)

        'Passing on iNoOfHeaderLines to ReadRecord
        i = oMapping.NoOfHeaderLines

        ' For Excel input, the workbook is opened read-only with alerts turned off, and rows are
        ' read from the first worksheet. Otherwise lines come from ReadGenericRecord.
        If oMapping.GetFileType = "Excel" Then
            'Open the Excel file
            appExcel = New Microsoft.Office.Interop.Excel.Application
            appExcel.DisplayAlerts = False 'Don't display system messages

            oXLWBook = appExcel.Workbooks.Open(getlongpath(sFilenameIn), , True) 'Open as read-only

            'Assume that data in first sheet
            iXLWSheetNo = 1
            oXLWSheet = oXLWBook.Worksheets(iXLWSheetNo)

            'To speed up things, reset the variable that keeps track of which row is been read.
            ReadLineFromExcel(oXLWSheet, 0, -1)
            'New positioning point based on NoOfHeaderlines
            For iHeaderLine = 1 To i
                sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 99, 99999999)
                oMapping.PassHeaderline(sImportLineBuffer)
            Next iHeaderLine
            sImportLineBuffer = ReadLineFromExcel(oXLWSheet, 99, 99999999)
        Else
            ' XokNET 11.01.2012 changed behavior for import
            For iHeaderLine = 1 To i
                sImportLineBuffer = ReadGenericRecord(oFile, False)
                oMapping.PassHeaderline(sImportLineBuffer)
            Next iHeaderLine
            sImportLineBuffer = ReadGenericRecord(oFile, False)
        End If

        ' Each pass creates a batch that shares the file, sheet, profile and mapping, and its
        ' Import returns the next unread line. "ERROR" and "EXIT" end the loop, as do end of
        ' stream and an empty buffer.
        Do While True

            bOK = False
            bFileFromBank = False
            sStatusCode = "00"

            'INPUT-record
            oBatch = oBatches.Add("")

            With oBatch
                .objFile = oFile
                .objXLSheet = oXLWSheet
                .VB_Profile = oProfile
                .Mapping = oMapping
                .ImportFormat = iImportFormat
                .StatusCode = sStatusCode
                sImportLineBuffer = .Import(sImportLineBuffer)
            End With 'With oBatch

            bOK = False

            ' XNET 12.12.2011 - must use AtEndOfStream
            'Must add check on string "ERROR" to detect Excel-error on invalid row in file
            'must also avoid that len(sinputline) = 0
            Dim bExcelCheck As Boolean
            bExcelCheck = sImportLineBuffer = "ERROR" Or sImportLineBuffer = "EXIT"

            If bExcelCheck Then Exit Do

            If oFile.AtEndOfStream = True Or Len(sImportLineBuffer) = 0 Then

                Exit Do

            End If 'End of file
        Loop

        'Add MON_TransferredAmount and MON_InvoiceAmount to Babelfile object
        AddInvoiceAmountOnBabelFile()

        ' The mapping is cleared after all batches are imported, and the next call creates a new
        ' one.
        oMapping = Nothing

    End Function

#End Region

End Class
