' Reads the bank files named in a filename array one at a time, looking for the one that belongs
' to an already imported payment, then copies that file's invoices and free texts onto the
' original payment. SwapFileChangeInvoiceInfo accepts the first file that imports with payments
' and either has the payment's invoice amount or is let through by bAllowDifference. Before
' copying, it can cut an Excel statement down to one chosen payment, or turn Adyen fee amounts
' into separate negative fee payments. EvdarelChangeInvoiceInfo runs the same search for one fixed
' import format, adds a payment-date check and tags the copied invoices. Both leave the ByRef
' lCounter at the accepted file's index, or one past the last index when no file was accepted.
Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia
Imports Scripting
Imports System.Text.RegularExpressions


Partial Module TreatSpecial

    ''' <summary>
    ''' Imports each file in turn until one is accepted. oBabelFile keeps the last file imported,
    ''' and the steps after the loop work on it whether or not it was accepted. The result comes
    ''' from bContinue: True when a file was accepted and its invoices were appended to
    ''' oOrigPayment, False when every file failed to import or differed in amount. sSpecial selects
    ''' customer-specific steps, and iImportFormat selects how free texts are carried over.
    ''' </summary>
    Public Function SwapFileChangeInvoiceInfo(ByRef aFilenameArray(,) As String, ByRef oOrigPayment As valdeNia.Payment, ByRef lCounter As Integer, ByRef iImportFormat As valdeNia.BabelFiles.FileType, ByRef bAllowDifference As Object, ByVal sSpecial As String, Optional ByVal bCalledFromManual As Boolean = False) As Boolean
        Dim bContinue As Boolean
        Dim oBabelFiles As valdeNia.BabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoiceToCopy As valdeNia.Invoice
        Dim oNewInvoice As valdeNia.Invoice
        Dim oNewFreetext As valdeNia.Freetext
        Dim oFreetext2 As valdeNia.Freetext
        Dim oFreetextToCheck As valdeNia.Freetext
        Dim sFreetextTexts As String
        Dim iCheckValue As Short
        Dim iPos As Short
        Dim bReturnValue As Boolean
        Dim iCounter As Integer

        ' Temporary used for portefølje in OBTAFEN
        Dim bExtend As Boolean = False
        Dim sMessageString As String = ""
        Dim sAnswer As String = ""
        Dim sRefBank As String = ""
        Dim sUniqueID As String = ""
        Dim dAdyenMarkupNC As Double = 0
        Dim dAdyenInterchangeNC As Double = 0
        Dim dAdyenScheemeFeesNC As Double = 0
        Dim dAdyenCommissionNC As Double = 0
        ' Set only under the EVRITOR_ADYEN special, for two company names on the original
        ' payment's profile; it decides the MATCH_ID of the generated fee invoices. Under EVRITOR
        ' it stays False.
        Dim bMatchOnPaymentID As Boolean = False
        bReturnValue = False

        ' lCounter is ByRef. On an Exit Do it still holds the accepted file's column index;
        ' otherwise the loop leaves it at UBound + 1. Example: with three files where the second
        ' is accepted, the caller sees lCounter = 1.
        lCounter = 0
        ' Files are indexed by the array's second dimension, and only row 0, the file name, is
        ' read for each one.
        Do While lCounter <= UBound(aFilenameArray, 2)
            bContinue = False
            ' A fresh BabelFiles collection is built for each file, so payments of a rejected file
            ' are not mixed into the next one. Reports are switched off because this import only
            ' serves the lookup.
            oBabelFiles = New valdeNia.BabelFiles
            oBabelFile = oBabelFiles.Add(1)
            oBabelFile.ImportFormat = iImportFormat

            oBabelFile.FilenameIn = aFilenameArray(0, lCounter)
            oBabelFile.REPORT_Print = valdeNia.BabelFiles.PrintType.No
            oBabelFile.REPORT_Screen = valdeNia.BabelFiles.PrintType.No
            oBabelFile.VB_FilenameInNo = 1
            oBabelFile.Special = sSpecial
            ' For these specials on ZENMETRO CSV, the profile and the original payment's E_Account are
            ' handed to the importer before Import. The account travels through StatusCode.
            If (sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "RALRAREN_NORGE" Or sSpecial = "DEMO") And oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.OCR_ZENMETRO_CSV Then
                ' Get profile from original file
                oBabelFile.VB_Profile = oOrigPayment.VB_Profile
                oBabelFile.StatusCode = oOrigPayment.E_Account
            End If

            If sSpecial = "EVRITOR_ADYEN" Then
                ' Get profile from original file
                oBabelFile.VB_Profile = oOrigPayment.VB_Profile

                ' Only the company name on the original payment's profile is checked here.
                If oOrigPayment.VB_Profile.CompanyName = "EvriTor US" Or oOrigPayment.VB_Profile.CompanyName = "ECom USA" Then
                    bMatchOnPaymentID = True
                End If
            End If

            ' Import returns 1 on success. Success is then forced to 0 when the file gives no
            ' batch, or when its first batch has no payments, so an empty file counts as a failed
            ' import.
            iCheckValue = oBabelFile.Import
            ' Check if import is OK
            If oBabelFile.Batches.Count > 0 Then
                If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
                    ' OK import
                Else
                    ' NO
                    iCheckValue = 0
                End If
            Else
                ' NO
                iCheckValue = 0
            End If

            ' Acceptance order: an allowed difference wins before any amount is compared;
            ' otherwise an equal total accepts the file; a different total moves on to the next
            ' file. Example: an original of 150000 accepts a file totalling 150000 but skips one
            ' totalling 149000, unless bAllowDifference converts to True.
            If iCheckValue = 1 Then
                ' OK import, check if amount is correct
                If CBool(bAllowDifference) Then
                    ' No need to check the amount
                    SwapFileChangeInvoiceInfo = True
                    bContinue = True
                    Exit Do
                ElseIf oOrigPayment.MON_InvoiceAmount = oBabelFile.MON_InvoiceAmount Then
                    SwapFileChangeInvoiceInfo = False
                    bContinue = True
                    Exit Do
                Else
                    ' Show a error message for not equal amount
                    ' If important: This is not an error, possibly the bank will not send the
                    ' same totalamount both for total order and accepted order;
                    ' Not just canceled payment, but others as well
                    If bCalledFromManual Then
                        ' Only manual runs get this message box, which shows the file's total and
                        ' the original total side by side.
                        MsgBox(LRS(60289, Nothing, Nothing, Nothing) & vbCrLf & LRS(60290, Nothing, Nothing, Nothing) & ConvertFromAmountToString(oBabelFile.MON_InvoiceAmount, " ", ",") & vbCrLf & LRS(60291, Nothing, Nothing, Nothing) & ConvertFromAmountToString(oOrigPayment.MON_InvoiceAmount, " ", ","), MsgBoxStyle.Information, LRS(19720, Nothing, Nothing, Nothing))
                    End If
                    ' No change in export file is necessary, export bank's file
                    SwapFileChangeInvoiceInfo = True
                    ' With bContinue False the loop tries the next file. If this was the last
                    ' file, nothing is copied onto the original payment.
                    bContinue = False
                End If
            Else
                ' After a failed import the collection is dropped and the search goes on.
                ' oBabelFile still refers to the failed file, and the steps after the loop see it
                ' if it was the last one.
                If Not oBabelFiles Is Nothing Then
                    oBabelFiles = Nothing
                End If
                SwapFileChangeInvoiceInfo = True
                bContinue = False
            End If
            lCounter = lCounter + 1
        Loop

        ' For these two specials with an Excel-based format, one file can hold several fund
        ' statements. So one payment is picked and every other payment is removed before the copy
        ' step. This runs on the last imported file even when no file was accepted.
        If sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "RALRAREN_NORGE" Then
            ' Portefolje (funds) in OBTAFEN's format is separate statements for separate funds
            ' Total amonut in original file may however be larger than any of
            ' the funds. For this reason we can't rely on amount only

            ' 05.07.2019
            ' NO CHECK FOR ACCOUNT SIMPLY IGNORE
            '########################################################################
            ' SO BE AWARE, BANK HAS CHANGED IN EXCEL FORMAT HERE !!!!!!!!!
            '#########################################################################
            If oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.Excel_NoTrans_NO Or oBabelFile.ImportFormat = valdeNia.BabelFiles.FileType.CREMUL_OLD_EXCEL Then
                ' Check if more than 1 payment
                Dim iTempIndex As Integer

                ' iTempIndex is the Index of the payment to keep, and -1 means none has been
                ' chosen. bExtend starts True, so the user is asked unless the scan below settles
                ' on exactly one payment. With more than one batch, no scan happens at all.
                iTempIndex = -1
                bExtend = True
                sMessageString = "Velg hvilket beløp fra Excel-fil som skal benyttes ved å angi nummeret foran beløpet." & vbCrLf
                ' Among several payments, one is picked automatically only if it is the single
                ' payment whose amount equals the original. Two or more equal amounts, or none,
                ' leave bExtend True. Example: payments of 500, 700 and 500 against an original of
                ' 500 send the choice to the user.
                If oBabelFile.Batches.Count = 1 Then
                    For Each oBatch In oBabelFile.Batches
                        If oBatch.Payments.Count > 1 Then
                            For Each oPayment In oBatch.Payments
                                ' Each prompt line shows the payment's Index, its amount and its
                                ' bank reference. The number the user types is compared with
                                ' Index, not with the position in the list.
                                sMessageString = sMessageString & oPayment.Index.ToString & ". - " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ",") & " Ref: " & oPayment.REF_Bank1 & vbCrLf
                                If oOrigPayment.MON_InvoiceAmount = oPayment.MON_InvoiceAmount Then
                                    If iTempIndex = -1 Then
                                        ' new amount found
                                        iTempIndex = oPayment.Index
                                        bExtend = False
                                    Else
                                        ' same amount found, ask user
                                        bExtend = True
                                    End If
                                End If
                            Next
                        Else
                            ' A batch with a single payment has that payment taken directly,
                            ' whatever its amount.
                            bExtend = False
                            iTempIndex = oBatch.Payments.Item(1).Index
                        End If
                    Next oBatch
                End If
                If oBabelFile Is Nothing Then
                    MsgBox("Før bShowMessage.")
                End If

                ' The user gets up to three tries. A numeric answer is accepted only if some
                ' payment in any batch has that Index, and iCounter = 4 then ends the loop. A
                ' non-numeric answer uses up a try, and the last answer is offered as the default
                ' next time.
                If bExtend Then
                    For iCounter = 1 To 3
                        If iCounter > 1 Then
                            MsgBox("Feil tall angitt, prøv på nytt")
                        End If
                        sAnswer = InputBox(sMessageString & vbCrLf & "Velg hvilken bunt som skal benyttes ved å skrive inn tallet som står foran den du ønsker.", "Velg bunt", sAnswer)
                        If vbIsNumeric(sAnswer, "0123456789") Then
                            iTempIndex = CInt(sAnswer)
                            For Each oBatch In oBabelFile.Batches
                                For Each oPayment In oBatch.Payments
                                    If oPayment.Index = iTempIndex Then
                                        bExtend = False
                                        iCounter = 4
                                        Exit For
                                    End If
                                Next oPayment
                                If bExtend = False Then
                                    Exit For
                                End If
                            Next oBatch
                        End If
                    Next iCounter
                End If
                ' After three failed tries the whole call stops with this exception instead of
                ' picking a payment.
                If bExtend Then
                    Throw New System.Exception("Klarer ikke å finne korrekt bunt i filen fra NAV, avbryter.")
                End If

                ' Slett de betalinger som ikke er valgt
                For Each oBatch In oBabelFile.Batches
                    ' The loop runs backwards so that removing an item does not shift positions
                    ' still to be visited. The kept payment's amounts become the batch totals.
                    ' sRefBank and sUniqueID end up holding the values of that payment's last
                    ' invoice.
                    For iCounter = oBatch.Payments.Count To 1 Step -1
                        oPayment = oBatch.Payments.Item(iCounter)
                        If oPayment.Index <> iTempIndex Then
                            oBatch.Payments.Remove(iCounter)
                        Else
                            oBatch.MON_InvoiceAmount = oPayment.MON_InvoiceAmount
                            oBatch.MON_TransferredAmount = oPayment.MON_TransferredAmount
                            For Each oInvoiceToCopy In oPayment.Invoices
                                sRefBank = oInvoiceToCopy.REF_Bank
                                sUniqueID = oInvoiceToCopy.Unique_Id
                            Next oInvoiceToCopy
                        End If
                    Next iCounter
                Next oBatch

            End If
        End If

        ' Adyen markup -> set extra bookaccount for markup
        If iImportFormat = valdeNia.BabelFiles.FileType.PelnoVik_MO_CSV And (sSpecial = "EVRITOR" Or sSpecial = "EVRITOR_ADYEN") Then
            ' Find Markup
            For Each oBatch In oBabelFile.Batches
                ' Payments in a currency other than the original's are only flagged OmitExport
                ' here. The rest add their four fee fields to running totals. Markup, interchange
                ' and scheme fees are then zeroed on the payment, so those amounts appear only in
                ' the generated fee payments, while the commission field keeps its value.
                For iCounter = oBatch.Payments.Count To 1 Step -1
                    ' A balance transfer only raises a warning, and the payment is then handled
                    ' like any other.
                    If oBatch.Payments(iCounter).E_AccountPrefix.ToUpper = "BALANCETRANSFER" Then
                        MsgBox("Det finnes BalanceTransfer." & vbCrLf & vbCrLf & oBatch.Payments(iCounter).I_Name & vbCrLf & "Valuta = " & oBatch.Payments(iCounter).MON_InvoiceCurrency & vbCrLf & "Beløp " & (oBatch.Payments(iCounter).MON_InvoiceAmount / 100).ToString, MsgBoxStyle.Exclamation)
                    End If

                    If oBatch.Payments(iCounter).MON_InvoiceCurrency <> oOrigPayment.MON_InvoiceCurrency Then
                        oBatch.Payments.Item(iCounter).OmitExport = True
                    Else
                        dAdyenMarkupNC = dAdyenMarkupNC + oBatch.Payments.Item(iCounter).MON_LocalAmount
                        dAdyenInterchangeNC = dAdyenInterchangeNC + oBatch.Payments.Item(iCounter).MON_EuroAmount
                        dAdyenScheemeFeesNC = dAdyenScheemeFeesNC + oBatch.Payments.Item(iCounter).MON_ChargesAmount
                        dAdyenCommissionNC = dAdyenCommissionNC + oBatch.Payments.Item(iCounter).MON_AccountAmount
                        oBatch.Payments.Item(iCounter).MON_LocalAmount = 0
                        oBatch.Payments.Item(iCounter).MON_EuroAmount = 0
                        oBatch.Payments.Item(iCounter).MON_ChargesAmount = 0
                    End If
                Next iCounter
                ' Each positive total becomes its own payment with one invoice carrying the
                ' negated total. The invoice is already marked matched, final and original, and
                ' Dim10 plus a free text name the fee. Example: markup entries of 120 and 80 give
                ' one payment and invoice of -200. A total of zero or below adds nothing.
                If dAdyenMarkupNC > 0 Then
                    'add a payment
                    oPayment = oBatch.Payments.Add()
                    ' The generated payments take their profile from oProfile, not from the
                    ' original payment.
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = "02"
                    oPayment.E_Name = "Adyen MarkupNC"
                    oPayment.I_Account = "1" 'use the bank's own account number
                    oPayment.MON_InvoiceAmount = dAdyenMarkupNC * -1
                    oPayment.MON_TransferredAmount = dAdyenMarkupNC * -1

                    oInvoice = oPayment.Invoices.Add()
                    oInvoice.MON_InvoiceAmount = dAdyenMarkupNC * -1
                    oInvoice.MON_TransferredAmount = dAdyenMarkupNC * -1
                    ' Matching ID depends on the company
                    If bMatchOnPaymentID Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"
                    End If
                    oInvoice.MATCH_Final = True
                    ' Change matchtype so we will try to match proprietary with EndToEndID
                    oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnProprietary
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True
                    oInvoice.Dim10 = "MarkupNC"

                    oFreeText = oInvoice.Freetexts.Add()
                    oFreeText.Text = "MarkupNC"
                End If
                ' The interchange, scheme-fee and commission payments below are built the same way
                ' as the markup payment. Only the amount, E_Name, Dim10 and the free text differ.
                If dAdyenInterchangeNC > 0 Then
                    'add a payment
                    oPayment = oBatch.Payments.Add()
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = "02"
                    oPayment.E_Name = "Adyen InterchangeNC"
                    oPayment.I_Account = "1" 'use the bank's own account number
                    oPayment.MON_InvoiceAmount = dAdyenInterchangeNC * -1
                    oPayment.MON_TransferredAmount = dAdyenInterchangeNC * -1

                    oInvoice = oPayment.Invoices.Add()
                    oInvoice.MON_InvoiceAmount = dAdyenInterchangeNC * -1
                    oInvoice.MON_TransferredAmount = dAdyenInterchangeNC * -1

                    If bMatchOnPaymentID Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"
                    End If
                    oInvoice.MATCH_Final = True
                    ' Change matchtype so we will try to match proprietary with EndToEndID
                    oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnProprietary
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True
                    oInvoice.Dim10 = "InterchangeNC"

                    oFreeText = oInvoice.Freetexts.Add()
                    oFreeText.Text = "InterchangeNC"
                End If
                If dAdyenScheemeFeesNC > 0 Then
                    'add a payment
                    oPayment = oBatch.Payments.Add()
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = "02"
                    oPayment.E_Name = "Adyen ScheemeFeesNC"
                    oPayment.I_Account = "1" 'use the bank's own account number
                    oPayment.MON_InvoiceAmount = dAdyenScheemeFeesNC * -1
                    oPayment.MON_TransferredAmount = dAdyenScheemeFeesNC * -1

                    oInvoice = oPayment.Invoices.Add()
                    oInvoice.MON_InvoiceAmount = dAdyenScheemeFeesNC * -1
                    oInvoice.MON_TransferredAmount = dAdyenScheemeFeesNC * -1

                    If bMatchOnPaymentID Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"
                    End If
                    oInvoice.MATCH_Final = True
                    ' Change matchtype so we will try to match proprietary with EndToEndID
                    oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnProprietary
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True
                    oInvoice.Dim10 = "ScheemeFeesNC"

                    oFreeText = oInvoice.Freetexts.Add()
                    oFreeText.Text = "ScheemeFeesNC"
                End If

                ' Commission was summed but, unlike the other three fields, not zeroed on the
                ' source payments.
                If dAdyenCommissionNC > 0 Then
                    'add a payment
                    oPayment = oBatch.Payments.Add()
                    oPayment.VB_Profile = oProfile
                    oPayment.ImportFormat = iImportFormat
                    oPayment.StatusCode = "02"
                    oPayment.E_Name = "Adyen CommissionNC"
                    oPayment.I_Account = "1" 'use the bank's own account number
                    oPayment.MON_InvoiceAmount = dAdyenCommissionNC * -1
                    oPayment.MON_TransferredAmount = dAdyenCommissionNC * -1

                    oInvoice = oPayment.Invoices.Add()
                    oInvoice.MON_InvoiceAmount = dAdyenCommissionNC * -1
                    oInvoice.MON_TransferredAmount = dAdyenCommissionNC * -1

                    If bMatchOnPaymentID Then
                        oInvoice.MATCH_ID = "80401"
                    Else
                        oInvoice.MATCH_ID = "7781"
                    End If
                    oInvoice.MATCH_Final = True
                    ' Change matchtype so we will try to match proprietary with EndToEndID
                    oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.MatchedOnProprietary
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_Original = True
                    oInvoice.Dim10 = "CommissionNC"

                    oFreeText = oInvoice.Freetexts.Add()
                    oFreeText.Text = "CommissionNC"
                End If

                ' NBNB - BRUKER DENNNE RUTINEN FOR Å SLETTE PFH-AVSTEMNINGER !!
                For iCounter = oBatch.Payments.Count To 1 Step -1
                    ' This final backwards pass drops payments flagged for another currency and
                    ' payments whose first invoice has Extra1 "MP". It runs after the fee payments
                    ' were added, so those are checked too. Every remaining payment needs a first
                    ' invoice for the Extra1 test.
                    If oBatch.Payments.Item(iCounter).OmitExport Then
                        oBatch.Payments.Remove(iCounter)
                    Else
                        If oBatch.Payments.Item(iCounter).Invoices(1).Extra1 = "MP" Then
                            'remove the payment
                            oBatch.Payments.Remove(iCounter)
                        End If
                    End If
                Next
            Next oBatch
        End If

        ' The original's first invoice is made non-final, then every invoice left in the imported
        ' file is appended to oOrigPayment and flagged as not original. Free texts are handled per
        ' format inside the loop over the new invoice's free texts. Cases that Exit For act once
        ' per invoice, and the others act once per free text.
        If bContinue Then
            oNewInvoice = oOrigPayment.Invoices.Item(1)
            oNewInvoice.MATCH_Final = False
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    For Each oInvoiceToCopy In oPayment.Invoices
                        ' VB_AddWithObject appends an invoice built from the imported one and
                        ' returns it. The cases below edit oNewInvoice or the original's first
                        ' invoice, except DTAZV, which edits oInvoiceToCopy.
                        oNewInvoice = oOrigPayment.Invoices.VB_AddWithObject(oInvoiceToCopy)

                        oNewInvoice.MATCH_Original = False
                        For Each oFreetext2 In oNewInvoice.Freetexts
                            ' Formats not listed add nothing to the original payment's first
                            ' invoice. An invoice without free texts skips every case.
                            Select Case iImportFormat
                                Case = valdeNia.BabelFiles.FileType.BankAxess_TeleService
                                    ' Only the first free text per invoice is used (Exit For). The
                                    ' customer number is taken from position 13 up to the last
                                    ' colon. Example: a colon at position 20 gives the characters
                                    ' at positions 13 to 19. A colon before position 13 gives an
                                    ' empty customer number.
                                    oNewFreetext = oOrigPayment.Invoices.Item(1).Freetexts.Add()
                                    oNewFreetext.Text = oFreetext2.Text
                                    iPos = InStrRev(oNewFreetext.Text, ":")
                                    If iPos > 0 Then
                                        oNewInvoice.CustomerNo = Trim(Mid(oNewFreetext.Text, 13, Math.Max(iPos - 13, 0)))
                                    End If
                                    Exit For
                                ' Free texts are visited in order: a "TransRef:" line sets
                                ' InvoiceNo to the trimmed text after column 9 and appends that
                                ' reference, a dash and the formatted invoice amount. A
                                ' "PurchaseDate:" line appends a dash and characters 23 to 24. All
                                ' free texts but the first are then removed, and the first
                                ' receives the joined string. Example: "TransRef: AB1" sets
                                ' InvoiceNo to "AB1".
                                Case = valdeNia.BabelFiles.FileType.DTAZV
                                    ' concetenate the transrefs, ZenmeTro invoice
                                    ' 18.07.2013 - sFreetextTexts was defined Integer, changed to string
                                    sFreetextTexts = vbNullString
                                    For Each oFreetextToCheck In oInvoiceToCopy.Freetexts
                                        If Left(oFreetextToCheck.Text, 9) = "TransRef:" Then
                                            oInvoiceToCopy.InvoiceNo = Trim(Mid(oFreetextToCheck.Text, 10))
                                            sFreetextTexts = sFreetextTexts & Trim(Mid(oFreetextToCheck.Text, 10)) & "-" & ConvertFromAmountToString(oInvoiceToCopy.MON_InvoiceAmount, ".", ",")
                                        ElseIf Left(oFreetextToCheck.Text, 13) = "PurchaseDate:" Then
                                            sFreetextTexts = sFreetextTexts & "-" & Trim(Mid(oFreetextToCheck.Text, 23, 2))
                                        End If
                                    Next oFreetextToCheck
                                    For iCounter = oInvoiceToCopy.Freetexts.Count To 2 Step -1
                                        oInvoiceToCopy.Freetexts.Remove(iCounter)
                                    Next
                                    oInvoiceToCopy.Freetexts.Item(1).Text = sFreetextTexts
                                    Exit For
                                ' For these formats, the text of every free text of each new
                                ' invoice is appended to the original payment's first invoice.
                                Case = valdeNia.BabelFiles.FileType.ISO20022_BTG, valdeNia.BabelFiles.FileType.CAMT053, valdeNia.BabelFiles.FileType.DnBNOR_BankLavkost, valdeNia.BabelFiles.FileType.OCRK_DnBNOR_csv, valdeNia.BabelFiles.FileType.CAMT054
                                    oNewFreetext = oOrigPayment.Invoices.Item(1).Freetexts.Add()
                                    ' Don't accept Qualifier, the above "mirrorinvoice" have the same qualifier
                                    oNewFreetext.Text = oFreetext2.Text
                                ' The SISMO formats carry free texts over only when the special is
                                ' also SISMO. Otherwise the invoices are copied without them.
                                Case = valdeNia.BabelFiles.FileType.SISMO, valdeNia.BabelFiles.FileType.SISMO_Excel
                                    If sSpecial = "SISMO" Then
                                        ' Accept original freetexts into BabelFile
                                        oNewFreetext = oOrigPayment.Invoices.Item(1).Freetexts.Add()
                                        ' Don't accept Qualifier, the above "mirrorinvoice" have the same qualifier
                                        oNewFreetext.Text = oFreetext2.Text
                                    End If

                                ' STORA copies no free text. REF_Bank is set once per free text,
                                ' always to the same value, and is left alone when the invoice has
                                ' no free texts.
                                Case = valdeNia.BabelFiles.FileType.STORA
                                    oNewInvoice.REF_Bank = "EVDAREL"

                                ' Unlike the bank formats above, ZENMETRO CSV keeps each free
                                ' text's qualifier as well as its text.
                                Case = valdeNia.BabelFiles.FileType.OCR_ZENMETRO_CSV

                                    oNewFreetext = oOrigPayment.Invoices.Item(1).Freetexts.Add()
                                    oNewFreetext.Qualifier = oFreetext2.Qualifier
                                    oNewFreetext.Text = oFreetext2.Text

                            End Select
                        Next oFreetext2
                    Next oInvoiceToCopy
                Next oPayment
            Next oBatch
            bReturnValue = True
        Else
            bReturnValue = False
        End If

        ' This final assignment sets the function's result, so it is True exactly when the copy
        ' step ran.
        SwapFileChangeInvoiceInfo = bReturnValue

    End Function
    ''' <summary>
    ''' Runs the same file search with a fixed import format and the EVDAREL special. Here the
    ''' meaning of bContinue is reversed: True means keep searching and False means a file was
    ''' accepted. On acceptance, or whenever bAllowDifference is set, the invoices of the first
    ''' payment in the last imported file are copied onto oOrigPayment.
    ''' </summary>
    Public Function EvdarelChangeInvoiceInfo(ByRef aFilenameArray(,) As String, ByRef oOrigPayment As valdeNia.Payment, ByRef lCounter As Integer, Optional ByRef bAllowDifference As Boolean = False) As Boolean
        Dim bContinue As Boolean
        Dim oBabelFiles As valdeNia.BabelFiles
        Dim oBabelFile As valdeNia.BabelFile
        Dim oPayment As valdeNia.Payment
        Dim oInvoiceToCopy As valdeNia.Invoice
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim oFreetext2 As valdeNia.Freetext
        Dim iCheckValue As Short
        Dim bNewInvoiceText As Boolean
        Dim iPos As Short


        EvdarelChangeInvoiceInfo = False

        ' lCounter ends on the accepted file's index, or one past the last index when no file
        ' matched.
        lCounter = 0
        Do While lCounter <= UBound(aFilenameArray, 2)
            oBabelFiles = New valdeNia.BabelFiles
            oBabelFile = oBabelFiles.Add(1)
            oBabelFile.ImportFormat = CShort("1036")

            oBabelFile.FilenameIn = aFilenameArray(0, lCounter)
            oBabelFile.REPORT_Print = valdeNia.BabelFiles.PrintType.No
            oBabelFile.REPORT_Screen = valdeNia.BabelFiles.PrintType.No
            oBabelFile.VB_FilenameInNo = 1
            oBabelFile.Special = "EVDAREL"

            ' Import returns 1 on success. Unlike the function above, an import that yields no
            ' payments is not turned into a failure here.
            iCheckValue = oBabelFile.Import
            ' Check if import is OK

            bNewInvoiceText = False
            ' bNewInvoiceText turns on the date check for files whose first payment date compares
            ' greater than the fixed value. Other files are accepted on amount alone.
            If oBabelFile.Batches.Count > 0 Then
                If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
                    If oBabelFile.Batches.Item(1).Payments.Item(1).DATE_Payment > "20000131" Then
                        bNewInvoiceText = True
                    End If
                End If
            End If

            ' Acceptance needs a successful import and an equal total, and for newer files the
            ' payment dates must be under 10 days apart in either direction. Example: dates 3 days
            ' apart accept the file; 10 days apart move on to the next file.
            If iCheckValue = 1 And oOrigPayment.MON_InvoiceAmount = oBabelFile.MON_InvoiceAmount Then
                ' OK import, and correct amount
                ' check for correct date
                If bNewInvoiceText Then
                    If Math.Abs(StringToDate(oBabelFile.Batches.Item(1).Payments.Item(1).DATE_Payment).ToOADate - StringToDate(oOrigPayment.DATE_Payment).ToOADate) < 10 Then
                        bContinue = False
                        Exit Do
                    Else
                        ' Dates too far apart: this file is not the one, as when the amount differs
                        bContinue = True
                    End If
                Else
                    ' Problem if we don't have paymentdate in order ????
                    bContinue = False
                    Exit Do
                End If
            Else
                ' NO
                If Not oBabelFiles Is Nothing Then
                    oBabelFiles = Nothing
                End If
                bContinue = True
            End If

            lCounter = lCounter + 1
        Loop

        ' With bAllowDifference set, this copies from the last file read even if none matched, so
        ' that file's first batch and first payment must exist.
        If bContinue = False Or bAllowDifference Then
            oInvoice = oOrigPayment.Invoices.Item(1)
            oInvoice.MATCH_Final = False
            ' Extra1 "BC" marks both the original's first invoice and every copied invoice.
            oInvoice.Extra1 = "BC"
            oPayment = oBabelFile.Batches.Item(1).Payments.Item(1)

            ' Each copied invoice passes only its first free text to the original's first invoice.
            ' CustomerNo is taken from position 13 up to that text's last colon, as in the
            ' BankAxess case above.
            For Each oInvoiceToCopy In oPayment.Invoices
                oInvoice = oOrigPayment.Invoices.VB_AddWithObject(oInvoiceToCopy)
                oInvoice.Extra1 = "BC"
                oInvoice.MATCH_Original = False
                For Each oFreetext2 In oInvoice.Freetexts
                    oFreeText = oOrigPayment.Invoices.Item(1).Freetexts.Add()
                    oFreeText.Text = oFreetext2.Text
                    iPos = InStrRev(oFreeText.Text, ":")
                    If iPos > 0 Then
                        oInvoice.CustomerNo = Trim(Mid(oFreeText.Text, 13, Math.Max(iPos - 13, 0)))
                    End If
                    Exit For
                Next oFreetext2
            Next oInvoiceToCopy
            ' Handle the new extra field for Evdarel-importer (used for exporter KREDPAYPAY)
            oOrigPayment.ExtraD1 = "RTV"

            EvdarelChangeInvoiceInfo = True
        Else
            EvdarelChangeInvoiceInfo = False
        End If
    End Function

End Module
