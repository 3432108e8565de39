' Contains special-case routines that run on imported payment collections before or around export.
' Each Treat function walks the same nesting of files, batches, payments and invoices, changing
' fields or removing payments in place on the objects passed in. CheckFreetext picks a free-text
' length limit from the payment's debit SWIFT code and from its domestic or international type,
' and calls DiminishFreetext, a modal dialog, to let the user shorten text over that limit.
' TreatDnBNOR_ACHIncoming relies on Lookup_ACH_MT940, which marks each MT940 record it uses as
' "Picked" so that no record is handed out twice. These functions also work on module-level
' oPayment, oBatch and oBabelFile variables.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports valdeNia.BabelFiles
Imports System.IO
Imports System.IO.Path


Partial Module TreatSpecial


    ''' <summary>
    ''' Works on the module-level oPayment, which must already hold the payment being checked.
    ''' sFreetext is changed in place only when a limit applies and the text is longer than that
    ''' limit.
    ''' </summary>
    Private Sub CheckFreetext(ByRef sSpecial As String, ByRef sI_Swift As String, ByRef sFreetext As String)
        Dim sInfoText As String
        Dim iFreetextAllowedLength As Short
        Dim sSWIFTCode_CountryCode As String
        Dim nBank As BabelFiles.Bank
        Dim nFileType As BabelFiles.FileType
        Dim bx As Boolean

        ' Only "PELVETO" sets a file type. For any other special nFileType keeps its default,
        ' which is not AutoGiro, so the limit stays 0 and the text is left as it is.
        Select Case sSpecial
            Case "PELVETO"
                nBank = valdeNia.BabelFiles.Bank.Storebrand '"47004" Storebrand
                nFileType = valdeNia.BabelFiles.FileType.AutoGiro '"61"


            Case Else

        End Select

        ' A SWIFT code must be 8 or 11 characters after trimming. Characters 5-6 are the country,
        ' so "ABCDSEXX" gives "SE". Any other length raises error 1000.
        If Len(Trim(sI_Swift)) = 8 Or Len(Trim(sI_Swift)) = 11 Then
            sSWIFTCode_CountryCode = UCase(Mid(sI_Swift, 5, 2))
        Else
            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong Swift code in Valvoro stated." & vbCrLf & vbCrLf & "Swiftcode:" & sI_Swift & vbCrLf & "Debit bankgiro: " & oPayment.I_Account & vbCrLf & sInfoText)
        End If

        If nFileType <> valdeNia.BabelFiles.FileType.AutoGiro Then

        Else
            ' The summary built here is shown in the shortening dialog and added to the error text
            ' when the country is not supported.
            sInfoText = ""
            sInfoText = "Beneficiary's name: " & oPayment.E_Name & vbCrLf
            sInfoText = sInfoText & "Beneficiary's account: " & oPayment.E_Account & vbCrLf
            ' The amount is stored in minor units and printed with a decimal comma. For example,
            ' 12345 becomes "123,45", because Str always writes a dot, which Replace then swaps.
            sInfoText = sInfoText & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf
            'XNET - 13.01.2011 - Added Payer's account
            sInfoText = sInfoText & "Payer's account: " & oPayment.I_Account

            'Check if the domestic Swed-Swed payment goes via Valvoro = IN
            'Domestic SE only
            bx = True
            If Left(sI_Swift, 4) <> "HAND" Then
                bx = False
            End If

            ' The PayType decided here is written back onto the payment itself, so later code sees
            ' "D" or "I" as well.
            If IsPaymentDomestic(oPayment, sI_Swift, True, True, False, "") Then
                oPayment.PayType = "D"
            Else
                oPayment.PayType = "I"
            End If

            ' International payments always get 140 characters, whatever the country. For domestic
            ' payments, the country code from the SWIFT code selects the limit below.
            If oPayment.PayType = "I" Then
                iFreetextAllowedLength = 140

            Else
                Select Case sSWIFTCode_CountryCode

                    Case "DK"
                        iFreetextAllowedLength = 140

                    Case "FI"
                        iFreetextAllowedLength = 140

                    Case "DE"
                        iFreetextAllowedLength = 108 '4x27 = 108

                    Case "GB"
                        ' For GB, domestic payments allow only 18 characters unless they are
                        ' cheques or marked as priority, which raises the limit to 140.
                        If oPayment.Cheque > 0 Or oPayment.Priority = True Then
                            iFreetextAllowedLength = 140
                        Else
                            iFreetextAllowedLength = 18
                        End If

                    Case "HK"
                        iFreetextAllowedLength = 140

                    Case "LU"
                        iFreetextAllowedLength = 140

                    Case "NL"
                        iFreetextAllowedLength = 128 '4x32 = 128

                    Case "NO"
                        iFreetextAllowedLength = 140

                    Case "PL"
                        iFreetextAllowedLength = 140

                    Case "SG"
                        iFreetextAllowedLength = 140

                    Case "SE"
                        iFreetextAllowedLength = 140

                    Case "US"
                        iFreetextAllowedLength = 140


                    Case Else
                        ' A domestic payment from a country not listed above stops processing with
                        ' error 1000 instead of going on without a limit.
                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong Swift code in Valvoro stated." & vbCrLf & vbCrLf & "Swiftcode:" & sI_Swift & vbCrLf & "Debit bankgiro: " & oPayment.I_Account & vbCrLf & sInfoText)

                End Select
            End If
        End If

        ' Only text longer than the limit opens the dialog; on cancel sFreetext becomes
        ' "##CANCELLED##", which the caller has to check for. Specials that set no limit keep
        ' the text as it is.
        If iFreetextAllowedLength > 0 And Len(sFreetext) > iFreetextAllowedLength Then
            ' The length test above keeps the dialog from opening for text that already fits.
            sFreetext = DiminishFreetext(sFreetext, iFreetextAllowedLength, sInfoText)
        End If

    End Sub
    ''' <summary>
    ''' Shows the text split at the limit and returns what the user leaves in the editable box. On
    ''' cancel it returns the marker "##CANCELLED##", so the caller must check for that value before
    ''' using the result as free text.
    ''' </summary>
    Public Function DiminishFreetext(ByRef sFreetext As String, ByRef iAllowedLength As Short, Optional ByRef sPaymentInfoToBeShown As String = "") As String
        ' Brukes ihvertfall av Valvoro (global) og UTF
        ' *** Husk hvis du legger til tegn bak på lange tekster så må du ta bort tegn i "folgende tekst"

        Dim frmDiminishFreetext As New valdeNia.frmDiminishFreetext
        ' The caption and label texts are fetched through LRSCommon by number. The allowed length
        ' is passed into the explanation text so the user can see the limit.
        FormvbStyle(frmDiminishFreetext, "", 0, 110)

        frmDiminishFreetext.Text = LRSCommon(64045)

        frmDiminishFreetext.lblTextWithinLimit.Text = LRSCommon(64046)
        frmDiminishFreetext.lblTextOutsideLimit.Text = LRSCommon(64047)
        frmDiminishFreetext.lblExplaination.Text = LRSCommon(64049, Trim(Str(iAllowedLength)))

        ' MaxLength stops the user from typing the editable part back over the limit.
        frmDiminishFreetext.txtTextWithinLimit.MaxLength = iAllowedLength
        ' With 150 characters and a limit of 140, the editable box gets characters 1-140 and the
        ' other box shows the remaining 10, for reference only.
        frmDiminishFreetext.txtTextWithinLimit.Text = Left(sFreetext, iAllowedLength)
        frmDiminishFreetext.txtTextOutsideLimit.Text = Mid(sFreetext, iAllowedLength + 1)
        frmDiminishFreetext.lblPaymentInfo.Text = LRSCommon(64048) & vbCrLf & sPaymentInfoToBeShown

        frmDiminishFreetext.ShowDialog()

        If Not frmDiminishFreetext.bCancelled Then
            DiminishFreetext = frmDiminishFreetext.txtTextWithinLimit.Text
        Else
            DiminishFreetext = "##CANCELLED##"
        End If
        ' The form is disposed only after its text and bCancelled flag have been read.
        frmDiminishFreetext.Dispose()


    End Function
    ''' <summary>
    ''' Prepares every payment as processed, exports the collection once, then puts the status
    ''' fields back. The collection can then go through other handling as if it were unexported. It
    ''' returns True unless an exception is rethrown.
    ''' </summary>
    Public Function TreatCreateTelepay2ReturnFile(ByRef oBabelFiles As BabelFiles, ByRef sSpecial As String, ByRef iFileSetup_ID As Short) As Boolean
        ' PURPOSE:  Telepay2 files returned from bank need a lot of special treatment before
        '           sending the file back to customer
        Dim oBabelFiles_Export As BabelFiles
        Dim sDate As String
        Dim bExportOperationStatus As Boolean
        Dim iBankNo As Integer
        Dim aExportPaymentArray(,) As String

        Try

            oBabelFiles_Export = New valdeNia.BabelFiles
            ' The export variable refers to the same collection as oBabelFiles, so the changes
            ' made below land on the caller's objects.
            oBabelFiles_Export = oBabelFiles

            If oBabelFiles_Export.Count > 0 Then

                ' VB6-style Format reads "mmdd" as month and day. On 15 March this gives "0315",
                ' and the numbering base becomes 31500.
                sDate = Microsoft.VisualBasic.Compatibility.VB6.Support.Format(Now, "mmdd")

                ' Create new numbers:
                iBankNo = CDbl(sDate) * 100
                For Each oBabelFile In oBabelFiles_Export
                    oBabelFile.StatusCode = "02"
                    For Each oBatch In oBabelFile.Batches
                        oBatch.StatusCode = "02"
                        For Each oPayment In oBatch.Payments
                            ' The counter is not reset per file or batch, so bank references run
                            ' on through the whole collection: 31501, 31502 and so on.
                            iBankNo = iBankNo + 1  '1 2 3 4 and so on
                            oPayment.StatusCode = "02"
                            ' Account and transferred amounts are copied from the invoice amount.
                            ' The value date is set to the payment date, so the exported file
                            ' shows each payment as fully carried out.
                            oPayment.MON_AccountAmount = oPayment.MON_InvoiceAmount
                            oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                            oPayment.REF_Bank1 = iBankNo.ToString
                            oPayment.DATE_Value = oPayment.DATE_Payment
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.StatusCode = "02"
                            Next oInvoice
                        Next oPayment
                    Next oBatch
                Next oBabelFile

                ' A single export setup is built as a 20-by-1 array of strings, which ExportBabel
                ' takes as its setup.
                ReDim aExportPaymentArray(19, 0)
                aExportPaymentArray(0, 0) = "2"
                aExportPaymentArray(1, 0) = "33"
                aExportPaymentArray(2, 0) = "False"
                ' The '%' characters are counted by comparing lengths before and after removing
                ' them. A name such as "out%x%.txt" has two, so it goes through
                ' ReplaceDateTimeStamp. With one or none, the trimmed name is used as it is.
                If Len(oBabelFiles_Export.Item(1).VB_Profile.Custom1Value) - Len(Replace(oBabelFiles_Export.Item(1).VB_Profile.Custom1Value, "%", "")) > 1 Then
                    aExportPaymentArray(3, 0) = ReplaceDateTimeStamp(Trim(oBabelFiles_Export.Item(1).VB_Profile.Custom1Value), True)
                Else
                    aExportPaymentArray(3, 0) = Trim(oBabelFiles_Export.Item(1).VB_Profile.Custom1Value)
                End If
                aExportPaymentArray(4, 0) = ""
                aExportPaymentArray(5, 0) = ""
                aExportPaymentArray(6, 0) = "True"
                aExportPaymentArray(7, 0) = "False"
                aExportPaymentArray(8, 0) = "1"
                aExportPaymentArray(9, 0) = ""
                aExportPaymentArray(10, 0) = ""
                aExportPaymentArray(11, 0) = ""
                aExportPaymentArray(12, 0) = ""
                aExportPaymentArray(13, 0) = ""
                aExportPaymentArray(14, 0) = ""
                aExportPaymentArray(15, 0) = ""
                aExportPaymentArray(16, 0) = ""
                aExportPaymentArray(17, 0) = "False"
                aExportPaymentArray(18, 0) = 0
                aExportPaymentArray(19, 0) = "True"

                ' The export result is stored but does not change the return value.
                bExportOperationStatus = ExportBabel(aExportPaymentArray, oBabelFiles, False, "", False, Nothing, False, False, False, False)

                ' After export the payment and invoice fields are reset and the Exported flags
                ' cleared. The values set for export therefore do not stay on the objects.
                For Each oBabelFile In oBabelFiles_Export
                    oBabelFile.StatusCode = "00"
                    For Each oBatch In oBabelFile.Batches
                        oBatch.StatusCode = "00"
                        For Each oPayment In oBatch.Payments
                            oPayment.StatusCode = "00"
                            oPayment.Exported = False
                            oPayment.MON_AccountAmount = 0
                            oPayment.MON_TransferredAmount = 0
                            oPayment.REF_Bank1 = ""
                            oPayment.DATE_Value = "19900101"
                            For Each oInvoice In oPayment.Invoices
                                oInvoice.StatusCode = "00"
                                oInvoice.Exported = False
                            Next oInvoice
                        Next oPayment
                    Next oBatch
                Next oBabelFile
            End If

        Catch ex As Exception

            ' Any failure is rethrown with the function name added in front of the original
            ' message.
            Throw New Exception("Function: TreatCreateTelepay2ReturnFile" & vbCrLf & ex.Message)

        End Try

        Return True

    End Function
    ''' <summary>
    ''' Keeps a payment only if its own status or any of its invoices' statuses is above 2. It
    ''' always returns True.
    ''' </summary>
    Public Function TreatKeepRejectedOnly(ByRef oBabelFiles As BabelFiles) As Boolean
        Dim oPayment As valdeNia.Payment
        Dim oinvoice As Invoice
        Dim bKeepThis As Boolean
        Dim i As Short

        ' Remove all payments with statuscode <= 2, except those with
        ' invoicelevel with statuscode > 2
        ' Added 17.07.2007
        ' -------------------------------------------------------------
        TreatKeepRejectedOnly = True
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                ' The loop runs backwards so that removing item i does not shift the items not yet
                ' visited.
                For i = oBatch.Payments.Count To 1 Step -1
                    oPayment = oBatch.Payments.Item(i)
                    bKeepThis = False
                    ' Val turns an empty or non-numeric payment status into 0, so such payments
                    ' count as not rejected. The invoice test uses CDbl, which throws on text it
                    ' cannot convert.
                    If Val(oPayment.StatusCode) > 2 Then
                        'Keep it - don't do anything
                        bKeepThis = True
                    Else
                        'Check for any invoices with statuscode > 2
                        For Each oinvoice In oPayment.Invoices
                            If CDbl(oinvoice.StatusCode) > 2 Then
                                'Keep it - don't do anything
                                bKeepThis = True
                            End If
                        Next
                    End If
                    If bKeepThis = False Then
                        oBatch.Payments.Remove(i)
                    End If
                Next
            Next oBatch
        Next oBabelFile

    End Function
    ''' <summary>
    ''' For payments with PayCode 652 to 664, it tries to find a matching MT940 record and copies
    ''' that record's reference into Text_I_Statement. Payments without a single match are left
    ''' unchanged. It always returns True.
    ''' </summary>
    Public Function TreatDnBNOR_ACHIncoming(ByRef oBabelFiles As BabelFiles, ByRef oProfile As valdeNia.Profile, ByRef iFileSetup_ID As Short) As Boolean
        Dim sT4 As String
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment

        ' For å få riktig ref på betalinger importert fra ACHFiltkode 77 i 940967,
        ' må vi kople opp mot tilhørende ACHFiltkode 86 i Statmal940968. Det kunne ikke
        ' settes opp i oppsett, fordi tilkoblet Customer og Referansenr er ulik
        ' i disse to filene.
        ' Finner ikke noe entydig koplingspunkt; men en kombinasjon av følgende pekere vil være tilstrekkelig:
        ' - I_Account stemmer (hvis også MultiFile leser alle oppdrag knyttet til ett kontonr. og setter
        '   dette som I_Account
        ' - Betalingsdato stemmer overens
        ' - Navn på mottaker stemmer overens: Posisjon 1-7 er KID, 9-33 navn
        ' - Beløp stemmer overens

        oBabelFiles.MATCH_ReindexCollection(True)

        ' The reindex call must come first so that the Index values saved below can be used with
        ' Item to get back the same objects.
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.PayCode > 651 And oPayment.PayCode < 665 Then
                        sT4 = ""
                        ' Try to help ACH:
                        ' Retrieve Filetransfer-number from correct (ACH payment)
                        ' My problem was due to more than one record in Statmal940968 file
                        ' with common properties, then I could not find the correct record to take
                        ' the Transfernumber from.
                        ' Have to reindex collection to make sure data are retrieved.
                        i = oBabelFile.Index
                        ' The lookup walks the same collections. The current file, batch and
                        ' payment are therefore saved by index before the call and fetched again
                        ' afterwards, so this loop goes on from the same place.
                        j = oBatch.Index
                        k = oPayment.Index
                        sT4 = Lookup_ACH_MT940(oBabelFiles, oBatch, oPayment)
                        oBabelFile = oBabelFiles.Item(i)
                        oBatch = oBabelFile.Batches.Item(j)
                        oPayment = oBatch.Payments.Item(k)
                        If Not EmptyString(sT4) Then
                            oPayment.Text_I_Statement = sT4
                        End If
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        Return True

    End Function
    ''' <summary>
    ''' Looks for an exported MT940 payment with the same date, account, amount and name as the ACH
    ''' payment, and returns the last 9 characters of its REF_Own. Every record it uses is marked
    ''' "Picked", so later ACH payments cannot take it again.
    ''' </summary>
    Private Function Lookup_ACH_MT940(ByVal oBabelFiles As BabelFiles, ByVal oACHBatch As Batch, ByVal oACHPayment As Payment) As String
        Dim cDateProduction As String
        Dim cI_Account As String
        Dim cE_Account As String
        Dim cE_Name As String
        Dim nMon_InvoiceAmount As Double
        Dim cE_Name_ACH As String
        Dim oPayment As Payment
        Dim oBatch As Batch
        Dim i As Integer
        Dim bFound As Boolean

        bFound = False

        cDateProduction = oACHBatch.DATE_Production
        ' remove branch from I_Account:
        cI_Account = Right(oACHPayment.I_Account, 8)
        cE_Account = oACHPayment.E_Account
        cE_Name = oACHPayment.E_Name
        ' Only the first space-separated word of the ACH name is kept, for the looser second
        ' search.
        cE_Name_ACH = Trim(xDelim(oACHPayment.E_Name, " ", 1, "", "", ""))
        nMon_InvoiceAmount = oACHPayment.MON_InvoiceAmount

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    ' The first search needs the full name to match. It stops at the first
                    ' unpicked hit, and the flags below end the outer loops too.
                    If oPayment.DnBNORTBIPayType = "MT940" Then
                        If oPayment.Exported Then
                            ' Check if this MT940 record has already been picked, then don't use it again
                            If oPayment.DATE_Payment = cDateProduction And oPayment.I_Account = cI_Account And oPayment.E_Name = cE_Name And oPayment.MON_InvoiceAmount = nMon_InvoiceAmount And oPayment.MATCH_Extra1 <> "Picked" Then
                                Lookup_ACH_MT940 = Right(oPayment.REF_Own, 9)
                                oPayment.MATCH_Extra1 = "Picked"
                                bFound = True
                                Exit For
                            End If
                        End If
                    End If
                Next oPayment
                If bFound Then
                    Exit For
                End If
            Next oBatch
            If bFound Then
                Exit For
            End If
        Next

        ' In the fallback search, only the first word of each name is compared. The search runs
        ' through the whole collection and counts the hits.
        If Not bFound Then
            i = 0
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.DnBNORTBIPayType = "MT940" Then
                            If oPayment.Exported Then

                                cE_Name = Trim(xDelim(oPayment.E_Name, " ", 1, "", "", ""))

                                ' OK, both cE_Name 's are maximum 30 char
                                ' Check if this MT940 record has already been picked, then don't use it again
                                If oPayment.DATE_Payment = cDateProduction And oPayment.I_Account = cI_Account And cE_Name = cE_Name_ACH And oPayment.MON_InvoiceAmount = nMon_InvoiceAmount And oPayment.MATCH_Extra1 <> "Picked" Then
                                    Lookup_ACH_MT940 = Right(oPayment.REF_Own, 9)
                                    oPayment.MATCH_Extra1 = "Picked"
                                    bFound = True
                                    i = i + 1
                                End If
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next
            ' Only exactly one hit returns a reference. Zero or several hits return an empty
            ' string, and the caller leaves the payment unchanged in that case.
            If i > 1 Then
                Lookup_ACH_MT940 = "" ' Too many equal payments for one ACH-payment
            ElseIf i = 0 Then
                Lookup_ACH_MT940 = "" ' No matching payments found
            End If
        End If

    End Function
    ''' <summary>
    ''' For each payment with non-empty Text_E_Statement, it adds that text, trimmed, as a new
    ''' freetext on every invoice of the payment. It always returns True.
    ''' </summary>
    Public Function TreatEldarelFylke(ByRef oBabelFiles As BabelFiles) As Boolean
        Dim sText_E_Statement As String
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    sText_E_Statement = oPayment.Text_E_Statement
                    If Not EmptyString(sText_E_Statement) Then
                        For Each oInvoice In oPayment.Invoices
                            oFreeText = oInvoice.Freetexts.Add("")
                            oFreeText.Text = Trim(oPayment.Text_E_Statement)
                        Next oInvoice
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        Return True

    End Function
    ''' <summary>
    ''' Marks every payment as domestic and removes a leading country prefix from E_Account. It
    ''' always returns True.
    ''' </summary>
    Public Function TreatVelnemex(ByRef oBabelFiles As BabelFiles) As Boolean
        Dim xDummy As Object
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    'Remove country code from E_Account for all payments, PelnoViks FI-file will contain country before account
                    ' Seems as the sender always puts account + countrycode in E_Account, and if ref is payed, Country field is always blank.
                    oPayment.PayType = "D"
                    xDummy = Left(oPayment.E_Account, 2)
                    ' The prefix is removed only when the first two characters are not numeric and
                    ' the account is longer than 11 characters. For example, "XX99" followed by 11
                    ' digits becomes those 11 digits, because Mid from position 5 drops the first
                    ' four characters.
                    If Not vbIsNumeric(xDummy, "") And Len(oPayment.E_Account) > 11 Then
                        oPayment.E_Account = Trim(Mid(oPayment.E_Account, 5))
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile

        Return True

    End Function

End Module
