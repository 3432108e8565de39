' Turns one invoice XML node, and for general-ledger records one row node, into the current
' payment's fields and a new invoice. oCargo.PayType chooses the path: "SU" reads the supplier,
' dates, amount, currency and reference from the invoice node and its first ROW, while "GL" reads
' account, amount, cost centre and comment from nodRow. Both paths then share one sequence:
' account-prefix overrides, account currency by company, the "SU" account replacement, prefix
' defaulting and company-code mapping. The fields written here are shared members of the class.
' With Option Compare Text every string comparison and string Select Case below ignores letter
' case.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports System.Xml
Imports System.Xml.XPath


Partial Public Class Payment

    ''' <summary>
    ''' The invoice node's child elements are matched by exact element name, and a missing required
    ''' child or attribute raises an exception. That exception is rethrown as a PaymentException.
    ''' </summary>
    Private Function ReadValrobexJDE_Basware_GL02_XML(ByVal nodInvoice As System.Xml.XmlNode, ByVal nodRow As System.Xml.XmlNode) As Boolean
        Dim oInvoice As Invoice
        Dim bx As Boolean
        Dim nodV As System.Xml.XmlNode
        Dim sDate As String

        Try

            ReadValrobexJDE_Basware_GL02_XML = False

            Do While True

                ' The invoice object is created before any parsing. Its number and amounts are
                ' filled in as the matching elements are found further down.
                oInvoice = oInvoices.Add("")
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile

                'Payment
                If oCargo.PayType = "SU" Then

                    sPayType = "SU" '"Payment"

                    'nodE/nodR A E_Account
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='SUPPLIER']")
                    If Not nodV Is Nothing Then
                        ' GetNamedItem returns Nothing when there is no CODE attribute, so a
                        ' SUPPLIER element without one fails at InnerText. The supplier code is
                        ' also copied to oCargo.E_Account, which the prefix overrides below check.
                        sE_Account = nodV.Attributes.GetNamedItem("CODE").InnerText.Trim
                        sE_Name = sE_Account
                        oCargo.E_Account = sE_Account
                    End If

                    'nodE/nodR I_Client
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='COMPANY']")
                    If Not nodV Is Nothing Then
                        ' The raw company code read here drives the reference rule, the prefix
                        ' overrides, the currency table and the final company-code mapping, all of
                        ' which compare against short codes such as "50".
                        sI_Client = nodV.Attributes.GetNamedItem("CODE").InnerText.Trim
                    End If

                    'Dato
                    'nodE/nodR C dat. på postering
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='POSTINGDATE']")
                    If Not nodV Is Nothing Then
                        ' YEAR, MONTH and DAY are joined with no separator in that order.
                        ' StringToDate therefore receives a single digit string, and all three
                        ' children must exist once POSTINGDATE is present.
                        sDate = nodV.SelectSingleNode("child::*[name()='YEAR']").InnerText.Trim & nodV.SelectSingleNode("child::*[name()='MONTH']").InnerText.Trim & nodV.SelectSingleNode("child::*[name()='DAY']").InnerText.Trim
                        dDate_Payment = vb_Utils.StringToDate(sDate)
                    End If

                    'nodE/nodR D dat. bilagsdato ( = Faktum dato)
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='INVOICEDATE']")
                    If Not nodV Is Nothing Then
                        sDate = nodV.SelectSingleNode("child::*[name()='YEAR']").InnerText.Trim & nodV.SelectSingleNode("child::*[name()='MONTH']").InnerText.Trim & nodV.SelectSingleNode("child::*[name()='DAY']").InnerText.Trim
                        dERA_Date = vb_Utils.StringToDate(sDate)
                    End If

                    'nodE/nodR K eksternt bilagsnr
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='INVOICENUM']")
                    If Not nodV Is Nothing Then
                        oInvoice.InvoiceNo = nodInvoice.SelectSingleNode("child::*[name()='INVOICENUM']").InnerText.Trim
                    End If

                    'nodE/nodR N Sum faktura i hele kroner
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='INVOICESUM']")
                    If Not nodV Is Nothing Then
                        ' Val reads digits up to the first character it can't use and always takes
                        ' a period as the decimal point. So "1234.50" becomes 123450 after
                        ' scaling, while "1234,50" stops at the comma and gives 123400. When
                        ' INVOICESUM is absent the amount keeps whatever value the field already
                        ' held.
                        nMON_InvoiceAmount = Val(nodInvoice.SelectSingleNode("child::*[name()='INVOICESUM']").InnerText.Trim) * 100
                    End If
                    ' The transferred amount always equals the invoice amount on this path, and
                    ' both values are copied onto the invoice object.
                    nMON_TransferredAmount = nMON_InvoiceAmount

                    oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                    oInvoice.MON_TransferredAmount = nMON_InvoiceAmount

                    'nodE/nodR E referanse feltet - referansen i featurte - NODREFERANSE
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='ROWS']")
                    ' Only the first ROW under ROWS is used for the reconciliation and sub-ledger
                    ' values. If ROWS is missing, nodV is Nothing and the next member access
                    ' throws.
                    nodV = nodV.SelectSingleNode("child::*[name()='ROW']")

                    ' INVOICEEXTERNALURL is required on both paths, because there is no presence
                    ' check before InnerText.
                    sREF_Bank1 = nodInvoice.SelectSingleNode("child::*[name()='INVOICEEXTERNALURL']").InnerText.Trim

                    'nodE/nodR O egen avstemming..?
                    If Not nodV.SelectSingleNode("child::*[name()='AVSTEMMING']") Is Nothing Then
                        sREF_Own = nodV.SelectSingleNode("child::*[name()='AVSTEMMING']").InnerText.Trim
                        ' The own reference is cut to at most 25 characters, and a shorter value
                        ' is left unchanged.
                        sREF_Own = Left(sREF_Own, 25)
                    End If

                    'nodE/nodR N underregnskap
                    If Not nodV.SelectSingleNode("child::*[name()='UNDERREGNSKAP']") Is Nothing Then
                        sE_AccountSuffix = nodV.SelectSingleNode("child::*[name()='UNDERREGNSKAP']").InnerText.Trim
                    End If

                    'nodE/nodR B B.valuta / konto-oppdragstakerens valuta
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='CURRENCY']")
                    If Not nodV Is Nothing Then
                        sMON_InvoiceCurrency = nodV.Attributes.GetNamedItem("CODE").InnerText.Trim
                    End If
                    ' An empty currency falls back to NOK. If CURRENCY is absent, the field keeps
                    ' its earlier value and gets the default only when that value is empty.
                    If sMON_InvoiceCurrency = "" Then
                        sMON_InvoiceCurrency = "NOK"
                    End If

                    nodV = nodInvoice.SelectSingleNode("child::*[name()='VOUCHERNUM']")
                    If Not nodV Is Nothing Then
                        sVoucherNo = nodInvoice.SelectSingleNode("child::*[name()='VOUCHERNUM']").InnerText.Trim
                    End If

                    'Dato
                    'nodE/nodR V dat. Forfallsdato
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='DUEDATE']")
                    If Not nodV Is Nothing Then
                        sDate = nodV.SelectSingleNode("child::*[name()='YEAR']").InnerText.Trim & nodV.SelectSingleNode("child::*[name()='MONTH']").InnerText.Trim & nodV.SelectSingleNode("child::*[name()='DAY']").InnerText.Trim
                        dDATE_Value = vb_Utils.StringToDate(sDate)
                    End If

                    'Betalingsreferanse
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='REFERENCENUMBER']")
                    If Not nodV Is Nothing Then
                        sREF_EndToEnd = nodInvoice.SelectSingleNode("child::*[name()='REFERENCENUMBER']").InnerText.Trim
                        ' For companies 50, 52, 53 and 97, a reference starting with "71" or "04"
                        ' gets "<" inserted after those two digits, so "71123456" becomes
                        ' "71<123456". With Option Compare Text these checks are plain digit
                        ' comparisons.
                        If (Left(sREF_EndToEnd, 2) = "71" Or Left(sREF_EndToEnd, 2) = "04") And (sI_Client = "50" Or sI_Client = "52" Or sI_Client = "53" Or sI_Client = "97") Then
                            sREF_EndToEnd = Left(sREF_EndToEnd, 2) & "<" & Mid(sREF_EndToEnd, 3)
                        End If
                        ' The truncation runs after the insertion, so a 25-character reference
                        ' that received "<" loses its last character.
                        sREF_EndToEnd = Left(sREF_EndToEnd, 25)
                    End If

                ElseIf oCargo.PayType = "GL" Then

                    sPayType = "GL"

                    'nodE/nodR I_Client
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='COMPANY']")
                    If Not nodV Is Nothing Then
                        sI_Client = nodV.Attributes.GetNamedItem("CODE").InnerText.Trim
                    End If

                    'Dato
                    'nodE/nodR C dat. på postering
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='POSTINGDATE']")
                    If Not nodV Is Nothing Then
                        sDate = nodV.SelectSingleNode("child::*[name()='YEAR']").InnerText.Trim & nodV.SelectSingleNode("child::*[name()='MONTH']").InnerText.Trim & nodV.SelectSingleNode("child::*[name()='DAY']").InnerText.Trim
                        dDate_Payment = vb_Utils.StringToDate(sDate)
                    End If

                    'nodE/nodR K eksternt bilagsnr
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='INVOICENUM']")
                    If Not nodV Is Nothing Then
                        oInvoice.InvoiceNo = nodInvoice.SelectSingleNode("child::*[name()='INVOICENUM']").InnerText.Trim
                    End If

                    sREF_Bank1 = nodInvoice.SelectSingleNode("child::*[name()='INVOICEEXTERNALURL']").InnerText.Trim


                    ' Account, amount, cost centre and comment are read from the row only when the
                    ' row node has at least one child. Otherwise those fields keep their earlier
                    ' values.
                    If Not nodRow Is Nothing And Not nodRow.FirstChild Is Nothing Then
                        'nodE/nodR A E_Account
                        sE_Account = nodRow.SelectSingleNode("child::*[name()='ACCOUNT']").InnerText.Trim
                        If Not nodRow.SelectSingleNode("child::*[name()='UNDERKONTO']").InnerText.Trim Is Nothing Then
                            If nodRow.SelectSingleNode("child::*[name()='UNDERKONTO']").InnerText.Trim <> "" Then
                                ' A non-empty sub-account is appended with a plus sign, so ACCOUNT
                                ' "4000" and UNDERKONTO "12" give "4000+12". Such a combined value
                                ' no longer matches the exact account strings in the prefix
                                ' overrides below.
                                sE_Account = sE_Account & "+" & nodRow.SelectSingleNode("child::*[name()='UNDERKONTO']").InnerText.Trim
                            End If
                        End If

                        'nodE/nodR N Sum betaling i hele kroner
                        nMON_InvoiceAmount = Val(nodRow.SelectSingleNode("child::*[name()='GROSSVALUE']").InnerText.Trim) * 100
                        nMON_TransferredAmount = nMON_InvoiceAmount

                        oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                        oInvoice.MON_TransferredAmount = nMON_InvoiceAmount

                        'nodE/nodR N underregnskap
                        If Not nodRow.SelectSingleNode("child::*[name()='UNDERREGNSKAP']") Is Nothing Then
                            sE_AccountSuffix = nodRow.SelectSingleNode("child::*[name()='UNDERREGNSKAP']").InnerText.Trim
                        End If

                        'nodE/nodR P prosjekt
                        sE_AccountPrefix = nodRow.SelectSingleNode("child::*[name()='COSTCENTRE']").InnerText.Trim

                        'nodE/nodR O egen avstemming..?
                        If Not nodRow.SelectSingleNode("child::*[name()='AVSTEMMING']") Is Nothing Then
                            sREF_Own = nodRow.SelectSingleNode("child::*[name()='AVSTEMMING']").InnerText.Trim
                            sREF_Own = Left(sREF_Own, 25)
                        End If

                        'nodE/nodR E Betalingsreferanse
                        sREF_EndToEnd = nodRow.SelectSingleNode("child::*[name()='COMMENT']").InnerText.Trim
                        ' Every semicolon in the comment becomes a comma, so "a;b" is stored as
                        ' "a,b" and the end-to-end reference contains no semicolons.
                        sREF_EndToEnd = Replace(sREF_EndToEnd, ";", ",")

                    End If

                    'nodE/nodR B B.valuta / konto-oppdragstakerens valuta
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='CURRENCY']")
                    If Not nodV Is Nothing Then
                        sMON_InvoiceCurrency = nodV.Attributes.GetNamedItem("CODE").InnerText.Trim
                    End If
                    If sMON_InvoiceCurrency = "" Then
                        sMON_InvoiceCurrency = "NOK"
                    End If

                    'VoucherNo
                    nodV = nodInvoice.SelectSingleNode("child::*[name()='VOUCHERNUM']")
                    If Not nodV Is Nothing Then
                        sVoucherNo = nodInvoice.SelectSingleNode("child::*[name()='VOUCHERNUM']").InnerText.Trim
                    End If

                    'VoucherNoType
                    If Not nodRow.SelectSingleNode("child::*[name()='URTYPE']") Is Nothing Then
                        ' URTYPE, PROJECT and TAXCODE are optional row children, and each one
                        ' overwrites its field only when present.
                        sVoucherType = nodRow.SelectSingleNode("child::*[name()='URTYPE']").InnerText.Trim
                    End If

                    If Not nodRow.SelectSingleNode("child::*[name()='PROJECT']") Is Nothing Then
                        sE_OrgNo = nodRow.SelectSingleNode("child::*[name()='PROJECT']").InnerText.Trim
                    End If

                    nodV = nodRow.SelectSingleNode("child::*[name()='TAXCODE']")
                    If Not nodV Is Nothing Then
                        sExtraD1 = nodRow.SelectSingleNode("child::*[name()='TAXCODE']").InnerText.Trim
                    End If

                Else
                    ' Any pay type other than "SU" or "GL" stops processing here. The catch block
                    ' below rethrows this as a PaymentException.
                    Throw New Exception("Function: ReadValrobexJDE_Basware_Payment" & vbCrLf & "Feil recordtype")
                End If

                ' CDbl converts the company code numerically, so "050" still matches Case 50,
                ' whereas the string-based Select Case blocks further down would not match it. An
                ' empty or non-numeric code makes CDbl throw, which ends the whole read.
                Select Case CDbl(sI_Client)

                    Case 50
                        Select Case sE_Account

                            'løsning etter at folk ikke har flyttet 40 til 50
                            Case "1711276"

                                ' Each supplier listed under account "1711276" for company 50 gets
                                ' a fixed prefix. Unlisted suppliers keep the prefix set earlier.
                                Select Case oCargo.E_Account

                                    Case "2043712"
                                        sE_AccountPrefix = "40-54530"

                                    Case "2033789"
                                        sE_AccountPrefix = "40-54530"

                                    Case "2048928"
                                        sE_AccountPrefix = "40-54530"

                                    Case "2041493"
                                        sE_AccountPrefix = "40-14262"

                                    Case "2032047"
                                        sE_AccountPrefix = "40-24000"

                                    Case "17688"
                                        sE_AccountPrefix = "40-14262"

                                    Case "15189"
                                        sE_AccountPrefix = "40-84002"

                                    Case "2050695"
                                        sE_AccountPrefix = "40-84010"

                                    Case "2042794"
                                        sE_AccountPrefix = "40-14262"

                                    Case "2034831"
                                        sE_AccountPrefix = "40-54530"

                                    Case "2048749"
                                        sE_AccountPrefix = "40-24000"

                                End Select


                        End Select

                End Select


                ' Company 10 has three separate override blocks, two of them for account "1711302"
                ' with different suppliers. Because no supplier appears twice, the order of these
                ' blocks does not change the result.
                Select Case CDbl(sI_Client)

                    Case 10
                        Select Case sE_Account

                            Case "1711302"

                                Select Case oCargo.E_Account

                                    Case "13899"
                                        sE_AccountPrefix = "10-57310"

                                    Case "2013249"
                                        sE_AccountPrefix = "10-57310"


                                End Select

                        End Select

                End Select

                Select Case CDbl(sI_Client)


                    Case 10

                        Select Case sE_Account
                            Case "1711357"

                                Select Case oCargo.E_Account
                                    Case "17737"
                                        sE_AccountPrefix = "10-57310"

                                    Case "2049602"
                                        sE_AccountPrefix = "10-20000"

                                End Select

                        End Select

                End Select


                Select Case CDbl(sI_Client)

                    Case 10
                        Select Case sE_Account

                            Case "1711302"

                                Select Case oCargo.E_Account
                                    Case "2044711"
                                        sE_AccountPrefix = "10-57310"

                                End Select

                        End Select

                End Select


                ' The account currency depends only on the short company code. Codes 19, 34 and 47
                ' give SEK, codes 50, 52, 53 and 97 give DKK, and every other code, including
                ' unknown ones, gives NOK.
                Select Case sI_Client
                    Case "10"
                        sMON_AccountCurrency = "NOK"
                    Case "11"
                        sMON_AccountCurrency = "NOK"
                    Case "19"
                        sMON_AccountCurrency = "SEK"
                    Case "24"
                        sMON_AccountCurrency = "NOK"
                    Case "26"
                        sMON_AccountCurrency = "NOK"
                    Case "34"
                        sMON_AccountCurrency = "SEK"
                    Case "47"
                        sMON_AccountCurrency = "SEK"
                    Case "50"
                        sMON_AccountCurrency = "DKK"
                    Case "52"
                        sMON_AccountCurrency = "DKK"
                    Case "51"
                        sMON_AccountCurrency = "NOK"
                    Case "53"
                        sMON_AccountCurrency = "DKK"
                    Case "70"
                        sMON_AccountCurrency = "NOK"
                    Case "72"
                        sMON_AccountCurrency = "NOK"
                    Case "73"
                        sMON_AccountCurrency = "NOK"
                    Case "74"
                        sMON_AccountCurrency = "NOK"
                    Case "75"
                        sMON_AccountCurrency = "NOK"
                    Case "78"
                        sMON_AccountCurrency = "NOK"
                    Case "80"
                        sMON_AccountCurrency = "NOK"
                    Case "82"
                        sMON_AccountCurrency = "NOK"
                    Case "84"
                        sMON_AccountCurrency = "NOK"
                    Case "85"
                        sMON_AccountCurrency = "NOK"
                    Case "90"
                        sMON_AccountCurrency = "NOK"
                    Case "91"
                        sMON_AccountCurrency = "NOK"
                    Case "92"
                        sMON_AccountCurrency = "NOK"
                    Case "93"
                        sMON_AccountCurrency = "NOK"
                    Case "97"
                        sMON_AccountCurrency = "DKK"
                    Case Else
                        sMON_AccountCurrency = "NOK"
                End Select

                'E_AccountCurrency

                If sMON_InvoiceCurrency = "" Then
                    sMON_InvoiceCurrency = sMON_AccountCurrency
                End If

                '-------------------------------------------------------------------------------------------------
                'Changing value for grouping payments on booking
                'The value for E_Account can not be one of the Currency codes.

                If sPayType = "SU" Then

                    ' On the "SU" path every listed company replaces the supplier account with the
                    ' same booking account, so payments group under it. A company code not listed
                    ' here keeps the supplier code read from the XML.
                    Select Case sI_Client
                        Case "10"
                            sE_Account = "2715100"
                        Case "11"
                            sE_Account = "2715100"
                        Case "19"
                            sE_Account = "2715100"
                        Case "24"
                            sE_Account = "2715100"
                        Case "26"
                            sE_Account = "2715100"
                        Case "34"
                            sE_Account = "2715100"
                        Case "47"
                            sE_Account = "2715100"
                        Case "50"
                            sE_Account = "2715100"
                        Case "51"
                            sE_Account = "2715100"
                        Case "52"
                            sE_Account = "2715100"
                        Case "53"
                            sE_Account = "2715100"
                        Case "70"
                            sE_Account = "2715100"
                        Case "72"
                            sE_Account = "2715100"
                        Case "73"
                            sE_Account = "2715100"
                        Case "74"
                            sE_Account = "2715100"
                        Case "75"
                            sE_Account = "2715100"
                        Case "78"
                            sE_Account = "2715100"
                        Case "80"
                            sE_Account = "2715100"
                        Case "82"
                            sE_Account = "2715100"
                        Case "84"
                            sE_Account = "2715100"
                        Case "85"
                            sE_Account = "2715100"
                        Case "90"
                            sE_Account = "2715100"
                        Case "91"
                            sE_Account = "2715100"
                        Case "92"
                            sE_Account = "2715100"
                        Case "93"
                            sE_Account = "2715100"
                        Case "97"
                            sE_Account = "2715100"
                    End Select

                End If

                ' This default must run before the mapping below. Otherwise the prefix would
                ' receive the long mapped code instead of the short one, for example "10" rather
                ' than "23980".
                If vb_Utils.EmptyString(sE_AccountPrefix) Then
                    sE_AccountPrefix = sI_Client
                End If


                ' The short company code is replaced by the longer code used from here on. Codes
                ' with no case here, such as 51, 72, 75 and 91, stay as read.
                Select Case sI_Client
                    Case "10"
                        sI_Client = "23980"
                    Case "11"
                        sI_Client = "29856"
                    Case "19"
                        sI_Client = "25116"
                    Case "24"
                        sI_Client = "25118"
                    Case "26"
                        sI_Client = "23982"
                    Case "34"
                        sI_Client = "24713"
                    Case "47"
                        sI_Client = "24718"
                    Case "50"
                        sI_Client = "24721"
                    Case "52"
                        sI_Client = "28983"
                    Case "53"
                        sI_Client = "38762"
                    Case "70"
                        sI_Client = "23966"
                    Case "73"
                        sI_Client = "23968"
                    Case "74"
                        sI_Client = "23969"
                    Case "78"
                        sI_Client = "23970"
                    Case "80"
                        sI_Client = "23971"
                    Case "82"
                        sI_Client = "23979"
                    Case "84"
                        sI_Client = "23972"
                    Case "85"
                        sI_Client = "23973"
                    Case "90"
                        sI_Client = "23974"
                    Case "92"
                        sI_Client = "23976"
                    Case "93"
                        sI_Client = "23977"
                    Case "97"
                        sI_Client = "25117"
                End Select

                ' CheckAccountNo runs only while a profile is in use. It receives the final own
                ' reference, and its result is stored in iFilenameOut_ID.
                If bProfileInUse Then
                    iFilenameOut_ID = CheckAccountNo("1", sREF_Own, oProfile, False)
                End If

                ' The loop body always runs exactly once, because this is the only way out apart
                ' from an exception.
                Exit Do
            Loop

        Catch exc As Exception

            If Not nodInvoice Is Nothing Then
                ' nodInvoice is passed ByVal, so clearing it here affects only this method's copy
                ' and not the caller's node.
                nodInvoice = Nothing
            End If

            ' Every failure, including the record-type error above, is wrapped with its original
            ' message and inner exception together with this payment and FilenameImported("").
            Throw New PaymentException(exc.Message, exc, Me, "", FilenameImported(""))

        End Try

        Return bx

    End Function

End Class
