Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Xml
''' <summary>
''' Option Compare Text makes every = and &lt;&gt; on strings in this module ignore case, and Select
''' Case too. So currency "nok", PayType "gl" and an I_Account that differs only in case all still
''' match.
''' </summary>
Module WriteValrobex_JDE
    ''' <summary>
    ''' Appends one fixed-width line per matching GL_HB01 or F2100 payment. Matching means the same
    ''' VB_FilenameOut_ID and not yet Exported; with bmultifiles it also means the given I_Account
    ''' and REF_Own. Each written payment is marked Exported, so a later call never writes it again.
    ''' </summary>
    Function WriteValrobexJDE_S12GL(ByRef oBabelFiles As BabelFiles, ByRef bmultifiles As Boolean, ByRef sFilenameOut As Object, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        'New format September 2009

        'Unique_ERPID
        '12 Tilskuddsanordning SICS/ARP
        '20 Vanlig 52             /2000
        '21 Vanlig 52  lønn       /2100
        '22 Vanlig 52  faktura    /2202
        '23 Vanlig 52 ukeavregn.  /2301
        '24 Komm.Forsiktring      /2000
        '42 53 Reguleringskonto
        '43 53 Feriepeng
        '70 51 Premieopprgave     /7000
        '72 51.Innk av på. Fors   /7000 / 7200 Mottak
        '74 51.SDL                /7001
        '77 51.GIR                /2204 ?
        '84 51  Freetext         /8400
        '85 51.Dansk trekk        /8500
        '88 51 Administrasjonskonto
        '97 51 Premie forskuddsbilag

        Dim sLine As String
        ' Built once per call from Now() and reused for every line. All lines of one call
        ' therefore share it, while a later call that appends to the same file writes a different
        ' value unless it runs within the same second.
        Dim sREady As String
        ' Released in Finally. oTsR stays Nothing when OpenTextFile throws, so Finally then has no
        ' stream to close.
        Dim oFile As Scripting.FileSystemObject
        Dim oTsR As Scripting.TextStream

        Dim oMyFile As BabelFile
        Dim oBatch As Batch
        ' Current payment of the loops. Catch passes it to PaymentException so the error names the
        ' payment being processed; before the loops reach a payment it is still Nothing.
        Dim oPayment As Payment

        ' Per-batch gate of the second pass. It is True once the batch holds at least one payment
        ' that passes the filter, and it decides whether the third pass walks that batch.
        Dim bExportoBatch As Boolean
        ' Holds the per-file answer of the first pass. The third pass reuses it as the per-payment
        ' flag that decides whether a line is written.
        Dim bExportoPayment As Boolean
        ' Set when the merge-key search finds an existing entry. When it stays False, a new entry
        ' and a new supplier number are created.
        Dim bx As Boolean
        ' Line count for the current merge key. It is restored from the array when a key returns,
        ' set to 0 for a new key, and incremented before each line is written, so the first line
        ' of a key shows 1.
        Dim iLastInvoiceLine As Integer
        ' Highest supplier number handed out so far. It is local and starts at 0, so numbering
        ' restarts at 1 on every call, even though the output file is appended to.
        Dim iLastSupplierNo As Integer
        Dim sLastMON_InvoiceCurrency As String
        Dim sLastI_Client As String
        ' Working copy of E_Account, reshaped by the eight-character rule before it is joined with
        ' a prefix.
        Dim sE_Account As String
        ' Copy of E_AccountPrefix. When it is empty, the digits of the client take its place.
        Dim sE_AccountPrefix As String
        ' Fallback prefix, taken from the client digits for every payment that goes through the
        ' rebuild branch.
        Dim sDefaultLocalHB As String

        ' Key for the current line. Lines whose key equals the previous line's key skip the array
        ' search.
        Dim sMergeString As String
        ' Key of the previous written line. It is compared before the search and updated after it,
        ' on every line.
        Dim sLastMergeString As String
        Dim bFoundMergeString As Boolean
        ' Starts as Nothing and grows by one slot per distinct key. Each entry is the four key
        ' parts followed by the supplier number and the last line number written for that key.
        Dim aMergeStringArray() As String
        ' Supplier number of the current key. It is written into every line, zero-padded to five
        ' digits.
        Dim iCalculatedSupplierNo As Integer
        Dim iMergeStringCount As Integer
        Dim sI_Client As String
        ' Index of the array entry for the current key. It keeps its value across neighbouring
        ' lines with the same key, so the write-back after each line always updates that key's
        ' entry.
        Dim lCounter As Long

        Try

            oFile = New Scripting.FileSystemObject
            ' Only matters for the first batch. The second pass resets it at the start of each
            ' batch.
            bExportoBatch = False
            ' Mode 8 appends, and True creates the file when it is missing, so lines from earlier
            ' calls with the same name are kept.
            oTsR = oFile.OpenTextFile(sFilenameOut, 8, True)

            ' One timestamp for the whole call. Every line written now carries the same
            ' yyMMddHHmmss value after "H".
            sREady = Format(Now(), "yyMMddHHmmss")

            ' Three passes use the same test: does the file have any matching payment, does this
            ' batch, and which payments. The first two only decide whether to go in; the third
            ' writes.
            For Each oMyFile In oBabelFiles
                ' Reset per file so that the first pass judges each BabelFile on its own payments
                ' only.
                bExportoPayment = False
                For Each oBatch In oMyFile.Batches
                    For Each oPayment In oBatch.Payments()
                        ' The filter is applied identically in all three passes: format ID, not
                        ' yet Exported, a PayType of GL_HB01 or F2100, and, in multi-file mode, an
                        ' exact I_Account and REF_Own match.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If oPayment.Exported = False Then
                                If oPayment.PayType = "GL_HB01" Or oPayment.PayType = "F2100" Then
                                    ' In single-file mode the account and own reference are
                                    ' ignored, so every unexported GL_HB01 or F2100 payment for
                                    ' this format qualifies.
                                    If bmultifiles = False Then
                                        bExportoPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoPayment = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                        ' The flag is tested again after the inner loop so the batch loop stops at
                        ' the first match as well.
                        If bExportoPayment Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoPayment Then
                        Exit For
                    End If
                Next oBatch

                ' Files with no matching payment are skipped entirely. Their batches are not
                ' walked again.
                If bExportoPayment Then
                    For Each oBatch In oMyFile.Batches
                        ' Reset per batch, so each batch is judged only on its own payments.
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments()
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Exported = False Then
                                    If oPayment.PayType = "GL_HB01" Or oPayment.PayType = "F2100" Then
                                        If bmultifiles = False Then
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
                            End If
                            If bExportoBatch Then
                                Exit For
                            End If
                        Next oPayment
                        ' The third pass runs only over batches that hold at least one match, but
                        ' it still tests each payment on its own.
                        If bExportoBatch Then

                            For Each oPayment In oBatch.Payments()

                                ' Reset per payment, so a non-matching payment that follows a
                                ' matching one is not written.
                                bExportoPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If oPayment.Exported = False Then
                                        If oPayment.PayType = "GL_HB01" Or oPayment.PayType = "F2100" Then
                                            If bmultifiles = False Then
                                                bExportoPayment = True
                                            Else
                                                If oPayment.I_Account = sI_Account Then
                                                    If oPayment.REF_Own = sOwnRef Then
                                                        bExportoPayment = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportoPayment = True Then
                                    ' Reset for each payment, so the group currency test never
                                    ' carries over from the previous line.
                                    bFoundMergeString = False
                                    ' The client is grouped by the value RemoveCharacters returns
                                    ' for it with the listed letters, commas, dots and spaces.
                                    ' bFoundMergeString is set when the currency is the one listed
                                    ' for the group: DKK for 21, 30, 31 and 50; SEK for 19, 34 and
                                    ' 46 to 49; NOK otherwise. Despite its name, it steers the
                                    ' amount columns, not the merge key.
                                    sI_Client = RemoveCharacters(oPayment.I_Client, "abcdefghijklmnopqrstuvwxyzæøåABCDEFGHIJKLMNOPQRSTUVWXYZÆØÅ,. ", False)
                                    ' The stripped client is compared as text. A client that still
                                    ' contains other characters after stripping falls to Case Else
                                    ' and is judged against NOK.
                                    Select Case sI_Client
                                        Case "21", "30", "31", "50"
                                            If oPayment.MON_InvoiceCurrency = "DKK" Then
                                                bFoundMergeString = True
                                            End If
                                        Case "19", "34", "46", "47", "48", "49"
                                            If oPayment.MON_InvoiceCurrency = "SEK" Then
                                                bFoundMergeString = True
                                            End If
                                        Case Else
                                            If oPayment.MON_InvoiceCurrency = "NOK" Then
                                                bFoundMergeString = True
                                            End If
                                    End Select

                                    ' Each line is built field by field at fixed widths. A field
                                    ' that is shorter than its width must still be padded, or
                                    ' every later column shifts.
                                    sLine = ""
                                    sLine = sLine & PadRight(oPayment.Unique_ERPID & oPayment.StatusText, 10, " ")

                                    ' Merge key: client, payment date, currency and the trimmed
                                    ' number of the first invoice.
                                    sMergeString = oPayment.I_Client & ";" & oPayment.DATE_Payment & ";" & oPayment.MON_InvoiceCurrency & ";" & Trim(oPayment.Invoices.Item(1).InvoiceNo)

                                    ' The array is searched only when the key differs from the
                                    ' previous line's key. Neighbours with the same key keep the
                                    ' current iCalculatedSupplierNo and lCounter without a lookup.
                                    If sMergeString <> sLastMergeString Then
                                        ' Find the right SupplierNo
                                        bx = False
                                        ' Nothing only for the first key of the call. The search
                                        ' is then skipped and a new entry is made.
                                        If Not aMergeStringArray Is Nothing Then
                                            ' Entries are key;number;last line number. A match
                                            ' restores both the number and the line count, so a
                                            ' key that comes back after other keys continues where
                                            ' it stopped.
                                            For iMergeStringCount = 0 To aMergeStringArray.GetLength(0) - 1
                                                ' The first four stored fields are rebuilt into a
                                                ' key, with the fourth trimmed, and compared with
                                                ' sMergeString. Under text comparison, keys that
                                                ' differ only in letter case find the same entry and
                                                ' share a number.
                                                If xDelim(aMergeStringArray(iMergeStringCount), ";", 1, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 2, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 3, "", "", "") & ";" & Trim(xDelim(aMergeStringArray(iMergeStringCount), ";", 4, "", "", "")) = sMergeString Then
                                                    ' Val reads the number back from field 5, where Str
                                                    ' stored it with a leading blank, and the line count
                                                    ' from field 6.
                                                    iCalculatedSupplierNo = Val(xDelim(aMergeStringArray(iMergeStringCount), ";", 5, "", "", ""))
                                                    iLastInvoiceLine = Val(xDelim(aMergeStringArray(iMergeStringCount), ";", 6, "", "", ""))
                                                    ' Points the later write-back at the entry that was
                                                    ' found, so its line count continues from the stored
                                                    ' value.
                                                    lCounter = iMergeStringCount
                                                    bx = True
                                                    Exit For
                                                End If
                                            Next iMergeStringCount
                                        End If
                                        ' No entry matched, so the key is new for this call.
                                        If Not bx Then
                                            If aMergeStringArray Is Nothing Then
                                                ReDim Preserve aMergeStringArray(0)
                                            Else
                                                ' ReDim Preserve to the current length adds exactly
                                                ' one slot at the end. With three entries (indices 0
                                                ' to 2), the new slot is index 3.
                                                ReDim Preserve aMergeStringArray(aMergeStringArray.GetLength(0))
                                            End If
                                            ' A new key takes the next number, starting at 1 for
                                            ' the first key of the call, with a line count of 0.
                                            iCalculatedSupplierNo = iLastSupplierNo + 1
                                            ' The counter moves only for new keys. A key that
                                            ' returns later gets its stored number back and does
                                            ' not use up a number.
                                            iLastSupplierNo = iCalculatedSupplierNo

                                            ' Str puts a leading space before a positive number
                                            ' (Str(5) is " 5"); Val reads it back unchanged.
                                            aMergeStringArray(aMergeStringArray.GetLength(0) - 1) = sMergeString & ";" & Str(iCalculatedSupplierNo) & ";" & "0"
                                            ' The slot just filled becomes the target of the
                                            ' write-back below.
                                            lCounter = aMergeStringArray.GetLength(0) - 1
                                            iLastInvoiceLine = 0
                                            sLastMON_InvoiceCurrency = oPayment.MON_InvoiceCurrency
                                            sLastI_Client = oPayment.I_Client
                                        Else
                                            bx = True
                                        End If
                                    End If
                                    ' Updated on every line, so a run of neighbouring payments
                                    ' with one key pays for a single search.
                                    sLastMergeString = sMergeString

                                    ' The number is padded with zeros to five characters, so 7
                                    ' gives "00007", followed by 17 blanks.
                                    sLine = sLine & PadLeft(iCalculatedSupplierNo.ToString, 5, "0") & Space(17)

                                    'Duplikatkode
                                    sLine = sLine & "  "
                                    iLastInvoiceLine = iLastInvoiceLine + 1
                                    aMergeStringArray(lCounter) = sMergeString & ";" & Str(iCalculatedSupplierNo) & ";" & Str(iLastInvoiceLine)
                                    ' The line number is zero-padded to seven digits: count 3
                                    ' gives "0000003".
                                    sLine = sLine & PadLeft(iLastInvoiceLine.ToString, 7, "0")
                                    ' Fixed single-character fields "0", "A" and "J" follow the
                                    ' line number in that order.
                                    sLine = sLine & "0"
                                    sLine = sLine & "A"
                                    sLine = sLine & "J"
                                    ' Unique_ERPID comes straight after "J" with no padding, so an
                                    ' ID longer or shorter than two characters shifts every later
                                    ' column.
                                    sLine = sLine & oPayment.Unique_ERPID & "H" & sREady

                                    ' F2100 payments in DKK get a fixed client field. All others
                                    ' get KeepNumericsOnly of the client, padded to five.
                                    If oPayment.PayType = "F2100" And oPayment.MON_InvoiceCurrency = "DKK" Then
                                        ' Every other F2100 payment, and every GL_HB01 payment
                                        ' whatever its currency, takes the client digits instead.
                                        sLine = sLine & "00050"

                                    Else
                                        ' Client digits are zero-padded to five, so client digits
                                        ' 47 give "00047".
                                        sLine = sLine & PadLeft(KeepNumericsOnly(oPayment.I_Client), 5, "0")
                                    End If

                                    ' Eight zeros sit between the client field and the
                                    ' two-character code.
                                    sLine = sLine & "00000000"
                                    ' Unique_ERPID maps to a two-character code. Unknown IDs give
                                    ' two blanks so later columns stay in place.
                                    ' WriteValrobexJDE_GL02b holds the same table, and a change to
                                    ' one does not reach the other.
                                    Select Case oPayment.Unique_ERPID
                                        ' Every branch adds exactly two characters, so the
                                        ' fixed-width layout holds for known and unknown IDs
                                        ' alike.
                                        Case "12"
                                            sLine = sLine & "UX"
                                        Case "20", "24", "32"
                                            sLine = sLine & "UI"
                                        Case "21"
                                            sLine = sLine & "UY"
                                        Case "22"
                                            sLine = sLine & "UO"
                                        Case "23"
                                            sLine = sLine & "UJ"
                                        Case "42"
                                            sLine = sLine & "U7"
                                        Case "43"
                                            sLine = sLine & "U8"
                                        Case "70", "72"
                                            sLine = sLine & "UK"
                                        Case "74"
                                            sLine = sLine & "UF"
                                        Case "77"
                                            sLine = sLine & "U6"
                                        Case "84"
                                            sLine = sLine & "UE"
                                        Case "85"
                                            sLine = sLine & "UW"
                                        Case "88"
                                            sLine = sLine & "UH"
                                        Case "97"
                                            sLine = sLine & "UU"
                                        Case Else
                                            sLine = sLine & "  "

                                    End Select

                                    ' A constant "1" follows the code, then the payment date as a
                                    ' two-digit year and day of year.
                                    sLine = sLine & "1" 'PayType
                                    ' Two-digit year of DATE_Payment, read as yyyyMMdd, followed
                                    ' by its day of the year padded to three: day 1 gives "001",
                                    ' day 32 gives "032".
                                    sLine = sLine & Mid(oPayment.DATE_Payment, 3, 2)
                                    ' The day count is measured from 1 January of the same year
                                    ' plus one. "20241231" in a leap year gives a difference of
                                    ' 365 days, so the field is "366".
                                    sLine = sLine & PadLeft((DateDiff(DateInterval.Day, StringToDate(Left(oPayment.DATE_Payment, 4) & "0101"), StringToDate(oPayment.DATE_Payment)) + 1).ToString, 3, "0")
                                    ' "G " and then five zeros come before the 29-character
                                    ' account field.
                                    sLine = sLine & "G " 'PaymentMethod
                                    sLine = sLine & "00000"

                                    ' These cases write E_Account as it stands. The rest are
                                    ' rebuilt below as prefix + "+" + account.
                                    If oPayment.PayType = "F2100" Or oPayment.Unique_ERPID = "42" Or oPayment.Unique_ERPID = "43" Or oPayment.Unique_ERPID = "84" Then
                                        ' No Local HB
                                        sLine = sLine & PadRight(oPayment.E_Account, 29, " ")
                                    Else
                                        ' Only the payments outside the listed exceptions reach
                                        ' this rebuild of E_Account.
                                        sE_Account = oPayment.E_Account

                                        ' Eight-character accounts ending in "000" lose that
                                        ' ending; other eight-character accounts get "+" before
                                        ' their last three. "12345000" gives "12345" and
                                        ' "12345678" gives "12345+678".
                                        If Len(Trim(sE_Account)) = 8 And Right(sE_Account, 3) = "000" Then
                                            ' The length test uses the trimmed value, while Left
                                            ' takes the first five characters of the untrimmed
                                            ' value.
                                            sE_Account = Left(sE_Account, 5)
                                        ElseIf Len(Trim(sE_Account)) = 8 Then
                                            sE_Account = Left(sE_Account, 5) & "+" & Right(sE_Account, 3)
                                        Else
                                            ' Accounts of any other length are only trimmed:
                                            ' "1234567" stays "1234567".
                                            sE_Account = Trim(sE_Account)
                                        End If

                                        sE_AccountPrefix = oPayment.E_AccountPrefix 'For å bruke CoCo til sist i kontonr.

                                        ' Computed for every payment in this branch, but used only
                                        ' when E_AccountPrefix is empty.
                                        sDefaultLocalHB = KeepNumericsOnly(oPayment.I_Client)

                                        ' Without E_AccountPrefix, KeepNumericsOnly of the client
                                        ' is used as the prefix. Client digits 10 and account
                                        ' "12345678" give "10+12345+678".
                                        If EmptyString(sE_AccountPrefix) = True Then
                                            sLine = sLine & PadRight(sDefaultLocalHB & "+" & sE_Account, 29, " ")
                                        Else
                                            ' With a prefix of 200 and account "12345000", the
                                            ' field is "200+12345", padded to 29.
                                            sLine = sLine & PadRight(sE_AccountPrefix & "+" & sE_Account, 29, " ")
                                        End If


                                    End If

                                    'HB Saldo aktiv statkode
                                    If oPayment.Unique_ERPID = "20" Then
                                        ' Only Unique_ERPID "20" gets status "3". Every other ID,
                                        ' known or not, gets "2".
                                        sLine = sLine & "3"
                                    Else
                                        sLine = sLine & "2"
                                    End If

                                    ' Eight blanks, then one more blank, hold two unused status
                                    ' fields.
                                    sLine = sLine & Space(8) 'Intern kontroll
                                    sLine = sLine & Space(1) 'Orginal valuta statkode

                                    'Orginal beløpstype
                                    If bFoundMergeString Or EmptyString(oPayment.MON_InvoiceCurrency) Then
                                        ' An empty currency is treated like the group currency
                                        ' here and in the three amount fields that follow, so it
                                        ' gets "AA", the amount in the first field, and a blank
                                        ' status.
                                        sLine = sLine & "AA"
                                    Else
                                        sLine = sLine & Space(2)
                                    End If

                                    ' A sign precedes each amount field. The amount is the
                                    ' absolute value written as its own digits, with no decimal
                                    ' point inserted.
                                    If oPayment.MON_InvoiceAmount < 0 Then
                                        ' The sign follows the original amount, and a zero amount
                                        ' gets "+". The same sign is repeated before the second
                                        ' amount field.
                                        sLine = sLine & "-"
                                    Else
                                        sLine = sLine & "+"
                                    End If

                                    If (bFoundMergeString = True Or EmptyString(oPayment.MON_InvoiceCurrency)) Then
                                        ' The amount is written in exactly one of the two signed
                                        ' fields. An amount of -12345 in the group currency writes
                                        ' "-000000000012345" here, and zeros in the second field.
                                        sLine = sLine & PadLeft(System.Math.Abs(oPayment.MON_InvoiceAmount).ToString, 15, "0")   'Handling currency
                                    Else
                                        sLine = sLine & StrDup(15, "0")   'Handling currency
                                    End If

                                    ' The currency is padded to three characters, so an empty
                                    ' currency leaves three blanks.
                                    sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")
                                    ' The HB amount field is always fifteen zeros.
                                    sLine = sLine & StrDup(15, "0") 'HB-Beløp
                                    If bFoundMergeString = True Or EmptyString(oPayment.MON_InvoiceCurrency) Then
                                        sLine = sLine & Space(1) 'HB Statkode
                                    Else
                                        ' A foreign currency gets status "F", and its amount moves
                                        ' to the second signed field below.
                                        sLine = sLine & "F"    'HB Statkode
                                    End If

                                    If oPayment.MON_InvoiceAmount < 0 Then
                                        sLine = sLine & "-"
                                    Else
                                        sLine = sLine & "+"
                                    End If

                                    If bFoundMergeString = True Or EmptyString(oPayment.MON_InvoiceCurrency) Then
                                        sLine = sLine & StrDup(15, "0")
                                    Else
                                        ' For a foreign currency, an amount of 500 gives
                                        ' "+000000000000500" here, after zeros in the first field.
                                        sLine = sLine & PadLeft(System.Math.Abs(oPayment.MON_InvoiceAmount).ToString, 15, "0")
                                    End If

                                    ' Fifteen zeros, then two blanks, close the amount block
                                    ' before the 30-character text field.
                                    sLine = sLine & StrDup(15, "0")     'HF-Beløp

                                    sLine = sLine & Space(2)

                                    'Periode
                                    If oPayment.Unique_ERPID = "12" Then 'Tilskuddsanordning, ARP
                                        ' Each ID gets either a fixed text or
                                        ' NOTI_NotificationIdent, always padded to 30 characters
                                        ' so the reference that follows stays in place.
                                        sLine = sLine & PadRight("SICS/ARP  (nn=59,65)", 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "20" Then
                                        sLine = sLine & PadRight("S2000 - betaling", 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "21" Then
                                        sLine = sLine & PadRight("F2100", 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "22" Then
                                        sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "23" Then
                                        sLine = sLine & PadRight("S2000 - ukeavregning premie/pr", 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "24" Then
                                        sLine = sLine & PadRight("Kommuneforsikring S2000", 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "32" Then
                                        sLine = sLine & PadRight("White Label", 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "42" Or oPayment.Unique_ERPID = "43" Then
                                        sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "70" Then
                                        sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "72" Then
                                        sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "74" Then
                                        sLine = sLine & PadRight("Betafond", 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "77" Then
                                        sLine = sLine & PadRight("GIR", 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "84" Then
                                        sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "85" Then
                                        sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "88" Then
                                        sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 30, " ")
                                    ElseIf oPayment.Unique_ERPID = "97" Then
                                        sLine = sLine & PadRight("Premie FD", 30, " ")
                                    Else
                                        sLine = sLine & PadRight(oPayment.NOTI_NotificationIdent, 30, " ")
                                    End If
                                    ' REF_EndToEnd goes into a 30-character field after the text.
                                    sLine = sLine & PadRight(oPayment.REF_EndToEnd, 30, " ") 'Refno Livform

                                    ' The invoice number of the first invoice and REF_Own then
                                    ' fill two eight-character fields.
                                    sLine = sLine & PadRight(oPayment.Invoices(1).InvoiceNo, 8, " ")
                                    sLine = sLine & PadRight(oPayment.REF_Own, 8, " ")

                                    ' REF_Own has already gone into the reference field above. For
                                    ' F2100 SE/DK imports it is now cleared on the payment itself.
                                    ' The REF_Own field further along this line is therefore
                                    ' blank, and anything reading this payment later sees an empty
                                    ' REF_Own.
                                    If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexF2100_SE_DK Then
                                        oPayment.REF_Own = ""
                                    End If

                                    ' The ID and StatusText pair is written again twice here,
                                    ' matching the first field of the line.
                                    sLine = sLine & PadRight(oPayment.Unique_ERPID & oPayment.StatusText, 10, " ")
                                    sLine = sLine & PadRight(oPayment.Unique_ERPID & oPayment.StatusText, 10, " ")
                                    ' 25 blanks and a "1" come before the value date.
                                    sLine = sLine & StrDup(25, " ")
                                    sLine = sLine & "1" 'ORGTranstype
                                    ' The value date is written as a two-digit year, then its day
                                    ' of the year zero-padded to three.
                                    sLine = sLine & Mid(oPayment.DATE_Value, 3, 2)

                                    ' The value date uses the same two-digit year plus day-of-year
                                    ' form as the payment date.
                                    sLine = sLine & PadLeft((DateDiff(DateInterval.Day, StringToDate(Left(oPayment.DATE_Value, 4) & "0101"), StringToDate(oPayment.DATE_Value)) + 1).ToString, 3, "0")

                                    ' 25 blanks fill the field that follows the value date.
                                    sLine = sLine & StrDup(25, " ") 'ORGTransref

                                    ' "J", "X" and REF_Own in twelve characters follow. For F2100
                                    ' SE/DK imports REF_Own was cleared above, so this field is
                                    ' blank for them.
                                    sLine = sLine & "J"
                                    sLine = sLine & "X"
                                    sLine = sLine & PadRight(oPayment.REF_Own, 12, " ")
                                    sLine = sLine & " "
                                    ' Three further twelve-character blank groups, each introduced
                                    ' by a single blank, lead to the "/" that ends the record.
                                    sLine = sLine & StrDup(12, " ")
                                    sLine = sLine & " "
                                    sLine = sLine & StrDup(12, " ")
                                    sLine = sLine & " "
                                    sLine = sLine & StrDup(12, " ")
                                    sLine = sLine & "/"

                                    ' WriteLine ends each record with a line break, giving one
                                    ' payment per line in the file.
                                    oTsR.WriteLine(sLine)
                                    ' The payment is marked only after WriteLine, so a payment
                                    ' whose line failed stays unexported.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oMyFile

        Catch e As System.Exception

            ' Exceptions are passed on as PaymentException. Lines already written stay in the
            ' file and their payments stay Exported.
            Throw New Payment.PaymentException("Function: WriteValrobexJDE_S12GL" & vbNewLine & e.Message, e, oPayment, "", sFilenameOut)

        Finally
            ' Runs after both success and failure, so the stream is closed and the appended lines
            ' are flushed in either case.
            If Not oTsR Is Nothing Then
                oTsR.Close()
                oTsR = Nothing
            End If
            If Not oFile Is Nothing Then
                oFile = Nothing
            End If
        End Try

        ' True is returned only when no exception escaped. Every failure reaches the caller as a
        ' PaymentException instead.
        WriteValrobexJDE_S12GL = True

    End Function

    ''' <summary>
    ''' Writes a start record, one SU (04) or GL (09) record per matching payment, and an end record
    ''' with the detail count and the GL total.
    ''' </summary>
    Function WriteValrobexJDE_Basware_SUGL(ByRef oBabelFiles As BabelFiles, ByRef bmultifiles As Boolean, ByVal sFilenameOut As Object, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByVal sAccountSystem As String) As Boolean
        'New format September 2009

        Dim sLine As String
        ' The file system object and the stream are handled differently from the other writers:
        ' the normal path closes the stream itself, Catch closes it on failure, and Finally only
        ' releases oFile.
        Dim oFile As Scripting.FileSystemObject
        Dim oTsR As Scripting.TextStream

        Dim oMyFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment

        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        ' Detail-line counter passed ByRef to the record writer, where it numbers each record. Its
        ' final value goes into the end record.
        Dim nTransactionNo As Integer
        ' Running total of GL amounts, filled by the record writer and written in the end record.
        Dim dTotalAmount As Double
        ' Voucher counter, advanced by the record writer each time VoucherNo changes.
        Dim iTransactionNumber As Integer
        Dim sXvoucherNo As String = ""
        ' Line counters inside the current voucher, kept separately for GL and SU records. The
        ' record writer resets both when a new voucher starts.
        Dim iEDILineNumGL As Integer
        Dim iEDILineNumSU As Integer

        Try

            oFile = New Scripting.FileSystemObject
            bExportoBatch = False

            ' FileNet and P2000 output goes to the name with ".S08'" appended and is overwritten
            ' (mode 2). Other systems append to the name given. sFilenameOut is ByVal here, so the
            ' caller keeps its original name.
            If sAccountSystem = "FileNet" Or sAccountSystem = "P2000" Then
                'First write to a temp place
                sFilenameOut = sFilenameOut & ".S08'"
                ' Mode 2 overwrites the file, so each FileNet or P2000 call starts a fresh file
                ' holding exactly one start record, the details and one end record.
                oTsR = oFile.OpenTextFile(sFilenameOut, 2, True)
            Else
                ' Mode 8 appends, so repeated calls stack one complete start-to-end block after
                ' another in the same file.
                oTsR = oFile.OpenTextFile(sFilenameOut, 8, True)
            End If


            ' The first BabelFile decides the header. ValrobexJDE_Basware_XML imports get the
            ' "Basware_XML" code; everything else gets the code for sAccountSystem. The start
            ' record is written even when no payment matches.
            If oBabelFiles.Count > 0 Then
                ' Only the first BabelFile's import format is checked. Later files with other
                ' formats do not change the header code.
                If oBabelFiles.Item(1).ImportFormat = BabelFiles.FileType.ValrobexJDE_Basware_XML Then
                    sLine = WriteBasware_SUGL_StartRecord("Basware_XML")
                Else
                    sLine = WriteBasware_SUGL_StartRecord(sAccountSystem)
                End If
            Else
                ' With no BabelFiles at all, the file still gets a start record and, below, an end
                ' record with count 0.
                sLine = WriteBasware_SUGL_StartRecord(sAccountSystem)
            End If
            ' The start record is written before any payment is examined, so it appears even when
            ' nothing matches.
            oTsR.WriteLine(sLine)

            For Each oMyFile In oBabelFiles
                bExportoPayment = False
                For Each oBatch In oMyFile.Batches
                    For Each oPayment In oBatch.Payments()
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If oPayment.Exported = False Then
                                ' This writer selects only PayType SU or GL. Under text
                                ' comparison, "su" and "gl" also qualify.
                                If oPayment.PayType = "SU" Or oPayment.PayType = "GL" Then
                                    If bmultifiles = False Then
                                        bExportoPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoPayment = True
                                            End If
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
                        Exit For
                    End If
                Next oBatch

                If bExportoPayment Then
                    For Each oBatch In oMyFile.Batches
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments()
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If oPayment.Exported = False Then
                                    If oPayment.PayType = "SU" Or oPayment.PayType = "GL" Then
                                        If bmultifiles = False Then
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
                            End If
                            If bExportoBatch Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportoBatch Then

                            For Each oPayment In oBatch.Payments()

                                ' Reset per payment, as in WriteValrobexJDE_S12GL, so only
                                ' payments that pass the filter reach the record writer.
                                bExportoPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If oPayment.Exported = False Then
                                        If oPayment.PayType = "SU" Or oPayment.PayType = "GL" Then
                                            If bmultifiles = False Then
                                                bExportoPayment = True
                                            Else
                                                If oPayment.I_Account = sI_Account Then
                                                    If oPayment.REF_Own = sOwnRef Then
                                                        bExportoPayment = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportoPayment = True Then
                                    sLine = ""
                                    ' nTransactionNo counts detail lines and iTransactionNumber
                                    ' counts vouchers, both across all files of the call.
                                    ' sXvoucherNo holds the previous payment's VoucherNo so the
                                    ' record writer can see where a voucher starts. It starts as
                                    ' "", so a first payment with an empty VoucherNo does not open
                                    ' transaction 1.
                                    sLine = WriteValrobexJDE_S12_SUGLRecord(oPayment, nTransactionNo, dTotalAmount, sAccountSystem, iTransactionNumber, sXvoucherNo, iEDILineNumGL, iEDILineNumSU)
                                    ' The record writer has already updated the ByRef counters and
                                    ' total before this line is written.
                                    oTsR.WriteLine(sLine)
                                    ' Set only after the record is built, so the record writer
                                    ' compares the current VoucherNo with the previous payment's.
                                    sXvoucherNo = oPayment.VoucherNo
                                    ' The record writer also sets Exported. Setting it here keeps
                                    ' the rule that each written payment is marked.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oMyFile

            ' The end record is written only on the normal path. After an exception the file is
            ' closed without it.
            If Not oTsR Is Nothing Then
                'First write a TotalAmountline
                sLine = WriteBasware_SUGL_EndRecord(nTransactionNo, dTotalAmount)
                ' The end record counts only detail lines. The record writer adds 2 inside the end
                ' record for the start and end records.
                oTsR.WriteLine(sLine)
                oTsR.Close()
                oTsR = Nothing
            End If


        Catch e As System.Exception

            ' Exceptions are passed on as PaymentException after the file is closed. Records and
            ' Exported flags set before the failure remain.
            If Not oTsR Is Nothing Then
                oTsR.Close()
                oTsR = Nothing
            End If

            ' oPayment is whatever payment was last assigned by the loops, or Nothing if the
            ' failure happened before the first one.
            Throw New Payment.PaymentException("Function: WriteValrobexJDE_Basware_SUGL" & vbNewLine & e.Message, e, oPayment, "", sFilenameOut)

        Finally
            If Not oFile Is Nothing Then
                oFile = Nothing
            End If
        End Try

        ' Reached only when no exception escaped, so True means all records, including the end
        ' record, were written.
        WriteValrobexJDE_Basware_SUGL = True


    End Function

    ''' <summary>
    ''' Start record: "0001", line "000001", type "01", "LE01" plus six blanks, "1" and Date2Julian
    ''' of today padded to eight, six zeros, then the two-character system code.
    ''' </summary>
    Private Function WriteBasware_SUGL_StartRecord(ByVal sAccountSystem As String) As Object
        ' The record is built as one string and returned to the caller, which writes it.
        Dim sLine As String
        sLine = ""
        sLine = sLine & "0001"
        sLine = sLine & "000001"
        sLine = sLine & "01"
        sLine = sLine & "LE01" & Space(6)
        ' The string "1" followed by the Date2Julian result for today is padded on the right to
        ' eight characters.
        sLine = sLine & PadRight("1" & Date2Julian(Now()).ToString, 8, " ")
        sLine = sLine & "000000"
        ' System codes: "UD" for FileNet, "UO" for P2000, "U1" for Basware_XML, and "U5" for
        ' anything else, including an empty system name.
        If sAccountSystem = "FileNet" Then
            sLine = sLine & "UD" '==> "UD" FileNet
        ElseIf sAccountSystem = "P2000" Then
            sLine = sLine & "UO" 'Changed from BB Datasystem to P2000
        ElseIf sAccountSystem = "Basware_XML" Then
            sLine = sLine & "U1"
        Else
            sLine = sLine & "U5" '==> "U5" is Basware
        End If

        WriteBasware_SUGL_StartRecord = sLine

    End Function
    ''' <summary>
    ''' Builds one detail record for a payment and returns it as a string. The caller passes all
    ''' counters ByRef, and this function advances them. It also changes the payment itself by
    ''' filling a blank currency and setting Exported, so later writers see those changes.
    ''' </summary>
    Private Function WriteValrobexJDE_S12_SUGLRecord(ByVal oPayment As Payment, ByRef iLineNumber As Integer, ByRef dTotalAmount As Double, ByVal sAccountSystem As String, ByRef iTransactionNumber As Integer, ByVal xVoucherNo As String, ByRef iEDILineNumGL As Integer, ByRef iEDILineNumSU As Integer) As String
        Dim sLine As String
        Dim bFoundMergeString As Boolean
        Dim sLine1 As String
        Dim sI_Client As String

        ' The line is built up from the record header "0001" and the running line number.
        sLine = ""
        bFoundMergeString = False
        sLine1 = ""

        ' A new VoucherNo starts the next transaction number and restarts both line counters. SU
        ' and GL lines are therefore numbered separately within one voucher.
        If oPayment.VoucherNo <> xVoucherNo Then
            ' Voucher changes are detected by plain string inequality, under text comparison. A
            ' VoucherNo that differs only in case does not start a new transaction.
            iTransactionNumber = iTransactionNumber + 1
            iEDILineNumGL = 0
            iEDILineNumSU = 0
        End If
        bFoundMergeString = False

        'setting the right currency 
        sI_Client = RemoveCharacters(oPayment.I_Client, "abcdefghijklmnopqrstuvwxyzæøåABCDEFGHIJKLMNOPQRSTUVWXYZÆØÅ,. ", False)
        ' Same grouping as in WriteValrobexJDE_S12GL, but here the DKK group is 30, 31, 38, 50 and
        ' 97. A blank currency counts as the group's currency and is written back into
        ' MON_InvoiceCurrency, so later writers see it filled.
        Select Case sI_Client
            ' Client "30" with a blank currency becomes DKK and counts as the group currency.
            ' Client "30" with NOK does not, so its record takes the foreign-currency layout.
            Case "30", "31", "38", "50", "97"
                If oPayment.MON_InvoiceCurrency = "DKK" Or Trim(oPayment.MON_InvoiceCurrency) = "" Then
                    oPayment.MON_InvoiceCurrency = "DKK"
                    bFoundMergeString = True
                End If
            Case "19", "34", "46", "47", "48", "49"
                If oPayment.MON_InvoiceCurrency = "SEK" Or Trim(oPayment.MON_InvoiceCurrency) = "" Then
                    oPayment.MON_InvoiceCurrency = "SEK"
                    bFoundMergeString = True
                End If
            Case Else
                If oPayment.MON_InvoiceCurrency = "NOK" Or Trim(oPayment.MON_InvoiceCurrency) = "" Then
                    oPayment.MON_InvoiceCurrency = "NOK"
                    bFoundMergeString = True
                End If
        End Select

        ' Every detail record starts with "0001", just like the start record and the end record.
        sLine = sLine & "0001"
        ' The detail counter is ByRef and ends up in the end record. The first detail is numbered
        ' 000001, like the start record.
        iLineNumber = iLineNumber + 1
        ' The first detail gets 000002 only if the caller's counter did not start at 0.
        ' WriteValrobexJDE_Basware_SUGL starts it at 0, so its first detail is 000001.
        sLine = sLine & PadLeft(iLineNumber.ToString, 6, "0")

        'Typecode 04 == SU or KO or UTL
        ' Typecode 09 is GL or HB

        If oPayment.PayType = "SU" Then 'OK
            ' SU record. FileNet and P2000 always write transaction 00001 and zeros for voucher
            ' and account. Other systems write the voucher counter, VoucherNo and E_Account.
            sLine = sLine & "04"
            'Trantype
            'Old Systems MUST have constant transnumber 00001
            If sAccountSystem = "FileNet" Or sAccountSystem = "P2000" Then
                ' FileNet and P2000 keep transaction 00001 in every SU record, whatever the
                ' voucher. The voucher change still resets the SU line counter.
                sLine = sLine & "00001" & Space(17)
            Else
                ' Other systems write the voucher counter, so the third voucher of the call gives
                ' "00003".
                sLine = sLine & PadLeft(iTransactionNumber.ToString, 5, "0") & Space(17)
            End If

            iEDILineNumSU = iEDILineNumSU + 1
            ' The SU line counter restarts with each voucher. The second SU record of a voucher
            ' gives "0000002".
            sLine = sLine & PadLeft(iEDILineNumSU.ToString, 7, "0")

            If sAccountSystem = "FileNet" Or sAccountSystem = "P2000" Then
                sLine = sLine & StrDup(8, "0")
                sLine = sLine & StrDup(8, "0")
            Else
                ' VoucherNo is padded with blanks on the left, and E_Account with zeros on the
                ' left, each to eight characters.
                sLine = sLine & PadLeft(oPayment.VoucherNo, 8, " ")
                sLine = sLine & PadLeft(oPayment.E_Account, 8, "0")

            End If

            ' Eight zeros, then DATE_Payment and ERA_Date, each turned from yyyyMMdd into
            ' ddMMyyyy: "20240315" gives "15032024".
            sLine = sLine & "00000000"

            'invoice date
            sLine = sLine & Right(oPayment.DATE_Payment, 2) & Mid(oPayment.DATE_Payment, 5, 2) & Left(oPayment.DATE_Payment, 4)
            'Dueday = invoicedate
            sLine = sLine & Right(oPayment.ERA_Date, 2) & Mid(oPayment.ERA_Date, 5, 2) & Left(oPayment.ERA_Date, 4)
            ' The client stripped of the listed letters and punctuation is zero-padded to five
            ' characters.
            sLine = sLine & PadLeft(RemoveCharacters(oPayment.I_Client, "abcdefghijklmnopqrstuvwxyzæøåABCDEFGHIJKLMNOPQRSTUVWXYZÆØÅ,. ", False), 5, "0") 'P2000 outfield

            'Beloptegn
            If oPayment.MON_InvoiceAmount < 0 Then
                ' SU records use "-" or a blank as the sign, never "+".
                sLine = sLine & "-"
            Else
                sLine = sLine & " "
            End If

            ' Group-currency lines carry the amount in the first two 14-digit fields and "D".
            ' Other lines write zeros there, then "F", the currency, and the amount in the next
            ' two fields. The fields are 14 digits here against 15 in WriteValrobexJDE_S12GL.
            If bFoundMergeString Then
                sLine = sLine & PadLeft(System.Math.Abs(oPayment.MON_InvoiceAmount).ToString, 14, "0") 'Handling currency
            Else
                sLine = sLine & StrDup(14, "0")   'Handling currency
            End If

            sLine = sLine & " " ' 2-Fortegn = valutafortegn
            If bFoundMergeString Then
                sLine = sLine & PadLeft(System.Math.Abs(oPayment.MON_InvoiceAmount).ToString, 14, "0") '2-Beløp = valutaveløp
            Else
                sLine = sLine & StrDup(14, "0")   'Handling currency
            End If

            ' The third amount field and its sign are always zero in both layouts.
            sLine = sLine & " " & StrDup(14, "0") '3-Fortegn
            sLine = sLine & " " & StrDup(14, "0") ' 3-beløp

            If bFoundMergeString Then
                sLine = sLine & "D" 'Debet eller Kredit
            Else
                sLine = sLine & "F"    'HB Statkode
            End If

            ' The currency written here is the filled one when a blank currency was set to the
            ' group currency above.
            sLine = sLine & PadRight(oPayment.MON_InvoiceCurrency, 3, " ")

            If oPayment.MON_InvoiceAmount < 0 Then
                sLine = sLine & "-"
            Else
                sLine = sLine & " "
            End If

            ' The foreign-currency pair mirrors the first pair: a group-currency line writes zeros
            ' here, and a foreign line writes its amount twice.
            If bFoundMergeString = True Then
                sLine = sLine & StrDup(14, "0")
            Else
                sLine = sLine & PadLeft(System.Math.Abs(oPayment.MON_InvoiceAmount).ToString, 14, "0")
            End If

            sLine = sLine & " " ' 2-Fortegn = valutafortegn
            If bFoundMergeString = True Then
                sLine = sLine & StrDup(14, "0")
            Else
                sLine = sLine & PadLeft(System.Math.Abs(oPayment.MON_InvoiceAmount).ToString, 14, "0") '2-Beløp = valutaveløp
            End If

            sLine = sLine & " " & StrDup(14, "0") '3-Fortegn
            sLine = sLine & " " & StrDup(14, "0") ' 3-beløp
            ' The fourth sign-and-amount pair is always zero.
            sLine = sLine & " " & StrDup(14, "0") ' 4-Fortegn
            sLine = sLine & " " & StrDup(14, "0") ' 4-beløp

            'BILAGSART
            sLine = sLine & Space(10)

            ' Two more blank groups, of two and three characters, precede the due date.
            sLine = sLine & Space(2)
            sLine = sLine & Space(3)

            'Forfallsdato
            If sAccountSystem = "FileNet" Or sAccountSystem = "P2000" Then
                ' FileNet and P2000 write eight zeros. Other systems write DATE_Value as ddMMyyyy.
                sLine = sLine & StrDup(8, "0")
            Else
                sLine = sLine & Right(oPayment.DATE_Value, 2) & Mid(oPayment.DATE_Value, 5, 2) & Left(oPayment.DATE_Value, 4)
            End If

            'Original fakturanummer
            sLine = sLine & PadRight(oPayment.Invoices.Item(1).InvoiceNo, 25, " ")

            'Info tekst. 
            If sAccountSystem = "FileNet" Or sAccountSystem = "P2000" Then
                ' FileNet and P2000 take the info text from the first invoice's Unique_Id, while
                ' other systems take REF_EndToEnd. A filled value gets "*" in front, keeping the
                ' field at 30 characters.
                If EmptyString(oPayment.Invoices.Item(1).Unique_Id) Then
                    sLine = sLine & Space(30)
                Else
                    sLine = sLine & "*" & PadRight(oPayment.Invoices.Item(1).Unique_Id, 29, " ")
                End If
            Else
                If EmptyString(oPayment.REF_EndToEnd) Then
                    sLine = sLine & Space(30)
                Else
                    sLine = sLine & "*" & PadRight(oPayment.REF_EndToEnd, 29, " ")
                End If
            End If


            If sAccountSystem = "FileNet" Or sAccountSystem = "P2000" Then
                ' The next 30 characters hold REF_EndToEnd for FileNet and P2000, and REF_Bank1
                ' for other systems.
                sLine = sLine & PadRight(oPayment.REF_EndToEnd, 30, " ")
            Else
                sLine = sLine & PadRight(oPayment.REF_Bank1, 30, " ")
            End If

            'kode/kontonr ..."(BONUSLEVERANDØR)
            'P2000 outfield
            If sAccountSystem = "FileNet" Or sAccountSystem = "P2000" Then
                ' E_Account appears here only for FileNet and P2000. Other systems leave 20
                ' blanks.
                sLine = sLine & PadRight(oPayment.E_Account, 20, " ")
            Else
                sLine = sLine & Space(20)
            End If

            'P2000 outfield
            If sAccountSystem = "FileNet" Or sAccountSystem = "P2000" Then
                ' REF_Own is written only for systems other than FileNet and P2000.
                sLine = sLine & Space(25)
            Else
                sLine = sLine & PadRight(oPayment.REF_Own, 25, " ")
            End If

            ' Nine blanks and "/" close the SU record.
            sLine = sLine & Space(9)
            sLine = sLine & "/"

        Else 'SUGL 09 Transaction
            ' Only 09 lines add to the total, with their sign, so the end record covers GL amounts
            ' and not SU amounts.
            dTotalAmount = dTotalAmount + oPayment.MON_InvoiceAmount
            ' Typecode "09" is used for every PayType other than SU.
            sLine = sLine & "09" 'Typecode 09 is GL or HB
            ' Every type other than "SU" lands here; the caller passes only SU and GL.
            If sAccountSystem = "FileNet" Or sAccountSystem = "P2000" Then
                ' As in SU records, FileNet and P2000 always write transaction 00001.
                sLine = sLine & "00001" & Space(17)
            Else
                sLine = sLine & PadLeft(iTransactionNumber.ToString, 5, "0") & Space(17)
            End If

            iEDILineNumGL = iEDILineNumGL + 1
            ' GL lines are numbered separately from SU lines within a voucher, so a voucher with
            ' two SU and two GL lines shows 0000001 and 0000002 in each kind.
            sLine = sLine & PadLeft(iEDILineNumGL.ToString, 7, "0")

            If sAccountSystem = "FileNet" Or sAccountSystem = "P2000" Then
                ' FileNet and P2000 write seven blanks and "0" in place of the voucher number.
                sLine = sLine & Space(7) & "0"
            Else
                sLine = sLine & PadLeft(oPayment.VoucherNo, 8, " ")
            End If

            ' "J" and "00000" precede the 29-character account. After it come "2", the
            ' eight-character suffix, a one-character voucher type and "AA".
            sLine = sLine & "J"
            sLine = sLine & "00000"
            sLine = sLine & PadRight(oPayment.E_Account, 29, " ")
            sLine = sLine & "2"
            sLine = sLine & PadRight(oPayment.E_AccountSuffix, 8, " ")
            sLine = sLine & PadRight(oPayment.VoucherType, 1, " ")
            sLine = sLine & "AA"

            If oPayment.MON_InvoiceAmount < 0 Then
                sLine = sLine & "-"
            Else
                ' As in SU records, a non-negative amount gets a blank sign.
                sLine = sLine & " "
            End If

            ' GL records carry a single 14-digit amount field, always with the absolute value.
            sLine = sLine & PadLeft(System.Math.Abs(oPayment.MON_InvoiceAmount).ToString, 14, "0")
            ' REF_Own in 30 characters, then a blank, twelve blanks and 30 blanks for text.
            sLine = sLine & PadRight(oPayment.REF_Own, 30, " ")
            sLine = sLine & " "
            sLine = sLine & Space(12)
            sLine = sLine & Space(30) 'Text
            sLine = sLine & PadRight(oPayment.REF_EndToEnd, 30, " ")
            sLine = sLine & " "  'Porto
            sLine = sLine & " "  'Mva
            ' e_OrgNo in seven characters fills the object field. 179 blanks and "/" close the
            ' record.
            sLine = sLine & PadRight(oPayment.e_OrgNo, 7, " ")  'Object
            sLine = sLine & Space(179) 'Blank
            sLine = sLine & "/"

        End If

        ' Exported is set here as well as by the caller.
        oPayment.Exported = True


        ' The record is returned to the caller. Writing it to the file is the caller's job.
        WriteValrobexJDE_S12_SUGLRecord = sLine
    End Function

    ''' <summary>
    ''' End record: detail count, type "99", then the count plus 2 for the start and end records,
    ''' then the signed total. Three details give "000003", "99", "000005".
    ''' </summary>
    Private Function WriteBasware_SUGL_EndRecord(ByVal nTransactionNumber As Long, ByVal dTotalAmount As Double) As Object
        Dim sLine As String
        sLine = ""
        sLine = sLine & "0001"
        ' The first count field is the number of detail lines as received.
        sLine = sLine & PadLeft(nTransactionNumber.ToString, 6, "0")
        sLine = sLine & "99"
        ' The parameter is ByVal, so adding 2 here does not change the caller's counter.
        nTransactionNumber = nTransactionNumber + 2
        sLine = sLine & PadLeft(nTransactionNumber.ToString, 6, "0")
        ' The sign is written opposite to the total. A negative total gets "0"; a zero or positive
        ' total gets "-". Each is followed by the absolute value padded to 15 digits.
        If dTotalAmount < 0 Then
            sLine = sLine & "0" & PadLeft(System.Math.Abs(dTotalAmount).ToString, 15, "0")
        Else
            ' A total of 500 gives "-000000000000500", and a total of -12345 gives
            ' "0000000000012345".
            sLine = sLine & "-" & PadLeft(System.Math.Abs(dTotalAmount).ToString, 15, "0")
        End If

        WriteBasware_SUGL_EndRecord = sLine
    End Function

    ''' <summary>
    ''' Writes one fixed-width address record per matching "AB" payment to sFilenameOut with ".S04'"
    ''' appended, overwriting any earlier file of that name.
    ''' </summary>
    Function WriteValrobexJDE_Filenet_Address(ByRef oBabelFiles As BabelFiles, ByRef bMultifiles As Boolean, ByVal sFilenameOut As Object, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean

        Dim sLine As String
        Dim oFile As Scripting.FileSystemObject
        Dim oTsR As Scripting.TextStream

        Dim oMyFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment

        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        ' Starts at 0, so the first address record of the call is numbered 0000001.
        Dim nTransactionNo As Integer

        Try

            oFile = New Scripting.FileSystemObject
            bExportoBatch = False
            'First write to a temp place
            sFilenameOut = sFilenameOut & ".S04'"
            ' Mode 2 overwrites. sFilenameOut is ByVal, so the name with ".S04'" stays local to
            ' this function.
            oTsR = oFile.OpenTextFile(sFilenameOut, 2, True)

            For Each oMyFile In oBabelFiles
                bExportoPayment = False
                For Each oBatch In oMyFile.Batches
                    For Each oPayment In oBatch.Payments()
                        ' The ID and the "AB" type are tested together here. Exported is tested
                        ' next, in all three passes.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.PayType = "AB" Then
                            If oPayment.Exported = False Then
                                If bMultifiles = False Then
                                    bExportoPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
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
                        Exit For
                    End If
                Next oBatch

                If bExportoPayment Then
                    For Each oBatch In oMyFile.Batches
                        bExportoBatch = False
                        For Each oPayment In oBatch.Payments()
                            If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.PayType = "AB" Then
                                If oPayment.Exported = False Then
                                    If bMultifiles = False Then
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

                            For Each oPayment In oBatch.Payments()

                                bExportoPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.PayType = "AB" Then
                                    If oPayment.Exported = False Then
                                        If bMultifiles = False Then
                                            bExportoPayment = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                If oPayment.REF_Own = sOwnRef Then
                                                    bExportoPayment = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                                If bExportoPayment Then

                                    sLine = ""

                                    ' Unique_ERPID 22 uses the "22ML" codes and all other IDs
                                    ' "05ML". The same choice is repeated near the end of the
                                    ' record and must match.
                                    If oPayment.Unique_ERPID = "22" Then
                                        ' Both prefixes have six characters, followed by four
                                        ' blanks, so the record keeps the same layout for both ID
                                        ' kinds.
                                        sLine = sLine & "22ML01" & Space(4)
                                    Else
                                        sLine = sLine & "05ML01" & Space(4)
                                    End If
                                    If oPayment.Unique_ERPID = "22" Then
                                        ' Now() is read for each record, so records of one run can
                                        ' carry different timestamps, unlike
                                        ' WriteValrobexJDE_S12GL.
                                        sLine = sLine & PadLeft("22ML" & Format(Now(), "yyMMddHHmmss"), 15, " ")
                                    Else
                                        sLine = sLine & PadLeft("05ML" & Format(Now(), "yyMMddHHmmss"), 15, " ")
                                    End If

                                    ' The transaction number is fixed at 00001 and followed by 17
                                    ' blanks, as in the FileNet SU records.
                                    sLine = sLine & "00001" & Space(17)
                                    ' Running number across every file and batch of the call,
                                    ' seven digits.
                                    nTransactionNo = nTransactionNo + 1
                                    sLine = sLine & PadLeft(nTransactionNo.ToString, 7, "0")

                                    ' Eight blanks, "00000", "0", two blanks, seven blanks and "0"
                                    ' form fixed fields ahead of the party data.
                                    sLine = sLine & Space(8)

                                    sLine = sLine & "00000"
                                    sLine = sLine & "0"
                                    sLine = sLine & Space(2)

                                    sLine = sLine & Space(7) & "0"

                                    ' Organisation number and account get 20 characters each, and
                                    ' the name gets 40.
                                    sLine = sLine & PadRight(oPayment.e_OrgNo, 20, " ")
                                    sLine = sLine & PadRight(oPayment.E_Account, 20, " ")
                                    sLine = sLine & PadRight(oPayment.E_Name, 40, " ")

                                    ' Twelve and ten blanks, then "Q" followed by two blanks,
                                    ' precede the suffix field.
                                    sLine = sLine & Space(12)
                                    sLine = sLine & Space(10)
                                    sLine = sLine & "Q  "

                                    ' Five blanks keep the width when E_AccountSuffix is empty.
                                    If Not oPayment.E_AccountSuffix = "" Then
                                        sLine = sLine & PadRight(oPayment.E_AccountSuffix, 5, " ")
                                    Else
                                        sLine = sLine & " "
                                        sLine = sLine & " "
                                        sLine = sLine & " "
                                        sLine = sLine & " "
                                        sLine = sLine & " "
                                    End If

                                    ' First character of NOTI_NotificationType, or one blank when
                                    ' it is empty.
                                    sLine = sLine & PadRight(Left(oPayment.NOTI_NotificationType, 1), 1, " ")
                                    ' A blank and six eight-zero fields, then two blank
                                    ' 40-character fields, come before the address lines.
                                    sLine = sLine & " "
                                    sLine = sLine & StrDup(8, "0")
                                    sLine = sLine & StrDup(8, "0")
                                    sLine = sLine & StrDup(8, "0")
                                    sLine = sLine & StrDup(8, "0")
                                    sLine = sLine & StrDup(8, "0")
                                    sLine = sLine & StrDup(8, "0")
                                    sLine = sLine & Space(40)
                                    sLine = sLine & Space(40)

                                    ' For ID 22, an empty E_Adr1 moves E_Adr2 up into the first
                                    ' address field and leaves the second blank. Other IDs write
                                    ' both fields as they are.
                                    If oPayment.Unique_ERPID = "22" Then
                                        If Not EmptyString(oPayment.E_Adr1) Then
                                            sLine = sLine & PadRight(oPayment.E_Adr1, 40, " ")
                                        Else
                                            sLine = sLine & PadRight(oPayment.E_Adr2, 40, " ")
                                        End If
                                    Else
                                        sLine = sLine & PadRight(oPayment.E_Adr1, 40, " ")
                                    End If

                                    If oPayment.Unique_ERPID = "22" Then
                                        If Not EmptyString(oPayment.E_Adr1) Then
                                            sLine = sLine & PadRight(oPayment.E_Adr2, 40, " ")
                                        Else
                                            sLine = sLine & Space(40)
                                        End If
                                    Else
                                        sLine = sLine & PadRight(oPayment.E_Adr2, 40, " ")
                                    End If

                                    ' E_Adr3 is written as it stands for every ID, followed by a
                                    ' blank 40-character field.
                                    sLine = sLine & PadRight(oPayment.E_Adr3, 40, " ")

                                    sLine = sLine & Space(40)
                                    ' Zip in 12 characters and city in 25, then a series of blank
                                    ' fields whose widths must stay as they are.
                                    sLine = sLine & PadRight(oPayment.E_Zip, 12, " ")
                                    sLine = sLine & PadRight(oPayment.E_City, 25, " ")
                                    sLine = sLine & Space(3)
                                    sLine = sLine & Space(3)
                                    sLine = sLine & Space(25)
                                    sLine = sLine & Space(5)
                                    sLine = sLine & Space(15)
                                    sLine = sLine & Space(1)
                                    sLine = sLine & Space(1)
                                    sLine = sLine & Space(3)
                                    sLine = sLine & Space(3)

                                    If oPayment.Unique_ERPID = "22" Then
                                        sLine = sLine & "22ML01" & Space(4)
                                    Else
                                        sLine = sLine & "05ML01" & Space(4)
                                    End If

                                    ' Ten blanks and two six-zero fields end the record, with no
                                    ' terminating character.
                                    sLine = sLine & Space(10)
                                    sLine = sLine & StrDup(6, "0")
                                    sLine = sLine & StrDup(6, "0")
                                    ' A payment is marked Exported only after its record has been
                                    ' written.
                                    oTsR.WriteLine(sLine)
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oMyFile

        Catch e As System.Exception

            ' The exception is passed on as PaymentException.
            Throw New Payment.PaymentException("Function: WriteValrobexJDE_Filenet_Address" & vbNewLine & e.Message, e, oPayment, "", sFilenameOut)

        Finally
            If Not oTsR Is Nothing Then
                oTsR.Close()
                oTsR = Nothing
            End If
            If Not oFile Is Nothing Then
                oFile = Nothing
            End If
        End Try

        ' Reached only when no exception escaped. Any failure reaches the caller as a
        ' PaymentException.
        WriteValrobexJDE_Filenet_Address = True


    End Function

    ''' <summary>
    ''' Appends semicolon-separated lines, one per invoice, for payments of the given format that
    ''' are not yet Exported. When the first BabelFile is a GL02b_Input import, a pre-pass first
    ''' assigns supplier numbers, sorts the payments and folds runs of account-2756800 payments into
    ''' one payment carrying their sum. The function changes payments as it goes: amounts,
    ''' e_Social_Security_Number, MergeCriteria, MergeThis, Exported and the payment order all
    ''' change.
    ''' </summary>
    Function WriteValrobexJDE_GL02b(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean

        Dim oFile As Scripting.FileSystemObject
        Dim oTsR As Scripting.TextStream
        Dim oMyFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        ' Holds an amount as text while its two decimals are inserted.
        Dim sXTMP As String
        Dim sLine As String
        Dim bExportoBatch As Boolean
        Dim bExportoPayment As Boolean
        Dim bx As Boolean
        Dim sLastMON_InvoiceCurrency As String
        Dim iOppdragsnrCounter As Integer
        ' Has two roles: the upper bound of the array in the pre-pass, then the supplier number of
        ' the current key in the export loop.
        Dim nOppdragsnr19_26 As Integer
        Dim sDatelessDate As String
        ' Starting point of the export numbering. It is 0 unless an F2100 SE/DK file sets one of
        ' the two start values.
        Dim lSupplierNo As Long
        Dim sLastI_Client As String
        Dim sSupplierNo As String 'Local variable for storing the supplierno
        ' Shared by the pre-pass and the export loop, and never cleared between them. Export keys
        ' are therefore searched among the pre-pass entries too.
        Dim aMergeStringArray() As String
        Dim sLocalKontonummer As String
        Dim iMergeStringCount As Integer
        Dim nElementNo As Long
        ' Key of the previous written line. A line with the same key reuses the current number
        ' without searching.
        Dim sLastMergeString As String 'Content of the last line, the mergestring
        ' True when the pre-pass key already exists under the other flag. In that case the
        ' supplier counter is not advanced.
        Dim MergeFirstPayment As Boolean
        ' Pre-pass supplier counter. It starts at 0 and moves only when a wholly new key appears.
        Dim lFindSupplierNo As Long
        Dim nTotalAmount As Double
        ' Position, within the current batch, of the last payment of the open run. 0 means no run
        ' is open.
        Dim lTransNo As Long
        ' MergeCriteria of the open run. A MergeThis payment with different criteria closes that
        ' run.
        Dim lastMergeReferanse As String
        Dim sInvoiceDate As String

        ' sDatelessDate, set below, keeps only the last digit of hour, minute and second: 14:37:09
        ' gives "479". It is fixed once per call and becomes part of every document number the
        ' export loop builds.
        Try

            ' Get the date and artificially make it without datesymbols
            sDatelessDate = Right(Hour(Now()), 1) & Right(Minute(Now()), 1) & Right(Second(Now()), 1)

            oFile = New Scripting.FileSystemObject
            ' Mode 8 appends and creates the file if it is missing, so lines from earlier calls
            ' stay in place.
            oTsR = oFile.OpenTextFile(sFilenameOut, 8, True)

            ' The merge pre-pass runs only when the first BabelFile was imported as
            ' ValrobexJDE_GL02b_Input. That first file's format decides, and the pass then walks
            ' every file in the collection.
            If oBabelFiles.Item(1).ImportFormat = BabelFiles.FileType.ValrobexJDE_GL02b_Input Then
                For Each oMyFile In oBabelFiles
                    For Each oBatch In oMyFile.Batches
                        ' The pre-pass handles every payment of the file, whatever its format ID
                        ' or Exported state.
                        For Each oPayment In oBatch.Payments
                            ' Pre-pass key: client, first character of VoucherNo, and payment
                            ' date. Entries are key;supplier number;flag. Flag "True" marks a
                            ' payment to account 2756800 and "False" any other account, so both
                            ' kinds can hold separate entries under one key.
                            sLocalKontonummer = oPayment.I_Client & ";" & Left(oPayment.VoucherNo, 1) & ";" & oPayment.DATE_Payment
                            bx = False
                            ' The array is Nothing only for the first payment of the call, which
                            ' takes the Else branch below.
                            If Not aMergeStringArray Is Nothing Then

                                For iMergeStringCount = 0 To aMergeStringArray.GetLength(0) - 1
                                    ' A 2756800 payment reuses only a "True" entry of its key and
                                    ' copies that entry's supplier number into
                                    ' e_Social_Security_Number. Other payments look only for a
                                    ' "False" entry and copy nothing here.
                                    If oPayment.E_Account = "2756800" Then
                                        ' The key is compared over the first three stored fields
                                        ' only. A supplier number of 40900003 stored in field 4
                                        ' therefore does not disturb the match.
                                        If xDelim(aMergeStringArray(iMergeStringCount), ";", 1, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 2, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 3, "", "", "") = sLocalKontonummer Then
                                            If xDelim(aMergeStringArray(iMergeStringCount), ";", 5, "", "", "") = "True" Then
                                                bx = True
                                                ' The reused number is written to the payment at
                                                ' once. The second pass below writes it again,
                                                ' together with MergeCriteria.
                                                oPayment.e_Social_Security_Number = xDelim(aMergeStringArray(iMergeStringCount), ";", 4, "", "", "")
                                                Exit For
                                            End If
                                        End If
                                    Else
                                        ' A non-2756800 payment that finds a "False" entry of its
                                        ' key keeps its current e_Social_Security_Number during
                                        ' this pass.
                                        If xDelim(aMergeStringArray(iMergeStringCount), ";", 1, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 2, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 3, "", "", "") = sLocalKontonummer Then
                                            If xDelim(aMergeStringArray(iMergeStringCount), ";", 5, "", "", "") = "False" Then
                                                bx = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next iMergeStringCount
                                ' No entry with the wanted flag exists. If the key exists under
                                ' the other flag, the counter is not advanced and the new entry
                                ' gets the latest number handed out; a wholly new key advances it.
                                If Not bx Then
                                    MergeFirstPayment = False
                                    For iMergeStringCount = 0 To aMergeStringArray.GetLength(0) - 1
                                        ' Checks whether the key exists under either flag, to
                                        ' decide whether the supplier counter moves.
                                        If xDelim(aMergeStringArray(iMergeStringCount), ";", 1, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 2, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 3, "", "", "") = sLocalKontonummer Then
                                            MergeFirstPayment = True
                                            Exit For
                                        End If
                                    Next iMergeStringCount

                                    nOppdragsnr19_26 = nOppdragsnr19_26 + 1
                                    ' Trace: K (False) gets 40900000 and L (False) gets 40900001.
                                    ' A 2756800 payment with key K then finds K only under False,
                                    ' so the counter stays at 1 and its new True entry gets
                                    ' 40900001.
                                    If Not MergeFirstPayment Then lFindSupplierNo = lFindSupplierNo + 1
                                    ' Supplier numbers are "409" plus the counter padded to five
                                    ' digits: counter 12 gives "40900012". The first payment of
                                    ' the pass uses the start value 0, giving "40900000".
                                    sSupplierNo = "409" & PadLeft(CStr(lFindSupplierNo), 5, "0")

                                    ' In this pass nOppdragsnr19_26 is the array's upper bound.
                                    ' The export loop below reuses both this variable and the
                                    ' array for its own numbering.
                                    ReDim Preserve aMergeStringArray(nOppdragsnr19_26)

                                    ' Only a 2756800 payment has the new number written into
                                    ' e_Social_Security_Number here. Others receive theirs in the
                                    ' second pass.
                                    If oPayment.E_Account = "2756800" Then
                                        aMergeStringArray(nOppdragsnr19_26) = sLocalKontonummer & ";" & sSupplierNo & ";" & "True"
                                        oPayment.e_Social_Security_Number = sSupplierNo
                                    Else
                                        aMergeStringArray(nOppdragsnr19_26) = sLocalKontonummer & ";" & sSupplierNo & ";" & "False"
                                    End If


                                End If
                            Else
                                ' First payment of the pass. Unlike later new entries, a
                                ' non-2756800 payment here also gets VoucherNo as its
                                ' e_Social_Security_Number.
                                ReDim aMergeStringArray(0)
                                ' The first entry is stored at index 0, and the counter stays 0,
                                ' so the next new key gets 40900001.
                                nOppdragsnr19_26 = 0
                                sSupplierNo = "409" & PadLeft(CStr(lFindSupplierNo), 5, "0")

                                If oPayment.E_Account = "2756800" Then
                                    aMergeStringArray(nOppdragsnr19_26) = sLocalKontonummer & ";" & sSupplierNo & ";" & "True"
                                    oPayment.e_Social_Security_Number = sSupplierNo
                                Else
                                    aMergeStringArray(nOppdragsnr19_26) = sLocalKontonummer & ";" & sSupplierNo & ";" & "False"
                                    oPayment.e_Social_Security_Number = oPayment.VoucherNo
                                End If

                            End If
                        Next oPayment
                    Next oBatch

                    ' Second pass over the same file. Each payment is matched against the finished
                    ' array to set MergeCriteria and MergeThis, which the sort and summing below
                    ' depend on.
                    For Each oBatch In oMyFile.Batches
                        ' The second pass sees entries left by earlier files as well, but keys
                        ' contain client and payment date, so those entries match only payments
                        ' that share both values.
                        For Each oPayment In oBatch.Payments
                            sLocalKontonummer = oPayment.I_Client & ";" & Left(oPayment.VoucherNo, 1) & ";" & oPayment.DATE_Payment

                            For iMergeStringCount = 0 To aMergeStringArray.GetLength(0) - 1
                                ' The search does not stop on a flag mismatch. If key K has a
                                ' "False" entry at index 0 and a "True" entry at index 1, a
                                ' 2756800 payment first gets MergeThis False and then True at
                                ' index 1.
                                If xDelim(aMergeStringArray(iMergeStringCount), ";", 1, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 2, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 3, "", "", "") = sLocalKontonummer Then
                                    ' Only 2756800 payments with a "True" entry get MergeThis =
                                    ' True, with their supplier number as MergeCriteria. Only they
                                    ' are summed later; all others stay single lines.
                                    If oPayment.E_Account = "2756800" Then
                                        If xDelim(aMergeStringArray(iMergeStringCount), ";", 5, "", "", "") = "True" Then
                                            bx = True
                                            oPayment.MergeCriteria = xDelim(aMergeStringArray(iMergeStringCount), ";", 4, "", "", "")
                                            oPayment.e_Social_Security_Number = xDelim(aMergeStringArray(iMergeStringCount), ";", 4, "", "", "")
                                            oPayment.MergeThis = True
                                            Exit For
                                        End If
                                        ' Set when the matching entry has the wrong flag, and
                                        ' overwritten if a later entry of the same key has the
                                        ' right one.
                                        oPayment.MergeThis = False
                                    Else
                                        ' For other accounts, the old e_Social_Security_Number
                                        ' becomes MergeCriteria before it is replaced by the
                                        ' entry's supplier number, so the sort key keeps the
                                        ' earlier value.
                                        If xDelim(aMergeStringArray(iMergeStringCount), ";", 5, "", "", "") = "False" Then
                                            bx = True
                                            ' The old value, possibly the VoucherNo from the
                                            ' first-payment branch, becomes the sort key before
                                            ' the supplier number replaces it.
                                            oPayment.MergeCriteria = oPayment.e_Social_Security_Number
                                            oPayment.e_Social_Security_Number = xDelim(aMergeStringArray(iMergeStringCount), ";", 4, "", "", "")
                                            oPayment.MergeThis = False
                                            Exit For
                                        End If
                                        oPayment.MergeThis = False
                                    End If
                                End If
                            Next iMergeStringCount
                        Next oPayment
                    Next oBatch
                    ' Sorting by MergeCriteria, descending, puts payments with the same criteria
                    ' next to each other in each batch. The summing loop below merges only
                    ' neighbours, so the sort must run first.
                    oMyFile.SortCriteria1 = "MERGECRITERIA"
                    oMyFile.SortDescending1 = True
                    ' The sort has to come before the summing loop, which relies on equal
                    ' MergeCriteria sitting next to each other.
                    oMyFile.SortPayment(False)
                    nTotalAmount = 0
                    lTransNo = 0
                    ' lastMergeReferanse is reset per file, not per batch. Because lTransNo is 0
                    ' at the start of each batch, the first MergeThis payment of a batch never
                    ' closes a run.
                    lastMergeReferanse = ""
                    For Each oBatch In oMyFile.Batches
                        nTotalAmount = 0
                        lTransNo = 0
                        ' Each run of MergeThis payments with the same MergeCriteria collapses
                        ' into the last payment of the run. Every member is marked Exported and
                        ' added to the running total. When the criteria change, the total goes
                        ' onto the previous run's last payment, which is then set back to Exported
                        ' = False. Example: three neighbours of 100, 250 and -50 leave the third
                        ' carrying 200 and the first two skipped by the export loop.
                        For Each oPayment In oBatch.Payments
                            ' Payments without MergeThis are left alone and do not end a run, so
                            ' two MergeThis neighbours with the same criteria still combine when
                            ' other payments lie between them.
                            If oPayment.MergeThis = True Then
                                ' The criteria have changed, so the previous run is closed: its
                                ' last payment gets the total and is released for export.
                                If lTransNo > 0 And lastMergeReferanse <> oPayment.MergeCriteria Then
                                    ' Four fields get the total: invoice and transferred amount,
                                    ' on the payment and on its first invoice. Later readers of
                                    ' any of them then see the merged sum.
                                    oBatch.Payments(lTransNo).MON_InvoiceAmount = nTotalAmount
                                    ' The transferred amounts are set to the same sum, so both the
                                    ' invoice and the transferred view show the merged total.
                                    oBatch.Payments(lTransNo).MON_TransferredAmount = nTotalAmount
                                    oBatch.Payments(lTransNo).Invoices(1).MON_InvoiceAmount = nTotalAmount
                                    oBatch.Payments(lTransNo).Invoices(1).MON_TransferredAmount = nTotalAmount
                                    nTotalAmount = 0
                                    ' Releasing the last member lets the export loop write it. Its
                                    ' run partners stay Exported and are skipped.
                                    oBatch.Payments(lTransNo).Exported = False
                                    lTransNo = oPayment.Index
                                End If

                                ' lTransNo takes oPayment.Index and is then used as a position in
                                ' oBatch.Payments. The merge therefore relies on Index matching
                                ' the payment's place in its batch after SortPayment.
                                lTransNo = oPayment.Index
                                oPayment.Exported = True
                                ' The running total adds each member's imported amount before any
                                ' member is overwritten.
                                nTotalAmount = nTotalAmount + oPayment.MON_InvoiceAmount
                                lastMergeReferanse = oPayment.MergeCriteria
                            End If
                        Next
                        ' Closes the run still open at the end of the batch. The Count check keeps
                        ' Payments(lTransNo) inside the collection.
                        If oBatch.Payments.Count >= lTransNo And lTransNo > 0 Then
                            ' The last run of a batch is closed here, because no criteria change
                            ' follows it inside the loop.
                            oBatch.Payments(lTransNo).MON_InvoiceAmount = nTotalAmount
                            oBatch.Payments(lTransNo).MON_TransferredAmount = nTotalAmount
                            oBatch.Payments(lTransNo).Invoices(1).MON_InvoiceAmount = nTotalAmount
                            oBatch.Payments(lTransNo).Invoices(1).MON_TransferredAmount = nTotalAmount
                            oBatch.Payments(lTransNo).Exported = False
                        End If
                        nTotalAmount = 0

                        ' Batch and file totals are zeroed and summed again, because the merged
                        ' payments now carry amounts that differ from what was imported.
                        oBatch.MON_InvoiceAmount = 0
                        oBatch.MON_TransferredAmount = 0
                        ' The batch totals are rebuilt from the payments, now holding the merged
                        ' amounts, and the file totals are then rebuilt the same way.
                        oBatch.AddInvoiceAmountOnBatch()
                        oBatch.AddTransferredAmountOnBatch()
                    Next
                    oMyFile.MON_InvoiceAmount = 0
                    oMyFile.AddInvoiceAmountOnBabelFile()
                    oMyFile.MON_TransferredAmount = 0
                    oMyFile.AddTransferredAmountOnBabelFile()
                Next oMyFile
            End If


            For Each oMyFile In oBabelFiles
                ' lSupplierNo is set only while it is still 0. The first F2100 SE/DK file
                ' therefore decides between 47210000 and 50210000 for all that follow; other
                ' formats start at 0.
                If lSupplierNo = 0 Then
                    ' Files of the other formats leave lSupplierNo untouched here.
                    If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_F2100_SE_DK_GL02b Then
                        If oMyFile.Cargo.Temp = "47" Then
                            ' Trace: if a non-F2100 file first hands out numbers 1 and 2,
                            ' lSupplierNo is no longer 0, so a later F2100 SE/DK file continues at
                            ' 3 rather than 47210001.
                            lSupplierNo = 47210000
                        Else
                            lSupplierNo = 50210000
                        End If
                    End If
                End If
                ' Reset per file. Unlike the other writers, this first pass uses bExportoBatch,
                ' and the second pass uses bExportoPayment.
                bExportoBatch = False
                For Each oBatch In oMyFile.Batches
                    For Each oPayment In oBatch.Payments()
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            ' Any PayType with the right format ID qualifies here. Exported is
                            ' checked only in the last pass, so a file whose matching payments are
                            ' all exported is entered but writes nothing.
                            If bMultiFiles = False Then
                                bExportoBatch = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportoBatch = True
                                    End If
                                End If
                            End If
                        End If
                        If bExportoBatch Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoBatch Then
                        Exit For
                    End If
                Next oBatch

                If bExportoBatch Then
                    For Each oBatch In oMyFile.Batches
                        ' Reset per batch. The pass stops at the first payment with the right
                        ' format ID, whatever its Exported state.
                        bExportoPayment = False
                        For Each oPayment In oBatch.Payments()
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bExportoPayment = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoPayment = True
                                        End If
                                    End If
                                End If
                            End If
                            If bExportoPayment Then
                                Exit For
                            End If
                        Next oPayment

                        If bExportoPayment Then
                            For Each oPayment In oBatch.Payments()
                                ' Reset per payment. It is reused below for the key search, which
                                ' does not affect this decision because the test comes first.
                                bx = False

                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bx = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bx = True
                                            End If
                                        End If
                                    End If
                                    ' Already exported payments are skipped. This is how the
                                    ' members of a merged run are left out and only the run's last
                                    ' payment, carrying the total, is written.
                                    If oPayment.Exported Then
                                        bx = False
                                    End If
                                End If

                                If bx = True Then

                                    ' One line is written per invoice. Apart from the Evtetro
                                    ' invoice number and date, its fields come from the payment.
                                    For Each oInvoice In oPayment.Invoices


                                        ' GL02b_Input payments skip this lookup because their
                                        ' numbers came from the pre-pass. nOppdragsnr19_26 then
                                        ' keeps whatever value it last had.
                                        If Not (oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GL02b_Input) Then

                                            ' Evtetro files are treated different in this register
                                            If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_DK Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NO _
                                            Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NO_A Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_SE Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_SE_A _
                                            Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NL Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_FI Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFIKC5 Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaOCRBBS Then
                                                ' For Evtetro formats, the key ends in "; " instead
                                                ' of the invoice number.
                                                sLocalKontonummer = oPayment.I_Client & ";" & oPayment.DATE_Payment & ";" & oPayment.MON_InvoiceCurrency & "; "
                                            Else
                                                ' The key uses the first invoice, not the current
                                                ' one, so every invoice line of a payment gets the
                                                ' same supplier number.
                                                sLocalKontonummer = oPayment.I_Client & ";" & oPayment.DATE_Payment & ";" & oPayment.MON_InvoiceCurrency & ";" & Trim(oPayment.Invoices.Item(1).InvoiceNo)
                                            End If

                                            ' The array is searched only when the key differs from
                                            ' the previous line's key. Lines with the same key
                                            ' keep the current number.
                                            If sLocalKontonummer <> sLastMergeString Then
                                                'Find the correct SupplierNo
                                                bx = False

                                                ' In a call with a GL02b_Input first file, the array
                                                ' already holds pre-pass entries at this point. New
                                                ' keys are added after them.
                                                If Not aMergeStringArray Is Nothing Then
                                                    For iMergeStringCount = 0 To aMergeStringArray.GetLength(0) - 1
                                                        If xDelim(aMergeStringArray(iMergeStringCount), ";", 1, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 2, "", "", "") & ";" & xDelim(aMergeStringArray(iMergeStringCount), ";", 3, "", "", "") & ";" & Trim(xDelim(aMergeStringArray(iMergeStringCount), ";", 4, "", "", "")) = sLocalKontonummer Then
                                                            ' Val reads the stored number back from field 5.
                                                            ' Field 6 holds the count that is stored with each
                                                            ' new entry.
                                                            nOppdragsnr19_26 = Val(xDelim(aMergeStringArray(iMergeStringCount), ";", 5, "", "", ""))
                                                            iOppdragsnrCounter = Val(xDelim(aMergeStringArray(iMergeStringCount), ";", 6, "", "", ""))
                                                            nElementNo = iMergeStringCount
                                                            bx = True
                                                            Exit For
                                                        End If
                                                    Next iMergeStringCount
                                                End If
                                                If Not bx Then
                                                    If aMergeStringArray Is Nothing Then
                                                        ReDim Preserve aMergeStringArray(0)
                                                    Else
                                                        ' ReDim Preserve to the current length adds one slot
                                                        ' at the end, as in WriteValrobexJDE_S12GL.
                                                        ReDim Preserve aMergeStringArray(aMergeStringArray.GetLength(0))
                                                    End If
                                                    ' A new key continues from lSupplierNo, so the first
                                                    ' key gets 1 (or 47210001 / 50210001 for F2100 SE/DK
                                                    ' files). A key seen before gets its stored number
                                                    ' back.
                                                    nOppdragsnr19_26 = lSupplierNo + 1
                                                    ' Only new keys move lSupplierNo, so keys that
                                                    ' repeat keep their first number for the rest of the
                                                    ' call.
                                                    lSupplierNo = nOppdragsnr19_26

                                                    ' The entry is the key, the number as written by Str
                                                    ' with its leading blank, and a count of 0.
                                                    aMergeStringArray(aMergeStringArray.GetLength(0) - 1) = sLocalKontonummer & ";" & Str(nOppdragsnr19_26) & ";" & "0"
                                                    nElementNo = aMergeStringArray.GetLength(0) - 1
                                                    iOppdragsnrCounter = 0
                                                    sLastMON_InvoiceCurrency = oPayment.MON_InvoiceCurrency
                                                    sLastI_Client = oPayment.I_Client
                                                Else
                                                    bx = True
                                                End If
                                            End If
                                        End If

                                        ' Each line starts with two empty fields. Every branch
                                        ' below adds the same number of separators so later
                                        ' columns stay aligned.
                                        sLine = ";;"
                                        ' Every line starts ";;" and then the company field, so
                                        ' the company is always the third field.
                                        If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_F2100_SE_DK_GL02b Then
                                            ' Client "47" selects one fixed company code and every
                                            ' other client the other. The client value itself is
                                            ' not written for this format.
                                            If oPayment.I_Client = "47" Then
                                                ' Client "47" gets one company code and all other
                                                ' clients get the second code, regardless of
                                                ' currency.
                                                sLine = sLine & "24718;"
                                            Else
                                                sLine = sLine & "24721;"
                                            End If
                                        Else
                                            ' Formats other than F2100 SE/DK write I_Client as it
                                            ' stands.
                                            sLine = sLine & oPayment.I_Client & ";"
                                        End If

                                        ' Aditro and GL02b_Input take the code from ExtraD2. The
                                        ' named formats are tested before the numeric range, so
                                        ' they keep their own codes.
                                        If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_Aditro Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GL02b_Input Then
                                            sLine = sLine & oPayment.ExtraD2
                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_IDIT Then
                                            sLine = sLine & "UL"
                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_INPAS Then
                                            sLine = sLine & "US"
                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_NICE Then
                                            sLine = sLine & "UT"
                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_TIA Then
                                            sLine = sLine & "UP"
                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_PenSam Then
                                            sLine = sLine & "UB"
                                        ElseIf oMyFile.ImportFormat >= 1838 And oMyFile.ImportFormat <= 1849 Then
                                            sLine = sLine & "UV"
                                        Else
                                            ' Only formats not matched above fall back to the
                                            ' Unique_ERPID table. Unknown IDs give two blanks.
                                            Select Case oPayment.Unique_ERPID
                                                Case "12"
                                                    sLine = sLine & "UX"
                                                Case "20", "24", "32"
                                                    sLine = sLine & "UI"
                                                Case "21"
                                                    sLine = sLine & "UY"
                                                Case "22"
                                                    sLine = sLine & "UO"
                                                Case "23"
                                                    sLine = sLine & "UJ"
                                                Case "42"
                                                    sLine = sLine & "U7"
                                                Case "43"
                                                    sLine = sLine & "U8"
                                                Case "70", "72"
                                                    sLine = sLine & "UK"
                                                Case "74"
                                                    sLine = sLine & "UF"
                                                Case "77"
                                                    sLine = sLine & "U6"
                                                Case "84"
                                                    sLine = sLine & "UE"
                                                Case "85"
                                                    sLine = sLine & "UW"
                                                Case "88"
                                                    sLine = sLine & "UH"
                                                Case "97"
                                                    sLine = sLine & "UU"
                                                Case Else
                                                    sLine = sLine & "  "
                                            End Select
                                        End If

                                        ' The code field is closed here, so a missing code leaves
                                        ' an empty field instead of a shifted line.
                                        sLine = sLine & ";"
                                        ' The key is remembered after every line, including
                                        ' GL02b_Input lines, whose key is left over from the
                                        ' pre-pass.
                                        sLastMergeString = sLocalKontonummer

                                        ' The document number is chosen by import format. Each
                                        ' branch ends with ";" so the fields after it line up.
                                        If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_F2100_SE_DK_GL02b Then

                                            ' F2100 SE/DK files use sDatelessDate plus the last
                                            ' five digits of a counter that started at 47210000 or
                                            ' 50210000. 47210001 with "479" gives "47910001".
                                            sLine = sLine & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 5), 5, "0") & ";"

                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_Aditro Then
                                            If oPayment.ExtraD2 = "UR" Then
                                                ' Other formats keep only the last three digits of
                                                ' the counter, after a two-digit prefix per source:
                                                ' counter 12 gives "40" & "479" & "012". A counter
                                                ' of 1012 writes the same "012" as 12.
                                                sLine = sLine & "44" & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"
                                            Else
                                                sLine = sLine & "40" & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"
                                            End If
                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_IDIT Then
                                            sLine = sLine & "11" & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"

                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_INPAS Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_NICE Then
                                            sLine = sLine & "41" & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"
                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_TIA Then
                                            sLine = sLine & "42" & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"
                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GL02b_Input And oPayment.ExtraD2 = "UA" Then

                                            ' GL02b_Input lines with ExtraD2 "UA" write
                                            ' e_Social_Security_Number, first filled from
                                            ' VoucherNo if it is empty. Other GL02b_Input lines
                                            ' fall through to the Else branch.
                                            If EmptyString(oPayment.e_Social_Security_Number) Then
                                                oPayment.e_Social_Security_Number = oPayment.VoucherNo
                                            End If
                                            sLine = sLine & oPayment.e_Social_Security_Number & ";"

                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_PenSam Then

                                            sLine = sLine & "43" & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"

                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_DK Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NO _
                                        Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NO_A Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_SE Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_SE_A _
                                        Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NL Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_FI Then
                                            sLine = sLine & "44" & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"

                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaNets_DK Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaNets_NO Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaNets_SE Then
                                            sLine = sLine & "45" & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"

                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFIKC5 Then
                                            sLine = sLine & "46" & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"
                                        ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaOCRBBS Then
                                            sLine = sLine & "48" & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"

                                        Else
                                            ' Formats not listed above use Unique_ERPID as the
                                            ' prefix. ID "20", "479" and counter 5 give
                                            ' "20479005".
                                            sLine = sLine & oPayment.Unique_ERPID & sDatelessDate & PadLeft(Right(nOppdragsnr19_26.ToString, 3), 3, "0") & ";"
                                        End If

                                        ' Salgsperson
                                        sLine = sLine & ";" & ";"
                                        ' After two empty fields, DATE_Payment is written
                                        ' unchanged, then E_Account, E_AccountPrefix and ExtraD1.
                                        sLine = sLine & oPayment.DATE_Payment & ";"

                                        sLine = sLine & oPayment.E_Account & ";"
                                        sLine = sLine & oPayment.E_AccountPrefix & ";"
                                        sLine = sLine & oPayment.ExtraD1 & ";"

                                        ' Both branches add 13 separators: 9, then one after
                                        ' ExtraD2, two for name and ID, and one after the invoice
                                        ' number, matching StrDup(13).
                                        If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_DK Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NO _
                                        Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NO_A Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_SE Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_SE_A Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_FI _
                                        Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NL Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaNets_DK Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaNets_NO Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaNets_SE _
                                        Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFIKC5 Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaOCRBBS Then
                                            ' Evtetro import
                                            sLine = sLine & StrDup(9, ";")
                                            ' Evtetro lines write ExtraD2 and the current
                                            ' invoice's number, not the first invoice's, so each
                                            ' invoice line of a payment carries its own number.
                                            sLine = sLine & oPayment.ExtraD2 & ";"
                                            sLine = sLine & ";;" 'Customers name and ID
                                            sLine = sLine & oInvoice.InvoiceNo & ";"
                                        Else
                                            sLine = sLine & StrDup(13, ";")
                                        End If
                                        'UnitCode
                                        sLine = sLine & Trim(oPayment.REF_EndToEnd) & ";"

                                        'Bestillingsnummer
                                        If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_DK Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NO _
                                            Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NO_A Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_SE Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_SE_A Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_NL _
                                            Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFaktura_FI Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaFIKC5 Or oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_GoudaOCRBBS Then

                                            ' Only Evtetro invoice formats fill this field, with
                                            ' the invoice date through DateToString. An empty date
                                            ' leaves the field empty.
                                            sInvoiceDate = oInvoice.InvoiceDate
                                            ' The invoice date is converted only when it is
                                            ' non-empty. The field closes with ";" either way.
                                            If EmptyString(sInvoiceDate) = False Then
                                                sLine = sLine & DateToString(sInvoiceDate) & ";"
                                            Else
                                                sLine = sLine & ";"
                                            End If
                                        Else
                                            sLine = sLine & ";"
                                        End If

                                        'Initalener
                                        sLine = sLine & ";"
                                        ' Document Type for Vare
                                        sLine = sLine & ";"
                                        ' Two empty fields, REF_Bank1 trimmed, and one more empty
                                        ' field precede the currency.
                                        sLine = sLine & Trim(oPayment.REF_Bank1) & ";"

                                        sLine = sLine & ";"

                                        'Valutakode
                                        sLine = sLine & oPayment.MON_InvoiceCurrency & ";"

                                        ' Amounts are read as hundredths. Strings shorter than
                                        ' four characters are padded to three digits after the
                                        ' sign, so there are always two decimals: 5 gives "0.05",
                                        ' -12 gives "-0.12", 12345 gives "123.45". A result ending
                                        ' in "00" drops the decimals, so 12300 gives "123".
                                        If oPayment.PayType = "I" Then
                                            ' PayType "I" fills the first amount field, and D or
                                            ' F2100 fill the second. Any other PayType leaves both
                                            ' empty, so a line carries at most one amount.
                                            sXTMP = oPayment.MON_InvoiceAmount.ToString
                                            If Len(sXTMP) < 4 Then
                                                If sXTMP.IndexOf("-") > -1 Then
                                                    sXTMP = "-" & PadLeft(Mid(sXTMP, 2), 3, "0")
                                                Else
                                                    sXTMP = PadLeft(sXTMP, 3, "0")
                                                End If
                                            End If
                                            ' A zero amount gives "000" after padding, and
                                            ' dropping "00" leaves "0". An amount of -100 gives
                                            ' "-1".
                                            If Right(sXTMP, 2) = "00" Then
                                                sLine = sLine & Left(sXTMP, Len(sXTMP) - 2)
                                            Else
                                                sLine = sLine & Left(sXTMP, Len(sXTMP) - 2) & "." & Right(sXTMP, 2)
                                            End If
                                        End If

                                        sLine = sLine & ";"

                                        'Sales tax amount, only for payment type F2100 and D (not I)
                                        If oPayment.PayType = "D" Or oPayment.PayType = "F2100" Then
                                            ' This uses the same formatting as above: -5 becomes
                                            ' "-005" and is written as "-0.05".
                                            sXTMP = oPayment.MON_InvoiceAmount.ToString
                                            If Len(sXTMP) < 4 Then
                                                If sXTMP.IndexOf("-") > -1 Then
                                                    sXTMP = "-" & PadLeft(Mid(sXTMP, 2), 3, "0")
                                                Else
                                                    sXTMP = PadLeft(sXTMP, 3, "0")
                                                End If
                                            End If
                                            If Right(sXTMP, 2) = "00" Then
                                                sLine = sLine & Left(sXTMP, Len(sXTMP) - 2)
                                            Else
                                                sLine = sLine & Left(sXTMP, Len(sXTMP) - 2) & "." & Right(sXTMP, 2)
                                            End If
                                        End If

                                        sLine = sLine & ";"
                                        ' A fixed run of separators and the detail-status fields
                                        ' follow, and "x" ends every line.
                                        sLine = sLine & StrDup(23, ";")
                                        sLine = sLine & ";" '.NOFREETEXTLINES = 0
                                        sLine = sLine & ";;;" 'Detaljstatus
                                        sLine = sLine & "x"

                                        oTsR.WriteLine(sLine)
                                        ' Set once per invoice line. A payment with several
                                        ' invoices is marked after its first line is written,
                                        ' while its remaining invoice lines are still written in
                                        ' the same loop.
                                        oPayment.Exported = True
                                    Next oInvoice
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oMyFile

        Catch e As System.Exception

            ' Errors are passed on as PaymentException, naming this function and the payment being
            ' processed. Payments already marked Exported stay marked, and Finally closes the
            ' partly written file.
            Throw New Payment.PaymentException("Function: WriteValrobexJDE_GL02b" & vbNewLine & e.Message, e, oPayment, "", sFilenameOut)

        Finally
            If Not oTsR Is Nothing Then
                oTsR.Close()
                oTsR = Nothing
            End If
            If Not oFile Is Nothing Then
                oFile = Nothing
            End If
        End Try

        ' Reached only when no exception escaped. True means every selected line was written.
        WriteValrobexJDE_GL02b = True

    End Function
    ''' <summary>
    ''' Appends semicolon-separated lines, one per invoice, for every unexported payment of the
    ''' format that is not AP. Unlike WriteValrobexJDE_GL02b, it does no merging, numbering or
    ''' sorting, and it writes VoucherNo as the document number.
    ''' </summary>
    Function WriteValrobexJDE_GL02_SYS(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean
        ' GL02-SYS = Open ITEM file to JDE Accounting system
        ' All payments get one line (no clash/match )
        Dim oFile As Scripting.FileSystemObject
        Dim oTsR As Scripting.TextStream
        Dim oMyFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim sLine As String
        Dim sXTMP As String
        Dim x As Double
        Dim bExportoPayment As Boolean
        Dim bx As Boolean

        Try

            oFile = New Scripting.FileSystemObject
            ' Mode 8 appends, so output from several calls builds up in one file.
            oTsR = oFile.OpenTextFile(sFilenameOut, 8, True)

            For Each oMyFile In oBabelFiles
                bExportoPayment = False
                For Each oBatch In oMyFile.Batches
                    For Each oPayment In oBatch.Payments()

                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles = False Then
                                bExportoPayment = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportoPayment = True
                                    End If
                                End If
                            End If
                        End If
                        If bExportoPayment Then
                            Exit For
                        End If

                    Next oPayment
                    If bExportoPayment Then
                        Exit For
                    End If
                Next oBatch

                If bExportoPayment Then
                    For Each oBatch In oMyFile.Batches
                        ' Reset per batch, so only batches that hold at least one payment for the
                        ' format are walked.
                        bx = False
                        For Each oPayment In oBatch.Payments()

                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bx = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bx = True
                                        End If
                                    End If
                                End If
                            End If
                            If bx Then
                                Exit For
                            End If
                        Next oPayment

                        If bx Then
                            For Each oPayment In oBatch.Payments()

                                bExportoPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bExportoPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoPayment = True
                                            End If
                                        End If
                                    End If
                                    ' The Exported test sits inside the format check, so already
                                    ' exported payments are skipped here. The two earlier passes
                                    ' ignore Exported.
                                    If oPayment.Exported Then
                                        bExportoPayment = False
                                    End If
                                End If

                                If bExportoPayment Then
                                    ' AP payments are written by WriteValrobexJDE_AP02. Here they
                                    ' are skipped and stay unexported.
                                    If oPayment.PayType <> "AP" Then
                                        For Each oInvoice In oPayment.Invoices


                                            ' One line per invoice. Only SupplierNo, InvoiceNo and
                                            ' Unique_Id come from the invoice; everything else
                                            ' comes from the payment.
                                            sLine = ";;"

                                            ' I_Client is written unchanged as the company,
                                            ' followed by the system code.
                                            sLine = sLine & oPayment.I_Client & ";"

                                            ' System code by import format: FileNet "UD", P2000
                                            ' "UO", everything else "U1".
                                            If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_FileNet_XLedger Then
                                                sLine = sLine & "UD;" '==> "UD" FileNet
                                            ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_P2000_XLedger Then
                                                sLine = sLine & "UO;" '==> "UO" Pyramide/P2000
                                            Else
                                                sLine = sLine & "U1;" '==> "U1" Basware
                                            End If

                                            ' VoucherNo is the document number, followed by two
                                            ' empty fields and DATE_Payment.
                                            sLine = sLine & oPayment.VoucherNo & ";"

                                            sLine = sLine & ";;"

                                            sLine = sLine & oPayment.DATE_Payment & ";"

                                            '13, REFNO Lev
                                            sLine = sLine & oPayment.E_Account & ";"

                                            ' Only Basware GL02 XML GL lines that have an own
                                            ' reference repeat E_Account in the next field.
                                            If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_Basware_GL02_XML And oPayment.PayType = "GL" And Not EmptyString(oPayment.REF_Own) Then
                                                sLine = sLine & oPayment.E_Account & ";"
                                            Else
                                                sLine = sLine & ";"
                                            End If


                                            ' E_AccountPrefix and E_AccountSuffix, then seven
                                            ' empty fields, precede the status field.
                                            sLine = sLine & oPayment.E_AccountPrefix & ";"
                                            sLine = sLine & oPayment.E_AccountSuffix & ";"

                                            sLine = sLine & StrDup(7, ";")

                                            ' SU lines for the listed clients get status "DR3".
                                            ' All other lines leave the field empty.
                                            If oPayment.PayType = "SU" And (oPayment.I_Client = "25116" Or oPayment.I_Client = "24713" Or oPayment.I_Client = "24718" Or oPayment.I_Client = "24721" Or oPayment.I_Client = "25117" Or oPayment.I_Client = "28983" Or oPayment.I_Client = "38762") Then
                                                sLine = sLine & "DR3;"
                                            Else
                                                sLine = sLine & ";"
                                            End If
                                            ' Three empty fields follow the status.
                                            sLine = sLine & StrDup(3, ";")

                                            If oPayment.PayType = "SU_FileNet" Or oPayment.PayType = "SU_P2000" Or oPayment.PayType = "GL" Then
                                                ' GL and the FileNet and P2000 SU types take
                                                ' SupplierNo from the current invoice. Plain SU
                                                ' writes E_Name, and any other type leaves the field
                                                ' empty.
                                                sLine = sLine & oInvoice.SupplierNo & ";"

                                            ElseIf oPayment.PayType = "SU" Then
                                                sLine = sLine & oPayment.E_Name & ";"
                                            Else
                                                sLine = sLine & ";"
                                            End If
                                            sLine = sLine & ";"
                                            'sLine53 FD-dato
                                            If oPayment.PayType = "SU" Or oPayment.PayType = "SU_FileNet" Or oPayment.PayType = "SU_P2000" Then
                                                ' SU types carry ERA_Date and, further on,
                                                ' DATE_Value. GL lines leave both fields empty.
                                                sLine = sLine & oPayment.ERA_Date & ";"
                                            Else
                                                sLine = sLine & ";"
                                            End If

                                            'sLine54 Orignal Fa. nr
                                            If oPayment.PayType = "SU" Or oPayment.PayType = "SU_P2000" Then
                                                ' The original invoice number comes from the current
                                                ' invoice for SU and SU_P2000, and from REF_EndToEnd
                                                ' for SU_FileNet.
                                                sLine = sLine & oInvoice.InvoiceNo & ";"
                                            ElseIf oPayment.PayType = "SU_FileNet" Then
                                                sLine = sLine & oPayment.REF_EndToEnd & ";"
                                            Else
                                                sLine = sLine & ";"
                                            End If


                                            'sLine55 Ytrefnummer
                                            If oPayment.PayType = "SU" Then
                                                sLine = sLine & oPayment.REF_EndToEnd & ";"
                                            ElseIf oPayment.PayType = "SU_FileNet" Or oPayment.PayType = "SU_P2000" Then
                                                ' FileNet and P2000 SU types put the invoice's
                                                ' Unique_Id here. Non-SU types write REF_Own.
                                                sLine = sLine & oInvoice.Unique_Id & ";"
                                            Else
                                                sLine = sLine & oPayment.REF_Own & ";"
                                            End If

                                            'sLine56 Duedate
                                            If oPayment.PayType = "SU" Or oPayment.PayType = "SU_FileNet" Or oPayment.PayType = "SU_P2000" Then
                                                sLine = sLine & oPayment.DATE_Value & ";"
                                            Else
                                                sLine = sLine & ";"
                                            End If

                                            ' Three empty fields follow. Then SU types leave the
                                            ' next field empty, while other types write
                                            ' REF_EndToEnd there.
                                            sLine = sLine & ";;;"

                                            If oPayment.PayType = "SU" Or oPayment.PayType = "SU_FileNet" Or oPayment.PayType = "SU_P2000" Then
                                                sLine = sLine & ";"
                                            Else
                                                sLine = sLine & oPayment.REF_EndToEnd & ";"
                                            End If

                                            'Bilagstekst
                                            sLine = sLine & oPayment.ExtraD1 & ";"

                                            'Currency
                                            sLine = sLine & oPayment.MON_InvoiceCurrency & ";"

                                            'Amount In Currency
                                            If Not oPayment.MON_InvoiceCurrency = oPayment.MON_AccountCurrency Then
                                                ' SU types flip the sign of the amount, so an SU
                                                ' amount of 12345 is written as a negative value.
                                                If oPayment.PayType = "SU" Or oPayment.PayType = "SU_FileNet" Or oPayment.PayType = "SU_P2000" Then
                                                    x = oPayment.MON_InvoiceAmount * -1
                                                Else
                                                    x = oPayment.MON_InvoiceAmount
                                                End If
                                                ' Amounts are read as hundredths: 0 gives "0.00", 5
                                                ' gives "0.05", 12345 gives "123.45". An SU amount
                                                ' of 12345 gives "-123.45".
                                                sLine = sLine & ConvertFromAmountToString(x, "", ".") & ";"

                                                sLine = sLine & ";"
                                            Else
                                                If oPayment.PayType = "SU" Or oPayment.PayType = "SU_FileNet" Or oPayment.PayType = "SU_P2000" Then
                                                    x = oPayment.MON_InvoiceAmount * -1
                                                    sXTMP = x.ToString
                                                    sXTMP = ConvertFromAmountToString(oPayment.MON_InvoiceAmount * -1, "", "")
                                                Else
                                                    x = oPayment.MON_InvoiceAmount
                                                    sXTMP = x.ToString
                                                    sXTMP = ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", "")
                                                End If

                                                ' When the invoice and account currencies are the
                                                ' same, the first amount field is left empty and the
                                                ' amount goes in the second.
                                                sLine = sLine & ";"
                                                If sXTMP = "0" Then
                                                    sLine = sLine & "0.00" & ";"
                                                Else
                                                    ' If ConvertFromAmountToString returns "12345", the
                                                    ' field is "123.45". A result of "0" is written as
                                                    ' "0.00".
                                                    sLine = sLine & Left(sXTMP, Len(sXTMP) - 2) & "." & Right(sXTMP, 2) & ";"
                                                End If

                                            End If

                                            ' A long run of empty fields, then REF_Bank1 and three
                                            ' more empty fields, lead to the closing "x".
                                            sLine = sLine & StrDup(25, ";")
                                            sLine = sLine & ";"
                                            sLine = sLine & ";"
                                            sLine = sLine & oPayment.REF_Bank1 & ";"
                                            sLine = sLine & ";;;"
                                            ' DETALJSTATUS  (O,V)
                                            sLine = sLine & "x"
                                            oTsR.WriteLine(sLine)
                                            ' Set per invoice line, as in WriteValrobexJDE_GL02b.
                                            oPayment.Exported = True
                                        Next oInvoice
                                    End If

                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oMyFile

        Catch e As System.Exception

            ' Passed on as PaymentException, as in WriteValrobexJDE_GL02b.
            Throw New Payment.PaymentException("Function: WriteValrobexJDE_GL02_SYS" & vbNewLine & e.Message, e, oPayment, "", sFilenameOut)

        Finally
            If Not oTsR Is Nothing Then
                oTsR.Close()
                oTsR = Nothing
            End If
            If Not oFile Is Nothing Then
                oFile = Nothing
            End If
        End Try

        ' Reached only when no exception escaped.
        WriteValrobexJDE_GL02_SYS = True


    End Function
    ''' <summary>
    ''' Appends AP supplier lines, one per invoice, to a file whose name is derived from the
    ''' GL02-SYS name, and writes a column header first when bWrittenBefore is False. Exported is
    ''' not tested in any pass, so an AP payment already marked by an earlier call is selected
    ''' again.
    ''' </summary>
    Function WriteValrobexJDE_AP02(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef bWrittenBefore As Boolean) As Boolean


        Dim oFile As Scripting.FileSystemObject
        Dim oTsR As Scripting.TextStream
        Dim oMyFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim sLine As String
        Dim bExportoPayment As Boolean
        Dim bx As Boolean
        ' Holds the bare file name while "GL02-SYS" is removed and "AP02_" is added in front.
        Dim sNewFilename As String = ""

        Try


            oFile = New Scripting.FileSystemObject

            ' The output name drops "GL02-SYS" from the file name and gets "AP02_" in front, in
            ' the same folder: "GL02-SYS123.txt" becomes "AP02_123.txt". sFilenameOut is ByRef, so
            ' the caller's variable now holds the AP02 name.
            sNewFilename = System.IO.Path.GetFileName(sFilenameOut)
            sNewFilename = Replace(sNewFilename, "GL02-SYS", "")
            sNewFilename = "AP02_" & sNewFilename
            ' The full path is rebuilt by replacing its file-name part with the new name, so the
            ' folder stays the same.
            sFilenameOut = Replace(sFilenameOut, System.IO.Path.GetFileName(sFilenameOut), sNewFilename)

            ' Mode 8 appends, which is why the header has to be guarded by bWrittenBefore.
            oTsR = oFile.OpenTextFile(sFilenameOut, 8, True)

            ' The header row is written only when bWrittenBefore is False. This function never
            ' sets it, so the caller must, or every call adds another header to the appended file.
            If Not bWrittenBefore Then
                ' The header is one long semicolon-separated row of column titles, ending with
                ' "End of Line".
                sLine = "_ID;Code;Description;Subledger Id;Group;Company No;Company;Company Category;Phone;E-Mail;HTML E-mail;Language;Culture Info;AP Tax Reporting;Credit Limit;Pay Terms;Payment Delays;Pay Method;Pay Doc Code;Pay Doc Text;Payment Charge;Bank (SWIFT);Bank Account (Konto eller IBAN);Pay Currency;Currency;Currency;Separate Payment;Auto Pay;Ext. Account No;Invoice No;Invoice No;Ext. Identifier;Ext. Identifier;Account Name;Account Name;SL Payment Receiver;Ext. Order Ref;Ext. Order Ref;Tax No;Ext. GL;Ext. GL;Sales Contact;Our Ref;Your Reference;Contract;Invoice Header;Invoice Footer;Shipping terms;Shipping Method;Service Type;Account;Account;SL Account;Sl Account;GL Object Value 1;GL Object Value 2;XGL;Tax Rule;Tax Rule;Text;Text;Notes;Date From;Date To;Street Address;Zip Code;City;State;Country;Street Address 2;Zip Code 2;City 2;State 2;Country 2;Payment Notification;Dummy 1;Dummy 2;Dummy 3;Dummy 4;Dummy 5;End of Line"
                oTsR.WriteLine(sLine)
            End If

            For Each oMyFile In oBabelFiles
                bExportoPayment = False
                For Each oBatch In oMyFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If bMultiFiles = False Then
                                bExportoPayment = True
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportoPayment = True
                                    End If
                                End If
                            End If
                        End If
                        If bExportoPayment Then
                            Exit For
                        End If
                    Next oPayment
                    If bExportoPayment Then
                        Exit For
                    End If
                Next oBatch

                If bExportoPayment Then
                    For Each oBatch In oMyFile.Batches
                        ' Reset per batch. Only batches holding a payment of this format are
                        ' walked.
                        bx = False
                        For Each oPayment In oBatch.Payments()

                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If bMultiFiles = False Then
                                    bx = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bx = True
                                        End If
                                    End If
                                End If
                            End If
                            If bx Then
                                Exit For
                            End If
                        Next oPayment

                        If bx Then
                            For Each oPayment In oBatch.Payments()

                                bExportoPayment = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If bMultiFiles = False Then
                                        bExportoPayment = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoPayment = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bExportoPayment = True Then

                                    ' Only AP payments are written, one supplier line per invoice.
                                    If oPayment.PayType = "AP" Then
                                        For Each oInvoice In oPayment.Invoices

                                            ' The first field, the customer number, is left empty.
                                            ' SupplierNo of the invoice fills the second field.
                                            sLine = ";" ' Ingen eksisterende CustomerNo

                                            'SupplierNo
                                            sLine = sLine & oInvoice.SupplierNo & ";"

                                            'Name
                                            sLine = sLine & oPayment.E_Name & ";"
                                            ' An empty description field precedes the subledger
                                            ' code, which is "F" for FileNet, "P" for P2000 and a
                                            ' single blank otherwise.
                                            sLine = sLine & ";"

                                            ' Reskontrokonto
                                            If oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_FileNet_XLedger Then
                                                sLine = sLine & "F;" '==> "F" FileNet
                                            ElseIf oMyFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_P2000_XLedger Then
                                                sLine = sLine & "P;" '==> "P" Pyramide/P2000
                                            Else
                                                sLine = sLine & " ;"
                                            End If

                                            ' Twelve separators skip to the status field, which is
                                            ' always "DR".
                                            sLine = sLine & ";;;;;;;;;;;;"

                                            sLine = sLine & "DR;" 'Statuskode

                                            sLine = sLine & ";;;;"
                                            ' e_OrgNo follows four empty fields. Then 41
                                            ' separators skip to the address block.
                                            sLine = sLine & oPayment.e_OrgNo & ";"
                                            sLine = sLine & StrDup(41, ";")
                                            ' E_Adr2 goes into the first address line, and E_Adr3
                                            ' goes after the country.
                                            sLine = sLine & oPayment.E_Adr2 & ";" 'Address Line 1
                                            sLine = sLine & oPayment.E_Zip & ";"
                                            sLine = sLine & oPayment.E_City & ";"
                                            sLine = sLine & ";" 'State
                                            ' Client "47" or I_Zip "47" gives country SE; every
                                            ' other payment gives NO.
                                            If oPayment.I_Client = "47" Or oPayment.I_Zip = "47" Then
                                                sLine = sLine & "SE;"
                                            Else
                                                sLine = sLine & "NO;"
                                            End If

                                            sLine = sLine & oPayment.E_Adr3 & ";"

                                            ' Ten separators and "x" end the line.
                                            sLine = sLine & StrDup(10, ";")

                                            sLine = sLine & "x"
                                            oTsR.WriteLine(sLine)
                                            ' Each written AP payment is marked once per invoice
                                            ' line, as in the other semicolon writers.
                                            oPayment.Exported = True

                                        Next oInvoice

                                    End If

                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oMyFile

        Catch e As System.Exception

            Throw New Payment.PaymentException("Function: WriteValrobexJDE_AP02" & vbNewLine & e.Message, e, oPayment, "", sFilenameOut)

        Finally
            If Not oTsR Is Nothing Then
                oTsR.Close()
                oTsR = Nothing
            End If
            If Not oFile Is Nothing Then
                oFile = Nothing
            End If
        End Try

        ' Reached only when no exception escaped.
        WriteValrobexJDE_AP02 = True


    End Function

    ''' <summary>
    ''' Writes one Item per payment that has an E_Account. Every payment is marked Exported, whether
    ''' or not it got an Item.
    ''' </summary>
    Function WriteValrobexJDE_UAccounts(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String) As Boolean

        Dim oBabelFile As BabelFile
        Dim oPayment As Payment
        Dim oBatch As Batch

        ' The document is built in memory and saved once, after every payment has been seen.
        Dim xDocument As System.Xml.XmlDocument
        Dim xDeclaration As System.Xml.XmlDeclaration
        Dim xRootNode As System.Xml.XmlElement

        Dim oFsDelete As Scripting.FileSystemObject
        Dim bExportoPayment As Boolean

        Try

            'XML created on the fly.
            xDocument = New System.Xml.XmlDocument
            ' PreserveWhitespace keeps the vbNewLine text written between elements when the
            ' document is saved, giving one element per line.
            xDocument.PreserveWhitespace = True

            ' The declaration states UTF-8 and standalone "yes".
            xDeclaration = xDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            ' Every Item is written under one root element named DocumentElement.
            xRootNode = xDocument.CreateElement("DocumentElement")

            ' The document is still empty here, so the declaration ends up as the first node,
            ' before the root appended next.
            xDocument.InsertBefore(xDeclaration, xDocument.DocumentElement)
            xDocument.AppendChild(xRootNode)
            ' xsi is required if you post to the local Axapta file system
            Dim xsiString As String = "http://www.w3.org/2001/XMLSchema-instance"
            ' Only the xsi namespace is declared on the root. The Item elements themselves carry
            ' no namespace.
            xRootNode.SetAttribute("xmlns:xsi", xsiString)

            ' The writer appends into the root element. Its content is committed to the document
            ' only when the writer closes at End Using, so Save has to come after the Using block.
            Using myXmlWriter As XmlWriter = xRootNode.CreateNavigator().AppendChild()

                ' A line break is written before the first Item, so each Item starts on a new
                ' line.
                myXmlWriter.WriteString(vbNewLine)


                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments

                            ' Payments with an empty E_Account produce no Item, but the lines
                            ' after this block still mark them Exported.
                            If EmptyString(oPayment.E_Account) = False Then
                                ' Each Item holds E_Account, I_Account, Text_I_Statement and
                                ' I_Client in fixed element names. WriteString escapes characters
                                ' such as & and < in these values.
                                myXmlWriter.WriteStartElement("Item")
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("Text_1")
                                myXmlWriter.WriteString(oPayment.E_Account)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                myXmlWriter.WriteStartElement("Text_2")
                                myXmlWriter.WriteString(oPayment.I_Account)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                myXmlWriter.WriteStartElement("Text_3")
                                myXmlWriter.WriteString(oPayment.Text_I_Statement)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                myXmlWriter.WriteStartElement("Company")
                                myXmlWriter.WriteString(oPayment.I_Client)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                            End If
                            ' bExportoPayment is set for every payment. The file is kept whenever
                            ' there is any payment at all, even if none had an E_Account.
                            bExportoPayment = True
                            oPayment.Exported = True
                        Next oPayment
                    Next oBatch
                Next oBabelFile

            End Using

            ' Setting xRootNode to Nothing only drops the local reference; the element stays in
            ' the document that is saved.
            xRootNode = Nothing
            ' Save replaces any existing file of that name with the whole document.
            xDocument.Save(sFILE_Name)
            xDocument = Nothing

            ' Save always creates the file. When nothing was written it is deleted again, with
            ' force set to True.
            If Not bExportoPayment Then
                oFsDelete = New Scripting.FileSystemObject
                ' DeleteFile runs only when no payment was seen at all.
                oFsDelete.DeleteFile(sFILE_Name, True)
            Else
                oFsDelete = New Scripting.FileSystemObject
            End If

        Catch e As System.Exception

            ' oPayment is Nothing if the failure happened before the loops reached a payment.
            Throw New Payment.PaymentException("Function: WriteValrobexJDE_UAccounts" & vbNewLine & e.Message, e, oPayment, "", sFILE_Name)

        Finally
            ' Finally only drops references. The document has already been saved or deleted by
            ' this point.
            If Not xRootNode Is Nothing Then
                xRootNode = Nothing
            End If
            If Not xDocument Is Nothing Then
                xDocument = Nothing
            End If
            If Not oFsDelete Is Nothing Then
                oFsDelete = Nothing
            End If
        End Try

        ' Reached only when no exception escaped.
        WriteValrobexJDE_UAccounts = True

    End Function


    ''' <summary>
    ''' Writes one Item per payment that is not Exported, holding I_Account, Text_I_Statement,
    ''' I_Client and E_Account as TaxCode, and saves the document to sFILE_Name. Neighbouring
    ''' duplicates with an empty E_Account are first marked Exported so they are left out. The file
    ''' is deleted again when no Item was written.
    ''' </summary>
    Function WriteValrobexJDE_Accounts(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String) As Boolean

        Dim oBabelFile As BabelFile
        Dim oPayment As Payment
        Dim oBatch As Batch

        Dim xDocument As System.Xml.XmlDocument
        Dim xDeclaration As System.Xml.XmlDeclaration
        Dim xRootNode As System.Xml.XmlElement

        Dim oFsDelete As Scripting.FileSystemObject
        Dim bExportoPayment As Boolean
        Dim iTemp As Long

        Try

            'XML created on the fly.
            xDocument = New System.Xml.XmlDocument
            xDocument.PreserveWhitespace = True

            xDeclaration = xDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            xRootNode = xDocument.CreateElement("DocumentElement")

            xDocument.InsertBefore(xDeclaration, xDocument.DocumentElement)
            xDocument.AppendChild(xRootNode)
            ' xsi is required if you post to the local Axapta file system
            Dim xsiString As String = "http://www.w3.org/2001/XMLSchema-instance"
            xRootNode.SetAttribute("xmlns:xsi", xsiString)

            Using myXmlWriter As XmlWriter = xRootNode.CreateNavigator().AppendChild()

                myXmlWriter.WriteString(vbNewLine)


                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        ' For neighbouring payments with the same I_Account and client, the
                        ' earlier one is suppressed when its E_Account is empty. (A, "") followed
                        ' by (A, "T1") writes only the second. The last payment of a batch is
                        ' never suppressed this way.
                        For iTemp = 1 To oBatch.Payments.Count - 1
                            ' Payments.Item is indexed from 1 here, comparing each payment with
                            ' the next one. A batch with zero or one payment skips the loop.
                            If oBatch.Payments.Item(iTemp).I_Account = oBatch.Payments.Item(iTemp + 1).I_Account And oBatch.Payments.Item(iTemp).I_Client = oBatch.Payments.Item(iTemp + 1).I_Client Then
                                If oBatch.Payments.Item(iTemp).E_Account = "" Then
                                    ' The mark changes the payment itself, so it stays Exported
                                    ' for any writer that runs later.
                                    oBatch.Payments.Item(iTemp).Exported = True
                                End If
                            End If
                        Next
                        For Each oPayment In oBatch.Payments
                            ' Payments marked Exported, by the check above or by an earlier run,
                            ' are left out.
                            If Not oPayment.Exported Then
                                myXmlWriter.WriteStartElement("Item")
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("Text_1")
                                myXmlWriter.WriteString(oPayment.I_Account)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                myXmlWriter.WriteStartElement("Text_2")
                                myXmlWriter.WriteString(oPayment.Text_I_Statement)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                myXmlWriter.WriteStartElement("Company")
                                myXmlWriter.WriteString(oPayment.I_Client)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                myXmlWriter.WriteStartElement("TaxCode")
                                ' E_Account is written here as TaxCode.
                                myXmlWriter.WriteString(oPayment.E_Account)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                ' Unlike WriteValrobexJDE_UAccounts, the flag is set only when an
                                ' Item is actually written, so a run where every payment is
                                ' already Exported leaves no file.
                                bExportoPayment = True

                                oPayment.Exported = True

                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile

            End Using

            xRootNode = Nothing
            ' The save must come after End Using, so the writer's content is already in the
            ' document.
            xDocument.Save(sFILE_Name)
            xDocument = Nothing

            If Not bExportoPayment Then
                oFsDelete = New Scripting.FileSystemObject
                oFsDelete.DeleteFile(sFILE_Name, True)
            Else
                oFsDelete = New Scripting.FileSystemObject
            End If

        Catch e As System.Exception

            Throw New Payment.PaymentException("Function: WriteValrobexJDE_Accounts" & vbNewLine & e.Message, e, oPayment, "", sFILE_Name)

        Finally
            If Not xRootNode Is Nothing Then
                xRootNode = Nothing
            End If
            If Not xDocument Is Nothing Then
                xDocument = Nothing
            End If
            If Not oFsDelete Is Nothing Then
                oFsDelete = Nothing
            End If
        End Try

        ' Reached only when no exception escaped.
        WriteValrobexJDE_Accounts = True

    End Function

    ''' <summary>
    ''' Writes one Item per payment, holding I_Account, E_Account and I_Client, with no filter on
    ''' format or Exported. Every payment is marked Exported, and the file is deleted only when
    ''' there were no payments at all.
    ''' </summary>
    Function WriteValrobexJDE_Costcenters(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String) As Boolean

        Dim oBabelFile As BabelFile
        Dim oPayment As Payment
        Dim oBatch As Batch

        Dim xDocument As System.Xml.XmlDocument
        Dim xDeclaration As System.Xml.XmlDeclaration
        Dim xRootNode As System.Xml.XmlElement

        Dim oFsDelete As Scripting.FileSystemObject
        Dim bExportoPayment As Boolean

        Try

            'XML created on the fly.
            xDocument = New System.Xml.XmlDocument
            xDocument.PreserveWhitespace = True

            xDeclaration = xDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            xRootNode = xDocument.CreateElement("DocumentElement")

            xDocument.InsertBefore(xDeclaration, xDocument.DocumentElement)
            xDocument.AppendChild(xRootNode)
            ' xsi is required if you post to the local Axapta file system
            Dim xsiString As String = "http://www.w3.org/2001/XMLSchema-instance"
            xRootNode.SetAttribute("xmlns:xsi", xsiString)

            Using myXmlWriter As XmlWriter = xRootNode.CreateNavigator().AppendChild()

                myXmlWriter.WriteString(vbNewLine)


                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        ' Every payment gives an Item, with no check on Exported or format.
                        For Each oPayment In oBatch.Payments

                            ' Compared with WriteValrobexJDE_Accounts, Text_2 here holds E_Account
                            ' and there is no TaxCode element.
                            myXmlWriter.WriteStartElement("Item")
                            myXmlWriter.WriteString(vbNewLine)

                            myXmlWriter.WriteStartElement("Text_1")
                            myXmlWriter.WriteString(oPayment.I_Account)
                            myXmlWriter.WriteEndElement()
                            myXmlWriter.WriteString(vbNewLine)
                            myXmlWriter.WriteStartElement("Text_2")
                            myXmlWriter.WriteString(oPayment.E_Account)
                            myXmlWriter.WriteEndElement()
                            myXmlWriter.WriteString(vbNewLine)
                            myXmlWriter.WriteStartElement("Company")
                            myXmlWriter.WriteString(oPayment.I_Client)
                            myXmlWriter.WriteEndElement()
                            myXmlWriter.WriteString(vbNewLine)

                            myXmlWriter.WriteEndElement()
                            myXmlWriter.WriteString(vbNewLine)

                            ' Set for every payment, since each one gives an Item.
                            bExportoPayment = True

                            oPayment.Exported = True

                        Next oPayment
                    Next oBatch
                Next oBabelFile

            End Using

            xRootNode = Nothing
            xDocument.Save(sFILE_Name)
            xDocument = Nothing

            If Not bExportoPayment Then
                oFsDelete = New Scripting.FileSystemObject
                oFsDelete.DeleteFile(sFILE_Name, True)
            Else
                oFsDelete = New Scripting.FileSystemObject
            End If

        Catch e As System.Exception

            Throw New Payment.PaymentException("Function: WriteValrobexJDE_Costcenters" & vbNewLine & e.Message, e, oPayment, "", sFILE_Name)

        Finally
            If Not xRootNode Is Nothing Then
                xRootNode = Nothing
            End If
            If Not xDocument Is Nothing Then
                xDocument = Nothing
            End If
            If Not oFsDelete Is Nothing Then
                oFsDelete = Nothing
            End If
        End Try

        WriteValrobexJDE_Costcenters = True

    End Function

    ''' <summary>
    ''' Writes one Supplier element per invoice, with company, code, language, name, active flag,
    ''' bank account and organisation number, all taken from the payment. Every payment with at
    ''' least one invoice is marked Exported.
    ''' </summary>
    Function WriteValrobexJDE_Suppliers(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String) As Boolean
        ' Returns Supplier

        Dim oBabelFile As BabelFile
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oBatch As Batch

        Dim xDocument As System.Xml.XmlDocument
        Dim xDeclaration As System.Xml.XmlDeclaration
        Dim xRootNode As System.Xml.XmlElement

        Dim oFsDelete As Scripting.FileSystemObject
        Dim bExportoPayment As Boolean
        Dim nMySuppliernumbers As Double


        Try

            'XML created on the fly.
            xDocument = New System.Xml.XmlDocument
            xDocument.PreserveWhitespace = True

            xDeclaration = xDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            xRootNode = xDocument.CreateElement("DocumentElement")

            xDocument.InsertBefore(xDeclaration, xDocument.DocumentElement)
            xDocument.AppendChild(xRootNode)
            ' xsi is required if you post to the local Axapta file system
            Dim xsiString As String = "http://www.w3.org/2001/XMLSchema-instance"
            xRootNode.SetAttribute("xmlns:xsi", xsiString)

            Using myXmlWriter As XmlWriter = xRootNode.CreateNavigator().AppendChild()

                myXmlWriter.WriteString(vbNewLine)

                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' One Supplier element per invoice. All values come from the payment,
                            ' so a payment with several invoices writes the same supplier several
                            ' times.
                            For Each oInvoice In oPayment.Invoices
                                myXmlWriter.WriteStartElement("Supplier")
                                myXmlWriter.WriteString(vbNewLine)


                                myXmlWriter.WriteStartElement("Company")
                                ' E_CountryCode is written as the company, and it also selects the
                                ' language and the organisation-number rule below.
                                myXmlWriter.WriteString(oPayment.E_CountryCode) 'Company 101 norge, 102 sverige, 103 Danmark
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("Code")
                                ' E_Account becomes the supplier code.
                                myXmlWriter.WriteString(oPayment.E_Account)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("UILanguage")
                                ' Company codes 101, 102 and 103 select nb-NO, sv-SE and da-DK.
                                ' Any other code gets nb-NO.
                                If oPayment.E_CountryCode = "101" Then
                                    myXmlWriter.WriteString("nb-NO")
                                ElseIf oPayment.E_CountryCode = "102" Then
                                    myXmlWriter.WriteString("sv-SE")
                                ElseIf oPayment.E_CountryCode = "103" Then
                                    myXmlWriter.WriteString("da-DK")
                                Else
                                    myXmlWriter.WriteString("nb-NO")
                                End If
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                nMySuppliernumbers = nMySuppliernumbers + 1

                                myXmlWriter.WriteStartElement("Name")
                                ' E_Name is written as it stands, with no splitting.
                                myXmlWriter.WriteString(oPayment.E_Name)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("Active")
                                ' Priority decides Active.
                                If oPayment.Priority = True Then
                                    myXmlWriter.WriteString("True")
                                Else
                                    myXmlWriter.WriteString("False")
                                End If
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)


                                myXmlWriter.WriteStartElement("Inherit")
                                ' Inherit is always "True".
                                myXmlWriter.WriteString("True")
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                ' BankAccounts holds exactly one SupplierBankAccount with
                                ' I_Account as Bban. The two end calls that follow close those
                                ' elements in reverse order.
                                myXmlWriter.WriteStartElement("BankAccounts")
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("SupplierBankAccount")
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("Bban")
                                myXmlWriter.WriteString(oPayment.I_Account)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)


                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                myXmlWriter.WriteEndElement()

                                myXmlWriter.WriteString(vbNewLine)

                                'Add Organization nr
                                myXmlWriter.WriteStartElement("SupplierIdentifiers")
                                myXmlWriter.WriteString(vbNewLine)
                                ' The organisation number is written as a key/value pair with the
                                ' fixed key "PartyID".
                                myXmlWriter.WriteStartElement("SupplierIdentifier")
                                myXmlWriter.WriteString(vbNewLine)
                                myXmlWriter.WriteStartElement("key")
                                myXmlWriter.WriteString("PartyID")
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                myXmlWriter.WriteStartElement("value")

                                ' Exception for XLedger
                                If oBabelFile.ImportFormat = BabelFiles.FileType.ValrobexJDE_XLedger_Suppliers_XML Then
                                    myXmlWriter.WriteString(oPayment.e_OrgNo)
                                Else
                                    ' For company 101, except in XLedger supplier files, only the
                                    ' first nine characters are kept: "123456789MVA" gives
                                    ' "123456789".
                                    If oPayment.E_CountryCode = "101" Then
                                        myXmlWriter.WriteString(Left(oPayment.e_OrgNo, 9))
                                    Else
                                        myXmlWriter.WriteString(oPayment.e_OrgNo)
                                    End If
                                End If

                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                ' Three end calls close value, SupplierIdentifier and
                                ' SupplierIdentifiers in that order. A fourth closes Supplier.
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                                'Close Supplier
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)


                                bExportoPayment = True

                                ' Set once per invoice, so a payment with several invoices is
                                ' marked again for each Supplier it produces.
                                oPayment.Exported = True

                            Next oInvoice
                        Next oPayment
                    Next oBatch
                Next oBabelFile

            End Using

            xRootNode = Nothing
            xDocument.Save(sFILE_Name)
            xDocument = Nothing

            If Not bExportoPayment Then
                oFsDelete = New Scripting.FileSystemObject
                oFsDelete.DeleteFile(sFILE_Name, True)
            Else
                oFsDelete = New Scripting.FileSystemObject
            End If

        Catch e As System.Exception

            Throw New Payment.PaymentException("Function: WriteValrobexJDE_Suppliers" & vbNewLine & e.Message, e, oPayment, "", sFILE_Name)

        Finally
            If Not xRootNode Is Nothing Then
                xRootNode = Nothing
            End If
            If Not xDocument Is Nothing Then
                xDocument = Nothing
            End If
            If Not oFsDelete Is Nothing Then
                oFsDelete = Nothing
            End If
        End Try

        ' Reached only when no exception escaped.
        WriteValrobexJDE_Suppliers = True

    End Function
    ''' <summary>
    ''' Writes one Item per payment with I_Account, I_Name, Text_I_Statement and I_Client, with no
    ''' filter on format or Exported. It marks every payment Exported and deletes the file only when
    ''' there were no payments.
    ''' </summary>
    Function WriteValrobexJDE_UnderRegnskap(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String) As Boolean
        ' Returns Underregnskap from oBabelfiles and Payment objects.

        Dim oBabelFile As BabelFile
        Dim oPayment As Payment
        Dim oBatch As Batch

        Dim xDocument As System.Xml.XmlDocument
        Dim xDeclaration As System.Xml.XmlDeclaration
        Dim xRootNode As System.Xml.XmlElement

        Dim oFsDelete As Scripting.FileSystemObject
        Dim bExportoPayment As Boolean

        Try

            'XML created on the fly.
            xDocument = New System.Xml.XmlDocument
            xDocument.PreserveWhitespace = True

            xDeclaration = xDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            xRootNode = xDocument.CreateElement("DocumentElement")

            xDocument.InsertBefore(xDeclaration, xDocument.DocumentElement)
            xDocument.AppendChild(xRootNode)
            ' xsi is required if you post to the local Axapta file system
            Dim xsiString As String = "http://www.w3.org/2001/XMLSchema-instance"
            xRootNode.SetAttribute("xmlns:xsi", xsiString)

            Using myXmlWriter As XmlWriter = xRootNode.CreateNavigator().AppendChild()

                myXmlWriter.WriteString(vbNewLine)


                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        ' Every payment gives an Item, with I_Name as Text_2.
                        For Each oPayment In oBatch.Payments

                            myXmlWriter.WriteStartElement("Item")
                            myXmlWriter.WriteString(vbNewLine)

                            myXmlWriter.WriteStartElement("Text_1")
                            myXmlWriter.WriteString(oPayment.I_Account)
                            myXmlWriter.WriteEndElement()
                            myXmlWriter.WriteString(vbNewLine)
                            myXmlWriter.WriteStartElement("Text_2")
                            myXmlWriter.WriteString(oPayment.I_Name)
                            myXmlWriter.WriteEndElement()
                            myXmlWriter.WriteString(vbNewLine)
                            myXmlWriter.WriteStartElement("Text_3")
                            myXmlWriter.WriteString(oPayment.Text_I_Statement)
                            myXmlWriter.WriteEndElement()
                            myXmlWriter.WriteString(vbNewLine)
                            myXmlWriter.WriteStartElement("Company")
                            myXmlWriter.WriteString(oPayment.I_Client)
                            myXmlWriter.WriteEndElement()
                            myXmlWriter.WriteString(vbNewLine)

                            myXmlWriter.WriteEndElement()
                            myXmlWriter.WriteString(vbNewLine)

                            ' Set for every payment, since each one gives an Item.
                            bExportoPayment = True

                            oPayment.Exported = True

                        Next oPayment
                    Next oBatch
                Next oBabelFile

            End Using

            xRootNode = Nothing
            xDocument.Save(sFILE_Name)
            xDocument = Nothing

            If Not bExportoPayment Then
                oFsDelete = New Scripting.FileSystemObject
                oFsDelete.DeleteFile(sFILE_Name, True)
            Else
                oFsDelete = New Scripting.FileSystemObject
            End If

        Catch e As System.Exception

            Throw New Payment.PaymentException("Function: WriteValrobexJDE_UnderRegnskap" & vbNewLine & e.Message, e, oPayment, "", sFILE_Name)

        Finally
            If Not xRootNode Is Nothing Then
                xRootNode = Nothing
            End If
            If Not xDocument Is Nothing Then
                xDocument = Nothing
            End If
            If Not oFsDelete Is Nothing Then
                oFsDelete = Nothing
            End If
        End Try

        WriteValrobexJDE_UnderRegnskap = True

    End Function

    ''' <summary>
    ''' Writes one user Item per payment without OmitExport. Name parts come from E_Name, the
    ''' validity date from DATE_Payment, and groups from the free texts of the first invoice. Every
    ''' payment, including omitted ones, is marked Exported.
    ''' </summary>
    Function WriteValrobexJDE_Users(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String) As Boolean
        ' Returns Users from oBabelfiles and Payment objects.

        Dim oBabelFile As BabelFile
        Dim oPayment As Payment
        Dim oFreetext As Freetext
        Dim oBatch As Batch

        Dim xDocument As System.Xml.XmlDocument
        Dim xDeclaration As System.Xml.XmlDeclaration
        Dim xRootNode As System.Xml.XmlElement

        Dim oFsDelete As Scripting.FileSystemObject
        Dim bExportoPayment As Boolean
        Dim sName As String

        Try

            'XML created on the fly.
            xDocument = New System.Xml.XmlDocument
            xDocument.PreserveWhitespace = True

            xDeclaration = xDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            xRootNode = xDocument.CreateElement("DocumentElement")

            xDocument.InsertBefore(xDeclaration, xDocument.DocumentElement)
            xDocument.AppendChild(xRootNode)
            ' xsi is required if you post to the local Axapta file system
            Dim xsiString As String = "http://www.w3.org/2001/XMLSchema-instance"
            xRootNode.SetAttribute("xmlns:xsi", xsiString)

            Using myXmlWriter As XmlWriter = xRootNode.CreateNavigator().AppendChild()

                myXmlWriter.WriteString(vbNewLine)


                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Payments with OmitExport get no Item, but they are still marked
                            ' Exported and still keep the file from being deleted.
                            If oPayment.OmitExport = False Then
                                myXmlWriter.WriteStartElement("Item")
                                myXmlWriter.WriteString(vbNewLine)

                                ' E_Name is read twice: once for the first name and once for the
                                ' surname.
                                sName = oPayment.E_Name

                                ' E_Name is split at the first comma as surname, then first names:
                                ' "X, Y" gives FirstName "Y" and Surname "X". Without a comma,
                                ' FirstName is empty and Surname is the whole name.
                                If sName.IndexOf(",") > -1 Then

                                    ' Text after the first comma is trimmed, but the surname part
                                    ' is not. "X ,  Y" gives FirstName "Y" and Surname "X ".
                                    sName = sName.Substring(sName.IndexOf(",") + 1).Trim
                                Else
                                    sName = ""
                                End If

                                myXmlWriter.WriteStartElement("FirstName")
                                myXmlWriter.WriteString(sName)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)


                                sName = oPayment.E_Name
                                If sName.IndexOf(",") > -1 Then
                                    ' Only the first comma splits, so "X, Y, Z" gives Surname "X"
                                    ' and FirstName "Y, Z".
                                    sName = sName.Substring(0, sName.IndexOf(","))
                                End If

                                myXmlWriter.WriteStartElement("Surname")
                                myXmlWriter.WriteString(sName)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)


                                myXmlWriter.WriteStartElement("HomeOrganizationUnitCode")
                                ' I_Client is written as the home organisation unit code.
                                myXmlWriter.WriteString(oPayment.I_Client)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)


                                myXmlWriter.WriteStartElement("LoginAccount")
                                myXmlWriter.WriteString(oPayment.I_Account)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)


                                myXmlWriter.WriteStartElement("Email")
                                ' Text_I_Statement is written as the e-mail address.
                                myXmlWriter.WriteString(oPayment.Text_I_Statement)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("CostCenterCode")
                                ' ExtraD4 is written as the cost-centre code.
                                myXmlWriter.WriteString(oPayment.ExtraD4)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)


                                ' DATE_Payment in yyyyMMdd becomes yyyy-MM-dd. A value shorter
                                ' than eight characters makes Substring throw, which is passed on
                                ' as PaymentException.
                                sName = oPayment.DATE_Payment
                                myXmlWriter.WriteStartElement("ValidFrom")
                                ' "20240315" is written as "2024-03-15".
                                myXmlWriter.WriteString(sName.Substring(0, 4) & "-" & sName.Substring(4, 2) & "-" & sName.Substring(6, 2))
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)


                                myXmlWriter.WriteStartElement("LoginAllowed")
                                ' ExtraD1 to ExtraD3 and NOTI_NotificationAttention fill the
                                ' login, collaboration and message settings unchanged.
                                myXmlWriter.WriteString(oPayment.ExtraD1)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)


                                myXmlWriter.WriteStartElement("PersonCode")
                                ' I_Account serves as both LoginAccount and PersonCode.
                                myXmlWriter.WriteString(oPayment.I_Account)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("LoginType")
                                myXmlWriter.WriteString(oPayment.ExtraD2)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("CollaborationSendType")
                                myXmlWriter.WriteString(oPayment.ExtraD3)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                myXmlWriter.WriteStartElement("MessageSendType")
                                myXmlWriter.WriteString(oPayment.NOTI_NotificationAttention)
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                ' added for linked groups
                                myXmlWriter.WriteStartElement("Groups")
                                myXmlWriter.WriteString(vbNewLine)
                                ' add groups
                                For Each oFreetext In oPayment.Invoices.Item(1).Freetexts
                                    ' One Group per free text of the first invoice, each repeating
                                    ' the user's I_Account. A first invoice with no free texts
                                    ' leaves an empty Groups element.
                                    myXmlWriter.WriteStartElement("Group")
                                    myXmlWriter.WriteString(vbNewLine)
                                    myXmlWriter.WriteStartElement("LoginAccount")
                                    myXmlWriter.WriteString(oPayment.I_Account)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)
                                    myXmlWriter.WriteStartElement("ExternalGroupCode")
                                    myXmlWriter.WriteString(oFreetext.Text)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                Next
                                'Close Groups	
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)

                                'Close Item
                                myXmlWriter.WriteEndElement()
                                myXmlWriter.WriteString(vbNewLine)
                            End If
                            ' Set for every payment, omitted or not, so the file is kept whenever
                            ' there was any payment.
                            bExportoPayment = True

                            oPayment.Exported = True
                        Next oPayment
                    Next oBatch
                Next oBabelFile

            End Using

            xRootNode = Nothing
            xDocument.Save(sFILE_Name)
            xDocument = Nothing

            If Not bExportoPayment Then
                oFsDelete = New Scripting.FileSystemObject
                oFsDelete.DeleteFile(sFILE_Name, True)
            Else
                oFsDelete = New Scripting.FileSystemObject
            End If

        Catch e As System.Exception

            Throw New Payment.PaymentException("Function: WriteValrobexJDE_User" & vbNewLine & e.Message, e, oPayment, "", sFILE_Name)

        Finally
            If Not xRootNode Is Nothing Then
                xRootNode = Nothing
            End If
            If Not xDocument Is Nothing Then
                xDocument = Nothing
            End If
            If Not oFsDelete Is Nothing Then
                oFsDelete = Nothing
            End If
        End Try

        ' Reached only when no exception escaped.
        WriteValrobexJDE_Users = True

    End Function

    ''' <summary>
    ''' Writes approval-permission Items for payments that are not Exported, one or two per payment
    ''' depending on whether the account and client repeat those of the previous written payment.
    ''' The range values depend on the file's Special setting.
    ''' </summary>
    Function WriteValrobexJDE_AdvancedPermissions(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String) As Boolean

        Dim oBabelFile As BabelFile
        Dim oPayment As Payment
        Dim oBatch As Batch

        Dim xDocument As System.Xml.XmlDocument
        Dim xDeclaration As System.Xml.XmlDeclaration
        Dim xRootNode As System.Xml.XmlElement

        Dim oFsDelete As Scripting.FileSystemObject
        Dim bExportoPayment As Boolean
        Dim sName As String
        ' These hold the I_Account and I_Client of the previous written payment. They carry over
        ' across batches and files and are never reset.
        Dim sOBlongo As String = ""
        Dim sOBnewlongo As String = ""

        Try

            'XML created on the fly.
            xDocument = New System.Xml.XmlDocument
            xDocument.PreserveWhitespace = True

            xDeclaration = xDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            xRootNode = xDocument.CreateElement("DocumentElement")

            xDocument.InsertBefore(xDeclaration, xDocument.DocumentElement)
            xDocument.AppendChild(xRootNode)
            ' xsi is required if you post to the local Axapta file system
            Dim xsiString As String = "http://www.w3.org/2001/XMLSchema-instance"
            xRootNode.SetAttribute("xmlns:xsi", xsiString)

            Using myXmlWriter As XmlWriter = xRootNode.CreateNavigator().AppendChild()

                myXmlWriter.WriteString(vbNewLine)


                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' Payments already Exported are skipped entirely and do not change the
                            ' stored previous account and client.
                            If oPayment.Exported = False Then
                                ' The Do loop writes one or two Items for a payment. If its
                                ' I_Account and client differ from the previous payment's, a
                                ' low-range Item is written first. Those values are then stored as
                                ' "previous" and the loop runs again for the same payment, now
                                ' writing a high-range Item with REF_Own in PermissionCode1, and
                                ' exits. A payment that repeats the previous account and client
                                ' writes only the high-range Item. Example: (A,1), (A,1), (B,1)
                                ' give low+high, high, low+high.
                                Do

                                    ' Every Item has the same element order; only ExternalCode,
                                    ' PermissionCode1 and PermissionCode2 change between the low
                                    ' and the high version.
                                    myXmlWriter.WriteStartElement("Item")
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("Company")
                                    myXmlWriter.WriteString(oPayment.I_Client)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("ExternalCode")
                                    ' The low range goes on the first Item for a new
                                    ' account/client pair, the high range on a repeat.
                                    ' ExternalCode joins account, REF_Own and the range with
                                    ' hyphens.
                                    If oPayment.I_Account = sOBlongo And oPayment.I_Client = sOBnewlongo Then
                                        myXmlWriter.WriteString(oPayment.I_Account & "-" & oPayment.REF_Own & "-30000-79999")
                                    Else
                                        myXmlWriter.WriteString(oPayment.I_Account & "-" & oPayment.REF_Own & "-10000-29999")
                                    End If
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("Limit")
                                    ' ExtraD1 is written as the limit, ExtraD3 as the priority
                                    ' index and ExtraD2 as the iteration count.
                                    myXmlWriter.WriteString(oPayment.ExtraD1) ' Beløpskontroll
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("LoginAccount")
                                    myXmlWriter.WriteString(oPayment.I_Account)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("PermissionCode1")
                                    ' The low Item writes an empty PermissionCode1 element, while
                                    ' the high Item writes REF_Own there.
                                    If oPayment.I_Account = sOBlongo And oPayment.I_Client = sOBnewlongo Then
                                        myXmlWriter.WriteString(oPayment.REF_Own)
                                    End If
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    'This must span the same range as in ExternalCode
                                    myXmlWriter.WriteStartElement("PermissionCode2")
                                    ' Files whose Special is "JDE_VALROBEX_ADV.PERMISSION3" use the
                                    ' seven-digit ranges in PermissionCode2; all other files use
                                    ' the five-digit ranges.
                                    If oBabelFile.Special = "JDE_VALROBEX_ADV.PERMISSION3" Then
                                        ' For PERMISSION3 files, PermissionCode2 uses the
                                        ' seven-digit ranges while ExternalCode keeps the
                                        ' five-digit ones.
                                        If oPayment.I_Account = sOBlongo And oPayment.I_Client = sOBnewlongo Then
                                            myXmlWriter.WriteString("3000000-7999999")
                                        Else
                                            myXmlWriter.WriteString("1000000-2999999")
                                        End If
                                    Else
                                        If oPayment.I_Account = sOBlongo And oPayment.I_Client = sOBnewlongo Then
                                            myXmlWriter.WriteString("30000-79999")
                                        Else
                                            myXmlWriter.WriteString("10000-29999")
                                        End If
                                    End If
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("PriorityIndex")
                                    myXmlWriter.WriteString(oPayment.ExtraD3)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)


                                    sName = oPayment.DATE_Payment
                                    myXmlWriter.WriteStartElement("RowApproveIterationCount")
                                    myXmlWriter.WriteString(oPayment.ExtraD2)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("Module")
                                    ' E_Name is written as the module name.
                                    myXmlWriter.WriteString(oPayment.E_Name)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)
                                    'Close Item
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    bExportoPayment = True
                                    oPayment.Exported = True
                                    ' On the second round the pair equals the stored values, so
                                    ' the loop ends after the high Item.
                                    If oPayment.I_Account = sOBlongo And oPayment.I_Client = sOBnewlongo Then
                                        Exit Do
                                    End If

                                    ' Storing the pair makes the next round of the same payment
                                    ' take the high branch.
                                    sOBlongo = oPayment.I_Account
                                    sOBnewlongo = oPayment.I_Client
                                Loop
                                ' Stores the pair again after the loop, so the next payment is
                                ' compared with this one.
                                sOBlongo = oPayment.I_Account
                                sOBnewlongo = oPayment.I_Client
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile

            End Using

            xRootNode = Nothing
            xDocument.Save(sFILE_Name)
            xDocument = Nothing

            If Not bExportoPayment Then
                oFsDelete = New Scripting.FileSystemObject
                oFsDelete.DeleteFile(sFILE_Name, True)
            Else
                oFsDelete = New Scripting.FileSystemObject
            End If

        Catch e As System.Exception

            Throw New Payment.PaymentException("Function: WriteValrobexJDE_AdvancedPermissionss" & vbNewLine & e.Message, e, oPayment, "", sFILE_Name)

        Finally
            If Not xRootNode Is Nothing Then
                xRootNode = Nothing
            End If
            If Not xDocument Is Nothing Then
                xDocument = Nothing
            End If
            If Not oFsDelete Is Nothing Then
                oFsDelete = Nothing
            End If
        End Try

        ' Reached only when no exception escaped.
        WriteValrobexJDE_AdvancedPermissions = True

    End Function

    ''' <summary>
    ''' Writes the same one-or-two Item permissions as WriteValrobexJDE_AdvancedPermissions for
    ''' payments that are not Exported. ExternalCode and PermissionCode2 always use the seven-digit
    ''' ranges, whatever the file's Special setting.
    ''' </summary>
    Function WriteValrobexJDE_AdvancedPermissions_XLedger(ByRef oBabelFiles As BabelFiles, ByRef bVB_MultiFiles As Boolean, ByRef sFILE_Name As String) As Boolean

        Dim oBabelFile As BabelFile
        Dim oPayment As Payment
        Dim oBatch As Batch

        Dim xDocument As System.Xml.XmlDocument
        Dim xDeclaration As System.Xml.XmlDeclaration
        Dim xRootNode As System.Xml.XmlElement

        Dim oFsDelete As Scripting.FileSystemObject
        Dim bExportoPayment As Boolean
        Dim sName As String
        Dim sOBlongo As String = ""
        Dim sOBnewlongo As String = ""

        Try

            'XML created on the fly.
            xDocument = New System.Xml.XmlDocument
            xDocument.PreserveWhitespace = True

            xDeclaration = xDocument.CreateXmlDeclaration("1.0", "UTF-8", "yes")
            xRootNode = xDocument.CreateElement("DocumentElement")

            xDocument.InsertBefore(xDeclaration, xDocument.DocumentElement)
            xDocument.AppendChild(xRootNode)
            ' xsi is required if you post to the local Axapta file system
            Dim xsiString As String = "http://www.w3.org/2001/XMLSchema-instance"
            xRootNode.SetAttribute("xmlns:xsi", xsiString)

            Using myXmlWriter As XmlWriter = xRootNode.CreateNavigator().AppendChild()

                myXmlWriter.WriteString(vbNewLine)


                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.Exported = False Then
                                ' Same one-or-two Item rule as in
                                ' WriteValrobexJDE_AdvancedPermissions, but ExternalCode and
                                ' PermissionCode2 always use the seven-digit ranges.
                                Do

                                    myXmlWriter.WriteStartElement("Item")
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("Company")
                                    myXmlWriter.WriteString(oPayment.I_Client)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("ExternalCode")
                                    If oPayment.I_Account = sOBlongo And oPayment.I_Client = sOBnewlongo Then
                                        ' A repeat of the previous account and client gets the
                                        ' high seven-digit range, and a new pair gets the low one.
                                        myXmlWriter.WriteString(oPayment.I_Account & "-" & oPayment.REF_Own & "-3000000-7999999")
                                    Else
                                        myXmlWriter.WriteString(oPayment.I_Account & "-" & oPayment.REF_Own & "-1000000-2999999")
                                    End If
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("Limit")
                                    myXmlWriter.WriteString(oPayment.ExtraD1) ' Beløpskontroll
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("LoginAccount")
                                    myXmlWriter.WriteString(oPayment.I_Account)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("PermissionCode1")
                                    If oPayment.I_Account = sOBlongo And oPayment.I_Client = sOBnewlongo Then
                                        myXmlWriter.WriteString(oPayment.REF_Own)
                                    End If
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    'This must span the same range as in ExternalCode
                                    myXmlWriter.WriteStartElement("PermissionCode2")
                                    If oPayment.I_Account = sOBlongo And oPayment.I_Client = sOBnewlongo Then
                                        myXmlWriter.WriteString("3000000-7999999")
                                    Else
                                        myXmlWriter.WriteString("1000000-2999999")
                                    End If
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("PriorityIndex")
                                    myXmlWriter.WriteString(oPayment.ExtraD3)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)


                                    sName = oPayment.DATE_Payment
                                    myXmlWriter.WriteStartElement("RowApproveIterationCount")
                                    myXmlWriter.WriteString(oPayment.ExtraD2)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    myXmlWriter.WriteStartElement("Module")
                                    myXmlWriter.WriteString(oPayment.E_Name)
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)
                                    'Close Item
                                    myXmlWriter.WriteEndElement()
                                    myXmlWriter.WriteString(vbNewLine)

                                    bExportoPayment = True
                                    oPayment.Exported = True
                                    ' As in the other permissions writer, the first round stores
                                    ' the pair and the second round exits after the high Item.
                                    If oPayment.I_Account = sOBlongo And oPayment.I_Client = sOBnewlongo Then
                                        Exit Do
                                    End If

                                    sOBlongo = oPayment.I_Account
                                    sOBnewlongo = oPayment.I_Client
                                Loop
                                sOBlongo = oPayment.I_Account
                                sOBnewlongo = oPayment.I_Client
                            End If
                        Next oPayment
                    Next oBatch
                Next oBabelFile

            End Using

            xRootNode = Nothing
            xDocument.Save(sFILE_Name)
            xDocument = Nothing

            If Not bExportoPayment Then
                oFsDelete = New Scripting.FileSystemObject
                oFsDelete.DeleteFile(sFILE_Name, True)
            Else
                oFsDelete = New Scripting.FileSystemObject
            End If

        Catch e As System.Exception

            Throw New Payment.PaymentException("Function: WriteValrobexJDE_AdvancedPermissionss" & vbNewLine & e.Message, e, oPayment, "", sFILE_Name)

        Finally
            If Not xRootNode Is Nothing Then
                xRootNode = Nothing
            End If
            If Not xDocument Is Nothing Then
                xDocument = Nothing
            End If
            If Not oFsDelete Is Nothing Then
                oFsDelete = Nothing
            End If
        End Try

        ' Reached only when no exception escaped.
        WriteValrobexJDE_AdvancedPermissions_XLedger = True

    End Function


    ' new date: 20171031
    Private Function Valrobex_ValidateISO20022Characters(ByVal s As String) As String
        ' These locals fix the fault handling, the error prefix and the unknown-character flag
        ' passed to CheckForValidCharacters, so callers pass only the string.
        Dim sSWIFTAdditionalCharactersToAllow As String = ""
        Dim bAllowFaultyCharacters As Boolean = False
        Dim sSpecificErrorMessageToPrepend As String = ""
        Dim bTreatUnknownCharsAsError As Boolean = False

        ' Chr(34) adds the double quote, which cannot be written inside the literal directly. The
        ' function returns what CheckForValidCharacters gives for s with these characters allowed
        ' in addition.
        sSWIFTAdditionalCharactersToAllow = "|öäÖÄ§|!@#£¤$%€&/{([)]=}?+`\áàèéòóùúÀÁÈÉÒÓÙÚÊÊüÜ~e*;,:._-+:" & Chr(34) & "'"

        ' The result of CheckForValidCharacters is returned unchanged.
        Valrobex_ValidateISO20022Characters = CheckForValidCharacters(s, True, True, bAllowFaultyCharacters, True, sSWIFTAdditionalCharactersToAllow, False, sSpecificErrorMessageToPrepend, bTreatUnknownCharsAsError)

    End Function

End Module
