' Writes payment data from the in-memory BabelFiles tree as quoted, comma-separated bank records
' (CMBO, CMUO, CMFI, CMSI, COLDEBITOR and a KOMMAMFB reversal record) and as a fixed-width SUS
' file of 05/30/36/80 records. Every writer appends to sFilenameOut and walks BabelFile, then
' Batch, then Payment, then Invoice. It first checks whether a BabelFile, and then each batch,
' holds a payment whose VB_FilenameOut_ID equals iFormat_ID, also requiring a matching I_Account
' and REF_Own when bMultiFiles is set, before it writes that batch's matching payments. Written
' payments and invoices are flagged Exported, and every writer except COLDEBITOR skips payments
' already flagged, so a payment seen by several calls is written once. Errors are rethrown,
' wrapped in Payment.PaymentException by all writers except the SUS one, and a call that returns
' always returns True.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' Option Compare Text at the top makes every string = and &lt;&gt; in this module
''' case-insensitive, so tests such as PayType = "S", PayType &lt;&gt; "I" or the account and
''' own-reference matches also accept lower-case values.
''' </summary>
Module WriteDanskebankLokaleDanske

    ''' <summary>
    ''' Writes one line per selected payment or invoice, branching on StatusCode. Any status other
    ''' than 00 and 01 gives one KOMMAMFB reversal line per payment. Status 01 is flagged exported
    ''' with no output. Status 00 gives one CMUO line per unexported invoice when PayType is I, and
    ''' one CMBO line per unexported invoice for every other pay type. sSpecial only chooses between
    ''' the quoted and fixed-width layouts of the reversal line, and eBank only decides whether the
    ''' receiver name fills the CMBO name field for payments with an account.
    ''' </summary>
    Public Function WriteDanskeBankCMBOCMUO(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal eBank As BabelFiles.Bank, ByVal sSpecial As String) As Boolean
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim oFs As New Scripting.FileSystemObject
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        ' Set to True as soon as the file is opened. Together with bCMBO it decides at the end
        ' whether the output file is deleted because this call wrote nothing.
        Dim bFileStartWritten As Boolean = False
        Dim nFreetexts As Integer
        ' Filled on the first reversal of the call and reused afterwards. Every KOMMAMFB line
        ' written by one call therefore carries the same transaction number and the same two
        ' timestamps, even across BabelFiles.
        Dim sREF_Special As String = ""
        Dim sMessageToBank As String
        Dim oFreetext As Freetext
        '20200810
        Dim sOCR_REGType As String
        ' Set by every written line of any record type. It stays False when every selected payment
        ' has status 01, and that leads to the output file being deleted below.
        Dim bCMBO As Boolean = False
        Dim bIsVismaIntegrator As Boolean
        ' Evaluated once per call. When True, the CMBO reference field becomes customer
        ' number/invoice number plus the receiver name, and the CMUO reason-for-transfer field
        ' takes the first 20 characters of the receiver name instead of REF_Own.
        bIsVismaIntegrator = IsThisVismaIntegrator()

        Try

            bExportoBabel = False

            ' ForAppending with create set to True creates a missing file and keeps the content of
            ' an existing one, placing the new lines after it.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
            bFileStartWritten = True

            ' Selection runs on three levels. A whole BabelFile is skipped unless one of its
            ' batches has a matching payment, a batch is skipped unless it has one itself, and
            ' inside a chosen batch each payment is tested again on its own.
            For Each oBabelFile In oBabelFiles
                ' Reset for each BabelFile so that a match found in an earlier file does not open
                ' later files.
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Match rule used by every scan in this method: the payment is routed to
                        ' this format, has not been exported yet, and in multi-file mode also
                        ' carries exactly this debit account and this own reference.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                                ' Exit For leaves only the payment loop. The test after the loop
                                ' then breaks out of the batch loop too, because one match is
                                ' enough to take the file.
                                Exit For
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportoBabel = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next oPayment
                    ' Stops scanning batches as soon as one matching payment has been found in
                    ' this BabelFile.
                    If bExportoBabel Then
                        Exit For
                    End If
                Next oBatch

                ' Second pass over the same BabelFile. The per-batch scan below repeats the match
                ' test, so batches without any matching payment are passed over entirely.
                If bExportoBabel Then

                    For Each oBatch In oBabelFile.Batches
                        ' Reset for each batch so that a batch is judged only on its own payments.
                        bExportoBabel = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                If Not bMultiFiles Then
                                    bExportoBabel = True
                                    Exit For
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBabel = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next oPayment

                        If Not bExportoBabel Then
                            bExportoBabel = False
                        Else
                            ' Per-payment pass. The flag is reset for every payment, so only
                            ' payments that meet the match rule reach the writers. The others in
                            ' the same batch are left untouched and unexported.
                            For Each oPayment In oBatch.Payments
                                bExportoBabel = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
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

                                ' Everything below runs only for matching payments. The status
                                ' decides the record type: reversal, silent consumption (01) or a
                                ' normal CMBO/CMUO export (00).
                                If bExportoBabel Then

                                    '20200810
                                    If oPayment.StatusCode <> "00" And oPayment.StatusCode <> "01" Then
                                        'Reverering
                                        If EmptyString(sREF_Special) Then
                                            'Transaksjonsnummer-Henter første som blir eksportert
                                            sREF_Special = CreateMessageReference(oBabelFile, 0)

                                            'Alternativ transaksjonsnummer
                                            sOCR_REGType = PadRight(Format(Now, "yyyyMMddHHmm"), 12, "0")
                                            ' Both timestamps come from the clock at the first
                                            ' reversal. sOCR_REGType is yyyyMMddHHmm, 12
                                            ' characters. sMessageToBank is
                                            ' yyyy-MM-dd-HH.mm.ss.ffffff, which is 10 + 1 + 8 + 1
                                            ' + 6 = 26 characters, so the pad to 26 with "0" only
                                            ' acts if the format yields fewer.
                                            sMessageToBank = PadRight(Format(Now, "yyyy-MM-dd-HH.mm.ss.ffffff"), 26, "0")
                                        End If

                                        ' sSpecial selects the layout of the reversal line. The
                                        ' exact value tested here gives a quoted, comma-separated
                                        ' line; any other value, including empty, gives the
                                        ' fixed-width line built in the Else branch.
                                        If sSpecial = "DK_VALROBEX_CMBO" Then
                                            'ProjektType
                                            sLine = ""
                                            ' Quoted layout. Every field, including the last, is
                                            ' written as "value" followed by a comma, so the
                                            ' finished line ends with a comma.
                                            sLine = """KOMMAMFB"","
                                            'Henter transaksjonsnummer
                                            If sREF_Special.Length > 35 Then
                                                ' The transaction number is cut to 35 characters;
                                                ' for example, a 40-character reference keeps only
                                                ' its first 35.
                                                sLine = sLine & """" & sREF_Special.Substring(0, 35) & ""","
                                            Else
                                                sLine = sLine & """" & sREF_Special & ""","
                                            End If
                                            sLine = sLine & """" & sOCR_REGType & ""","
                                            ' Empty field between the alternative transaction
                                            ' number and the two own-reference fields.
                                            sLine = sLine & """" & ""","
                                            ' The trimmed REF_Own of the payment is written into
                                            ' two consecutive fields.
                                            sLine = sLine & """" & oPayment.REF_Own.Trim & ""","
                                            sLine = sLine & """" & oPayment.REF_Own.Trim & ""","
                                            ' Status 02 is coded ST. Every other reversal status
                                            ' (anything except 00, 01 and 02) is coded 2.
                                            If oPayment.StatusCode = "02" Then
                                                sLine = sLine & """" & "ST" & ""","
                                            Else
                                                sLine = sLine & """" & "2" & ""","
                                            End If
                                            sLine = sLine & """" & sMessageToBank & ""","

                                            ' For status 02 the unique-ID field and the four
                                            ' text/language fields are written as five empty
                                            ' fields. Other statuses also write five fields here
                                            ' (K1234, text, DA, text, EN), so both variants keep
                                            ' the same field count.
                                            If oPayment.StatusCode = "02" Then

                                                'unik-ID
                                                sLine = sLine & """" & "" & """" & ","
                                                sLine = sLine & """" & "" & """" & ","
                                                sLine = sLine & """" & "" & """" & ","
                                                sLine = sLine & """" & "" & """" & ","
                                                sLine = sLine & """" & "" & """" & ","
                                            Else
                                                ' K1234 is a fixed literal written for every
                                                ' reversal whose status is not 02.
                                                sLine = sLine & """" & "K1234" & """" & ","

                                                '20210514 - Also, earlier we were expecting a Line column that would separate merchant reference and text, but that seems to have changed on the Danske Bank side. Now the merchant reference is provided in the data under a ST column as text. And the remaining text in the data under a TE column as text.
                                                Dim sFreetext As String = ""
                                                ' Text source: StatusText when it is set. Otherwise
                                                ' all freetexts of all invoices are joined, each
                                                ' trimmed and preceded by a space; the leading space
                                                ' this produces is removed by the Trim below.
                                                If EmptyString(oPayment.StatusText) Then
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sFreetext = sFreetext & " " & oFreetext.Text.Trim
                                                        Next oFreetext
                                                    Next oInvoice
                                                Else
                                                    sFreetext = oPayment.StatusText.Trim
                                                End If
                                                If Not EmptyString(sFreetext) Then
                                                    sFreetext = sFreetext.Trim
                                                    ' Text longer than 70 characters is cut to its first
                                                    ' 70, and the same text goes into both the DA and
                                                    ' the EN text field. For example, a 90-character
                                                    ' status text yields two identical 70-character
                                                    ' fields.
                                                    If sFreetext.Length > 70 Then
                                                        sLine = sLine & """" & sFreetext.Substring(0, 70) & ""","
                                                        sLine = sLine & """" & "DA" & ""","
                                                        sLine = sLine & """" & sFreetext.Substring(0, 70) & ""","
                                                        sLine = sLine & """" & "EN" & ""","
                                                    Else
                                                        sLine = sLine & """" & sFreetext & ""","
                                                        sLine = sLine & """" & "DA" & ""","
                                                        sLine = sLine & """" & sFreetext & ""","
                                                        sLine = sLine & """" & "EN" & ""","
                                                    End If
                                                Else
                                                    ' With no text at all, the two text fields are
                                                    ' written empty but the DA and EN codes are still
                                                    ' written, keeping the field count fixed.
                                                    sLine = sLine & """" & "" & """" & ","
                                                    sLine = sLine & """" & "DA" & """" & ","
                                                    sLine = sLine & """" & "" & """" & ","
                                                    sLine = sLine & """" & "EN" & """" & ","
                                                End If
                                            End If
                                            ' Closing empty field, written after both the 02 and
                                            ' the other variant.
                                            sLine = sLine & """" & "" & """" & ","
                                        Else

                                            ' Fixed-width layout. Fields are concatenated without
                                            ' separators and their widths come from the PadLeft
                                            ' calls and the Space counts, so any piece whose
                                            ' length changes shifts every later position in the
                                            ' line.
                                            sLine = ""
                                            sLine = "KOMMAMFB"
                                            sLine = sLine & PadLeft(sREF_Special, 35, " ")
                                            ' The alternative transaction number is written here
                                            ' as it comes from its 12-character format, and again
                                            ' two fields later padded to 35.
                                            sLine = sLine & sOCR_REGType
                                            sLine = sLine & Space(35)
                                            sLine = sLine & PadLeft(sOCR_REGType, 35, " ")
                                            sLine = sLine & PadLeft(oPayment.REF_Own.Trim, 35, " ")

                                            ' Same status coding as the quoted layout: ST for 02
                                            ' and 2 for the others, each given width 6.
                                            If oPayment.StatusCode = "02" Then
                                                sLine = sLine & PadLeft("ST", 6, " ")
                                            Else
                                                sLine = sLine & PadLeft("2", 6, " ")
                                            End If

                                            sLine = sLine & sMessageToBank

                                            ' In this layout K1234 is written for status 02 as
                                            ' well, not only for the other statuses.
                                            sLine = sLine & PadLeft("K1234", 6, " ")

                                            ' Status 02 gets two blank 70-character text fields,
                                            ' while the DA and EN codes are still written after
                                            ' each.
                                            If oPayment.StatusCode = "02" Then
                                                sLine = sLine & Space(70)
                                                sLine = sLine & PadLeft("DA", 2, " ")
                                                sLine = sLine & Space(70)
                                                sLine = sLine & PadLeft("EN", 2, " ")
                                            Else
                                                Dim sFreetext As String = ""
                                                ' Text source as in the quoted layout, but here the
                                                ' freetexts are joined with no separator and are not
                                                ' trimmed.
                                                If EmptyString(oPayment.StatusText) Then
                                                    For Each oInvoice In oPayment.Invoices
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sFreetext = sFreetext & oFreetext.Text
                                                        Next oFreetext
                                                    Next
                                                Else
                                                    sFreetext = oPayment.StatusText.Trim
                                                End If
                                                ' The same text is written into both language
                                                ' fields, each time given width 70.
                                                sLine = sLine & PadLeft(sFreetext, 70, " ")
                                                sLine = sLine & PadLeft("DA", 2, " ")
                                                sLine = sLine & PadLeft(sFreetext, 70, " ")
                                                sLine = sLine & PadLeft("EN", 2, " ")
                                            End If

                                            ' Closing filler of 35 spaces.
                                            sLine = sLine & Space(35)

                                        End If

                                        ' The finished reversal line is written as one line of the
                                        ' output file.
                                        If Len(sLine) > 0 Then
                                            oFile.WriteLine((sLine))
                                        End If

                                        ' A reversal flags the payment and every one of its
                                        ' invoices as exported, whether or not each invoice
                                        ' contributed text.
                                        oPayment.Exported = True
                                        For Each oInvoice In oPayment.Invoices
                                            oInvoice.Exported = True
                                        Next oInvoice

                                        ' Any written line keeps the output file from being
                                        ' deleted at the end of the call.
                                        bCMBO = True

                                    ElseIf oPayment.StatusCode = "01" Then
                                        ' Status 01 payments are consumed without output. They and
                                        ' their invoices are flagged exported so later calls skip
                                        ' them, but bCMBO is not set, so a run that meets only 01
                                        ' payments deletes the file.
                                        oPayment.Exported = True
                                        For Each oInvoice In oPayment.Invoices
                                            oInvoice.Exported = True
                                        Next oInvoice

                                    Else

                                        If oPayment.PayType <> "I" Then
                                            Dim sI_AccountNo As String = Trim(oPayment.I_Account)
                                            Dim sE_AccountNo As String = Trim(oPayment.E_Account)
                                            Dim sE_Name As String = Trim(Left(oPayment.E_Name, 35))
                                            Dim nAmount As Double
                                            Dim sDate As String
                                            Dim iInvCounter As Integer
                                            ' One CMBO line per invoice that is not yet flagged.
                                            ' Invoices flagged earlier are skipped, so an invoice
                                            ' is never written twice by this branch.
                                            For iInvCounter = 1 To oPayment.Invoices.Count

                                                oInvoice = oPayment.Invoices.Item(iInvCounter)
                                                If Not oInvoice.Exported Then
                                                    nAmount = oInvoice.MON_InvoiceAmount
                                                    ' DATE_Payment is read as eight characters with the
                                                    ' year first: the last two characters, then
                                                    ' characters 5 and 6, then the first four. So
                                                    ' yyyyMMdd becomes ddMMyyyy.
                                                    sDate = Right(oPayment.DATE_Payment, 2) & Mid(oPayment.DATE_Payment, 5, 2) & Left(oPayment.DATE_Payment, 4)

                                                    sLine = """CMBO"","
                                                    sLine = sLine & """" & sI_AccountNo & ""","
                                                    ' Receiver account field. FIK payments get IK in
                                                    ' front of the account, an empty account becomes the
                                                    ' word CHECK, and all other accounts are written as
                                                    ' they are or zero-padded.
                                                    If IsFIK(oPayment.PayCode) Then
                                                        sLine = sLine & """IK" & sE_AccountNo & ""","
                                                    ElseIf Len(sE_AccountNo) = 0 Then
                                                        sLine = sLine & """" & "CHECK" & ""","
                                                    Else
                                                        ' Padding applies only when the first two characters
                                                        ' are not numeric and the length is 6 to 13. Zeros
                                                        ' are inserted after the fourth character until the
                                                        ' length is 14: AB123456 (8 characters) becomes AB12
                                                        ' + 000000 + 3456 = AB120000003456. Accounts of 5 or
                                                        ' fewer, or 14 or more, characters pass unchanged.
                                                        If Not IsNumeric(Left$(sE_AccountNo, 2)) Then
                                                            If Len(sE_AccountNo) < 14 And Len(sE_AccountNo) > 5 Then
                                                                sE_AccountNo = Left$(sE_AccountNo, 4) & New String("0"c, (14 - (Len(sE_AccountNo)))) & Right$(sE_AccountNo, Len(sE_AccountNo) - 4)
                                                            End If
                                                        End If
                                                        sLine = sLine & """" & sE_AccountNo & ""","
                                                    End If
                                                    '20131024
                                                    sLine = sLine & """" & Format$(nAmount / 100, "###0.00") & ""","

                                                    sLine = sLine & """" & sDate & ""","
                                                    ' Currency comes from MON_TransferCurrency here,
                                                    ' whereas the CMUO line uses MON_InvoiceCurrency.
                                                    sLine = sLine & """" & oPayment.MON_TransferCurrency & ""","
                                                    sLine = sLine & """" & "" & ""","     'OCRText
                                                    ' Receiver account type. The special cargo value
                                                    ' checked here forces U. Otherwise pay code 250 and
                                                    ' FIK payments give N, and everything else gives U.
                                                    If UCase(oPayment.Cargo.Special) = "TORDELIX_DANMARK" Then
                                                        'Receiver account type - Q=IBAN, O=no IBAN, U=Bank/UK
                                                        sLine = sLine & """" & "U" & ""","
                                                    Else
                                                        If oPayment.PayCode = "250" Or IsFIK(oPayment.PayCode) Then '20170907 - Added fik
                                                            sLine = sLine & """" & "N" & ""","
                                                        Else
                                                            sLine = sLine & """" & "U" & ""","
                                                        End If
                                                    End If
                                                    sLine = sLine & """" & "" & ""","    'BESTMARK - Legges ikke inn
                                                    sLine = sLine & """" & "" & ""","    'Lager
                                                    sLine = sLine & """" & "" & ""","    'Ordrenr.
                                                    sLine = sLine & """" & "" & ""","    'Dato Kilden
                                                    'WTX - Vat Treatment Code, Segment VTX
                                                    sLine = sLine & """" & "N" & ""","
                                                    sLine = sLine & """" & "" & ""","    'WCF ??
                                                    sLine = sLine & """" & "" & ""","    'WIT ??
                                                    'LO - Receiver account type, Segment ACC
                                                    If EmptyString(oPayment.E_Account) Or UCase(oPayment.Cargo.Special) = "TORDELIX_DANMARK" Then
                                                        'Name of receiver, Segment NMTA
                                                        sLine = sLine & """" & Trim(oPayment.E_Name) & ""","
                                                        'Address 1-3 of receiver, Segment NMTA
                                                        sLine = sLine & """" & Trim(oPayment.E_Adr1) & ""","
                                                        sLine = sLine & """" & Trim(oPayment.E_Adr2) & ""","
                                                        'Address line 3, Segment NMTA = Zip + Town or just Address3
                                                        If Len(oPayment.E_Zip) > 0 Then
                                                            sLine = sLine & """" & Trim(oPayment.E_Adr3) & " " & oPayment.E_City & ""","
                                                        Else
                                                            sLine = sLine & """" & Trim(oPayment.E_Adr3) & ""","
                                                        End If
                                                    Else
                                                        'Name of receiver, Segment NMTA
                                                        '20080304 - changed to export name if SEB, due to an error in the SEB-converter
                                                        If IsSEB(eBank) Then
                                                            ' When the payment has an account (and no special
                                                            ' cargo value), the three address fields stay empty.
                                                            ' The receiver name is written only when
                                                            ' IsSEB(eBank) is True.
                                                            sLine = sLine & """" & Trim(oPayment.E_Name) & ""","
                                                        Else
                                                            sLine = sLine & """" & "" & ""","
                                                        End If
                                                        'Address 1-3 of receiver, Segment NMTA
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                    End If

                                                    'REF (Own) - UDF-FACTORINGNO
                                                    '20200227 - Entries from CMBO and CMUO, samme feltet, full ledetekst..
                                                    'TORDELIX_DANMARK - payment.Ref_Own
                                                    'Alle andre - invoice.Ref_Own
                                                    If bIsVismaIntegrator Then
                                                        ' Reference field with three sources. With the
                                                        ' integrator flag it is customer number, a slash,
                                                        ' invoice number, a space and the receiver name,
                                                        ' e.g. 1001/55 Name. Otherwise it is the payment's
                                                        ' REF_Own for the special cargo value and the
                                                        ' invoice's REF_Own for all others.
                                                        sLine = sLine & """" & Trim$(oInvoice.CustomerNo) & "/" & Trim$(oInvoice.InvoiceNo) & " " & Trim$(oPayment.E_Name) & ""","
                                                    Else
                                                        '20200820
                                                        If UCase(oPayment.Cargo.Special) = "TORDELIX_DANMARK" Then
                                                            sLine = sLine & """" & Trim(oPayment.REF_Own) & ""","
                                                        Else
                                                            sLine = sLine & """" & Trim(oInvoice.REF_Own) & ""","
                                                        End If
                                                    End If

                                                    'UNDEFINED
                                                    sLine = sLine & """" & "" & ""","

                                                    'MESSAGE-CHOICE - UDF-MESSCHOICE
                                                    sLine = sLine & """" & Trim(oPayment.Text_E_Statement) & ""","

                                                    ' FIK payments split the invoice Unique_Id: its
                                                    ' first two characters go into one field and the
                                                    ' rest, from character 3, into the next. For
                                                    ' example, 71123456 gives 71 and 123456. Other pay
                                                    ' codes write two empty fields, so the count stays
                                                    ' the same.
                                                    If IsFIK(oPayment.PayCode) Then
                                                        sLine = sLine & """" & Left(oInvoice.Unique_Id, 2) & ""","
                                                        sLine = sLine & """" & Mid(oInvoice.Unique_Id, 3) & ""","
                                                    Else
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                    End If

                                                    sLine = sLine & """" & "" & ""","    'BETALERID? Legges ikke inn
                                                    sLine = sLine & """" & "" & ""","    'KREDITNITIFIKASJON? laegges ikke inn

                                                    'TEXT-FORPAYMENT - TEX-INVP
                                                    If Not IsFIK(oPayment.PayCode) Then
                                                        ' FIK payments get no freetext fields. For others
                                                        ' the counter starts at 27 and the loop stops once
                                                        ' it would pass 67, so at most 40 freetexts (counter
                                                        ' values 28 to 67) are appended, each cut to 35
                                                        ' characters and trimmed. The field count therefore
                                                        ' varies with the invoice's freetexts.
                                                        nFreetexts = 27
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            nFreetexts = nFreetexts + 1
                                                            If nFreetexts > 67 Then Exit For
                                                            sLine = sLine & """" & Trim(Left(oFreetext.Text, 35)) & ""","
                                                        Next oFreetext
                                                    End If

                                                    If Len(sLine) > 0 Then
                                                        oFile.WriteLine((sLine))
                                                    End If

                                                    ' The payment is flagged as soon as one of its
                                                    ' invoices is written. A payment whose invoices were
                                                    ' all flagged earlier is not touched here.
                                                    oPayment.Exported = True
                                                    oInvoice.Exported = True
                                                    bCMBO = True


                                                End If
                                            Next iInvCounter


                                        Else

                                            ' CMUO branch: one international line per unflagged
                                            ' invoice. The date handling is the same as for CMBO,
                                            ' but the receiver account is written as it is,
                                            ' without padding.
                                            Dim sI_AccountNo As String = Trim(oPayment.I_Account)
                                            Dim sE_AccountNo As String = Trim(oPayment.E_Account)
                                            Dim sE_Name As String = Trim(Left(oPayment.E_Name, 35))
                                            Dim nAmount As Double
                                            Dim sDate As String
                                            Dim iInvCounter As Integer
                                            For iInvCounter = 1 To oPayment.Invoices.Count
                                                oInvoice = oPayment.Invoices.Item(iInvCounter)
                                                If Not oInvoice.Exported Then
                                                    ' The amount is read through
                                                    ' Invoices.Item(iInvCounter), which is the same
                                                    ' invoice already held in oInvoice.
                                                    nAmount = oPayment.Invoices.Item(iInvCounter).MON_InvoiceAmount
                                                    ' Same day-month-year reordering as the CMBO line,
                                                    ' with Mid(...,1,4) taking the year in place of
                                                    ' Left(...,4).
                                                    sDate = Right$(oPayment.DATE_Payment, 2) & Mid$(oPayment.DATE_Payment, 5, 2) & Mid$(oPayment.DATE_Payment, 1, 4)

                                                    sLine = """CMUO"","
                                                    sLine = sLine & """" & sI_AccountNo & ""","
                                                    sLine = sLine & """" & sE_AccountNo & ""","
                                                    sLine = sLine & """" & oPayment.MON_InvoiceCurrency & ""","
                                                    '20131024
                                                    sLine = sLine & """" & Format$(nAmount / 100, "###0.00") & ""","
                                                    sLine = sLine & """" & "" & ""","     'OCRText?
                                                    sLine = sLine & """" & sDate & ""","

                                                    ' Priority field: 3 when Priority is set. Otherwise
                                                    ' it is 1 when the receiver has an account and empty
                                                    ' when the account is empty.
                                                    If oPayment.Priority = True Then
                                                        'Pri - Centralbank Area Code, 1 for IN-payments, 3 for UT-paymnets
                                                        sLine = sLine & """" & "3" & ""","
                                                    Else
                                                        'Pri - Centralbank Area Code, 1 for IN-payments, 3 for UT-paymnets
                                                        If EmptyString(oPayment.E_Account) Then
                                                            sLine = sLine & """" & "" & ""","
                                                        Else
                                                            sLine = sLine & """" & "1" & ""","
                                                        End If
                                                    End If
                                                    'ULT - Ultimate Party, Payee
                                                    sLine = sLine & """" & Trim(oPayment.E_Name) & ""","
                                                    sLine = sLine & """" & Trim(oPayment.E_Adr1) & ""","
                                                    sLine = sLine & """" & Trim(oPayment.E_Adr2) & ""","
                                                    sLine = sLine & """" & Trim(oPayment.E_Adr3) & ""","
                                                    'TO - Transfer Originator
                                                    sLine = sLine & """" & Trim(oPayment.BANK_Name) & ""","
                                                    ' The transfer-originator fields carry the receiver
                                                    ' bank's name and three address lines, each trimmed.
                                                    sLine = sLine & """" & Trim(oPayment.BANK_Adr1) & ""","
                                                    sLine = sLine & """" & Trim(oPayment.BANK_Adr2) & ""","
                                                    sLine = sLine & """" & Trim(oPayment.BANK_Adr3) & ""","

                                                    'OPT - Option/Instruction Indicator  - Code for options
                                                    If oPayment.MON_ChargeMeDomestic = True And oPayment.MON_ChargeMeAbroad = False Then
                                                        ' Charge code: 1 when only domestic charges are paid
                                                        ' by the sender, 2 when both domestic and foreign
                                                        ' charges are, and 3 in every other combination,
                                                        ' including foreign charges alone or neither.
                                                        sLine = sLine & """" & "1" & ""","
                                                    ElseIf oPayment.MON_ChargeMeDomestic = True And oPayment.MON_ChargeMeAbroad = True Then
                                                        sLine = sLine & """" & "2" & ""","
                                                    Else
                                                        sLine = sLine & """" & "3" & ""","       'OUR
                                                    End If           'Code for options

                                                    ' 27.04.06 - handle no freetext article
                                                    If oInvoice.Freetexts.Count < 5 Then
                                                        'SRI - Supplementary Remit Info
                                                        If oInvoice.Freetexts.Count > 0 Then
                                                            ' With fewer than five freetexts, up to four are
                                                            ' written, one per field, trimmed but not shortened.
                                                            ' Missing ones become empty fields, so there are
                                                            ' always exactly four remittance fields.
                                                            sLine = sLine & """" & Trim(oInvoice.Freetexts.Item(1).Text) & ""","
                                                        Else
                                                            sLine = sLine & """" & "" & ""","
                                                        End If
                                                        If oInvoice.Freetexts.Count > 1 Then
                                                            sLine = sLine & """" & Trim(oInvoice.Freetexts.Item(2).Text) & ""","
                                                        Else
                                                            sLine = sLine & """" & "" & ""","
                                                        End If
                                                        If oInvoice.Freetexts.Count > 2 Then
                                                            sLine = sLine & """" & Trim(oInvoice.Freetexts.Item(3).Text) & ""","
                                                        Else
                                                            sLine = sLine & """" & "" & ""","
                                                        End If
                                                        If oInvoice.Freetexts.Count > 3 Then
                                                            sLine = sLine & """" & Trim(oInvoice.Freetexts.Item(4).Text) & ""","
                                                        Else
                                                            sLine = sLine & """" & "" & ""","
                                                        End If
                                                    Else
                                                        ' With five or more freetexts, they are trimmed,
                                                        ' joined without separators and cut into four
                                                        ' 35-character slices, and anything past 140
                                                        ' characters is dropped. For example, five
                                                        ' 30-character texts give 150 characters: the fields
                                                        ' hold characters 1-35, 36-70, 71-105 and 106-140,
                                                        ' and the last 10 are not written.
                                                        Dim sFreetext As String = ""
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sFreetext = sFreetext & Trim(oFreetext.Text)
                                                        Next
                                                        ' First 35
                                                        sLine = sLine & """" & Left(sFreetext, 35) & ""","
                                                        sFreetext = Mid(sFreetext, 36)
                                                        ' Next 35
                                                        sLine = sLine & """" & Left(sFreetext, 35) & ""","
                                                        sFreetext = Mid(sFreetext, 36)
                                                        ' Next 35
                                                        sLine = sLine & """" & Left(sFreetext, 35) & ""","
                                                        sFreetext = Mid(sFreetext, 36)
                                                        ' Next 35
                                                        sLine = sLine & """" & Left(sFreetext, 35) & ""","
                                                    End If

                                                    ' 05.10.2006 - legg inn notification vedr nettobeløp
                                                    sLine = sLine & """" & Left(oPayment.NOTI_NotificationMessageToBank, 35) & ""","
                                                    ' The notification message is split into three
                                                    ' 35-character slices starting at characters 1, 36
                                                    ' and 71. Text beyond character 105 is not written,
                                                    ' and a short message leaves the later slices empty.
                                                    sLine = sLine & """" & Mid(oPayment.NOTI_NotificationMessageToBank, 36, 35) & ""","
                                                    sLine = sLine & """" & Mid(oPayment.NOTI_NotificationMessageToBank, 71, 35) & ""","

                                                    sLine = sLine & """" & "" & ""","         'OPL - Own party 1
                                                    sLine = sLine & """" & "" & ""","         'OPL - Own party 2
                                                    'ECI, CXR - Contract reference
                                                    If oPayment.FRW_ForwardContractRate > 0 Then
                                                        ' Forward contract rate and agreed exchange rate are
                                                        ' held multiplied by 100 and written with four
                                                        ' decimals; for example, 74500 becomes 745.0000. A
                                                        ' value of zero or less gives an empty field.
                                                        sLine = sLine & """" & Format$(oPayment.FRW_ForwardContractRate / 100, "####.0000") & ""","
                                                    Else
                                                        sLine = sLine & """" & "" & ""","
                                                    End If
                                                    'ECI, XRT - Contract reference Exchange Rate
                                                    If oPayment.ERA_ExchRateAgreed > 0 Then
                                                        sLine = sLine & """" & Format$(oPayment.ERA_ExchRateAgreed / 100, "####.0000") & ""","
                                                    Else
                                                        sLine = sLine & """" & "" & ""","
                                                    End If


                                                    sLine = sLine & """" & "" & ""","         'UNDEFINED
                                                    'FCO, NAD, Country Sub Division Code, coded
                                                    '20120328 - Took away the First(Country) part of the string,
                                                    'due to that some banks (ICBC) will not take this export.
                                                    'New Regulations demands the Country-code, but states further that
                                                    'ICBC don't want a Country in the E_Adress.
                                                    '20131024 - New:
                                                    sLine = sLine & """" & oPayment.E_CountryCode & ""","

                                                    sLine = sLine & """" & "" & ""","         'FCO, NAD, Country Sub Division Code, Name
                                                    sLine = sLine & """" & "" & ""","         'ACI, CAV - Addl Customer Information
                                                    sLine = sLine & """" & "" & ""","         'FII, BAF - Account Identifier
                                                    sLine = sLine & """" & "" & ""","         'LOC - Place - Agreement Location
                                                    sLine = sLine & """" & "" & ""","         'MEA, AAA - Report No
                                                    sLine = sLine & """" & "" & ""","         'MEA, AAR - Report Type
                                                    sLine = sLine & """" & "" & ""","         'MEA, AAS - Report Date
                                                    sLine = sLine & """" & "" & ""","         'GEI, B12 - Fiscal Identification code
                                                    'GEI, B08 - Reason for Transfer Code (Slett denne for CMUO da de to skal ta den påfølgende)
                                                    If bIsVismaIntegrator Then
                                                        ' Reason-for-transfer field: the first 20 characters
                                                        ' of the receiver name with the integrator flag,
                                                        ' otherwise the first 20 of the payment's REF_Own,
                                                        ' trimmed after cutting.
                                                        sLine = sLine & """" & Trim$(Left$(oPayment.E_Name, 20)) & ""","
                                                    Else
                                                        sLine = sLine & """" & Trim$(Left$(oPayment.REF_Own, 20)) & ""","
                                                    End If
                                                    sLine = sLine & """" & "" & ""","         'RFF, PC - Previous Payment ID
                                                    sLine = sLine & """" & "" & ""","         'STC, OO1 - Reference Date Qualifier
                                                    sLine = sLine & """" & "" & ""","         'RFF, D5 - Organisation code
                                                    ' The GIS field is always written as 1, between
                                                    ' blocks of empty fields that keep the positions of
                                                    ' the later fields fixed.
                                                    sLine = sLine & """" & "1" & ""","       'GIS, xxx
                                                    sLine = sLine & """" & "" & ""","         'QTY, ISO Currency Amount + OOQ
                                                    sLine = sLine & """" & "" & ""","         'DTM
                                                    sLine = sLine & """" & "" & ""","         'RFF, XXX
                                                    sLine = sLine & """" & "" & ""","         'TDT, TT - Account no ibn
                                                    sLine = sLine & """" & "" & ""","         'TDT, IB - Financial Institution Name
                                                    sLine = sLine & """" & "" & ""","         'ADR
                                                    sLine = sLine & """" & "" & ""","         'TXR, TXP
                                                    'FII, BF = FIK medium ID, applies to Norway
                                                    sLine = sLine & """" & Trim(oPayment.BANK_SWIFTCode) & ""","    'FII, BF
                                                    'Kode for Bank BranchType
                                                    If oPayment.BANK_BranchType > BabelFiles.BankBranchType.NoBranchType Then
                                                        ' A branch type set on the payment takes precedence
                                                        ' and maps to AT, BL, CC, CH, FW or SC. Any other
                                                        ' type above NoBranchType gives an empty field.
                                                        Select Case oPayment.BANK_BranchType
                                                            Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                                                                sLine = sLine & """AT"","
                                                            Case BabelFiles.BankBranchType.Bankleitzahl
                                                                sLine = sLine & """BL"","
                                                            Case BabelFiles.BankBranchType.CC
                                                                sLine = sLine & """CC"","
                                                            Case BabelFiles.BankBranchType.Chips
                                                                sLine = sLine & """CH"","
                                                            Case BabelFiles.BankBranchType.Fedwire
                                                                sLine = sLine & """FW"","
                                                            Case BabelFiles.BankBranchType.SortCode
                                                                sLine = sLine & """SC"","
                                                            Case Else
                                                                sLine = sLine & """" & "" & ""","
                                                        End Select
                                                    Else
                                                        ' Without a branch type, the code is derived from
                                                        ' the bank's country: AT stays AT, DE gives BL, CA
                                                        ' gives CC, US gives FW, GB and IE give SC, SW gives
                                                        ' SW, and anything else gives an empty field.
                                                        Select Case oPayment.BANK_CountryCode
                                                            Case "AT"
                                                                'Bank Code - Bankleitzahl Austria
                                                                sLine = sLine & """" & "AT" & ""","
                                                            Case "DE" ' Tyskland
                                                                'FII, BL=BLZ Bankleitzahl code (BLZ)
                                                                sLine = sLine & """BL"","
                                                            Case "CA"
                                                                'BIC
                                                                sLine = sLine & """CC"","
                                                            Case "US"
                                                                'Bank Code - Fedwire
                                                                sLine = sLine & """FW"","
                                                            Case "GB", "IE"
                                                                'Sort Code
                                                                sLine = sLine & """SC"","
                                                            Case "SW"
                                                                sLine = sLine & """SW"","
                                                            Case Else
                                                                sLine = sLine & """" & "" & ""","
                                                        End Select
                                                    End If
                                                    sLine = sLine & """" & Trim(oPayment.BANK_BranchNo) & ""","     'FII, BF
                                                    sLine = sLine & """" & oPayment.BANK_CountryCode & ""","     'BANK-CTRYCODE
                                                    sLine = sLine & """" & "" & ""","         'LOC, 1. Place/Location - Identification
                                                    sLine = sLine & """" & "" & ""","         'COM, AD
                                                    ' The payment's REF_Own appears again near the end
                                                    ' of the line, trimmed and uncut, besides the
                                                    ' 20-character copy written above.
                                                    sLine = sLine & """" & Trim(oPayment.REF_Own) & ""","     'RFF, 8X
                                                    sLine = sLine & """" & "" & ""","         '4. Payment order
                                                    If Len(sLine) > 0 Then
                                                        oFile.WriteLine((sLine))
                                                    End If
                                                    ' Same flagging as in the CMBO branch: the payment
                                                    ' with its first written invoice, and each invoice
                                                    ' as it is written.
                                                    oPayment.Exported = True
                                                    oInvoice.Exported = True
                                                    bCMBO = True

                                                End If
                                            Next iInvCounter
                                        End If

                                    End If

                                End If

                            Next oPayment

                        End If

                    Next oBatch

                End If

            Next oBabelFile

            ' The file is closed here, before the delete below, and set to Nothing so the Finally
            ' block does not close it a second time.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            ' If nothing was written in this call (bCMBO still False), the output file is deleted.
            ' Because the file was opened for appending, the whole file is removed, including
            ' lines that were in it before this call.
            If Not bCMBO Then
                If bFileStartWritten Then
                    If Not oFs Is Nothing Then
                        oFs.DeleteFile(sFilenameOut)
                    End If
                End If
            End If

        Catch ex As Exception

            ' Any failure, including one raised by a helper, is rethrown as a PaymentException. It
            ' carries the message, the inner exception, the payment being handled at the time
            ' (Nothing if no payment had been reached) and the output file name. The file is then
            ' closed by Finally but not deleted.
            Throw New Payment.PaymentException("Function: WriteDanskeBankCMBOCMUO" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            ' This only has work to do when the Try block failed before the normal close; after a
            ' normal run oFile is already Nothing.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when no exception was thrown, so True does not tell whether any line was
        ' written.
        Return True

    End Function

    ''' <summary>
    ''' Writes one COLDEBITOR line per matching payment, taking the creditor number from the file
    ''' setup of iFormat_ID. The three-level selection is the same as in the other writers, but it
    ''' never tests Exported. The output file is kept even when no line was written.
    ''' </summary>
    Public Function WriteDanskeBankColDebitor(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim oFs As New Scripting.FileSystemObject
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        Dim bFoundOne As Boolean
        ' Read from the file setup for every written payment. An empty setting stops the whole
        ' export with an error.
        Dim sKreditorNo As String

        Try

            bExportoBabel = False

            ' Same append-or-create open as the other writers. Nothing in this method deletes the
            ' file when no line is written.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                bFoundOne = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Neither this scan nor the batch scan below has an Exported condition,
                        ' unlike the CMBO, CMFI, CMSI and SUS writers.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bFoundOne = True
                                Exit For
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bFoundOne = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If bFoundOne Then
                        Exit For
                    End If
                Next oBatch

                If bFoundOne Then

                    For Each oBatch In oBabelFile.Batches
                        bFoundOne = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bFoundOne = True
                                    Exit For
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bFoundOne = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next oPayment

                        If Not bFoundOne Then
                            bFoundOne = False
                        Else

                            For Each oPayment In oBatch.Payments
                                bExportoBabel = False
                                ' Exported is not tested here. In multi-file mode, account and
                                ' reference must also match.
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportoBabel = True
                                    ElseIf oPayment.I_Account = sI_Account And oPayment.REF_Own = sOwnRef Then
                                        bExportoBabel = True
                                    End If
                                End If
                                If bExportoBabel Then


                                    '"COLDEBITOR" - Alle felt som er uthevet benyttes for oppdrag som kommer automatisk inn via Autogiro
                                    'Her sluttes medlemmer til Autogiro osv.
                                    '"COLDEBITOR"
                                    '"01"            'Type kollektiv transaksjon
                                    'Kreditornummer
                                    'Eget kundereferansenummer
                                    'Kundenummer
                                    '"201"           'Transaksjonskode
                                    'Tømmingsdato
                                    'Valuteringsdato
                                    '""              'Debet konto - avstemmes mot kontofil
                                    '""              'Egen referanse
                                    '""              'Output
                                    '""              'Vilkårskode
                                    '""              'OCR-kode

                                    sLine = """COLDEBITOR"","

                                    sLine = sLine & """" & "01" & ""","      'Type kollektiv transaksjon

                                    ' FileSetups is indexed by iFormat_ID. An empty AdditionalNo
                                    ' raises error 17432, which the Catch below turns into a
                                    ' PaymentException; lines already written for earlier payments
                                    ' stay in the file.
                                    If EmptyString(oPayment.VB_Profile.FileSetups(iFormat_ID).AdditionalNo) Then
                                        Err.Raise(17432, "WriteDanskeBankColDebitor", "Kreditornummer er ikke angitt i oppsettet i PelnoVik")
                                    Else
                                        sKreditorNo = Trim(oPayment.VB_Profile.FileSetups(iFormat_ID).AdditionalNo)
                                    End If
                                    sLine = sLine & """" & sKreditorNo & ""","      'Kreditornummer

                                    ' The own customer reference field holds a single space, not
                                    ' an empty value.
                                    sLine = sLine & """" & " " & ""","      'Eget kundereferansenummer

                                    ' The customer number comes from the first invoice only. A
                                    ' payment without invoices gets the literal UKJENT.
                                    If oPayment.Invoices.Count > 0 Then
                                        sLine = sLine & """" & oPayment.Invoices.Item(1).CustomerNo & ""","      'Kundenummer
                                    Else
                                        sLine = sLine & """" & "UKJENT" & ""","      'Kundenummer
                                    End If

                                    sLine = sLine & """" & "201" & ""","      'Transaksjonskode
                                    ' Both dates are copied as stored, without the day-month-year
                                    ' reordering that the CMBO, CMFI and CMSI lines apply.
                                    sLine = sLine & """" & oPayment.DATE_Payment & ""","      'Tømmingsdato
                                    sLine = sLine & """" & oPayment.DATE_Value & ""","      'Valuteringsdato
                                    sLine = sLine & """" & "" & ""","      'Debet konto - avstemmes mot kontofil
                                    sLine = sLine & """" & "" & ""","      'Egen referanse
                                    sLine = sLine & """" & "" & ""","      'Output
                                    sLine = sLine & """" & "" & ""","      'Vilkårskode
                                    ' The OCR field is the last field. It has no trailing comma,
                                    ' and a semicolon is appended after it to end the line.
                                    sLine = sLine & """" & "" & """"       'OCR-kode

                                    sLine = sLine & ";"

                                    If Len(sLine) > 0 Then
                                        oFile.WriteLine((sLine))
                                    End If

                                    ' Only the payment is flagged; its invoices keep their current
                                    ' Exported state.
                                    oPayment.Exported = True

                                End If


                            Next oPayment

                        End If

                    Next oBatch

                End If

            Next oBabelFile

        Catch ex As Exception

            ' Same wrapping as in the other writers. This path leaves the file in place with
            ' whatever was written before the failure.
            Throw New Payment.PaymentException("Function: WriteDanskeBankColDebitor" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function

    Public Function WriteDanskeBankCMFI(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim oFs As New Scripting.FileSystemObject
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        Dim bFoundOne As Boolean
        Dim sI_AccountNo As String
        Dim sE_AccountNo As String
        Dim sE_Name As String
        Dim nAmount As Double
        Dim sDate As String
        Dim iInvCounter As Integer
        Dim nFreetexts As Integer
        Dim oFreetext As Freetext

        Try

            bExportoBabel = False

            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                bFoundOne = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                            If Not bMultiFiles Then
                                bFoundOne = True
                                Exit For
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bFoundOne = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If bFoundOne Then
                        Exit For
                    End If
                Next oBatch

                If bFoundOne Then

                    For Each oBatch In oBabelFile.Batches
                        bFoundOne = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                If Not bMultiFiles Then
                                    bFoundOne = True
                                    Exit For
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bFoundOne = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next oPayment

                        If Not bFoundOne Then
                            bFoundOne = False
                        Else

                            For Each oPayment In oBatch.Payments
                                bExportoBabel = False
                                'Export only Confirmed payments not codes
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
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
                                If bExportoBabel Then


                                    If Not oPayment.PayType = "I" Then

                                        '"CMFI" - Alle felt som er uthevet benyttes for oppdrag som kommer automatisk inn via Autogiro
                                        'Her sluttes medlemmer til Autogiro osv.
                                        'Meldingstype
                                        'Betalerkonto konto
                                        'Betalingsmottakers konto
                                        'Beløp
                                        'Betalingsdato
                                        'Valuta
                                        'Meldingsprioritering  <-- helt nytt felt (tidl. prioritet)
                                        'Betalingstype <-- helt nytt felt
                                        'Egen referanse
                                        'Gebyrkode
                                        'Marker kredittmelding
                                        'Ørettelsesoppdrag
                                        'KID-nummer
                                        'Oppdragsgivers øren. bank
                                        'Fritekst til betalingsmottaker


                                        sI_AccountNo = Trim(oPayment.I_Account)
                                        sE_AccountNo = Trim(oPayment.E_Account)
                                        sE_Name = Trim(Left(oPayment.E_Name, 35))

                                        ' One line per invoice that is not yet flagged. The amount
                                        ' is the invoice amount, not the payment total.
                                        For iInvCounter = 1 To oPayment.Invoices.Count

                                            oInvoice = oPayment.Invoices.Item(iInvCounter)
                                            If Not oInvoice.Exported Then
                                                nAmount = oInvoice.MON_InvoiceAmount
                                                ' The last two characters, then characters 5 and 6,
                                                ' then the first four turn a yyyyMMdd payment date
                                                ' into ddMMyyyy.
                                                sDate = Right(oPayment.DATE_Payment, 2) & Mid(oPayment.DATE_Payment, 5, 2) & Left(oPayment.DATE_Payment, 4)

                                                sLine = """CMFI"","

                                                sLine = sLine & """" & sI_AccountNo & ""","


                                                If Not IsNumeric(Left$(sE_AccountNo, 2)) Then
                                                    If Len(sE_AccountNo) < 14 And Len(sE_AccountNo) >= 4 Then
                                                        ' An account starting with a non-digit and 4 to 13
                                                        ' characters long is padded with zeros after the
                                                        ' fourth character to 14. DK1234567 becomes
                                                        ' DK120000034567. Unlike CMBO, accounts of four and
                                                        ' five characters are padded too.
                                                        sE_AccountNo = Left$(sE_AccountNo, 4) & New String("0"c, (14 - (sE_AccountNo.Length))) & Right$(sE_AccountNo, Len(sE_AccountNo) - 4)
                                                    End If
                                                End If
                                                ' The receiver account is written after the optional
                                                ' padding; an empty account is written as an empty
                                                ' field.
                                                sLine = sLine & """" & sE_AccountNo & ""","

                                                '20121112 - Same pattern as before ###0.00, fits RBEL/CGI better
                                                sLine = sLine & """" & Format$(nAmount / 100, "###0.00") & ""","

                                                sLine = sLine & """" & sDate & ""","
                                                sLine = sLine & """" & oPayment.MON_TransferCurrency & ""","

                                                'Priority - E=Express, F=Standard
                                                'Nei, da trenger CGI å få inn om dette er Same-Day. EndToEnd er hovedkanalen.
                                                'Anybody - E=Express, S/N/L=Standard (Same-Day-trans is coded with PayType <> I in Bab2-file
                                                If oPayment.PayType = "S" Then '20180306 - Changed from Not oPayment.PayType = "I" Then
                                                    ' Priority code. Standing orders (PayType S) get L
                                                    ' before Priority is looked at, so an urgent
                                                    ' standing order still gets L. Other urgent payments
                                                    ' get E, and all the rest get F.
                                                    sLine = sLine & """" & "L" & ""","
                                                ElseIf oPayment.Priority = True Then
                                                    sLine = sLine & """" & "E" & ""","
                                                Else
                                                    sLine = sLine & """" & "F" & ""","
                                                End If

                                                'Type of payment - The richest information needed regarding the paytype
                                                'R=OCR, U=Free(OCR/KID), N=Salary, S=Standing Order, M=Sweden Structured
                                                If IsOCR(oPayment.PayCode) Then
                                                    ' Payment type: OCR pay codes come first (R), then
                                                    ' Structured (S), then standing orders (N), and
                                                    ' otherwise U. The S written here stands for a
                                                    ' structured payment, not for PayType S.
                                                    sLine = sLine & """" & "R" & ""","
                                                ElseIf oPayment.Structured = True Then
                                                    sLine = sLine & """" & "S" & ""","
                                                ElseIf oPayment.PayType = "S" Then
                                                    sLine = sLine & """" & "N" & ""","
                                                Else
                                                    sLine = sLine & """" & "U" & ""","
                                                End If

                                                ' Client maintenance code 10 is written only for
                                                ' standing orders; other payments leave the field
                                                ' empty.
                                                If oPayment.PayType = "S" Then
                                                    'ClientMaintCode: 0=bankgiro, 1=plusgiro, 2=SEPA Credit Transfer, 10=NorwegianBBS
                                                    'Client Maintenance code: 10 = new "NorwegianBBS", 2 = SEPA - anything else is deleted
                                                    sLine = sLine & """" & "10" & ""","
                                                Else
                                                    'ClientMaintCode: 0=bankgiro, 1=plusgiro, 2=SEPA Credit Transfer, 10=NorwegianBBS
                                                    sLine = sLine & """" & "" & ""","
                                                End If
                                                ' Ten filler fields follow, the fourth of which is
                                                ' the fixed N.
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "N" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & Trim$(oInvoice.REF_Own) & ""","   'Egen referanse
                                                sLine = sLine & """" & "" & ""","     'Gebyrkode
                                                sLine = sLine & """" & "" & ""","     'Marker kredittmelding
                                                sLine = sLine & """" & "" & ""","     'Ørettelsesoppdrag
                                                ' KID field: Unique_Id from its third character on,
                                                ' leaving out the first two characters that the CMBO
                                                ' line writes as a separate field for FIK.
                                                sLine = sLine & """" & Mid(oInvoice.Unique_Id, 3) & ""","     'KID-nummer
                                                sLine = sLine & """" & "" & ""","     'Oppdragsgivers øren. bank
                                                sLine = sLine & """" & "" & ""","     'Fritekst til betalingsmottaker

                                                ' Text is from CustRef, invoiceno, Freetext from one payment.
                                                ' Only for StructuredPayments (CustRef, Invoiceno)
                                                If oPayment.Structured Then
                                                    ' Structured payments fill 12 fields: the customer
                                                    ' number cut to 10, the invoice number cut to 15,
                                                    ' the invoice date reordered from yyyyMMdd to
                                                    ' ddMMyyyy, then nine empty fields.
                                                    sLine = sLine & """" & Left$(oInvoice.CustomerNo, 10) & ""","   '  #7
                                                    sLine = sLine & """" & Left$(oInvoice.InvoiceNo, 15) & ""","     '#8
                                                    sLine = sLine & """" & Mid$(oInvoice.InvoiceDate, 7, 2) & Mid$(oInvoice.InvoiceDate, 5, 2) & Left$(oInvoice.InvoiceDate, 4) & ""","   '#9
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                Else
                                                    ' Pay code 301 and standing orders get 12 empty
                                                    ' fields in place of text.
                                                    If oPayment.PayCode = "301" Or oPayment.PayType = "S" Then
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                        sLine = sLine & """" & "" & ""","
                                                    Else
                                                        ' Free text: the counter starts at 27 and the loop
                                                        ' stops when it would exceed 38, so at most 11
                                                        ' freetexts are written, each cut to 35 characters
                                                        ' and trimmed. With fewer freetexts the line has
                                                        ' fewer fields, unlike the fixed 12 of the other two
                                                        ' branches.
                                                        nFreetexts = 27
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            nFreetexts = nFreetexts + 1
                                                            If nFreetexts > 38 Then Exit For
                                                            sLine = sLine & """" & Trim(Left(oFreetext.Text, 35)) & ""","
                                                        Next oFreetext

                                                    End If

                                                End If

                                                'Referanse
                                                sLine = sLine & """" & Left(oInvoice.REF_Own, 35) & ""","
                                                'doksys bruk
                                                sLine = sLine & """" & "" & ""","

                                                If Len(sLine) > 0 Then
                                                    oFile.WriteLine((sLine))
                                                End If

                                                ' The invoice is flagged as it is written, and the
                                                ' payment is flagged with its first written invoice.
                                                oPayment.Exported = True
                                                oInvoice.Exported = True

                                            End If
                                        Next

                                    End If


                                End If
                            Next oPayment

                        End If
                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As Exception

            Throw New Payment.PaymentException("Function: WriteDanskeBankCMFI" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)


        Finally
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Writes one CMSI line per unflagged invoice of each selected payment whose PayType is not I.
    ''' The transaction and payment-type codes depend on pay type, receiver account type and whether
    ''' an invoice carries an invoice number. The line ends with either 30 empty fields or up to 29
    ''' freetext fields, then a reference and a final field without a trailing comma.
    ''' </summary>
    Public Function WriteDanskeBankCMSI(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim oFs As New Scripting.FileSystemObject
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        Dim bFoundOne As Boolean
        Dim sI_AccountNo As String
        Dim sE_AccountNo As String
        Dim sE_Name As String
        Dim nAmount As Double
        Dim sDate As String
        Dim iInvCounter As Integer
        Dim nFreetexts As Integer
        Dim oFreetext As Freetext

        Try

            bExportoBabel = False

            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                bFoundOne = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                            If Not bMultiFiles Then
                                bFoundOne = True
                                Exit For
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bFoundOne = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next
                    If bFoundOne Then
                        Exit For
                    End If
                Next oBatch

                If bFoundOne Then

                    For Each oBatch In oBabelFile.Batches
                        bFoundOne = False

                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                                If Not bMultiFiles Then
                                    bFoundOne = True
                                    Exit For
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bFoundOne = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next oPayment

                        If Not bFoundOne Then
                            bFoundOne = False
                        Else

                            For Each oPayment In oBatch.Payments
                                bExportoBabel = False
                                'Export only Confirmed payments not codes
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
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
                                If bExportoBabel Then

                                    If Not oPayment.PayType = "I" Then

                                        sI_AccountNo = Trim(oPayment.I_Account)
                                        sE_AccountNo = Trim(oPayment.E_Account)
                                        sE_Name = Trim(Left(oPayment.E_Name, 35))


                                        ' Invoices are visited in collection order, which matters
                                        ' because the Structured flag set below carries over to
                                        ' the following invoices.
                                        For iInvCounter = 1 To oPayment.Invoices.Count

                                            '20200818 - Hvis mer enn en faktura trenger ikke dette være strukturert betaling, for feltet skal fylles med faktura nummer
                                            oInvoice = oPayment.Invoices.Item(iInvCounter)
                                            If Not oInvoice.Exported Then
                                                If oInvoice.InvoiceNo <> "" Then
                                                    ' Setting Structured on the payment is lasting. Once
                                                    ' an invoice with an invoice number is met, the
                                                    ' payment stays structured for its later invoices,
                                                    ' including ones without a number, and after this
                                                    ' call; an empty InvoiceNo never clears the flag.
                                                    oPayment.Structured = True
                                                End If

                                                nAmount = oInvoice.MON_InvoiceAmount
                                                sDate = Right$(oPayment.DATE_Payment, 2) & Mid$(oPayment.DATE_Payment, 5, 2) & Left$(oPayment.DATE_Payment, 4)

                                                sLine = """CMSI"","
                                                sLine = sLine & """" & sI_AccountNo & ""","
                                                sLine = sLine & """" & sE_AccountNo & ""","
                                                ' Amounts are held in hundredths and written with
                                                ' two decimals: 123456 becomes 1234.56 and 5 becomes
                                                ' 0.05. The decimal separator follows the current
                                                ' culture.
                                                sLine = sLine & """" & Format$(nAmount / 100, "###0.00") & ""","
                                                sLine = sLine & """" & sDate & ""","
                                                sLine = sLine & """" & oPayment.MON_TransferCurrency & ""","
                                                'Send code for transaction/ paytype. L=NO Standing order, S=SE Standing order
                                                If oPayment.PayType = "S" Then '20180306 - Changed from Not oPayment.PayType = "I" Then
                                                    ' Transaction code: standing orders get L. Otherwise
                                                    ' PlusGiro accounts get P, bank accounts get K, a
                                                    ' missing receiver account gets U, and everything
                                                    ' else is treated as bankgiro and gets G.
                                                    sLine = sLine & """" & "L" & ""","
                                                ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro Then
                                                    sLine = sLine & """" & "P" & ""","
                                                ElseIf oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount Then
                                                    sLine = sLine & """" & "K" & ""","
                                                ElseIf sE_AccountNo = "" Then
                                                    sLine = sLine & """" & "U" & ""","
                                                Else
                                                    'Sweden, BANKGIRO(G)
                                                    sLine = sLine & """" & "G" & ""","
                                                End If

                                                ' Payment type: OCR pay codes give R, structured
                                                ' payments give M, a missing account gives U,
                                                ' standing orders give N, and everything else gives
                                                ' U.
                                                If IsOCR(oPayment.PayCode) Then
                                                    sLine = sLine & """" & "R" & ""","
                                                ElseIf oPayment.Structured = True Then
                                                    sLine = sLine & """" & "M" & ""","
                                                ElseIf sE_AccountNo = "" Then
                                                    'Unspecified or no account
                                                    sLine = sLine & """" & "U" & ""","
                                                ElseIf oPayment.PayType = "S" Then
                                                    'Swedish Standing order
                                                    sLine = sLine & """" & "N" & ""","
                                                Else
                                                    sLine = sLine & """" & "U" & ""","
                                                End If

                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                ' The fifth of these seven filler fields is the
                                                ' fixed N, matching the N field of the CMFI line.
                                                sLine = sLine & """" & "N" & ""","
                                                sLine = sLine & """" & "" & ""","
                                                sLine = sLine & """" & "" & ""","

                                                ' Payments to an own account leave the four name and
                                                ' address fields empty. Others get name, address 1,
                                                ' zip and city as stored, untrimmed.
                                                If oPayment.ToOwnAccount Then
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                    sLine = sLine & """" & "" & ""","
                                                Else
                                                    sLine = sLine & """" & oPayment.E_Name & ""","
                                                    sLine = sLine & """" & oPayment.E_Adr1 & ""","
                                                    sLine = sLine & """" & oPayment.E_Zip & ""","
                                                    sLine = sLine & """" & oPayment.E_City & ""","
                                                End If

                                                sLine = sLine & """" & Trim$(oInvoice.REF_Own) & ""","   'Egen referanse
                                                sLine = sLine & """" & "" & ""","     'Gebyrkode
                                                'Sweden - Faktura nummer, strukturert Sverige
                                                If oPayment.Structured Then
                                                    ' The invoice number, cut to 15 characters, is
                                                    ' written only for structured payments.
                                                    sLine = sLine & """" & Left$(oInvoice.InvoiceNo, 15) & ""","
                                                Else
                                                    sLine = sLine & """" & "" & ""","
                                                End If
                                                sLine = sLine & """" & "" & ""","     'Marker kredittmelding
                                                sLine = sLine & """" & Mid$(oInvoice.Unique_Id, 3) & ""","     'KID-nummer
                                                sLine = sLine & """" & "" & ""","     'Oppdragsgivers øren. bank
                                                sLine = sLine & """" & "" & ""","     'Fritekst til betalingsmottaker


                                                ' Non-structured payments with pay code 301 or
                                                ' PayType S, and all structured payments, get only
                                                ' empty text fields. The Do loop appends one empty
                                                ' field for each counter value from 27 to 56, 30
                                                ' fields in all.
                                                If Not oPayment.Structured Then
                                                    If oPayment.PayCode = "301" Or oPayment.PayType = "S" Then
                                                        nFreetexts = 27
                                                        Do
                                                            sLine = sLine & """" & "" & ""","
                                                            nFreetexts = nFreetexts + 1
                                                        Loop While nFreetexts <= 56
                                                    Else
                                                        ' Other non-structured payments get up to 29
                                                        ' freetexts (counter values 28 to 56), each cut to
                                                        ' 35 characters and trimmed. The field count follows
                                                        ' the invoice's freetext count.
                                                        nFreetexts = 27
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            nFreetexts = nFreetexts + 1
                                                            If nFreetexts > 56 Then Exit For
                                                            sLine = sLine & """" & Trim(Left(oFreetext.Text, 35)) & ""","
                                                        Next oFreetext
                                                    End If
                                                Else
                                                    nFreetexts = 27
                                                    Do
                                                        sLine = sLine & """" & "" & ""","
                                                        nFreetexts = nFreetexts + 1
                                                    Loop While nFreetexts <= 56
                                                End If

                                                '20210114 - REF_own field use to store remittanceinfo (max 35 characters)
                                                sLine = sLine & """" & Trim(Left(oInvoice.REF_Own, 35)) & ""","   'Egen referanse
                                                ' The last field is written without a trailing
                                                ' comma.
                                                sLine = sLine & """" & "" & """"     '#65

                                                If Len(sLine) > 0 Then
                                                    oFile.WriteLine((sLine))
                                                End If

                                                ' The payment is flagged with its first written
                                                ' invoice, and each invoice is flagged as it is
                                                ' written.
                                                oPayment.Exported = True
                                                oInvoice.Exported = True

                                            End If

                                        Next

                                    End If
                                End If

                            Next oPayment

                        End If
                    Next oBatch

                End If

            Next oBabelFile

        Catch ex As Exception

            Throw New Payment.PaymentException("Function: WriteDanskeBankCMSI" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        Return True

    End Function

    ''' <summary>
    ''' Writes a fixed-width SUS file. A 05 header is written before the first exported payment,
    ''' then a 30 payment record and a 36 address record for each invoice, and an 80 trailer with
    ''' the summed amount once at least one invoice was written. Agreement number and corporate ID
    ''' come from the client whose account matches the payment's debit account, looked up again
    ''' whenever the debit account changes. Exceptions pass through unwrapped.
    ''' </summary>
    Public Function WriteSwedbank_SUS(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
        Dim sLine As String
        Dim oFs As New Scripting.FileSystemObject
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        '
        Dim bExportoBabel As Boolean
        Dim bFoundOne As Boolean
        ' Sum of the payment-level MON_InvoiceAmount over every exported payment, used only in the
        ' 80 trailer.
        Dim nTotalAmount As Double = 0
        Dim bSUSStartWritten As Boolean = False
        ' Start value for the account comparison below, so the first payment triggers the client
        ' lookup unless its I_Account equals this exact text.
        Dim sOldI_Account As String = "NO ACCOUNT"
        ' Stays True across consecutive payments with the same debit account, so the lookup result
        ' is reused until the account changes.
        Dim lClientFound As Boolean = False
        Dim sSUSAgreementNOSegment As String = ""
        Dim sCorporateID As String = ""
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim sGiroNo As String = ""
        ' Set by every written 30/36 pair; it decides whether the trailer is written at the end.
        Dim bLeverantorsbetalningWritten As Boolean = False

        Dim oStream As StreamWriter

        bExportoBabel = False

        ' Opened for appending with Encoding.Default, before the Try. If the open fails, the
        ' exception leaves the function directly and the Finally below does not run.
        oStream = New StreamWriter(sFilenameOut, True, System.Text.Encoding.Default)
        Try

        For Each oBabelFile In oBabelFiles
            bFoundOne = False
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                        If Not bMultiFiles Then
                            bFoundOne = True
                            Exit For
                        Else
                            If oPayment.I_Account = sI_Account Then
                                If oPayment.REF_Own = sOwnRef Then
                                    bFoundOne = True
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
                If bFoundOne Then
                    Exit For
                End If
            Next oBatch

            If bFoundOne Then

                For Each oBatch In oBabelFile.Batches
                    bFoundOne = False

                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
                            If Not bMultiFiles Then
                                bFoundOne = True
                                Exit For
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bFoundOne = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next oPayment

                    If Not bFoundOne Then
                        bFoundOne = False
                    Else

                        For Each oPayment In oBatch.Payments
                            bExportoBabel = False

                            'Export only Confirmed payments not codes
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And Not oPayment.Exported Then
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

                            If bExportoBabel Then
                                ' XOKNET-880
                                ' Get the correct clientno This is needed, because we can have several ClientNo's pr Profile
                                If oPayment.I_Account <> sOldI_Account Then
                                    lClientFound = False
                                    'Find the correct client, account and clientno
                                    sOldI_Account = oPayment.I_Account
                                    ' Without a profile in use, the flag stays False and the check
                                    ' below aborts the export.
                                    If oPayment.VB_ProfileInUse Then
                                        sSUSAgreementNOSegment = ""
                                        sCorporateID = ""
                                        ' Searches every file setup, client and account of the
                                        ' batch's profile. I_Account is matched against the
                                        ' account itself or, when set, its trimmed converted form.
                                        ' The first match wins, and the Exit For at each level
                                        ' ends the search.
                                        For Each oFileSetup In oBatch.VB_Profile.FileSetups
                                            For Each oClient In oFileSetup.Clients
                                                For Each oaccount In oClient.Accounts
                                                    If oaccount.Account = oPayment.I_Account Then
                                                        lClientFound = True
                                                    ElseIf Not EmptyString(oaccount.ConvertedAccount) And Trim(oaccount.ConvertedAccount) = oPayment.I_Account Then
                                                        lClientFound = True
                                                    End If
                                                    If lClientFound Then
                                                        ' CompNo and Division of the matching client must
                                                        ' both be non-empty; if either is missing, the whole
                                                        ' export stops with an exception.
                                                        sCorporateID = oClient.CompNo
                                                        If EmptyString(sCorporateID) Then
                                                            Throw New Exception("No Corporate Identity Number stated. Please enter the correct number on the client.")
                                                        End If
                                                        sSUSAgreementNOSegment = oClient.Division
                                                        If EmptyString(sSUSAgreementNOSegment) Then
                                                            Throw New Exception("No Agreement no stated. Please enter the correct number on the client.")
                                                        End If
                                                        Exit For
                                                    End If
                                                Next
                                                If lClientFound Then
                                                    Exit For
                                                End If
                                            Next
                                            If lClientFound Then
                                                Exit For
                                            End If
                                        Next
                                    End If
                                End If

                                ' Also reached for a payment whose account matched no client.
                                ' Lines already written stay in the file, since the Finally only
                                ' closes the stream.
                                If Not lClientFound Then
                                    Throw New Exception("Can't find correct client. Remember to enter all debet account numbers in the client setup.")
                                End If

                                ' The header is written once per call from the first exported
                                ' payment: 05, agreement padded to 6, 50 spaces, DATE_Payment as
                                ' stored, then the last five characters of the agreement (e.g.
                                ' 1234567 gives 34567) or the agreement padded to 5, then the
                                ' corporate ID padded to 10 and 99 spaces.
                                If Not bSUSStartWritten Then
                                    'SUS control ECS. ECS in saldo field only for this reference. LGN and LBN control totals
                                    sLine = ""
                                    sLine = "05"
                                    sLine = sLine & PadRight(sSUSAgreementNOSegment, 6, " ")
                                    sLine = sLine & Space(50)
                                    sLine = sLine & oPayment.DATE_Payment
                                    If sSUSAgreementNOSegment.Length > 5 Then
                                        sLine = sLine & (sSUSAgreementNOSegment.Substring(sSUSAgreementNOSegment.Length - 5))
                                    Else
                                        sLine = sLine & PadRight(sSUSAgreementNOSegment, 5, " ")
                                    End If
                                    sLine = sLine & PadRight(sCorporateID, 10, " ")
                                    sLine = sLine & Space(99)
                                    oStream.WriteLine(sLine)
                                    bSUSStartWritten = True
                                End If

                                ' The trailer total adds the payment amount, while each 30 record
                                ' below carries the amount of one invoice.
                                nTotalAmount = nTotalAmount + oPayment.MON_InvoiceAmount

                                ' The payment is flagged before its invoices are written. Every
                                ' invoice of it is written without checking the invoice's own
                                ' Exported flag.
                                oPayment.Exported = True

                                For Each oInvoice In oPayment.Invoices

                                    sGiroNo = ""
                                    sLine = ""
                                    ' Payment record 30 is built from fixed-width pieces: element
                                    ' ID, agreement (6), REF_Own (44), six zeros for the unused
                                    ' date, three spaces, receiver account (12), name (36), fixed
                                    ' literals, and then the invoice amount followed by zero and
                                    ' space fillers.
                                    sLine = "30" ' ELEMENTID
                                    sLine = sLine & PadRight(sSUSAgreementNOSegment, 6, " ")  ' Agreement
                                    sLine = sLine & PadRight(oPayment.REF_Own, 44, " ")  ' OWNREF
                                    sLine = sLine & "000000" ' Date - ## ikke i bruk er alltid '000000'
                                    sLine = sLine & "   " ' Not in use
                                    sLine = sLine & PadRight(oPayment.E_Account, 12, " ")  ' Account to get
                                    sLine = sLine & PadRight(oPayment.E_Name, 36, " ")  ' Accountname
                                    sLine = sLine & "VALROBEX" ' Text to identify sender
                                    sLine = sLine & " " ' Punkt 9
                                    sLine = sLine & "41" ' SUSKONTO - Not in use
                                    sLine = sLine & "00000" ' DEGVKLAS - NOT IN USE
                                    sLine = sLine & "0000000000" ' DEREF - NOT IN USE
                                    sLine = sLine & "  " ' DEKOFALL - NOT IN USE
                                    sLine = sLine & "00" ' DEOMJ - NOT IN USE
                                    ' The invoice amount is converted with CStr and zero-filled on
                                    ' the left to width 15; for example, 12550 gives
                                    ' 000000000012550.
                                    sLine = sLine & PadLeft(CStr(oInvoice.MON_InvoiceAmount), 15, "0") ' DEBEL
                                    sLine = sLine & "000000000000000" ' 63
                                    sLine = sLine & "      " ' 64
                                    sLine = sLine & "000" ' 65
                                    oStream.WriteLine(sLine)

                                    sLine = ""
                                    sLine = "36"
                                    sLine = sLine & PadRight(sSUSAgreementNOSegment, 6, " ")
                                    sLine = sLine & PadRight(oPayment.REF_Own, 44, " ")
                                    sLine = sLine & "      "
                                    sLine = sLine & PadRight(oPayment.E_Adr1, 35, " ")
                                    sLine = sLine & PadRight(oPayment.E_Adr2, 35, " ")
                                    sLine = sLine & PadRight(oPayment.E_City, 35, " ")
                                    sLine = sLine & PadRight(oPayment.E_Zip, 5, " ")
                                    sLine = sLine & Space(12)
                                    bLeverantorsbetalningWritten = True
                                    oStream.WriteLine(sLine)

                                    oInvoice.Exported = True

                                Next
                            End If

                        Next oPayment

                    End If

                Next oBatch

            End If

        Next oBabelFile

        ' The trailer uses the agreement number from the last client lookup and the accumulated
        ' total zero-filled to 15, followed by five 15-zero fields and 32 spaces. Without any
        ' written invoice no trailer is written, although the open may already have created the
        ' file.
        If bLeverantorsbetalningWritten Then
            sLine = ""
            sLine = "80"
            sLine = sLine & PadRight(sSUSAgreementNOSegment, 6, " ")  ' Agreement
            sLine = sLine & Space(50)
            sLine = sLine & PadLeft(CStr(nTotalAmount), 15, "0")
            sLine = sLine & "000000000000000"
            sLine = sLine & "000000000000000"
            sLine = sLine & "000000000000000"
            sLine = sLine & "000000000000000"
            sLine = sLine & "000000000000000"
            sLine = sLine & Space(32)
            oStream.WriteLine(sLine)

            oStream.Close()
            oStream = Nothing
        Else
            oStream.Close()
            oStream = Nothing
        End If

        Finally
            ' Closes the stream when an exception left it open; after a normal run it is already
            ' Nothing.
            If Not oStream Is Nothing Then
                oStream.Close()
                oStream = Nothing
            End If
        End Try

        ' Reached only without an exception, so True does not tell whether any record was written.
        Return True

    End Function

End Module
