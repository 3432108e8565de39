' Reads one payment from one of three flat-file layouts into this Payment and its Invoices
' collection. The layouts are a fixed-position DirRem file keyed on columns 7-8, a fixed-position
' BOLS file keyed on columns 1-2, and a semicolon-separated QUANERIA BOLS file keyed on its first
' field. Each reader starts with the current record already held in the shared sImportLineBuffer
' and loops over records, filling Payment fields and adding Invoice objects. It advances through
' the matching ReadRecords reader or through Invoice.Import, and returns the buffered line it
' stopped on, which is the first record this payment did not consume. Option Compare Text makes
' the string comparisons and Select Case record codes case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Public Class Payment

    ''' <summary>
    ''' Builds one DirRem payment from a "30" amount record and its following "31" record, optional
    ''' "40"/"41" receiver records, and detail records passed to Invoice.Import. It stops at the
    ''' next "30" once something was imported, at an "88" or "89" trailer, or at end of stream.
    ''' </summary>
    Private Function ReadDirremFile() As String
        ' Lese DirRem-filen

        Dim bContinue As Boolean
        ' False only after a "40" record, meaning receiver data was read but no invoice has been
        ' made from it yet; a later "30" then creates that pending invoice before stopping.
        Dim bInvoice As Boolean = True
        ' Set True after the first Invoice.Import, so the next "30" record is treated as the start
        ' of another payment and left in the buffer for the caller.
        Dim bFirstTime As Boolean = False
        Dim sUnique_Id As String
        Dim bCreateAnInvoice As Boolean
        Dim bReadNextRecord As Boolean
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext

        Do While True

            bReadNextRecord = False
            bCreateAnInvoice = False
            bContinue = False
            Select Case Mid$(sImportLineBuffer, 7, 2)
                Case "30"
                    If bFirstTime Then
                        Exit Do
                    ElseIf Not bInvoice Then
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.REF_Own = sREF_Own
                        oInvoice.MON_InvoiceAmount = Trim$(CStr(nMON_InvoiceAmount))
                        If sStatusCode = "02" Then
                            oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                            oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                        End If
                        sMON_TransferCurrency = "NOK"
                        sMON_InvoiceCurrency = "NOK"
                        sMON_AccountCurrency = "NOK"
                        nMON_AccountExchRate = 100
                        nMON_LocalExchRate = 100

                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.REF_Bank = sREF_Bank1
                        bInvoice = True
                        Exit Do
                    End If

                    ' The date is read as day, month and two-digit year at positions 16-21, with
                    ' the century fixed to 20.
                    dDate_Payment = DateSerial(CInt("20" & Mid(sImportLineBuffer, 20, 2)), CInt(Mid$(sImportLineBuffer, 18, 2)), CInt(Mid(sImportLineBuffer, 16, 2)))
                    ' Val reads the 17 characters from position 33 as a number and stops at the
                    ' first character that is not part of one, giving 0 if none is numeric.
                    nMON_InvoiceAmount = Val(Mid$(sImportLineBuffer, 33, 17))
                    bAmountSetInvoice = True
                    ' Only status "02" copies the invoice amount into the transferred and account
                    ' amounts.
                    If sStatusCode = "02" Then
                        nMON_TransferredAmount = nMON_InvoiceAmount
                        nMON_AccountAmount = nMON_InvoiceAmount
                        bAmountSetTransferred = True
                    End If
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    sFormatType = "DIRREM"

                    ' The pay code is derived from the two characters at positions 5-6.
                    sPayCode = bb_utils.bbSetPayCode(Mid$(sImportLineBuffer, 5, 2), "", sFormatType, True, "", "", BabelFiles.CountryName.Unknown, "", BabelFiles.Bank.No_Bank_Specified)
                    ' Pay code "160" leaves sPayType unchanged and takes positions 22-32 as the
                    ' bank reference instead of the receiver account; any code not listed becomes
                    ' type "D".
                    Select Case Me.sPayCode
                        Case "203"
                            sPayType = "S"

                        Case "201", "205", "250"
                            sPayType = "M"

                        Case "160"
                            ' Dirrem / FI-kort
                            sREF_Bank1 = Mid$(sImportLineBuffer, 22, 11)
                            sE_Account = ""

                        Case Else
                            sPayType = "D"
                    End Select

                    If sPayCode <> "160" Then
                        sE_Account = Mid$(sImportLineBuffer, 22, 11)
                    End If
                    sUnique_Id = Mid$(sImportLineBuffer, 50, 25)

                    ' For this Special value the two-character status at position 79 is kept, with
                    ' "00" stored as empty.
                    If UCase(oCargo.Special) = "TORVILORRETURUTBET" Then
                        sStatusText = Mid$(sImportLineBuffer, 79, 2)
                        If sStatusText = "00" Then
                            sStatusText = ""
                        End If
                    End If


                    ' The record after a "30" is read at once; only a "31" is parsed here, and any
                    ' other record stays in the buffer for the next pass to dispatch.
                    sImportLineBuffer = ReadRecords.ReadDirremRecord(oFile)
                    If Mid((sImportLineBuffer), 7, 2) = "31" Then 'Móttakarinn
                        sE_Name = Mid$(sImportLineBuffer, 16, 10)
                        sREF_Own = Mid$(sImportLineBuffer, 26, 25)
                        sText_E_Statement = Mid$(sImportLineBuffer, 51, 25)

                        bContinue = True

                        ' Pay code "301", pay types "M" or "S", or status "02" go straight to
                        ' reading the next record and creating an invoice from it.
                        If Trim(sPayCode) = "301" Then
                            bReadNextRecord = True
                            bCreateAnInvoice = True
                        ElseIf sPayType = "M" Or sPayType = "S" Then
                            bReadNextRecord = True
                            bCreateAnInvoice = True
                        ElseIf sStatusCode = "02" Then
                            bReadNextRecord = True
                            bCreateAnInvoice = True
                        Else
                            ' For other payments one more record is read; if it is already the
                            ' next "30", a message is shown, the rest of the file is skipped and
                            ' "ERROR" is returned in the buffer.
                            sImportLineBuffer = ReadRecords.ReadDirremRecord(oFile)
                            If Mid((sImportLineBuffer), 7, 2) = "30" Then
                                MsgBox(lrs_VB.LRS(11001, Nothing, Nothing, Nothing), MsgBoxStyle.OkOnly, "PelnoVik")
                                Do Until oFile.AtEndOfStream
                                    oFile.SkipLine()
                                Loop
                                sImportLineBuffer = "ERROR"
                                Exit Do
                            End If
                            ' Otherwise the record just read is dispatched by the next pass
                            ' without an invoice being created here.
                            bReadNextRecord = False
                            bCreateAnInvoice = False
                        End If

                    Else
                    End If

                Case "40"
                    ' new receiver information
                    If bFirstTime Then
                    Else

                        ' Receiver name, postcode and city from fixed positions; this runs only
                        ' while nothing has been imported for the payment yet.
                        sE_Name = Mid$(sImportLineBuffer, 16, 30)
                        sE_Zip = Mid$(sImportLineBuffer, 46, 4)
                        sE_City = Mid$(sImportLineBuffer, 53, 25)

                        bReadNextRecord = True
                        bCreateAnInvoice = False
                        bInvoice = False
                    End If

                Case "41"
                    ' new receiver information
                    If bFirstTime Then
                    Else
                        sE_Adr1 = Mid$(sImportLineBuffer, 16, 30)
                        sE_Adr2 = Mid$(sImportLineBuffer, 46, 30)
                        sE_CountryCode = Mid$(sImportLineBuffer, 76, 3)
                        ' A blank country code defaults to "NO".
                        If vb_Utils.EmptyString(sE_CountryCode) Then
                            sE_CountryCode = "NO"
                        End If
                        bReadNextRecord = True
                        bCreateAnInvoice = False
                    End If

                ' Records "49" and "50" create an invoice without reading ahead, so Invoice.Import
                ' receives that record itself.
                Case "49"
                    bReadNextRecord = False
                    bCreateAnInvoice = True


                Case "50"
                    ' Extra information
                    ' Changed 30.10.2007 i 4.4 versjon
                    'Hvis den er til innbetaler, sett fristatuskoden til å være 303 , sjekk etter kode 302, og ikke endre da
                    If Mid$(sImportLineBuffer, 5, 2) = "17" Then
                        If sPayCode <> "302" Then
                            sPayCode = "303"
                        End If
                    End If
                    bReadNextRecord = False
                    bCreateAnInvoice = True

                ' On the "88" trailer, a payment that still has no invoice gets one from the held
                ' amount, so it is never returned empty; the "88" line stays in the buffer.
                Case "88"
                    If Me.Invoices.Count = 0 Then
                        oInvoice = oInvoices.Add("")
                        oInvoice.objFile = oFile
                        oInvoice.VB_Profile = oProfile
                        oInvoice.MON_InvoiceAmount = Trim$(CStr(nMON_InvoiceAmount))
                        If sStatusCode = "02" Then
                            oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                            oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                        End If
                        oInvoice.ImportFormat = iImportFormat
                        oInvoice.REF_Bank = sREF_Bank1
                        bInvoice = True
                    End If
                    Exit Do

                Case "89"
                    Exit Do
                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)


            End Select

            ' This check runs before the read and the invoice steps, so at end of stream the flags
            ' set in this pass are not acted on.
            If oFile.AtEndOfStream Then Exit Do
            If bContinue Then   'This one is for several payments in one file
                If bProfileInUse Then
                    ' With a profile active, the output file id for each payment that reached its
                    ' "31" record is looked up from I_Account and sREF_Own.
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

                End If
            End If

            If bReadNextRecord Then
                sImportLineBuffer = ReadRecords.ReadDirremRecord(oFile)
            End If

            If bCreateAnInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.REF_Own = sREF_Own
                oInvoice.MON_InvoiceAmount = Trim$(CStr(nMON_InvoiceAmount))
                If sStatusCode = "02" Then
                    oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                    oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                End If

                oInvoice.ImportFormat = iImportFormat
                oInvoice.REF_Bank = sREF_Bank1

                ' A "301" invoice takes the unique id from the "30" record, drops its file
                ' reference and ends the payment without Import, so no detail records are consumed
                ' for it.
                If Trim$(sPayCode) = "301" Then
                    oInvoice.Unique_Id = CStr(sUnique_Id)
                    oInvoice.objFile = Nothing
                    Exit Do
                ElseIf (UCase(oCargo.Special) = "WELRITRA" Or UCase(oCargo.Special) = "FYLKESMANNEN") And sPayCode = "150" Then

                    If Len(Trim$(sUnique_Id)) > 0 Then
                        sPayCode = "301"
                        oInvoice.Unique_Id = Trim(CStr(sUnique_Id))
                        oInvoice.objFile = Nothing
                        Do Until oFile.AtEndOfStream
                            If Mid$(sImportLineBuffer, 7, 2) = "49" Then
                                sImportLineBuffer = ReadRecords.ReadDirremRecord(oFile)
                            Else
                                Exit Do
                            End If
                        Loop
                        Exit Do
                    End If

                End If

                ' Import consumes the detail records and returns the first line it did not use;
                ' setting bFirstTime afterwards makes the next "30" end this payment.
                sImportLineBuffer = oInvoice.Import(sImportLineBuffer)
                bFirstTime = True
                bInvoice = True

            End If
        Loop
        ' For this Special value, each invoice without freetext gets the statement text from the
        ' last "31" record read.
        If UCase(oCargo.Special) = "ELDAREL FYLKE" Then
            'Must add any kidnumbers in paymentlevel, into freetext
            For Each oInvoice In Me.Invoices
                If oInvoice.Freetexts.Count = 0 Then
                    If sText_E_Statement.Length > 0 Then
                        oFreetext = oInvoice.Freetexts.Add("")
                        oFreetext.Text = sText_E_Statement
                    End If
                End If
            Next oInvoice

        End If


        ReadDirremFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Builds one BOLS payment from a single "15" record with exactly one invoice; a second "15",
    ''' or a "17" or "19" record, ends the loop and is returned.
    ''' </summary>
    Private Function ReadBOLSFile() As String

        ' Lese BOLS-filen

        Dim bContinue As Boolean
        Dim bFirstTime As Boolean = False
        Dim oInvoice As Invoice
        Dim bCreateAnInvoice As Boolean
        Dim bReadNextRecord As Boolean

        Do While True

            bReadNextRecord = False
            bCreateAnInvoice = False
            bContinue = False
            Select Case Mid$(sImportLineBuffer, 1, 2)
                Case "15"
                    ' Betalingsinformasjon
                    If bFirstTime Then
                        Exit Do
                    End If
                    ' The own account is set to "-" for every BOLS payment.
                    sI_Account = "-"
                    sE_Account = Mid$(sImportLineBuffer, 9, 11)
                    ' The amount is taken from the 11 signed characters at positions 20-30.
                    nMON_InvoiceAmount = bb_utils.TranslateSignedAmount(Mid$(sImportLineBuffer, 20, 11), BabelFiles.Bank.No_Bank_Specified, BabelFiles.FileType.Unknown)
                    ' Day, month and two-digit year sit at positions 34-39, with the century fixed
                    ' to 20.
                    dDate_Payment = DateSerial(CInt("20" & Mid$(sImportLineBuffer, 38, 2)), CInt(Mid$(sImportLineBuffer, 36, 2)), CInt(Mid$(sImportLineBuffer, 34, 2)))
                    ' The value date comes from the cargo's payment date, not from the record.
                    dDATE_Value = vb_Utils.StringToDate(oCargo.DATE_Payment)
                    bAmountSetInvoice = True
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    nMON_AccountAmount = nMON_InvoiceAmount
                    bAmountSetTransferred = True
                    ' BOLS payments are always given status "02", with the transferred and account
                    ' amounts equal to the invoice amount.
                    sStatusCode = "02"
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    sFormatType = "BOLS"
                    bReadNextRecord = True
                    bCreateAnInvoice = True
                    bContinue = True

                Case "17"
                    Exit Do
                Case "19"
                    Exit Do

                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)
            End Select

            If oFile.AtEndOfStream Then Exit Do
            If bContinue Then   'This one is for several payments in one file
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

                End If
            End If

            ' The next record is read before the invoice is created, and the invoice is not passed
            ' to Import, so that record is dispatched by the next pass.
            If bReadNextRecord Then
                sImportLineBuffer = ReadRecords.ReadBOLSRecord(oFile)
            End If

            If bCreateAnInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                ' Unlike the DirRem reader, the numeric amount is assigned directly rather than as
                ' trimmed text.
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                oInvoice.ImportFormat = iImportFormat
                bFirstTime = True
            End If
        Loop


        ReadBOLSFile = sImportLineBuffer

    End Function
    ''' <summary>
    ''' Reads one payment from semicolon-separated QUANERIA BOLS records. Field 1 is the record
    ''' kind.
    ''' </summary>
    Private Function ReadQUANERIA_BOLSFile() As String

        ' Lese QUANERIA - BOLS-filen
        ' Created 20.08.2012
        Dim bContinue As Boolean
        Dim bFirstTime As Boolean = False
        Dim oInvoice As Invoice
        Dim bCreateAnInvoice As Boolean
        Dim bReadNextRecord As Boolean
        Dim sFormat As String
        Dim sREFInFile As String

        Do While True

            bReadNextRecord = False
            bCreateAnInvoice = False
            bContinue = False
            ' The first semicolon-separated field is the record kind, "BOLS" or "BOLSTOTAL".
            sFormat = vb_Utils.xDelim(sImportLineBuffer, ";", 1, "", "", "")
            Select Case sFormat
                Case "BOLS"
                    ' Betalingsinformasjon
                    If bFirstTime Then
                        Exit Do
                    End If
                    sI_Account = "-"
                    sREFInFile = vb_Utils.xDelim(sImportLineBuffer, ";", 2, "", "", "")
                    ' Field 2 holds the payment date as four year digits, two month digits and two
                    ' day digits.
                    dDate_Payment = DateSerial(CInt(Left(sREFInFile, 4)), CInt(Mid$(sREFInFile, 5, 2)), CInt(Right(sREFInFile, 2)))
                    sE_Account = vb_Utils.xDelim(sImportLineBuffer, ";", 3, "", "", "")
                    ' Field 4 is text assigned to the numeric amount; Option Strict Off lets this
                    ' convert implicitly, and text that cannot be parsed raises a conversion
                    ' error.
                    nMON_InvoiceAmount = vb_Utils.xDelim(sImportLineBuffer, ";", 4, "", "", "")
                    bAmountSetInvoice = True
                    nMON_TransferredAmount = nMON_InvoiceAmount
                    nMON_AccountAmount = nMON_InvoiceAmount
                    bAmountSetTransferred = True
                    sMON_TransferCurrency = "NOK"
                    sMON_InvoiceCurrency = "NOK"
                    sMON_AccountCurrency = "NOK"
                    sFormatType = "QUANERIA_BOLS"
                    bReadNextRecord = True
                    bCreateAnInvoice = True
                    bContinue = True

                Case "BOLSTOTAL"
                    Exit Do


                Case Else
                    BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-007", "", "", "", 0)
            End Select

            ' At end of stream the loop exits before any invoice is added for this pass, so a
            ' "BOLS" record on the last line yields a payment with no invoice.
            If oFile.AtEndOfStream Then Exit Do

            If bContinue Then   'This one is for several payments in one file
                If bProfileInUse Then
                    iFilenameOut_ID = resource.CheckAccountNo(I_Account, sREF_Own, oProfile, False)

                End If
            End If

            ' The invoice is created before the read step; this does not change the result,
            ' because it uses only the values already held and not the buffer.
            If bCreateAnInvoice Then
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = oInvoice.MON_InvoiceAmount
                oInvoice.MON_AccountAmount = oInvoice.MON_InvoiceAmount
                oInvoice.ImportFormat = iImportFormat
                bFirstTime = True
            End If

            ' The record after a "BOLS" line is read last and dispatched by the next pass, where a
            ' second "BOLS" ends the payment.
            If bReadNextRecord Then
                sImportLineBuffer = ReadRecords.ReadQUANERIA_BOLSRecord(oFile)
            End If
        Loop


        ' The returned line is the "BOLS" or "BOLSTOTAL" record that stopped the loop, or the last
        ' line read at end of stream.
        ReadQUANERIA_BOLSFile = sImportLineBuffer

    End Function

End Class
