' Applies customer-specific adjustments to a tree of imported payment files (files, then batches,
' then payments, then invoices and free texts) and writes plain-text logs under c:\slett. The
' routines change payment codes, dates, KID references, accounts, addresses and currencies in
' place, remove payments or free texts, set a batch reference, or count OCR invoices by account
' and KID length. A separate routine checks the semicolon count in the first line of each import
' file and renames the file when the count differs. Each routine walks the collections it is given
' and depends on no state left by another.
Option Strict Off
Option Explicit On

Imports valdeNia
Imports Scripting

Partial Module TreatSpecial

    ''' <summary>
    ''' Writes every payment whose receiving account starts with "08" to 0800.txt. Then, in every
    ''' batch, it logs each payment flagged Exported to CDVfeil.txt and removes it from its batch.
    ''' Both files are overwritten on each run.
    ''' </summary>
    Public Function TreatRalreto(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short) As Boolean
        Dim iCount As Integer
        Dim nxj As Integer
        'THE OLD LIKE IN BB10 - SAVE THE OLD CDV
        FileOpen(1, "c:\slett\0800.txt", OpenMode.Output)
        ' First pass only reads the payments and removes nothing, so it also lists "08" payments
        ' that the second pass will remove.
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                For Each oPayment In oBatch.Payments
                    If Left(oPayment.E_Account, 2) = "08" Then
                        ' WriteLine puts quotes around the string. Str gives a positive amount a
                        ' leading space, and the amount is then padded to 15 characters after a
                        ' 30-character name.
                        WriteLine(1, oPayment.E_Account & " " & PadRight(oPayment.E_Name, 30, " ") & PadLeft(Str(oPayment.MON_InvoiceAmount), 15, " "))
                    End If
                Next oPayment
            Next oBatch
        Next oBabelFile
        ' File number 1 must be closed here because the next step opens it again for a different
        ' file.
        FileClose(1)
        'THE EXPORTED PAYMENTS ARE LOGGED AND REMOVED
        FileOpen(1, "c:\slett\CDVfeil.txt", OpenMode.Output)
        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                iCount = oBatch.Payments.Count
                ' Runs from the last index down to 1 so that removing item nxj does not shift the
                ' payments still to be visited. With 3 payments, removing item 3 and then item 2
                ' leaves item 1 at its position.
                For nxj = iCount To 1 Step -1
                    oPayment = oBatch.Payments.Item(nxj)
                    If oPayment.Exported = True Then
                        WriteLine(1, oPayment.E_Account & " " & PadRight(oPayment.E_Name, 30, " ") & PadLeft(Str(oPayment.MON_InvoiceAmount), 15, " "))
                        ' Just remove this payment
                        oBatch.Payments.Remove(nxj)
                    End If

                Next nxj

            Next oBatch
        Next oBabelFile
        FileClose(1)

        TreatRalreto = True

    End Function
    ''' <summary>
    ''' Normalises every payment: past dates become today, the paycode becomes 150, or 301 when an
    ''' invoice ends up with a KID, and Z-prefixed free texts are turned into KIDs. For
    ''' non-international payments it maps EUR to DKK and moves a numeric first address line into
    ''' the account field. sSpecial selects the variants "TRIBE_DK" and "LORROTRA".
    ''' </summary>
    Public Function TreatTribeHotel(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short, ByRef sSpecial As String) As Boolean
        Dim sTxt As String
        Dim nxj As Integer

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches

                For Each oPayment In oBatch.Payments

                    ' All dates in the past should be set to today
                    If Val(oPayment.DATE_Payment) < Val(Year(Now) & Right("0" & Month(Now), 2) & Right("0" & DateAndTime.Day(Now), 2)) Then
                        ' Builds today as yyyyMMdd, padding month and day with Right("0" & n, 2),
                        ' so month 3 becomes "03". Val then compares the two 8-digit numbers,
                        ' which follow date order. An empty or non-numeric date gives Val 0, which
                        ' is lower, so it is replaced as well.
                        oPayment.DATE_Payment = Year(Now) & Right("0" & Month(Now), 2) & Right("0" & DateAndTime.Day(Now), 2)
                    End If

                    ' All payments should be paycode 150
                    '------------------------------------
                    oPayment.PayCode = "150"

                    ' Part of KID inserted into KID-field like before....
                    ' Debtors use Unique_ID as KID
                    For Each oInvoice In oPayment.Invoices
                        For Each oFreeText In oInvoice.Freetexts
                            ' A free text counts as a KID only if it starts with "Z" and the next
                            ' 8 characters pass vbIsNumeric. The KID then takes all the trimmed
                            ' text after the Z, not just those 8 characters. If several lines
                            ' match, the last one wins.
                            sTxt = oFreeText.Text
                            ' Find lines starting with Z
                            ' and consisting of an 8-digit number
                            ' -------------------------------------------------------------------------------
                            If Left$(sTxt, 1) = "Z" And vbIsNumeric(Mid$(sTxt, 2, 8), "") = True Then
                                ' Straight conversion to old NETS-format
                                oInvoice.Unique_Id = Trim$(Mid$(sTxt, 2))
                                ' 12.10.2010  Miderel only, not Sparebank 1
                                If sSpecial = "TRIBE_DK" Then
                                    ' Runs once for each matching free text. It copies the first
                                    ' address line into the account before the address-shifting
                                    ' step further down, which only applies to non-international
                                    ' payments.
                                    oPayment.E_Account = oPayment.E_Adr1

                                End If
                            End If
                        Next oFreeText
                        ' Invoices with KID get paycode 301
                        If oInvoice.Unique_Id <> "" Then
                            ' Overrides the 150 set above for the whole payment as soon as any
                            ' invoice has a KID. This includes a KID that was already on the
                            ' invoice before the free texts were read.
                            oPayment.PayCode = "301"
                            ' KIDs starting with 01, 73 or 75 keep their free texts. Any other
                            ' KID, including one shorter than two characters, has them all
                            ' removed.
                            Select Case Left(oInvoice.Unique_Id, 2)
                                Case "01", "73", "75"
                                    'Do nothing
                                Case Else
                                    ' Remove all freetexts for this invoice
                                    For nxj = oInvoice.Freetexts.Count To 1 Step -1
                                        ' Removes from the highest index down to 1, so the count
                                        ' read at the start of the loop stays valid.
                                        oInvoice.Freetexts.Remove(nxj)
                                    Next nxj
                            End Select
                        End If
                    Next oInvoice

                    ' For local payments to Denmark
                    '-------------------------------
                    ' Replace MON_TransferedCurrency to DKK
                    If oPayment.PayType <> "I" Then
                        ' Only payments whose PayType is not "I" get here. EUR and DKK, in any
                        ' letter case, are both set to DKK for the transfer and the invoice
                        ' currency, and every other currency is left as it is.
                        Select Case UCase(oPayment.MON_TransferCurrency)
                            Case "EUR", "DKK"
                                oPayment.MON_TransferCurrency = "DKK"
                                oPayment.MON_InvoiceCurrency = "DKK"
                        End Select
                        ' Kontonummer ligger i E_Adr1, skal legges i E_Account
                        If sSpecial = "LORROTRA" Then
                            ' If the first address line is numeric, it becomes the account and the
                            ' second line moves up into its place. Otherwise the address stays as
                            ' it is. This branch copies the value without trimming.
                            If vbIsNumeric(oPayment.E_Adr1, "") Then
                                oPayment.E_Account = oPayment.E_Adr1
                                If oPayment.E_Adr2 <> "" Then
                                    oPayment.E_Adr1 = oPayment.E_Adr2
                                    oPayment.E_Adr2 = ""
                                Else
                                    oPayment.E_Adr1 = ""
                                End If
                            End If
                        Else
                            ' Same shift as the LORROTRA branch, except that the account is
                            ' trimmed. Note that for TRIBE_DK the account may already have been
                            ' set from E_Adr1 inside the free-text loop.
                            If vbIsNumeric(oPayment.E_Adr1, "") Then
                                oPayment.E_Account = Trim$(oPayment.E_Adr1)
                                If oPayment.E_Adr2 <> "" Then
                                    oPayment.E_Adr1 = oPayment.E_Adr2
                                    oPayment.E_Adr2 = ""
                                Else
                                    oPayment.E_Adr1 = ""
                                End If
                            End If
                        End If
                    End If

                Next oPayment
            Next oBatch
        Next oBabelFile


        TreatTribeHotel = True

    End Function
    ''' <summary>
    ''' Sets each non-empty batch's REF_Own to the last 9 characters of its first payment's
    ''' I_Account. This happens only when the output file setup of that first payment has Enum_ID
    ''' 12. An account shorter than 9 characters is copied whole.
    ''' </summary>
    Public Function TreatSpecialMatchingALRETIX(ByRef oBabelFiles As BabelFiles) As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                ' Batches without payments are skipped. The first payment's output setup decides
                ' for the whole batch.
                If oBatch.Payments.Count > 0 AndAlso oBabelFiles.VB_Profile.FileSetups(oBatch.Payments.Item(1).VB_FilenameOut_ID).Enum_ID = 12 Then
                    ' Last 9 digits
                    oBatch.REF_Own = Right(oBatch.Payments.Item(1).I_Account, 9)
                End If
            Next oBatch
        Next oBabelFile
        oBatch = Nothing
        oBabelFile = Nothing
        TreatSpecialMatchingALRETIX = True

    End Function
    ''' <summary>
    ''' Shows a critical message box and returns False without touching any payment.
    ''' </summary>
    Public Function TreatFenbeTix(ByRef oBabelFiles As BabelFiles, ByRef iFileSetup_ID As Short) As Boolean
        MsgBox("The function TreatFenbeTix is not yet converted to vb.net" & vbCrLf & vbCrLf & "Please contact Northwind Software", vbCritical, "Function not available")
        Return False
    End Function
    ''' <summary>
    ''' Counts the invoices in OCR batches, grouped by receiving account and KID length. It also
    ''' tallies KID lengths into fixed counters for a few specific accounts and for all other
    ''' accounts, and appends the results to KIDLog.dat. The payments are only read, never changed.
    ''' </summary>
    Public Function TreatFenbeTixCountOCRItems(ByVal oBabelFiles As BabelFiles, ByVal iFileSetup_ID As Integer) As Boolean

        ' Summerise number of OCR-items pr account and KID-length
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice

        Dim i As Integer
        Dim sJL_X, sJL_LF As String
        Dim iAccountNumber As Integer
        Dim eBet As valdeNia.Client
        Dim vTmpArr() As String
        Dim sTmpStr, sFreetext As String
        Dim lCounter, lLen, nxj As Long
        Dim bOCR As Boolean
        Dim lIndex, nzi, Row, col As Integer
        Dim sFilename As String
        Dim bAccountHit, bDoExport As Boolean
        Dim sTmp, sList As String

        Dim lShortToALand As Long
        Dim bGroup As Boolean
        Dim sAccountnumber As String
        Dim sFormatCodes As String

        Dim sEInvoice As String


        Dim lTotalCount As Long
        Dim lCount1 As Long
        Dim lCount2 As Long
        Dim lCount3 As Long
        Dim lCount4 As Long
        Dim lCount5 As Long
        Dim lCount6 As Long
        Dim lCount7 As Long
        Dim lCount8 As Long
        Dim lCount9 As Long
        Dim lCount10 As Long
        Dim lCount11 As Long
        Dim lCount12 As Long
        Dim lCount13 As Long
        Dim lCount14 As Long
        Dim lCount15 As Long
        Dim lCount16 As Long
        Dim lCount17 As Long
        Dim lCount18 As Long
        Dim lCount19 As Long
        Dim lCount20 As Long
        Dim lCount21 As Long


        Dim iFile As Integer

        Dim dKontoArray(,) As Double
        Dim dAmount As Double
        Dim dKidLen As Double
        Dim bNewSekv As Boolean
        Dim bFirstRecord As Boolean

        iFile = FreeFile()
        iFile = 1
        ' Start KID-summering
        FileOpen(iFile, "c:\slett\KIDLog.dat", OpenMode.Append, OpenAccess.Write)
        ' The log is opened in Append mode, so each run adds a new block after the output of
        ' earlier runs.
        WriteLine(iFile, "Start av TreatSpecial")


        lTotalCount = 0
        lCount1 = 0
        lCount2 = 0
        lCount3 = 0
        lCount4 = 0
        lCount5 = 0
        lCount6 = 0
        lCount7 = 0
        lCount8 = 0
        lCount9 = 0
        lCount10 = 0
        lCount11 = 0
        lCount12 = 0
        lCount13 = 0
        lCount14 = 0
        lCount15 = 0
        lCount16 = 0
        lCount17 = 0
        lCount18 = 0
        lCount19 = 0
        lCount20 = 0
        lCount21 = 0

        ' Row 0 holds the account as a number, row 1 the KID length and row 2 the count, with one
        ' column per distinct pair. The single starting column is filled by the first invoice.
        ReDim dKontoArray(2, 0)

        bFirstRecord = True

        For Each oBabelFile In oBabelFiles
            For Each oBatch In oBabelFile.Batches
                If oBatch.Payments.Count > 0 Then
                    ' Whether the batch is OCR is decided only from the first payment's PayCode,
                    ' and every payment in that batch is then counted.
                    If IsOCR(oBatch.Payments.Item(1).PayCode) Then
                        For Each oPayment In oBatch.Payments
                            For Each oInvoice In oPayment.Invoices
                                ' New 13.07.2012
                                ' Summarize all KID-lenghts
                                lTotalCount = lTotalCount + 1
                                bNewSekv = True
                                ' The account is converted to a number, so leading zeros are
                                ' dropped and "0123" groups with "123". An empty or non-numeric
                                ' I_Account is read by Val and counts as its leading digits, or 0.
                                dAmount = Val(oPayment.I_Account)
                                ' A missing KID has length 0 and forms its own group for that
                                ' account.
                                dKidLen = Len(oInvoice.Unique_Id)

                                If Not bFirstRecord Then
                                    ' Linear search for a column whose account and KID length both
                                    ' match. A hit adds 1 to its count and stops the search.
                                    For i = 0 To UBound(dKontoArray, 2)
                                        If dAmount = dKontoArray(0, i) Then
                                            If dKidLen = dKontoArray(1, i) Then
                                                dKontoArray(2, i) = dKontoArray(2, i) + 1
                                                bNewSekv = False
                                                Exit For
                                            End If
                                        End If
                                    Next i
                                Else : bNewSekv = True
                                End If

                                If bNewSekv Then
                                    If bFirstRecord Then
                                        ' The first invoice fills the preallocated column 0
                                        ' instead of growing the array.
                                        dKontoArray(0, 0) = dAmount
                                        dKontoArray(1, 0) = dKidLen
                                        dKontoArray(2, 0) = 1
                                        bFirstRecord = False
                                    Else
                                        ' No match was found, so the For loop ran to completion
                                        ' and left i at UBound + 1. Adding column i therefore
                                        ' appends exactly one new column. With 2 existing columns,
                                        ' i is 2 and the array grows to columns 0 to 2.
                                        ReDim Preserve dKontoArray(2, i)
                                        dKontoArray(0, i) = dAmount
                                        dKontoArray(1, i) = dKidLen
                                        dKontoArray(2, i) = 1
                                    End If
                                End If


                                ' 21.10.2010 First made for Miderel (001-force)
                                ' Keep track of number of Norwegian FI's pr account and KID-length
                                Select Case oPayment.I_Account
                                    ' Each invoice increments exactly one of the fixed counters,
                                    ' chosen by the exact I_Account string (before the Val
                                    ' conversion) and then by the length of its KID.
                                    Case "60050630202"
                                        Select Case Len(oInvoice.Unique_Id)
                                            Case 15
                                                lCount14 = lCount14 + 1
                                            Case 20
                                                lCount15 = lCount15 + 1
                                            Case 25
                                                lCount16 = lCount16 + 1
                                            Case Else
                                                lCount17 = lCount17 + 1
                                        End Select
                                    Case "90412256483"
                                        Select Case Len(oInvoice.Unique_Id)
                                            Case 15
                                                lCount1 = lCount1 + 1

                                            Case 16
                                                lCount2 = lCount2 + 1
                                            Case 17
                                                lCount3 = lCount3 + 1
                                            Case 20
                                                lCount4 = lCount4 + 1
                                            Case 22
                                                lCount5 = lCount5 + 1
                                            Case Else
                                                lCount6 = lCount6 + 1
                                        End Select
                                    Case "90412257277"
                                        Select Case Len(oInvoice.Unique_Id)
                                            Case 12
                                                lCount7 = lCount7 + 1
                                            Case 17
                                                lCount8 = lCount8 + 1

                                            Case 22
                                                lCount9 = lCount9 + 1

                                            Case 23
                                                lCount10 = lCount10 + 1

                                            Case Else
                                                lCount11 = lCount11 + 1

                                        End Select
                                    Case "90412257595"
                                        Select Case Len(oInvoice.Unique_Id)
                                            Case 25
                                                lCount12 = lCount12 + 1
                                            Case Else
                                                lCount13 = lCount13 + 1
                                        End Select
                                    Case Else
                                        Select Case Len(oInvoice.Unique_Id)
                                            Case 15
                                                lCount18 = lCount18 + 1

                                            Case 20
                                                lCount19 = lCount19 + 1
                                            Case 25
                                                lCount20 = lCount20 + 1
                                            Case Else
                                                lCount21 = lCount21 + 1
                                        End Select
                                End Select
                            Next oInvoice
                        Next oPayment
                    End If
                End If
            Next oBatch
        Next oBabelFile

        ' Writes the grand total, then one line per account and KID-length group in the order they
        ' were first seen, then the total again.
        WriteLine(iFile, "Totalt: " & Str(lTotalCount))
        For i = 0 To UBound(dKontoArray, 2)
            WriteLine(iFile, "Konto: " & Str(dKontoArray(0, i)) & "  KID-lengde: " & Str(dKontoArray(1, i)) & "  Antall: " & Str(dKontoArray(2, i)))
        Next i
        WriteLine(iFile, "Totalt: " & Str(lTotalCount))

        ' End KID-summering ------------------------------------


        WriteLine(iFile, "56483_15: " & Str(lCount1))
        ' Each label is the last five digits of the account followed by the KID length. Only the
        ' counters listed here are written to the log.
        WriteLine(iFile, "56483_16: " & Str(lCount2))
        WriteLine(iFile, "56483_17: " & Str(lCount3))
        WriteLine(iFile, "56483_20: " & Str(lCount4))
        WriteLine(iFile, "56483_22: " & Str(lCount5))
        WriteLine(iFile, "56483_Else: " & Str(lCount6))

        WriteLine(iFile, "57277_12: " & Str(lCount7))
        WriteLine(iFile, "57277_17: " & Str(lCount8))
        WriteLine(iFile, "57277_22: " & Str(lCount9))
        WriteLine(iFile, "57277_23: " & Str(lCount10))
        WriteLine(iFile, "57277_Else: " & Str(lCount11))

        WriteLine(iFile, "57595_25: " & Str(lCount12))
        WriteLine(iFile, "57595_Else: " & Str(lCount13))

        WriteLine(iFile, "Else_15: " & Str(lCount18))
        WriteLine(iFile, "Else_20: " & Str(lCount19))
        WriteLine(iFile, "Else_25: " & Str(lCount20))
        WriteLine(iFile, "Else_Else: " & Str(lCount21))

        FileClose(iFile)

        TreatFenbeTixCountOCRItems = True
    End Function
    Public Function TreatSpecialMatchingNORLALIX(ByRef oBabelFiles As BabelFiles) As Boolean

    End Function
    ''' <summary>
    ''' For each import file listed in column 1 of aImportInformation, reads only the header line.
    ''' If that line does not contain exactly 14 semicolons, the file is renamed in its folder by
    ''' adding the prefix "BB". The other columns are not used.
    ''' </summary>
    Public Function TreatSpecialZentalorForVelvera(ByRef aImportInformation As String(,)) As Boolean

        Dim fs As Scripting.FileSystemObject
        Dim tsInputFile As Scripting.TextStream
        Dim sLine As String
        Dim sPath, sName As String
        Dim iLen1, iLen2 As Short
        Dim i As Integer

        ' aImportInformation(1, i) = sInFilename
        ' aImportInformation(2, i) = .ProfileName
        ' aImportInformation(3, i) = CStr(.Company_ID)
        ' aImportInformation(4, i) = CStr(.Division_ID)
        ' aImportInformation(5, i) = CStr(.Branch_ID)
        ' aImportInformation(6, i) = CStr(FileSetup_ID)
        ' aImportInformation(7, i) = CStr(Client_ID)

        For i = 0 To UBound(aImportInformation, 2)

            ' A new FileSystemObject is created for each file. The last one is released after the
            ' loop.
            fs = New Scripting.FileSystemObjectClass
            tsInputFile = fs.OpenTextFile(aImportInformation(1, i), IOMode.ForReading, False)
            sLine = tsInputFile.ReadLine
            ' The number of semicolons is the drop in length after removing them. A 60-character
            ' header that shrinks to 46 has 14 semicolons and is left alone.
            iLen1 = Len(sLine)
            sLine = Replace(sLine, ";", "")
            ' if header doesn't have 14 semicolons, the file is renamed with the prefix BB
            If Not (iLen1 - Len(sLine) = 14) Then
                ' Splits at the last backslash, so the BB prefix goes on the file name and not on
                ' the folder. With no backslash, the path is empty and the whole name gets the
                ' prefix.
                iLen2 = InStrRev(aImportInformation(1, i), "\")
                sPath = Left$(aImportInformation(1, i), iLen2)
                sName = Mid$(aImportInformation(1, i), iLen2 + 1)
                ' The stream is closed before MoveFile so the file is no longer held open when it
                ' is renamed.
                tsInputFile.Close()
                tsInputFile = Nothing
                fs.MoveFile(aImportInformation(1, i), sPath & "BB" & sName)
            Else
                tsInputFile.Close()
                tsInputFile = Nothing
            End If
        Next i

        ' The stream is already closed in both branches of the loop, so this check only releases a
        ' stream that is still open.
        If Not tsInputFile Is Nothing Then
            tsInputFile.Close()
            tsInputFile = Nothing
        End If
        If Not fs Is Nothing Then
            fs = Nothing
        End If

    End Function

End Module
