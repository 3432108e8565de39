' Writes payment data held in BabelFiles collections to two export layouts. The first is a quoted,
' comma-separated line file with one record per payment, or one per invoice for pay code 301. The
' second is a SWIFT MT101 text built from tagged lines such as :20:, :32B: and :59:. Both public
' writers walk files, batches and payments the same way and select payments by output format ID,
' plus debit account and own reference when bMultiFiles is set. They append to sFilenameOut, set
' Exported on what they handle and rethrow any error as a PaymentException. The MT101 writer
' starts a header through WriteSequenceARecord whenever debit account, execution date or pay type
' changes, and uses HBGOConvertToCorrectAmount and HBGOAddE_Info for amounts and addresses.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Linq
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports valdeNia.BabelFiles
Imports valdeNia.Payment

''' <summary>
''' The module holds no fields of its own, so the writers keep all state in locals; each call starts
''' fresh, and only the output file and the payment objects it changes in place carry anything over
''' to later calls.
''' </summary>
Module WriteValvoro_DK

    ''' <summary>
    ''' Records which :23E: instruction code, if any, was written for the current international
    ''' payment, so the later :56A:, :57: and :59: steps can branch on it; No_Code means no :23E:
    ''' line was written for that payment.
    ''' </summary>
    Private Enum HBGOInstructionCode
        No_Code = 0
        URGP = 1
        INTC = 2
        CORT = 3
        OTHR = 4
        EKON = 5
        CHQB = 6
    End Enum
    ''' <summary>
    ''' Appends one quoted, comma-separated record per exported payment to sFilenameOut, or one per
    ''' invoice for pay code 301. A BabelFile is visited only if a first scan finds a payment for
    ''' iFormat_ID that also matches I_Account and REF_Own when bMultiFiles is True, and each batch
    ''' gets the same scan before its payments are written. Non-international payments get a leading
    ''' code chosen from pay code and invoice reference, while PayType "I" gets a fixed layout with
    ''' bank, charge and notification fields.
    ''' </summary>
    Public Function WriteValvoro_DK_Domestic(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        ' Record being built. In the non-international record every field ends with a comma and
        ' the last one is cut off before writing; the international record ends with the country
        ' field and no comma.
        Dim sLine As String
        Dim bExportoBabel As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        ' Set True by the per-batch scan when the batch holds at least one payment that passes the
        ' selection test; batches where it stays False are skipped without writing anything.
        Dim bBatchStartWritten As Boolean
        ' Selection result for the current payment in the writing pass; it is recomputed from
        ' scratch for every payment, so one payment's result never carries over to the next.
        Dim bPaymentExported As Boolean
        Dim bFileEndWritten As Boolean

        ' sTegnkode, sAvsendernr, sSpName and sRefOwn hold the trimmed debit account, beneficiary
        ' account, beneficiary name (at most 35 characters) and own reference (at most 20); they
        ' are set once per payment before the invoice loop and reused for each record of that
        ' payment.
        Dim sTegnkode As String
        Dim sAvsendernr As String
        ' Identification field: for pay code 301 it comes from the current invoice's Unique_Id,
        ' for other pay codes from the first free text of a single invoice or from an invoice
        ' count text.
        Dim sIdrNr As String
        ' Leading record code written as the first field; for pay code 301 it is chosen from the
        ' first two characters of the invoice reference, for other pay codes it is one fixed code.
        Dim sSwiftCode As String
        Dim sSpName As String
        ' Amount in hundredths, as stored on the invoices; it is only divided by 100 when
        ' formatted for output.
        Dim lBeloep As Double
        Dim sBelop As String
        Dim sDato As String
        Dim sFreeText As String
        Dim sRefOwn As String
        Dim i As Short
        ' Running field position used to cap how many free-text fields are appended to one record.
        Dim iFreetextCounter As Short

        Try
            bFileEndWritten = False

            'Open the file to be written on
            oFs = New Scripting.FileSystemObject
            ' ForAppending with the create flag set keeps any existing content and creates the
            ' file if it is missing, so records from earlier calls on the same path stay and new
            ' records follow them.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' The first pass over the file's batches only decides whether this BabelFile has
            ' anything to export; it stops at the first payment that passes the selection test.
            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Selection test, repeated in the batch scan and in the writing pass:
                        ' VB_FilenameOut_ID must equal iFormat_ID, and with bMultiFiles also
                        ' I_Account and REF_Own must equal the given values. Option Compare Text
                        ' makes these string matches case-insensitive. The three copies must stay
                        ' identical, or files and batches would be scanned with one rule and
                        ' written with another.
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
                        ' Both Exit For statements end the scan as soon as one qualifying payment
                        ' has been seen; the flag then decides whether the file is walked again.
                        If bExportoBabel Then Exit For
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch
                ' Only a file with at least one qualifying payment is walked a second time for
                ' writing.
                If bExportoBabel Then

                    'Find next Batch that is to be exported
                    For Each oBatch In oBabelFile.Batches
                        ' Reset for every batch so the result of a previous batch does not decide
                        ' whether this one is written.
                        bBatchStartWritten = False
                        'Find all payments that are to be exported

                        For Each oPayment In oBatch.Payments
                            ' Same selection test as in the file scan, now limited to this batch.
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bBatchStartWritten = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bBatchStartWritten = True
                                        End If
                                    End If
                                End If
                            End If
                            If bBatchStartWritten Then Exit For
                        Next oPayment
                        ' A batch without any qualifying payment is skipped entirely.
                        If Not bBatchStartWritten Then
                            bBatchStartWritten = False
                        Else

                            For Each oPayment In oBatch.Payments
                                ' Reset for each payment; a payment that fails the test is left
                                ' untouched, including its Exported flag.
                                bPaymentExported = False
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
                                    ' Any PayType other than "I" (matched case-insensitively)
                                    ' takes the per-invoice layout below; "I" takes the
                                    ' international layout in the Else part.
                                    If Not oPayment.PayType = "I" Then
                                        sTegnkode = Trim$(oPayment.I_Account)
                                        sAvsendernr = Trim$(oPayment.E_Account)
                                        ' Name and reference are cut to length before trimming, so
                                        ' a value with blanks inside its first 35 or 20 characters
                                        ' comes out shorter than that limit.
                                        sSpName = Trim$(Left$(oPayment.E_Name, 35))
                                        sRefOwn = Trim$(Left$(oPayment.REF_Own, 20))

                                        ' 28.08.2019 - Ny swiftkode
                                        For i = 1 To oPayment.Invoices.Count

                                            ' The loop runs once per invoice, but for any pay code
                                            ' other than 301 it exits after the first pass, giving
                                            ' one record per payment with the summed amount. A
                                            ' payment with no invoices skips the loop, writes
                                            ' nothing and is not marked as exported.
                                            If oPayment.PayCode = "301" Then
                                                ' For pay code 301 the identification is this
                                                ' invoice's own Unique_Id, and its first two
                                                ' characters select the record code and how much of
                                                ' the reference is kept.
                                                sIdrNr = Trim$(oPayment.Invoices(i).Unique_Id)
                                                ' A reference starting with 71 is cut to 17
                                                ' characters before the prefix test; the 71 case
                                                ' below cuts to 17 again, which leaves the same
                                                ' value.
                                                If Left$(sIdrNr, 2) = "71" Then
                                                    sIdrNr = Left$(sIdrNr, 17)
                                                End If
                                                ' For prefixes 01, 41 and 73 only the two-character
                                                ' prefix itself is kept as identification; for 04,
                                                ' 15 and 75 at most 18 characters are kept, and for
                                                ' 71 at most 17.
                                                Select Case Left$(sIdrNr, 2)
                                                    Case "01" ' Bankgiro (blankettartikel 01)
                                                        ' Prefixes 01 and 41 share one record code and
                                                        ' replace the reference with the bare prefix.
                                                        sSwiftCode = "ERH354"
                                                        sIdrNr = "01"
                                                    Case "04" ' Av-rekvisisjon
                                                        sSwiftCode = "ERH352"
                                                        ' Prefixes 04 and 15 share one record code and keep
                                                        ' up to 18 characters of the reference.
                                                        sIdrNr = Left$(sIdrNr, 18)
                                                    Case "15" ' Kundeoppdragsbetalingsrekvisisjon (blankettartikel 15)
                                                        sSwiftCode = "ERH352"
                                                        sIdrNr = Left$(sIdrNr, 18)
                                                    Case "41" ' Bankgiro (blankettartikel 41)
                                                        sSwiftCode = "ERH354"
                                                        sIdrNr = "41"
                                                    Case "71" ' Giro-innbetalingskort med individ (blankettartikel 71)
                                                        sSwiftCode = "ERH351"
                                                        sIdrNr = Left$(sIdrNr, 17)
                                                    Case "73" ' Giro-innbetalingskort med gruppeidentitet (blankettartikel 73)
                                                        sSwiftCode = "ERH357"
                                                        ' Prefix 73 replaces the reference with the bare
                                                        ' prefix, like 01 and 41, but has its own record
                                                        ' code.
                                                        sIdrNr = "73"
                                                    Case "75" ' Privat betalingsskjema med individ (blankettartikel 75)
                                                        sIdrNr = Left$(sIdrNr, 18)
                                                        sSwiftCode = "ERH358"
                                                End Select
                                            Else
                                                ' Every other pay code uses one fixed record code,
                                                ' and the identification describes the payment as a
                                                ' whole rather than the invoice of the current pass.
                                                sSwiftCode = "ERH356"
                                                ' One invoice gives the first 20 characters of its
                                                ' first free text, or an empty value if it has none.
                                                ' Several invoices give a count text; Str puts a
                                                ' blank before a non-negative number, so three
                                                ' invoices give " 3 fakturabetalinger".
                                                If oPayment.Invoices.Count = 1 Then
                                                    If oPayment.Invoices.Item(1).Freetexts.Count > 0 Then
                                                        sIdrNr = Trim$(Left$(oPayment.Invoices(i).Freetexts(1).Text, 20))
                                                    Else
                                                        sIdrNr = ""
                                                    End If
                                                ElseIf oPayment.Invoices.Count > 1 Then
                                                    sIdrNr = Str(oPayment.Invoices.Count) & " fakturabetalinger"
                                                Else
                                                    sIdrNr = Trim$(oPayment.I_Account)
                                                End If

                                            End If
                                            ' 28.08.2019 - Ny swiftkode slutt
                                            If oPayment.PayCode = "301" Then
                                                ' Pay code 301 writes this invoice's own amount, so
                                                ' each invoice's record carries only its part of the
                                                ' payment.
                                                lBeloep = oPayment.Invoices(i).MON_InvoiceAmount
                                            Else
                                                ' Other pay codes sum every invoice of the payment,
                                                ' e.g. invoices of 10000 and 2550 give 12550,
                                                ' written as 125.50.
                                                lBeloep = 0
                                                For Each oInvoice In oPayment.Invoices
                                                    lBeloep += Val(CStr(oInvoice.MON_InvoiceAmount))
                                                Next oInvoice
                                            End If

                                            ' "###0.00" writes two decimals without digit
                                            ' grouping, e.g. 123456 becomes 1234.56 and 5 becomes
                                            ' 0.05.
                                            sBelop = VB6.Format(lBeloep / 100, "###0.00")
                                            ' DATE_Payment is read as YYYYMMDD; characters 7-8,
                                            ' 5-6 and 3-4 are joined to give a DDMMYY date.
                                            sDato = Right$(oPayment.DATE_Payment, 2) & Mid$(oPayment.DATE_Payment, 5, 2) & Mid$(oPayment.DATE_Payment, 3, 2)

                                            ' Each field is wrapped in double quotes (four quote
                                            ' characters in the source make one) and followed by a
                                            ' comma.
                                            sLine = """" & sSwiftCode & ""","

                                            ' tegnekonto
                                            sLine = sLine & """" & sTegnkode & ""","

                                            ' intern reference
                                            sLine = sLine & """" & sRefOwn & ""","

                                            ' avsendernr
                                            '01.06.2016 - for fellesinnbetaling skal det stå "FI  " før avsendernr
                                            If oPayment.PayCode = "301" Then
                                                ' The beneficiary number gets a prefix that depends
                                                ' on the identification: "FI" plus two blanks when
                                                ' it starts with 7, that is for prefixes 71, 73 and
                                                ' 75, and "GIRO" plus two blanks otherwise.
                                                If Left$(sIdrNr, 1) = "7" Then
                                                    sLine = sLine & """FI  " & sAvsendernr & ""","
                                                Else
                                                    sLine = sLine & """GIRO  " & sAvsendernr & ""","
                                                End If
                                            Else
                                                ' Pay codes other than 301 write the beneficiary
                                                ' account without any prefix.
                                                sLine = sLine & """" & sAvsendernr & ""","
                                            End If

                                            ' avsendernavn 30.06.2021
                                            sLine = sLine & """" & sSpName & ""","

                                            ' 04.06.2020 - ingen faste lengder mer, kun innhold og komma
                                            sLine = sLine & """""" & ","
                                            sLine = sLine & """""" & ","
                                            sLine = sLine & """""" & ","

                                            ' beløp
                                            sLine = sLine & """" & sBelop & """" & ","

                                            ' dato
                                            sLine = sLine & """" & sDato & """" & ","

                                            ' identifikasjon
                                            sLine = sLine & """" & sIdrNr & ""","

                                            ' Twenty-one empty fields follow, bringing the record
                                            ' to 32 fields before the free texts start.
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
                                            sLine = sLine & """" & "" & ""","
                                            sLine = sLine & """" & "" & ""","
                                            sLine = sLine & """" & "" & ""","
                                            sLine = sLine & """" & "" & ""","
                                            sLine = sLine & """" & "" & ""","
                                            sLine = sLine & """" & "" & ""","
                                            sLine = sLine & """" & "" & ""","
                                            sLine = sLine & """" & "" & ""","
                                            sLine = sLine & """" & "" & ""","

                                            ' 28.04.2020 - fritekstfeltene avkortes etter felt 73
                                            iFreetextCounter = 33
                                            ' iFreetextCounter starts at 33 and is raised before
                                            ' each write, so free texts take counter values 34 to
                                            ' 73. The 41st free text, counted across all invoices
                                            ' of the payment, pushes it past 73 and stops the
                                            ' loops; at most 40 free texts, each cut to 35
                                            ' characters, are appended.
                                            For Each oInvoice In oPayment.Invoices
                                                For Each oFreeText In oInvoice.Freetexts
                                                    iFreetextCounter = iFreetextCounter + 1
                                                    If iFreetextCounter > 73 Then
                                                        Exit For
                                                    End If
                                                    sLine = sLine & """" & Trim$(Left$(oFreeText.Text, 35)) & ""","
                                                Next oFreeText
                                                ' Repeats the limit test so the outer invoice loop
                                                ' also stops once the cap is reached inside the
                                                ' inner loop.
                                                If iFreetextCounter > 73 Then
                                                    Exit For
                                                End If
                                            Next oInvoice

                                            ' Removes the comma after the last field; with no free
                                            ' texts that is the comma after the last empty field.
                                            If Right$(sLine, 1) = "," Then
                                                sLine = Left$(sLine, Len(sLine) - 1)
                                            End If

                                            'Write to file
                                            If Len(sLine) > 0 Then
                                                oFile.WriteLine(sLine)
                                            End If
                                            ' Sett betaling som eksportert
                                            oPayment.Exported = True
                                            ' Pay code 301 goes on to the next invoice and writes
                                            ' another record; any other pay code has already
                                            ' written its single record with the summed amount, so
                                            ' the loop ends here.
                                            If Not oPayment.PayCode = "301" Then
                                                Exit For
                                            End If
                                        Next i
                                    Else
                                        ' International payments write one record per payment with
                                        ' a fixed leading code; as in the other branch the amounts
                                        ' of all invoices are summed and the date is turned into
                                        ' DDMMYY.
                                        sTegnkode = Trim$(oPayment.I_Account)
                                        sAvsendernr = Trim$(oPayment.E_Account)
                                        sSpName = Trim$(Left$(oPayment.E_Name, 35))
                                        sRefOwn = Trim$(Left$(oPayment.REF_Own, 20))

                                        lBeloep = 0
                                        For Each oInvoice In oPayment.Invoices
                                            lBeloep += Val(CStr(oInvoice.MON_InvoiceAmount))
                                        Next oInvoice

                                        sBelop = VB6.Format(lBeloep / 100, "###0.00")
                                        sDato = Right$(oPayment.DATE_Payment, 2) & Mid$(oPayment.DATE_Payment, 5, 2) & Mid$(oPayment.DATE_Payment, 3, 2)
                                        ' Leading record code for the international layout; the
                                        ' rest of the record has its own field order and does not
                                        ' share positions with the domestic record.
                                        sLine = """ERH400"","
                                        'Tegnekonto
                                        sLine = sLine & """" & sTegnkode & ""","
                                        'Transaksjonsreferanse
                                        sLine = sLine & """" & sRefOwn & ""","
                                        'Mottakers konto
                                        sLine = sLine & """" & sAvsendernr & ""","
                                        'Mottakers navn
                                        sLine = sLine & """" & sSpName & ""","
                                        'Mottakers adresse
                                        sLine = sLine & """" & Trim$(oPayment.E_Adr1) & ""","
                                        ' The three beneficiary address lines are written trimmed
                                        ' but are not cut to any length.
                                        sLine = sLine & """" & Trim$(oPayment.E_Adr2) & ""","
                                        sLine = sLine & """" & Trim$(oPayment.E_Adr3) & ""","
                                        sLine = sLine & """""" & ","
                                        'Utførelsesdato
                                        sLine = sLine & """" & sDato & ""","
                                        'Mottagerbank swiftadresse
                                        sLine = sLine & """" & Trim$(oPayment.BANK_SWIFTCode) & ""","
                                        sLine = sLine & """""" & ","
                                        'Overføringsvaluta
                                        sLine = sLine & """" & oPayment.MON_InvoiceCurrency & ""","
                                        'Beløp
                                        sLine = sLine & """" & sBelop & ""","
                                        'Statskode
                                        sLine = sLine & """" & oPayment.Invoices(1).STATEBANK_Code & ""","
                                        ' The state bank code above comes from the first invoice
                                        ' only. When a branch number is given it takes the field
                                        ' otherwise used for the bank name; the three bank address
                                        ' fields follow in both cases, so the number of fields
                                        ' stays the same.
                                        If Not EmptyString(oPayment.BANK_BranchNo) Then
                                            'Bankens filialbenevnelse
                                            sLine = sLine & """" & Trim$(oPayment.BANK_BranchNo) & ""","
                                            'Bankens adresse
                                            sLine = sLine & """" & Trim$(oPayment.BANK_Adr1) & ""","
                                            sLine = sLine & """" & Trim$(oPayment.BANK_Adr2) & ""","
                                            sLine = sLine & """" & Trim$(oPayment.BANK_Adr3) & ""","
                                        Else

                                            'Bankens navn
                                            sLine = sLine & """" & Trim$(oPayment.BANK_Name) & ""","
                                            'Bankens adresse
                                            sLine = sLine & """" & Trim$(oPayment.BANK_Adr1) & ""","
                                            sLine = sLine & """" & Trim$(oPayment.BANK_Adr2) & ""","
                                            sLine = sLine & """" & Trim$(oPayment.BANK_Adr3) & ""","
                                        End If

                                        If oPayment.Priority Then
                                            'Ordreprioritet (Hastegrad)
                                            sLine = sLine & """01"","
                                        Else
                                            'Ordreprioritet (Hastegrad)
                                            sLine = sLine & """02"","
                                        End If

                                        sLine = sLine & """""" & ","

                                        'Kostnadsfordeling
                                        'O = alle kostnader til ordregiver
                                        'S = kostnadene deles mellom ordregiver og mottager
                                        'B = alle kostnader belastes mottager
                                        If oPayment.MON_ChargeMeDomestic And oPayment.MON_ChargeMeAbroad Then
                                            ' Both charge flags set give O, only the domestic flag
                                            ' gives S, and any other combination, including only
                                            ' the abroad flag, gives B.
                                            sLine = sLine & """O"","
                                        ElseIf oPayment.MON_ChargeMeDomestic And Not oPayment.MON_ChargeMeAbroad Then
                                            sLine = sLine & """S"","
                                        Else
                                            sLine = sLine & """B"","
                                        End If

                                        ' Notification party 3 writes an empty field and then the
                                        ' telex or fax identifier, or another empty field for
                                        ' other notification types; any other party writes two
                                        ' empty fields, so the field count is the same either way.
                                        If oPayment.NOTI_NotificationParty = 3 Then
                                            sLine = sLine & """""" & ","
                                            ' "TELEX" eller "FAX" + telexnr/faxnr
                                            If oPayment.NOTI_NotificationType = "TELEX" Or oPayment.NOTI_NotificationType = "FAX" Then
                                                sLine = sLine & """" & Trim$(oPayment.NOTI_NotificationIdent) & ""","
                                            Else
                                                sLine = sLine & """""" & ","
                                            End If
                                        Else
                                            '2 felt
                                            sLine = sLine & """""" & ","
                                            sLine = sLine & """""" & ","
                                        End If

                                        sLine = sLine & """""" & ","

                                        'Melding til banken
                                        sLine = sLine & """" & Left$(oPayment.NOTI_NotificationMessageToBank, 35) & ""","
                                        ' The message to the bank is split over two fields,
                                        ' characters 1-35 and 36-70; anything beyond 70 characters
                                        ' is dropped.
                                        sLine = sLine & """" & Mid$(oPayment.NOTI_NotificationMessageToBank, 35 + 1, 35) & ""","

                                        sLine = sLine & """""" & ","
                                        sLine = sLine & """""" & ","
                                        sLine = sLine & """""" & ","
                                        sLine = sLine & """""" & ","
                                        sLine = sLine & """""" & ","

                                        'Fritekstlinjer, flettes sammen
                                        sFreeText = ""
                                        ' All free texts of all invoices are joined with single
                                        ' blanks, trimmed, and split over four fields of 35
                                        ' characters (1-35, 36-70, 71-105, 106-140); text beyond
                                        ' 140 characters is dropped.
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreeText In oInvoice.Freetexts
                                                sFreeText = sFreeText & " " & Trim$(oFreeText.Text)
                                            Next oFreeText
                                        Next oInvoice

                                        sFreeText = Trim$(sFreeText)
                                        sLine = sLine & """" & Left$(sFreeText, 35) & ""","
                                        sLine = sLine & """" & Mid$(sFreeText, 36, 35) & ""","
                                        sLine = sLine & """" & Mid$(sFreeText, 71, 35) & ""","
                                        sLine = sLine & """" & Mid$(sFreeText, 106, 35) & ""","

                                        sLine = sLine & """""" & ","

                                        'Betalingsland
                                        sLine = sLine & """" & oPayment.E_CountryCode & """"

                                        ' This record ends with the country field and no trailing
                                        ' comma, so nothing is cut off before writing.
                                        If Len(sLine) > 0 Then
                                            oFile.WriteLine(sLine)
                                        End If

                                        ' Sett betaling som eksportert
                                        oPayment.Exported = True
                                    End If
                                End If
                            Next oPayment 'payment

                        End If
                    Next oBatch 'batch
                End If
            Next oBabelFile

        Catch ex As Exception

            ' Any error is rethrown as a PaymentException carrying the function name, the original
            ' message and exception, the payment being processed at that moment (Nothing if no
            ' payment had been read yet) and the output file name.
            Throw New Payment.PaymentException("Function: WriteValvoro_DK_Domestic" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            'Close file
            If Not oFile Is Nothing Then
                ' Runs on success and on failure alike, so the stream is always closed and records
                ' written before an error stay in the file.
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when no exception escapes the Try, since the Catch always rethrows.
        WriteValvoro_DK_Domestic = True

    End Function
    ''' <summary>
    ''' Create Payment record for Global Online MT101
    ''' Writes out the containing of oBabelFiles to the file specified in
    ''' sFilenameOut
    ''' The boolean bMultiFiles tells if each BabelFile (True) is to be written
    ''' to a separate file, or all Babelfiles (False) in the collection
    ''' is to appended to the same file.
    ''' The paramter iFormat_ID is used to distinguish different formats
    ''' i.e. if there are more than one ERP-system/source of data in the collection
    ''' </summary>
    Public Function WriteHBGlobalOnline_MT101File(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef iFilenameInNo As Short, ByRef sCompanyNo As String, ByRef sBranch As String, ByRef sVersion As String, ByRef nSequenceNumberStart As Double, ByRef nSequenceNumberEnd As Double) As Boolean

        ' Each run of payments gets a sequence A header from WriteSequenceARecord, written again
        ' whenever the debit account, execution date or pay type changes. An international payment
        ' then gets one transaction block, while a domestic payment gets one block per invoice in
        ' a layout picked by the debit bank's country. Validation failures are raised with
        ' Err.Raise and leave this function as PaymentException.
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim oBabelFile As BabelFile
        Dim bExportoBabel As Boolean
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bBatchStartWritten As Boolean
        Dim bPaymentExported As Boolean
        Dim bFileEndWritten As Boolean
        ' Counts payments across the whole call and is never reset per file; it feeds the :20:
        ' file id and is the :21: reference when no own reference is given. It is raised after the
        ' header, so the first header of a call uses 0 and the first transaction falls back to 1.
        Dim lPaymentCounter As Integer
        ' Account found by the debit-account lookup. It stays set after the lookup loop exits and
        ' is read by WriteSequenceARecord for the contract number, also for later payments that
        ' reuse the cached debit account.
        Dim oaccount As Account
        Dim oClient As Client
        Dim bAccountFound As Boolean
        ' Debit account of the last lookup that found a match; a payment with the same I_Account
        ' skips the client search. It starts as Nothing, which compares equal to an empty string.
        Dim sOldAccount As String
        ' BIC of the debit account from the client setup; its length is checked, and its
        ' characters 5-6 pick the country layout.
        Dim sGOBIC As String
        ' Short description of the current payment (name, account, amount, debit account) appended
        ' to every validation error so the failing payment can be identified.
        Dim sMessage As String
        ' True while the current sequence A header still applies; it is cleared on a change of
        ' debit account, execution date or pay type, and the next payment then writes a new
        ' header.
        Dim bCarriedForward As Boolean
        ' True only when the debit BIC begins with HAND; it gates the :21F:/:36: exchange lines
        ' and the :56A: intermediary in the international block.
        Dim bSalary As Boolean
        ' Execution date of the current header in YYYYMMDD form, written as :30: by
        ' WriteSequenceARecord.
        Dim sFirstDate As String
        ' Pay type of the previous payment; a change forces a new header, so international and
        ' domestic payments never share one.
        Dim sOldPayType As String
        Dim sFileID As String
        ' Holds the :36: line built together with :21F:; it is written only at the end of the
        ' international block, after :71A:.
        Dim sExchangeCode As String
        Dim sTmp As String
        Dim sString As String
        ' Set by domestic branches that need remittance text; only the Swedish branch tests it,
        ' raising an error when the text turns out empty.
        Dim bPayFI As Boolean
        ' For British and Dutch domestic payments, True when the payment is neither cheque, urgent
        ' nor (Dutch) a salary type; it selects the short beneficiary and remittance forms.
        Dim bSendCredits As Boolean
        ' True for Dutch accounts shorter than 8 characters, which are handled as post bank
        ' accounts and require a city.
        Dim bTestPostbox As Boolean
        Dim bOK As Boolean
        ' The four characters after country code and check digits of a Swedish IBAN; compared with
        ' two fixed values to decide how the account number is rebuilt.
        Dim sAvregningskonto As String
        ' sFIKode, sFIRef and sFIKreditor are filled by ValidateFI from the Danish reference built
        ' in sTmp; only the form code and the reference part are used when writing.
        Dim sFIKode As String
        Dim sFIRef As String
        Dim sFIKreditor As String
        ' Error text returned by ValidateFI and ValidateBankID, used as the message when they
        ' fail.
        Dim sErrorString As String
        ' Country of the debit bank, taken from its BIC; it selects the domestic layout and some
        ' international rules such as :71A:OUR for the USA.
        Dim eCountryCode As BabelFiles.CountryName
        Dim eHBGOInstructionCode As HBGOInstructionCode
        ' Branch type passed ByRef to ValidateBankID for the German and British checks.
        Dim iBankBranchType As BabelFiles.BankBranchType

        ' Fra dagens dato:
        Dim sNow As String
        Dim iCounter As Integer
        ' Length limit handed to DiminishFreetext; it is set to 140 wherever it is used.
        Dim iMaxlevel As Short
        ' Line length for the Dutch free-text :70:, 32 for the short form and 35 otherwise.
        Dim iLineLength As Short

        Try

            bFileEndWritten = False

            'Open the file to be written on
            oFs = New Scripting.FileSystemObject
            ' Opened for appending with creation allowed, so output from earlier calls on the same
            ' path is kept.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' Starting without a header makes the first qualifying payment write sequence A.
            bCarriedForward = False
            ' Today's date as YYYYMMDD; strings in this form sort in date order, so the plain
            ' string comparison below finds payments dated in the past.
            sNow = VB6.Format(Now, "YYYYMMDD")
            lPaymentCounter = 0
            bAccountFound = False
            sOldPayType = ""

            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Same selection test as in the domestic writer: format ID, and with
                        ' bMultiFiles also debit account and own reference, matched
                        ' case-insensitively.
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
                        If bExportoBabel Then Exit For
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch
                If bExportoBabel Then

                    'Find next Batch that is to be exported
                    For Each oBatch In oBabelFile.Batches
                        bBatchStartWritten = False
                        'Find all payments that are to be exported

                        For Each oPayment In oBatch.Payments
                            ' Per-batch scan with the same selection test; only batches holding a
                            ' qualifying payment are written.
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bBatchStartWritten = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bBatchStartWritten = True
                                        End If
                                    End If
                                End If
                            End If
                            If bBatchStartWritten Then Exit For
                        Next oPayment
                        If Not bBatchStartWritten Then
                            bBatchStartWritten = False
                        Else

                            For Each oPayment In oBatch.Payments
                                bPaymentExported = False
                                ' Selection test for the writing pass, identical to the two scans
                                ' above.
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

                                    ' Find the debit account in the client setup
                                    If oPayment.I_Account <> sOldAccount Then
                                        ' New debit account: every client of this format's setup
                                        ' is searched for an account matching either the stored or
                                        ' the trimmed converted account number, and the first
                                        ' match wins.
                                        bAccountFound = False
                                        ' FileSetups is indexed by iFormat_ID, the same value that
                                        ' selects the payments.
                                        For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                            For Each oaccount In oClient.Accounts
                                                If oaccount.Account = oPayment.I_Account Or Trim$(oaccount.ConvertedAccount) = oPayment.I_Account Then
                                                    sGOBIC = Trim$(oaccount.SWIFTAddress)
                                                    ' Caching the account here lets later payments with
                                                    ' the same I_Account reuse sGOBIC and oaccount
                                                    ' without another search.
                                                    sOldAccount = oPayment.I_Account
                                                    bAccountFound = True
                                                    Exit For
                                                End If
                                            Next oaccount
                                            If bAccountFound Then
                                                ' A customer identity is required as soon as an
                                                ' account is found, even if that account has its own
                                                ' contract number; WriteSequenceARecord uses
                                                ' sCompanyNo only when ContractNo is empty.
                                                If EmptyString(sCompanyNo) Then
                                                    Err.Raise(1, "WriteHBGlobalOnline_MT101File", "No Customer identity in Valvoro stated")
                                                End If
                                                Exit For
                                            End If
                                        Next oClient
                                        ' Any change of debit account, found or not, ends the
                                        ' current header.
                                        bCarriedForward = False
                                    End If

                                    ' An unknown debit account stops the whole export. On the very
                                    ' first payment an empty I_Account equals the initial Nothing
                                    ' in sOldAccount, so no search runs and this error is raised
                                    ' as well.
                                    If Not bAccountFound Then
                                        Err.Raise(1, "WriteHBGlobalOnline_MT101File", "The debitaccount " & oPayment.I_Account & " is unknown to PelnoVik. You must enter information about the account in the Client setup.")
                                    End If

                                    ' Check earliest date, and test if new message must be written
                                    If oPayment.DATE_Payment = "19900101" Then
                                        ' A payment carrying this exact date value is given
                                        ' today's date, and the payment object itself is changed.
                                        oPayment.DATE_Payment = sNow
                                    End If
                                    ' A date before today keeps the payment's own date but
                                    ' executes it today, so all such payments share one header
                                    ' dated today instead of one per past date.
                                    If oPayment.DATE_Payment < sNow Then
                                        ' New message must be made
                                        If sNow = sFirstDate Then
                                            ' Avoid new message for each payment
                                        Else
                                            sFirstDate = sNow
                                            bCarriedForward = False
                                        End If
                                    Else

                                        ' Today or later: the payment's own date becomes the
                                        ' execution date, and a new header follows whenever it
                                        ' differs from the current one, so payments in mixed date
                                        ' order produce more headers.
                                        If oPayment.DATE_Payment = sFirstDate Then
                                            ' No changes
                                        Else
                                            sFirstDate = oPayment.DATE_Payment
                                            bCarriedForward = False
                                        End If

                                    End If

                                    ' Stores the debit BIC on the payment; the :77B: step reads
                                    ' the country back from this property.
                                    oPayment.BANK_I_SWIFTCode = sGOBIC

                                    sMessage = ""
                                    sMessage = "Beneficiary's name: " & oPayment.E_Name & vbCrLf
                                    sMessage = sMessage & "Beneficiary's account: " & oPayment.E_Account & vbCrLf
                                    ' The amount in the error text is MON_InvoiceAmount divided by
                                    ' 100 with the point turned into a comma, e.g. 123456 reads as
                                    ' 1234,56.
                                    sMessage = sMessage & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace$(LTrim$(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf
                                    sMessage = sMessage & "Payer's account: " & oPayment.I_Account

                                    bSalary = True
                                    ' The prefix test is case-insensitive under Option Compare
                                    ' Text.
                                    If Not Left$(sGOBIC, 4) = "HAND" Then
                                        bSalary = False
                                    End If

                                    ' IsPaymentDomestic sets the pay type in place: a non-domestic
                                    ' payment becomes "I", a domestic one becomes "D" unless it is
                                    ' already "S", so salary payments keep their type.
                                    If Not IsPaymentDomestic(oPayment, sGOBIC, True, True, False, "") Then
                                        oPayment.PayType = "I"
                                    Else
                                        If oPayment.PayType <> "S" Then
                                            oPayment.PayType = "D"
                                        End If
                                    End If

                                    ' The debit BIC must be 8 or 11 characters; characters 5-6 are
                                    ' its country code and pick eCountryCode, e.g. an 11-character
                                    ' BIC with SE there selects Sweden. Any other length or
                                    ' country raises error 1000.
                                    Select Case Len(Trim$(sGOBIC))

                                        Case 8, 11
                                            Select Case UCase$(Mid$(sGOBIC, 5, 2))
                                                Case "DK"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Denmark
                                                Case "FI"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Finland
                                                Case "FR"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.France
                                                Case "DE"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Germany
                                                Case "GB"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Great_Britain
                                                Case "HK"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Hong_Kong
                                                Case "LU"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Luxemburg
                                                Case "NL"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Netherlands
                                                Case "NO"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Norway
                                                Case "PL"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Poland
                                                Case "SG"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Singapore
                                                Case "SE"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.Sweden
                                                Case "US"
                                                    eCountryCode = valdeNia.BabelFiles.CountryName.USA
                                                Case Else
                                                    Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong Swift code in Valvoro stated." _
                                                        & vbCrLf & vbCrLf & "Swiftcode:" & sGOBIC & vbCrLf & "Debit bankgiro: " & oPayment.I_Account _
                                                        & vbCrLf & sMessage)
                                            End Select
                                        Case Else
                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong Swift code in Valvoro stated." _
                                                & vbCrLf & vbCrLf & "Swiftcode:" & sGOBIC & vbCrLf & "Debit bankgiro: " & oPayment.I_Account _
                                                & vbCrLf & sMessage)
                                    End Select

                                    ' A pay type change ends the header; together with the account
                                    ' and date checks, a header is written before the first
                                    ' payment and again whenever any of the three changes.
                                    If sOldPayType <> oPayment.PayType Then
                                        bCarriedForward = False
                                        sOldPayType = oPayment.PayType
                                    End If
                                    If Not bCarriedForward Then
                                        'Add header for new message
                                        If Not EmptyString(oBabelFile.File_id) Then
                                            ' With a file id, trimmed File_id, the counter and a
                                            ' 12-character timestamp are joined and only the last
                                            ' 16 characters kept, so a long File_id loses its
                                            ' leading characters; e.g. a 7-character id with
                                            ' counter 12 gives 21 characters and the first 5 are
                                            ' dropped.
                                            sFileID = Right$(Trim$(oBabelFile.File_id) & Trim$(Str(lPaymentCounter)) & Left$(VB6.Format(Now, "SSMMHHDDMMYY"), 16), 16)
                                        Else
                                            ' Without a file id, a 12-character timestamp is
                                            ' followed by the counter and cut to the last 16
                                            ' characters, so a counter of five or more digits
                                            ' pushes out leading timestamp digits.
                                            sFileID = Right$(VB6.Format(Now, "YYMMDDHHMMSS") & Trim$(Str(lPaymentCounter)), 16)
                                        End If
                                        ' Writes the sequence A lines for this run from the cached
                                        ' account, the customer identity, the debit BIC and the
                                        ' current execution date.
                                        sLine = CStr(WriteSequenceARecord(oFile, oaccount, oPayment, eCountryCode, sCompanyNo, sGOBIC, sFirstDate, lPaymentCounter, sMessage, Right$(sFileID, 16)))
                                        bCarriedForward = True
                                    End If

                                    ' Raised once per payment after any header, so references and
                                    ' later file ids reflect how many payments came before.
                                    lPaymentCounter = lPaymentCounter + 1

                                    'New 03.04.2019
                                    If oPayment.PayType = "I" Then

                                        ' International block, one transaction per payment: :21:
                                        ' is the last 16 characters of REF_Own, or the counter
                                        ' when it is empty.
                                        If EmptyString(oPayment.REF_Own) Then
                                            oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                        Else
                                            oFile.WriteLine(":21:" & Right$(Trim$(oPayment.REF_Own), 16))
                                        End If

                                        sExchangeCode = ""

                                        ' 19.05.2020 - add :21F not mandatory
                                        If Not oPayment.ERA_ExchRateAgreed = 0 Then
                                            ' An agreed exchange rate takes precedence over a
                                            ' forward contract, which is looked at only when
                                            ' ERA_ExchRateAgreed is zero. Either way the deal or
                                            ' contract number goes to :21F: at once, and the rate
                                            ' is kept for :36: at the end of the block.
                                            If Not EmptyString(oPayment.ERA_DealMadeWith) Then
                                                ' 14.02.2023 only include for certain countries.
                                                If bSalary Then
                                                    Select Case eCountryCode
                                                        ' Only listed countries get these lines; a debit
                                                        ' bank in France, Luxemburg or Sweden writes neither
                                                        ' :21F: nor :36:.
                                                        Case CountryName.Norway, CountryName.Denmark, CountryName.Finland, CountryName.Great_Britain, CountryName.Germany, CountryName.Netherlands, CountryName.Poland, CountryName.Hong_Kong, CountryName.Singapore, CountryName.USA
                                                            oFile.WriteLine(":21F:" & Left$(Trim$(oPayment.ERA_DealMadeWith), 16))
                                                            ' The rate goes through the same comma insertion as
                                                            ' amounts, e.g. a stored 1050 is written as 10,50.
                                                            sExchangeCode = ":36:" & HBGOConvertToCorrectAmount(oPayment.ERA_ExchRateAgreed)
                                                    End Select
                                                End If
                                            End If
                                        ElseIf Not oPayment.FRW_ForwardContractRate = 0 Then
                                            If Not EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                ' 14.02.2023 only include for certain countries.
                                                If bSalary Then
                                                    Select Case eCountryCode
                                                        Case CountryName.Norway, CountryName.Denmark, CountryName.Finland, CountryName.Great_Britain, CountryName.Germany, CountryName.Netherlands, CountryName.Poland, CountryName.Hong_Kong, CountryName.Singapore, CountryName.USA
                                                            oFile.WriteLine(":21F:" & Left$(Trim$(oPayment.FRW_ForwardContractNo), 16))
                                                            sExchangeCode = ":36:" & HBGOConvertToCorrectAmount(oPayment.FRW_ForwardContractRate)
                                                    End Select
                                                End If
                                            End If
                                        End If

                                        ' Instruction code precedence: own-account transfer, then
                                        ' priority, then cheque; a payment with none of these
                                        ' writes no :23E: line.
                                        If oPayment.ToOwnAccount Then
                                            oFile.WriteLine(":23E:INTC")
                                            eHBGOInstructionCode = HBGOInstructionCode.INTC
                                        ElseIf oPayment.Priority Then
                                            oFile.WriteLine(":23E:URGP")
                                            eHBGOInstructionCode = HBGOInstructionCode.URGP
                                        ElseIf oPayment.Cheque > 0 Then     ' Send cheque
                                            Select Case eCountryCode
                                                ' Cheques from a Swedish, British or Luxemburg debit
                                                ' bank use CHQB; every other country uses CORT.
                                                Case CountryName.Sweden, CountryName.Great_Britain, CountryName.Luxemburg
                                                    oFile.WriteLine(":23E:CHQB")
                                                    eHBGOInstructionCode = HBGOInstructionCode.CHQB
                                                Case Else
                                                    oFile.WriteLine(":23E:CORT")
                                                    eHBGOInstructionCode = HBGOInstructionCode.CORT
                                            End Select
                                        Else
                                            eHBGOInstructionCode = HBGOInstructionCode.No_Code
                                        End If

                                        'Set 32B for the Payment
                                        sLine = ":32B:"

                                        ' The currency is mandatory here and must be exactly three
                                        ' characters after trimming; unlike the domestic layouts
                                        ' there is no default currency.
                                        If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No currencycode stated. The code must be 3 positions.." _
                                                & vbCrLf & vbCrLf & "Currencycode:" & sGOBIC & vbCrLf & sMessage)
                                        ElseIf Not Len(Trim$(oPayment.MON_InvoiceCurrency)) = 3 Then
                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong currencycode stated. The code must be 3 positions.." _
                                                & vbCrLf & vbCrLf & "Currencycode:" & sGOBIC & vbCrLf & sMessage)
                                        Else
                                            sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency)
                                        End If
                                        ' The amount is the payment total in hundredths, converted
                                        ' to a comma decimal, e.g. 250075 becomes 2500,75.
                                        sLine = sLine & HBGOConvertToCorrectAmount(oPayment.MON_InvoiceAmount)

                                        oFile.WriteLine(sLine)

                                        ' XNET 04.01.2016 added correspondent bank
                                        If bSalary Then
                                            ' An intermediary :56A: is written only for bSalary, a
                                            ' stated correspondent BIC and an INTC or CORT
                                            ' instruction code.
                                            If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Then
                                                If eHBGOInstructionCode = HBGOInstructionCode.INTC Or eHBGOInstructionCode = HBGOInstructionCode.CORT Then
                                                    oFile.WriteLine(":56A:" & Trim$(oPayment.BANK_SWIFTCodeCorrBank))
                                                End If
                                            End If
                                        Else
                                        End If

                                        ' CHQB gets no account-with-institution field; every other
                                        ' case needs a beneficiary BIC or a typed branch number.
                                        If Not eHBGOInstructionCode = HBGOInstructionCode.CHQB Then
                                            If EmptyString(oPayment.BANK_SWIFTCode) Then
                                                If Not EmptyString(oPayment.BANK_BranchNo) And oPayment.BANK_BranchType > 1 Then
                                                    sTmp = ""
                                                    Select Case oPayment.BANK_BranchType
                                                        Case BabelFiles.BankBranchType.Bankleitzahl
                                                            sTmp = "BL"
                                                        Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                                                            sTmp = "AT"
                                                        Case BabelFiles.BankBranchType.Chips
                                                            sTmp = "FW"
                                                        Case BabelFiles.BankBranchType.Fedwire
                                                            sTmp = "FW"
                                                        Case BabelFiles.BankBranchType.SortCode
                                                            sTmp = "SC"
                                                        Case BabelFiles.BankBranchType.US_ABA
                                                            sTmp = "FW"
                                                    End Select
                                                    oFile.WriteLine(":57C://" & sTmp & Trim$(oPayment.BANK_BranchNo))
                                                Else
                                                    ' Neither a BIC nor a usable branch number stops the
                                                    ' export.
                                                    Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Neither a SWIFT-code nor a branchcode is stated. You must at least state one of the codes." _
                                                    & vbCrLf & vbCrLf & "SWIFT-code:" & oPayment.BANK_SWIFTCode & vbCrLf & sMessage)
                                                End If
                                            Else
                                                ' The trimmed BIC is written back to the payment
                                                ' before its length is checked.
                                                oPayment.BANK_SWIFTCode = Trim$(oPayment.BANK_SWIFTCode)
                                                If Not Len(oPayment.BANK_SWIFTCode) = 8 And Not Len(oPayment.BANK_SWIFTCode) = 11 Then
                                                    ' Only 8 and 11 characters are accepted for the
                                                    ' beneficiary BIC, the same lengths required of the
                                                    ' debit BIC.
                                                    Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong SWIFT-code detected. The code must be either 8 or 11 positions." _
                                                    & vbCrLf & vbCrLf & "SWIFT-code:" & oPayment.BANK_SWIFTCode & vbCrLf & sMessage)
                                                Else
                                                    ' Add branch type and branch number if stated
                                                    If Not EmptyString(oPayment.BANK_BranchNo) And oPayment.BANK_BranchType > 1 Then
                                                        sTmp = ""
                                                        Select Case oPayment.BANK_BranchType
                                                            Case BabelFiles.BankBranchType.Bankleitzahl
                                                                sTmp = "BL"
                                                            Case BabelFiles.BankBranchType.Bankleitzahl_Austria
                                                                sTmp = "AT"
                                                            Case BabelFiles.BankBranchType.Chips
                                                                sTmp = "FW"
                                                            Case BabelFiles.BankBranchType.Fedwire
                                                                sTmp = "FW"
                                                            Case BabelFiles.BankBranchType.SortCode
                                                                sTmp = "SC"
                                                            Case BabelFiles.BankBranchType.US_ABA
                                                                sTmp = "FW"
                                                        End Select
                                                        oFile.WriteLine(":57A://" & sTmp & Trim$(oPayment.BANK_BranchNo))
                                                        oFile.WriteLine(oPayment.BANK_SWIFTCode)
                                                    Else
                                                        oFile.WriteLine(":57A:" & oPayment.BANK_SWIFTCode)
                                                    End If
                                                End If
                                            End If
                                        End If

                                        'Set 59 = BeneficiaryCustomer

                                        sTmp = ""
                                        ' The beneficiary account may be empty only for CHQB, or
                                        ' for a Swedish debit bank with CORT or INTC; every other
                                        ' case raises error 1000.
                                        If EmptyString(oPayment.E_Account) Then
                                            If eHBGOInstructionCode = HBGOInstructionCode.CHQB Then
                                                'No beneficiaryAccount due to that he brings the ID when collecting the
                                                'cheque towards his/hers own bank
                                            Else
                                                If eCountryCode = CountryName.Sweden And (eHBGOInstructionCode = HBGOInstructionCode.CORT Or eHBGOInstructionCode = HBGOInstructionCode.INTC) Then
                                                    'Beneficiary bank handles the name and all the address

                                                Else
                                                    Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                    & vbCrLf & vbCrLf & "Accountnumber:" & oPayment.E_Account & vbCrLf & sMessage)
                                                End If
                                            End If
                                        End If

                                        ' The first non-empty part among account, name, first and
                                        ' second address line and zip/city gets the :59: tag, and
                                        ' the rest follow on new lines inside the same WriteLine,
                                        ' each cut to 35 characters; the account is preceded by a
                                        ' slash.
                                        sTmp = ""
                                        If Not EmptyString(oPayment.E_Account) Then
                                            sTmp = ":59:/" & Trim$(oPayment.E_Account)
                                        End If
                                        If Not EmptyString(oPayment.E_Name) Then
                                            If EmptyString(sTmp) Then
                                                sTmp = ":59:" & Left$(Trim$(oPayment.E_Name), 35)
                                            Else
                                                sTmp = sTmp & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                            End If
                                        End If
                                        If Not EmptyString(oPayment.E_Adr1) Then
                                            If EmptyString(sTmp) Then
                                                sTmp = ":59:" & Left$(Trim$(oPayment.E_Adr1), 35)
                                            Else
                                                sTmp = sTmp & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                            End If
                                        End If

                                        If Not EmptyString(oPayment.E_Adr2) Then
                                            If EmptyString(sTmp) Then
                                                sTmp = ":59:" & Left$(Trim$(oPayment.E_Adr2), 35)
                                            Else
                                                sTmp = sTmp & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                            End If
                                        End If

                                        ' Zip and city share one line; city alone is used only
                                        ' when zip is empty.
                                        If Not EmptyString(oPayment.E_Zip) Then
                                            If EmptyString(sTmp) Then
                                                sTmp = ":59:" & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                            Else
                                                sTmp = sTmp & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                            End If
                                        Else
                                            If Not EmptyString(oPayment.E_City) Then
                                                If EmptyString(sTmp) Then
                                                    sTmp = ":59:" & Left$(Trim$(oPayment.E_City), 35)
                                                Else
                                                    sTmp = sTmp & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                End If
                                            End If
                                        End If

                                        oFile.WriteLine(sTmp)

                                        'Set 70 Remittance Information
                                        sString = ""
                                        ' Free texts of all invoices are joined without separators
                                        ' before the text is split into lines.
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreeText In oInvoice.Freetexts
                                                sString = sString & Trim$(oFreeText.Text)
                                            Next oFreeText
                                        Next oInvoice
                                        ' Over 140 characters: with a profile in use,
                                        ' DiminishFreetext is asked to bring the text to 140;
                                        ' otherwise it is simply cut at 140.
                                        If Len(sString) > 140 Then
                                            If oBabelFile.VB_ProfileInUse Then
                                                iMaxlevel = 140
                                                sString = WriteSEBScreen.DiminishFreetext(sString, iMaxlevel, oPayment.E_Name & vbCrLf & oPayment.MON_InvoiceAmount)

                                            Else
                                                sString = Left$(sString, 140)
                                            End If
                                        End If

                                        iCounter = 1
                                        ' Writes up to four lines of 35 characters, the first
                                        ' tagged :70:; e.g. 100 characters give lines of 35, 35
                                        ' and 30.
                                        For iCounter = 1 To 4
                                            If EmptyString(sString) Then
                                                Exit For
                                            End If
                                            If iCounter = 1 Then
                                                oFile.WriteLine(":70:" & Left$(sString, 35))
                                            Else
                                                oFile.WriteLine(Left$(sString, 35))
                                            End If
                                            If Len(sString) > 35 Then
                                                sString = Mid$(sString, 36)
                                            Else
                                                sString = ""
                                                Exit For
                                            End If
                                        Next iCounter

                                        'Set 77B Regulatory reporting
                                        Select Case Mid$(oPayment.BANK_I_SWIFTCode, 5, 2)
                                            ' Regulatory reporting depends on the debit bank's
                                            ' country: LU, NO and SE write a slash, the state bank
                                            ' code converted by bbGetStateBankCode, another slash,
                                            ' the beneficiary country and up to 19 characters of
                                            ' state bank text, all from the first invoice only.
                                            Case "LU"
                                                sLine = "/" & resource.bbGetStateBankCode(oPayment.Invoices.Item(1).STATEBANK_Code, "LU", "", "") & "/" & Trim$(oPayment.E_CountryCode)
                                                If Not EmptyString(oPayment.Invoices.Item(1).STATEBANK_Text) Then
                                                    sLine = sLine & Left$(Trim$(oPayment.Invoices.Item(1).STATEBANK_Text), 19)
                                                End If
                                            Case "NO"
                                                sLine = "/" & resource.bbGetStateBankCode(oPayment.Invoices.Item(1).STATEBANK_Code, "NO", "", "") & "/" & Trim$(oPayment.E_CountryCode)
                                                If Not EmptyString(oPayment.Invoices.Item(1).STATEBANK_Text) Then
                                                    sLine = sLine & Left$(Trim$(oPayment.Invoices.Item(1).STATEBANK_Text), 19)
                                                End If
                                            Case "SE"
                                                sLine = "/" & resource.bbGetStateBankCode(oPayment.Invoices.Item(1).STATEBANK_Code, "SE", "", "") & "/" & Trim$(oPayment.E_CountryCode)
                                                If Not EmptyString(oPayment.Invoices.Item(1).STATEBANK_Text) Then
                                                    sLine = sLine & Left$(Trim$(oPayment.Invoices.Item(1).STATEBANK_Text), 19)
                                                End If
                                            Case Else
                                                ' Other countries write two slashes and the debit
                                                ' bank's country code.
                                                sLine = "//" & Mid$(oPayment.BANK_I_SWIFTCode, 5, 2)
                                        End Select
                                        oFile.WriteLine(":77B:" & sLine)

                                        ' Set 71A - OUR, SHA or BEN
                                        If eCountryCode = CountryName.USA Then
                                            ' A US debit bank always gets OUR. Elsewhere both
                                            ' charge flags give OUR, exactly one gives SHA and
                                            ' neither gives BEN.
                                            oFile.WriteLine(":71A:OUR")
                                        ElseIf oPayment.MON_ChargeMeDomestic = True Then
                                            If oPayment.MON_ChargeMeAbroad = True Then
                                                oFile.WriteLine(":71A:OUR")
                                            Else
                                                oFile.WriteLine(":71A:SHA")
                                            End If
                                        Else
                                            If oPayment.MON_ChargeMeAbroad = True Then
                                                oFile.WriteLine(":71A:SHA")
                                            Else
                                                oFile.WriteLine(":71A:BEN")
                                            End If
                                        End If

                                        ' Exchange rate
                                        If Not EmptyString(sExchangeCode) Then
                                            ' The :36: rate line built earlier closes the
                                            ' international block.
                                            oFile.WriteLine(sExchangeCode)
                                        End If
                                    Else

                                        ' Domestic and salary payments use the layout of the debit
                                        ' bank's country and write one transaction per invoice,
                                        ' each with its own :21: and a :32B: holding that
                                        ' invoice's amount.
                                        Select Case eCountryCode

                                            Case valdeNia.BabelFiles.CountryName.Denmark

                                                ' Danish layout: :21: is the last 16 characters of
                                                ' the invoice's own reference, or the payment
                                                ' counter, so several invoices without references
                                                ' share the same counter value.
                                                For Each oInvoice In oPayment.Invoices
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    If oPayment.PayType = "S" Then
                                                        oFile.WriteLine(":23E:SALY")
                                                    Else

                                                    End If

                                                    'Set 32B for the Payment
                                                    sLine = ":32B:"
                                                    ' An empty currency defaults to DKK; a non-empty one
                                                    ' must be three characters but is not limited to
                                                    ' DKK.
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine = sLine & "DKK"
                                                    ElseIf Not Len(Trim$(oPayment.MON_InvoiceCurrency)) = 3 Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong currencycode detected. The code must be 3 positions." _
                                                            & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sMessage)
                                                    Else
                                                        sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If

                                                    sLine = sLine & HBGOConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)

                                                    oFile.WriteLine(sLine)
                                                    sTmp = ""

                                                    '2010.09.17
                                                    oPayment.E_Account = Trim$(oPayment.E_Account)

                                                    ' An IBAN is reduced to everything after its first
                                                    ' four characters (country code and check digits),
                                                    ' and the payment keeps the shortened account.
                                                    If ValidateIBAN(oPayment.E_Account, False) Then
                                                        oPayment.E_Account = Mid$(oPayment.E_Account, 5)
                                                    End If

                                                    If Len(Trim$(oPayment.E_Account)) > 0 Then

                                                        ' sTmp is still empty here, so with a beneficiary
                                                        ' account a reference of three or more characters
                                                        ' becomes code-dash-rest-dash, e.g. 71123 gives
                                                        ' 71-123-, and a shorter one gives code-dash.
                                                        ' Without an account there is no trailing dash, e.g.
                                                        ' 71-123.
                                                        If Len(oInvoice.Unique_Id) > 2 Then
                                                            sTmp = Left$(oInvoice.Unique_Id, 2) & "-" & Mid$(oInvoice.Unique_Id, 3) & "-" & sTmp
                                                        ElseIf Len(oInvoice.Unique_Id) > 0 Then
                                                            sTmp = Left$(oInvoice.Unique_Id, 2) & "-" & sTmp
                                                        Else
                                                            sTmp = ""
                                                        End If
                                                    Else
                                                        If Len(oInvoice.Unique_Id) > 0 Then
                                                            sTmp = Left$(oInvoice.Unique_Id, 2) & "-" & Mid$(oInvoice.Unique_Id, 3)
                                                        Else
                                                            sTmp = ""
                                                        End If
                                                    End If

                                                    bPayFI = False
                                                    sString = ""
                                                    ' Salary payments ignore reference and free texts:
                                                    ' :59: with the account, the name and address lines
                                                    ' from HBGOAddE_Info, and no :70: since the text
                                                    ' stays empty.
                                                    If oPayment.PayType = "S" Then
                                                        If Not EmptyString(oPayment.E_Account) Then
                                                            oFile.WriteLine(":59:/" & Trim$(oPayment.E_Account))
                                                        Else
                                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                            & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                        End If
                                                        oFile.WriteLine(HBGOAddE_Info(oPayment))

                                                        bPayFI = False
                                                        sString = ""

                                                    ElseIf Len(sTmp) = 0 Then

                                                        ' No reference: a plain :59: with the account, and
                                                        ' the invoice's free texts as remittance.
                                                        If Not EmptyString(oPayment.E_Account) Then
                                                            oFile.WriteLine(":59:/" & Trim$(oPayment.E_Account))
                                                        Else
                                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                                & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                        End If
                                                        oFile.WriteLine(HBGOAddE_Info(oPayment))

                                                        bPayFI = False
                                                        sString = ""

                                                        ' XNET 19.10.2011
                                                        ' Get freetextlines from Invoice and append
                                                        For Each oFreeText In oInvoice.Freetexts
                                                            sString = sString & Trim$(oFreeText.Text)
                                                        Next oFreeText

                                                    Else
                                                        ' ValidateFI fills sFIKode and sFIRef from sTmp. The
                                                        ' code it returns picks the :59: prefix and the
                                                        ' remittance below.
                                                        ' The reference holds no kreditor number (that is E_Account), so a known type fails the
                                                        ' length test and is still written. An unknown type would leave out :59:.
                                                        If Not ValidateFI(sTmp, sFIKode, sFIRef, sFIKreditor, BabelFiles.FileType.HB_GlobalOnline_MT101, sErrorString, True) And EmptyString(sFIKode) Then
                                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", sErrorString _
                                                                & vbCrLf & vbCrLf & "Reference:" & sTmp & vbCrLf & sMessage)
                                                        End If

                                                        ' The form code picks the :59: prefix and the
                                                        ' remittance: 01 uses GIRO and the free texts, 04
                                                        ' and 15 use GIRO with code plus reference, 71 and
                                                        ' 75 use FI with code plus reference, and 73 uses FI
                                                        ' and the free texts.
                                                        Select Case sFIKode
                                                            Case "01"
                                                                If Not EmptyString(oPayment.E_Account) Then
                                                                    oFile.WriteLine(":59:/GIRO" & Trim$(oPayment.E_Account))
                                                                Else
                                                                    Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                                        & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                                End If
                                                                oFile.WriteLine(HBGOAddE_Info(oPayment))

                                                                bPayFI = True
                                                                sString = ""
                                                                For Each oFreeText In oInvoice.Freetexts
                                                                    sString = sString & Trim$(oFreeText.Text)
                                                                Next oFreeText

                                                            Case "04", "15"
                                                                If Not EmptyString(oPayment.E_Account) Then
                                                                    oFile.WriteLine(":59:/GIRO" & Trim$(oPayment.E_Account))
                                                                Else
                                                                    Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                                        & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                                End If
                                                                oFile.WriteLine(HBGOAddE_Info(oPayment))

                                                                bPayFI = True
                                                                ' The remittance is form code followed by reference,
                                                                ' e.g. code 04 and reference 123456 give 04123456.
                                                                sString = sFIKode & sFIRef

                                                            Case "71", "75"
                                                                If Not EmptyString(oPayment.E_Account) Then
                                                                    oFile.WriteLine(":59:/FI" & Trim$(oPayment.E_Account))
                                                                Else
                                                                    Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                                        & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                                End If
                                                                oFile.WriteLine(HBGOAddE_Info(oPayment))

                                                                bPayFI = True
                                                                sString = sFIKode & sFIRef

                                                            Case "73"
                                                                If Not EmptyString(oPayment.E_Account) Then
                                                                    oFile.WriteLine(":59:/FI" & Trim$(oPayment.E_Account))
                                                                Else
                                                                    Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                                        & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                                End If
                                                                oFile.WriteLine(HBGOAddE_Info(oPayment))

                                                                ' Form 73 leaves bPayFI False and takes the free
                                                                ' texts as remittance.
                                                                sString = ""
                                                                ' Get freetextlines from Invoice and append
                                                                For Each oFreeText In oInvoice.Freetexts
                                                                    sString = sString & Trim$(oFreeText.Text)
                                                                Next oFreeText

                                                        End Select
                                                    End If

                                                    iCounter = 1
                                                    ' Same 140-character limit and four lines of 35 as
                                                    ' the international :70:; an empty text writes no
                                                    ' :70: at all.
                                                    If Len(sString) > 140 Then
                                                        If oBabelFile.VB_ProfileInUse Then
                                                            iMaxlevel = 140
                                                            sString = WriteSEBScreen.DiminishFreetext(sString, iMaxlevel, oPayment.E_Name & vbCrLf & oPayment.MON_InvoiceAmount)

                                                        Else
                                                            sString = Left$(sString, 140)
                                                        End If
                                                    End If
                                                    For iCounter = 1 To 4
                                                        If EmptyString(sString) Then
                                                            Exit For
                                                        End If
                                                        If iCounter = 1 Then
                                                            oFile.WriteLine(":70:" & Left$(sString, 35))
                                                        Else
                                                            oFile.WriteLine(Left$(sString, 35))
                                                        End If
                                                        If Len(sString) > 35 Then
                                                            sString = Mid$(sString, 36)
                                                        Else
                                                            sString = ""
                                                            Exit For
                                                        End If
                                                    Next iCounter

                                                Next oInvoice

                                            Case valdeNia.BabelFiles.CountryName.Finland

                                                For Each oInvoice In oPayment.Invoices

                                                    'Set 21 = Reference
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        ' Finnish layout: :21: as in the Danish layout, from
                                                        ' the invoice's reference or the counter.
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    ' Salary handling needs both PayType S and pay code
                                                    ' 203; only then is :23E:OTHR/SALY written and the
                                                    ' organisation number used as remittance.
                                                    If oPayment.PayType = "S" And oPayment.PayCode = "203" Then
                                                        oFile.WriteLine(":23E:OTHR/SALY")
                                                    End If

                                                    'Set 32B for the Payment
                                                    sLine = ":32B:"

                                                    ' An empty currency defaults to EUR; a non-empty one
                                                    ' must be three characters.
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine = sLine & "EUR"
                                                    ElseIf Not Len(Trim$(oPayment.MON_InvoiceCurrency)) = 3 Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong currencycode detected. The code must be 3 positions." _
                                                            & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sMessage)
                                                    Else
                                                        sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If

                                                    sLine = sLine & HBGOConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)

                                                    oFile.WriteLine(sLine)

                                                    If EmptyString(oPayment.E_Account) Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                            & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                    Else
                                                        ' The Finnish :59: always starts with the account,
                                                        ' then name, address lines and zip/city on new
                                                        ' lines, each cut to 35 characters.
                                                        sLine = ":59:/" & Trim$(oPayment.E_Account)
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                                        End If

                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                                        End If

                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                                        Else
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                            End If
                                                        End If
                                                    End If

                                                    oFile.WriteLine(sLine)

                                                    If oPayment.PayType = "S" And oPayment.PayCode = "203" Then
                                                        ' Salary: organisation number as remittance information
                                                        If Not EmptyString(oPayment.e_OrgNo) Then
                                                            ' Hyphens are removed from the organisation number,
                                                            ' e.g. 1234567-8 becomes 12345678; without an
                                                            ' organisation number no :70: is written.
                                                            oFile.WriteLine(":70:" & Replace(Trim$(oPayment.e_OrgNo), "-", ""))
                                                        End If

                                                    Else

                                                        If Not EmptyString(oInvoice.Unique_Id) Then

                                                            ' Leading zeros are stripped and the invoice's
                                                            ' Unique_Id is overwritten with the result; what
                                                            ' remains must be at most 20 characters and digits
                                                            ' only to be written as the single :70: line.
                                                            oInvoice.Unique_Id = RemoveLeadingCharacters(oInvoice.Unique_Id, "0")

                                                            If Len(Trim$(oInvoice.Unique_Id)) > 20 Then
                                                                Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "The reference stated is too long. Maximum length is 20 digits." _
                                                                    & vbCrLf & vbCrLf & "Reference:" & Trim$(oInvoice.Unique_Id) & vbCrLf & sMessage)
                                                            ElseIf Not vbIsNumeric(Trim$(oInvoice.Unique_Id), "0123456789") Then
                                                                Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "The reference stated is not valid, it must be numeric." _
                                                                    & vbCrLf & vbCrLf & "Reference:" & Trim$(oInvoice.Unique_Id) & vbCrLf & sMessage)
                                                            Else
                                                                oFile.WriteLine(":70:" & Trim$(oInvoice.Unique_Id))
                                                            End If
                                                        Else

                                                            ' Without a reference the free texts are joined and
                                                            ' split into up to four lines of 35 characters.
                                                            sTmp = ""
                                                            For Each oFreeText In oInvoice.Freetexts
                                                                sTmp = sTmp & Trim$(oFreeText.Text)
                                                            Next oFreeText

                                                            iCounter = 1
                                                            For iCounter = 1 To 4
                                                                If EmptyString(sTmp) Then
                                                                    Exit For
                                                                End If
                                                                If iCounter = 1 Then
                                                                    oFile.WriteLine(":70:" & Left$(sTmp, 35))
                                                                Else
                                                                    oFile.WriteLine(Left$(sTmp, 35))
                                                                End If
                                                                If Len(sTmp) > 35 Then
                                                                    sTmp = Mid$(sTmp, 36)
                                                                Else
                                                                    sTmp = ""
                                                                    Exit For
                                                                End If
                                                            Next iCounter
                                                        End If
                                                    End If

                                                Next oInvoice

                                            Case valdeNia.BabelFiles.CountryName.France

                                                For Each oInvoice In oPayment.Invoices
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        ' French layout: :21: from the invoice's reference
                                                        ' or the payment counter.
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    If oPayment.PayType = "S" And oPayment.PayCode = "203" Then
                                                        oFile.WriteLine(":23E:OTHR/SALY")
                                                    End If

                                                    'Set 32B for the Payment
                                                    sLine = ":32B:"

                                                    ' Only EUR is accepted; an empty currency also gives
                                                    ' EUR.
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine = sLine & "EUR"
                                                    ElseIf Trim$(oPayment.MON_InvoiceCurrency) = "EUR" Then
                                                        sLine = sLine & "EUR"
                                                    Else
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong currencycode detected. The code must be EUR." _
                                                            & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sMessage)
                                                    End If

                                                    sLine = sLine & HBGOConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)

                                                    oFile.WriteLine(sLine)

                                                    'Set 59

                                                    If EmptyString(oPayment.E_Account) Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                            & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                    Else
                                                        ' The French :59: is built like the Finnish one:
                                                        ' account, then name, address lines and zip/city.
                                                        sLine = ":59:/" & Trim$(oPayment.E_Account)
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                                        End If

                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                                        End If

                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                                        Else
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                            End If
                                                        End If
                                                    End If

                                                    oFile.WriteLine(sLine)

                                                    sString = vbNullString
                                                    ' The invoice's free texts become the :70:
                                                    ' remittance, split into up to four lines of 35
                                                    ' characters.
                                                    For Each oFreeText In oInvoice.Freetexts
                                                        sString = sString & Trim$(oFreeText.Text)
                                                    Next oFreeText

                                                    iCounter = 1
                                                    For iCounter = 1 To 4
                                                        If EmptyString(sString) Then
                                                            Exit For
                                                        End If
                                                        If iCounter = 1 Then
                                                            oFile.WriteLine(":70:" & Left$(sString, 35))
                                                        Else
                                                            oFile.WriteLine(Left$(sString, 35))
                                                        End If
                                                        If Len(sString) > 35 Then
                                                            sString = Mid$(sString, 36)
                                                        Else
                                                            sString = vbNullString
                                                            Exit For
                                                        End If
                                                    Next iCounter

                                                Next oInvoice

                                            Case valdeNia.BabelFiles.CountryName.Germany

                                                'Germany - Have to check if it's an IBAN

                                                If ValidateIBAN(oPayment.E_Account, False) Then
                                                    ' A German IBAN is split once, before the invoice
                                                    ' loop: characters 5-12, the eight-digit bank code,
                                                    ' become the branch number with type Bankleitzahl,
                                                    ' and characters 13 onward the account. The payment
                                                    ' object itself is changed.
                                                    oPayment.BANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                                                    oPayment.BANK_BranchNo = Mid$(oPayment.E_Account, 5, 8)
                                                    oPayment.E_Account = Mid$(oPayment.E_Account, 13)
                                                End If

                                                For Each oInvoice In oPayment.Invoices
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    'Set 32B for the Payment
                                                    sLine = ":32B:"

                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine = sLine & "EUR"
                                                    ElseIf Not Trim$(oPayment.MON_InvoiceCurrency) = "EUR" Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong currencycode detected for German local payments. The code must be EUR." _
                                                            & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sMessage)
                                                    Else
                                                        sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If

                                                    sLine = sLine & HBGOConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)

                                                    oFile.WriteLine(sLine)

                                                    ' A branch number stored with a BL prefix loses it,
                                                    ' since the prefix is added again when :57C: is
                                                    ' written.
                                                    If Left(oPayment.BANK_BranchNo, 2) = "BL" Then
                                                        oPayment.BANK_BranchNo = Mid(oPayment.BANK_BranchNo, 3)
                                                    End If

                                                    If Not oPayment.BANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl And oPayment.BANK_BranchType <> 0 Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong branchtype stated for a domestic German payment. A BLZ code is mandatory." _
                                                            & vbCrLf & vbCrLf & sMessage)
                                                    Else
                                                        iBankBranchType = BabelFiles.BankBranchType.Bankleitzahl
                                                        If Not ValidateBankID(iBankBranchType, oPayment.BANK_BranchNo, False, sErrorString) Then
                                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", sErrorString _
                                                            & vbCrLf & vbCrLf & "BLZ Code:" & Trim$(oPayment.BANK_BranchNo) & vbCrLf & sMessage)
                                                        Else
                                                            oFile.WriteLine(":57C://" & "BL" & Trim$(oPayment.BANK_BranchNo))
                                                        End If
                                                    End If
                                                    ' Set 59 = BeneficiaryCustomer

                                                    If EmptyString(oPayment.E_Account) Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                            & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)

                                                    Else
                                                        ' The German :59: starts with the account, then
                                                        ' name, address lines and zip/city, each cut to 35
                                                        ' characters.
                                                        sLine = ":59:/" & Trim$(oPayment.E_Account)
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                                        End If

                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                                        End If

                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                                        Else
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                            End If
                                                        End If

                                                    End If

                                                    oFile.WriteLine(sLine)

                                                    'Set 70 Remittance Information
                                                    sString = ""
                                                    ' The invoice's free texts become :70:, up to four
                                                    ' lines of 35 characters; text beyond 140 characters
                                                    ' is not written.
                                                    For Each oFreeText In oInvoice.Freetexts
                                                        sString = sString & Trim$(oFreeText.Text)
                                                    Next oFreeText

                                                    iCounter = 1
                                                    For iCounter = 1 To 4
                                                        If EmptyString(sString) Then
                                                            Exit For
                                                        End If
                                                        If iCounter = 1 Then
                                                            oFile.WriteLine(":70:" & Left$(sString, 35))
                                                        Else
                                                            oFile.WriteLine(Left$(sString, 35))
                                                        End If
                                                        If Len(sString) > 35 Then
                                                            sString = Mid$(sString, 36)
                                                        Else
                                                            sString = ""
                                                            Exit For
                                                        End If
                                                    Next iCounter

                                                Next oInvoice

                                            Case valdeNia.BabelFiles.CountryName.Great_Britain

                                                ' 29.02.2016 - can not keep sort code in account number field
                                                If ValidateIBAN(Trim$(oPayment.E_Account), False) Then
                                                    ' A British IBAN gives the sort code from characters
                                                    ' 9-14 and the account from character 15 onward; the
                                                    ' bank code in characters 5-8 is dropped.
                                                    oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode
                                                    oPayment.BANK_BranchNo = Mid$(oPayment.E_Account, 9, 6)
                                                    oPayment.E_Account = Mid$(oPayment.E_Account, 15)
                                                End If

                                                For Each oInvoice In oPayment.Invoices
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    ' A cheque clears Priority on the payment and writes
                                                    ' CHQB, priority writes URGP, and only a payment
                                                    ' with neither sets bSendCredits, the short form.
                                                    If oPayment.Cheque > 0 Then
                                                        ' Send cheque
                                                        oPayment.Priority = False
                                                        bSendCredits = False
                                                        oFile.WriteLine(":23E:CHQB")
                                                    ElseIf oPayment.Priority Then
                                                        oFile.WriteLine(":23E:URGP")
                                                        bSendCredits = False
                                                    Else
                                                        bSendCredits = True
                                                    End If

                                                    'Set 32B for the Payment
                                                    sLine = ":32B:"

                                                    ' An empty currency defaults to GBP; a non-empty one
                                                    ' must be three characters.
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine = sLine & "GBP"
                                                    ElseIf Not Len(Trim$(oPayment.MON_InvoiceCurrency)) = 3 Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong currencycode detected for British local payments. The code must be GBP." _
                                                            & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sMessage)
                                                    Else
                                                        sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If

                                                    sLine = sLine & HBGOConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)

                                                    oFile.WriteLine(sLine)

                                                    If Not oPayment.Cheque Then
                                                        If Not oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode And oPayment.BANK_BranchType <> 0 Then
                                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong branchtype stated for a domestic Britsh payment. A sort code is mandatory." _
                                                                & vbCrLf & vbCrLf & sMessage)
                                                        Else
                                                            iBankBranchType = BabelFiles.BankBranchType.SortCode
                                                            If Not ValidateBankID(iBankBranchType, oPayment.BANK_BranchNo, False, sErrorString) Then
                                                                Err.Raise(1000, "WriteHBGlobalOnline_MT101File", sErrorString _
                                                                & vbCrLf & vbCrLf & "BLZ Code:" & Trim$(oPayment.BANK_BranchNo) & vbCrLf & sMessage)
                                                            Else
                                                                oFile.WriteLine(":57C://" & "SC" & Trim$(oPayment.BANK_BranchNo))
                                                            End If
                                                        End If
                                                    End If

                                                    ' Set 59
                                                    If bSendCredits Then
                                                        ' for normal payments only send CreditAccount and CreditName
                                                        sLine = ":59:/" & Trim$(oPayment.E_Account)
                                                        ' Short form: account and name cut to 18 characters,
                                                        ' and below a single :70: line of at most 18
                                                        ' characters.
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Name), 18)
                                                        End If
                                                        oFile.WriteLine(sLine)
                                                    Else
                                                        ' for cheques and urgent payments, full name and address
                                                        If EmptyString(oPayment.E_Account) And Not oPayment.Cheque Then
                                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                                & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                        Else
                                                            If oPayment.Cheque Then
                                                                If EmptyString(oPayment.E_Name & oPayment.E_Adr1 & oPayment.E_Adr2 & oPayment.E_Adr3) Then
                                                                    Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Full name and address must be No accountnumber for beneficiary stated. It is mandatory." _
                                                                        & vbCrLf & vbCrLf & "Name + address: " & Trim$(oPayment.E_Name) & "-" & Trim$(oPayment.E_Adr1) & "-" & Trim$(oPayment.E_Adr2) & "-" & Trim$(oPayment.E_Adr3) & "-" & Trim$(oPayment.E_Zip) & "-" & Trim$(oPayment.E_City) & vbCrLf & sMessage)
                                                                End If
                                                            End If
                                                            ' Full form: account, name, address lines and
                                                            ' zip/city, each up to 35 characters.
                                                            sLine = ":59:/" & Trim$(oPayment.E_Account)
                                                            If Not EmptyString(oPayment.E_Name) Then
                                                                sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr1) Then
                                                                sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                                            End If

                                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                                sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                                            End If

                                                            If Not EmptyString(oPayment.E_Zip) Then
                                                                sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                                            Else
                                                                If Not EmptyString(oPayment.E_City) Then
                                                                    sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                                End If
                                                            End If
                                                        End If
                                                        oFile.WriteLine(sLine)
                                                    End If

                                                    'Set 70
                                                    sString = ""
                                                    For Each oFreeText In oInvoice.Freetexts
                                                        sString = sString & Trim$(oFreeText.Text)
                                                    Next oFreeText

                                                    'Set 70 Remittance Information
                                                    If bSendCredits Then
                                                        ' The short form writes one :70: line of at most 18
                                                        ' characters and drops the rest of the text.
                                                        oFile.WriteLine(":70:" & Left$(sString, 18))
                                                    Else
                                                        iCounter = 1
                                                        For iCounter = 1 To 4
                                                            If EmptyString(sString) Then
                                                                Exit For
                                                            End If
                                                            If iCounter = 1 Then
                                                                oFile.WriteLine(":70:" & Left$(sString, 35))
                                                            Else
                                                                oFile.WriteLine(Left$(sString, 35))
                                                            End If
                                                            If Len(sString) > 35 Then
                                                                sString = Mid$(sString, 36)
                                                            Else
                                                                sString = ""
                                                                Exit For
                                                            End If
                                                        Next iCounter
                                                    End If
                                                Next oInvoice

                                            ' Hong Kong, Luxemburg, Norway, Poland, Singapore and
                                            ' the USA have empty cases, so a domestic payment from
                                            ' a debit bank there writes no transaction lines after
                                            ' its header.
                                            Case valdeNia.BabelFiles.CountryName.Hong_Kong

                                            Case valdeNia.BabelFiles.CountryName.Luxemburg

                                            Case valdeNia.BabelFiles.CountryName.Netherlands

                                                ' A Dutch IBAN keeps characters 9 onward with
                                                ' leading zeros removed, e.g. account digits
                                                ' 0001234567 become 1234567.
                                                If ValidateIBAN(oPayment.E_Account, False) Then
                                                    oPayment.E_Account = RemoveLeadingCharacters(Mid$(oPayment.E_Account, 9), "0")
                                                End If

                                                For Each oInvoice In oPayment.Invoices
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    ' Pay types S and M write :23E:OTHR/SALY and clear
                                                    ' Priority, priority writes URGP, and otherwise
                                                    ' bSendCredits selects the short remittance form.
                                                    If oPayment.PayType = "S" Or oPayment.PayType = "M" Then
                                                        oPayment.Priority = False
                                                        bSendCredits = False
                                                        oFile.WriteLine(":23E:OTHR/SALY")

                                                    ElseIf oPayment.Priority Then
                                                        oFile.WriteLine(":23E:URGP")
                                                        bSendCredits = False
                                                    Else
                                                        bSendCredits = True
                                                    End If


                                                    'Set 32B for the Payment
                                                    sLine = ":32B:"

                                                    ' Only EUR is accepted; an empty currency also gives
                                                    ' EUR.
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine = sLine & "EUR"
                                                    ElseIf Not Trim$(oPayment.MON_InvoiceCurrency) = "EUR" Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong currencycode detected for Dutch local payments. The code must be EUR." _
                                                            & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sMessage)
                                                    Else
                                                        sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If

                                                    sLine = sLine & HBGOConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)

                                                    oFile.WriteLine(sLine)

                                                    'Set 59 = BeneficiaryCustomer Account.
                                                    oPayment.E_Account = Trim$(oPayment.E_Account)

                                                    ' The account must be 3 to 9 characters long after
                                                    ' trimming; anything shorter or longer stops the
                                                    ' export.
                                                    If Len(oPayment.E_Account) < 3 Or Len(oPayment.E_Account) > 9 Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No or wrong accountnumber for beneficiary stated. It is mandatory." _
                                                            & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                    Else
                                                        ' Short accounts are post bank accounts
                                                        If Len(oPayment.E_Account) < 8 Then
                                                            ' Accounts under 8 characters, e.g. a 7-digit
                                                            ' number, are handled as post bank accounts.
                                                            bTestPostbox = True
                                                        Else
                                                            bTestPostbox = False
                                                        End If
                                                        If bTestPostbox Or oPayment.Priority Then
                                                            ' For post bank or urgent payments,
                                                            ' RetrieveZipAndCityFromTheAddress is called before
                                                            ' the address lines are read, and a city then
                                                            ' becomes mandatory.
                                                            bOK = RetrieveZipAndCityFromTheAddress(oPayment, True)
                                                        End If

                                                        sLine = ":59:/" & oPayment.E_Account
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                                        End If

                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                                        End If

                                                        If bTestPostbox Then
                                                            If EmptyString(oPayment.E_City) Then
                                                                Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "When a payment is done to a post bankaccount, the receivers city is mandatory." _
                                                                    & vbCrLf & vbCrLf & "City:" & Trim$(oPayment.E_City) & vbCrLf & sMessage)
                                                            End If
                                                        ElseIf oPayment.Priority Then
                                                            If EmptyString(oPayment.E_City) Then
                                                                Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "When it is an urgent payment, the receivers city is mandatory." _
                                                                    & vbCrLf & vbCrLf & "City:" & Trim$(oPayment.E_City) & vbCrLf & sMessage)
                                                            End If
                                                        End If
                                                        ' Zip and city share one line; city alone is used
                                                        ' only when zip is empty.
                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                                        Else
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                sLine = sLine & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                            End If
                                                        End If

                                                    End If

                                                    oFile.WriteLine(sLine)

                                                    'Set 70
                                                    If bSendCredits And Not EmptyString(oInvoice.Unique_Id) Then
                                                        'Leading zeros not supported in :70:, stripped
                                                        oInvoice.Unique_Id = RemoveLeadingCharacters(oInvoice.Unique_Id, "0")
                                                        ' For a plain payment with a reference, the
                                                        ' reference, with leading zeros stripped and written
                                                        ' back to the invoice, must be 9 to 18 digits and
                                                        ' becomes the only :70: line.
                                                        If Len(Trim$(oInvoice.Unique_Id)) > 18 Or Len(Trim$(oInvoice.Unique_Id)) < 9 Then
                                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "The reference stated on the acceptgiro-payment is of wrong length. The length must be bewtween 9 and 18 digits including the form code." _
                                                                & vbCrLf & vbCrLf & "Reference:" & Trim$(oInvoice.Unique_Id) & vbCrLf & sMessage)
                                                        ElseIf Not vbIsNumeric(Trim$(oInvoice.Unique_Id), "0123456789") Then
                                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "The reference stated on the acceptgiro-payment is not valid, it must be numeric." _
                                                                & vbCrLf & vbCrLf & "Reference:" & Trim$(oInvoice.Unique_Id) & vbCrLf & sMessage)
                                                        Else
                                                            oFile.WriteLine(":70:" & Trim$(oInvoice.Unique_Id))
                                                        End If

                                                    Else

                                                        'Set 70 Remittance Information
                                                        sString = ""
                                                        For Each oFreeText In oInvoice.Freetexts
                                                            sString = sString & Trim$(oFreeText.Text)
                                                        Next oFreeText

                                                        ' Otherwise the free texts are split into up to four
                                                        ' lines, 32 characters for the short form and 35
                                                        ' otherwise, e.g. 70 characters at 32 give 32, 32
                                                        ' and 6.
                                                        If bSendCredits Then
                                                            iLineLength = 32
                                                        Else
                                                            iLineLength = 35
                                                        End If

                                                        iCounter = 1
                                                        For iCounter = 1 To 4
                                                            If EmptyString(sString) Then
                                                                Exit For
                                                            End If
                                                            If iCounter = 1 Then
                                                                oFile.WriteLine(":70:" & Left$(sString, iLineLength))
                                                            Else
                                                                oFile.WriteLine(Left$(sString, iLineLength))
                                                            End If
                                                            If Len(sString) > iLineLength Then
                                                                sString = Mid$(sString, iLineLength + 1)
                                                            Else
                                                                sString = ""
                                                                Exit For
                                                            End If
                                                        Next iCounter

                                                    End If

                                                Next oInvoice

                                            Case valdeNia.BabelFiles.CountryName.Norway

                                            Case valdeNia.BabelFiles.CountryName.Poland

                                            Case valdeNia.BabelFiles.CountryName.Singapore

                                            Case valdeNia.BabelFiles.CountryName.Sweden

                                                For Each oInvoice In oPayment.Invoices
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        ' Swedish layout: :21: from the invoice's reference
                                                        ' or the payment counter.
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    ' Salary payments get :23E:SALY here regardless of
                                                    ' pay code.
                                                    If oPayment.PayType = "S" Then
                                                        oFile.WriteLine(":23E:SALY")
                                                    End If

                                                    'Set 32B for the Payment
                                                    sLine = ":32B:"

                                                    ' An empty currency defaults to SEK; a non-empty one
                                                    ' must be three characters.
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine = sLine & "SEK"
                                                    ElseIf Not Len(Trim$(oPayment.MON_InvoiceCurrency)) = 3 Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "Wrong currencycode detected. The code must be 3 positions." _
                                                            & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sMessage)
                                                    Else
                                                        sLine = sLine & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If

                                                    sLine = sLine & HBGOConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)

                                                    oFile.WriteLine(sLine)

                                                    'Set 59 = BeneficiaryCustomer
                                                    If ValidateIBAN(oPayment.E_Account, False) Then
                                                        oPayment.E_Account = Trim$(oPayment.E_Account)

                                                        ' Split clearing number from account
                                                        sAvregningskonto = Mid$(oPayment.E_Account, 5, 4)
                                                        ' For an IBAN, characters 5-8 decide how the account
                                                        ' is rebuilt from character 9 onward with leading
                                                        ' zeros removed: 6000 keeps those four characters in
                                                        ' front, 8000 drops the fifth character (e.g.
                                                        ' 12345678901 becomes 1234678901), and any other
                                                        ' value uses the remainder as is. All three become
                                                        ' bank accounts.
                                                        If sAvregningskonto = "6000" Then
                                                            oPayment.E_Account = sAvregningskonto & RemoveLeadingCharacters(Mid$(oPayment.E_Account, 9), "0")
                                                            oPayment.E_AccountType = AccountType.SE_Bankaccount

                                                        ElseIf sAvregningskonto = "8000" Then
                                                            oPayment.E_Account = RemoveLeadingCharacters(Mid$(oPayment.E_Account, 9), "0")

                                                            oPayment.E_Account = Left$(oPayment.E_Account, 4) & Mid$(oPayment.E_Account, 6)
                                                            oPayment.E_AccountType = AccountType.SE_Bankaccount

                                                        Else
                                                            oPayment.E_Account = RemoveLeadingCharacters(Mid$(oPayment.E_Account, 9), "0")
                                                            oPayment.E_AccountType = AccountType.SE_Bankaccount

                                                        End If

                                                    End If

                                                    oPayment.E_Account = Trim$(oPayment.E_Account)

                                                    ' 23.10.2023 la til denne sjekken
                                                    If oPayment.PayType = "S" Then
                                                        ' Salary always goes to a bank account; otherwise
                                                        ' only an untyped, non-empty account is classified
                                                        ' by its shape.
                                                        oPayment.E_AccountType = AccountType.SE_Bankaccount

                                                    ElseIf oPayment.E_AccountType = AccountType.NoAccountType And Not EmptyString(oPayment.E_Account) Then
                                                        ' With a hyphen and length 8-10 the account is a
                                                        ' bankgiro and the hyphen is removed (e.g. 123-4567
                                                        ' becomes 1234567). Otherwise length 7-9 is a
                                                        ' bankgiro, 10-14 a bank account, and 6 or fewer or
                                                        ' 15 or more a plusgiro.
                                                        If InStr(1, oPayment.E_Account, "-", vbTextCompare) > 0 And (Len(oPayment.E_Account) = 8 Or Len(oPayment.E_Account) = 9 Or Len(oPayment.E_Account) = 10) Then
                                                            oPayment.E_AccountType = AccountType.SE_Bankgiro
                                                            oPayment.E_Account = Replace(oPayment.E_Account, "-", "", , , vbTextCompare)

                                                        Else
                                                            If Len(oPayment.E_Account) = 7 Or Len(oPayment.E_Account) = 8 Or Len(oPayment.E_Account) = 9 Then
                                                                oPayment.E_AccountType = AccountType.SE_Bankgiro

                                                            ElseIf Len(oPayment.E_Account) > 7 And Len(oPayment.E_Account) < 15 Then
                                                                oPayment.E_AccountType = AccountType.SE_Bankaccount
                                                            Else
                                                                oPayment.E_AccountType = AccountType.SE_PlusGiro

                                                            End If
                                                        End If
                                                    End If


                                                    If EmptyString(oPayment.E_Account) Then
                                                        Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No accountnumber for beneficiary stated. It is mandatory." _
                                                            & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sMessage)
                                                    Else

                                                        ' Bankgiro and plusgiro write a fixed :57C: clearing
                                                        ' line before :59:, and all three types write the
                                                        ' account and the lines from HBGOAddE_Info. The
                                                        ' remittance is the reference if present, otherwise
                                                        ' the free texts; bank accounts always use free
                                                        ' texts, salary none.
                                                        Select Case oPayment.E_AccountType
                                                            Case AccountType.SE_Bankgiro
                                                                oFile.WriteLine(":57C://SE9900")
                                                                oFile.WriteLine(":59:/" & oPayment.E_Account)
                                                                oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                                bPayFI = True
                                                                ' Use the reference, otherwise the freetext
                                                                If EmptyString(oInvoice.Unique_Id) Then
                                                                    sString = ""
                                                                    For Each oFreeText In oInvoice.Freetexts
                                                                        sString = sString & Trim$(oFreeText.Text)
                                                                    Next oFreeText
                                                                Else
                                                                    sString = Trim$(oInvoice.Unique_Id)
                                                                End If
                                                            Case AccountType.SE_PlusGiro
                                                                oFile.WriteLine(":57C://SE9500")
                                                                oFile.WriteLine(":59:/" & oPayment.E_Account)
                                                                oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                                bPayFI = True
                                                                ' Use the reference, otherwise the freetext
                                                                If EmptyString(oInvoice.Unique_Id) Then
                                                                    sString = ""
                                                                    For Each oFreeText In oInvoice.Freetexts
                                                                        sString = sString & Trim$(oFreeText.Text)
                                                                    Next oFreeText
                                                                Else
                                                                    sString = Trim$(oInvoice.Unique_Id)
                                                                End If
                                                            Case AccountType.SE_Bankaccount
                                                                oFile.WriteLine(":59:/" & oPayment.E_Account)
                                                                oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                                bPayFI = True
                                                                sString = ""
                                                                'Add freetext if not a salary payment XNET 21.06.2012
                                                                If oPayment.PayType <> "S" Then
                                                                    For Each oFreeText In oInvoice.Freetexts
                                                                        sString = sString & Trim$(oFreeText.Text)
                                                                    Next oFreeText
                                                                Else
                                                                    ' Salary payments to a bank account need no
                                                                    ' remittance text.
                                                                    bPayFI = False
                                                                End If
                                                        End Select

                                                    End If
                                                    'Cut the freetext into 35 character lines
                                                    If Not EmptyString(sString) Then
                                                        ' Same 140-character limit and four lines of 35 as
                                                        ' the other :70: fields.
                                                        If Len(sString) > 140 Then
                                                            If oBabelFile.VB_ProfileInUse Then
                                                                iMaxlevel = 140
                                                                sString = WriteSEBScreen.DiminishFreetext(sString, iMaxlevel, oPayment.E_Name & vbCrLf & oPayment.MON_InvoiceAmount)

                                                            Else
                                                                sString = Left$(sString, 140)
                                                            End If
                                                        End If
                                                        iCounter = 1
                                                        For iCounter = 1 To 4
                                                            If EmptyString(sString) Then
                                                                Exit For
                                                            End If
                                                            If iCounter = 1 Then
                                                                oFile.WriteLine(":70:" & Left$(sString, 35))
                                                            Else
                                                                oFile.WriteLine(Left$(sString, 35))
                                                            End If
                                                            If Len(sString) > 35 Then
                                                                sString = Mid$(sString, 36)
                                                            Else
                                                                sString = ""
                                                                Exit For
                                                            End If
                                                        Next iCounter
                                                    Else
                                                        ' Bankgiro, plusgiro and non-salary bank account
                                                        ' payments need remittance text; an empty one stops
                                                        ' the export.
                                                        If bPayFI Then
                                                            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No message to beneficiary is stated. It is mandatory." _
                                                                & vbCrLf & vbCrLf & sMessage)
                                                        End If
                                                    End If
                                                Next oInvoice

                                            Case valdeNia.BabelFiles.CountryName.USA

                                        End Select
                                    End If

                                    ' All handled Payments are set as exported.
                                    oPayment.Exported = True

                                End If

                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile

        Catch ex As Exception

            ' Errors raised by Err.Raise and by called code alike are rethrown as a
            ' PaymentException carrying the payment being processed.
            Throw New PaymentException("Function: WriteHBGlobalOnline_MT101File" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            'Close file
            If Not oFile Is Nothing Then
                ' Closing in Finally also flushes what was written before an error, so a failed
                ' run leaves a partial file.
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only when nothing was thrown, since the Catch always rethrows.
        WriteHBGlobalOnline_MT101File = True

    End Function
    ' XNET 27.04.2011
    Private Function WriteSequenceARecord(ByRef oFile As Scripting.TextStream, ByRef oaccount As Account, ByRef oPayment As Payment, ByRef eCountryCode As BabelFiles.CountryName, ByRef sCompanyNo As String, ByRef sI_Swift As String, ByRef sExecutionDate As String, ByRef lPaymentCounter As Integer, ByRef sErrFixedText As String, ByRef sFileID As String) As Boolean
        ' Writes the header for a run of transactions: :20: with sFileID, :21R:NOLI unless the
        ' payment is international, :50H: with the debit account and then the customer identity,
        ' :52A: with the debit BIC and :30: with the execution date. An empty debit account raises
        ' error 1000 before :50H:.
        Dim sLine As String
        sLine = ":20:" & sFileID
        oFile.WriteLine(sLine)

        ' XNET 14.10.2013
        ' Don't add for International
        If oPayment.PayType <> "I" Then
            oFile.WriteLine(":21R:NOLI")
        Else
        End If

        ' Debit account
        If EmptyString(oPayment.I_Account) Then
            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No debit account stated for ordering customer. It is mandatory." _
                & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.I_Account) & vbCrLf & sErrFixedText)
        Else
            sLine = ":50H:/" & Trim$(oPayment.I_Account)
            oFile.WriteLine(sLine)

            ' Customer identity
            If EmptyString(oaccount.ContractNo) Then
                ' The account's own contract number wins; sCompanyNo is written only when
                ' ContractNo is empty.
                oFile.WriteLine(sCompanyNo)
            Else
                oFile.WriteLine(Trim$(oaccount.ContractNo))
            End If
        End If

        ' :52A: carries the debit bank's BIC; the following :30: drops the first two characters of
        ' the YYYYMMDD execution date to give YYMMDD.
        oFile.WriteLine(":52A:" & sI_Swift)
        ' Execution date
        oFile.WriteLine(":30:" & Mid$(sExecutionDate, 3))

        ' Always True when it returns; failures leave through Err.Raise instead.
        Return True

    End Function
    ''' <summary>
    ''' Turns an amount held as a whole number of hundredths into a comma decimal without digit
    ''' grouping: 5 gives 0,05, 42 gives 0,42, 100 gives 1,00 and 123456 gives 1234,56. The input is
    ''' expected to be a non-negative whole number.
    ''' </summary>
    Private Function HBGOConvertToCorrectAmount(ByRef nAmountToConvert As Double) As String
        Dim sStr As String
        Dim sAmount As String

        ' Str puts a blank before a non-negative number; Trim removes it so the length tests count
        ' digits only.
        sAmount = Trim(Str(nAmountToConvert))

        ' One or two digits are padded with a leading zero, so the result always has at least one
        ' digit before the comma.
        If Len(sAmount) = 1 Then
            sAmount = "0,0" & sAmount
        ElseIf Len(sAmount) = 2 Then
            sAmount = "0," & sAmount
        Else
            sStr = sAmount
            ' Three or more digits: the comma goes before the last two, e.g. 100 splits into 1 and
            ' 00.
            sAmount = Left$(sStr, Len(sStr) - 2) & "," & Right$(sStr, 2)
        End If

        HBGOConvertToCorrectAmount = sAmount

    End Function


    ''' <summary>
    ''' Builds the beneficiary lines used under :59: in the domestic layouts: name, first and second
    ''' address line, and zip with city (or city alone), each trimmed and cut to 35 characters and
    ''' joined with CRLF, so one WriteLine writes them as separate lines. E_Adr3 is not included.
    ''' </summary>
    Private Function HBGOAddE_Info(ByRef oPayment As Payment) As String
        Dim sString As String

        sString = ""
        If Not EmptyString(oPayment.E_Name) Then
            sString = sString & Left$(Trim$(oPayment.E_Name), 35)
        End If
        If Not EmptyString(oPayment.E_Adr1) Then
            sString = sString & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
        End If

        If Not EmptyString(oPayment.E_Adr2) Then
            sString = sString & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
        End If

        If Not EmptyString(oPayment.E_Zip) Then
            sString = sString & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
        Else
            If Not EmptyString(oPayment.E_City) Then
                sString = sString & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
            End If
        End If

        ' With an empty name the text would begin with a line break; removing it puts the first
        ' present part first, e.g. only E_Adr1 set gives just that line.
        If Left(sString, 2) = vbCrLf Then
            sString = Mid(sString, 3)
        End If

        HBGOAddE_Info = sString

    End Function

End Module
