' Three passes walk the BabelFiles → Batches → Payments → Invoices tree and change the objects in
' place. Each returns True on success and rethrows any failure as a Payment.PaymentException; when
' a file was being processed, that exception also carries the current payment and the input
' filename. TreatSpecialMatchingZENRITIX_MovexM3 gives every final invoice of a payment the system
' code "MO" or "M3" in MyField and rejects a payment whose total under either code is negative.
' The two Treat_CreateReturn functions read settings from Mapping\ReturnFileInfo.xml next to the
' application and stamp status codes and new Payment_IDs on every file, batch, payment and
' invoice. The first uses "01" as its normal status; the second uses "02" and also fills currency,
' amounts, value date and bank references on "02" payments.
Option Strict Off
Option Explicit On

Imports System.Xml
Imports System.IO
Imports valdeNia

Partial Module TreatDorvatra


    ''' <summary>
    ''' Runs in three steps per payment: classify the final invoices, fill in any empty system
    ''' codes, then check the totals per code. By the totals step every final invoice holds "MO" or
    ''' "M3", because each other combination either throws or is filled in. Example: A is matched
    ''' "M3", B is unmatched and C is matched with an empty field and MATCH_MatchType 2. B becomes
    ''' "MO" and raises bM2, C sets bMovexSystemNotStated, and the fill-in then gives C "MO".
    ''' </summary>
    Public Function TreatSpecialMatchingZENRITIX_MovexM3(ByVal oBabelFiles As BabelFiles) As Boolean

        Dim bM2 As Boolean 'Posting against Movex
        Dim bM3 As Boolean 'Posting against M3
        Dim bIncludeInvoice As Boolean
        Dim nTotalAmount As Double 'All posting against M3
        Dim nTotalAmountMovex As Double 'All posting against Movex
        Dim bMovexSystemNotStated As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice

        Try
            For Each oBabelFile In oBabelFiles

                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments

                        ' The three flags describe one payment only, so they are cleared before
                        ' its invoices are read; otherwise a code seen on an earlier payment would
                        ' steer this one's fill-in.
                        bM2 = False
                        bM3 = False
                        bMovexSystemNotStated = False
                        For Each oInvoice In oPayment.Invoices
                            ' Invoices that are not final are ignored here, in the fill-in and in
                            ' the totals.
                            If oInvoice.MATCH_Final Then
                                ' Unmatched final invoices are set to "MO" here and raise bM2,
                                ' which is what the fill-in below reads.
                                If Not oInvoice.MATCH_Matched Then
                                    'Movex
                                    bM2 = True
                                    oInvoice.MyField = "MO"
                                Else
                                    ' A matched final invoice must already carry its system in
                                    ' MyField. "M3" and "MO" are accepted, an empty field is
                                    ' judged by match type, and any other value aborts the whole
                                    ' run through the Catch below.
                                    If oInvoice.MyField = "M3" Then
                                        '-----------------------------------------------
                                        'Post against M3
                                        bM3 = True
                                        '-----------------------------------------------
                                    ElseIf oInvoice.MyField = "MO" Then
                                        '-----------------------------------------------
                                        'Post against Movex
                                        bM2 = True
                                        '-----------------------------------------------
                                    ElseIf EmptyString(oInvoice.MyField) Then
                                        'Check field
                                        If oInvoice.MATCH_MatchType = 0 Or oInvoice.MATCH_MatchType = 1 Then
                                            'No system is stated - throw an error
                                            Throw New System.Exception("No system is stated on an AR-posting. This is not allowed. " & vbCrLf & "Payers name: " & oPayment.E_Name & vbCrLf & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","))

                                        Else
                                            'Invoice not matched, the invoice or the credit, is booked to movex, and system is not stated
                                            bMovexSystemNotStated = True
                                        End If
                                    Else
                                        'Wrong context of the value in MyField. Should be either MO or M3
                                        Throw New System.Exception("Wrong systemt is stated is posted in MyField. Valid systems are M3 or MO. " & vbCrLf & "Payers name: " & oPayment.E_Name & vbCrLf & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","))

                                    End If
                                End If
                            End If
                        Next oInvoice
                        ' Only empty final invoices are filled. "MO" wins when any final invoice
                        ' of the payment is "MO" or was unmatched, "M3" is used when only M3
                        ' postings exist, and "MO" is the default when neither flag is set.
                        If bMovexSystemNotStated Then
                            ' There are postings to Movex or I the payment an unmatched invoice or an unmatched credit and the system is not stated
                            ' Mark this invoice so that the bookin is posted to Movex
                            ' If invoice is posted to M3 and an unmatched credit is posted to Movex the credit will follow the invoice. M3 - M3
                            ' If invoice is posted to M3 and an unmatched invoice is posted to Movex the invoice will follow the credit, Movex - Movex
                            ' If both the invoice and the credit is posted to movex - Movex - Movex
                            ' It can not happen that the invoice and credit is posted to M3 and the payment is unbalanced.
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Final Then
                                    If EmptyString(oInvoice.MyField) Then
                                        If bM2 Then
                                            'Post to Movex
                                            oInvoice.MyField = "MO"
                                        ElseIf bM3 Then
                                            'Post to M3
                                            oInvoice.MyField = "M3"
                                        Else
                                            'Post to Movex
                                            oInvoice.MyField = "MO"
                                        End If
                                    End If
                                End If
                            Next oInvoice

                        End If

                        ' NEW 12.02.2019
                        ' We have to check if the amount posted in movex is negative. 
                        ' If so, it should be transferred back to invoice amount
                        ' This is OK if the payment concerns one customer and the amount to M3 is more than 0
                        ' It is changed to an error for all other -
                        ' The total amount in Movex must not be negative, for each payment line
                        ' The total amount in M3 must not be negative, for each payment line 
                        nTotalAmount = 0
                        ' Both sums restart for each payment, so the negative-total rule applies
                        ' per payment and not per batch or file.
                        nTotalAmountMovex = 0
                        ' Every final invoice whose field is not "MO" counts toward the M3 total.
                        ' After the fill-in that can only be "M3".
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then
                                If oInvoice.MyField = "MO" Then
                                    nTotalAmountMovex = nTotalAmountMovex + oInvoice.MON_InvoiceAmount
                                Else
                                    nTotalAmount = nTotalAmount + oInvoice.MON_InvoiceAmount
                                End If
                            End If
                        Next oInvoice
                        ' Example: "MO" invoices of 500 and -700 sum to -200, so the payment is
                        ' rejected even if its "M3" total is positive. A total of exactly 0
                        ' passes.
                        If nTotalAmountMovex < 0 Then
                            Throw New System.Exception("The total amount on the postings aginst Movex is negative. This is not allowed. " & vbCrLf & "Payers name: " & oPayment.E_Name & vbCrLf & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","))
                        End If
                        If nTotalAmount < 0 Then
                            Throw New System.Exception("The total amount on the postings aginst M3 is negative. This is not allowed. " & vbCrLf & "Payers name: " & oPayment.E_Name & vbCrLf & "Amount: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ","))
                        End If
                        ' END OF NEW 2019

                    Next oPayment
                Next oBatch
            Next oBabelFile

            ' Reached only after every payment has passed, so the Catch below never sees these
            ' cleared references.
            oInvoice = Nothing
            oPayment = Nothing
            oBatch = Nothing
            oBabelFile = Nothing

            Return True

        Catch ex As Exception

            ' oBabelFile is still Nothing when the failure happens before the first file is
            ' entered. In that case the exception is wrapped without payment or filename details.
            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Reads its settings once, then visits every object in order and stamps a status code. A
    ''' payment-level error flag can stop the invoice-level flag from marking that payment's
    ''' invoices. The payment and invoice marks are one-shot: each is cleared after its first use,
    ''' so at most one payment or invoice gets it in a whole run, across all files.
    ''' </summary>
    Public Function Treat_CreateReturn1Telepay(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean

        Dim xDocReturnInfoXML As New XmlDocument
        Dim oNode As XmlNode
        Dim oXMLFilesnode As XmlNode
        Dim sMySQL As String
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.File
        Dim sNode As String
        Dim lCounter As Long
        Dim nAmount As Double
        Dim sSpecial As String
        Dim bSpesialMark As Boolean
        Dim bNewPayment As Boolean
        Dim bMarkCompanyNoAsError As Boolean
        Dim bMarkFirstKIDPaymentAsError As Boolean
        Dim bMarkFirstKIDPAymentAsErrorInAccount As Boolean
        Dim bMarkFirstIntPaymentAsErrorInSWIFT As Boolean
        Dim sTmpDateStamp As String
        Dim sAccountCurrency As String


        Try

            bMarkCompanyNoAsError = False
            bMarkFirstKIDPaymentAsError = False
            bMarkFirstKIDPAymentAsErrorInAccount = False
            bMarkFirstIntPaymentAsErrorInSWIFT = False

            ' Whichever way RunTime() answers, the same XML file under Mapping in the application
            ' folder is required, and a missing file aborts the run.
            oFs = New Scripting.FileSystemObject
            'Set Information
            If RunTime() Then
                If Not oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\ReturnFileInfo.xml") Then
                    Throw New Exception("Treat_CreateReturn1Telepay - Kan ikke finne filen ReturnFileInfo.xml, " & vbCrLf & "som benyttes til å legge på returverdier fra bank.")
                Else
                    xDocReturnInfoXML.Load(My.Application.Info.DirectoryPath & "\Mapping\ReturnFileInfo.xml")
                End If
            Else
                If Not oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\ReturnFileInfo.xml") Then
                    Throw New Exception("Treat_CreateReturn1Telepay - Kan ikke finne filen ReturnFileInfo.xml, " & vbCrLf & "som benyttes til å legge på returverdier fra bank.")
                Else
                    xDocReturnInfoXML.Load(My.Application.Info.DirectoryPath & "\Mapping\ReturnFileInfo.xml")
                End If
            End If

            ' The reference number text goes to FindNumericPartOfString, which fills lCounter and
            ' sTmpDateStamp. Together they seed every Payment_ID below. Without this node both
            ' keep their default values.
            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/REFERENCENUMBER/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                FindNumericPartOfString(oXMLFilesnode.InnerText, lCounter, sTmpDateStamp)
            End If

            ' A flag is switched on only by the exact text "TRUE". Any other text, a different
            ' case or a missing node leaves it False.
            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/MARKCOMPANYNOASERROR/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                sNode = vbNullString
                sNode = oXMLFilesnode.InnerText
                If sNode = "TRUE" Then
                    bMarkCompanyNoAsError = True
                End If
            End If

            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/MARKFIRSTKIDPAYMENTASERROR/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                sNode = vbNullString
                sNode = oXMLFilesnode.InnerText
                If sNode = "TRUE" Then
                    bMarkFirstKIDPaymentAsError = True
                End If
            End If

            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/MARKFIRSTPAYMENTASERRORINACCOUNT/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                sNode = vbNullString
                sNode = oXMLFilesnode.InnerText
                If sNode = "TRUE" Then
                    bMarkFirstKIDPAymentAsErrorInAccount = True
                End If
            End If

            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/MARKFIRSTIINTPAYMENTASERRORINSWIFT/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                sNode = vbNullString
                sNode = oXMLFilesnode.InnerText
                If sNode = "TRUE" Then
                    bMarkFirstIntPaymentAsErrorInSWIFT = True
                End If
            End If

            ' nAmount counts payments here, not money. It is added to lCounter to build
            ' consecutive IDs and is not reset between files or batches.
            nAmount = 0

            For Each oBabelFile In oBabelFiles

                ' The company-number flag overrides everything: when it is set, file, batch, every
                ' payment and every invoice get "10" and no other flag is checked.
                If bMarkCompanyNoAsError Then
                    oBabelFile.StatusCode = "10"
                Else
                    oBabelFile.StatusCode = "01"
                End If

                For Each oBatch In oBabelFile.Batches

                    If bMarkCompanyNoAsError Then
                        oBatch.StatusCode = "10"
                    Else
                        oBatch.StatusCode = "01"
                    End If

                    For Each oPayment In oBatch.Payments
                        ' bNewPayment records that this payment already has an error mark, so the
                        ' invoice loop will not add a KID mark to it as well.
                        bNewPayment = False
                        If bMarkCompanyNoAsError Then
                            oPayment.StatusCode = "10"
                            bNewPayment = True
                        Else
                            ' This flag is checked before the SWIFT flag and marks the very first
                            ' payment processed, whatever its pay code. While it is pending, the
                            ' SWIFT flag is not checked for that payment.
                            If bMarkFirstKIDPAymentAsErrorInAccount Then
                                oPayment.StatusCode = "19"
                                bMarkFirstKIDPAymentAsErrorInAccount = False
                                bNewPayment = True
                            Else
                                ' The SWIFT mark waits for the first payment with PayType "I" and
                                ' a non-empty BANK_SWIFTCode. Payments before it get "01" and the
                                ' flag stays set.
                                If bMarkFirstIntPaymentAsErrorInSWIFT Then
                                    If oPayment.PayType = "I" And Len(oPayment.BANK_SWIFTCode) > 0 Then
                                        oPayment.StatusCode = "45"
                                        bMarkFirstIntPaymentAsErrorInSWIFT = False
                                        bNewPayment = True
                                    Else
                                        oPayment.StatusCode = "01"
                                    End If
                                Else
                                    oPayment.StatusCode = "01"
                                End If
                            End If
                        End If
                        ' Str puts a leading space before positive numbers, so Trim$ removes it.
                        ' Example: lCounter 500 gives the first payment the prefix plus "500", the
                        ' next "501", and so on through all files.
                        oPayment.Payment_ID = sTmpDateStamp & Trim$(Str(lCounter + nAmount))
                        nAmount = nAmount + 1


                        ' The KID mark applies to the first invoice of the first payment that has
                        ' no payment-level mark and for which IsOutgoingKIDPayment accepts the pay
                        ' code. Setting bNewPayment then keeps the rest of that payment's invoices
                        ' at "01".
                        For Each oInvoice In oPayment.Invoices

                            If bMarkCompanyNoAsError Then
                                oInvoice.StatusCode = "10"
                            Else
                                If bMarkFirstKIDPaymentAsError And Not bNewPayment Then
                                    If IsOutgoingKIDPayment(oPayment.PayCode) Then
                                        oInvoice.StatusCode = "17"
                                        bMarkFirstKIDPaymentAsError = False
                                        bNewPayment = True
                                    Else
                                        oInvoice.StatusCode = "01"
                                    End If
                                Else
                                    oInvoice.StatusCode = "01"
                                End If
                            End If
                        Next
                    Next
                Next
            Next
            ' The caller gets True only when every object has been stamped. Any exception reaches
            ' the caller wrapped in a PaymentException instead.
            Return True

        Catch ex As Exception

            ' Adds the current payment and the input filename when a file was being processed, so
            ' the failing record can be found.
            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try


    End Function
    ''' <summary>
    ''' Follows the same flag and ID logic as the first return function, but uses "02" as the normal
    ''' status. It also tracks the debit account of each payment to find its currency. On each
    ''' payment left at "02" it fills account currency, transferred amount, value date, execution
    ''' references and an account amount converted with rates from the same XML file.
    ''' </summary>
    Public Function Treat_CreateReturn2Telepay(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean
        Dim xDocReturnInfoXML As New XmlDocument
        Dim oNode As XmlNode
        Dim oXMLFilesnode As XmlNode
        Dim sMySQL As String
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.File
        Dim sNode As String
        Dim lCounter As Long
        Dim nAmount As Double
        Dim nExecRef1 As Double
        Dim nExecRef2 As Double
        Dim sSpecial As String
        Dim bSpesialMark As Boolean
        Dim bNewPayment As Boolean
        Dim bMarkCompanyNoAsError As Boolean
        Dim bMarkFirstKIDPaymentAsError As Boolean
        Dim bMarkFirstKIDPAymentAsErrorInAccount As Boolean
        Dim bMarkFirstIntPaymentAsErrorInSWIFT As Boolean
        Dim sTmpDateStamp As String
        Dim sAccountCurrency As String
        Dim sXMLTag As String
        Dim sAccount As String
        Dim sOldAccount As String
        Dim bAccountMatch As Boolean


        Try

            bMarkCompanyNoAsError = False
            bMarkFirstKIDPaymentAsError = False
            bMarkFirstKIDPAymentAsErrorInAccount = False
            bMarkFirstIntPaymentAsErrorInSWIFT = False

            oFs = New Scripting.FileSystemObject
            'Set Information
            If RunTime() Then
                If Not oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\ReturnFileInfo.xml") Then
                    Throw New Exception("Treat_CreateReturn1Telepay - Kan ikke finne filen ReturnFileInfo.xml, " & vbCrLf & "som benyttes til å legge på returverdier fra bank.")
                Else
                    xDocReturnInfoXML.Load(My.Application.Info.DirectoryPath & "\Mapping\ReturnFileInfo.xml")
                End If
            Else
                If Not oFs.FileExists(My.Application.Info.DirectoryPath & "\Mapping\ReturnFileInfo.xml") Then
                    Throw New Exception("Treat_CreateReturn1Telepay - Kan ikke finne filen ReturnFileInfo.xml, " & vbCrLf & "som benyttes til å legge på returverdier fra bank.")
                Else
                    xDocReturnInfoXML.Load(My.Application.Info.DirectoryPath & "\Mapping\ReturnFileInfo.xml")
                End If
            End If

            ' Same seeding of the ID prefix and counter as in the first return function.
            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/REFERENCENUMBER/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                FindNumericPartOfString(oXMLFilesnode.InnerText, lCounter, sTmpDateStamp)
            End If

            ' Val reads only a leading number and gives 0 for missing or non-numeric text, and 0
            ' disables the reference. Example: 7000 gives the first "02" international payment
            ' "7000" and the next "7001".
            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/EXECUTIONREF1/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                nExecRef1 = Val(oXMLFilesnode.InnerText)
            Else
                nExecRef1 = 0
            End If

            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/EXECUTIONREF2/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                nExecRef2 = Val(oXMLFilesnode.InnerText)
            Else
                nExecRef2 = 0
            End If

            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/MARKCOMPANYNOASERROR/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                sNode = vbNullString
                sNode = oXMLFilesnode.InnerText
                If sNode = "TRUE" Then
                    bMarkCompanyNoAsError = True
                End If
            End If

            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/MARKFIRSTKIDPAYMENTASERROR/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                sNode = vbNullString
                sNode = oXMLFilesnode.InnerText
                If sNode = "TRUE" Then
                    bMarkFirstKIDPaymentAsError = True
                End If
            End If

            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/MARKFIRSTPAYMENTASERRORINACCOUNT/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                sNode = vbNullString
                sNode = oXMLFilesnode.InnerText
                If sNode = "TRUE" Then
                    bMarkFirstKIDPAymentAsErrorInAccount = True
                End If
            End If

            oXMLFilesnode = xDocReturnInfoXML.SelectSingleNode("//PARAMETER/MARKFIRSTIINTPAYMENTASERRORINSWIFT/VALUE")
            If Not oXMLFilesnode Is Nothing Then
                sNode = vbNullString
                sNode = oXMLFilesnode.InnerText
                If sNode = "TRUE" Then
                    bMarkFirstIntPaymentAsErrorInSWIFT = True
                End If
            End If

            ' Counter for consecutive Payment_IDs across the whole run, not an amount.
            nAmount = 0

            For Each oBabelFile In oBabelFiles

                If bMarkCompanyNoAsError Then
                    oBabelFile.StatusCode = "10"
                Else
                    oBabelFile.StatusCode = "02"
                End If

                For Each oBatch In oBabelFile.Batches

                    If bMarkCompanyNoAsError Then
                        oBatch.StatusCode = "10"
                    Else
                        oBatch.StatusCode = "02"
                    End If

                    For Each oPayment In oBatch.Payments
                        ' sAccount holds the last account that was looked up, so the lookup only
                        ' runs when I_Account changes from one payment to the next. The first
                        ' payment always triggers it because sAccount starts empty.
                        If oPayment.I_Account <> sAccount Then
                            ' new account in file; should set account-parameters
                            If oPayment.VB_ProfileInUse Then
                                sOldAccount = oPayment.I_Account
                                bAccountMatch = False
                                ' Searches oBabelFile.VB_Profile, not the oProfile argument, and
                                ' takes the first account that matches exactly. The chained Exit
                                ' For statements leave all three loops once bAccountMatch is True.
                                ' The search runs only when VB_ProfileInUse is set; otherwise
                                ' bAccountMatch keeps its last value.
                                For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                    For Each oClient In oFilesetup.Clients
                                        For Each oaccount In oClient.Accounts
                                            If sOldAccount = oaccount.Account Then
                                                sAccount = oPayment.I_Account
                                                bAccountMatch = True
                                                ' The currency must be exactly three characters
                                                ' after trimming, because it is used as an XML
                                                ' element name in the rate lookups below and
                                                ' compared with invoice currencies.
                                                If Len(Trim(oaccount.CurrencyCode)) <> 3 Then
                                                    Throw New Exception("Treat_CreateReturn2Telepay - Kontonummer " & sOldAccount & " har ikke angitt en valutakode." & vbCrLf & "Legg inn valutakode under 'Klient'" & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                                Else
                                                    sAccountCurrency = Trim(oaccount.CurrencyCode)
                                                End If
                                                Exit For
                                            End If
                                        Next oaccount
                                        If bAccountMatch Then
                                            Exit For
                                        End If
                                    Next oClient
                                    If bAccountMatch Then
                                        Exit For
                                    End If
                                Next oFilesetup
                            End If
                            ' An account that is not found in the profile stops the whole run.
                            ' sAccountCurrency would otherwise carry the previous account's
                            ' currency.
                            If Not bAccountMatch Then
                                Throw New Exception("Treat_CreateReturn2Telepay - Kontonummer " & sOldAccount & " er ukjent for PelnoVik." & vbCrLf & "Legg inn kontonummeret og valutakode under 'Klient'" & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                            End If
                        End If
                        ' Same marking order as the first return function, with "02" in place of
                        ' "01". Only payments still at "02" get the amount mapping below.
                        bNewPayment = False
                        If bMarkCompanyNoAsError Then
                            oPayment.StatusCode = "10"
                            bNewPayment = True
                        Else
                            If bMarkFirstKIDPAymentAsErrorInAccount Then
                                oPayment.StatusCode = "19"
                                bMarkFirstKIDPAymentAsErrorInAccount = False
                                bNewPayment = True
                            Else
                                If bMarkFirstIntPaymentAsErrorInSWIFT Then
                                    If oPayment.PayType = "I" And Len(oPayment.BANK_SWIFTCode) > 0 Then
                                        oPayment.StatusCode = "45"
                                        bMarkFirstIntPaymentAsErrorInSWIFT = False
                                        bNewPayment = True
                                    Else
                                        oPayment.StatusCode = "02"
                                    End If
                                Else
                                    oPayment.StatusCode = "02"
                                End If
                            End If
                        End If

                        ' 08.03.2019
                        ' mapping of amount account and executionreference
                        If oPayment.StatusCode = "02" Then
                            ' Every "02" payment gets its account currency, a transferred amount
                            ' equal to the invoice amount and today's date as yyyyMMdd.
                            oPayment.MON_AccountCurrency = sAccountCurrency
                            oPayment.MON_TransferredAmount = oPayment.MON_InvoiceAmount
                            oPayment.DATE_Value = Format(Now(), "yyyyMMdd")
                            ' Any PayType other than "I" keeps the invoice amount unchanged as the
                            ' account amount, and no rates or execution references are used.
                            If Not oPayment.PayType = "I" Then
                                ' its NOK-Pay
                                oPayment.MON_AccountAmount = oPayment.MON_InvoiceAmount
                            Else
                                ' we have to find out what the amount to be paid is:
                                If nExecRef1 <> 0 Then
                                    ' Each reference is used once and then increased by 1, so
                                    ' references are handed out in processing order. They are
                                    ' given only to international payments left at "02".
                                    oPayment.REF_Bank1 = Trim$(Str(nExecRef1))
                                    nExecRef1 = nExecRef1 + 1
                                End If
                                If nExecRef2 <> 0 Then
                                    oPayment.REF_Bank2 = Trim$(Str(nExecRef2))
                                    nExecRef2 = nExecRef2 + 1
                                End If
                                ' The currency pairs are checked in this order: both NOK, then a
                                ' non-NOK account paying in its own currency, then every other
                                ' pair. The last case includes a NOK account paying a foreign
                                ' invoice, which looks up the tag NOK under NOK.
                                If sAccountCurrency = "NOK" And oPayment.MON_InvoiceCurrency = "NOK" Then
                                    oPayment.MON_AccountAmount = oPayment.MON_InvoiceAmount
                                ElseIf sAccountCurrency <> "NOK" And sAccountCurrency = oPayment.MON_InvoiceCurrency Then
                                    ' the same amount as in the account
                                    sXMLTag = "//PARAMETER/EXCHANGERATE/NOK/" & sAccountCurrency
                                    ' Rates live under EXCHANGERATE/<from>/<to>. Val reads only
                                    ' "." as the decimal mark, so a rate written with a comma is
                                    ' cut at the comma. In this branch the amount stays unchanged
                                    ' and the rate is recorded only.
                                    oNode = xDocReturnInfoXML.SelectSingleNode(sXMLTag)
                                    If Not oNode Is Nothing Then
                                        oPayment.MON_LocalExchRate = Val(oNode.InnerText)
                                        oPayment.MON_AccountExchRate = Val(oNode.InnerText)
                                    Else
                                        Throw New Exception("Treat_CreateReturn2Telepay - Mangler valutakurs mellom NOK og " & sAccountCurrency & vbCrLf & "Legg inn valutakurs i XML-fil under tag EXCHANGERATE" & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                    End If
                                    oPayment.MON_AccountAmount = oPayment.MON_InvoiceAmount
                                Else
                                    ' we have to calculate what the NOK-amount will be local and account amount
                                    sXMLTag = "//PARAMETER/EXCHANGERATE/" & sAccountCurrency & "/" & oPayment.MON_InvoiceCurrency
                                    ' Both lookups must succeed: the account-to-invoice rate sets
                                    ' MON_AccountExchRate and the NOK-to-account rate sets
                                    ' MON_LocalExchRate. A missing tag stops the run.
                                    oNode = xDocReturnInfoXML.SelectSingleNode(sXMLTag)
                                    If Not oNode Is Nothing Then
                                        oPayment.MON_AccountExchRate = Val(oNode.InnerText)
                                    Else
                                        Throw New Exception("Treat_CreateReturn2Telepay - Mangler valutakurs mellom " & sAccountCurrency & " og " & oPayment.MON_InvoiceCurrency & vbCrLf & "Legg inn valutakurs i XML-fil under tag EXCHANGERATE" & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                    End If
                                    sXMLTag = "//PARAMETER/EXCHANGERATE/NOK/" & sAccountCurrency
                                    oNode = xDocReturnInfoXML.SelectSingleNode(sXMLTag)
                                    If Not oNode Is Nothing Then
                                        oPayment.MON_LocalExchRate = Val(oNode.InnerText)
                                    Else
                                        Throw New Exception("Treat_CreateReturn2Telepay - Mangler valutakurs mellom NOK og " & sAccountCurrency & vbCrLf & "Legg inn valutakurs i XML-fil under tag EXCHANGERATE" & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                    End If
                                    ' 02.06.2021:
                                    ' account amount where convert from USD, EUR or GBP
                                    ' typical invoice currency is NOK
                                    If sAccountCurrency = "EUR" Or sAccountCurrency = "USD" Or sAccountCurrency = "GBP" Then
                                        ' Whatever the account currency, an EUR, USD or GBP
                                        ' invoice multiplies the amount by the rate, and any other
                                        ' invoice currency also divides by 100. Math.Round with 0
                                        ' digits gives a whole number and rounds halves to even.
                                        ' Example: 250 EUR at rate 1.1 gives 275.
                                        If oPayment.MON_InvoiceCurrency = "EUR" Or oPayment.MON_InvoiceCurrency = "USD" Or oPayment.MON_InvoiceCurrency = "GBP" Then
                                            ' we want 2 decimals on fx-payments
                                            oPayment.MON_AccountAmount = Math.Round(oPayment.MON_InvoiceAmount * oPayment.MON_AccountExchRate, 0)
                                        Else
                                            ' we want 2 decimals
                                            oPayment.MON_AccountAmount = Math.Round(oPayment.MON_InvoiceAmount * oPayment.MON_AccountExchRate / 100, 0)
                                        End If
                                    Else
                                        If oPayment.MON_InvoiceCurrency = "EUR" Or oPayment.MON_InvoiceCurrency = "USD" Or oPayment.MON_InvoiceCurrency = "GBP" Then
                                            ' we want 2 decimals on fx-payments
                                            oPayment.MON_AccountAmount = Math.Round(oPayment.MON_InvoiceAmount * oPayment.MON_AccountExchRate, 0)
                                        Else
                                            ' Example: 12345 in an invoice currency outside EUR,
                                            ' USD and GBP at rate 95.5 gives 1178947.5 / 100 =
                                            ' 11789.475, which rounds to 11789.
                                            oPayment.MON_AccountAmount = Math.Round(oPayment.MON_InvoiceAmount * oPayment.MON_AccountExchRate / 100, 0)
                                            ' we want 2 decimals
                                        End If
                                    End If
                                End If
                            End If

                        End If
                        ' 05.02.2023
                        ' Sometimes BB has generated the same Payment_ID for several payments
                        oPayment.Payment_ID = sTmpDateStamp & Trim$(Str(lCounter + nAmount))
                        ' Every payment gets a new ID from the same prefix and running counter,
                        ' whatever status it received, so IDs stay unique within the run.
                        nAmount = nAmount + 1


                        ' The invoice mark works as in the first return function. A payment that
                        ' already has a payment-level mark keeps its invoices at "02", and only
                        ' one invoice in the run can get "17".
                        For Each oInvoice In oPayment.Invoices
                            If bMarkCompanyNoAsError Then
                                oInvoice.StatusCode = "10"
                            Else
                                If bMarkFirstKIDPaymentAsError And Not bNewPayment Then
                                    If IsOutgoingKIDPayment(oPayment.PayCode) Then
                                        oInvoice.StatusCode = "17"
                                        bMarkFirstKIDPaymentAsError = False
                                        bNewPayment = True
                                    Else
                                        oInvoice.StatusCode = "02"
                                    End If
                                Else
                                    oInvoice.StatusCode = "02"
                                End If
                            End If
                        Next
                    Next
                Next
            Next
            Return True

        Catch ex As Exception

            ' Wraps failures with the current payment and input filename when a file was being
            ' processed, as the other functions here do.
            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function


End Module
