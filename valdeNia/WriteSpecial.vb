' Appends text lines for selected payments from a set of imported bank files to one output file,
' in a layout picked by each file's Special code. Option Compare Text makes every = comparison of
' strings here case-insensitive, so the Special checks match whatever their casing. Selection
' repeats one test at three levels: skip OCR payments, require the format ID, and under multi-file
' output also require the receiving account and own reference. It is applied first per file, then
' per batch, then per payment. For TELNOFEN, KN and PRIRARA the profile supplies a GL account and
' a no-match account, and a line is written per final, non-zero invoice; other codes get one line
' per payment, and every selected payment is marked exported.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Partial Module WriteSpecial
    ''' <summary>
    ''' Inside WriteGARRALIXEkstern this field is hidden by a local nCounter, so the batch numbering
    ''' there neither reads nor changes it.
    ''' </summary>
    Dim nCounter As Double
    Dim iType40 As Integer
    Dim iType30 As Integer


    ''' <summary>
    ''' Returns True only when the whole run finishes; any failure leaves through the Catch as an
    ''' exception rather than as False. With bMultiFiles set, a payment must also have I_Account
    ''' equal to sI_Account and REF_Own equal to sOwnRef; without it the format ID alone decides.
    ''' </summary>
    Function WriteGARRALIXEkstern(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
        ' HIGLY CUSTUMIZED

        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim bx As Double
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        Dim bExportoBatch As Boolean
        Dim bExportDetail As Boolean
        Dim bFirstDetailInBatch As Boolean
        Dim sName As String
        Dim sAdr1 As String
        Dim sAdr2 As String
        Dim sZip As String
        Dim dDate As Date
        Dim nAmount As Double
        Dim sREF_Bank1 As String
        Dim sREF_Bank4 As String
        Dim sREF_Own As String
        Dim bExtractBirthno As Boolean
        Dim sLongText As String
        Dim sText As String
        Dim oFreetext As Freetext
        Dim oClient As Client
        Dim oaccount As Account
        Dim oFilesetup As FileSetup
        Dim sTempBirthno As String
        Dim nAktoNo As Double
        Dim bFound As Boolean
        ' Counts batches that pass the batch test across all files; the non-profile branch writes
        ' it into references built from *90000000.
        Dim nCounter As Long
        Dim iFreetextCount As Integer
        Dim sOldAccount As String
        Dim bx_Long As Int64 ' January 2018

        ' Tror dette er til INTER INDÅ:
        Dim sAccount_Interim As String
        Dim sREF_Bank3 As String
        Dim sREF_Own2 As String ' 06.04.2017 added

        Try

            ' Sorting happens only when the first file is KN, but then every file is sorted by
            ' receiving account, payment date and invoice amount, so payments on one account come
            ' together and the profile lookup below runs once per group.
            If oBabelFiles.Count > 0 AndAlso UCase(oBabelFiles.Item(1).Special) = "KN" Then

                ' XNET 03.09.2012 - sort
                ' Sort on I_Account, Date_Payment, Amount

                For Each oBabel In oBabelFiles
                    oBabel.SortCriteria1 = "VB_I_Account"
                    oBabel.SortCriteria2 = "DATE_Payment"
                    oBabel.SortCriteria3 = "MON_INVOICEAMOUNT"
                    oBabel.SortPayment(False)
                Next
            End If

            bExtractBirthno = False
            ' sOldAccount holds the last account found in the profile and is set only on a hit, so
            ' sAccount_Interim and sTempBirthno carry over between payments until a new account is
            ' looked up.
            sOldAccount = vbNullString ' XNET 05.09.2012
            sAccount_Interim = vbNullString

            bFound = False
            nCounter = 0
            ' Despite its name this flag is never cleared in this function, so it records whether
            ' any invoice in the whole run lacked an invoice number or MyField; it is checked only
            ' after all files are written.
            bFirstDetailInBatch = False
            ' Opens for appending and creates the file if missing, in ASCII (TristateFalse);
            ' existing content is kept, so repeated calls add to the same file.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)


            ' bExportoBabel is reset per file; the scan stops at the first payment that passes the
            ' test, so one such payment is enough to process the file's batches.
            For Each oBabel In oBabelFiles

                ' 16.03.2016
                bExportoBabel = False
                ' Earlier check was made here if OCR-payments giving error

                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        ' OCR payments are never exported here; the empty Then branch just skips
                        ' them.
                        If IsOCR(oPayment.PayCode) Then
                        Else
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportoBabel = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If

                Next oBatch

                If bExportoBabel Then

                    For Each oBatch In oBabel.Batches

                        ' The same test per batch, so batches without a qualifying payment are
                        ' skipped and do not advance nCounter.
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments
                            If IsOCR(oPayment.PayCode) Then
                            Else
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportoBatch = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoBatch = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bExportoBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportoBatch Then
                            ' Example: the third qualifying batch of the run makes nCounter 3,
                            ' which the *90000000 branch below puts at the end of its reference.
                            nCounter = nCounter + 1

                            For Each oPayment In oBatch.Payments
                                ' Third use of the test, now per payment; only payments passing it
                                ' are written and marked exported.
                                bExportDetail = False
                                'Velg bare de som skal med i denne masken
                                If IsOCR(oPayment.PayCode) Then
                                Else
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If Not bMultiFiles Then
                                            bExportDetail = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If oPayment.REF_Own = sOwnRef Then
                                                    bExportDetail = True
                                                End If
                                            End If
                                        End If

                                    End If
                                End If

                                If bExportDetail Then
                                    'Write a linetype 30
                                    If UCase(oBabel.Special) = "TELNOFEN" Or UCase(oBabel.Special) = "KN" Or UCase(oBabel.Special) = "PRIRARA" Then
                                        ' The profile search is skipped while consecutive payments
                                        ' share the account last found, and payments without a
                                        ' profile keep the GL and no-match values set earlier.
                                        If oPayment.I_Account <> sOldAccount Then
                                            ' 14.07.2014 - added next If
                                            If oPayment.VB_ProfileInUse Then
                                                ' XNET 01.12.2011
                                                ' Must find GLAccount from Profile
                                                bFound = False
                                                ' Walks FileSetups, Clients and Accounts comparing
                                                ' trimmed account numbers; on a hit the chain of
                                                ' Exit For statements leaves oClient on the matching
                                                ' client, which the GetNoMatchAccount call needs.
                                                For Each oFilesetup In oBabel.VB_Profile.FileSetups
                                                    For Each oClient In oFilesetup.Clients
                                                        For Each oaccount In oClient.Accounts
                                                            ' XNET 12.01.2012 added next If  and end if
                                                            If Trim(oPayment.I_Account) = Trim(oaccount.Account) Then
                                                                sAccount_Interim = Trim(oaccount.GLAccount) ' XNET 12.01.2012
                                                                sOldAccount = oPayment.I_Account ' XNET 05.09.2012
                                                                bFound = True
                                                                Exit For
                                                            End If
                                                        Next
                                                        If bFound Then
                                                            Exit For
                                                        End If
                                                    Next
                                                    If bFound Then
                                                        Exit For
                                                    End If
                                                Next oFilesetup

                                                If bFound Then
                                                    ' The profile's company and the found client's ID
                                                    ' select the no-match account, kept in sTempBirthno
                                                    ' and passed on with each transaction line.
                                                    sTempBirthno = GetNoMatchAccount(oBabel.VB_Profile.Company_ID, oClient.Client_ID)
                                                Else
                                                    ' Raising here jumps to the Catch, so the run stops
                                                    ' and the error comes back as a PaymentException
                                                    ' carrying this payment.
                                                    Err.Raise(12003, "WritePelnoVik_InnbetalingsFile", LRS(12003, oPayment.I_Account))
                                                End If
                                            End If
                                        End If

                                    End If

                                    sName = oPayment.E_Name
                                    sAdr1 = vbNullString
                                    sAdr2 = vbNullString
                                    ' A lone dash is cleared on the payment object itself, so
                                    ' later users of the payment also see an empty second address
                                    ' line.
                                    If Trim(oPayment.E_Adr2) = "-" Then
                                        oPayment.E_Adr2 = vbNullString
                                    End If
                                    ' With only one address line it is shifted into sAdr2 and
                                    ' sAdr1 stays empty; with two lines both are kept in order.
                                    If Len(Trim(oPayment.E_Adr2)) = 0 Then
                                        sAdr2 = oPayment.E_Adr1
                                    Else
                                        sAdr1 = oPayment.E_Adr1
                                        sAdr2 = oPayment.E_Adr2
                                    End If
                                    sZip = oPayment.E_Zip
                                    ' The transferred amount of the payment is passed for every
                                    ' line written for it, including when it has several final
                                    ' invoices.
                                    nAmount = oPayment.MON_TransferredAmount
                                    If UCase(oBabel.Special) = "TELNOFEN" Or UCase(oBabel.Special) = "KN" Or UCase(oBabel.Special) = "PRIRARA" Then
                                        dDate = StringToDate(oPayment.DATE_Payment) 'Fra profil må vi ha Let, ikke Lbet
                                        ' The reference comes from the batch, so every payment in
                                        ' one batch shares it.
                                        sREF_Own = Trim(oBatch.REF_Bank)

                                        'Legger KUN 1 0 i fod hvis en av følgende mulr er sann
                                        '-Registrering med avvik
                                        '-En postering

                                        ' 02.09.2013 - Changed next few lines
                                        ' REF_Own now equals REF_Bank
                                        ' NB: KN, with Bankgiro, will export REF_Own (*-number in order to use ImportClient)
                                        '     Even if voucher-numbers are not unique in both types of Bankgiro.

                                        ' XNET 24.07.2015 - added support for KN

                                        For bx_Long = 1 To Len(sREF_Own)
                                            ' Strips leading asterisks one per pass, at most Len
                                            ' passes; for example **12345 loses one asterisk in
                                            ' each of the first two passes and the third pass
                                            ' exits.
                                            If Left(sREF_Own, 1) = "*" Then
                                                sREF_Own = Mid(sREF_Own, 2)
                                            Else
                                                Exit For
                                            End If
                                        Next bx_Long


                                        ' Both branches add the same padded reference; they differ
                                        ' in sREF_Bank1, which takes the batch reference when the
                                        ' batch holds exactly one payment and that payment has a
                                        ' bank reference, and the payment's own REF_Bank1
                                        ' otherwise.
                                        If oBatch.Payments.Count = 1 And Not EmptyString(oPayment.REF_Bank1) Then
                                            '18.09.2019- new logic justifies left, not right
                                            sLine = sLine & PadLeft(sREF_Own, 15, " ")
                                            sREF_Bank1 = oBatch.REF_Bank
                                        Else
                                            '18.09.2019- new logic justifies left, not right
                                            sLine = sLine & PadLeft(sREF_Own, 15, " ")
                                            sREF_Bank1 = oPayment.REF_Bank1
                                        End If

                                        sREF_Bank4 = oPayment.REF_Bank2
                                    Else

                                        dDate = StringToDate(oPayment.DATE_Payment) 'Fra profil må vi ha Let, ikke Lbet
                                        ' Asterisks become zeros, and for *90000000 the tail is
                                        ' then overwritten by the batch counter: nCounter 12 turns
                                        ' 090000000 into 090000012, keeping nine characters.
                                        If Trim(oBatch.REF_Bank) = "*90000000" Then
                                            sREF_Own = Replace(oBatch.REF_Bank, "*", "0")
                                            sREF_Own = Left(sREF_Own, Len(sREF_Own) - Len(Trim(Str(nCounter)))) & Trim(Str(nCounter))
                                        Else
                                            sREF_Own = Replace(oBatch.REF_Bank, "*", "0")
                                        End If
                                        sREF_Bank1 = oPayment.REF_Bank1
                                        sREF_Bank4 = oPayment.REF_Bank2

                                    End If

                                    sText = vbNullString
                                    ' For the three special codes the text is at most two
                                    ' freetexts with a qualifier below 3, taken from originally
                                    ' matched invoices, followed by a dash and the payer name.
                                    If UCase(oBabel.Special) = "TELNOFEN" Or UCase(oBabel.Special) = "KN" Or UCase(oBabel.Special) = "PRIRARA" Then
                                        'Find freetext in invoice
                                        iFreetextCount = 0
                                        sText = vbNullString
                                        For Each oInvoice In oPayment.Invoices
                                            If oInvoice.MATCH_Original Then
                                                For Each oFreetext In oInvoice.Freetexts
                                                    If oFreetext.Qualifier < 3 Then
                                                        iFreetextCount = iFreetextCount + 1
                                                        If iFreetextCount = 1 Then
                                                            sText = RTrim(oFreetext.Text)
                                                        ElseIf iFreetextCount = 2 Then
                                                            sText = sText & " " & RTrim(oFreetext.Text)
                                                        Else
                                                            ' Exit For leaves only the freetext loop; later
                                                            ' invoices still enter it but stop at their first
                                                            ' qualifying text, so a third text is never added.
                                                            Exit For
                                                        End If
                                                    End If
                                                Next oFreetext
                                            End If

                                        Next oInvoice
                                        sText = sText & " - " & Trim(oPayment.E_Name)


                                        ' Målgruppe, M1, M2, M3 skal kun legges inn en gang pr batch
                                        ' XNET 05.09.2012 added this segment

                                        For Each oInvoice In oPayment.Invoices
                                            ' test if invoice is added referenceno to target group 999,
                                            '  if so flag this batch for M1, M2, M3, and NettoNetto (mer i hver)
                                            If Not bFirstDetailInBatch Then
                                                ' An invoice not matched on GL that has an empty
                                                ' invoice number, or a number but an empty MyField,
                                                ' sets the flag behind the target group warning.
                                                If Not oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                    If EmptyString(oInvoice.InvoiceNo) Then
                                                        bFirstDetailInBatch = True
                                                    ElseIf EmptyString(oInvoice.MyField) Then
                                                        bFirstDetailInBatch = True
                                                    End If
                                                End If
                                            End If

                                        Next oInvoice

                                    Else
                                        ' Other codes join every freetext of every invoice with
                                        ' single spaces; Mid then drops the space added before the
                                        ' first text.
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreetext In oInvoice.Freetexts
                                                sText = sText & " " & Trim(oFreetext.Text)
                                            Next oFreetext

                                        Next oInvoice

                                        sText = Mid(sText, 2) ' Remove first blank

                                    End If

                                    If UCase(oBabel.Special) = "BRISAVEL" Or UCase(oBabel.Special) = "PRIRARA" Then ' 09.03.2020
                                        oPayment.StatusSplittedFreetext = 0 ' 01.06.2020 - changed in order to force false when swapping back and forth
                                        sLongText = ExtractBirthNumber(oPayment)
                                        ' For PRIRARA the number is stored as the payer's
                                        ' organisation number. For BRISAVEL it replaces the first
                                        ' address line.
                                        If Len(sLongText) > 0 Then 'NB! For PRIRARA: Orgno
                                            If UCase(oBabel.Special) = "PRIRARA" Then ' 09.03.2020
                                                oPayment.e_OrgNo = sLongText
                                            Else
                                                sAdr1 = sLongText
                                            End If
                                        End If
                                    End If

                                    'Here we test if also first invoice can be received.
                                    If oBabel.Special = "TELNOFEN" Or oBabel.Special = "KN" Or UCase(oBabel.Special) = "PRIRARA" Then
                                        ' One line is written per invoice that is final and has a
                                        ' non-zero amount, so a payment can give several lines or
                                        ' none; references go through TransformDnBNORReference
                                        ' first. The TELNOFEN and KN tests just above lack UCase
                                        ' but stay case-insensitive under Option Compare Text.
                                        For Each oInvoice In oPayment.Invoices
                                            ' XokNET 24.04.2019
                                            ' Added to avoid final amount of 0,00
                                            If oInvoice.MATCH_Final Then
                                                If Not oInvoice.MON_InvoiceAmount = 0 Then
                                                    ' The parentheses around sAccount_Interim and
                                                    ' sTempBirthno pass copies, so even a ByRef
                                                    ' parameter cannot change the values kept for the
                                                    ' next payment.
                                                    sLine = WriteLHLTransaction(UCase(oBabel.Special), sName, sAdr1, sAdr2, sZip, nAmount, dDate, TransformDnBNORReference(sREF_Own), sREF_Own2, oPayment.I_Account, oPayment.E_Account, TransformDnBNORReference(sREF_Bank1), TransformDnBNORReference(sREF_Bank4), sText, oPayment.PayCode, oPayment, (sAccount_Interim), (sTempBirthno), oInvoice)
                                                    If Len(sLine) > 0 Then  ' XokNET 04.10.2014 - added if len > 0
                                                        oFile.WriteLine(sLine)
                                                    End If
                                                End If
                                            End If
                                        Next oInvoice
                                    Else
                                        ' Other codes write one line per payment built from its
                                        ' first invoice, so each payment here is expected to carry
                                        ' at least one invoice.
                                        sLine = WriteLHLTransaction(UCase(oBabel.Special), sName, sAdr1, sAdr2, sZip, nAmount, dDate, sREF_Own, sREF_Own2, oPayment.I_Account, oPayment.E_Account, sREF_Bank1, sREF_Bank4, sText, oPayment.PayCode, oPayment, (sAccount_Interim), (sTempBirthno), oPayment.Invoices(1))
                                        If Len(sLine) > 0 Then  ' XokNET 04.10.2014 - added if len > 0
                                            oFile.WriteLine(sLine)
                                        End If
                                    End If
                                    ' Set for every selected payment even when no line was
                                    ' written, for example when all its final invoices have zero
                                    ' amounts.
                                    oPayment.Exported = True
                                End If

                            Next oPayment
                        End If
                    Next oBatch
                End If 'IF bExportoBabel = True
            Next oBabel

            If oBabelFiles.Count > 0 Then

                ' Only a TELNOFEN first file shows the warning, and the flag it checks covers all
                ' files written in this call.
                If UCase(oBabelFiles.Item(1).Special) = "TELNOFEN" Then
                    If bFirstDetailInBatch Then
                        MsgBox("Det finnes eksporterte poster hvor målgruppe 999 er lagt inn.", MsgBoxStyle.Information, "Feil i målgruppe")
                    End If
                End If

                If UCase(oBabelFiles.Item(1).Special) = "KN" Then
                    If bFirstDetailInBatch Then
                    End If
                End If
            End If

        Catch ex As Exception
            ' oPayment is the last payment reached, or Nothing if the failure came before any
            ' payment loop; the message is prefixed with the function name.
            Throw New Payment.PaymentException("Function: WriteGARRALIXEkstern" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            ' Runs on success and failure alike, so the output file is closed before any exception
            ' leaves the function.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then oFs = Nothing
        End Try

        ' Reached only when no exception was thrown.
        WriteGARRALIXEkstern = True

    End Function

End Module
