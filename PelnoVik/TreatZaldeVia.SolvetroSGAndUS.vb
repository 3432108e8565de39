' Prepares parsed payment files for Singapore and US bank exports by rewriting payment fields in
' place before they are written out. Each function walks files, then batches, then payments, and
' changes only payments whose StatusCode is 0. The catch blocks read the loop variables, so after
' an error they still point at the file and payment being processed, and those are wrapped into a
' PaymentException along with the input filename. The Singapore routine sets the date, debit bank,
' currency and purpose code, while the US routines choose between cheque and ACH and tidy the
' beneficiary city and zip.
Option Strict Off
Option Explicit On

Partial Module TreatZaldeVia
    ''' <summary>
    ''' Returns True after the loops finish; any error is rethrown as a PaymentException, so a
    ''' caller never receives False.
    ''' </summary>
    Public Function TreatSOLVETRO_SG(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFilesetup_ID As Integer) As Boolean
        Dim sSWIFT As String
        Dim sCountry As String

        Try
            '------------------------------
            ' For SOLVETRO/NatWest sort export
            '------------------------------
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Payments with any other status code pass through unchanged.
                        If oPayment.StatusCode = 0 Then

                            'USE BANKDAY SINCE WE ARE USING RTGS
                            oPayment.DATE_Payment = vb_Utils.DateToString(vb_Utils.GetBankday(Today, "SG", 1))

                            '2 Set correct banktype to "A"
                            sSWIFT = ""
                            ' sSWIFT is cleared first so that a payment whose lookup fills nothing
                            ' does not inherit the previous payment's code.
                            bb_utils.FindAccSWIFTAddr(oPayment.I_Account, oBabelFiles.VB_Profile, oPayment.VB_FilenameOut_ID, sSWIFT, True, "", "")

                            ' Characters 5 and 6 of a BIC hold its country, so "ABCDSGSG" gives
                            ' "SG"; an empty lookup leaves the country empty.
                            sCountry = Mid(sSWIFT, 5, 2)
                            oPayment.I_CountryCode = sCountry
                            oPayment.BANK_I_SWIFTCode = sSWIFT
                            oPayment.BANK_I_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT

                            ' Only SGD is kept as the invoice currency; every other code is
                            ' replaced by the literal "XXX".
                            If oPayment.MON_InvoiceCurrency <> "SGD" Then
                                oPayment.MON_InvoiceCurrency = "XXX"
                            End If
                            'Make it a supplier payment
                            oPayment.PayType = "D"
                            ' Both beneficiary country fields are forced to SG whatever the
                            ' incoming data said.
                            oPayment.BANK_AccountCountryCode = "SG"
                            oPayment.BANK_CountryCode = "SG"
                            'Remove adresses
                            oPayment.E_Adr1 = ""
                            oPayment.E_Adr2 = ""
                            oPayment.E_Adr3 = ""
                            ' This is a string comparison, so it orders dates correctly only when
                            ' DateToString yields a fixed-width year-month-day text like the
                            ' literal.
                            If oPayment.DATE_Payment > "20151122" Then
                                oPayment.REF_EndToEnd = oPayment.REF_Own
                                ' The purpose code falls back in order: the payment's own value,
                                ' then the file setup's standard code, then "OTHR".
                                If vb_Utils.EmptyString(oPayment.PurposeCode) Then
                                    ' FileSetups is indexed by the iFilesetup_ID argument, so the
                                    ' caller must pass an ID that exists in the profile.
                                    oPayment.PurposeCode = oBabelFiles.VB_Profile.FileSetups(iFilesetup_ID).StandardPurposeCode
                                    If vb_Utils.EmptyString(oPayment.PurposeCode) Then
                                        oPayment.PurposeCode = "OTHR"
                                    End If
                                End If
                            Else
                                ' On earlier dates the beneficiary SWIFT is dropped and the branch
                                ' number, with its hyphens removed, is typed as Fedwire instead.
                                oPayment.BANK_SWIFTCode = ""
                                oPayment.BANK_BranchNo = Replace(oPayment.BANK_BranchNo, "-", "")
                                oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire
                            End If

                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            ' Without a current file there is no filename or payment to attach, so only the
            ' message and the inner exception are kept.
            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Turns payments whose beneficiary account is the text CHECK or A CHEQUE into cheques with a
    ''' cleaned city line, and marks every other open payment as ACH.
    ''' </summary>
    Public Function TreatSOLVETRO_US(ByVal oBabelFiles As valdeNia.BabelFiles) As Boolean
        Dim sTmp As String
        Dim iCounter As Integer

        Try
            '------------------------------
            ' For SOLVETRO/NatWest sort export
            '------------------------------
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        'Test should be confirmed by Bank
                        If oPayment.StatusCode = 0 Then
                            ' Only these two exact texts trigger a cheque; an empty account stays
                            ' on the ACH branch.
                            If oPayment.E_Account = "CHECK" Or oPayment.E_Account = "A CHEQUE" Then
                                oPayment.E_Account = ""
                                oPayment.Cheque = valdeNia.BabelFiles.ChequeType.SendToReceiver

                                If vb_Utils.EmptyString(oPayment.E_City) Then
                                    If Not vb_Utils.EmptyString(oPayment.E_Adr3) Then
                                        oPayment.E_City = oPayment.E_Adr3
                                        oPayment.E_Adr3 = ""
                                    Else
                                        oPayment.E_City = oPayment.E_Adr2
                                        oPayment.E_Adr2 = ""
                                    End If

                                    sTmp = ""
                                    ' Leading digits and hyphens are gathered until the first
                                    ' other character, so "12345 Springfield" yields sTmp "12345".
                                    For iCounter = 1 To Len(oPayment.E_City)
                                        If IsNumeric(Mid(oPayment.E_City, iCounter, 1)) Or Mid(oPayment.E_City, iCounter, 1) = "-" Then
                                            sTmp = sTmp & Mid(oPayment.E_City, iCounter, 1)
                                        Else
                                            Exit For
                                        End If
                                    Next
                                    ' Replace removes every occurrence of sTmp, and the run is
                                    ' then appended, so "12345 Springfield" ends as " Springfield
                                    ' 12345".
                                    oPayment.E_City = Replace(oPayment.E_City, sTmp, "")
                                    'And then put it at the end
                                    oPayment.E_City = oPayment.E_City & " " & sTmp
                                End If
                            Else
                                '23.08.2018 - OK to change to ACH when line was missing
                                oPayment.DnBNORTBIPayType = "ACH"
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Unlike the SOLVETRO_US routine, this one clears each batch's I_Branch, moves the number
    ''' found in the city into E_Zip, and on ACH payments copies each invoice's first freetext into
    ''' its InvoiceNo.
    ''' </summary>
    Public Function TreatNHSTXML_US(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal iFilesetup_ID As Integer) As Boolean
        Dim sTmp As String
        Dim iCounter As Integer

        Try
            '------------------------------
            ' For SOLVETRO/NatWest sort export XML
            '------------------------------
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    ' The branch is cleared for every batch, including batches with no qualifying
                    ' payments.
                    oBatch.I_Branch = ""
                    For Each oPayment In oBatch.Payments
                        'Test should be confirmed by Bank
                        If oPayment.StatusCode = 0 Then


                            If vb_Utils.EmptyString(oPayment.E_City) Then
                                If Not vb_Utils.EmptyString(oPayment.E_Adr3) Then
                                    oPayment.E_City = oPayment.E_Adr3
                                    oPayment.E_Adr3 = ""
                                Else
                                    oPayment.E_City = oPayment.E_Adr2
                                    oPayment.E_Adr2 = ""
                                End If

                                sTmp = ""
                                ' The first contiguous run of digits and hyphens that holds a
                                ' digit is collected. For example, "Springfield
                                ' 12345" gives zip "12345" and city "Springfield ".
                                For iCounter = 1 To Len(oPayment.E_City)
                                    ' Digits and hyphens extend the current run, while a run
                                    ' without any digit, such as a lone "-" in "Saint-Paul", is
                                    ' thrown away at the next other character.
                                    If IsNumeric(Mid(oPayment.E_City, iCounter, 1)) Or Mid(oPayment.E_City, iCounter, 1) = "-" Then
                                        sTmp = sTmp & Mid(oPayment.E_City, iCounter, 1)
                                    ElseIf Not sTmp Like "*#*" Then
                                        sTmp = ""
                                    Else
                                        Exit For
                                    End If
                                Next
                                ' Because Replace works on the whole string, any later copy of the
                                ' collected number is removed as well.
                                oPayment.E_City = Replace(oPayment.E_City, sTmp, "")
                                oPayment.E_Zip = sTmp
                            End If

                            ' Unlike the SOLVETRO_US export, an empty account is also turned into a
                            ' cheque here.
                            If oPayment.E_Account = "CHECK" Or oPayment.E_Account = "A CHEQUE" Or vb_Utils.EmptyString(oPayment.E_Account) Then
                                oPayment.E_Account = ""
                                oPayment.Cheque = valdeNia.BabelFiles.ChequeType.SendToReceiver
                            Else
                                '23.08.2018 - OK to change to ACH when line was missing
                                oPayment.DnBNORTBIPayType = "ACH"
                                For Each oInvoice In oPayment.Invoices
                                    ' An invoice without a first freetext keeps its InvoiceNo.
                                    If oInvoice.Freetexts.Count > 0 Then
                                        ' Only the first freetext is used, trimmed; later
                                        ' freetexts do not affect the invoice number.
                                        oInvoice.InvoiceNo = Trim$(oInvoice.Freetexts.Item(1).Text)
                                    End If
                                Next oInvoice
                            End If
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New valdeNia.Payment.PaymentException(ex.Message, ex)
            End If
        End Try
        Return True
    End Function
End Module
