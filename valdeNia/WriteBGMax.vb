' Writes fixed-width 80-character BGMax records for selected payments, appending them to a text
' file. A new file gets a 01 header. Each deposit group gets an 05 opening record, a 20 or 21
' record per unexported invoice (plus 26, 27 and 28 name and address records for
' DRANONEX_INCOMING) and a closing 15 record, and a 70 trailer ends the run. WriteBGMaxFile drives
' the flow, and the other functions each build one record while sharing module-level counters with
' it. Because WriteBGMaxOppningspost resets group totals, WriteBGMaxPayment adds to them,
' WriteBGMaxIsattningspost reads them and WriteBGMaxFileEnd reads file counters, records must be
' built in that order. Option Compare Text makes every string comparison and InStr search here
' case-insensitive.
Option Compare Text
Module WriteBGMax
    ''' <summary>
    ''' Holds each record string between building it and writing it to the output stream.
    ''' </summary>
    Dim sLine As String
    ''' <summary>
    ''' WriteBGMaxFile declares its own local oBatch, so its batch loops do not touch this field.
    ''' </summary>
    Dim oBatch As Batch
    ''' <summary>
    ''' Signed sum of invoice amounts since the last 01 header was built; WriteBGMaxFileStart clears
    ''' it and WriteBGMaxPayment adds to it.
    ''' </summary>
    Dim nFileSumAmount As Double
    ''' <summary>
    ''' Count of 20 records (non-negative amounts); written as the first count of the 70 trailer and
    ''' used to decide whether the trailer is written at all.
    ''' </summary>
    Dim nFileNoRecords As Double
    ''' <summary>
    ''' These three counters are reset at the start of every WriteBGMaxFile call.
    ''' </summary>
    Dim nFileNoAvdragsRecords As Double = 0
    ''' <summary>
    ''' Written as the third count of the 70 trailer.
    ''' </summary>
    Dim nFileNoExtraRefRecords As Double = 0
    ''' <summary>
    ''' Signed sum of the current deposit group, cleared by WriteBGMaxOppningspost and written as an
    ''' absolute value in the 15 record.
    ''' </summary>
    Dim nBatchSumAmount As Double
    ''' <summary>
    ''' Count of 20 and 21 records in the current group; it also decides whether a 15 record closes
    ''' the group and whether the next group gets its own 05 record.
    ''' </summary>
    Dim nBatchNoRecords As Double
    Dim sPayNumber As String
    ''' <summary>
    ''' When the output file does not exist, the first BabelFile with selected payments writes the
    ''' 01 header, and the first 05 record then sets this so no later BabelFile in the call writes
    ''' another.
    ''' </summary>
    Dim bFileStartWritten As Boolean
    ''' <summary>
    ''' Count of 15 records, written as the last count of the 70 trailer.
    ''' </summary>
    Dim nNoOfInsattningsposter As Double = 0
    ''' <summary>
    ''' Special value of the BabelFile being processed; the record builders read it to choose the
    ''' DRANONEX_INCOMING layouts.
    ''' </summary>
    Dim sSpecial As String = ""

    ''' <summary>
    ''' Appends records for every payment that has format iFormat_ID and is neither cancelled nor
    ''' exported. When bMultiFiles is set, the payment must also belong to sI_Account or sClientNo
    ''' and carry sOwnRef after "&amp;?" in REF_Own. Selected payments and their invoices are marked
    ''' Exported, so a second call with the same arguments selects nothing. Failures surface as a
    ''' PaymentException, not as False.
    ''' </summary>
    Function WriteBGMaxFile(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sAdditionalID As String, ByVal sClientNo As String) As Boolean

        Dim oFs As Scripting.FileSystemObject = New Scripting.FileSystemObject
        Dim oTrFile As Scripting.TextStream = Nothing


        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment = Nothing
        Dim oInvoice As Invoice

        Dim sOwnRefToUse As String
        Dim i As Double
        Dim j As Double
        Dim bx As Boolean
        Dim by As Boolean
        Dim bz As Boolean

        Dim sI_Account_Profile As String = ""
        Dim sPaymentI_Account As String = ""
        Dim sPaymentE_Account As String = ""
        Dim bOpeningBatch As Boolean = False
        Dim bOpeningWrittenThisCall As Boolean = False
        Dim sDate As String = ""
        Dim iPayType As Integer
        Dim sPayType As String
        Dim sCurrency As String = ""
        Dim sI_Text As String = ""
        Dim sE_Name As String = ""
        Dim sE_Addr As String = ""
        Dim sZip As String = ""

        Try
            ' Reset on every call, so the closing records are written only when this call produced
            ' at least one 20 or 21 record.
            nFileNoRecords = 0
            nFileNoAvdragsRecords = 0
            nFileNoExtraRefRecords = 0
            nNoOfInsattningsposter = 0
            nBatchSumAmount = 0
            nBatchNoRecords = 0

            sI_Account_Profile = "--------------------"

            'Open outputfile - append
            If Len(Dir(sFilenameOut)) > 0 Then
                bFileStartWritten = True
            Else
                bFileStartWritten = False
            End If

            oTrFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' Each BabelFile is first scanned for at least one selected payment; only then are the
            ' header and its batches written.
            For Each oBabel In oBabelFiles

                bx = False
                ' Set before any record builder runs for this BabelFile, since the builders read
                ' it.
                sSpecial = oBabel.Special

                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not oPayment.Cancel And Not oPayment.Exported Then
                                If bMultiFiles Then
                                    ' The account or client match only narrows the set; the own
                                    ' reference must still match as well.
                                    If oPayment.I_Account = sI_Account Or oPayment.VB_ClientNo = sClientNo Then
                                        If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                            ' The own reference is the text after "&?"; for
                                            ' "ABC&?XY", Len is 7 and InStr is 4, so Right takes 7
                                            ' - 4 - 1 = 2 characters, giving "XY".
                                            sOwnRefToUse = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                        Else
                                            sOwnRefToUse = vbNullString
                                        End If
                                        If sOwnRefToUse = sOwnRef Then
                                            bx = True
                                        End If
                                    End If
                                Else
                                    bx = True
                                End If
                            End If
                        End If
                        ' The scan stops at the first selected payment, because one is enough to
                        ' process this BabelFile.
                        If bx Then
                            Exit For
                        End If
                    Next 'oPayment
                    If bx Then
                        Exit For
                    End If
                Next 'oBatch

                If bx Then

                    If bFileStartWritten = False Then
                        sLine = WriteBGMaxFileStart()
                        'Add the data to the textstream
                        oTrFile.WriteLine(sLine)
                        sPayNumber = "0"
                    End If
                    'Loop all batches
                    i = 0
                    ' The same selection test runs twice more: per batch to see whether it holds
                    ' any selected payment, then per payment to choose what to write.
                    For Each oBatch In oBabel.Batches
                        by = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not oPayment.Cancel And Not oPayment.Exported Then
                                    If bMultiFiles Then
                                        If oPayment.I_Account = sI_Account Or oPayment.VB_ClientNo = sClientNo Then
                                            If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                sOwnRefToUse = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                            Else
                                                sOwnRefToUse = vbNullString
                                            End If
                                            If sOwnRefToUse = sOwnRef Then
                                                by = True
                                            End If
                                        End If
                                    Else
                                        by = True
                                    End If
                                End If
                            End If
                            If by Then
                                Exit For
                            End If
                        Next
                        If by Then
                            'We have at least one payment
                            i = i + 1
                            'Write all payments here
                            j = 0
                            For Each oPayment In oBatch.Payments
                                bz = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not oPayment.Cancel And Not oPayment.Exported Then
                                        If bMultiFiles Then
                                            If oPayment.I_Account = sI_Account Or oPayment.VB_ClientNo = sClientNo Then
                                                If InStr(oPayment.REF_Own, "&?") <> 0 Then
                                                    sOwnRefToUse = Right(oPayment.REF_Own, Len(oPayment.REF_Own) - InStr(oPayment.REF_Own, "&?") - 1)
                                                Else
                                                    sOwnRefToUse = vbNullString
                                                End If
                                                If sOwnRefToUse = sOwnRef Then
                                                    bz = True
                                                End If
                                            End If
                                        Else
                                            bz = True
                                        End If
                                    Else
                                        ' In a batch that has a selected payment, payments of this
                                        ' format that are cancelled or already exported are marked
                                        ' Exported here without writing anything.
                                        oPayment.Exported = True
                                    End If
                                End If


                                If bz Then
                                    j = j + 1

                                    ' A new deposit group starts when the payment date or transfer
                                    ' currency changes. It also starts on an account change,
                                    ' except for DRANONEX_INCOMING, where one group spans accounts.
                                    ' The empty sDate and sCurrency and the dashed
                                    ' sI_Account_Profile normally send the first selected payment
                                    ' through this branch.
                                    If sDate <> oPayment.DATE_Payment Or sCurrency <> oPayment.MON_TransferCurrency Or (sSpecial <> "DRANONEX_INCOMING" And sI_Account_Profile <> oPayment.I_Account) Then
                                        ' Closes the previous group with its 15 record, using the
                                        ' old date, currency and account still held in the locals.
                                        If nBatchNoRecords > 0 Then

                                            sLine = WriteBGMaxIsattningspost(sI_Account_Profile, sDate, sCurrency)
                                            'Add the data to the textstream
                                            oTrFile.WriteLine(sLine)
                                        End If
                                        ' The group keys are updated even when no new 05 record
                                        ' follows, so the next 15 record reports the latest date,
                                        ' currency and account.
                                        sCurrency = oPayment.MON_TransferCurrency
                                        sI_Account_Profile = oPayment.I_Account
                                        sDate = oPayment.DATE_Payment
                                        bOpeningBatch = False
                                        ' The first group of each call always opens with an 05
                                        ' record.
                                        ' After that, a group opens with an 05 record only when
                                        ' the previous group had records.
                                        If Not bOpeningWrittenThisCall Or nBatchNoRecords > 0 Then

                                            ' Building the 05 record clears nBatchSumAmount and
                                            ' nBatchNoRecords, which keeps each 15 record's totals
                                            ' limited to its own group.
                                            sLine = WriteBGMaxOppningspost(oPayment)
                                            'Add the data to the textstream
                                            oTrFile.WriteLine(sLine)
                                            bOpeningBatch = True
                                            ' Marks the file as started, so no later BabelFile in
                                            ' this call writes a 01 header.
                                            bFileStartWritten = True
                                            bOpeningWrittenThisCall = True
                                        End If
                                    End If
                                    For Each oInvoice In oPayment.Invoices
                                        sI_Text = ""
                                        ' DRANONEX_INCOMING rewrites Unique_Id on the invoice
                                        ' itself, before the Exported check. Leading zeros are
                                        ' removed, and for EUR the last character is dropped
                                        ' unless the id has 5 or 6 characters and starts with 9.
                                        ' Example: 00123457 becomes 123457, then 12345 in EUR,
                                        ' while 912345 stays as it is.
                                        If sSpecial = "DRANONEX_INCOMING" Then
                                            If Not EmptyString(oInvoice.Unique_Id) Then
                                                oInvoice.Unique_Id = RemoveLeadingCharacters(oInvoice.Unique_Id, "0")

                                                If oPayment.MON_InvoiceCurrency = "EUR" AndAlso Not EmptyString(oInvoice.Unique_Id) Then
                                                    If Left(oInvoice.Unique_Id, 1) = "9" And (Len(oInvoice.Unique_Id) = 5 Or Len(oInvoice.Unique_Id) = 6) Then
                                                        ' do nothing
                                                    Else
                                                        oInvoice.Unique_Id = Left(oInvoice.Unique_Id, oInvoice.Unique_Id.Length - 1)
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' Already-exported invoices produce no records but are
                                        ' still marked Exported below.
                                        If oInvoice.Exported = False Then
                                            ' WriteBGMaxPayment adds to the group and file totals
                                            ' while building, so the 15 and 70 records count only
                                            ' invoices written here.
                                            sLine = WriteBGMaxPayment(oPayment, oInvoice)

                                            'Add the data to the textstream
                                            oTrFile.WriteLine(sLine)

                                            ' The name and address records follow each invoice
                                            ' record, so a payment with three unexported invoices
                                            ' repeats them three times.
                                            If sSpecial = "DRANONEX_INCOMING" Then
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    sE_Name = oPayment.E_Name
                                                    ' Cut to 35 characters, the width of the name field
                                                    ' in the 26 record.
                                                    If sE_Name.Length > 35 Then
                                                        sE_Name = sE_Name.Substring(0, 35)
                                                    End If
                                                    sLine = WriteBGMax_SGFEQName(sE_Name)

                                                    'Add the data to the textstream
                                                    oTrFile.WriteLine(sLine)
                                                End If

                                                sE_Name = ""
                                                sE_Addr = ""

                                                ' The 27 line takes the first non-empty of E_Adr1
                                                ' and E_Adr2, and the 28 line takes the first later
                                                ' one of E_City, E_Adr2 and E_Adr3. For example,
                                                ' empty Adr1, Adr2 "Main St" and City "Oslo" give
                                                ' "Main St" and "Oslo".
                                                If Not EmptyString(oPayment.E_Adr1) Then
                                                    sE_Name = oPayment.E_Adr1.Trim()
                                                    If Not EmptyString(oPayment.E_City) Then
                                                        sE_Addr = oPayment.E_City.Trim()
                                                    Else
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sE_Addr = oPayment.E_Adr2.Trim()
                                                        Else
                                                            If Not EmptyString(oPayment.E_Adr3) Then
                                                                sE_Addr = oPayment.E_Adr3.Trim()
                                                            End If
                                                        End If
                                                    End If

                                                ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                                    sE_Name = oPayment.E_Adr2.Trim()
                                                    If Not EmptyString(oPayment.E_City) Then
                                                        sE_Addr = oPayment.E_City.Trim()
                                                    Else
                                                        If Not EmptyString(oPayment.E_Adr3) Then
                                                            sE_Addr = oPayment.E_Adr3.Trim()
                                                        End If
                                                    End If

                                                Else
                                                    ' With neither address line filled, the city alone
                                                    ' goes to the 27 record and nothing is left for the
                                                    ' 28 line.
                                                    If Not EmptyString(oPayment.E_City) Then
                                                        sE_Name = oPayment.E_City.Trim()
                                                    End If
                                                End If


                                                sZip = oPayment.E_Zip.Trim()

                                                ' A 27 record needs an address line or a zip, and a
                                                ' 28 record is only written after a 27 record.
                                                If Not EmptyString(sE_Name) Or Not EmptyString(sZip) Then
                                                    If sE_Name.Length > 35 Then
                                                        sE_Name = sE_Name.Substring(0, 35)
                                                    End If

                                                    sLine = WriteBGMax_SGFEQAddress(sE_Name, sZip)

                                                    'Add the data to the textstream
                                                    oTrFile.WriteLine(sLine)

                                                    If Not EmptyString(sE_Addr) Or Not EmptyString(oPayment.E_CountryCode) Then
                                                        If Not EmptyString(oPayment.E_CountryCode) Then
                                                            ' sE_Name is reused here to carry the country code
                                                            ' into the 28 record.
                                                            sE_Name = oPayment.E_CountryCode
                                                        Else
                                                            sE_Name = ""
                                                        End If
                                                        sLine = WriteBGMax_SGFEQAddress2(sE_Addr, sE_Name)

                                                        'Add the data to the textstream
                                                        oTrFile.WriteLine(sLine)
                                                    End If

                                                End If
                                            End If
                                        End If
                                        ' Set whether or not a record was written, so the invoice
                                        ' is not picked up again.
                                        oInvoice.Exported = True
                                    Next
                                    ' The payment is marked only after all of its invoices have
                                    ' been handled.
                                    oPayment.Exported = True
                                End If

                            Next 'oPayment

                        End If

                    Next 'oBatch

                End If
            Next 'oBabel

            ' The trailer is written only when this call wrote at least one 20 or 21 record.
            If nFileNoRecords > 0 Or nFileNoAvdragsRecords > 0 Then

                ' Closes the last open group, which no date, currency or account change has
                ' closed.
                If nBatchNoRecords > 0 Then

                    sLine = WriteBGMaxIsattningspost(sI_Account_Profile, sDate, sCurrency)
                    'Add the data to the textstream
                    oTrFile.WriteLine(sLine)
                End If
                sLine = WriteBGMaxFileEnd()

                'Add the data to the textstream
                oTrFile.WriteLine(sLine)
            End If

        Catch ex As Exception

            ' oPayment is the last payment the loops reached, so the exception points at the
            ' payment being processed when the failure occurred.
            Throw New Payment.PaymentException("Function: WriteBGMaxFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            'Close the outputfile
            If Not oTrFile Is Nothing Then
                ' Closes the stream on both the normal and the exception path.
                oTrFile.Close()
                oTrFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If


        End Try

        ' Reached only when no exception was thrown.
        Return True

    End Function
    ''' <summary>
    ''' Builds the 80-character 01 header and resets file and batch totals. Date.Today carries no
    ''' time of day, so the time part of the stamp is all zeros.
    ''' </summary>
    Function WriteBGMaxFileStart() As String
        Dim sDate As String
        Dim sSpace As String
        Dim sReturnString As String

        nFileSumAmount = 0
        nFileNoRecords = 0
        nBatchSumAmount = 0
        nBatchNoRecords = 0

        'Write startline, once.

        '-----------------------------------------
        sReturnString = "01"
        '-----------------------------------------
        sReturnString = sReturnString & "BGMAX" & Space(15)  'Bruksomr?
        '-----------------------------------------
        sReturnString = sReturnString & "01"
        '-----------------------------------------
        sReturnString = sReturnString & Format(Date.Today, "yyyyMMddHHmmssffffff") 'Ska det vara samma datum som p? betalningen ?
        '-----------------------------------------
        'Find filetype
        sReturnString = sReturnString & "P" 'P-Prod, T-Test
        ' The pieces are 2 + 5 + 15 + 2 + 20 + 1 + 35, giving the 80 characters.
        sReturnString = sReturnString & Space(35)

        WriteBGMaxFileStart = sReturnString

    End Function

    ''' <summary>
    ''' Builds the 05 record that opens a deposit group from the group's first payment, and clears
    ''' the group totals that WriteBGMaxPayment then accumulates. The layout is 2 + 10 account + 10
    ''' spaces + currency + 55 spaces, which is 80 with a three-letter currency. The currency comes
    ''' from MON_InvoiceCurrency, while grouping uses MON_TransferCurrency.
    ''' </summary>
    Function WriteBGMaxOppningspost(ByVal oPayment As Payment) As String
        Dim sDate As String
        Dim sSpace As String
        Dim sReturnString As String

        nBatchSumAmount = 0
        nBatchNoRecords = 0


        '-----------------------------------------
        sReturnString = "05"
        '-----------------------------------------
        If sSpecial = "DRANONEX_INCOMING" Then
            ' DRANONEX_INCOMING uses the account returned by bb_utils.FindConverted_I_Account for
            ' the payment's profile and format, padded with spaces.
            sReturnString = sReturnString & PadRight(bb_utils.FindConverted_I_Account(oPayment.VB_Profile, oPayment.VB_FilenameOut_ID, oPayment.I_Account), 10, " ")
        Else
            ' Accounts outside DRANONEX_INCOMING are padded on the right with zeros to 10
            ' characters.
            sReturnString = sReturnString & PadRight(oPayment.I_Account, 10, "0")
        End If
        '-----------------------------------------
        sReturnString = sReturnString & Space(10)
        '-----------------------------------------
        sReturnString = sReturnString & oPayment.MON_InvoiceCurrency
        '-----------------------------------------
        sReturnString = sReturnString & Space(55)

        WriteBGMaxOppningspost = sReturnString


    End Function

    ''' <summary>
    ''' Builds the 15 record that closes a group from the keys passed in and the module's group
    ''' totals, and counts it for the 70 trailer. The fields are 2 + 35 account + 8 date + 5 time
    ''' digits + 18 amount + 3 currency + 8 count + 1 space, giving 80.
    ''' </summary>
    Function WriteBGMaxIsattningspost(sI_Account As String, sDate As String, sCurrency As String) As String
        Dim sSpace As String
        Dim sReturnString As String

        nNoOfInsattningsposter = nNoOfInsattningsposter + 1

        sReturnString = "15"

        If sSpecial = "DRANONEX_INCOMING" Then
            ' For DRANONEX_INCOMING the account field is 35 zeros, matching grouping that ignores
            ' the account.
            sReturnString = sReturnString & StrDup(35, "0")
        Else
            sReturnString = sReturnString & PadLeft(Trim(sI_Account), 35, "0")
        End If

        sReturnString = sReturnString & PadRight(sDate, 8, " ")
        ' Uses the current clock, not the payment date; on December 5 at 14 hours, "12" gives "2"
        ' and ddHH gives "0514", so "20514".
        sReturnString = sReturnString & Right(Format(Now, "MM"), 1) & Format(Now, "ddHH")
        ' Signed amounts net out before Abs is applied; invoices of 100 and -30 give 70, and a net
        ' of -50 is written as 50.
        sReturnString = sReturnString & PadLeft(Str(Math.Abs(nBatchSumAmount)), 18, "0")
        sReturnString = sReturnString & PadRight(sCurrency, 3, " ")
        sReturnString = sReturnString & PadLeft(Str(Math.Abs(nBatchNoRecords)), 8, "0")
        sReturnString = sReturnString & Space(1)

        WriteBGMaxIsattningspost = sReturnString


    End Function
    ''' <summary>
    ''' Builds one 20 record, or 21 for a negative amount, for a single invoice and first adds its
    ''' amount and count to the group and file totals. The fields are 2 + 10 sender account + 25
    ''' reference + 18 amount + 1 reference type + "1" + 12 time digits + 1 status + 10 filler,
    ''' giving 80.
    ''' </summary>
    Function WriteBGMaxPayment(ByVal oPayment As Payment, ByVal oinvoice As Invoice) As String
        Dim sSpace As String
        Dim sReturnString As String
        Dim sI_Text As String = ""
        Dim iLanguage As Integer
        Dim sOCR_BGTypeString As String = ""
        Dim oFreetext As Freetext

        nFileSumAmount = nFileSumAmount + oinvoice.MON_InvoiceAmount
        nBatchSumAmount = nBatchSumAmount + oinvoice.MON_InvoiceAmount
        nBatchNoRecords = nBatchNoRecords + 1

        ' A zero amount counts as a 20 record.
        If oinvoice.MON_InvoiceAmount < 0 Then
            'Avdragspost
            sReturnString = "21"
            nFileNoAvdragsRecords = nFileNoAvdragsRecords + 1

        Else
            sReturnString = "20"
            nFileNoRecords = nFileNoRecords + 1

        End If

        '-----------------------------------------
        'Moved to the top of the paymentrecord
        sReturnString = sReturnString & PadLeft(Replace(oPayment.E_Account, "-", ""), 10, "0")
        '-----------------------------------------
        ' Uppdragets insättningsref.
        ' Fylls med löpnr alt. den egna referensen

        If Not EmptyString(oinvoice.InvoiceNo) Then
            sI_Text = oinvoice.InvoiceNo
            sOCR_BGTypeString = "3" 'text
        Else
            If EmptyString(oinvoice.Unique_Id) Then
                For Each oFreetext In oinvoice.Freetexts
                    ' Each freetext adds a space before its trimmed text, so texts "A" and "B"
                    ' give " A B".
                    sI_Text = sI_Text & " " & Trim(oFreetext.Text)
                    If Len(sI_Text) = 0 Then
                        sOCR_BGTypeString = "0" ' facit
                    Else
                        sOCR_BGTypeString = "3" 'text
                    End If
                Next
            Else
                sI_Text = oinvoice.Unique_Id
                sOCR_BGTypeString = "2" 'Unique_Id
            End If
        End If

        'Ending to sReturnString
        sReturnString = sReturnString & PadRight(sI_Text, 25, " ")
        ' The amount is always written unsigned; the sign shows only in the 20 or 21 record type.
        sReturnString = sReturnString & PadLeft(Str(Math.Abs(oinvoice.MON_InvoiceAmount)), 18, "0")
        'Add Ledger 3 (Ledger 1 = Insskottningstidpunkt) to OCR_BGTypeString
        ' Ledger 1 = Insättare
        ' Ledger 2 = Uppdragets insättningsref.
        ' Ledger 3 = Typ av insättningsref.
        sReturnString = sReturnString & sOCR_BGTypeString
        'Ledger 8 = Löpnr som anger den ordning i vilken Insättningarna anges på
        '   kontoutdrag och avier.
        sReturnString = sReturnString & "1" 'Löpnr
        ' Ledger 1 = Insskottningstidpunkt - på formen MMDDhhmmssff, där MM anger månad,
        '   DD dag, hh tim, mm min, ss sek och ff hundradels sekund.
        sReturnString = sReturnString & Format(Now, "MMddHHmmssff") 'Ska det vara samma datum som på betalningen ?
        ' Ledger 2 = Status - 0 om Insättningen är godkänd.
        sReturnString = sReturnString & "0"
        sReturnString = sReturnString & Space(10) 'Filler

        WriteBGMaxPayment = sReturnString

    End Function

    ''' <summary>
    ''' Builds the 70 trailer from four 8-digit file counts: 20 records, 21 records, the
    ''' extra-reference count and 15 records, padded to 80 by PadLine.
    ''' </summary>
    Function WriteBGMaxFileEnd() As String
        Dim sSpace As String
        Dim sReturnString As String

        sReturnString = "70"
        sReturnString = sReturnString & PadLeft(Str(nFileNoRecords), 8, "0")
        ' New 29.01.2018
        sReturnString = sReturnString & PadLeft(Str(nFileNoAvdragsRecords), 8, "0")
        sReturnString = sReturnString & PadLeft(Str(nFileNoExtraRefRecords), 8, "0")
        sReturnString = sReturnString & PadLeft(Str(nNoOfInsattningsposter), 8, "0")

        sReturnString = PadLine(sReturnString, 80, " ")

        WriteBGMaxFileEnd = sReturnString

    End Function
    ''' <summary>
    ''' Builds the 26 record: name in 35 characters, then 43 blanks, 80 in all; WriteBGMaxFile has
    ''' already cut the name to 35.
    ''' </summary>
    Function WriteBGMax_SGFEQName(ByVal sName As String) As String
        Dim sSpace As String
        Dim sReturnString As String

        sReturnString = "26"
        sReturnString = sReturnString & PadRight(sName, 35, " ")
        sReturnString = sReturnString & Space(35)
        sReturnString = sReturnString & Space(8)

        WriteBGMax_SGFEQName = sReturnString

    End Function

    ''' <summary>
    ''' Builds the 27 record: an address line in 35 characters, zip in 9, then 34 blanks, 80 in all.
    ''' </summary>
    Function WriteBGMax_SGFEQAddress(ByVal sAddress As String, sZip As String) As String
        Dim sSpace As String
        Dim sReturnString As String

        sReturnString = "27"
        sReturnString = sReturnString & PadRight(sAddress, 35, " ")
        sReturnString = sReturnString & PadRight(sZip, 9, " ")
        sReturnString = sReturnString & Space(34)

        WriteBGMax_SGFEQAddress = sReturnString


    End Function
    ''' <summary>
    ''' Builds the 28 record: a second address line in 35 characters, 35 blanks, a 2-character
    ''' country code and 6 blanks, 80 in all.
    ''' </summary>
    Function WriteBGMax_SGFEQAddress2(ByVal sAddress As String, sCountryCode As String) As String
        Dim sSpace As String
        Dim sReturnString As String

        sReturnString = "28"
        sReturnString = sReturnString & PadRight(sAddress, 35, " ")
        sReturnString = sReturnString & Space(35)
        sReturnString = sReturnString & PadRight(sCountryCode, 2, " ")
        sReturnString = sReturnString & Space(6)

        WriteBGMax_SGFEQAddress2 = sReturnString

    End Function
End Module
