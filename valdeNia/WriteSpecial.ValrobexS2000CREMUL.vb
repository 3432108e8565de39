' Appends a CREMUL-style fixed-width text export of incoming payments to an output file, where
' every record starts with a three-digit type code. WriteValrobex_S2000_CREMUL walks BabelFiles,
' batches, payments and invoices, keeps the payments that match the format ID, and writes the
' records in order: 000/010 headers, a 020/021/030 set per batch, then 040-083 records per
' invoice. The small WriteValrobex_* functions each build one record string, and the main routine
' writes it. Header state (sOldI_Account, bWrite000) carries across batches and BabelFiles. The
' export also changes payments, setting address fields and Exported.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module WriteSpecial


    ''' <summary>
    ''' Returns True once every selected payment has been written, and wraps any failure in a
    ''' PaymentException. A payment is selected when its VB_FilenameOut_ID equals iFormat_ID and it
    ''' is not cancelled. When bMultiFiles is set, it must also match sClientNo and have an own-ref
    ''' suffix equal to sOwnRef. The same selection test appears three times: once to skip whole
    ''' BabelFiles, once to skip whole batches, and once per payment. A change to the rule must be
    ''' made in all three places.
    ''' </summary>
    Public Function WriteValrobex_S2000_CREMUL(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef sOwnRef As String, ByRef bLog As Boolean, ByRef oBabelLog As vbLog.vbLogging, ByRef sSpecial As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice, oInvoice2 As Invoice
        Dim oFreetext As Freetext
        Dim oFileSetup As FileSetup
        Dim sLine As String
        Dim lCounter As Integer
        Dim bExportoBabel As Boolean
        Dim bExportThisOne As Boolean
        Dim sTmp, sShortTmp As String
        Dim dTmp As Double
        Dim sOldI_Account As String
        Dim i As Short
        Dim iAddress As Short
        Dim sSpecial_ReceiverAdditionalNo As String = ""
        Dim sSPecial_ReceiverCompanyNo As String = ""

        Dim bWrite000 As Boolean
        Dim bWrite020 As Boolean
        Dim bProcessFreetekst As Boolean
        Dim bProcessKIDInfo As Boolean
        Dim bFINSTA As Boolean

        Try

            bWrite000 = False
            bWrite020 = False

            oFs = New Scripting.FileSystemObject
            ' The file is opened for appending and created if it does not exist, so output from
            ' earlier calls to the same path is kept and this call adds to it.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
            ' run through all payments and write only payments for this client and this payment_ID
            For Each oBabel In oBabelFiles
                ' This first pass only decides whether the BabelFile has at least one qualifying
                ' payment; nothing is written until the later per-batch pass.
                bExportoBabel = False
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not oPayment.Cancel Then
                                If bMultiFiles Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        ' OwnRef may be differ from .OwnRef in FileSetup;
                                        ' In BREMUL we may have KID and Text from payment.REF.Own;
                                        ' 'TEXT&?INDBET'
                                        If InStr(oPayment.REF_Own, "&?") Then
                                            ' Takes the text after the "&?" marker. For
                                            ' "TEXT&?INDBET" the length is 12 and InStr gives 5,
                                            ' so Right takes 12-5-1 = 6 characters and returns
                                            ' "INDBET".
                                            sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sTmp = ""
                                        End If
                                        ' Option Compare Text makes this comparison
                                        ' case-insensitive. A REF_Own without "&?" yields an empty
                                        ' suffix, so such payments match only when sOwnRef is
                                        ' empty.
                                        If sTmp = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                Else
                                    bExportoBabel = True
                                End If
                            End If
                        End If
                        If bExportoBabel Then
                            'ok
                            Exit For 'We only need one to react ..
                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If
                Next oBatch
                If bExportoBabel Then
                    ' These are cleared for each BabelFile, so a CompanyNo found in one profile is
                    ' never reused for the next BabelFile.
                    sSpecial_ReceiverAdditionalNo = ""
                    sSPecial_ReceiverCompanyNo = ""
                    ' Find CompanyNo and AdditionalNo from the FileSetup
                    For Each oFileSetup In oBabel.VB_Profile.FileSetups
                        ' The FileSetup is chosen by the format ID being exported, and the first
                        ' match with a non-empty CompanyNo wins. If
                        ' none matches, both values stay empty and WriteValrobex_000 uses the
                        ' BabelFile idents.
                        If oFileSetup.FileSetup_ID = iFormat_ID Then
                            If Not EmptyString(oFileSetup.CompanyNo) Then
                                ' These values go to WriteValrobex_000 with AdditionalNo in the
                                ' sender slot and CompanyNo in the receiver slot, which is the
                                ' order of that function's optional parameters.
                                sSPecial_ReceiverCompanyNo = oFileSetup.CompanyNo
                                sSpecial_ReceiverAdditionalNo = oFileSetup.AdditionalNo
                                Exit For
                            End If
                        End If
                    Next  ' filesetup
                    For Each oBatch In oBabel.Batches
                        ' Repeats the selection test per batch, so batches without a qualifying
                        ' payment produce no 020/021/030 set at all.
                        bExportoBabel = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not oPayment.Cancel Then
                                    If bMultiFiles Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            ' OwnRef may be differ from .OwnRef in FileSetup;
                                            ' In BREMUL we may have KID and Text from payment.REF.Own;
                                            ' 'TEXT&?INDBET'
                                            If InStr(oPayment.REF_Own, "&?") Then
                                                sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sTmp = ""
                                            End If
                                            If sTmp = sOwnRef Then
                                                bExportoBabel = True
                                            End If
                                        End If
                                    Else
                                        bExportoBabel = True
                                    End If
                                End If
                            End If
                            If bExportoBabel Then
                                'ok
                                Exit For 'We only need one to react ..
                            End If
                        Next oPayment
                        If bExportoBabel Then
                            ' The 020 set is written once per batch. It is reset here rather than
                            ' when the account changes, so a new 000/010 header written in the
                            ' middle of a batch is not followed by a new 020 set.
                            bWrite020 = False
                            For Each oPayment In oBatch.Payments
                                bExportThisOne = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not oPayment.Cancel Then
                                        If bMultiFiles Then
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                ' OwnRef may be differ from .OwnRef in FileSetup;
                                                ' In BREMUL we may have KID and Text from payment.REF.Own;
                                                ' 'TEXT&?INDBET'
                                                If InStr(oPayment.REF_Own, "&?") Then
                                                    sTmp = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sTmp = ""
                                                End If
                                                If sTmp = sOwnRef Then
                                                    bExportThisOne = True
                                                End If
                                            End If
                                        Else
                                            bExportThisOne = True
                                        End If
                                    Else
                                        ' A cancelled payment with this format ID is flagged as
                                        ' exported without writing any record. This happens before
                                        ' the client and own-ref check, so it applies even to
                                        ' cancelled payments of other clients.
                                        oPayment.Exported = True
                                    End If
                                    If bExportThisOne Then

                                        ' sOldI_Account and bWrite000 live outside all loops, so a
                                        ' new 000/010 pair is written only when a selected
                                        ' payment's account differs from the previous selected
                                        ' payment's, even across batches and BabelFiles. It starts
                                        ' as Nothing, which compares equal to an empty account,
                                        ' but bWrite000 is already False for the first payment.
                                        If sOldI_Account <> oPayment.I_Account Then
                                            ' LINE 0, 1 and 2
                                            '----------------
                                            bWrite000 = False
                                            sOldI_Account = oPayment.I_Account
                                        End If

                                        ' LINE 000
                                        '---------
                                        If Not bWrite000 Then

                                            ' A proper 000 so that format for incoming can be the same
                                            sLine = WriteValrobex_000(oBabel, sSpecial_ReceiverAdditionalNo, sSPecial_ReceiverCompanyNo)
                                            ' WriteValrobex_000 falls back to the BabelFile's own
                                            ' idents when no FileSetup supplied a CompanyNo,
                                            ' because both values were left empty.
                                            oFile.WriteLine(sLine)

                                            ' LINE 010
                                            '----------
                                            sTmp = oBatch.REF_Own
                                            If EmptyString(sTmp) Then
                                                ' should use FileSetup.OwnRef, but is not available here,
                                                ' so use fallback DateTime-info?
                                                sTmp = VB6.Format(Date.Today, "YYMMDD") & VB6.Format(TimeOfDay, "HHMM") & "0001"
                                            End If
                                            ' Passing "CREMUL" makes WriteValrobex_010 append
                                            ' EDI_MessageNo and DATE_Production after the standard
                                            ' date field.
                                            sLine = WriteValrobex_010(oBabel, "CREMUL", sTmp)
                                            oFile.WriteLine(sLine)

                                            bWrite000 = True

                                        End If

                                        ' LINE 020, 021 and 030
                                        ' only one set of 020 / 021 / 030 per batch.
                                        If Not bWrite020 Then
                                            ' Create the 020, 021, 030
                                            dTmp = oBatch.MON_InvoiceAmount
                                            ' The amount given to the 020 record is the batch
                                            ' total, not this payment's amount. The payment passed
                                            ' is the first selected one in the batch, so its
                                            ' fields represent the whole batch.
                                            sLine = WriteValrobex_CREMUL_020(oBatch, oPayment, dTmp)
                                            oFile.WriteLine(sLine)
                                            sTmp = "CREMUL"
                                            sLine = WriteValrobex_021(oBatch, oPayment, sTmp)
                                            oFile.WriteLine(sLine)
                                            sLine = WriteValrobex_030(oBatch, oPayment)
                                            oFile.WriteLine(sLine)

                                            bWrite020 = True
                                        End If

                                        ' These three flags choose the layout of the invoice
                                        ' records below. bProcessFreetekst writes one group per
                                        ' payment with all free texts. bProcessKIDInfo writes the
                                        ' 080 KID record. bFINSTA adds a "scanned for KID" 071
                                        ' line before the 080.
                                        bProcessFreetekst = True
                                        bProcessKIDInfo = False
                                        bFINSTA = False
                                        ' set opp likt som ble gjort i Incoming KredLedT 27.09.2019
                                        If IsOCR(oPayment.PayCode) Or oPayment.PayCode = "801" Then
                                            bProcessFreetekst = True
                                            bProcessKIDInfo = True

                                        Else
                                            ' With several invoices, matched invoices that have a
                                            ' Unique_Id decide the mode. A non-negative one
                                            ' switches to KID mode and the loop continues, so the
                                            ' last one seen wins. A negative one switches back to
                                            ' free-text mode and stops the loop. For matched
                                            ' amounts 100 then -20, the mode ends as free text. If
                                            ' no invoice is matched with an id, the defaults stay:
                                            ' free text on, KID off.
                                            If oPayment.Invoices.Count > 1 Then
                                                'So, if there are more than one invoice on the batch we need the Unique_id to be able to tell which invoice a part is paying
                                                'XNET - 09.10.2019 - changed EmptyString(oPayment.PayCode) to EmptyString(oInvoice.Unique_Id)
                                                For Each oInvoice In oPayment.Invoices
                                                    If oInvoice.MATCH_Matched = True Then
                                                        If Not EmptyString(oInvoice.Unique_Id) Then
                                                            If oInvoice.MON_InvoiceAmount < 0 Then
                                                                bProcessFreetekst = True
                                                                bProcessKIDInfo = False
                                                                bFINSTA = False
                                                                Exit For
                                                            Else
                                                                bProcessFreetekst = False
                                                                bProcessKIDInfo = True
                                                                bFINSTA = True
                                                            End If
                                                        End If
                                                    End If
                                                Next oInvoice
                                                'Only one invoice in the paymenet
                                            ElseIf oPayment.Invoices.Count > 0 Then
                                                ' A single invoice always keeps free-text mode. It
                                                ' adds the KID record only when the invoice is
                                                ' matched and has a Unique_Id, and the "scanned for
                                                ' KID" line only when that invoice also has no free
                                                ' texts.
                                                bProcessFreetekst = True
                                                'XNET 26.09.2019 if matched, unique_id with algorithm <> ""
                                                If oPayment.Invoices.Item(1).MATCH_Matched Then
                                                    If Not EmptyString(oPayment.Invoices.Item(1).Unique_Id) Then
                                                        bProcessKIDInfo = True
                                                        'So, if there are more than one invoicerecord on the invoice we need the Uniqe_ID to be able to tell which part is paying
                                                        If oPayment.Invoices.Item(1).Freetexts.Count > 0 Then
                                                            bProcessFreetekst = True
                                                        Else
                                                            bFINSTA = True
                                                        End If
                                                    Else
                                                        bProcessKIDInfo = False
                                                    End If
                                                Else
                                                    bProcessKIDInfo = False
                                                End If
                                            Else
                                                ' With no invoices the invoice loop below writes
                                                ' nothing, so the payment adds only the batch-level
                                                ' records and is still flagged as exported.
                                                bProcessFreetekst = True
                                                bProcessKIDInfo = False

                                            End If
                                        End If

                                        ' Invoice (and subsequent records)
                                        For Each oInvoice In oPayment.Invoices

                                            ' LINE 040 START
                                            '----------------
                                            sLine = WriteValrobex_CREMUL_040(oBatch, oPayment)
                                            ' Each pass of the invoice loop starts a group with
                                            ' 040 and 041. In free-text mode the loop leaves after
                                            ' its first pass, so there is one group per payment.
                                            ' In KID mode there is one group per invoice.
                                            oFile.WriteLine(sLine)

                                            ' LINE 041 Start
                                            '----------------
                                            sLine = WriteValrobex_041(oPayment)
                                            oFile.WriteLine(sLine)

                                            If bProcessFreetekst Then
                                                ' The WriteValrobex_CREMUL_042_119 record is skipped
                                                ' when the originally paid amount is zero.
                                                If Not oPayment.MON_OriginallyPaidAmount = 0 Then
                                                    ' In free-text mode this extra 042 record is written
                                                    ' only when the originally paid amount is non-zero.
                                                    sLine = WriteValrobex_CREMUL_042_119(oPayment)

                                                    oFile.WriteLine(sLine)

                                                End If
                                            End If

                                            ' LINE 042 - start - with amount for this invoice
                                            '------------------------------------------------
                                            If bProcessFreetekst Then
                                                dTmp = 0
                                                ' In free-text mode the 042 record gets zero as the
                                                ' invoice amount, because the group stands for the
                                                ' whole payment. In KID mode it gets the amount of
                                                ' the current invoice.
                                                sLine = WriteValrobex_042_60(oPayment, dTmp)
                                                oFile.WriteLine(sLine)
                                            Else
                                                dTmp = oInvoice.MON_InvoiceAmount
                                                sLine = WriteValrobex_042_60(oPayment, dTmp)
                                                oFile.WriteLine(sLine)

                                            End If

                                            ' LINE 043 - start
                                            '-----------------
                                            sLine = WriteValrobex_043(oPayment)
                                            oFile.WriteLine(sLine)


                                            ' LINE 050 - start
                                            '-----------------
                                            sLine = WriteValrobex_050(oPayment)
                                            oFile.WriteLine(sLine)


                                            'If no zip, try to isolate ZIP and City from the address lines
                                            sShortTmp = ""
                                            ' When the payment has no zip, the code takes the last
                                            ' non-empty address line, trying Adr3, then Adr2, then
                                            ' Adr1, as the likely "zip city" line. iAddress
                                            ' records which line was used, so that line can be
                                            ' cleared.
                                            iAddress = 0
                                            If EmptyString(oPayment.E_Zip) Then
                                                If Not EmptyString(oPayment.E_Adr3) Then
                                                    sShortTmp = Trim(oPayment.E_Adr3)
                                                    iAddress = 3
                                                End If
                                                If EmptyString(sShortTmp) Then
                                                    If Not EmptyString(oPayment.E_Adr2) Then
                                                        sShortTmp = Trim(oPayment.E_Adr2)
                                                        iAddress = 2

                                                    End If
                                                End If
                                                If EmptyString(sShortTmp) Then
                                                    If Not EmptyString(oPayment.E_Adr1) Then
                                                        sShortTmp = Trim(oPayment.E_Adr1)
                                                        iAddress = 1

                                                    End If
                                                End If
                                                ' look for number at the beginning
                                                If Not EmptyString(sShortTmp) Then
                                                    ' The first five characters are tested first. Then
                                                    ' the loop scans positions 1 to 6, and i stops at
                                                    ' the first position that fails the test, or at 7 if
                                                    ' all six pass.
                                                    If vbIsNumeric(Left(sShortTmp, 5), "01234567890 ") Then
                                                        ' Normally 4, but max 6 digits in zip
                                                        For i = 1 To 6
                                                            If Not vbIsNumeric(Mid(sShortTmp, i, 1), "01234567890 ") Then
                                                                Exit For
                                                            End If
                                                        Next i
                                                        ' For "1234 Town", where the first five characters
                                                        ' pass and the sixth does not, i stops at 6, E_Zip
                                                        ' becomes "1234" (spaces removed) and E_City becomes
                                                        ' "Town".
                                                        oPayment.E_Zip = Replace(Left(sShortTmp, i - 1), " ", "")
                                                        oPayment.E_City = Trim(Mid(sShortTmp, i))
                                                        ' The source address line is blanked so the zip and
                                                        ' city are not written a second time in 061 or 071.
                                                        ' These changes stay on the payment, so later
                                                        ' invoices of the same payment skip this block
                                                        ' because E_Zip is now set.
                                                        If iAddress = 1 Then
                                                            oPayment.E_Adr1 = ""
                                                        ElseIf iAddress = 2 Then
                                                            oPayment.E_Adr2 = ""
                                                        ElseIf iAddress = 3 Then
                                                            oPayment.E_Adr3 = ""

                                                        End If

                                                    Else
                                                        ' not necessary zipcode in the ZIP-adr, having name of city here
                                                        ' leave it
                                                    End If
                                                End If
                                            End If

                                            ' LINE 060-062 or 071
                                            '--------------------
                                            lCounter = 0
                                            ' With a zip, the name, address and place go into the
                                            ' structured 060, 061 and 062 records. Without one,
                                            ' each non-empty name or address line becomes its own
                                            ' 071 line.
                                            If Not EmptyString(oPayment.E_Zip) Then
                                                ' Have a ZIP-code, write adr in 060-062
                                                '---------------------------------------------
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    sLine = WriteValrobex_060(oPayment.E_Name)
                                                    oFile.WriteLine(sLine)

                                                End If
                                                If Not EmptyString(oPayment.E_Adr1 & oPayment.E_Adr2 & oPayment.E_Adr3) Then
                                                    sLine = WriteValrobex_061(oPayment)
                                                    oFile.WriteLine(sLine)
                                                End If
                                                If Not EmptyString(oPayment.E_Zip & oPayment.E_City & oPayment.E_CountryCode) Then
                                                    sLine = WriteValrobex_062(oPayment)
                                                    oFile.WriteLine(sLine)
                                                End If
                                            Else
                                                ' No zipcode, write it to line 071 only
                                                ' --------------------------------------
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    sLine = WriteValrobex_071(oPayment.E_Name)
                                                    oFile.WriteLine(sLine)
                                                    lCounter = lCounter + 1
                                                End If
                                                If Not EmptyString(oPayment.E_Adr1) Then
                                                    sLine = WriteValrobex_071(oPayment.E_Adr1)
                                                    oFile.WriteLine(sLine)
                                                    lCounter = lCounter + 1
                                                End If
                                                If Not EmptyString(oPayment.E_Adr2) Then
                                                    sLine = WriteValrobex_071(oPayment.E_Adr2)
                                                    oFile.WriteLine(sLine)
                                                    lCounter = lCounter + 1
                                                End If
                                                If Not EmptyString(oPayment.E_Adr3) Then
                                                    sLine = WriteValrobex_071(oPayment.E_Adr3)
                                                    oFile.WriteLine(sLine)
                                                    lCounter = lCounter + 1
                                                End If
                                            End If


                                            ' Free text to payment
                                            If bProcessFreetekst Then
                                                ' In free-text mode the texts of every invoice on
                                                ' the payment are written. For example, if name and
                                                ' two address lines were written as 071 (lCounter =
                                                ' 3), at most 18 text lines follow before the count
                                                ' reaches 21 and both loops exit.
                                                For Each oInvoice2 In oPayment.Invoices
                                                    For Each oFreetext In oInvoice2.Freetexts
                                                        If Not EmptyString(oFreetext.Text) Then
                                                            lCounter = lCounter + 1
                                                            sLine = WriteValrobex_071(oFreetext.Text)
                                                            oFile.WriteLine(sLine)
                                                            If lCounter > 20 Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next oFreetext
                                                    If lCounter > 20 Then
                                                        Exit For
                                                    End If
                                                Next oInvoice2
                                            Else
                                                ' Free text to credittransaction
                                                For Each oFreetext In oInvoice.Freetexts
                                                    If Not EmptyString(oFreetext.Text) Then
                                                        lCounter = lCounter + 1
                                                        sLine = WriteValrobex_071(oFreetext.Text)
                                                        oFile.WriteLine(sLine)
                                                        'XOKNET 09.10.2011 - Added check for limit
                                                        If lCounter > 20 Then
                                                            Exit For
                                                        End If
                                                    End If
                                                Next oFreetext

                                                ' These three fixed 071 lines are a blank line, a
                                                ' line showing the payment's total amount, and
                                                ' another blank line. They are padded to 73
                                                ' characters and are not counted in lCounter.
                                                sLine = PadRight("071", 73, " ")
                                                oFile.WriteLine(sLine)
                                                sLine = PadRight("071Totalbeløp på innbetaling: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, , ","), 73, " ")
                                                oFile.WriteLine(sLine)
                                                sLine = PadRight("071", 73, " ")
                                                oFile.WriteLine(sLine)

                                                ' After the total, the texts of all invoices on the
                                                ' payment follow. The counter continues from the
                                                ' lines above, so once the earlier lines have used
                                                ' up the allowance, these loops write at most one
                                                ' more line.
                                                For Each oInvoice2 In oPayment.Invoices
                                                    For Each oFreetext In oInvoice2.Freetexts
                                                        If Not EmptyString(oFreetext.Text) Then
                                                            lCounter = lCounter + 1
                                                            sLine = WriteValrobex_071(oFreetext.Text)
                                                            oFile.WriteLine(sLine)
                                                            'XOKNET 09.10.2011 - Added check for limit
                                                            If lCounter > 20 Then
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next oFreetext
                                                    If lCounter > 20 Then
                                                        Exit For
                                                    End If
                                                Next oInvoice2

                                            End If


                                            ' Remittance Information (to pick up the KID).
                                            If bProcessKIDInfo Then
                                                ' The 080 KID record is written only for an invoice
                                                ' with a Unique_Id. When bFINSTA is set, a fixed 071
                                                ' line is written before it.
                                                If Not EmptyString(oInvoice.Unique_Id) Then
                                                    If bFINSTA Then
                                                        sLine = PadRight("071Scannet etter KID", 73, " ")
                                                        oFile.WriteLine(sLine)
                                                    End If
                                                    sLine = WriteValrobex_080(oInvoice, oInvoice.MyField)
                                                    oFile.WriteLine(sLine)
                                                End If
                                            End If

                                            If bProcessFreetekst Then
                                                For Each oInvoice2 In oPayment.Invoices
                                                    ' In free-text mode one 083 record is written for
                                                    ' every invoice of the payment. In KID mode only the
                                                    ' current invoice gets one.
                                                    sLine = WriteValrobex_083(oInvoice2)
                                                    oFile.WriteLine(sLine)
                                                Next oInvoice2
                                            Else
                                                ' "vanlig"
                                                sLine = WriteValrobex_083(oInvoice)
                                                oFile.WriteLine(sLine)
                                            End If

                                            ' XOKNET 11.11.2011 - to avoid more than one invoice-record for filetypes returning more than one obs based on more than one invoice-record
                                            If bProcessFreetekst Then
                                                ' Leaves the invoice loop after the first group in
                                                ' free-text mode, because that group already holds
                                                ' every invoice's texts and 083 records.
                                                Exit For
                                            End If

                                        Next oInvoice
                                        ' Set only after all of this payment's records have been
                                        ' written. If a write fails, the payment stays unflagged.
                                        oPayment.Exported = True

                                    End If  ' export this one
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabel

            ' Reached only when every BabelFile has been processed without an exception.
            WriteValrobex_S2000_CREMUL = True


        Catch ex As System.Exception
            ' oPayment is whichever payment the loops reached last, so the exception names the
            ' payment being processed, or Nothing if the failure came before the payment loops.
            Throw New Payment.PaymentException("Function: WriteValrobex_S2000_CREMUL" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' Close file
            If Not oFile Is Nothing Then
                ' The Finally block always closes the stream, whether the export finished or
                ' failed, so whatever was written stays in the appended file.
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Builds the 000 record: "000", then the receiver ident left-aligned to 9, then the sender
    ''' ident right-aligned to 9, then 5 spaces. BabelFile idents are cut to 9 characters with Mid
    ''' before padding, while explicit values are passed to the pad helpers as given.
    ''' </summary>
    Public Function WriteValrobex_000(ByRef oBabelFile As BabelFile, Optional ByRef sIdentSender As String = "", Optional ByRef sIdentReceiver As String = "") As String
        Dim sLine As String

        sLine = "000"

        If EmptyString(sIdentReceiver) Then
            sLine = sLine & PadRight(Mid$(oBabelFile.IDENT_Receiver, 1, 9), 9, " ")
        Else
            sLine = sLine & PadRight(sIdentReceiver, 9, " ")
        End If
        If EmptyString(sIdentSender) Then
            sLine = sLine & PadLeft(Mid$(oBabelFile.IDENT_Sender, 1, 9), 9, " ")
        Else
            sLine = sLine & PadLeft(sIdentSender, 9, " ")
        End If

        sLine = sLine & Space(5)

        WriteValrobex_000 = sLine

    End Function

    ''' <summary>
    ''' Builds a 001 record with the sender first and the receiver second, the opposite order to
    ''' 000. Both are left-aligned to 9 and are not cut with Mid. They are followed by EDI_MessageNo
    ''' in 14 and StatusCode in 2. This routine does not call it.
    ''' </summary>
    Public Function WriteValrobex_001(ByRef oBabelFile As BabelFile, Optional ByRef sIdentSender As String = "", Optional ByRef sIdentReceiver As String = "") As String
        Dim sLine As String

        sLine = "001"

        If EmptyString(sIdentSender) Then
            sLine = sLine & PadRight(oBabelFile.IDENT_Sender, 9, " ")
        Else
            sLine = sLine & PadRight(sIdentSender, 9, " ")
        End If

        If EmptyString(sIdentReceiver) Then
            sLine = sLine & PadRight(oBabelFile.IDENT_Receiver, 9, " ")
        Else
            sLine = sLine & PadRight(sIdentReceiver, 9, " ")
        End If

        sLine = sLine & PadRight(oBabelFile.EDI_MessageNo, 14, " ")

        sLine = sLine & PadRight(oBabelFile.StatusCode, 2, " ")

        WriteValrobex_001 = sLine

    End Function
    ''' <summary>
    ''' Builds the 010 record with the document type padded to 6. For types other than "CONTRL" it
    ''' adds the message number in 35 and the production date. For "CREMUL" it then adds
    ''' EDI_MessageNo and DATE_Production again. For "CONTRL" the line is only padded to 52
    ''' characters. Option Compare Text makes the type checks case-insensitive.
    ''' </summary>
    Public Function WriteValrobex_010(ByRef oBabelFile As BabelFile, ByRef sDocumentType As String, ByRef sMessageNo As String) As String

        Dim sLine As String

        sLine = "010"

        sLine = sLine & PadRight(sDocumentType, 6, " ") ' Type of Document

        If sDocumentType <> "CONTRL" Then
            sLine = sLine & PadRight(sMessageNo, 35, " ")
            ' A DATE_Production equal to this fixed value is replaced by today's date as YYYYMMDD.
            ' The CREMUL branch below still appends the stored DATE_Production unchanged.
            If oBabelFile.DATE_Production = "19900101" Then
                sLine = sLine & VB6.Format(Date.Today, "YYYYMMDD")
            Else
                sLine = sLine & oBabelFile.DATE_Production
            End If

            If sDocumentType = "CREMUL" Then
                sLine = sLine & oBabelFile.EDI_MessageNo
                sLine = sLine & oBabelFile.DATE_Production
            End If
        Else
            sLine = PadRight(sLine, 52, " ")
        End If

        WriteValrobex_010 = sLine

    End Function
    ''' <summary>
    ''' FINSTA variant of 010. The production date is shortened to six characters, and after 35
    ''' spaces the balance date follows. This routine does not call it.
    ''' </summary>
    Public Function WriteValrobex_010_FINSTA(ByRef oBabelFile As BabelFile, ByRef sDocumentType As String, ByRef sMessageNo As String, Optional sBalanceDate As String = "") As String

        Dim sLine As String

        sLine = "010"

        sLine = sLine & PadRight(sDocumentType, 6, " ") ' Type of Document

        If oBabelFile.DATE_Production = "19900101" Then
            sLine = sLine & VB6.Format(Date.Today, "YYMMDD")
        Else
            ' Mid from position 3 drops the first two characters, so an eight-character YYYYMMDD
            ' value becomes YYMMDD, matching the length of the today fallback above.
            sLine = sLine & Mid(oBabelFile.DATE_Production, 3)
        End If
        sLine = sLine & Space(35)
        ' When sBalanceDate keeps its empty default, nothing is appended after the 35 spaces. Only
        ' the fixed value is replaced by today's date in eight-digit form.
        If sBalanceDate = "19900101" Then
            sLine = sLine & VB6.Format(Date.Today, "YYYYMMDD")
        Else
            sLine = sLine & sBalanceDate
        End If

        WriteValrobex_010_FINSTA = sLine

    End Function
    ''' <summary>
    ''' Builds a 020 record: "020", 8 reserved spaces, the first 10 characters of REF_Own padded to
    ''' 35, 3 spaces, the amount padded to 18, the currency padded to 3, then three 3-space fields.
    ''' The amount uses "," as the decimal separator argument. The main routine calls the
    ''' CREMUL-specific 020 builder instead.
    ''' </summary>
    Public Function WriteValrobex_020(ByRef oBatch As Batch, ByRef oPayment As Payment, ByRef nAmount As Double) As String
        Dim sLine As String

        sLine = "020"

        sLine = sLine & Space(8)  'Reserved
        sLine = sLine & PadRight(Left(oPayment.REF_Own, 10), 35, " ")
        sLine = sLine & Space(3)  'Money code
        sLine = sLine & PadRight(ConvertFromAmountToString(nAmount, , ","), 18, " ")
        sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
        sLine = sLine & Space(3) 'Retrieval reference
        sLine = sLine & Space(3) 'Fees
        sLine = sLine & Space(3) 'Function-code

        WriteValrobex_020 = sLine

    End Function
    ''' <summary>
    ''' FINSTA variant of 020: "020", 18 spaces, the incoming balance padded to 18, 10 spaces, the
    ''' outgoing balance padded to 18, then sCurrency unpadded. A currency code longer or shorter
    ''' than three characters therefore changes the record length.
    ''' </summary>
    Public Function WriteValrobex_020_FINSTA(ByRef oBatch As Batch, ByRef sCurrency As String) As String
        Dim sLine As String

        sLine = "020"
        sLine = sLine & Space(18)  'Not used here, incl. money code
        sLine = sLine & PadRight(ConvertFromAmountToString(oBatch.MON_BalanceIN, , ","), 18, " ")
        sLine = sLine & Space(10) 'Retrieval reference
        sLine = sLine & PadRight(ConvertFromAmountToString(oBatch.MON_BalanceOUT, , ","), 18, " ")
        sLine = sLine & sCurrency

        WriteValrobex_020_FINSTA = sLine

    End Function

End Module
