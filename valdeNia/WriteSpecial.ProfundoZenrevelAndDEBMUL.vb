' Builds export output for payment systems other than accounting systems. One function returns a
' single fixed-width Profundo transaction record as a string, after cleaning up characters in the
' name and address. The other two walk BabelFiles, then Batches, then Payments, append lines to a
' text file and set each handled payment's Exported flag. Both file writers pick payments by
' output format ID. When bMultiFiles is set they also match on account or client and on own
' reference, and they only look at payments in batches that hold at least one picked payment. With
' Option Compare Text, string comparisons made with = and <> ignore case.
Option Compare Text

Imports Microsoft.VisualBasic.Compatibility

Module WriteSpecial

#Region "Export to special systems other than accounting systems"

    ''' <summary>
    ''' Returns one record built from the passed values, or an empty string when the name is
    ''' "Ukjent". Parameters are ByRef, so the character clean-up and the country-code default below
    ''' also change the caller's variables.
    ''' </summary>
    Function WriteProfundoTransaction(ByRef sName As String, ByRef sAdr1 As String, ByRef sAdr2 As String, ByRef sAdr3 As String, ByRef sZip As String, ByRef sCountryCode As String, ByRef nAmount As Double, ByRef sDate As String, ByRef sFromAccount As String, ByRef sToAccount As String, ByRef sPayCode As String, ByRef sFreetext As String, ByRef sKID As String) As String

        '    Transaksjon navnet skal sendes ureferert og uten på SWIFT-format.
        '    Tkn
        '    +Navn1
        '    +Adresseline1
        '    +Adresseline2
        '    +Adresseline3
        '    +Postnr+Poststed
        '    +Landkode
        '    +Beløp
        '    -Dato
        '    +Loekonto
        '    +Ekspedisjonskonto
        '    +Type
        '    -Fritekstmeld1 (forenklet creditbilag) og Fritekstmeld1-5 og Notat (genmeld).
        '    -Fritekstmeld1 og KID(faste bilag)
        '    -Fritekstmeld1 (utbetalingslisteposteringer)

        'Tkn
        'Navn: sName, 30
        'Adr1: sAdr1 , 30
        'Adr2: sAdr2, 30
        'Adr3: xxxx, 30
        'Postnr, 4
        'Landkode: sCountryCode (Det er litt usikker om denne skal være 3 eller 2 tegn) Vi kan sende 2
        'Beløp: Regning: .Amount, 15; I kø-filen: .Amount, 12
        'Dato: IN FACT ---> .DATE_Value, 8
        'LoeKonto: I kø-filen: I_Account 11; I normal-filen: Ekspedisjonskonto , 11 <-- Hm, men vi har TO konti
        '    I kø-filen: Muligheter: Paymentcode --> Fast eller kredit
        'I normal-filen: Beneficiary account: E_Account, 11
        '####
        'Regning: (om kredit-oppdrag), KID, 20
        'Kø-fil: (Om det er lønnskredit...Ellers "KID" i Reskontrofeltet
        'Freetext: Notat, 80
        '####
        'PaycodeSpes, 50
        '    Må vi ha dette???
        'RemittanceInfo 1-5 legger jeg vel i sFreetext???

        Dim sTmp As String
        'Tkn
        sName = Replace(sName, "'", "")
        ' Each check swaps one substitute character for a Norwegian letter in sName, sAdr1 and
        ' sAdr2: [ to Æ, ] to Å, \ and @ to Ø, $ to Å, Chr(162) to ø and Chr(187) to Å. The
        ' searched characters are not letters, so UCase does not change whether they are found.
        ' sAdr3 is written without this conversion, and apostrophes are removed only from the
        ' name.
        If InStr(UCase(sName), "[") > 0 Then
            sName = Replace(sName, "[", "Æ")
        End If
        If InStr(UCase(sAdr1), "[") > 0 Then
            sAdr1 = Replace(sAdr1, "[", "Æ")
        End If
        If InStr(UCase(sAdr2), "[") > 0 Then
            sAdr2 = Replace(sAdr2, "[", "Æ")
        End If
        If InStr(UCase(sName), "]") > 0 Then
            sName = Replace(sName, "]", "Å")
        End If
        If InStr(UCase(sAdr1), "]") > 0 Then
            sAdr1 = Replace(sAdr1, "]", "Å")
        End If
        If InStr(UCase(sAdr2), "]") > 0 Then
            sAdr2 = Replace(sAdr2, "]", "Å")
        End If
        If InStr(UCase(sName), "\") > 0 Then
            sName = Replace(sName, "\", "Ø")
        End If
        If InStr(UCase(sAdr1), "\") > 0 Then
            sAdr1 = Replace(sAdr1, "\", "Ø")
        End If
        If InStr(UCase(sAdr2), "\") > 0 Then
            sAdr2 = Replace(sAdr2, "\", "Ø")
        End If
        If InStr(UCase(sName), "@") > 0 Then
            sName = Replace(sName, "@", "Ø")
        End If
        If InStr(UCase(sAdr1), "@") > 0 Then
            sAdr1 = Replace(sAdr1, "@", "Ø")
        End If
        If InStr(UCase(sAdr2), "@") > 0 Then
            sAdr2 = Replace(sAdr2, "@", "Ø")
        End If
        If InStr(UCase(sName), "$") > 0 Then
            sName = Replace(sName, "$", "Å")
        End If
        If InStr(UCase(sAdr1), "$") > 0 Then
            sAdr1 = Replace(sAdr1, "$", "Å")
        End If
        If InStr(UCase(sAdr2), "$") > 0 Then
            sAdr2 = Replace(sAdr2, "$", "Å")
        End If
        If InStr(UCase(sName), Chr(162)) > 0 Then
            sName = Replace(sName, Chr(162), "ø")
        End If
        If InStr(UCase(sAdr1), Chr(162)) > 0 Then
            sAdr1 = Replace(sAdr1, Chr(162), "ø")
        End If
        If InStr(UCase(sAdr2), Chr(162)) > 0 Then
            sAdr2 = Replace(sAdr2, Chr(162), "ø")
        End If
        If InStr(UCase(sName), Chr(187)) > 0 Then
            sName = Replace(sName, Chr(187), "Å")
        End If
        If InStr(UCase(sAdr1), Chr(187)) > 0 Then
            sAdr1 = Replace(sAdr1, Chr(187), "Å")
        End If
        If InStr(UCase(sAdr2), Chr(187)) > 0 Then
            sAdr2 = Replace(sAdr2, Chr(187), "Å")
        End If

        ' Under Option Compare Text, a name of "UKJENT" or "ukjent" also skips the record.
        If sName <> "Ukjent" Then
            ' Fields are joined in a fixed order. Name, the three address lines, zip, country,
            ' first account, amount and second account are always forced to exact widths, so these
            ' first 160 characters keep their offsets. Zip and accounts are filled with "0" on the
            ' left and then cut, so zip "123" becomes "0123" and "12345" becomes "1234". The
            ' amount is divided by 100 and given two decimals, so 123456 becomes 1234.56. It is
            ' then padded on the left and only its rightmost 12 characters are kept. The date
            ' follows exactly as passed.
            sTmp = ""
            'Tkn
            sTmp = sTmp & Left(PadRight(sName, 30), 30)   'sName
            'Name (30)
            sTmp = sTmp & Left(PadRight(sAdr1, 30), 30) 'sAdr1
            'Adressline 1 (30)
            sTmp = sTmp & Left(PadRight(sAdr2, 30), 30)
            'Adressline 2 (30)
            sTmp = sTmp & Left(PadRight(sAdr3, 30), 30)
            'Adressline 3 (30)
            sTmp = sTmp & Left(PadLeft(sZip, 4, "0"), 4)
            'Postnr (msut be 4)
            If EmptyString(sCountryCode) Then
                ' The default is written back to the caller's sCountryCode through ByRef.
                sCountryCode = "NO"
            End If
            ' This field is padded and cut to 2, so a longer code does not move later fields.
            sTmp = sTmp & Left(PadRight(sCountryCode, 2), 2)
            'Landkode (2, but normally only 3. I am not sure)
            sTmp = sTmp & Left(PadLeft(sFromAccount, 11, "0"), 11)
            'Kontonr (11)
            sTmp = sTmp & Right(PadLeft(VB6.Format(nAmount / 100, "###0.00"), 12), 12)
            'Beløp (12)
            sTmp = sTmp & Left(PadLeft(sToAccount, 11, "0"), 11)
            'Kontonr 2 (11)
            sTmp = sTmp & sDate     'Value- or Paymentdate, dependant upon paycode?

            ' KID (25) and free text (80) are padded on the right but never cut, so these widths
            ' are minimums. Longer values make the record longer.
            sTmp = sTmp & PadRight(sKID, 25)    'KID (25)
            ' The pay code field is whatever bbGetPayCode returns for sPayCode in the "CREMUL"
            ' context, added with no padding.
            sTmp = sTmp & bb_utils.bbGetPayCode(sPayCode, "CREMUL")
            'LÅ = lønn, KS = Suppliers
            sTmp = sTmp & PadRight(sFreetext, 80)
            WriteProfundoTransaction = sTmp
        Else
            ' A skipped record is an empty string, so callers must test for it before writing.
            sTmp = ""
            WriteProfundoTransaction = sTmp
            'ERror or something...
        End If

    End Function
    ''' <summary>
    ''' Appends one semicolon-separated line per selected payment: amount, date, trimmed own
    ''' reference and a trailing flag field. A payment is selected when its VB_FilenameOut_ID equals
    ''' iFormat_ID. In multi-file mode it must also match sI_Account and sOwnRef. The same
    ''' three-level test appears in three places and must be kept the same in all of them. Returns
    ''' True unless an exception is raised.
    ''' </summary>
    Function WriteZenrevelRetur(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile

        Dim oBatch As Batch
        Dim oPayment As Payment

        Dim bExportOK As Boolean
        Dim bBatchExported As Boolean
        Dim bPaymentExported As Boolean

        Try

            ' New (or at least different) Filename for each BabelFile (ImportFormat)
            ' OPEN FILE
            oFs = New Scripting.FileSystemObject
            ' The file is opened for appending and created if missing, so repeated calls add to
            ' earlier output. TristateFalse opens it as ASCII text.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            ' START BabelFiles
            For Each oBabelFile In oBabelFiles

                ' First pass: the BabelFile is processed only if any of its payments is selected.
                ' The loops stop at the first hit.
                bBatchExported = False

                '    'Sjekk om vi har det angitte oppdragsnummeret
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bBatchExported = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bBatchExported = True
                                    End If
                                End If
                            End If
                        End If
                        If bBatchExported Then
                            Exit For
                        End If
                    Next oPayment

                    If bBatchExported Then
                        Exit For
                    End If
                Next oBatch

                ' Second pass: each batch is checked again, and only batches holding a selected
                ' payment are written.
                If bBatchExported Then

                    For Each oBatch In oBabelFile.Batches

                        bPaymentExported = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bPaymentExported = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bPaymentExported = True
                                        End If
                                    End If
                                End If
                            End If
                            If bPaymentExported Then
                                Exit For
                            End If
                        Next oPayment

                        If bPaymentExported Then

                            For Each oPayment In oBatch.Payments

                                'Only transactions in a batch which is to be exported are considered
                                bExportOK = False
                                ' Every payment in a written batch gets its Exported flag set
                                ' here, to True if selected and False otherwise. Payments in
                                ' batches that are skipped keep the flag they already had.
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportOK = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportOK = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportOK Then

                                    'Amount
                                    If oPayment.DATE_Value = "19900101" Then
                                        ' When DATE_Value equals "19900101", the payment date is
                                        ' written in its place and the last field is "S".
                                        ' Otherwise the value date is written and the last field
                                        ' is empty. The amount is formatted by
                                        ' ConvertFromAmountToString with the arguments "" and ",".
                                        oFile.WriteLine(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", ",") & ";" & oPayment.DATE_Payment & ";" & Trim(oPayment.REF_Own) & ";S")
                                    Else
                                        oFile.WriteLine(ConvertFromAmountToString(oPayment.MON_TransferredAmount, "", ",") & ";" & oPayment.DATE_Value & ";" & Trim(oPayment.REF_Own) & ";")
                                    End If

                                    ' Marks the payment as handled so later processing can tell it
                                    ' was written to this file.
                                    oPayment.Exported = True
                                Else
                                    oPayment.Exported = False
                                End If

                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As Exception

            ' oPayment is whatever payment the loops last reached, so the exception points at the
            ' item being processed when the failure happened.
            Throw New Payment.PaymentException("Function: WriteZenrevelRetur" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception was thrown, so a False result never comes from this
        ' function.
        Return True

    End Function
    ''' <summary>
    ''' Writes DEBMUL records for BabelFiles whose StatusCode is "02". Record layouts come from the
    ''' WriteValrobex_* helpers, and this function fixes their order: records 000 and 010 once per
    ''' call, then 020, 021 and 030 whenever a new group starts, then 040, the 042 records and 050
    ''' for each payment. In multi-file mode a payment must belong to client sClientNo, and the text
    ''' after "&amp;?" in its REF_Own must equal sOwnRef.
    ''' </summary>
    Function WriteValrobex_S2000_DEBMUL(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef sOwnRef As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice

        Dim oFreetext As Freetext
        Dim sOwnRefBabel As String
        Dim sTmp As String
        Dim bExportoPayment As Boolean
        Dim bExportoBabelFile As Boolean
        Dim bExportOK As Boolean
        Dim bHeaderWritten As Boolean
        ' Holds DATE_Payment as a string. It and the two values below it are set once per written
        ' payment and kept across batches and BabelFiles during the whole call, so a group can
        ' continue over a batch boundary.
        Dim dOldDate As String
        Dim sOldI_Account As String
        Dim sOldInvoiceCurrency As String
        Dim nBatchAmount As Double
        Dim sTobe_Class As String
        Dim oFileSetup As FileSetup
        Dim sCompanyNo As String = ""
        Dim sAdditionalCompanyNo As String = ""

        Try

            ' New (or at least different) Filename for each BabelFile (ImportFormat)
            ' OPEN FILE
            oFs = New Scripting.FileSystemObject
            ' Opened for appending and created if missing, so output adds to an existing file.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)

            For Each oBabelFile In oBabelFiles

                ' Reset for each BabelFile. It becomes True only in the "02" branch, so files with
                ' any other status write nothing.
                bExportoBabelFile = False

                If oBabelFile.StatusCode = "02" Then
                    '------------------------------------------
                    'Rejected file
                    '------------------------------------------
                    ' Searching after the ONE batch that has the BatchID we
                    '  want to reexport
                    For Each oBatch In oBabelFile.Batches

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not oPayment.Cancel Then
                                    If Not bMultiFiles Then
                                        bExportoBabelFile = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            ' The own reference is the text after the first "&?".
                                            ' For example, "ABC&?XY" has length 7 and "&?" at
                                            ' position 4, so Right takes 7 - 4 - 1 = 2 characters
                                            ' and gives "XY".
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sOwnRefBabel = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnRefBabel = ""
                                            End If
                                            If sOwnRefBabel = sOwnRef Then
                                                bExportoBabelFile = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If bExportoBabelFile Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportoBabelFile Then
                            Exit For
                        End If

                    Next oBatch

                Else
                    '------------------------------------------
                    ' Ordinary export/file
                    '------------------------------------------

                    ' Mark all Payments as exported
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' For any status other than "02", every payment in the file is marked
                            ' Exported without being written. bExportoBabelFile stays False, so
                            ' the writing block below is skipped.
                            oPayment.Exported = True
                        Next oPayment
                    Next oBatch

                End If

                ' Start a new BABEL FILE
                If bExportoBabelFile Then
                    sCompanyNo = ""
                    sAdditionalCompanyNo = ""
                    ' Takes company numbers from the first FileSetup whose ID equals the output ID
                    ' of the first payment in the first batch and whose CompanyNo is not empty.
                    ' CompanyNo goes into sAdditionalCompanyNo and AdditionalNo into sCompanyNo,
                    ' and they are passed to WriteValrobex_000 in that order.
                    For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                        If oFileSetup.FileSetup_ID = oBabelFile.Batches(1).Payments(1).VB_FilenameOut_ID Then
                            If Not EmptyString(oFileSetup.CompanyNo) Then
                                sAdditionalCompanyNo = oFileSetup.CompanyNo
                                sCompanyNo = oFileSetup.AdditionalNo
                                Exit For
                            End If
                        End If
                    Next

                    ' bHeaderWritten is local and never reset, so records 000 and 010 are written
                    ' once per call, from the first BabelFile that is exported. Later exported
                    ' files go straight to their batch records.
                    If Not bHeaderWritten Then
                        ' Write start BabelFile:
                        sTmp = WriteValrobex_000(oBabelFile, sCompanyNo, sAdditionalCompanyNo)
                        oFile.WriteLine(sTmp)
                        ' srart of batch
                        If oBabelFile.Batches.Count > 0 Then
                            If oBabelFile.Batches.Item(1).Payments.Count > 0 Then
                                ' The class passed to record 010 is the first six characters of
                                ' the first payment's REF_Own. It stays unset when the first batch
                                ' or its payment list is empty.
                                sTobe_Class = Left(oBabelFile.Batches.Item(1).Payments.Item(1).REF_Own, 6)
                            End If
                        End If
                        sTmp = WriteValrobex_010(oBabelFile, "DEBMUL", sTobe_Class)
                        oFile.WriteLine(sTmp)

                        bHeaderWritten = True
                    End If

                    For Each oBatch In oBabelFile.Batches

                        ' As in the first scan, a batch is written only if it holds at least one
                        ' payment that is selected and not cancelled.
                        bExportoPayment = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not oPayment.Cancel Then
                                    If Not bMultiFiles Then
                                        bExportoPayment = True
                                    Else
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sOwnRefBabel = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnRefBabel = ""
                                            End If
                                            If sOwnRefBabel = sOwnRef Then
                                                bExportoPayment = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If

                            If bExportoPayment Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportoPayment Then

                            For Each oPayment In oBatch.Payments

                                bExportOK = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    ' A cancelled payment that has the matching output ID is
                                    ' marked Exported but never written, so it is not picked up
                                    ' again.
                                    If Not oPayment.Cancel Then
                                        If Not bMultiFiles Then
                                            bExportOK = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sOwnRefBabel = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sOwnRefBabel = ""
                                                End If
                                                If sOwnRefBabel = sOwnRef Then
                                                    bExportOK = True
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Cancelled, not to be exported again
                                        oPayment.Exported = True
                                    End If
                                End If

                                ' A new group (records 020, 021 and 030) starts when the account,
                                ' payment date or invoice currency differs from the last written
                                ' payment. A PayType "I" payment always starts its own group. The
                                ' batch amount for record 020 comes from
                                ' CalculateValrobex_BatchAmount, which is given the whole file
                                ' set, the current file, the batch and the payment.
                                If bExportOK Then

                                    'Test if account, date og currency has shifted
                                    If oPayment.I_Account <> sOldI_Account Or oPayment.DATE_Payment <> dOldDate Or oPayment.MON_InvoiceCurrency <> sOldInvoiceCurrency Or oPayment.PayType = "I" Then
                                        'Write Batch
                                        nBatchAmount = CalculateValrobex_BatchAmount(oBabelFiles, oBabelFile, oBatch, oPayment)
                                        sTmp = WriteValrobex_020(oBatch, oPayment, nBatchAmount)
                                        oFile.WriteLine(sTmp)

                                        sTmp = WriteValrobex_021(oBatch, oPayment, "")
                                        oFile.WriteLine(sTmp)

                                        sTmp = WriteValrobex_030(oBatch, oPayment)
                                        oFile.WriteLine(sTmp)

                                    End If

                                    ' These values are saved after the group check, so the next
                                    ' payment is compared with this one.
                                    sOldI_Account = oPayment.I_Account
                                    dOldDate = oPayment.DATE_Payment
                                    sOldInvoiceCurrency = oPayment.MON_InvoiceCurrency

                                    ' MetodeKode
                                    ' Method will vary as oPayment.PaymentType varies!
                                    sTmp = WriteValrobex_040(oPayment)
                                    oFile.WriteLine(sTmp)
                                    ' Payments with PayType "I" get records 042_36, 042_60 and
                                    ' 042_98. All other payments get only 042_60. Both paths pass
                                    ' 0 to WriteValrobex_042_60.
                                    If oPayment.PayType = "I" Then
                                        sTmp = WriteValrobex_042_36(oPayment)
                                        oFile.WriteLine(sTmp)

                                        sTmp = WriteValrobex_042_60(oPayment, 0)
                                        oFile.WriteLine(sTmp)

                                        sTmp = WriteValrobex_042_98(oPayment)
                                        oFile.WriteLine(sTmp)
                                    Else
                                        sTmp = WriteValrobex_042_60(oPayment, 0)
                                        oFile.WriteLine(sTmp)
                                    End If

                                    ' Line 50
                                    sTmp = WriteValrobex_050(oPayment)
                                    oFile.WriteLine(sTmp)

                                    ' Only payments that were actually written are marked here.
                                    ' Unselected payments in written batches keep their earlier
                                    ' flag.
                                    oPayment.Exported = True

                                End If ' If bExportOK Then
                            Next oPayment

                        End If
                    Next oBatch
                End If

            Next oBabelFile

        Catch ex As Exception

            ' The wrapped exception carries the payment the loops last reached and the output file
            ' name.
            Throw New Payment.PaymentException("Function: WriteValrobex_S2000_DEBMUL" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Like WriteZenrevelRetur, this returns True whenever no exception was raised.
        Return True

    End Function

#End Region

End Module
