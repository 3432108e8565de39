' Builds semicolon-separated PAYMENT, ALLOC and RECON lines and a fixed-width OCR text file from
' BabelFiles, batches, payments and invoices, and reshapes a payment's invoice lines before
' export. WriteVelrizaIncomingOCR walks every file, batch and payment and picks the unexported OCR
' payments for the requested format, account and client. It then writes a start record, one detail
' line per invoice and an end record through the Wr_VelrizaOCR functions, which share the
' module-level counters. AddPostingOfCharges moves charge amounts off matched invoice lines into
' tagged offsetting lines, which ReallocatePostingOfCharges and RemoveTemporaryInvoices can undo.
' SplitKIDperInvoiceForSG replaces a single invoice line by the open ledger items of one debtor
' and document date read from an ERP database, and Option Compare Text makes every string equality
' test in the module case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module WriteVelrizaIncoming

    ''' <summary>
    ''' File-level counters shared by the Wr_VelrizaOCR functions; they are reset when a file
    ''' starts and read by the end record.
    ''' </summary>
    Private nFileSumAmount As Double
    Private nFileNoRecords As Double
    ''' <summary>
    ''' Counts detail lines written, one per invoice rather than one per payment; the end record
    ''' writes it as a six-digit count. Because all three counters live at module level, two files
    ''' being written at the same time would share them.
    ''' </summary>
    Private nFileNoTransactions As Double

#Region " Write records"

    ''' <summary>
    ''' Returns one PAYMENT line and writes nothing itself. The fields come in this order: type,
    ''' amount with a comma decimal, account, an empty company field, today's date, currency,
    ''' document type, reference, batch bank reference, OCR reference, value date, payer account, an
    ''' empty field, the INK flag and the transaction code.
    ''' </summary>
    Private Function WriteInPayment_Record(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oClient As Client, ByRef sGLAccount As String, ByVal oBabelFile As BabelFile, Optional ByRef bExportAccountNo As Boolean = True) As String
        Dim sReturnString As String
        Dim sAlias As String

        sReturnString = ""
        sReturnString = sReturnString & "PAYMENT;"

        sReturnString = sReturnString & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",") & ";"
        ' A non-empty sGLAccount takes precedence over the payment's own I_Account.
        If EmptyString(sGLAccount) Then
            sReturnString = sReturnString & oPayment.I_Account & ";"
        Else
            sReturnString = sReturnString & sGLAccount & ";"
        End If

        ' Company/division-field
        sReturnString = sReturnString & ";"

        ' Date Document
        sReturnString = sReturnString & VB6.Format(Now(), "YYYYMMDD") & ";"

        ' Billing currency
        If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
            sReturnString = sReturnString & oPayment.MON_InvoiceCurrency & ";"
        Else
            sReturnString = sReturnString & "NOK;"
        End If

        ' Document type
        ' Payment KID
        ' bankgyro
        If oPayment.ExtraD1 = "DIR" Then
            sReturnString = sReturnString & "5004;"
        ElseIf oPayment.ExtraD1 = "INK" Then
            sReturnString = sReturnString & "5005;"
        Else
            sReturnString = sReturnString & "5001;"
        End If

        ' Reference
        If EmptyString(oPayment.REF_Bank1) Then
            sReturnString = sReturnString & "0;"
        Else
            sReturnString = sReturnString & Replace(oPayment.REF_Bank1, ";", ",") & ";"
        End If

        ' Header note 1, Bankers number Velriza 11 tegn
        sReturnString = sReturnString & oBatch.REF_Bank & ";"

        ' For OCR pay codes a non-empty ExtraD2 is used as it stands. Otherwise the field is "KID"
        ' for OCR pay codes or "OSL" for all others, followed by the trimmed Unique_PaymentID, so
        ' "OSL" and 123 give "OSL123".
        If IsOCR(oPayment.PayCode) Then
            If Not EmptyString(oPayment.ExtraD2) Then
                sReturnString = sReturnString & Trim(oPayment.ExtraD2) & ";"
            Else
                sReturnString = sReturnString & "KID" & Trim(oPayment.Unique_PaymentID) & ";"
            End If
        Else
            sReturnString = sReturnString & "OSL" & Trim(oPayment.Unique_PaymentID) & ";"
        End If

        ' Baseline date
        sReturnString = sReturnString & VB6.Format(StringToDate(oPayment.DATE_Value), "YYYYMMDD") & ";"

        ' Rednings konto
        If oPayment.PayType = "D" Then
            If Len(oPayment.E_Account) = 11 Then
                If Mid(oPayment.E_Account, 5, 1) <> "9" Then
                    If oPayment.ExtraD1 = "DIR" Then
                        ' Leave it out, 001 will be attached in Velriza
                        sReturnString = sReturnString & ";"
                    ElseIf oPayment.ExtraD1 = "INK" Then
                        ' Leave it out, 006 will be attached in Velriza
                        sReturnString = sReturnString & ";"
                    Else
                        If bExportAccountNo Then
                            Select Case oPayment.E_Account
                                Case "81010787661"
                                    sReturnString = sReturnString & ";"
                                Case Else
                                    sReturnString = sReturnString & oPayment.E_Account & ";"
                            End Select
                        Else
                            sReturnString = sReturnString & ";"
                        End If
                    End If
                Else
                    sReturnString = sReturnString & ";"
                End If
            Else
                sReturnString = sReturnString & ";"
            End If
        Else
            sReturnString = sReturnString & ";"
        End If

        ' This field between the payer account and the INK flag is always empty.
        sReturnString = sReturnString & ";"

        ' The flag is the literal text True only for INK payments; every other payment gets False.
        If oPayment.ExtraD1 = "INK" Then
            sReturnString = sReturnString & "True"
        Else
            sReturnString = sReturnString & "False"
        End If
        ' Transaction code
        sReturnString = sReturnString & ";" & oBabelFile.EDI_MessageNo & PadLeft(oBatch.Index.ToString, 3, "0")

        Return sReturnString


    End Function

    ''' <summary>
    ''' Returns one ALLOC line for an invoice's share of a payment. sAmount and sSACAmount are read
    ''' with Val, which stops at the first character that cannot belong to a number and takes a
    ''' point as the decimal separator. Before building anything, it throws when the amount minus
    ''' charges would be negative, e.g. sAmount "100" with charges of 150.
    ''' </summary>
    Private Function WriteProposedAllocationRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef sSGClientNo As String, ByRef sAgreementNumber As String, ByRef sSGDebtorNo As String, ByRef sAmount As String, ByRef sSACAmount As String, ByRef nChargesAmount As Double, ByRef nFraction As Double) As String
        Dim sReturnString As String
        Dim sTmp As String
        Dim sFraction As String
        Dim i As Short
        Dim lCounter As Short

        If Val(sAmount) - nChargesAmount < 0 Then
            Throw New Exception("41829 - WriteProposedAllocationRecord" & vbCrLf & "PelnoVik is about to write an negative allocation. This is not allowed!" & vbCrLf & _
            "Payer: " & oPayment.E_Name & vbCrLf & _
            "Amount: " & ConvertFromAmountToString(CDbl(Val(CStr(oPayment.MON_InvoiceAmount))), "", "") & vbCrLf & _
            "Engasjementsnummer: " & sSGDebtorNo & vbCrLf & vbCrLf & _
            "Vennligst gå inn på manuell og omposter denne betalingen.")
        End If

        sReturnString = ""
        ' Type (ALLOC)
        sReturnString = sReturnString & "ALLOC;"
        ' +Fast verdi
        sReturnString = sReturnString & sSGClientNo & ";"
        ' +Fast verdi
        sReturnString = sReturnString & sAgreementNumber & ";"
        ' Company number
        sReturnString = sReturnString & sSGDebtorNo & ";"
        ' Contract number/segnr
        sTmp = oInvoice.MyField
        ' The contract field defaults to 001 when xDelim, given MyField, "-" and 3, returns empty
        ' or N/A.
        sTmp = xDelim(sTmp, "-", 3, "", "", "")
        If Not EmptyString(sTmp) And sTmp <> "N/A" Then
            sReturnString = sReturnString & sTmp & ";"
        Else
            sReturnString = sReturnString & "001" & ";"
        End If
        ' amount in billing currency
        sReturnString = sReturnString & ConvertFromAmountToString(CDbl(Val(sSACAmount)), "", ",") & ";"

        'Bel_ber_val
        sReturnString = sReturnString & ConvertFromAmountToString(CDbl(Val(sAmount)) - nChargesAmount, "", ",") & ";"

        ' Amount in gjeldende valuta
        sReturnString = sReturnString & ConvertFromAmountToString(CDbl(Val(sSACAmount)), "", ",") & ";"


        ' New in 2005.12.12
        ' ----------
        If nFraction = 1 Or oPayment.MATCH_Matched = BabelFiles.MatchStatus.NotMatched Then
            sReturnString = sReturnString & "1,000000" & ";"
            sReturnString = sReturnString & "1,000000"
        Else
            ' Str puts a blank before a positive number and gives no digit before the point for
            ' values below 1, so 0.5 becomes " .5". The point is swapped for a comma and the blank
            ' trimmed, which leaves ",5".
            sFraction = Str(nFraction)
            sFraction = Trim(Replace(sFraction, ".", ","))
            ' Must have leading 0 if less than 1
            If Left(sFraction, 1) = "," Then
                sFraction = "0" & sFraction
            End If

            ' Pad trailing zeros at end
            If InStr(1, sFraction, ",") > 0 Then
                ' Pads or cuts to six decimals: for "0,5" the length is 3 and the comma is at 2, so
                ' 6 - (3 - 2) = 5, and five zeros give "0,500000".
                i = 6 - (Len(sFraction) - InStr(1, sFraction, ","))
                ' More than six decimals are cut, not rounded. "0,12345678" has length 10 with the
                ' comma at 2, so i is -2, and Left up to position 8 keeps "0,123456" with no zeros
                ' added.
                If i < 0 Then
                    sFraction = Left(sFraction, InStr(1, sFraction, ",") + 6)
                    i = 0
                End If
            Else
                ' Str gives no separator for a whole number, so a point and six zeros are added
                ' here: Str(0) trims to "0" and becomes "0.000000".
                sFraction = sFraction & "."
                i = 6
            End If
            For lCounter = 1 To i
                sFraction = sFraction & "0"
            Next lCounter
            ' No of decimals must be 6, for Velriza
            sReturnString = sReturnString & sFraction & ";"
            sReturnString = sReturnString & sFraction
        End If
        ' ----------

        Return sReturnString


    End Function

    ''' <summary>
    ''' Returns a RECON line with flag N for a plain invoice settlement. The invoice amount field is
    ''' the invoice amount less nAmountToUseToAdjustInvoiceAmount, so 1000 less 200 gives 800 before
    ''' formatting. The line ends with two empty fields and a trailing semicolon.
    ''' </summary>
    Private Function WriteRECONRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef nAmountToUseToAdjustInvoiceAmount As Double, Optional ByRef nAdjustmentAmount As Double = 0) As String
        Dim sReturnString As String

        sReturnString = ""

        ' Type (RECON)
        sReturnString = sReturnString & "RECON;"
        ' +Fast verdi
        sReturnString = sReturnString & "N;"
        ' Faktura nummer
        sReturnString = sReturnString & oInvoice.InvoiceNo & ";"
        ' The line number (MATCH_ID) is written only for invoice matches; every other match type
        ' leaves the field empty.
        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
            ' Linjenummer
            sReturnString = sReturnString & oInvoice.MATCH_ID & ";"
        Else
            sReturnString = sReturnString & ";"
        End If
        ' Faktura beløp
        sReturnString = sReturnString & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount - nAmountToUseToAdjustInvoiceAmount, "", ",") & ";"

        ' A zero auto-posting amount is written as the literal 0 instead of going through
        ' ConvertFromAmountToString.
        If nAdjustmentAmount = 0 Then
            ' Ingen autoposteringsbeløp
            sReturnString = sReturnString & "0" & ";"
        Else
            sReturnString = sReturnString & ConvertFromAmountToString(nAdjustmentAmount, "", ",") & ";"
        End If
        ' Tom
        sReturnString = sReturnString & ";"

        ' Tom
        sReturnString = sReturnString & ";"

        Return sReturnString

    End Function

    ''' <summary>
    ''' Returns a RECON line with flag Y for an adjustment posting. The adjustment code decides the
    ''' amount, whether a line number is written and whether the closing date field is filled.
    ''' </summary>
    Private Function WriteRECONAdjustmentRecord(ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef nChargesAmount As Double, Optional ByRef nAdjustmentCode As Short = 0) As String
        Dim sReturnString As String
        Dim nAmount As Double
        Dim nTaxBaseAmount As Double
        Dim sAdjustmentCode As String
        Dim bSetPostingDate, bSetTaxBaseAmount As Boolean

        ' A non-zero nAdjustmentCode counts as True and wins. When it is 0, the code comes from
        ' xDelim on MyField with "-" and 5. AddPostingOfCharges appends "-" and the adjustment
        ' type to the MyField of the offsetting lines it creates.
        If nAdjustmentCode Then
            sAdjustmentCode = Trim(Str(nAdjustmentCode))
        Else
            sAdjustmentCode = xDelim((oInvoice.MyField), "-", 5, "", "", "")
        End If

        ' Every listed code sets both flags except 5042, which leaves the date field empty, and
        ' 5041 takes the discount amount instead of the invoice amount. An unlisted code leaves
        ' nAmount at 0 and both flags False, so the line carries zero amounts and empty
        ' line-number and date fields.
        Select Case Val(sAdjustmentCode)
            Case 5017
                nAmount = oInvoice.MON_InvoiceAmount
                bSetPostingDate = True
                bSetTaxBaseAmount = True
            Case 5020
                nAmount = oInvoice.MON_InvoiceAmount
                bSetPostingDate = True
                bSetTaxBaseAmount = True
            Case 5021 ' Kurstap
                nAmount = oInvoice.MON_InvoiceAmount
                bSetPostingDate = True
                bSetTaxBaseAmount = True
            Case 5022 ' Valutadiff / Gevinst
                nAmount = oInvoice.MON_InvoiceAmount
                bSetPostingDate = True
                bSetTaxBaseAmount = True
            Case 5027 ' Valutadiff / Gevinst
                nAmount = oInvoice.MON_InvoiceAmount
                bSetPostingDate = True
                bSetTaxBaseAmount = True
            Case 5040 ' Ren faktura med merverdiavgift
                nAmount = oInvoice.MON_InvoiceAmount
                bSetPostingDate = True
                bSetTaxBaseAmount = True
                ' The prefix is written into the invoice object itself, so anything that reads
                ' InvoiceNo later sees REN or MVA in front of it.
                oInvoice.InvoiceNo = "REN" & Trim(oInvoice.InvoiceNo)
            Case 5042 ' Faktura kun merverdiavgift
                nAmount = oInvoice.MON_InvoiceAmount
                bSetPostingDate = True
                bSetTaxBaseAmount = False
                oInvoice.InvoiceNo = "MVA" & Trim(oInvoice.InvoiceNo)
            Case 5041 ' Kontantrabatt
                nAmount = oInvoice.MON_DiscountAmount
                bSetPostingDate = True
                bSetTaxBaseAmount = True
            Case Else
                ' All other adjustments
        End Select

        sReturnString = ""

        ' Type (RECON)
        sReturnString = sReturnString & "RECON;"
        ' +Fast verdi
        sReturnString = sReturnString & "Y;"
        ' Faktura nummer
        sReturnString = sReturnString & oInvoice.InvoiceNo & ";"
        ' With the posting flag set, MATCH_ID is written for invoice matches, and for GL matches
        ' only when nChargesAmount is 0; every other case leaves the field empty. After it,
        ' nAmount fills both amount fields, followed by the code and an empty field.
        If bSetPostingDate Then
            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                ' Linjenummer
                sReturnString = sReturnString & oInvoice.MATCH_ID & ";"
            Else
                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL And nChargesAmount = 0 Then
                    sReturnString = sReturnString & oInvoice.MATCH_ID & ";"
                Else
                    sReturnString = sReturnString & ";"
                End If
            End If
        Else
            ' Linjenummer
            sReturnString = sReturnString & ";"
        End If
        ' Faktura beløp
        sReturnString = sReturnString & ConvertFromAmountToString(nAmount, "", ",") & ";"

        ' Beløp denne faktura
        sReturnString = sReturnString & ConvertFromAmountToString(nAmount, "", ",") & ";"

        ' Postering på faktura - Velriza may use other accounts for specific adjustments
        '===================
        sReturnString = sReturnString & sAdjustmentCode & ";"

        ' Tommelt Fra-til
        sReturnString = sReturnString & ";"

        ' Bilagsdato
        If bSetTaxBaseAmount Then
            ' The value date as yyyymmdd is written only when the tax-base flag is set. No
            ' semicolon follows this last field in either case.
            sReturnString = sReturnString & VB6.Format(StringToDate((oPayment.DATE_Value)), "YYYYMMDD")
        End If

        Return sReturnString

    End Function
#End Region

#Region " Write tull-ball functions"
    ''' <summary>
    ''' Writes one PAYMENT line straight to oFile and returns the same text. bExitLoop is always set
    ''' to False and bExportoPayment is always True, so every call writes a line. The fields are the
    ''' invoice Unique_Id, invoice amount, currency, today's date, bank reference, batch bank
    ''' reference, value date, payer account, an empty field, I_Account and an empty formal type.
    ''' </summary>
    Private Function WriteVelrizaOCR(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef oInvoice As Invoice, ByRef oClient As Client, ByRef oFile As Scripting.TextStream, ByRef bExitLoop As Boolean) As String
        Dim sLine As String
        Dim bExportoPayment As Boolean
        Dim iLength As Integer
        Dim bUsesUnique_Id As Boolean
        Dim sInvoiceTranslation As String
        Dim sRecordKID As String

        bExportoPayment = True
        ' every record must be exported:
        bExitLoop = False

        sLine = "PAYMENT;"

        ' first use unique_id to describe the transaction
        sRecordKID = Trim$(oInvoice.Unique_Id)
        bUsesUnique_Id = False

        If bExportoPayment Then
            sLine = sLine & sRecordKID & ";"
            ' Transferred amount
            sLine = sLine & ConvertFromAmountToString((oInvoice.MON_InvoiceAmount), "", ",") & ";"
            ' Only SEK is kept as the currency; every other value, including empty, is written as
            ' NOK.
            If oPayment.MON_InvoiceCurrency = "SEK" Then
                sLine = sLine & "SEK" & ";"
            Else
                sLine = sLine & "NOK" & ";"
            End If

            sLine = sLine & VB6.Format(Now, "YYYYMMDD") & ";"
            ' OCR number/ref_bank1
            sLine = sLine & Trim(oPayment.REF_Bank1) & ";"
            ' Bank number
            sLine = sLine & Trim(oBatch.REF_Bank) & ";"
            ' Payment date
            sLine = sLine & VB6.Format(StringToDate((oPayment.DATE_Value)), "YYYYMMDD") & ";"
            ' Redning's account
            If Mid(Trim(oPayment.E_Account), 5, 1) <> "9" Then
                If Len(Trim(oPayment.E_Account)) = 11 Then
                    sLine = sLine & Trim(oPayment.E_Account) & ";"
                Else
                    sLine = sLine & ";"
                End If
            Else
                ' Internal account, don't export
                sLine = sLine & ";"
            End If
            ' Payer account (empty)
            sLine = sLine & ";"
            ' Our account
            sLine = sLine & Trim(oPayment.I_Account) & ";"

            ' Formal type (empty)
            sLine = sLine & ";"

            oFile.WriteLine(sLine)

        End If


        ' The returned text is the line already written to oFile.
        WriteVelrizaOCR = sLine

    End Function


    ''' <summary>
    ''' Writes the OCR file sFilenameOut for payments that are not yet exported and whose
    ''' VB_FilenameOut_ID equals iFormat_ID. With bMultiFiles set, a payment must also have
    ''' I_Account equal to sI_Account (or sI_Account must be empty), and it must have either no
    ''' VB_ClientNo or one equal to sClientNo. nNoOfTransactionsExported counts payments and
    ''' nAmountExported sums payment amounts, while the end record counts invoice lines and sums
    ''' transferred amounts. It returns True, or throws a PaymentException that wraps any error.
    ''' </summary>
    Function WriteVelrizaIncomingOCR(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sAdditionalID As String, ByRef sClientNo As String, ByRef nNoOfTransactionsExported As Double, ByRef nAmountExported As Double) As Object
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim nTmp, nTmp2 As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bDeleteFile As Boolean
        Dim nInvoiceCounter As Double
        Dim bExported As Boolean
        Dim bFileStartWritten As Boolean
        Dim bFilsetupInUse As Boolean
        Dim bExportoPayment As Boolean
        Dim bExportThis As Boolean
        Dim nMergecounter As Double
        Dim bFromDatabase As Boolean
        Dim bVendor As Boolean
        Dim bCorporate As Boolean

        Try

            ' Store amounts per file
            nFileSumAmount = 0
            ' Nr of records pr file
            nFileNoRecords = 0
            ' Nr of transactions pr file
            nFileNoTransactions = 0

            oFs = New Scripting.FileSystemObject     ' Oppretter fil
            ' Delete file if already exists
            bDeleteFile = True
            bFileStartWritten = False
            bFilsetupInUse = False

            nNoOfTransactionsExported = 0
            nAmountExported = 0

            ' Open the file for appending
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            ' Each BabelFile is first scanned only to learn whether it holds a qualifying payment.
            ' The scan of a batch stops at the first payment whose PayCode is not OCR, so
            ' qualifying payments after that point do not, on their own, make the file or the
            ' batch count.
            For Each oBabelFile In oBabelFiles

                bExported = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If IsOCR((oPayment.PayCode)) Then
                            ' bExitLoop:= No more transactions for this client in this OCR
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                If Not bMultiFiles Then
                                    bExported = True
                                Else
                                    If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                        If Len(oPayment.VB_ClientNo) > 0 Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExported = True
                                            End If
                                        Else
                                            'No clientno, export
                                            bExported = True
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            Exit For
                        End If
                        If bExported Then
                            Exit For
                        End If
                    Next oPayment
                    If bExported Then
                        Exit For
                    End If
                Next oBatch

                If bExported Then
                    ' The start record is written once per output file, just before the first
                    ' BabelFile that holds a qualifying payment. Later BabelFiles add their detail
                    ' lines under the same start record.
                    If Not bFileStartWritten Then
                        bFileStartWritten = True
                        sLine = Wr_VelrizaOCRFileStart(oBabelFile)
                        oFile.WriteLine(sLine)
                    End If

                    nTmp = 0

                    ' Each batch is scanned again in the same way, and only batches with a
                    ' qualifying payment are written. Within such a batch the export loop below
                    ' tests every payment and does not stop at non-OCR ones.
                    For Each oBatch In oBabelFile.Batches
                        bExported = False
                        For Each oPayment In oBatch.Payments
                            If IsOCR((oPayment.PayCode)) Then
                                ' bExitLoop:= No more transactions for this client in this OCR
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                    If Not bMultiFiles Then
                                        bExported = True
                                    Else
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                bDeleteFile = False
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExported = True
                                                End If
                                            Else
                                                'No clientno, export
                                                bExported = True
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                Exit For
                            End If
                            If bExported Then
                                Exit For
                            End If
                        Next oPayment
                        If bExported Then
                            nInvoiceCounter = 0
                            nTmp = nTmp + 1
                            nTmp2 = 0
                            For Each oPayment In oBatch.Payments
                                bExportoPayment = False
                                If IsOCR((oPayment.PayCode)) Then
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                        If Not bMultiFiles Then
                                            bExportoPayment = True
                                        Else
                                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                                If Len(oPayment.VB_ClientNo) > 0 Then
                                                    If oPayment.VB_ClientNo = sClientNo Then
                                                        bExportoPayment = True
                                                    End If
                                                Else
                                                    'No clientno, export
                                                    bExportoPayment = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                                ' A qualifying payment adds one to the payment count and its
                                ' MON_InvoiceAmount to the exported total, then writes one detail
                                ' line per invoice. A payment with no invoices is counted but
                                ' writes no line and is never marked exported.
                                If bExportoPayment Then
                                    nTmp2 = nTmp2 + 1
                                    nNoOfTransactionsExported = nNoOfTransactionsExported + 1
                                    nAmountExported = nAmountExported + oPayment.MON_InvoiceAmount
                                    For Each oInvoice In oPayment.Invoices
                                        nInvoiceCounter = nInvoiceCounter + 1

                                        sLine = Wr_VelrizaOCRPayment(oPayment, oInvoice)
                                        oFile.WriteLine(sLine)

                                        ' mark as exported
                                        oPayment.Exported = True

                                    Next oInvoice
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile

            ' nFileNoRecords is above 0 only after the start record, so this test chooses between
            ' closing the file with an end record and deleting it. DeleteFile removes the whole
            ' file, including anything that was in it before this call appended.
            If nFileNoRecords > 0 Then
                sLine = Wr_VelrizaOCRFileEnd()
                oFile.WriteLine(sLine)

                oFile.Close() 'Stenger filen
                oFile = Nothing
            Else
                oFile.Close() 'Stenger filen
                oFile = Nothing

                oFs.DeleteFile(sFilenameOut, False)
            End If

        Catch ex As Exception

            ' The payment being processed when the error arose is passed to the PaymentException,
            ' together with the file name.
            Throw New Payment.PaymentException("Function: WriteVelrizaIncomingOCR" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Both normal paths set oFile to Nothing after closing it, so this Close runs only
            ' when an error left the file open.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function

    ' Lag Fileheader
    Function Wr_VelrizaOCRFileStart(ByRef oBabelFile As BabelFile) As String
        Dim sLine As String

        ' Initialize counters:
        nFileSumAmount = 0    ' Controll sumamount for all payments in the file
        ' Only this function sets the record count above zero; WriteVelrizaIncomingOCR relies on
        ' that to choose between writing the end record and deleting the file.
        nFileNoRecords = 1    ' Number of records in the file, incl. start and stop records
        nFileNoTransactions = 0 ' Number of transactions in the file

        ' The start record is 100 characters: 0, the current time as yymmddhhmm (10 characters),
        ' FB, the digit 1 and 86 blanks. In this format string, mm right after hh means minutes.
        sLine = "0"
        sLine = sLine & VB6.Format(Now, "yymmddhhmm")

        sLine = sLine & "FB"

        ' Løpenr
        sLine = sLine & "1"

        ' fyll resten med blanke
        sLine = sLine & Space(86)

        Wr_VelrizaOCRFileStart = sLine

    End Function

    ''' <summary>
    ''' Builds one detail line for an invoice and adds the invoice's transferred amount to the file
    ''' sum and one to the transaction count, so the end record matches the file only if every
    ''' returned line is written. The fields are 3, I_Account (11), value date, payment date, bank
    ''' reference (16), reference code (16), payer name (18), 1, a sign, the amount (13) and the
    ''' payer account (11). That totals 100 characters when each padded field has its width.
    ''' </summary>
    Function Wr_VelrizaOCRPayment(ByRef oPayment As Payment, ByRef oInvoice As Invoice) As String
        Dim sLine As String
        Dim sTmp, sCode As String

        nFileNoTransactions = nFileNoTransactions + 1
        nFileSumAmount = nFileSumAmount + oInvoice.MON_TransferredAmount

        ' Transaction code
        sLine = "3"

        ' I_Account is zero-padded on the left to 11 characters, so 12345 becomes 00000012345.
        sLine = sLine & PadLeft(oPayment.I_Account, 11, "0")

        ' A date is used only if it is later than 1000 days before now, since OA dates count in
        ' days; older values fall back to today. The payment date below gets the same test and
        ' fallback.
        If StringToDate((oPayment.DATE_Value)) > System.DateTime.FromOADate(Now.ToOADate - 1000) Then
            sLine = sLine & VB6.Format(StringToDate((oPayment.DATE_Value)), "yymmdd")
        Else
            ' No valid postdate found, use today
            sLine = sLine & VB6.Format(Now(), "yymmdd")
        End If
        If StringToDate((oPayment.DATE_Payment)) > System.DateTime.FromOADate(Now.ToOADate - 1000) Then
            ' Due date
            sLine = sLine & VB6.Format(StringToDate((oPayment.DATE_Payment)), "yymmdd")
        Else
            ' No valid duedate found, use today
            sLine = sLine & VB6.Format(Now(), "yymmdd")
        End If
        ' Pad trailing blanks
        sLine = sLine & PadRight(oPayment.REF_Bank1, 16, " ")

        ' InvoiceNo/Unique_ID into OCR-file
        sCode = Trim(oInvoice.Unique_Id)

        ' Codes of length 15, 16 and 25 are rebuilt to 15 characters and given a check value from
        ' AddCDV10digit. Any other length, and any 16-character code that matches no branch,
        ' passes through unchanged.
        Select Case Len(sCode)
            Case 15
                ' Keeps positions 1-5 and 7-14, dropping the sixth and the last character, then
                ' adds 00. For example, "123456789012345" gives "12345" & "78901234" & "00" =
                ' "123457890123400".
                sCode = Left(sCode, 5) & Mid(sCode, 7, 8) & "00"
                ' Correct the 10-digit CDV after 2 new positions are added
                sCode = sCode & AddCDV10digit(sCode)

            Case 16
                ' Regardless of which kind of KID we got, we correct the 10-digit CDV
                ' after 2 new positions are added
                ' Finally adds them together and send back the result
                sCode = Trim(oInvoice.Unique_Id)
                ' Each prefix branch builds 15 characters before the check value. Here that is
                ' five fixed characters, then positions 10-15 zero-padded to eight, then 00, so
                ' "123456" at positions 10-15 becomes "00123456".
                If Left(sCode, 7) = "0139166" Then
                    ' Change code to our host
                    sCode = "99166" & PadLeft(Mid(sCode, 10, 6), 8, "0") & "00"

                    sCode = sCode & AddCDV10digit(sCode)

                ElseIf Left(sCode, 7) = "9129099" Then
                    ' get rid of last KID-digit
                    sCode = Left(sCode, 13) & "00"

                    ' Keeping 13 characters and adding 00 again gives 15 characters before the
                    ' check value.
                    sCode = sCode & AddCDV10digit(sCode)

                ElseIf Left(sCode, 7) = "0109327" Then
                    ' Incoming code contains its own 10 digit CDV
                    sCode = "91327000" & Mid(sCode, 8, 5) & "00"

                    ' Eight fixed characters, positions 8-12 and 00 again make 15 characters
                    ' before the check value.
                    sCode = sCode & AddCDV10digit(sCode)

                ElseIf Left(sCode, 1) = "0" Or Left(sCode, 1) = "1" Then
                    ' Among codes starting with 0 or 1, only those with 4779 at positions 6-9 are
                    ' rebuilt; the rest keep their 16 characters.
                    If Mid(sCode, 6, 4) = "4779" Then
                        sCode = "94779" & PadLeft(Mid(sCode, 10, 6), 8, "0") & "00"
                        sCode = sCode & AddCDV10digit(sCode)
                    End If

                End If


            ' Keeps positions 1-5 and 15-24, dropping positions 6-14 and the last character, so 15
            ' characters again go to AddCDV10digit.
            Case 25
                ' Changed KID format 24.03.2014
                ' Remove the internal part
                sCode = Left(sCode, 5) & Mid(sCode, 15, 10)
                ' Correct the 10-digit CDV after 2 new positions are added
                sCode = sCode & AddCDV10digit(sCode)
        End Select

        ' The code is zero-padded on the left to the 16-character field, so an unchanged 10-digit
        ' code gets six leading zeros.
        sLine = sLine & PadLeft(sCode, 16, "0")

        sLine = sLine & PadRight(oPayment.E_Name, 18, " ")

        ' Transaction credit
        sLine = sLine & "1"

        ' Amount
        If oInvoice.MON_TransferredAmount < 0 Then
            ' The sign takes one character: - for negative amounts and 0 otherwise. The absolute
            ' value follows in 13 zero-padded digits.
            sLine = sLine & "-"
        Else
            sLine = sLine & "0"
        End If
        ' PadLeft trims its input, so the blank that Str puts first never reaches the field.
        sLine = sLine & PadLeft(Str(System.Math.Abs(oInvoice.MON_TransferredAmount)), 13, "0")

        ' Transaction code
        ' -----------------------
        If Len(oPayment.E_Account) > 5 Then
            ' A payer account longer than five characters is padded with blanks to 11, unless its
            ' fifth character is 9. Such accounts, and shorter ones, give 11 blanks instead.
            If Mid(oPayment.E_Account, 5, 1) <> "9" Then
                sLine = sLine & PadLeft(oPayment.E_Account, 11, " ")
            Else
                sLine = sLine & Space(11)
            End If
        Else
            sLine = sLine & Space(11)
        End If

        Wr_VelrizaOCRPayment = sLine

    End Function

    ' Lag 'Trailer'post
    Function Wr_VelrizaOCRFileEnd() As String
        Dim sLine As String

        ' The end record is 9, the transaction count in 6 digits, the file sum in 11, then four
        ' zero-filled count and amount fields. That makes 52 characters, which are padded with
        ' blanks to 100.
        sLine = "9"
        ' PadLeft trims its input, so the blank that Str puts first never reaches the fields.
        sLine = sLine & PadLeft(Str(nFileNoTransactions), 6, "0")
        sLine = sLine & PadLeft(Str(nFileSumAmount), 11, "0")
        sLine = sLine & "000000" ' sum credit
        sLine = sLine & "00000000000" ' sum amount
        sLine = sLine & "000000" ' sum debett
        sLine = sLine & "00000000000" ' sum amount

        'Lag resten av linjen:
        sLine = PadLine(sLine, 100, " ")

        Wr_VelrizaOCRFileEnd = sLine

    End Function

#End Region

#Region " Handle postings, Charges and adjustments"

    ''' <summary>
    ''' Moves nTotalChargesAmount off the payment's matched invoice lines into new offsetting lines,
    ''' in the order of the Invoices collection. It returns True when the whole amount was placed;
    ''' otherwise it restores the lines through ReallocatePostingOfCharges and returns False.
    ''' Eligible lines are final, matched on invoice, positive in amount and have a non-empty
    ''' MATCH_ID.
    ''' </summary>
    Private Function AddPostingOfCharges(ByRef oPayment As Payment, ByRef nTotalChargesAmount As Double, ByRef iAdjustmentType As Short) As Object
        Dim nChargesToAllocate As Double
        Dim nAmountToAllocatePerInvoice As Double
        Dim oNewInvoice As Invoice
        Dim oInvoice As Invoice
        Dim bChargesAllocated As Boolean
        Dim iAdjustmentCounter As Integer = 0
        Dim bReAllocated As Boolean

        nChargesToAllocate = nTotalChargesAmount

        ' Set its status to matched
        ' This isn't very comfortable, but we take all posible posts, starting with smallest amount
        For Each oInvoice In oPayment.Invoices
            If oInvoice.MATCH_Final Then
                If oInvoice.MON_InvoiceAmount > 0 Then
                    If oInvoice.MATCH_Matched Then
                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                            If Not EmptyString(oInvoice.MATCH_ID) Then
                                ' Type 5027 adds a single customer-matched line carrying the
                                ' negated charges and leaves the eligible line unchanged. The new
                                ' line copies MATCH_ID and MyField from the first eligible line,
                                ' and no Qualifier is set on it here.
                                If iAdjustmentType = 5027 Then
                                    nAmountToAllocatePerInvoice = nChargesToAllocate * -1
                                    oNewInvoice = oPayment.Invoices.Add("")
                                    oNewInvoice.MON_InvoiceAmount = nAmountToAllocatePerInvoice
                                    oNewInvoice.MON_TransferredAmount = nAmountToAllocatePerInvoice
                                    oNewInvoice.MATCH_Final = True
                                    oNewInvoice.MATCH_Matched = True
                                    oNewInvoice.MATCH_Original = False
                                    oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer
                                    oNewInvoice.MATCH_ID = oInvoice.MATCH_ID
                                    oNewInvoice.StatusCode = "02"
                                    oNewInvoice.MATCH_ClientNo = oInvoice.MATCH_ClientNo
                                    oNewInvoice.CustomerNo = oInvoice.CustomerNo
                                    oNewInvoice.MyField = oInvoice.MyField
                                    oNewInvoice.VB_Profile = oPayment.VB_Profile
                                    nChargesToAllocate = 0
                                Else
                                    nAmountToAllocatePerInvoice = 0
                                    ' Positive charges are taken from each eligible line, up to
                                    ' that line's amount, until none remain. For example, charges
                                    ' of 150 over lines of 100 and 300 reduce them to 0 and 250
                                    ' and add lines of -100 and -50. Negative charges go whole
                                    ' onto the first eligible line, which raises that line.
                                    If nChargesToAllocate > 0 Then
                                        ' A remainder that IsEqualAmount treats as zero counts as
                                        ' fully placed and ends the loop with success.
                                        If IsEqualAmount(nChargesToAllocate, 0) Then
                                            bChargesAllocated = True
                                            Exit For
                                        Else
                                            If nChargesToAllocate <= oInvoice.MON_InvoiceAmount Then
                                                nAmountToAllocatePerInvoice = nChargesToAllocate
                                                nChargesToAllocate = 0
                                            Else
                                                nAmountToAllocatePerInvoice = oInvoice.MON_InvoiceAmount
                                                nChargesToAllocate = nChargesToAllocate - oInvoice.MON_InvoiceAmount
                                            End If
                                        End If
                                    ElseIf nChargesToAllocate < 0 Then
                                        nAmountToAllocatePerInvoice = nChargesToAllocate
                                        nChargesToAllocate = 0 ' to cancel while loop
                                    End If
                                    If Not IsEqualAmount(nAmountToAllocatePerInvoice, 0) Then

                                        ' adjust the two invoicelines
                                        iAdjustmentCounter = iAdjustmentCounter + 1
                                        ' The original line drops by the allocated amount and the
                                        ' new line carries its negation, so the payment's total
                                        ' across its lines stays unchanged.
                                        oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount - nAmountToAllocatePerInvoice
                                        oInvoice.MON_TransferredAmount = oInvoice.MON_TransferredAmount - nAmountToAllocatePerInvoice

                                        ' To be able to find the records later, we insert "random" chars in VATCode;
                                        oInvoice.MATCH_VATCode = "ABCDEF" & Trim(Str(iAdjustmentCounter))

                                        ' Create a new transaction
                                        ' Create a new connected posting with negative amount
                                        oNewInvoice = oPayment.Invoices.Add("")
                                        oNewInvoice.MON_InvoiceAmount = nAmountToAllocatePerInvoice * -1
                                        oNewInvoice.MON_TransferredAmount = nAmountToAllocatePerInvoice * -1
                                        oNewInvoice.MATCH_Final = True
                                        oNewInvoice.MATCH_Matched = True
                                        oNewInvoice.MATCH_Original = False
                                        ' Matching on GL keeps the new line out of this loop's
                                        ' MatchedOnInvoice test.
                                        oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL
                                        oNewInvoice.MATCH_ID = oInvoice.MATCH_ID
                                        oNewInvoice.StatusCode = "02"
                                        oNewInvoice.MATCH_ClientNo = oInvoice.MATCH_ClientNo
                                        oNewInvoice.CustomerNo = oInvoice.CustomerNo
                                        oNewInvoice.InvoiceNo = oInvoice.InvoiceNo
                                        ' The Temporary qualifier marks this line for
                                        ' RemoveTemporaryInvoices. The ABCDEF tag plus counter,
                                        ' shared with the reduced original, pairs the two for
                                        ' ReallocatePostingOfCharges.
                                        oNewInvoice.Qualifier = BabelFiles.InvoiceQualifier.Temporary
                                        oNewInvoice.MyField = oInvoice.MyField & "-" & Trim(Str(iAdjustmentType))
                                        oNewInvoice.VB_Profile = oPayment.VB_Profile
                                        ' To be able to find the records later, we insert "random" chars in VATCode;
                                        oNewInvoice.MATCH_VATCode = "ABCDEF" & Trim(Str(iAdjustmentCounter))
                                    End If
                                End If
                                If IsEqualAmount(nChargesToAllocate, 0) Then
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next oInvoice

        ' Leftover charges mean the amount was not fully placed, so every partial move is undone
        ' and the Temporary lines removed before returning False.
        If IsEqualAmount(nChargesToAllocate, 0) Then
            AddPostingOfCharges = True
        Else
            bReAllocated = ReallocatePostingOfCharges(oPayment, True)
            AddPostingOfCharges = False
        End If


    End Function
    ''' <summary>
    ''' Reverses AddPostingOfCharges: for each Temporary line it adds the negation of that line's
    ''' amount back to the Ordinary line with the same VATCode tag, then clears the tag, so a line
    ''' of -50 restores 50. Temporary lines are removed only when bRemoveTemporaryInvoices is True,
    ''' and the result is always True.
    ''' </summary>
    Private Function ReallocatePostingOfCharges(ByRef oPayment As Payment, ByRef bRemoveTemporaryInvoices As Boolean) As Boolean
        Dim oNewInvoice As Invoice
        Dim oInvoice, oOriginalInvoice As Invoice
        Dim nAmount As Double
        Dim bReAllocated As Boolean
        Dim sVATCode As String

        For Each oNewInvoice In oPayment.Invoices
            If oNewInvoice.Qualifier = BabelFiles.InvoiceQualifier.Temporary Then
                nAmount = oNewInvoice.MON_InvoiceAmount * -1 ' must re-add
                ' To be able to find the records later, we insert "random" chars in VATCode;
                sVATCode = oNewInvoice.MATCH_VATCode
                For Each oInvoice In oPayment.Invoices
                    ' Only Ordinary lines are restored. The Temporary line carries the same tag
                    ' but fails the qualifier test.
                    If oInvoice.MATCH_VATCode = sVATCode Then
                        If oInvoice.Qualifier = BabelFiles.InvoiceQualifier.Ordinary Then
                            oInvoice.MON_InvoiceAmount = oInvoice.MON_InvoiceAmount + nAmount
                            oInvoice.MON_TransferredAmount = oInvoice.MON_TransferredAmount + nAmount
                            ' Remove tracing info in VATCode
                            oInvoice.MATCH_VATCode = ""
                        End If
                    End If
                Next oInvoice

            End If
        Next oNewInvoice

        If bRemoveTemporaryInvoices Then
            bReAllocated = RemoveTemporaryInvoices(oPayment)
        End If

        ReallocatePostingOfCharges = True

    End Function
    ''' <summary>
    ''' Walks the indexes from Count down to 1, so removing an item does not shift the items still
    ''' to be visited. It returns True in every case.
    ''' </summary>
    Private Function RemoveTemporaryInvoices(ByRef oPayment As Payment) As Boolean
        Dim iCount As Integer
        For iCount = oPayment.Invoices.Count() To 1 Step -1
            If oPayment.Invoices.Item(iCount).Qualifier = BabelFiles.InvoiceQualifier.Temporary Then
                oPayment.Invoices.Remove(iCount)
            End If
        Next iCount

        RemoveTemporaryInvoices = True
        Exit Function

    End Function

#End Region

#Region " SplitKIDperInvoiceFor SG "

    ''' <summary>
    ''' Replaces the payment's single invoice line by the open ledger items of one debtor and
    ''' document date, and returns True only when their total matches the payment amount. Any error,
    ''' including exceptions thrown inside, jumps to the handler, which closes the database link and
    ''' returns False.
    ''' </summary>
    Private Function SplitKIDperInvoiceForSG(ByRef sUnique_Id As String, ByRef oPayment As Payment) As Boolean

        Dim oDal As DAL = Nothing
        Dim sSQL As String = ""
        Dim iCount As Integer = 0
        Dim oInvoice, oNewInvoice As Invoice
        Dim arrAccountingInfo(,,) As String
        Dim iCompany_ID As Integer
        Dim sSG_SamlefakturaFinnFakturanummerQuerySQL As String
        Dim sSG_SamlefakturaTotalFraOpenItemSQL As String
        Dim sTmpSQL As String
        Dim k As Integer
        Dim iTotalInvoiceAmount As Double
        Dim iNewInvoiceAmount As Double
        Dim bOKInvoicesFound As Boolean
        Dim sFoundInvoiceDate As String = ""
        Dim sCustomerNo As String = ""
        Dim sKIDFromInvoice As String = ""
        Dim sTmp As String
        Dim sNewInvoiceLabel As String
        Dim bKreditnota As Boolean
        Dim nLostKroner As Double
        Dim sErrorMessage As String
        ' The client number is four characters from position 2. The invoice number, taken below,
        ' is positions 7-13 passed through RemoveLeadingCharacters with "0". For example,
        ' "912340000456700" gives client "1234" and invoice "4567".
        Dim sClientNo As String = Mid$(sUnique_Id, 2, 4)

        ' "Samlefaktura" benyttes for å gjennomføre oppgjør av flere fakturaer i samme ekspedisjon.
        ' Oppgjøret skjer som et bunnoppgjør.

        ' 1. Hent inn posten på klientnummer, som er åpen post med fakturanummer = BB_InvoiceIdentifier
        ' 2. Hent fra denne posten: Debitornummer og fakturadato.
        ' 3. Hent inn alle fakturaer, som har samme debitornummer, klientnummer og som er åpne, men i tilegg har
        '    fakturadato for fakturaen som er funnet i punktet over.

        sErrorMessage = "KID: " & sUnique_Id

        On Error GoTo ErrorSplitKIDperInvoiceForSG

        SplitKIDperInvoiceForSG = False

        ' A payment with anything other than exactly one invoice line is left untouched and gets
        ' False.
        If oPayment.Invoices.Count = 1 Then

            iCompany_ID = 1
            ' 1. Hent inn info for ERP-database
            arrAccountingInfo = bb_utils.GetERPDBInfo(iCompany_ID, 5, -1)

            ' 2. Opprett kobling til ERP-databasen
            oDal = New DAL()
            oDal.TypeOfDB = DAL.DatabaseType.ERPDB
            oDal.Company_ID = iCompany_ID
            oDal.DBProfile_ID = 1

            ' A failed connection throws, and the On Error handler turns that into a False result.
            If Not oDal.ConnectToDB() Then
                Throw New Exception(oDal.ErrorMessage)
            End If

            ' Get info about Samlefaktura
            sSG_SamlefakturaFinnFakturanummerQuerySQL = ""
            sSG_SamlefakturaTotalFraOpenItemSQL = ""

            ' The BB_ placeholders in both queries are replaced with quote-doubled values before
            ' execution. The queries return balances multiplied by 100.
            sSG_SamlefakturaFinnFakturanummerQuerySQL = "SELECT LI.DocumentDate AS BBRET_DocumentDate, " & _
                "AD.ClientNumber AS BBRET_ClientNo, AD.DebtorNumber AS BBRET_CustomerNo, LI.DocumentNumber AS BBRET_InvoiceNo, " & _
                "LI.BalanceDAC*100 as BBRET_Amount, LI.ActualBalanceDAC*100 as ActualRestAmount, LI.CurrencyCode as BBRET_Currency, " & _
                "LI.DueDate AS FFDato " & _
                "FROM LedgerItems LI " & _
                "inner join AgreementDetails_DEB AD ON AD.AgreementID = LI.DebtorAgreementID " & _
                "WHERE " & _
                "LI.Openitem = 1 " & _
                "AND LI.DocumentNumber = 'BB_InvoiceIdentifier' " & _
                "AND AD.ClientNumber = RIGHT('0000000' + '" & Replace(sClientNo, "'", "''") & "',7) " & _
                "ORDER BY AD.ClientNumber ASC, LI.DueDate ASC"

            sSG_SamlefakturaTotalFraOpenItemSQL = "SELECT AD.ClientNumber AS BBRET_ClientNo, " & _
                "AD.DebtorNumber AS BBRET_CustomerNo, LI.DocumentNumber AS BBRET_InvoiceNo, " & _
                "LI.BalanceDAC*100 as BBRET_Amount, LI.ActualBalanceDAC*100 as ActualRestAmount, LI.CurrencyCode as BBRET_Currency " & _
                "FROM LedgerItems LI " & _
                "inner join AgreementDetails_DEB AD ON AD.AgreementID = LI.DebtorAgreementID " & _
                "WHERE " & _
                "LI.Openitem = 1 " & _
                "AND AD.DebtorNumber = 'BB_CustomerNo' " & _
                "AND AD.ClientNumber = RIGHT('0000000' + '" & Replace(sClientNo, "'", "''") & "',7) " & _
                "AND LI.DocumentDate = CONVERT(datetime, 'BB_DocumentDate')"

            iTotalInvoiceAmount = 0
            iNewInvoiceAmount = 0

            ' Finn riktig verdi for spørringene, dersom de er satt opp
            For k = 0 To UBound(arrAccountingInfo, 3)
                ' A row labelled SAMLEFAKTURA1 9999 or SAMLEFAKTURA2 9999, compared in upper case,
                ' replaces the first or the second built-in query with its SQL text from (0,0,k).
                ' A later matching row overrides an earlier one.
                If UCase(arrAccountingInfo(0, 4, k)) = "SAMLEFAKTURA1 9999" Then
                    sSG_SamlefakturaFinnFakturanummerQuerySQL = arrAccountingInfo(0, 0, k)
                End If
                If UCase(arrAccountingInfo(0, 4, k)) = "SAMLEFAKTURA2 9999" Then
                    sSG_SamlefakturaTotalFraOpenItemSQL = arrAccountingInfo(0, 0, k)
                End If
            Next k

            ' Both query texts start non-empty, so this test fails only when a configured row
            ' supplies an empty text. The second query's text must also contain BBRET_Amount.
            If Not EmptyString(sSG_SamlefakturaFinnFakturanummerQuerySQL) And Not EmptyString(sSG_SamlefakturaTotalFraOpenItemSQL) Then

                If InStr(1, sSG_SamlefakturaTotalFraOpenItemSQL, "BBRET_Amount", vbTextCompare) Then

                    sSQL = Replace(sSG_SamlefakturaFinnFakturanummerQuerySQL, "BB_InvoiceIdentifier", Replace(RemoveLeadingCharacters(Mid$(sUnique_Id, 7, 7), "0"), "'", "''"))
                    sSQL = Replace(sSQL, "BB_ClientNo", Replace(sClientNo, "'", "''"))

                    ' Ikke tillatt å benytte samlefaktura for kreditnota.

                    sErrorMessage = sErrorMessage & " - " & RemoveLeadingCharacters(Mid$(sUnique_Id, 7, 7), "0")

                    ' Hent inn aktuell faktura
                    oDal.SQL = sSQL
                    iCount = 0
                    bOKInvoicesFound = False
                    ' The first query must yield exactly one row with a non-empty customer number
                    ' and a document date of the form dd.mm.yyyy, which is rebuilt as yyyymmdd.
                    ' Its text must name BBRET_DocumentDate and BBRET_CustomerNo, and the second
                    ' query's text must name BBRET_InvoiceNo; otherwise no row is accepted.
                    If oDal.Reader_Execute(-1) Then
                        Do While oDal.Reader_ReadRecord()
                            iCount = iCount + 1

                            ' Hent inn forventet kunnummer fra den første linjen
                            If InStr(1, sSQL, "BBRET_DocumentDate", vbTextCompare) > 0 Then
                                If InStr(1, sSQL, "BBRET_CustomerNo", vbTextCompare) > 0 Then

                                    sFoundInvoiceDate = oDal.Reader_GetString("BBRET_DocumentDate", True)

                                    If oDal.Reader_GetString("BBRET_CustomerNo", True) <> "" Then
                                        If sFoundInvoiceDate <> "" Then
                                            If InStr(1, sSG_SamlefakturaTotalFraOpenItemSQL, "BBRET_InvoiceNo", vbTextCompare) > 0 Then
                                                If Mid$(sFoundInvoiceDate, 3, 1) = "." And Mid$(sFoundInvoiceDate, 6, 1) = "." And Len(sFoundInvoiceDate) = 10 Then

                                                    ' Vi benytter bare fakturadatoen, utvidet med aktuelt kunnummer
                                                    sFoundInvoiceDate = Mid$(sFoundInvoiceDate, 7, 4) & Mid$(sFoundInvoiceDate, 4, 2) & Mid$(sFoundInvoiceDate, 1, 2)

                                                    sErrorMessage = sErrorMessage & " - Funnet en faktura med dato " & sFoundInvoiceDate & vbCrLf
                                                    sCustomerNo = oDal.Reader_GetString("BBRET_CustomerNo", True)
                                                    bOKInvoicesFound = True

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                        Loop ' Record
                    Else
                        Throw New Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oDal.ErrorMessage)
                    End If

                    ' Two or more rows for one invoice number cancel the split, even when a row
                    ' passed the checks.
                    If iCount > 1 Then
                        bOKInvoicesFound = False 'Kun 1 linje pr faktura, ellers feil
                        sErrorMessage = sErrorMessage & vbCrLf & "AVBRYTER PROSESS! Funnet " & iCount.ToString & " poster."
                    End If

                    If bOKInvoicesFound Then

                        iTotalInvoiceAmount = 0
                        bOKInvoicesFound = True
                        bKreditnota = False

                        ' 3. Hent inn alle fakturaer som tilhører samlefakturaen.
                        '    Søk etter fakturaer med dette kunnummeret og denne fakturadatoen
                        iCount = 0

                        sTmpSQL = Replace(sSG_SamlefakturaTotalFraOpenItemSQL, "BB_DocumentDate", Replace(sFoundInvoiceDate, "'", "''"))
                        sTmpSQL = Replace(sTmpSQL, "BB_ClientNo", Replace(sClientNo, "'", "''"))
                        sTmpSQL = Replace(sTmpSQL, "BB_CustomerNo", Replace(sCustomerNo, "'", "''"))

                        oDal.SQL = sTmpSQL
                        ' Each row of the second query adds its amount to the total. An empty
                        ' invoice number, an empty amount or a negative amount stops the reading
                        ' and cancels the split, and a negative amount also marks a credit note.
                        If oDal.Reader_Execute(-1) Then
                            If oDal.Reader_HasRows Then
                                Do While oDal.Reader_ReadRecord()
                                    iCount = iCount + 1

                                    sKIDFromInvoice = oDal.Reader_GetString("BBRET_InvoiceNo", True)
                                    sTmp = oDal.Reader_GetString("BBRET_Amount", True)

                                    If sKIDFromInvoice <> "" Then
                                        If sTmp <> "" Then
                                            iTotalInvoiceAmount = iTotalInvoiceAmount + CDbl(sTmp)
                                            If CDbl(sTmp) < 0 Then
                                                bKreditnota = True
                                                bOKInvoicesFound = False
                                                Exit Do
                                            End If
                                        Else
                                            bOKInvoicesFound = False ' Amount is not as expected, Stop
                                            Exit Do
                                        End If
                                    Else
                                        bOKInvoicesFound = False
                                        Exit Do
                                    End If

                                Loop ' Record
                            Else
                                sErrorMessage = sErrorMessage & "AVBRYTER PROSESS! Funnet 0 fakturaer på denne dato."
                            End If
                        Else
                            ' Err.Raise, like Throw, lands in the On Error handler and gives
                            ' False.
                            Err.Raise(45002, "SplitKIDperInvoiceForSG", LRSCommon(45002, Nothing, Nothing, Nothing) & oDal.ErrorMessage)
                        End If

                        ' A single matching invoice is not enough; the split needs at least two.
                        If iCount > 1 Then
                            sErrorMessage = sErrorMessage & "Funnet " & iCount.ToString & " fakturaer."
                        Else
                            bOKInvoicesFound = False
                        End If

                        If bKreditnota Then
                            sErrorMessage = sErrorMessage & vbCrLf & "AVBRYTER PROSESS! Samlefaktura inneholder kreditnota."
                            bOKInvoicesFound = False
                        End If

                        ' Allow Øresavvik up to 100,-
                        nLostKroner = 0
                        ' A difference under 100 in the scaled amounts is accepted. For example, a
                        ' payment of 50000 against a total of 49980 sets nLostKroner to 20 and the
                        ' total to the payment, and those 20 are later added to one new line.
                        If Not (IsEqualAmount(iTotalInvoiceAmount, oPayment.MON_InvoiceAmount)) Then

                            If Math.Abs(oPayment.MON_InvoiceAmount - iTotalInvoiceAmount) < 100 Then
                                nLostKroner = oPayment.MON_InvoiceAmount - iTotalInvoiceAmount
                                iTotalInvoiceAmount = oPayment.MON_InvoiceAmount
                                sErrorMessage = sErrorMessage & "Øresavvik på " & Trim(Str(nLostKroner)) & " er godtatt."
                            End If

                        End If

                        ' On success the existing line is unmatched but stays in the collection.
                        ' The second query then runs again to add one final, invoice-matched line
                        ' per open item.
                        If IsEqualAmount(iTotalInvoiceAmount, oPayment.MON_InvoiceAmount) And iCount > 1 And bOKInvoicesFound Then

                            ' Godkjenn allokering.
                            ' Need to start over again, set matchstatus at invoice level
                            ' Derfor; reversere matchingen
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.MATCH_Final = False
                                oInvoice.MATCH_Matched = False
                            Next oInvoice

                            oDal.SQL = sTmpSQL
                            If oDal.Reader_Execute(-1) Then
                                Do While oDal.Reader_ReadRecord()
                                    oNewInvoice = oPayment.Invoices.Add("")

                                    ' The difference goes onto the first row whose amount plus the
                                    ' difference stays positive, so 10000 plus 20 gives 10020.
                                    ' nLostKroner is then zeroed so that no other row receives it.
                                    ' With Option Strict Off, the string amount plus a Double adds
                                    ' numerically.
                                    If nLostKroner <> 0 And oDal.Reader_GetString("BBRET_Amount", True) + nLostKroner > 0 Then

                                        oNewInvoice.MON_InvoiceAmount = oDal.Reader_GetString("BBRET_Amount", True) + nLostKroner
                                        oNewInvoice.MON_TransferredAmount = oNewInvoice.MON_InvoiceAmount
                                        nLostKroner = 0 ' so that we will add just once

                                    Else
                                        oNewInvoice.MON_InvoiceAmount = oDal.Reader_GetString("BBRET_Amount", True)
                                        oNewInvoice.MON_TransferredAmount = oNewInvoice.MON_InvoiceAmount

                                    End If

                                    iNewInvoiceAmount = iNewInvoiceAmount + oNewInvoice.MON_InvoiceAmount

                                    oNewInvoice.MATCH_Final = True
                                    oNewInvoice.MATCH_Matched = True
                                    oNewInvoice.MATCH_Original = False
                                    oNewInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice
                                    ' Use a separate label because of less numbers available in Velriza (alloc length)

                                    sNewInvoiceLabel = "9" & sClientNo & PadLeft(oDal.Reader_GetString("BBRET_InvoiceNo", True), 8, "0") & "00"
                                    sNewInvoiceLabel = sNewInvoiceLabel & AddCDV10digit(sNewInvoiceLabel)
                                    oNewInvoice.Unique_Id = sNewInvoiceLabel

                                    oNewInvoice.StatusCode = "02"
                                    oNewInvoice.VB_Profile = oPayment.VB_Profile

                                Loop ' Record
                            Else
                                Err.Raise(45002, "SplitKIDperInvoiceForSG", LRSCommon(45002, Nothing, Nothing, Nothing) & oDal.ErrorMessage)
                            End If

                            ' A final check compares the sum of the added lines with the payment
                            ' amount. On a mismatch it calls MATCH_Undo on the payment, and the
                            ' result stays False.
                            If IsEqualAmount(iNewInvoiceAmount, oPayment.MON_InvoiceAmount) Then
                                ' Alt i orden, oppgjøret kan skje
                                SplitKIDperInvoiceForSG = True

                                sErrorMessage = sErrorMessage & vbCrLf & "VELLYKKET UTBYING!!!!! Innbetalt beløp: " & oPayment.MON_InvoiceAmount.ToString & " Totalt fakturert beløp: " & iTotalInvoiceAmount.ToString
                            Else
                                sErrorMessage = sErrorMessage & vbCrLf & "AVBRYTER PROSESS! Sluttkontroll avslører avvik. Opphever samlefaktura."

                                oPayment.MATCH_Undo()
                            End If
                        Else
                            If bKreditnota Then
                                ' Ingenting, allerede tatt med
                            Else
                                If iCount = 1 Then ' Not enough invoices, forget it
                                    sErrorMessage = sErrorMessage & vbCrLf & "AVBRYTER PROSESS! Kun en faktura."
                                Else ' Forget it, amounts dont't match
                                    sErrorMessage = sErrorMessage & vbCrLf & "AVBRYTER PROSESS! Beløp stemmer ikke. Innbetalt beløp: " & oPayment.MON_InvoiceAmount.ToString & " Totalt fakturert beløp: " & iTotalInvoiceAmount.ToString
                                End If

                            End If

                        End If

                    End If

                End If

            End If

        End If

        ' The normal exit closes the database link here; the error path below does the same before
        ' returning False.
        If Not oDal Is Nothing Then
            oDal.Close()
            oDal = Nothing
        End If
        On Error GoTo 0
        Exit Function

ErrorSplitKIDperInvoiceForSG:

        If Not oDal Is Nothing Then
            oDal.Close()
            oDal = Nothing
        End If

        Return False

    End Function

#End Region


End Module
