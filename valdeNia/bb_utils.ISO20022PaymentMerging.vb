' Collects helpers for payment handling: stripping symbols from amount text, classifying file
' formats, mapping bank name text to a Bank value, formatting exception stack frames, spotting
' same-currency IPB payments, and unpacking an enveloped bank file. The main pair works on credit
' notes in files whose Special is VALROBEX_OW_TOBANK. MergePaymentsForISO20022 folds each negative
' payment together with matching payments and flags the absorbed ones with Exported and
' SpecialMark. RemoveMergedPaymentsForISO20022 then deletes only payments carrying both flags, and
' then any batch or file left empty. Until that removal runs, the flagged payments stay in their
' collections, so code walking the payments in between still sees them.
Option Strict Off
Option Explicit On
Imports System.Diagnostics
Imports VB = Microsoft.VisualBasic
Imports Scripting
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography.X509Certificates
Imports System.Collections.Generic
Imports DidiSoft.Pgp
Imports System.Threading.Thread
Imports System.ServiceModel
Imports valdeNia

Public Partial Module bb_utils

    Public Function CleanValue(ByVal DecimalValue As String) As String
        'Get rid of possible invalid characters
        Dim sTmp As String
        sTmp = DecimalValue
        ' Every $, comma, plus and minus sign is dropped, so the sign is lost and only the decimal
        ' point survives: "-$1,234.50" becomes "1234.50". Spaces and letters are kept. The
        ' IndexOfAny test skips the four Replace calls when none of these characters occur.
        If sTmp.IndexOfAny("$,+-".ToCharArray()) > -1 Then
            sTmp = sTmp.Replace("$", "")
            sTmp = sTmp.Replace(",", "")
            sTmp = sTmp.Replace("+", "")
            sTmp = sTmp.Replace("-", "")
        End If
        Return sTmp
    End Function
    Public Function ClientSavesData(ByVal oFileSetups As valdeNia.FileSetups) As Boolean
        Dim oFileSetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim bReturnValue As Boolean = False
        ' The result is True when at least one client of any setup has SavePaymentData set. The
        ' loops do not stop at the first hit, and an empty collection or setups without clients
        ' give False.
        For Each oFileSetup In oFileSetups
            For Each oClient In oFileSetup.Clients
                If oClient.SavePaymentData = True Then
                    bReturnValue = True
                End If
            Next oClient
        Next oFileSetup
        Return bReturnValue
    End Function

    ''' <summary>
    ''' Camt055 and Camt029 are listed but stay False. Pain008_Miderel_Norway and
    ''' NorwegianAutogiroReturn are treated as return formats.
    ''' </summary>
    Public Function IsISO20022ReturnFile(ByVal eFormat As valdeNia.BabelFiles.FileType) As Boolean
        Dim bReturnValue As Boolean = False

        Select Case eFormat

            Case BabelFiles.FileType.Pain002, BabelFiles.FileType.Camt054
                bReturnValue = True

            Case BabelFiles.FileType.ISO20022_Camt056, BabelFiles.FileType.Pain008_Miderel_Norway
                bReturnValue = True

            Case BabelFiles.FileType.Camt053, BabelFiles.FileType.NorwegianAutogiroReturn
                ' XNET 22.08.2013 added next line
                bReturnValue = True

            Case BabelFiles.FileType.ISO20022_Camt055
                'Do nothing

            Case BabelFiles.FileType.ISO20022_Camt029
                'Do nothing

        End Select

        Return bReturnValue

    End Function

    Public Function IsTelepay(ByVal eFormat As valdeNia.BabelFiles.FileType) As Boolean
        Dim bReturnValue As Boolean = False

        ' Nine formats give True, among them Finland, Autogiro and a database format, so the
        ' result covers more than Telepay variants. Every other format keeps the initial False.
        Select Case eFormat

            Case BabelFiles.FileType.Telepay
                bReturnValue = True

            Case BabelFiles.FileType.Telepay2
                bReturnValue = True

            Case BabelFiles.FileType.PelnoVikDatabase
                bReturnValue = True

            Case BabelFiles.FileType.Finland
                bReturnValue = True

            Case BabelFiles.FileType.TelepayPlus
                bReturnValue = True

            Case BabelFiles.FileType.Telepay2AccountsReceivable
                bReturnValue = True

            Case BabelFiles.FileType.YSden
                bReturnValue = True

            Case BabelFiles.FileType.Autogiro
                bReturnValue = True

            Case BabelFiles.FileType.TelepayTBIO
                bReturnValue = True

        End Select

        Return bReturnValue

    End Function
    Function Visma_BankNameToeBank(sBank As String) As valdeNia.BabelFiles.Bank
        Dim eBank As valdeNia.BabelFiles.Bank

        ' The first pass needs the whole upper-cased name to equal one listed text exactly, spaces
        ' included. "Bits Standard" therefore matches, but "Bits-Standard" falls to Case Else and
        ' is left to the prefix tests below. Several texts share a result, such as "S|E|B" and
        ' "SEB_NO". Some ZENMETRO country suffixes map to differently named Bank values.
        Select Case sBank.ToUpper
            Case "ABN_AMRO_NL"
                eBank = BabelFiles.Bank.ABN_Amro_NL
            Case "BG_BANK"
                eBank = BabelFiles.Bank.BG_Norway
            Case "BITS STANDARD"
                eBank = BabelFiles.Bank.BITS_NorwegianStandard
            Case "CITIBANK_CZ"
                eBank = BabelFiles.Bank.Citibank_CZ
            Case "CITIBANK_H"
                eBank = BabelFiles.Bank.Citibank_H
            Case "DANSKE BANK"
                eBank = BabelFiles.Bank.Danske_Bank_NO
            Case "DANSKE BANK_DK"
                eBank = BabelFiles.Bank.Danske_Bank_dk
            Case "DANSKE BANK_NO"
                eBank = BabelFiles.Bank.Danske_Bank_NO
            Case "DANSKE BANK_SF"
                eBank = BabelFiles.Bank.Danske_Bank_SF
            Case "ZENMETRO"
                eBank = BabelFiles.Bank.ZenmeTro
            Case "ZENMETRO_DE"
                eBank = BabelFiles.Bank.DnBNOR_D
            Case "ZENMETRO_FI"
                eBank = BabelFiles.Bank.ZENMETRO_FI
            Case "ZENMETRO_INPS"
                eBank = BabelFiles.Bank.DnBNOR_INPS
            Case "ZENMETRO_SE"
                eBank = BabelFiles.Bank.DnBNOR_SE
            Case "ZENMETRO_US"
                eBank = BabelFiles.Bank.ZENMETRO_US
            Case "EVRY"
                eBank = BabelFiles.Bank.Evry_AS
            Case "FORENINGSSPAREBANKEN"
                eBank = BabelFiles.Bank.Foreningssparebanken
            Case "VALVORO"
                eBank = BabelFiles.Bank.Valvoro
            Case "VALVORO_SE"
                eBank = BabelFiles.Bank.Svenska_Valvoro
            Case "HSBC_UK"
                eBank = BabelFiles.Bank.HSBC_UK
            Case "ING_BANK_NL"
                eBank = BabelFiles.Bank.ING_BANK_NL
            Case "NETS"
                eBank = BabelFiles.Bank.BBS
            Case "MIDEREL"
                eBank = BabelFiles.Bank.Miderel
            Case "MIDEREL_DK"
                eBank = BabelFiles.Bank.Miderel_DK
            Case "MIDEREL_EGATEWAY"
                eBank = BabelFiles.Bank.Miderel_eGateway
            Case "MIDEREL_FI"
                eBank = BabelFiles.Bank.Miderel_FI
            Case "MIDEREL_NO"
                eBank = BabelFiles.Bank.Miderel_NO
            Case "MIDEREL_SE"
                eBank = BabelFiles.Bank.Miderel_SE
            Case "RABOBANK_NL"
                eBank = BabelFiles.Bank.RABOBANK_NL
            Case "S|E|B"
                eBank = BabelFiles.Bank.SEB_NO
            Case "SEB_FINLAND"
                eBank = BabelFiles.Bank.SEB_Finland
            Case "SEB_DK"
                eBank = BabelFiles.Bank.SEB_DK
            Case "SEB_NO"
                eBank = BabelFiles.Bank.SEB_NO
            Case "SEB_SE"
                eBank = BabelFiles.Bank.SEB_SE
            Case "SPAREBANK1"
                eBank = BabelFiles.Bank.Sparebank1
            Case "SPAREBANKEN_MIDT_NORGE"
                eBank = BabelFiles.Bank.SPAREBANKEN_MIDT_NORGE
            Case "SYDBANK"
                eBank = BabelFiles.Bank.Sydbank
            Case "SWEDBANK"
                eBank = BabelFiles.Bank.Swedbank
            Case Else
                ' Zero marks "no exact match" and sends the name through the prefix tests below.
                eBank = 0
        End Select

        ' Spaces are removed and only the leading text is compared. For example, "Svenska
        ' Valvoro AB" gives Valvoro_NO and "Danske Bank A/S" gives DanskeBank_Norway,
        ' while an unlisted suffix such as "ZENMETRO_XX" gives ZENMETRO_NO.
        If eBank = 0 Or eBank = BabelFiles.Bank.No_Bank_Specified Then
            ' 03.02.2020 - Convert old banknames not converted to vb.net format
            sBank = sBank.ToUpper
            ' added test below 30.11.2016
            If sBank.Length > 2 Then
                ' Names of three or more characters lose every space, so multi-word names line up
                ' with the prefixes. For example, "Bits Norsk" becomes "BITSNORSK", whose first
                ' four characters give BITS_NorwegianStandard.
                sBank = sBank.Replace(" ", "")
            End If

            ' Branches are tested in order and the first matching prefix wins, so a name that fits
            ' two prefixes takes the earlier branch.
            If VB.Left(sBank, 10) = "DANSKEBANK" Then
                ' Use for Norway, always?
                eBank = BabelFiles.Bank.Danske_Bank_NO

            ElseIf VB.Left(sBank, 4) = "BITS" Then
                eBank = BabelFiles.Bank.BITS_NorwegianStandard

            ElseIf VB.Left(sBank, 3) = "ZENMETRO" Then
                eBank = BabelFiles.Bank.ZenmeTro

            ElseIf VB.Left(sBank, 13) = "VALVORO" Or VB.Left(sBank, 20) = "SVENSKAVALVORO" Then
                ' Must be before SEB, started to get banknames both SEB and VALVORO in reporting 05.01.2018
                eBank = BabelFiles.Bank.Valvoro

            ElseIf VB.Left(sBank, 6) = "MIDEREL" Then
                eBank = BabelFiles.Bank.Miderel

            ElseIf VB.Left(sBank, 3) = "SEB" Or VB.Left(sBank, 5) = "S|E|B" Then
                eBank = BabelFiles.Bank.SEB_NO

            ElseIf VB.Left(sBank, 8) = "SWEDBANK" Then
                eBank = BabelFiles.Bank.Swedbank

            ElseIf VB.Left(sBank, 7) = "SYDBANK" Then
                eBank = BabelFiles.Bank.Sydbank

            Else
                ' Unspecified Bank
                eBank = BabelFiles.Bank.No_Bank_Specified
            End If

        End If

        ' An unmatched name ends as No_Bank_Specified rather than zero, because the Else branch
        ' above replaces the zero left by the first Select.
        Visma_BankNameToeBank = eBank

    End Function
    Public Function GetExceptionInfo(ex As Exception) As String
        Dim st As StackTrace = New StackTrace(ex, True)
        Dim sEx As String = ""

        For Each sf As StackFrame In st.GetFrames

            ' Frames without a line number are skipped, so the result is empty when no frame has
            ' line data. Each kept frame adds one line such as "Line:42 Method: Load File:
            ' Import.vb", with the directory stripped from the file name.
            If sf.GetFileLineNumber() > 0 Then

                sEx = sEx + "Line:" + sf.GetFileLineNumber().ToString() + " Method: " + sf.GetMethod().Name _
                + " File: " + Path.GetFileName(sf.GetFileName()) + System.Environment.NewLine
            End If
        Next
        GetExceptionInfo = sEx
    End Function
    Public Function IsIPBAustralia(ByRef oPayment As Payment) As Boolean

        ' The result is True only for a pay type starting with IPB, sent to an AU bank, where both
        ' account and transfer currency are AUD. The And operator evaluates both sides, so every
        ' property is read even when an earlier test fails.
        If VB.Left(oPayment.DnBNORTBIPayType, 3) = "IPB" And oPayment.BANK_CountryCode = "AU" Then
            If oPayment.MON_AccountCurrency = "AUD" And oPayment.MON_TransferCurrency = "AUD" Then
                Return True
            End If
        End If

        Return False

    End Function
    Public Function IsIPBSingapore(ByRef oPayment As Payment) As Boolean

        ' Same test as IsIPBAustralia, with country SG and SGD as both currencies.
        If VB.Left(oPayment.DnBNORTBIPayType, 3) = "IPB" And oPayment.BANK_CountryCode = "SG" Then
            If oPayment.MON_AccountCurrency = "SGD" And oPayment.MON_TransferCurrency = "SGD" Then
                Return True
            End If
        End If

        Return False

    End Function
    ''' <summary>
    ''' Only files whose Special is "VALROBEX_OW_TOBANK" are changed; other files are left as they
    ''' are. When a credit note stays negative, a PaymentException is thrown that carries the
    ''' unmerged-payment text.
    ''' </summary>
    Public Function MergePaymentsForISO20022(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' 20.01.2021: When an invoice is paid twice, a creditnote is added to set the amount to 0,-
        ' This function will merge the creditnote with the original invoice and zero new creditnotes

        Dim bZeroCreditNotes As Boolean
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oPaymentToMerge As valdeNia.Payment
        Dim bMergeFound As Boolean
        Dim sMergeCriteria As String
        Dim oCreditNote As valdeNia.Payment = Nothing
        Dim oInvoice As valdeNia.Invoice
        Dim oNewInvoice As valdeNia.Invoice
        Dim dUsedAmount As Double
        ' Gathers the texts for credit notes left negative. The Catch block uses it to choose the
        ' message the PaymentException carries.
        Dim sTmpErrorMessage As String = ""

        Try
            ' Payments are merged only within one file, across that file's batches. A throw while
            ' handling one file ends the whole call, so later files are not handled.
            For Each oBabelFile In oBabelFiles
                Select Case oBabelFile.Special
                    Case "VALROBEX_OW_TOBANK"
                        ' for each batch, create a criteria to merge payments with
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                oPayment.MergeThis = True
                                ' The key joins own account, transfer currency, receiver account,
                                ' SWIFT code, branch, both charge flags and payment date with no
                                ' separator. One payment can absorb another only when these
                                ' strings are equal, so a credit note and an invoice must share
                                ' date, accounts and charge settings. Earlier MergeThis and
                                ' MergeCriteria values on every payment of the file are
                                ' overwritten.
                                oPayment.MergeCriteria = oPayment.I_Account & oPayment.MON_TransferCurrency & oPayment.E_Account & oPayment.BANK_SWIFTCode & oPayment.BANK_BranchNo & CStr(oPayment.MON_ChargeMeDomestic) & CStr(oPayment.MON_ChargeMeAbroad) & oPayment.DATE_Payment
                            Next
                        Next oBatch
                        ' Each pass handles the first remaining negative payment, and the loop
                        ' ends when none is left or that payment finds no zeroing match. Every
                        ' successful pass flags at least one more payment Exported, and flagged
                        ' payments are not matched again, so the loop terminates.
                        bZeroCreditNotes = True

                        While bZeroCreditNotes
                            ' Get firstcreditnote, if any
                            sMergeCriteria = ""
                            ' Picks the first payment, in batch order then payment order, that is
                            ' negative, not exported and not already absorbed. The inner Exit For
                            ' leaves oCreditNote pointing at that payment.
                            For Each oBatch In oBabelFile.Batches
                                For Each oCreditNote In oBatch.Payments
                                    If oCreditNote.MON_InvoiceAmount < 0 And Not oCreditNote.Exported And Not oCreditNote.SpecialMark Then
                                        sMergeCriteria = oCreditNote.MergeCriteria
                                        Exit For
                                    End If
                                Next
                                If Not EmptyString(sMergeCriteria) Then
                                    Exit For
                                End If
                            Next oBatch
                            ' Try to find a payment to match this CreditNote
                            If Not EmptyString(sMergeCriteria) Then
                                ' Candidates come from all batches of the file. bMergeFound is
                                ' reset for each batch, so only a batch in which the total reaches
                                ' zero ends the search. Merges made in earlier batches are kept
                                ' even when they did not bring the credit note to zero.
                                For Each oBatch In oBabelFile.Batches
                                    bMergeFound = False
                                    For Each oPaymentToMerge In oBatch.Payments
                                        If Not oPaymentToMerge.Exported Then
                                            If oPaymentToMerge.MergeCriteria = oCreditNote.MergeCriteria Then
                                                ' The Index test stops the credit note from matching
                                                ' itself.
                                                If oPaymentToMerge.Index <> oCreditNote.Index Then
                                                    ' Move the invoices of the original payment to the CreditNote
                                                    For Each oInvoice In oPaymentToMerge.Invoices
                                                        oNewInvoice = New Invoice
                                                        ' Invoices are copied into new objects added to the
                                                        ' credit note, so the absorbed payment keeps its own
                                                        ' invoice list until it is removed.
                                                        CopyInvoiceObject(oInvoice, oNewInvoice)
                                                        oInvoice = oCreditNote.Invoices.VB_AddWithObject(oNewInvoice)
                                                    Next oInvoice
                                                    ' Mark the original payment for deletion
                                                    oPaymentToMerge.Exported = True
                                                    oPaymentToMerge.SpecialMark = True
                                                    ' The absorbed payment takes the credit note's
                                                    ' generated own reference, so both carry the same
                                                    ' reference afterwards.
                                                    oPaymentToMerge.REF_Own = oCreditNote.Ref_Own_PelnoVikGenerated
                                                    dUsedAmount = 0
                                                    For Each oInvoice In oCreditNote.Invoices
                                                        ' The amount is rebuilt from all the credit note's
                                                        ' invoices, its own negative lines included.
                                                        ' Example: a credit note of -500 absorbing a payment
                                                        ' of 500 sums to 0. Absorbing a payment of 300
                                                        ' instead gives -200, which stays negative, so later
                                                        ' matches in the same batch keep adding to it.
                                                        dUsedAmount = dUsedAmount + oInvoice.MON_InvoiceAmount
                                                    Next oInvoice
                                                    oCreditNote.MON_InvoiceAmount = dUsedAmount
                                                    oCreditNote.MON_TransferredAmount = dUsedAmount
                                                    oCreditNote.AmountSetTransferred = False

                                                    ' The small tolerance treats a float sum such as
                                                    ' -0.0000000001 as zero. A positive total also
                                                    ' counts, so absorbing 800 into -500 leaves the
                                                    ' credit note as a payment of 300. The inner loop
                                                    ' does not stop here, so further matching payments
                                                    ' in this batch are absorbed too.
                                                    If oCreditNote.MON_InvoiceAmount > -0.000001 Then
                                                        ' dUsedAmount is 0 (with some tolerance for rounding issues)
                                                        bMergeFound = True
                                                    End If
                                                Else
                                                    ' Same payment
                                                    bMergeFound = bMergeFound
                                                End If
                                            End If
                                        End If
                                    Next oPaymentToMerge
                                    If bMergeFound Then
                                        MergePaymentsForISO20022 = True
                                        Exit For
                                    End If
                                Next oBatch
                                ' If not found, then do not loop any more
                                If bMergeFound Then
                                    MergePaymentsForISO20022 = True
                                Else
                                    bZeroCreditNotes = False
                                End If
                            Else
                                bZeroCreditNotes = False
                            End If
                        End While

                        ' Report errormessage if we found negative payments not handled
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                ' The Exit For means only the first unmerged negative payment of
                                ' each batch is reported. Messages for several batches are joined
                                ' with line breaks.
                                If oPayment.MON_InvoiceAmount < 0 And Not oPayment.Exported And Not oPayment.SpecialMark Then
                                    If sTmpErrorMessage = "" Then
                                    Else
                                        sTmpErrorMessage = sTmpErrorMessage & vbCrLf
                                    End If
                                    sTmpErrorMessage = sTmpErrorMessage & "PelnoVik is unaible to merge this creditnote with an invoice(s)." & vbCrLf & CreateStandardErrorText(oPayment, Nothing)
                                    Exit For
                                End If
                            Next oPayment
                        Next oBatch
                        If Not EmptyString(sTmpErrorMessage) Then
                            ' This plain Exception is caught just below and rethrown as a
                            ' PaymentException carrying the same text.
                            Throw New Exception(sTmpErrorMessage)
                        End If

                    Case Else
                        ' Files with any other Special set the result to False. The function
                        ' returns whichever value was assigned last, and a VALROBEX_OW_TOBANK file
                        ' with no zeroing merge leaves the result as it was.
                        MergePaymentsForISO20022 = False

                End Select
            Next
        Catch ex As Exception
            ' Errors raised by the merge check carry the collected credit-note text, while any
            ' other failure carries its own message. Both keep the original exception as the inner
            ' exception.
            If Not EmptyString(sTmpErrorMessage) Then
                Throw New valdeNia.Payment.PaymentException("Function: MergePaymentsForISO20022" & vbCrLf & sTmpErrorMessage, ex)
            Else
                Throw New valdeNia.Payment.PaymentException("Function: MergePaymentsForISO20022" & vbCrLf & ex.Message, ex)
            End If
        Finally

        End Try

    End Function
    Public Function RemoveMergedPaymentsForISO20022(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        ' Merging of payments is done thru flagging in function MergePaymentsForISO20022 (SpecialMark)
        ' Merged payments are first set as Exported
        ' Here we remove payments marked as SPecialMark AND Exported
        Dim lBabelFile_Counter As Long
        Dim lBatch_Counter As Long
        Dim lPayment_Counter As Long
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch

        ' All three loops count down from Count to 1, so removing an item, which shifts the later
        ' ones down, never skips one not yet visited. Items are addressed by 1-based position.
        For lBabelFile_Counter = oBabelFiles.Count To 1 Step -1
            oBabelFile = oBabelFiles.Item(lBabelFile_Counter)
            For lBatch_Counter = oBabelFile.Batches.Count To 1 Step -1
                oBatch = oBabelFile.Batches.Item(lBatch_Counter)
                For lPayment_Counter = oBatch.Payments.Count To 1 Step -1
                    ' Only payments with both SpecialMark and Exported are removed. A payment that
                    ' is merely Exported, or marked but not exported, stays.
                    If oBatch.Payments.Item(lPayment_Counter).SpecialMark Then
                        If oBatch.Payments.Item(lPayment_Counter).Exported Then
                            oBatch.Payments.Remove(lPayment_Counter)
                        End If
                    End If
                Next lPayment_Counter
                ' A batch is dropped whenever it ends with no payments, including one that was
                ' already empty before this call. Files left with no batches are dropped the same
                ' way.
                If oBatch.Payments.Count = 0 Then
                    oBabelFile.Batches.Remove(lBatch_Counter)
                End If
            Next lBatch_Counter
            If oBabelFile.Batches.Count = 0 Then
                oBabelFiles.Remove(lBabelFile_Counter)
            End If
        Next lBabelFile_Counter

    End Function

    ''' <summary>
    ''' Writes the payload of a bank file that comes wrapped in an envelope (the base64 text in its
    ''' Content element, gzip-packed when its Compressed element says true) to sFilenameOut, and
    ''' sets bDecrypted. A file with no Content element is left alone and bDecrypted keeps its value.
    ''' </summary>
    Public Sub ExportDecryptedFile(ByVal sFilenameIn As String, ByVal sFilenameOut As String, ByRef bDecrypted As Boolean)
        ' The whole file is read as text, and the first <Content> and the first </Content> are
        ' found without regard to case.
        Dim sFile As String = System.IO.File.ReadAllText(sFilenameIn)
        Dim iStart As Integer = sFile.IndexOf("<Content>", StringComparison.OrdinalIgnoreCase)
        Dim iEnd As Integer = sFile.IndexOf("</Content>", StringComparison.OrdinalIgnoreCase)
        Dim aContent() As Byte

        ' Nothing is written when the start tag is missing, or when the end tag is missing or
        ' comes before the start tag.
        If iStart < 0 Or iEnd < iStart Then Exit Sub
        ' Nine is the length of "<Content>". If the tag starts at 100 and the end tag at 140, the
        ' 31 characters from 109 are decoded. Text that is not valid base64 makes FromBase64String
        ' throw, and no file is written.
        aContent = Convert.FromBase64String(sFile.Substring(iStart + 9, iEnd - iStart - 9))
        iStart = sFile.IndexOf("<Compressed>", StringComparison.OrdinalIgnoreCase)
        iEnd = sFile.IndexOf("</Compressed>", StringComparison.OrdinalIgnoreCase)
        ' Twelve is the length of "<Compressed>". The value between the tags is trimmed and
        ' compared with TRUE regardless of case, so any other value, or a missing element, writes
        ' the decoded bytes as they are.
        If iStart >= 0 And iEnd > iStart Then
            If sFile.Substring(iStart + 12, iEnd - iStart - 12).Trim.ToUpper = "TRUE" Then
                aContent = GZIPDeCompress(aContent)
            End If
        End If
        ' WriteAllBytes replaces any existing file at sFilenameOut, and bDecrypted is set only
        ' after the write succeeds.
        System.IO.File.WriteAllBytes(sFilenameOut, aContent)
        bDecrypted = True
    End Sub

End Module
