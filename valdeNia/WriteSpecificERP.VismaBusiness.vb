' Writes incoming payments from a set of BabelFiles as a Visma Business import text, appending to
' sFilenameOut. For each BabelFile it first checks whether any payment qualifies, then walks
' batches and payments, looks up the receiving account in the profile to get GL accounts,
' currency, voucher type and company, and opens a new company block with headers whenever the
' company or currency changes. Each final, non-zero invoice becomes one record chosen by its match
' type, and each qualifying batch ends with one bank balancing record. The voucher counter runs
' through nLastVoucherNo and is written back to the profile client. A mode chosen by the first
' BabelFile's Special text groups several client numbers under one firm block, writes totals per
' block, ignores the Exported flag and never sets it.
Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports System.Data.SqlClient
Imports System.IO

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns True when the whole run succeeds; any failure leaves as a PaymentException, so the
    ''' function never returns False. sI_Account is ByRef, so the caller sees the last account
    ''' looked up. iFormat_ID picks the FileSetup whose status is raised. bThisIsOCR chooses between
    ''' OCR and non-OCR payments for the balancing records and in the special mode. With bMultiFiles
    ''' set, only payments whose VB_ClientNo equals sClientNo are written.
    ''' </summary>
    Public Function WriteVisma_Business(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef bThisIsOCR As Boolean) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim nRecCount As Double, nSumAmount As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim i As Short
        Dim sClientText As String, sTmp As String
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim bExportoBabelFile As Boolean, bExportoBatch As Boolean, bExportPayment As Boolean, bFacturaClientFound As Boolean
        Dim Kontert As String
        Dim aLaga As String, aSwift As String, aIBAN As String, aLand As String
        Dim sOwnRef As String, sExtraInfo As String, sLastOwnRef As String
        Dim bIsDomestic As Boolean, bIsEuro As Boolean
        Dim sFromCurrency As String, sToCurrency As String
        Dim bExportBunt As Boolean
        Dim nVoucherNo As Double, nLastVoucherNo As Double, sType As String, sSubType As String, sLastType As String,
        sLastSubType As String, sFirmNo As String, sInvoiceAmount As String,
        sBankAccount As String, sLastBankaccount As String, sLastText As String
        Dim bFirstLine As Boolean
        Dim bFoundVisma As Boolean
        Dim aClientnumber As String
        Dim sCurrencyCode As String, sLastClientnumber As String
        Dim sBankAccAdmin As String
        Dim sCurrency As String
        Dim sGLText As String
        Dim bExportInvoice As Boolean
        Dim nNoOfTrans As Double
        ' Holds the code that xDelim returns from an invoice's MyField. It is kept between
        ' invoices and payments, so it always holds the last code extracted.
        Dim sCustomerID As String = ""
        Dim sSponsorNBR As String = "" ' Eksportgruppa i VISMA+InfoSoft, eksempel F14072
        ' Currency of the company block now open; together with sLastClientnumber it decides when
        ' one block is closed and the next opened.
        Dim sLastCurrency As String = ""
        ' Results GL account of the matched profile account. It is passed only to the totals
        ' writer.
        Dim sBankAccSKR As String = ""

        Try


            ' SOLVETRO_INNBETALINGER is handled as NO_TAX with a space separator; any other mode
            ' uses the Special text as it stands. Only the first BabelFile's Special value decides
            ' the mode for all files.
            If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then 'Added 10.06.2022
                sSpecialHandling = "NO_TAX"
                sSeparator = " "
            Else
                sSpecialHandling = oBabelFiles.Item(1).Special.ToUpper
            End If
            ' bExportBunt is set here and never read again.
            bExportBunt = False
            bExportoBabelFile = False
            ' While True, the next company switch writes the @WaBnd header, the batch line and the
            ' column headers. Only the grouped client numbers in special mode clear it, so other
            ' companies get a fresh header block at each switch.
            bFirstLine = True
            ' Starts empty so the first payment always triggers the profile lookup.
            sLastBankaccount = ""
            ' "0" is the voucher type and sub type used when the client has no VoucherType.
            sType = "0"
            sSubType = "0"

            oFs = New Scripting.FileSystemObject

            ' Opens for appending and creates the file if needed, so text already in the file
            ' stays in front of this run's lines.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
            ' Spesialtilpasset Medlemsinnbetalinger SOLVETRO

            For Each oBabelFile In oBabelFiles
                ' Both flags are reset per BabelFile. bExportoBatch decides whether the BabelFile
                ' is processed at all.
                bExportoBatch = False
                bExportoBabelFile = False

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Outside the special mode, only payments not yet exported count. In
                        ' multi-file mode they must also belong to sClientNo.
                        If Not oPayment.Exported Then
                            If Not bMultiFiles Then
                                bExportoBatch = True
                            Else
                                If oPayment.VB_ClientNo = sClientNo Then
                                    bExportoBatch = True
                                End If
                            End If
                            If bExportoBatch Then
                                Exit For
                            End If
                        End If
                        'SPESIALCODE for SOLVETRO_Innbetalinger
                        If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                            ' In SOLVETRO mode any payment makes the file eligible, whether or not
                            ' it was already exported.
                            bExportoBatch = True
                            Exit For
                        End If
                    Next oPayment
                    ' One qualifying payment in any batch is enough; the scan stops at the first
                    ' hit.
                    If bExportoBatch Then
                        Exit For
                    End If
                Next oBatch

                ' File header
                If bExportoBatch Then
                    ' nNoOfTrans is reset here but not used afterwards.
                    nNoOfTrans = 0
                    For Each oBatch In oBabelFile.Batches
                        ' Same qualification test as above, but per batch. A batch with no
                        ' qualifying payment gets no records, no balancing line and no voucher
                        ' write-back.
                        bExportPayment = False
                        For Each oPayment In oBatch.Payments
                            If Not oPayment.Exported Then
                                If Not bMultiFiles Then
                                    bExportPayment = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportPayment = True
                                    End If
                                End If
                            End If

                            'REMARK: For SOLVETRO skal alle batches/betalinger i filen tas med.
                            If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                                ' SOLVETRO takes every batch, including already exported payments.
                                bExportPayment = True
                                Exit For
                            End If

                        Next oPayment
                        If bExportPayment Then
                            ' Reset per batch so each batch can get its own balancing record after
                            ' its payments.
                            bExportoBabelFile = False
                            ' nSumAmount is zeroed here and not used further.
                            nSumAmount = 0
                            For Each oPayment In oBatch.Payments
                                ' Each payment is tested again on its own, because the batch test
                                ' only proves that at least one payment qualifies.
                                bExportPayment = False
                                ' SOLVETRO re-reads exported payments because this mode never sets
                                ' Exported (see below), so OCR and non-OCR runs both see the same
                                ' payments.
                                If oPayment.Exported = False Or oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                                    If Not bMultiFiles Then
                                        bExportPayment = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportPayment = True
                                        End If
                                    End If
                                    'SPESIALCODE for SOLVETRO_Innbetalinger
                                    If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                                        ' StatusCode "-1" payments are never exported in SOLVETRO
                                        ' mode. In single-file mode client F14010 is left out, and
                                        ' in multi-file mode only sClientNo is written.
                                        If oPayment.StatusCode <> "-1" Then
                                            If Not bMultiFiles Then
                                                bExportPayment = True
                                                ' One file only for SOLVETRO
                                                If oPayment.VB_ClientNo = "F14010" Then
                                                    bExportPayment = False
                                                End If
                                            Else
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportPayment = True
                                                Else
                                                    bExportPayment = False
                                                End If
                                            End If
                                        Else
                                            bExportPayment = False
                                        End If
                                    End If
                                    ' Only payments that passed the tests above are looked up,
                                    ' counted and written.
                                    If bExportPayment Then
                                        ' The profile lookup runs only when the bank account
                                        ' changes, except in SOLVETRO mode, where it runs for every
                                        ' payment because the company depends on each payment's
                                        ' invoices.
                                        If oPayment.I_Account <> sLastBankaccount Or oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then


                                            ' only one company for the profile
                                            If oPayment.VB_ProfileInUse Then
                                                ' The profile is searched FileSetup by FileSetup,
                                                ' client by client and account by account, and the
                                                ' search stops at the first account equal to the
                                                ' payment's I_Account.
                                                sI_Account = oPayment.I_Account
                                                ' bFoundVisma is cleared only here. If the lookup is
                                                ' skipped because the account is unchanged, the
                                                ' result of the last lookup is kept.
                                                bFoundVisma = False
                                                For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                                    For Each oClient In oFilesetup.Clients
                                                        For Each oaccount In oClient.Accounts
                                                            If sI_Account = oaccount.Account Then
                                                                ' GLAccount is used for the bank balancing line.
                                                                ' GLResultsAccount only feeds the SOLVETRO totals.
                                                                sBankAccAdmin = Trim(oaccount.GLAccount)
                                                                sBankAccSKR = Trim(oaccount.GLResultsAccount)
                                                                ' Saves the account so later payments to the same
                                                                ' account can skip this search, outside the special
                                                                ' mode.
                                                                sLastBankaccount = oPayment.I_Account
                                                                ' The account's currency takes part in the
                                                                ' company-switch test below, so a currency change on
                                                                ' the same company also opens a new block.
                                                                sCurrency = oaccount.CurrencyCode
                                                                bFoundVisma = True
                                                                ' Defaults the company to the owning client. In
                                                                ' SOLVETRO mode the invoices can override it, and the
                                                                ' last invoice with a non-empty MyField wins. An
                                                                ' unlisted code leaves the previous value unchanged.
                                                                sSponsorNBR = oClient.ClientNo

                                                                ' Retrieve correct client per invoice
                                                                If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                                                                    ' Each invoice with a non-empty MyField can set the
                                                                    ' company, so with several such invoices the last
                                                                    ' one decides.
                                                                    For Each oInvoice In oPayment.Invoices
                                                                        If Not vb_Utils.EmptyString(oInvoice.MyField) Then
                                                                            ' An exact "NAVIGA" MyField maps straight to F14080
                                                                            ' without calling xDelim.
                                                                            If oInvoice.MyField = "NAVIGA" Then
                                                                                sSponsorNBR = "F14080"
                                                                            Else
                                                                                ' Under Option Compare Text the Select Case below
                                                                                ' matches the codes case-insensitively. A code not
                                                                                ' in the list leaves sSponsorNBR at its previous
                                                                                ' value.
                                                                                sCustomerID = xDelim(oInvoice.MyField, "|", 2, "", "", "")
                                                                                Select Case sCustomerID
                                                                                    Case "TW"
                                                                                        sSponsorNBR = "F14003"
                                                                                    Case "UP"
                                                                                        sSponsorNBR = "F14006"
                                                                                    Case "FI", "FE"
                                                                                        sSponsorNBR = "F14007"
                                                                                    Case "IF", "IFCO", "IFNO"
                                                                                        sSponsorNBR = "F14015"
                                                                                    Case "RE"
                                                                                        sSponsorNBR = "F14032"
                                                                                    Case "HI"
                                                                                        sSponsorNBR = "F14070"
                                                                                End Select
                                                                            End If
                                                                        End If
                                                                    Next
                                                                End If

                                                                '*******************************************************************
                                                                ' Konteringsspesifikasjon til hver transaksjon, f.eks.
                                                                ' @WaBnd (Descr, SrNo, ValDt, SrcTp)
                                                                ' @WaRow (TrnDt, TextLine, AcNo, ValNo, Current#, Sum, OrderNo, ...
                                                                ' Hver @FIRM_BEGIN( .. ) må avsluttes med @FIRM_END( .. ) på egen linje
                                                                ' ------------------------------------------------------------
                                                                'SPESIALCODE changing company
                                                                ' ------------------------------------------------------------
                                                                If sLastClientnumber <> sSponsorNBR Or sLastCurrency <> sCurrency Then

                                                                    If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                                                                        'Has the previous set an end? If not create one.
                                                                        If sLastClientnumber <> "" Then
                                                                            ' Before a new block opens, the totals of the block
                                                                            ' being left are written, using the previous client
                                                                            ' number and the previous currency.
                                                                            Write_SOLVETRO_VismaInfosoftTotals(sLastClientnumber, oBabelFiles, oFile, oClient, CStr(nLastVoucherNo), sType, sSubType, sBankAccSKR, sLastCurrency)

                                                                            ' A change of currency alone writes totals but no
                                                                            ' @FIRM_END, so the firm block stays open.
                                                                            If sLastClientnumber <> sSponsorNBR Then

                                                                                ' The grouped client numbers share one firm block,
                                                                                ' so leaving one of them writes no end marker.
                                                                                If sLastClientnumber = "F14003" Or sLastClientnumber = "F14006" Or sLastClientnumber = "F14015" Or sLastClientnumber = "F14032" Or sLastClientnumber = "F14070" Then
                                                                                    'Do nothing
                                                                                Else
                                                                                    'Write end firm. This indicates the end of the information 
                                                                                    sLine = "@FIRM_END(" & KeepNumericsOnly(sLastClientnumber) & ")"
                                                                                    oFile.WriteLine(sLine)
                                                                                    ' After F14080 is closed, bFirstLine is set again so
                                                                                    ' that the next company gets its own header block.
                                                                                    If sLastClientnumber = "F14080" Then
                                                                                        bFirstLine = True
                                                                                    End If
                                                                                End If

                                                                            End If

                                                                        End If
                                                                    End If
                                                                    ' only one company for the profile
                                                                    If oBatch.VB_ProfileInUse Then
                                                                        ' An empty VoucherType keeps the type from the
                                                                        ' previous client or the initial "0".
                                                                        If Len(oClient.VoucherType) > 0 Then
                                                                            sType = oClient.VoucherType
                                                                            ' Typicall "GLK#LK1" for autocnter
                                                                            ' where the first part is the type, the second the sub type
                                                                        End If
                                                                        ' Splits on the first "#": "GLK#LK1" gives sType
                                                                        ' "GLK" and sSubType "LK1". Without "#", sSubType
                                                                        ' keeps its previous value.
                                                                        If InStr(sType, "#") > 0 Then
                                                                            sSubType = Mid(sType, InStr(sType, "#") + 1)
                                                                            sType = Left(sType, InStr(sType, "#") - 1)
                                                                        End If
                                                                        ' Under Option Compare Text this comparison ignores
                                                                        ' case, like the ToUpper comparisons elsewhere.
                                                                        If oBabelFiles.Item(1).Special = "EVRITOR" Then
                                                                            sSubType = "1"
                                                                        End If
                                                                    End If


                                                                    'Add new start firm. This indicates start of one company information 
                                                                    sLastClientnumber = sSponsorNBR
                                                                    sLastCurrency = sCurrency


                                                                    'SpecialHandling
                                                                    If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                                                                        ' The grouped client numbers and F14080 write a
                                                                        ' @FIRM_BEGIN only while bFirstLine is True. After
                                                                        ' the first one, switches among them add lines to
                                                                        ' the same firm block.
                                                                        If sLastClientnumber = "F14003" Or sLastClientnumber = "F14006" Or sLastClientnumber = "F14015" Or sLastClientnumber = "F14032" Or sLastClientnumber = "F14070" Or sLastClientnumber = "F14080" Then

                                                                            'Added 06.09.2022
                                                                            If bFirstLine Then
                                                                                If sLastClientnumber = "F14080" Then
                                                                                    sLine = "@FIRM_BEGIN(14080)"
                                                                                Else
                                                                                    If sLastClientnumber = "F14007" Then
                                                                                        sLine = "@FIRM_BEGIN(14007)"
                                                                                    Else
                                                                                        ' All grouped client numbers share firm 14063. The
                                                                                        ' final close writes the matching @FIRM_END(14063).
                                                                                        sLine = "@FIRM_BEGIN(14063)"
                                                                                    End If
                                                                                End If
                                                                                oFile.WriteLine(sLine)
                                                                                ' The counter restarts from the client's stored
                                                                                ' number plus one: a stored "1200" gives 1201.
                                                                                nLastVoucherNo = CDbl(oClient.VoucherNo) + 1
                                                                            End If
                                                                        Else
                                                                            ' Any other company gets its own firm block,
                                                                            ' numbered with the digits kept from its client
                                                                            ' number, and its own counter start.
                                                                            sLine = "@FIRM_BEGIN(" & KeepNumericsOnly(sLastClientnumber) & ")"
                                                                            oFile.WriteLine(sLine)
                                                                            nLastVoucherNo = CDbl(oClient.VoucherNo) + 1
                                                                        End If
                                                                    End If

                                                                    'Exported line
                                                                    If bFirstLine Then
                                                                        sLine = "@WaBnd ( Descr, SrNo, ValDt, SrcTp)"
                                                                        oFile.WriteLine(sLine)

                                                                        ' With sType "GLK" the line reads "PelnoVik " "GLK"
                                                                        ' "<production date>" "31", each value in its own
                                                                        ' quotes.
                                                                        sLine = """PelnoVik "" """ & sType & """ """ & oBatch.DATE_Production & """ ""31"""
                                                                        oFile.WriteLine(sLine)

                                                                        'Write headers
                                                                        If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                                                                            ' The special mode writes its own column layout. The
                                                                            ' records below must follow whichever header was
                                                                            ' written here.
                                                                            sLine = WriteVisma_Business_HeadersSOLVETRO() '04.09.2019

                                                                        Else
                                                                            sLine = WriteVisma_Business_Headers()
                                                                        End If
                                                                        oFile.WriteLine(sLine)
                                                                    End If

                                                                    'SPESIALCODE
                                                                    If sLastClientnumber = "F14003" Or sLastClientnumber = "F14006" Or sLastClientnumber = "F14015" Or sLastClientnumber = "F14032" Or sLastClientnumber = "F14070" Or sLastClientnumber = "F14080" Then
                                                                        ' Clearing the flag for the grouped numbers stops
                                                                        ' repeated headers inside the shared firm block.
                                                                        bFirstLine = False
                                                                    End If
                                                                End If

                                                                '*******************************************************************

                                                                Exit For
                                                            End If
                                                        Next oaccount
                                                        If bFoundVisma Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                    If bFoundVisma Then
                                                        Exit For
                                                    End If
                                                Next oFilesetup

                                            End If
                                        End If
                                        ' Reached with bFoundVisma False when the first lookup
                                        ' finds no matching account, or when no lookup has ever
                                        ' succeeded. The raised error is caught below and rethrown
                                        ' as a PaymentException.
                                        If Not bFoundVisma Then
                                            Err.Raise(12003, "WritePelnoVik_VismaBusiness", LRS(12003, Nothing, Nothing, Nothing))
                                        End If

                                        ' i counts free texts over all original invoices of the
                                        ' payment, not per invoice, so at most two texts are
                                        ' collected in total.
                                        i = 0
                                        sInvoiceAmount = ""
                                        For Each oInvoice In oPayment.Invoices
                                            If oInvoice.MATCH_Original Then
                                                For Each oFreeText In oInvoice.Freetexts
                                                    i = i + 1
                                                    If i = 1 Then
                                                        ' The first text starts the string and the second is
                                                        ' appended after one space. Each later invoice just
                                                        ' exits its loop once i passes 2.
                                                        sInvoiceAmount = Trim(oFreeText.Text)
                                                    ElseIf i = 2 Then
                                                        sInvoiceAmount = sInvoiceAmount & " " & Trim(oFreeText.Text)
                                                    Else
                                                        Exit For
                                                    End If
                                                Next oFreeText
                                            End If
                                        Next oInvoice
                                        ' The payer name goes in front: with E_Name "Name" and
                                        ' texts "Inv 12" and "May", the result is "Name Inv 12
                                        ' May". It is shared text for the GL and unmatched records
                                        ' below.
                                        sInvoiceAmount = Trim(oPayment.E_Name) & " " & sInvoiceAmount

                                        '------------------------------------------------------
                                        ' Run through all invoice records and create a record for
                                        ' each not exported invoice
                                        '------------------------------------------------------
                                        For Each oInvoice In oPayment.Invoices
                                            ' bExportInvoice is always True here, so only
                                            ' Exported, MATCH_Final and a non-zero amount decide.
                                            bExportInvoice = True
                                            If Not oInvoice.Exported Then
                                                If bExportInvoice And oInvoice.MATCH_Final And oInvoice.MON_InvoiceAmount <> 0 Then
                                                    ' sGLText and sExtraInfo start fresh for each
                                                    ' invoice.
                                                    sGLText = sInvoiceAmount
                                                    sExtraInfo = ""
                                                    For Each oFreeText In oInvoice.Freetexts
                                                        ' Free texts with a qualifier above 2 are put in
                                                        ' front of the GL text, so later texts come first:
                                                        ' texts "A" then "B" on "Name X" give "B A Name X".
                                                        ' Qualifier 4 texts are also concatenated, without
                                                        ' separators, into sExtraInfo.
                                                        If oFreeText.Qualifier > 2 Then
                                                            If oFreeText.Qualifier = 4 Then
                                                                sExtraInfo = sExtraInfo & Trim(oFreeText.Text)
                                                            End If
                                                            sGLText = Trim(oFreeText.Text) & " " & sGLText
                                                        End If
                                                    Next oFreeText
                                                    ' Removes runs of three spaces rather than
                                                    ' collapsing them to one.
                                                    sGLText = Replace(sGLText, "   ", "")
                                                    If Not vb_Utils.EmptyString(oPayment.VoucherNo) Then
                                                        ' A payment's own VoucherNo overrides the running
                                                        ' counter and stays in effect for the following
                                                        ' payments and the balancing record.
                                                        nLastVoucherNo = CDbl(oPayment.VoucherNo)
                                                    End If
                                                    ' In SOLVETRO mode, OCR payments produce no invoice
                                                    ' lines and are not counted. Non-OCR payments are
                                                    ' skipped in an OCR run.
                                                    If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" And IsOCR(oPayment.PayCode) Then
                                                    Else
                                                        If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" And Not IsOCR(oPayment.PayCode) And bThisIsOCR Then
                                                            Continue For
                                                        End If
                                                        ' Counted before the record is built, so a
                                                        ' suppressed F14080 line still counts and keeps the
                                                        ' file from being deleted as empty.
                                                        nRecCount = nRecCount + 1
                                                        If oInvoice.MATCH_Matched Then
                                                            ' The match type picks the record layout. Invoice
                                                            ' matches, open-invoice matches and GL matches each
                                                            ' have their own writer, and unmatched invoices use
                                                            ' the GL text.
                                                            If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnInvoice Then
                                                                sLine = WriteVisma_Business_InvoiceRecord(oPayment, oInvoice, oClient, sExtraInfo, nLastVoucherNo, sType, sSubType, oBabelFile.Special)
                                                            ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.OpenInvoice Then
                                                                sLine = WriteVisma_Business_CustomerRecord(oPayment, oInvoice, oClient, sExtraInfo, nLastVoucherNo, sType, sSubType, oBabelFile.Special)
                                                            ElseIf oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                                sLine = WriteVisma_Business_GLRecord(oPayment, oInvoice, oClient, sGLText, nLastVoucherNo, sType, sSubType, oBabelFile.Special)
                                                            Else
                                                                ' For F14080, matched invoices of any other match
                                                                ' type produce no line. Other companies get a
                                                                ' customer record.
                                                                If sSponsorNBR = "F14080" Then
                                                                    sLine = ""
                                                                Else
                                                                    sLine = WriteVisma_Business_CustomerRecord(oPayment, oInvoice, oClient, sExtraInfo, nLastVoucherNo, sType, sSubType, oBabelFile.Special)
                                                                End If
                                                            End If
                                                        Else
                                                            sLine = WriteVisma_Business_NotMatchedRecord(oPayment, oInvoice, oClient, sGLText, nLastVoucherNo, sType, sSubType, oBabelFile.Special)
                                                        End If
                                                        ' Empty results are not written, so no blank lines
                                                        ' reach the file.
                                                        If Not vb_Utils.EmptyString(sLine) Then
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next oInvoice
                                        ' SOLVETRO payments are never marked Exported, so a later
                                        ' run picks them up again.
                                        If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                                        Else
                                            ' Outside the special mode each processed payment is
                                            ' marked, so it is not exported twice. Its invoices
                                            ' are not marked here.
                                            oPayment.Exported = True
                                        End If
                                    End If
                                End If
                            Next oPayment

                            ' One balancing record per batch, and only when the batch total is
                            ' non-zero.
                            If Not bExportoBabelFile Then
                                If oBatch.MON_InvoiceAmount <> 0 Then
                                    If bThisIsOCR Then
                                        ' Only the first payment's PayCode decides whether the
                                        ' batch is OCR, and it must agree with bThisIsOCR. A batch
                                        ' of the other kind gets no balancing line in this run.
                                        If IsOCR(oBatch.Payments(1).PayCode) Then
                                            ' Uses the bank GL account and currency found in the
                                            ' last profile lookup, so it balances against the
                                            ' account of the batch's payments.
                                            sLine = WriteVisma_Business_GLBankRecord(oBatch, oPayment, oClient, nLastVoucherNo, sType, sSubType, sBankAccAdmin, sCurrency, oBabelFile.Special)
                                            oFile.WriteLine(sLine)
                                            nRecCount = nRecCount + 1
                                            bExportoBabelFile = True
                                        End If
                                    Else
                                        If Not IsOCR(oBatch.Payments(1).PayCode) Then
                                            sLine = WriteVisma_Business_GLBankRecord(oBatch, oPayment, oClient, nLastVoucherNo, sType, sSubType, sBankAccAdmin, sCurrency, oBabelFile.Special)
                                            oFile.WriteLine(sLine)
                                            nRecCount = nRecCount + 1
                                            bExportoBabelFile = True
                                        End If
                                    End If
                                End If
                            End If
                            ' Stores the counter back on the client and marks the client, the
                            ' profile and the FileSetup as changed, so the new voucher number can
                            ' be saved for the next run.
                            If oBatch.VB_ProfileInUse Then
                                ' Special for multifiles, using vb_profile
                                ' Update current voucherno for client;
                                If Not IsNothing(oClient) Then
                                    ' Str puts a leading space before positive numbers; Trim
                                    ' removes it, so 1205 is stored as "1205".
                                    oClient.VoucherNo = Trim(Str(nLastVoucherNo))
                                    oClient.Status = Profile.CollectionStatus.Changed
                                    oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                                    oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder
                                End If
                            End If
                        End If

                    Next oBatch
                End If

            Next oBabelFile

            ' Totals for SOLVETRO
            If oBabelFiles.Item(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then

                ' In the special mode the last block always gets its totals here, with the current
                ' account currency, even when no company block was opened.
                Write_SOLVETRO_VismaInfosoftTotals(sLastClientnumber, oBabelFiles, oFile, oClient, CStr(nLastVoucherNo), sType, sSubType, sBankAccSKR, sCurrency)
                If sLastClientnumber <> "" Then
                    ' Any grouped client number closes the shared firm 14063 opened earlier. Every
                    ' other company closes under its own number.
                    If sLastClientnumber = "F14003" Or sLastClientnumber = "F14006" Or sLastClientnumber = "F14015" Or sLastClientnumber = "F14032" Or sLastClientnumber = "F14070" Then
                        sLine = "@FIRM_END(14063)"
                    Else
                        sLine = "@FIRM_END(" & KeepNumericsOnly(sLastClientnumber) & ")"
                    End If
                    oFile.WriteLine(sLine)
                End If


            End If


            ' ------------------------------------------------
            ' End of run
            ' ------------------------------------------------
            If Not oFile Is Nothing Then
                ' Closing here and setting the reference to Nothing keeps the Finally block from
                ' closing the stream a second time.
                oFile.Close()
                oFile = Nothing
            End If
            ' An empty file is deleted unless in SOLVETRO mode. For client F14080 it is deleted
            ' even in that mode.
            If nRecCount = 0 Then
                If oBabelFiles.Item(1).Special.ToUpper <> "SOLVETRO_INNBETALINGER" Then
                    ' Deletes the whole file, including anything that was there before the append.
                    oFs.DeleteFile(sFilenameOut, False)
                ElseIf sClientNo = "F14080" Then
                    oFs.DeleteFile(sFilenameOut, False)
                End If

            End If


        Catch ex As Exception

            ' Rewraps any failure, including the raised error 12003, with the function name and
            ' the payment that was current, which may be Nothing if the failure came before any
            ' payment was reached.
            Throw New Payment.PaymentException("Function: WriteVisma_Business" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Also runs after an exception, so a stream left open by a failed write is closed.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception escaped the Try block.
        Return True

    End Function

End Module
