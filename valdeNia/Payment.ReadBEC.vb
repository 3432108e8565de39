' Parses one record of a BEC fixed-width import file into this Payment and one new Invoice, then
' reads ahead so the caller gets the next line. The current line must already be in
' sImportLineBuffer. Its prefix selects one of ten record layouts: 356, 355, 351, 357 and 358,
' each also in a variant whose prefix starts with a colon or with FI:. Each layout copies dates,
' amount, currency, names and references from fixed positions into the Payment's fields and the
' invoice. Some variants first append further records with ReadGenericRecord, so their positions
' count across the joined text. After parsing, CheckAccountNo may choose the output file, and
' ReadBECRecord loads the next line, which becomes the return value.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class Payment

    'Dette er filformat BECS (BEC Sistemnr. 00356 00357 00358)
    'Skal kunne lese og skrive som RB167

    Private Function ReadBEC() As String
        ' oInvoice is the single invoice that each of the ten record branches adds to oInvoices
        ' and then fills. The free-text loops write through it, so it must be created before they
        ' run.
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bExists As Boolean
        Dim bFound As Boolean = False
        Dim bReturnValue As Boolean
        Dim bCheckAccount As Boolean
        Dim sInvoiceAccount As String
        Dim ix As Short
        Dim sExtra As String
        ' Holds one trimmed 35-character slice of free text while the character substitutions are
        ' applied, before it is stored.
        Dim sMyString As String
        ' Holds the raw 15-character amount field before Val turns it into a number.
        Dim s As String = ""

        ' The body runs at most once, because every path ends in Exit Do; the loop only gives the
        ' early exits a block to leave.
        Do While True

            ' And binds tighter than Or, so this exits when the line starts with "20" and is under
            ' 28 characters, or when it starts with ":DATE". Under Option Compare Text the prefix
            ' tests in this method ignore case. Such a line stays untouched in the buffer and is
            ' returned as-is, so it is not consumed.
            If VB.Left(sImportLineBuffer, 2) = "20" And Len(sImportLineBuffer) < 28 _
                Or VB.Left(sImportLineBuffer, 5) = ":DATE" Then
                Exit Do
            End If

            ' These values are set before the record type is known, so they are also set when the
            ' line turns out to be the end marker or an unrecognised record.
            sFormatType = "BEC"
            sPayType = "D"

            ' VB.Right keeps the last 50 characters of the input file name, or the whole name if
            ' it is shorter.
            sExtraD1 = VB.Right(oCargo.FilenameIn, 50)
            ' The receiving account comes from oCargo, not from the record, and is later passed to
            ' CheckAccountNo.
            sI_Account = oCargo.I_Account
            bAmountSetTransferred = True
            bAmountSetInvoice = True

            'Looking if it is a 356, 180,

            If VB.Left(sImportLineBuffer, 3) = "356" Then

                sPayCode = "180" 'sørger for rett kode i dette filformatet.
                ' Positions are 1-based Mid offsets: the payment date is yyyymmdd at 16-23 and the
                ' value date at 46-53. CInt throws on a blank or non-numeric part. DateSerial
                ' rolls an out-of-range month or day into the next period, so month 13 becomes
                ' January of the following year.
                dDate_Payment = DateSerial(CInt(Mid(sImportLineBuffer, 16, 4)), CInt(Mid(sImportLineBuffer, 20, 2)), CInt(Mid(sImportLineBuffer, 22, 2)))
                dDATE_Value = DateSerial(CInt(Mid(sImportLineBuffer, 46, 4)), CInt(Mid(sImportLineBuffer, 50, 2)), CInt(Mid(sImportLineBuffer, 52, 2)))

                s = Mid(sImportLineBuffer, 93, 15)

                ' Val reads the leading number in positions 93-107 and stops at the first
                ' character it cannot parse, so a blank field gives 0. No decimal scaling is
                ' applied here, and the same figure is copied into every amount field below.
                nMON_InvoiceAmount = Val(s)

                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                ' The 3-character currency directly follows the amount at 108-110 and serves as
                ' both transfer and invoice currency.
                sMON_TransferCurrency = Mid(sImportLineBuffer, 108, 3)

                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 108, 3)
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency

                ' Name and address lines are 35 characters each and are not trimmed, so padding
                ' stays. Zip is the 4 characters at 225-228, and position 229 is skipped before
                ' the city.
                sE_Name = Mid(sImportLineBuffer, 120, 35)
                sE_Adr1 = Mid(sImportLineBuffer, 155, 35)
                sE_Adr2 = Mid(sImportLineBuffer, 190, 35)
                sE_Zip = Mid(sImportLineBuffer, 225, 4)
                sE_City = Trim(Mid(sImportLineBuffer, 230, 35))


                ' The invoice receives the same amount in all three amount properties, matching
                ' the Payment-level fields set above.
                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                sREF_Bank1 = Mid(sImportLineBuffer, 408, 35) 'Payers number of the invoice.
                oInvoice.REF_Bank = sREF_Bank1
                ' The 11-character account sits at 393-403, and the payer's number starts at 408,
                ' so positions 404-407 are not read.
                sE_Account = Mid(sImportLineBuffer, 393, 11)
                ' Free text starts at 489 and is read in 35-character slices until the index
                ' passes the end of the buffer. For a 600-character line the slices are 489-523,
                ' 524-558, 559-593 and the short 594-600; ix then becomes 629 and the loop ends.
                ix = 489
                Do
                    ' The exit test sits at the bottom of the loop, so one pass always runs. If
                    ' the line is shorter than the start position, Mid returns an empty string and
                    ' nothing is added.
                    sMyString = Trim(Mid(sImportLineBuffer, ix, 35))
                    ' The five replacements map $, }, Ý, \ and { to Å, å, ø, Ø and æ, in that
                    ' order. With CompareMethod.Text the match ignores case, so a lowercase ý also
                    ' becomes ø. The InStr test only skips the Replace call when there is nothing
                    ' to replace.
                    If InStr(sMyString, "$", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "$", "Å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "}", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "}", "å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "Ý", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "Ý", "ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "\", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "\", "Ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "{", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "{", "æ", , , CompareMethod.Text)
                    End If
                    ' Blank slices, including trailing padding, are dropped, so the number of
                    ' Freetexts equals the number of non-empty slices rather than the number of
                    ' 35-character slots.
                    If Len(sMyString) > 0 Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sMyString
                    End If
                    ix = ix + 35
                    If ix > Len(sImportLineBuffer) Then Exit Do
                Loop

            ElseIf VB.Left(sImportLineBuffer, 6) = ":UD356" Then

                ' Five further records are appended to the current line, and all offsets below
                ' count across the joined text. The ":UD356" prefix is three characters longer
                ' than "356", and every line-based position in this branch is three more than in
                ' plain 356: for example, the amount is read at 96 instead of 93.
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)

                sPayCode = "180" 'sørger for rett kode i dette filformatet.
                ' Unlike plain 356, the payment date here comes from oCargo.DATE_Payment through
                ' StringToDate rather than from the line.
                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                dDATE_Value = DateSerial(CInt(Mid(sImportLineBuffer, 49, 4)), CInt(Mid(sImportLineBuffer, 53, 2)), CInt(Mid(sImportLineBuffer, 55, 2)))

                s = Mid(sImportLineBuffer, 96, 15)

                nMON_InvoiceAmount = Val(s)

                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_TransferCurrency = Mid(sImportLineBuffer, 111, 3)

                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 111, 3)
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency

                sE_Name = Mid(sImportLineBuffer, 123, 35)
                sE_Adr1 = Mid(sImportLineBuffer, 158, 35)
                sE_Adr2 = Mid(sImportLineBuffer, 193, 35)
                sE_Zip = Mid(sImportLineBuffer, 228, 4)
                sE_City = Trim(Mid(sImportLineBuffer, 233, 35))


                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount


                sREF_Bank1 = Mid(sImportLineBuffer, 411, 35) 'Payers number of the invoice.
                oInvoice.REF_Bank = sREF_Bank1
                sE_Account = Mid(sImportLineBuffer, 396, 11)
                ' Free text starts at 492, three positions after the plain layout's 489.
                ix = 492
                Do
                    sMyString = Trim(Mid(sImportLineBuffer, ix, 35))
                    If InStr(sMyString, "$", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "$", "Å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "}", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "}", "å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "Ý", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "Ý", "ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "\", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "\", "Ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "{", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "{", "æ", , , CompareMethod.Text)
                    End If
                    If Len(sMyString) > 0 Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sMyString
                    End If
                    ix = ix + 35
                    If ix > Len(sImportLineBuffer) Then Exit Do
                Loop

            ElseIf VB.Left(sImportLineBuffer, 3) = "355" Then

                sPayCode = "180" 'sørger for rett kode i dette filformatet.
                ' Layout 355 uses the same date, amount, currency, name and address positions as
                ' 356, but reads no account or payer's number.
                dDate_Payment = DateSerial(CInt(Mid(sImportLineBuffer, 16, 4)), CInt(Mid(sImportLineBuffer, 20, 2)), CInt(Mid(sImportLineBuffer, 22, 2)))
                dDATE_Value = DateSerial(CInt(Mid(sImportLineBuffer, 46, 4)), CInt(Mid(sImportLineBuffer, 50, 2)), CInt(Mid(sImportLineBuffer, 52, 2)))

                s = Mid(sImportLineBuffer, 93, 15)

                nMON_InvoiceAmount = Val(s)

                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_TransferCurrency = Mid(sImportLineBuffer, 108, 3)

                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 108, 3)
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency

                sE_Name = Mid(sImportLineBuffer, 120, 35)
                sE_Adr1 = Mid(sImportLineBuffer, 155, 35)
                sE_Adr2 = Mid(sImportLineBuffer, 190, 35)
                sE_Zip = Mid(sImportLineBuffer, 225, 4)
                ' When the 4-character zip is not numeric, zip is cleared and the city becomes the
                ' trimmed 35 characters from 225, so the text in the zip slot is kept as part of
                ' the city. If 225-228 hold "1234", zip is "1234" and the city is the 30
                ' characters from 230. If they hold letters, the zip is empty and the city starts
                ' at 225.
                If vbIsNumeric(sE_Zip) = False Then
                    sE_Zip = ""
                    sE_City = Trim(Mid(sImportLineBuffer, 225, 35))
                Else
                    sE_City = Trim(Mid(sImportLineBuffer, 230, 30))
                End If


                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                ' Free text for layout 355 begins at 396.
                ix = 396
                Do
                    sMyString = Trim(Mid(sImportLineBuffer, ix, 35))
                    If InStr(sMyString, "$", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "$", "Å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "}", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "}", "å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "Ý", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "Ý", "ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "\", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "\", "Ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "{", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "{", "æ", , , CompareMethod.Text)
                    End If
                    If Len(sMyString) > 0 Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sMyString
                    End If
                    ix = ix + 35
                    If ix > Len(sImportLineBuffer) Then Exit Do
                Loop

            ElseIf VB.Left(sImportLineBuffer, 6) = ":UD355" Then

                ' As with :UD356, five records are appended, and every line-based position is
                ' three more than in plain 355. This includes the non-numeric-zip city fallback,
                ' which starts at 228, and the free text, which starts at 399.
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)

                sPayCode = "180" 'sørger for rett kode i dette filformatet.
                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                dDATE_Value = DateSerial(CInt(Mid(sImportLineBuffer, 49, 4)), CInt(Mid(sImportLineBuffer, 53, 2)), CInt(Mid(sImportLineBuffer, 55, 2)))

                s = Mid(sImportLineBuffer, 96, 15)

                nMON_InvoiceAmount = Val(s)

                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_TransferCurrency = Mid(sImportLineBuffer, 111, 3)

                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 111, 3)
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency

                sE_Name = Mid(sImportLineBuffer, 123, 35)
                sE_Adr1 = Mid(sImportLineBuffer, 158, 35)
                sE_Adr2 = Mid(sImportLineBuffer, 193, 35)
                sE_Zip = Mid(sImportLineBuffer, 228, 4)
                If vbIsNumeric(sE_Zip) = False Then
                    sE_Zip = ""
                    sE_City = Trim(Mid(sImportLineBuffer, 228, 35))
                Else
                    sE_City = Trim(Mid(sImportLineBuffer, 233, 30))
                End If


                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.ImportFormat = iImportFormat
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                ix = 399
                Do
                    sMyString = Trim(Mid(sImportLineBuffer, ix, 35))
                    If InStr(sMyString, "$", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "$", "Å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "}", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "}", "å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "Ý", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "Ý", "ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "\", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "\", "Ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "{", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "{", "æ", , , CompareMethod.Text)
                    End If
                    If Len(sMyString) > 0 Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sMyString
                    End If
                    ix = ix + 35
                    If ix > Len(sImportLineBuffer) Then Exit Do
                Loop

            ElseIf VB.Left(sImportLineBuffer, 6) = ":FI351" Then

                'Payment advice, 2 New records

                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)
                sImportLineBuffer = sImportLineBuffer & ReadGenericRecord(oFile)

                ' The 351, 357 and 358 variants all set pay code 510 and take the payment date
                ' from oCargo. The 355 and 356 variants use 180.
                sPayCode = "510"
                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                ' After the two appended records, the value date is read at 49-56 of the joined
                ' text.
                dDATE_Value = DateSerial(CInt(Mid(sImportLineBuffer, 49, 4)), CInt(Mid(sImportLineBuffer, 53, 2)), CInt(Mid(sImportLineBuffer, 55, 2)))

                s = Mid(sImportLineBuffer, 91, 15)

                nMON_InvoiceAmount = Val(s)

                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_TransferCurrency = Mid(sImportLineBuffer, 106, 3)

                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 106, 3)

                ' In this family the account currency is also set from the record; the 355 and 356
                ' branches do not assign it.
                sMON_AccountCurrency = Mid(sImportLineBuffer, 106, 3)

                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency

                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                oInvoice.ImportFormat = iImportFormat

                ' The 8 characters at 152-159 are stored in sI_Name; this method does not compare
                ' them with anything.
                sInvoiceAccount = Mid(sImportLineBuffer, 152, 8)
                sI_Name = sInvoiceAccount

                ' Both choices end at position 150. With "71" at 130-131, sExtra is the 15
                ' characters at 136-150; otherwise it is the 19 characters at 132-150. The "71"
                ' tag is always added in front of the unique id and the own reference.
                If Mid(sImportLineBuffer, 130, 2) = "71" Then
                    sExtra = Mid(sImportLineBuffer, 136, 15)
                Else
                    sExtra = Mid(sImportLineBuffer, 132, 19)
                End If
                ' The same sExtra feeds the unique id, own reference, second bank reference and
                ' payer name, so changing how it is extracted changes all four.
                oInvoice.Unique_Id = "71" & sExtra
                sREF_Own = "71" & sExtra
                sREF_Bank2 = sExtra
                sE_Name = sExtra
                'Payers number.
                sREF_Bank1 = Mid(sImportLineBuffer, 57, 10)
                oInvoice.REF_Bank = sREF_Bank1

            ElseIf VB.Left(sImportLineBuffer, 3) = "351" Then

                sPayCode = "510"
                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                ' Plain 351 reads the value date at 113-120, while its other fields sit three
                ' positions earlier than in :FI351 (amount at 88, currency at 103, account at
                ' 149).
                dDATE_Value = DateSerial(CInt(Mid(sImportLineBuffer, 113, 4)), CInt(Mid(sImportLineBuffer, 117, 2)), CInt(Mid(sImportLineBuffer, 119, 2)))

                s = Mid(sImportLineBuffer, 88, 15)

                nMON_InvoiceAmount = Val(s)

                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_TransferCurrency = Mid(sImportLineBuffer, 103, 3)

                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 103, 3)

                sMON_AccountCurrency = Mid(sImportLineBuffer, 103, 3)

                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency

                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                oInvoice.ImportFormat = iImportFormat

                sInvoiceAccount = Mid(sImportLineBuffer, 149, 8)
                sI_Name = sInvoiceAccount

                ' As in :FI351, both choices end at the same position: "71" at 127-128 selects
                ' 133-147, otherwise 129-147 is taken.
                If Mid(sImportLineBuffer, 127, 2) = "71" Then
                    sExtra = Mid(sImportLineBuffer, 133, 15)
                Else
                    sExtra = Mid(sImportLineBuffer, 129, 19)
                End If
                If VB.Left(sImportLineBuffer, 3) = "351" Then
                    oInvoice.Unique_Id = "71" & sExtra
                    sREF_Own = "71" & sExtra
                    sREF_Bank2 = sExtra
                    sE_Name = sExtra

                End If
                'Payers number.
                sREF_Bank1 = Mid(sImportLineBuffer, 54, 10)
                oInvoice.REF_Bank = sREF_Bank1

            ElseIf VB.Left(sImportLineBuffer, 6) = "FI:357" Then

                ' FI:357 reads a name and three address lines of 35 characters each from 171, and
                ' gives the invoice a fixed "73" in place of a reference taken from the line.
                sPayCode = "510"
                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                dDATE_Value = DateSerial(CInt(Mid(sImportLineBuffer, 117, 4)), CInt(Mid(sImportLineBuffer, 121, 2)), CInt(Mid(sImportLineBuffer, 123, 2)))

                s = Mid(sImportLineBuffer, 91, 15)

                nMON_InvoiceAmount = Val(s)

                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_TransferCurrency = Mid(sImportLineBuffer, 112, 3)

                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 112, 3)

                sMON_AccountCurrency = Mid(sImportLineBuffer, 112, 3)

                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency


                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                oInvoice.ImportFormat = iImportFormat

                sInvoiceAccount = Mid(sImportLineBuffer, 134, 8)
                sI_Name = sInvoiceAccount

                sExtra = ""

                ' Every FI:357 and 357 record gets the same unique id and own reference "73", so
                ' these fields cannot tell two such invoices apart.
                oInvoice.Unique_Id = "73"
                sREF_Own = "73"

                sE_Name = Mid(sImportLineBuffer, 171, 35)
                sE_Adr1 = Mid(sImportLineBuffer, 206, 35)
                sE_Adr2 = Mid(sImportLineBuffer, 241, 35)
                sE_Adr3 = Mid(sImportLineBuffer, 276, 35)

                'Payers number.
                sREF_Bank1 = Mid(sImportLineBuffer, 57, 10)
                oInvoice.REF_Bank = sREF_Bank1
                ' The last address line ends at 310, so positions 311-362 are not read before the
                ' free text starts at 363.
                ix = 363
                Do
                    sMyString = Trim(Mid(sImportLineBuffer, ix, 35))
                    If InStr(sMyString, "$", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "$", "Å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "}", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "}", "å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "Ý", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "Ý", "ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "\", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "\", "Ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "{", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "{", "æ", , , CompareMethod.Text)
                    End If
                    If Len(sMyString) > 0 Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sMyString
                    End If
                    ix = ix + 35
                    If ix > Len(sImportLineBuffer) Then Exit Do
                Loop

            ElseIf VB.Left(sImportLineBuffer, 3) = "357" Then

                sPayCode = "510"
                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                ' Plain 357 sits three positions before FI:357 throughout: value date at 114,
                ' amount at 88, currency at 109, account at 131, name at 168, payer's number at 54
                ' and free text at 360.
                dDATE_Value = DateSerial(CInt(Mid$(sImportLineBuffer, 114, 4)), _
                            CInt(Mid$(sImportLineBuffer, 118, 2)), _
                            CInt(Mid$(sImportLineBuffer, 120, 2)))

                s = Mid$(sImportLineBuffer, 88, 15)

                nMON_InvoiceAmount = Val(s)

                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_TransferCurrency = Mid$(sImportLineBuffer, 109, 3)
                sMON_InvoiceCurrency = Mid$(sImportLineBuffer, 109, 3)
                sMON_AccountCurrency = Mid$(sImportLineBuffer, 109, 3)
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency


                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                oInvoice.ImportFormat = iImportFormat

                sInvoiceAccount = Mid(sImportLineBuffer, 131, 8)
                sI_Name = sInvoiceAccount

                sExtra = ""

                oInvoice.Unique_Id = "73"
                sREF_Own = "73"

                sE_Name = Mid(sImportLineBuffer, 168, 35)
                sE_Adr1 = Mid(sImportLineBuffer, 203, 35)
                sE_Adr2 = Mid(sImportLineBuffer, 238, 35)
                sE_Adr3 = Mid(sImportLineBuffer, 273, 35)


                'Payers number.
                sREF_Bank1 = Mid$(sImportLineBuffer, 54, 10)
                oInvoice.REF_Bank = sREF_Bank1
                ix = 360
                Do
                    sMyString = Trim(Mid(sImportLineBuffer, ix, 35))
                    If InStr(sMyString, "$", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "$", "Å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "}", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "}", "å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "Ý", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "Ý", "ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "\", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "\", "Ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "{", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "{", "æ", , , CompareMethod.Text)
                    End If
                    If Len(sMyString) > 0 Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sMyString
                    End If
                    ix = ix + 35
                    If ix > Len(sImportLineBuffer) Then Exit Do
                Loop

            ElseIf VB.Left(sImportLineBuffer, 6) = "FI:358" Then

                sPayCode = "510"
                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                dDATE_Value = DateSerial(CInt(Mid(sImportLineBuffer, 117, 4)), CInt(Mid(sImportLineBuffer, 121, 2)), CInt(Mid(sImportLineBuffer, 123, 2)))

                s = Mid(sImportLineBuffer, 91, 15)

                nMON_InvoiceAmount = Val(s)

                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_TransferCurrency = Mid(sImportLineBuffer, 112, 3)
                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 112, 3)
                sMON_AccountCurrency = Mid(sImportLineBuffer, 112, 3)
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency


                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                oInvoice.ImportFormat = iImportFormat

                sInvoiceAccount = Mid(sImportLineBuffer, 153, 8)
                sI_Name = sInvoiceAccount


                sExtra = ""
                ' The empty assignment is overwritten at once. sExtra is the 16 characters at
                ' 137-152, which end where the 8-character account at 153 begins, and it is tagged
                ' with "75".
                sExtra = Mid(sImportLineBuffer, 137, 16)
                oInvoice.Unique_Id = "75" & sExtra
                sREF_Own = "75" & sExtra
                sREF_Bank2 = sExtra
                sE_Name = sExtra
                'Payers number.
                sREF_Bank1 = Mid(sImportLineBuffer, 57, 10)
                oInvoice.REF_Bank = sREF_Bank1

                ' Free text starts at 213, earlier than in the 357 layouts, because this layout
                ' reads no name or address block.
                ix = 213
                Do
                    sMyString = Trim(Mid(sImportLineBuffer, ix, 35))
                    If InStr(sMyString, "$", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "$", "Å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "}", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "}", "å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "Ý", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "Ý", "ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "\", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "\", "Ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "{", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "{", "æ", , , CompareMethod.Text)
                    End If
                    If Len(sMyString) > 0 Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sMyString
                    End If
                    ix = ix + 35
                    If ix > Len(sImportLineBuffer) Then Exit Do
                Loop

            ElseIf VB.Left(sImportLineBuffer, 3) = "358" Then

                ' Plain 358 sits three positions before FI:358: value date at 114, amount at 88,
                ' currency at 109, account at 150, sExtra at 134 and free text at 210.
                sPayCode = "510"
                dDate_Payment = StringToDate(oCargo.DATE_Payment)
                dDATE_Value = DateSerial(CInt(Mid(sImportLineBuffer, 114, 4)), CInt(Mid(sImportLineBuffer, 118, 2)), CInt(Mid(sImportLineBuffer, 120, 2)))

                s = Mid(sImportLineBuffer, 88, 15)

                nMON_InvoiceAmount = Val(s)

                nMON_TransferredAmount = nMON_InvoiceAmount
                nMON_AccountAmount = nMON_InvoiceAmount
                sMON_TransferCurrency = Mid(sImportLineBuffer, 109, 3)
                sMON_InvoiceCurrency = Mid(sImportLineBuffer, 109, 3)
                sMON_AccountCurrency = Mid(sImportLineBuffer, 109, 3)
                nMON_OriginallyPaidAmount = nMON_InvoiceAmount
                sMON_OriginallyPaidCurrency = sMON_InvoiceCurrency


                oInvoice = oInvoices.Add()
                oInvoice.objFile = oFile
                oInvoice.VB_Profile = oProfile
                oInvoice.MON_InvoiceAmount = nMON_InvoiceAmount
                oInvoice.MON_TransferredAmount = nMON_InvoiceAmount
                oInvoice.MON_AccountAmount = nMON_InvoiceAmount
                oInvoice.ImportFormat = iImportFormat

                sInvoiceAccount = Mid(sImportLineBuffer, 150, 8)
                sI_Name = sInvoiceAccount


                sExtra = ""
                sExtra = Mid(sImportLineBuffer, 134, 16)
                oInvoice.Unique_Id = "75" & sExtra
                sREF_Own = "75" & sExtra
                sREF_Bank2 = sExtra
                sE_Name = sExtra

                'Payers number.
                sREF_Bank1 = Mid(sImportLineBuffer, 54, 10)
                oInvoice.REF_Bank = sREF_Bank1

                ix = 210
                Do
                    sMyString = Trim(Mid(sImportLineBuffer, ix, 35))
                    If InStr(sMyString, "$", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "$", "Å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "}", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "}", "å", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "Ý", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "Ý", "ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "\", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "\", "Ø", , , CompareMethod.Text)
                    End If
                    If InStr(sMyString, "{", CompareMethod.Text) > 0 Then
                        sMyString = Replace(sMyString, "{", "æ", , , CompareMethod.Text)
                    End If
                    If Len(sMyString) > 0 Then
                        oFreeText = oInvoice.Freetexts.Add
                        oFreeText.Text = sMyString
                    End If
                    ix = ix + 35
                    If ix > Len(sImportLineBuffer) Then Exit Do
                Loop

                'End of File
            ElseIf sImportLineBuffer = "~26" Then
                ' Clearing the buffer makes the method return an empty string. No invoice is
                ' created, and the account check and read-ahead below are skipped.
                sImportLineBuffer = ""
                Exit Do
            Else
                ' Any other line is reported through BabelError.BabelImportError with the file
                ' name and the line itself. If that call returns, the method returns the same line
                ' unchanged, without creating an invoice or reading further.
                BabelError.BabelImportError(iImportFormat, oCargo.FilenameIn, sImportLineBuffer, "10010-001", "", "", "", 0)
                Exit Do

            End If

            ' Both flags are set to True just before they are tested, so the account check and the
            ' read-ahead always run once a record has been parsed.
            bReturnValue = True
            bExists = False
            bCheckAccount = True

            If bCheckAccount Then
                If bProfileInUse Then
                    ' CheckAccountNo receives the account from oCargo and sREF_Own, and its result
                    ' is used only when a profile is in use. The 355 and 356 branches do not
                    ' assign sREF_Own, so for those records it keeps whatever value the Payment
                    ' already held.
                    iFilenameOut_ID = CheckAccountNo(sI_Account, sREF_Own, oProfile)
                End If
            End If

            ' This read-ahead is what advances through the file. At end of stream the buffer
            ' becomes empty, and so does the return value; otherwise ReadBECRecord loads the next
            ' line.
            If oFile.AtEndOfStream Then
                sImportLineBuffer = ""
            Else
                If bReturnValue Then
                    sImportLineBuffer = ReadBECRecord(oFile)
                End If
            End If

            Exit Do

        Loop

        ' The returned string is the next line that has not been parsed yet, or an empty string
        ' when the input is exhausted or the end marker was met.
        ReadBEC = sImportLineBuffer

    End Function

End Class
