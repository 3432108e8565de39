Option Strict Off
Option Explicit On

Imports valdeNia
Imports Microsoft.VisualBasic.Compatibility
Imports System.Text
Imports System.IO
Imports System.Linq
Imports System.Xml
Imports System.Data.SqlClient

Partial Module TreatDorvatra

    ''' <summary>
    ''' Handles payments on accounts whose SWIFT address has SE as country. Freetext-only invoices
    ''' either become a structured reference with paycode 601 or get their text cut per invoice.
    ''' Every account used must exist in the client setup.
    ''' </summary>
    Function TreatAlnetro_Payment(ByVal oBabelFiles As BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean
        Dim sOldKey As String = Nothing
        Dim bFoundClient As Boolean
        Dim sMyLocalAccount As String
        Dim sMySwiftCode As String = Nothing
        Dim sTmp As String
        Dim i As Integer
        Dim bKeepInvoice As Boolean
        Dim nPos As Integer
        Dim nLen As Integer
        Dim nStart As Integer
        Dim nEnd As Integer

        Try

            For Each oBabelFile In oBabelFiles
                oProfile = oBabelFile.VB_Profile
                For Each oBatch In oBabelFile.Batches

                    For Each oPayment In oBatch.Payments

                        ' The client setup is searched only when the account differs from the
                        ' previous payment's, so bFoundClient and sMySwiftCode carry over for a
                        ' run of payments on one account. An empty account on the very first
                        ' payment compares equal to the initial Nothing key, so no search runs and
                        ' the exception below is raised.
                        If sOldKey <> oPayment.I_Account Then

                            ' Find swiftcode for this account no;
                            sOldKey = oPayment.I_Account

                            bFoundClient = False
                            sMyLocalAccount = Nothing
                            For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                For Each oclient In oFilesetup.Clients
                                    For Each oaccount In oclient.Accounts
                                        If sOldKey = oaccount.Account Then
                                            sMySwiftCode = oaccount.SWIFTAddress
                                            bFoundClient = True
                                            Exit For
                                        End If
                                    Next oaccount
                                    If bFoundClient Then
                                        Exit For
                                    End If
                                Next oclient
                                If bFoundClient Then
                                    Exit For
                                End If
                            Next oFilesetup
                        End If

                        If Not bFoundClient Then
                            ' An account missing from all client setups aborts the whole run, not
                            ' just this payment.
                            Throw New System.Exception("TreatNorlevelBilglass - Kontonummer " & oPayment.I_Account & " ikke funnet i klientoppsettet" & vbCrLf & "Vennligst legg inn dette i klientoppsettet i PelnoVik." & vbCrLf & vbCrLf & "Program avbrytes!")
                        End If

                        ' Characters 5 and 6 of a BIC are the country code. PayTypeSetInImport is
                        ' cleared before IsPaymentDomestic is called and set again afterwards, so
                        ' for SE accounts it always ends up True. Other accounts are left as
                        ' imported. A missing SWIFT address gives an empty Mid and skips the
                        ' block.
                        If Mid(sMySwiftCode, 5, 2) = "SE" Then '' Always Swedish file
                            ' SE - do not report SE-lines as Domestic or international
                            oPayment.PayTypeSetInImport = False

                            ' if payment goes to Sweden:
                            ' ==========================
                            If IsPaymentDomestic(oPayment, sMySwiftCode, True, True, False, "") Then

                                ' Set once per payment. Any invoice without a Unique_Id whose
                                ' joined freetext fails either test sends the whole payment to the
                                ' freetext rewrite. Invoices that already have a Unique_Id are not
                                ' tested.
                                bKeepInvoice = True
                                For Each oInvoice In oPayment.Invoices
                                    If EmptyString(oInvoice.Unique_Id) Then
                                        sTmp = ""
                                        For Each oFreeText In oInvoice.Freetexts
                                            sTmp = sTmp & oFreeText.Text
                                        Next oFreeText
                                        ' The first 25 characters may hold only digits and blanks,
                                        ' and the first 5 must all be digits.
                                        If vbIsNumeric(Left(sTmp, 25), " 01234567890") Then
                                            If vbIsNumeric(Left(sTmp, 5), "0123456789") Then
                                                ' keep payment with Fritekst-KID
                                            Else
                                                bKeepInvoice = False
                                            End If
                                        Else
                                            bKeepInvoice = False
                                        End If
                                    End If
                                    If bKeepInvoice = False Then
                                        Exit For
                                    End If
                                Next oInvoice

                                If bKeepInvoice Then
                                    ' keep payment with Invoice-element containing first 25 characters of
                                    ' fritekst (up to 25 numbers or blanks)
                                    oPayment.PayCode = "601"
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreeText In oInvoice.Freetexts
                                            ' Only the first freetext line is used here, although
                                            ' the check above joined all lines. A first line of 10
                                            ' characters gives a 10-character Unique_Id. Existing
                                            ' Unique_Ids are overwritten, and an invoice without
                                            ' freetext keeps its own.
                                            oInvoice.Unique_Id = Trim(Left(oFreeText.Text, 25))
                                            Exit For
                                        Next oFreeText

                                    Next oInvoice
                                Else
                                    ' Move all fritext - lines to as many invoices as we have
                                    nPos = 0
                                    sTmp = ""
                                    For Each oInvoice In oPayment.Invoices
                                        nPos = nPos + 1
                                        nStart = 0
                                        nEnd = 0

                                        sTmp = ""
                                        For Each oFreeText In oInvoice.Freetexts
                                            sTmp = sTmp & oFreeText.Text
                                        Next oFreeText
                                        ' The first invoice keeps the text before "DATE:", and
                                        ' every later one keeps only the text between "INVOICE:"
                                        ' and "DATE:". Both searches ignore case. A missing marker
                                        ' stops the loop, leaving this and all later invoices
                                        ' unchanged.
                                        If nPos = 1 Then
                                            nStart = InStr(1, sTmp, "DATE:", CompareMethod.Text)
                                            If nStart > 0 Then
                                                ' cut everything after DATE
                                                sTmp = Left(sTmp, nStart - 1)
                                            Else
                                                ' No DATE, should not occurr
                                                Exit For
                                            End If
                                        Else
                                            ' get INVOICE -sum for every invoice
                                            nStart = InStr(1, sTmp, "INVOICE:", CompareMethod.Text)
                                            nEnd = InStr(1, sTmp, "DATE:", CompareMethod.Text)
                                            If nStart > 0 And nEnd > 0 Then
                                                ' The 8 skips the marker "INVOICE:" itself, so
                                                ' "INVOICE: 4711 DATE: x" yields "4711". DATE: must
                                                ' come after INVOICE:. Otherwise the length is
                                                ' negative, Mid raises, and the whole run aborts
                                                ' through the catch.
                                                sTmp = Trim(Mid(sTmp, nStart + 8, nEnd - (nStart + 8)))
                                            Else
                                                ' No INVOICE, should not occurr
                                                Exit For
                                            End If
                                        End If

                                        ' Several freetexts in this invoice. Cut them down to 1
                                        For i = oInvoice.Freetexts.Count To 1 Step -1
                                            oInvoice.Freetexts.Remove(i)
                                        Next i
                                        ' Add new fritext
                                        oFreeText = oInvoice.Freetexts.Add("")
                                        oFreeText.Text = sTmp
                                    Next oInvoice

                                End If

                            End If
                            ' always Swedish bankaccount - no need to set account as national
                            ' ----------------------------------------------------------------
                            oPayment.PayTypeSetInImport = True
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try


        Return True

    End Function
    Function TreatJalmelio(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean
        Dim bInvoicePresent As Boolean = True
        Try
            ' added 18.06.2018
            ' Use paycode 301 for payments where all invoices have a Unique_Id
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Reset per payment. A payment with no invoices stays True and also gets
                        ' paycode 301.
                        bInvoicePresent = True
                        For Each oInvoice In oPayment.Invoices
                            If EmptyString(oInvoice.Unique_Id) Then
                                bInvoicePresent = False
                            End If
                        Next oInvoice
                        If bInvoicePresent = True Then
                            ' change paycode for structured payments
                            oPayment.PayCode = "301"
                        End If
                        ' 19.09.2018
                        ' Remove } from address, added in name
                        If oPayment.E_Adr1.Contains("}") Then
                            ' Must run before E_Adr1 is cut on the next line. Text up to the first
                            ' "}" is appended to E_Name with no separator, so name "NORD" and
                            ' address "AS}Road 1" give "NORDAS" and "Road 1".
                            oPayment.E_Name = oPayment.E_Name & oPayment.E_Adr1.Substring(0, oPayment.E_Adr1.IndexOf("}"))
                            oPayment.E_Adr1 = oPayment.E_Adr1.Substring(oPayment.E_Adr1.IndexOf("}") + 1)
                        End If
                        ' 28.11.2019 replace ";" with ":" in REF_Own
                        oPayment.REF_Own = Replace(oPayment.REF_Own, ";", ":")
                    Next oPayment
                Next oBatch
            Next oBabelFile
            Return True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    Function TreatJalmelio_Return(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean

        Try
            ' added 16.05.2019
            ' REF_Own back to the text it had before export
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Reverses the ";" to ":" swap done in TreatJalmelio. A colon that was in
                        ' REF_Own before export also becomes ";" here, so the round trip restores
                        ' only texts that had no colon of their own.
                        oPayment.REF_Own = Replace(oPayment.REF_Own, ":", ";")
                    Next oPayment
                Next oBatch
            Next oBabelFile
            Return True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    Public Function Treat_WELRARIO_EQ(ByVal oBabelFiles As BabelFiles, ByVal oProfile As Profile) As Boolean

        Dim bWriteTofile As Boolean = True
        Dim sNewMergeCriteria As String

        Try
            For Each oBabelFile In oBabelFiles
                ' 27.01.2016
                ' Inserted for EQ in Denmark
                If oBabelFile.BankByCode = BabelFiles.Bank.Miderel_DK_BANKGIRO_GIROARBETSFORMIDLING_GENERAL_DK Then

                    ' Merge creditnotes and invoices
                    ' Create a unique MergeCriteria on the payments
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Note: all possible creditnotes and invoices must be grouped togehter
                            ' We must take into considderations different currency. 
                            ' Invoices with different dates may be in the same file. 
                            ' And it also seems like the import of invoices/creditnotes may have different Ibatchnumbers
                            sNewMergeCriteria = ""
                            ' Payments merge only when bank account, currency, receiver account,
                            ' name, org number, batch position and payment date all agree. The
                            ' batch index keeps merges inside one batch. The fields are joined
                            ' without separators.
                            sNewMergeCriteria = oPayment.I_Account
                            sNewMergeCriteria = sNewMergeCriteria & oPayment.MON_InvoiceCurrency
                            sNewMergeCriteria = sNewMergeCriteria & oPayment.E_Account
                            sNewMergeCriteria = sNewMergeCriteria & oPayment.E_Name
                            sNewMergeCriteria = sNewMergeCriteria & oPayment.e_OrgNo
                            sNewMergeCriteria = sNewMergeCriteria & oBatch.Index.ToString
                            sNewMergeCriteria = sNewMergeCriteria & Chr(34) & "/d" & oPayment.DATE_Payment
                            oPayment.MergeCriteria = sNewMergeCriteria
                            oPayment.MATCH_DifferenceExact = True
                        Next
                    Next
                    ' Must run after every payment has its criteria. The criteria are cleared
                    ' afterwards so later merge steps do not reuse them. Files from any other bank
                    ' are left untouched.
                    oBabelFile.Visma_MergeCreditNotes()
                    ' Finished mergind invoices/creditnotes;
                    ' ======================================
                    ' And set MergeCriteria blank to open up for other ways to merge 
                    ' (should not be needed since we have removed memopost creditnotes from the collection?
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            oPayment.MergeCriteria = ""
                        Next
                    Next
                End If
            Next

            Return True

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    Function TreatTelnofen_UndoMatchedOnMalgruppe(ByRef oBabelFiles As BabelFiles) As Boolean
        Dim bDeleteInvoice As Boolean = True
        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' 06.04.2021
                        ' 'Ikke matchet' i utredningen. 
                        ' Disse postene er ikke riktige i utredningen og det oppstår da differanse på diverse kontoer. 
                        ' Vi ønsker derfor å endre denne matching slik at disse postene ikke skal være inkludert i matchingen i stedet for Klientpost.
                        ' Endring skal kun gjelde for Nets_EDI_Miderel. 
                        bDeleteInvoice = True
                        ' A payment is undone only if every final-matched invoice has MATCH_ID
                        ' equal to ExtraD3 and an empty CustomerNo. Invoices that are not final
                        ' are ignored, so a payment with no final invoice is undone too.
                        For Each oInvoice In oPayment.Invoices
                            If oInvoice.MATCH_Final Then
                                '07.04.2021 - Combination of VACENERIC (malgruppe and individuell) and payments directly to 1920 can exist in the same file. Do NOT undomatch these
                                ' oInvoice.CustomerNo may not be empty
                                If oInvoice.MATCH_ID = oPayment.ExtraD3 Then
                                    ' 07.04.2021 Test of VACENERIC (both individuell and malgruppe)
                                    If EmptyString(oInvoice.CustomerNo) Then
                                        ' Invoice without CustomerNo. Must be payment to 1920. Do NOT undomatch from VACENERIC
                                    Else
                                        ' CustomerNo presnet, Payment goes to kunde. Not to be undomatched
                                        bDeleteInvoice = False
                                        Exit For
                                    End If
                                Else
                                    ' MATChID <> VacenericID
                                    ' 07.04.2021 - Keep with also payments not belonging to Vacenteric (maybe never happens?)
                                    bDeleteInvoice = False
                                    Exit For
                                End If
                            End If
                        Next oInvoice

                        If bDeleteInvoice Then
                            oPayment.MATCH_Reset()
                            oPayment.MATCH_Undo()
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_Final Then
                                    oInvoice.MATCH_Matched = False
                                End If
                            Next oInvoice
                        Else
                            'Ikke matchet' i utredningen. dvs no action, dump it !
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception
            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If
        End Try

        Return True

    End Function
    Public Function TreatVismaCollectors_Inkasso(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef iERPArrayIndex As Integer, ByRef sSpecial As String) As Boolean

        Dim iCount As Integer
        Dim iCount2 As Integer
        Dim sTmpInkasso As String = String.Empty

        Dim aTmpArray() As String = Nothing
        Dim iStart As Integer = -1
        Dim iEnd As Integer = -1
        Dim iSpecialPos As Integer = 0
        Dim iSpecialPos2 As Integer = 0
        Dim bDeleteInvoice As Boolean = False
        Dim bDeleteAll As Boolean = True 'Until proven False :-)

        Try

            ' 29.06.2020 - Changed code to read ERP-path
            ' Assume ERP-structure with
            ' Databasename, now vacenerinkasso.d
            ' 11 = Filepath for this DB, like VISMAC_INKASSO
            Dim sDBname As String

            ' 26.10.2020
            Dim aERPInfo(,,) As String
            Dim iTmpErp As Integer = 1
            Dim iTypeERP As Short = 3

            ' As read here, the array is indexed by ERP index, field and database number. Field 0
            ' holds the database name, field 1 its type and field 2 its special. Database numbers
            ' start at 1.
            aERPInfo = GetERPDBInfo(iTmpErp, iTypeERP, -1)

            Dim iMaxERPCount As Integer = UBound(aERPInfo, 3)
            ' If several databases have type 11 and special VISMAC_INKASSO, the last one wins.
            ' With no match, sDBname stays empty and the function returns True without changing
            ' anything.
            For iCount = 1 To iMaxERPCount 'First database specified for ERP is 1, not 0
                If Len(aERPInfo(iERPArrayIndex, 0, iCount)) > 0 Then
                    Select Case aERPInfo(iERPArrayIndex, 1, iCount)
                        Case "11"
                            If aERPInfo(iERPArrayIndex, 2, iCount) = "VISMAC_INKASSO" Then
                                sDBname = aERPInfo(iERPArrayIndex, 0, iCount)
                            End If
                    End Select
                End If
            Next iCount

            ' End 26.10.2020

            If EmptyString(sDBname) Then
                ' do nothing
            Else

                ' populate a string array with active client_no (kundenummer)
                '------------------------------------------------------
                sTmpInkasso = sDBname

                ' The active client numbers are the text between the first two "%" signs, so
                ' "inkasso%100, 200%" gives "100, 200". Without a pair of "%" signs, the whole
                ' name is split instead.
                iStart = sTmpInkasso.IndexOf("%")
                iEnd = sTmpInkasso.IndexOf("%", iStart + 1)

                If iStart > -1 And iEnd > 0 Then
                    sTmpInkasso = sDBname.Substring(iStart + 1, iEnd - iStart - 1)
                End If

                ' Comma count plus one, so always at least 1. "100, 200" gives 2 entries, "100"
                ' and "200" after Trim. An empty list gives one empty entry.
                iSpecialPos = sTmpInkasso.Length - Replace(sTmpInkasso, ",", "").Length + 1

                If iSpecialPos > -1 Then
                    ReDim aTmpArray(iSpecialPos - 1)
                    For iCount = 0 To iSpecialPos - 1
                        aTmpArray(iCount) = xDelim(sTmpInkasso, ",", iCount + 1, "", "", "").Trim
                    Next iCount

                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                bDeleteInvoice = False
                                bDeleteAll = True

                                ' Visma collectors changed his mind 05.04.2018
                                ' Delete only the main client;
                                ' for each invoice, (since we dont have access SaleTableLog, do it in two loops)
                                For iCount2 = oPayment.Invoices.Count To 1 Step -1
                                    oInvoice = oPayment.Invoices(iCount2)

                                    If oInvoice.MATCH_Final Then
                                        If oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomerIDAndInvoiceNo Then
                                            ' MATCHED ON KID AND invoicenumber
                                            If oInvoice.MyField = "7" Or oInvoice.MyField = "8" Then
                                                ' Unpaid, Paid
                                                ' Only delete invoices imported from activeclients (invoicestatus at import) in special "VISMAC_INKASSO"
                                                If Array.IndexOf(aTmpArray, oPayment.VB_ClientNo) > -1 Then
                                                    ' The client is active, OK for deleting
                                                    bDeleteInvoice = True
                                                    ' Original invoices are kept and only blanked. All
                                                    ' other invoices that reach this point are removed.
                                                    If oInvoice.MATCH_Original Then
                                                        ' Blank the InvoiceData
                                                        ' Cheat not to delete invoices imported from VB
                                                        oInvoice.MATCH_ID = String.Empty
                                                        oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.None
                                                        If oInvoice.MATCH_Original = False Then
                                                            oInvoice.InvoiceNo = String.Empty
                                                        End If
                                                        oInvoice.CustomerNo = String.Empty
                                                        oInvoice.MyField = String.Empty
                                                        oInvoice.MATCH_ClientNo = ""
                                                    Else
                                                        ' For all other use Remove
                                                        oPayment.Invoices.Remove(iCount2)
                                                    End If
                                                Else
                                                    ' The main client is not in the ERP-linkup in Special VISMAC_INKASSO
                                                    bDeleteAll = False
                                                End If
                                            Else
                                                ' Not paid and Not unpaid, we keep the payments
                                                bDeleteAll = False
                                            End If
                                        Else
                                            ' Not invoicenumber/KID
                                            bDeleteAll = False
                                        End If
                                    Else
                                        ' not final

                                        bDeleteAll = False
                                    End If
                                Next

                                ' bDeleteAll survives only if every invoice was final, matched on
                                ' customer ID and invoice number, had MyField 7 or 8 and an active
                                ' client. In that case the whole payment is unmatched. Otherwise a
                                ' payment with at least one handled invoice is marked as partly
                                ' matched by user. A payment with no handled invoice is left
                                ' untouched.
                                If bDeleteInvoice Then
                                    ' Paid invoices with client not active at importdate, not deleted. Inspect one by one
                                    If bDeleteAll Then
                                        ' Remove displayed reasoncode on payment, and set it back to unmatched
                                        oPayment.MATCH_Reset()
                                        oPayment.MATCH_Undo()
                                    Else
                                        oPayment.MATCH_Matched = BabelFiles.MatchStatus.PartlyMatchedByUser
                                    End If
                                End If

                            Next oPayment
                        Next oBatch
                    Next oBabelFile
                End If

            End If

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return True

    End Function
    Public Function TreatFrankIxviraReturn(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal oProfile As valdeNia.Profile) As Boolean

        Dim bDoNothing As Boolean = True

        Try
            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' 18.08.2021 - ExchangeRates as 'normal' on return.
                        'SEK	    3.0557788624	    0.0227150944
                        'NOK	                        7.7596270559
                        'DKK	    2.0456651626	    0.0152049028
                        'EUR	    0.1484813952	    0.1104537177
                        'CHF	    0.1642099011	    0.1221132295
                        'USD	    0.1680571765	    0.1250000000
                        'ISK	    1.0815872211	    0.0080440368
                        'GBP	    0.1265631884	    0.0941400569
                        'JPY	   20.7569953821	    0.1543765938

                        'It is primarily the last which we use when exporting to foreign currencies, ie 1 in our currency to 1/blank in foreign.
                        'When converting back you should use ExchangeRates from the other table and multiply with 100 for the following currencies DKK, SEK, JPY and CHF.

                        'NOK	    no change (ie. everything that stands alone).

                        If oPayment.MON_AccountExchRate > 0 Then
                            ' Only these four currencies are scaled by 100, so SEK 0.0227150944
                            ' becomes 2.27150944. Rates of zero or below are left alone, and
                            ' MON_LocalExchRate is then not set. Running this twice on the same
                            ' payments scales twice.
                            If oPayment.MON_InvoiceCurrency = "DKK" Or oPayment.MON_InvoiceCurrency = "SEK" Or oPayment.MON_InvoiceCurrency = "JPY" Or oPayment.MON_InvoiceCurrency = "CHF" Then
                                oPayment.MON_AccountExchRate = oPayment.MON_AccountExchRate * 100
                            End If
                            ' Copied after the scaling, so both rates end up equal.
                            oPayment.MON_LocalExchRate = oPayment.MON_AccountExchRate
                        End If

                    Next oPayment
                Next oBatch
            Next oBabelFile

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        Return True

    End Function
    Public Function SplitCamt_054() As Boolean

        ' 17.08.2021
        ' Split one camt.054 into several files, one for each account
        Dim sPath As String = "C:\Slett\Slett\JALMELIO_Pelnovik_camt054_R2 NOKUSD.xml"
        Dim aAccountNumbers() As String
        Dim sAccount As String
        Dim xDoc As XmlDocument
        Dim xNewDoc As XmlDocument
        Dim nsMgr As XmlNamespaceManager
        Dim xRoot As XmlNode
        Dim xNodes As XmlNodeList
        Dim xNode As XmlNode
        Dim xDELnode As XmlNode
        Dim i As Integer = 1
        Dim bKeep As Boolean

        Try

            ReDim aAccountNumbers(2)
            aAccountNumbers(0) = "97501510142"
            aAccountNumbers(1) = "TULL"
            aAccountNumbers(2) = "97501510126"


            sPath = "C:\Slett\Valrobex\20150326\ZZ_GF_NO_payment.15032516322265.xml"

            xDoc = New XmlDocument
            ' loop through accounts
            For i = 0 To aAccountNumbers.GetUpperBound(0)
                bKeep = False
                ' Keep a copy of the original
                xNewDoc = New XmlDocument
                ' The source file is reloaded for every account, because the removals below are
                ' made in this copy and would otherwise carry over to the next account.
                xNewDoc.Load(sPath)

                ' Create namespace manager
                nsMgr = New XmlNamespaceManager(xNewDoc.NameTable)
                ' Binds the prefix ISO to whatever namespace the root element has, so the XPath
                ' works for any camt version that keeps these element names.
                nsMgr.AddNamespace("ISO", xNewDoc.DocumentElement.NamespaceURI)

                xRoot = xNewDoc.DocumentElement

                xNodes = xNewDoc.SelectNodes("/ISO:Document/ISO:BkToCstmrDbtCdtNtfctn/ISO:Ntfctn", nsMgr)

                ' loop through all ntfctn nodes
                ' All nodes with our accountnumber shall be kept,
                ' Other nodes shall be deleted
                For Each xNode In xNodes
                    ' Only Othr/Id is read, and the match is an exact string compare. An account
                    ' given as IBAN or written with spaces is not matched, and its Ntfctn is
                    ' removed.
                    sAccount = GetInnerText(xNode, "ISO:Acct/ISO:Id/ISO:Othr/ISO:Id", nsMgr)
                    If sAccount = aAccountNumbers(i) Then
                        bKeep = True
                    Else
                        xDELnode = xNode.ParentNode.RemoveChild(xNode)
                    End If
                Next

                ' A file is written only if at least one Ntfctn matched. An existing file with
                ' that name is overwritten.
                If bKeep Then
                    ' Save file for this account
                    xNewDoc.Save("C:\Slett\Slett\" & aAccountNumbers(i) & ".xml")
                End If

                xNewDoc = Nothing

                ' do next account

            Next i

        Catch ex As Exception

            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try

    End Function
    Friend Function getSakerForPelnovik(ByVal sSearchString As String, ByVal sAppserverConnectionString As String) As Integer
        Dim iSaknr As Integer = 0

        ' The stage code is put in front of the message to show which step failed: "0" means the
        ' connection could not be opened, and "300" means the procedure call failed. There is no
        ' separator, so a failed call reads "300" followed directly by the message.
        Dim sErrorstring As String = "0"
        Try
            Using oConnection As New Global.Progress.Open4GL.Proxy.Connection(sAppserverConnectionString, "", "", "")

                ' 1 = Session-free
                oConnection.SessionModel = 1

                sErrorstring = "100"
                Using oOpen4GL As New Global.Progress.Open4GL.Proxy.OpenAppObject(oConnection, "")

                    ' Two parameters for pelnovikpro_get.p: index 0 is the search text in, and
                    ' index 1 is the case number out.
                    Dim oparamArray As New Global.Progress.Open4GL.Proxy.ParamArray(2)


                    sErrorstring = "200"
                    ' Set inputparameter(s)
                    oparamArray.AddCharacter(0, sSearchString, Global.Progress.Open4GL.Proxy.ParamArrayMode.INPUT)
                    oparamArray.AddInteger(1, iSaknr, Global.Progress.Open4GL.Proxy.ParamArrayMode.OUTPUT) ' OUtputparameter  

                    sErrorstring = "300"
                    oOpen4GL.RunProc("pelnovikpro_get.p", oparamArray)

                    sErrorstring = "400"
                    ' Get outputparameter
                    iSaknr = System.Convert.ToInt32(oparamArray.GetOutputParameter(1))
                    sErrorstring = "500"

                End Using

                ' Runs after the app object is disposed. On an exception this line is skipped, but
                ' the Using blocks still dispose both objects.
                oConnection.ReleaseConnection()

            End Using

        Catch ex As Exception
            Throw New Exception("Function: getSakerForPelnoVik" & vbCrLf & sErrorstring & ex.Message)

        End Try
        Return iSaknr

    End Function
End Module
