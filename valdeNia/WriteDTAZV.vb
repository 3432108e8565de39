' Writes payments for one format as a file of fixed-length records: one header, one record per
' payment and one trailer, each record starting with its own length as four digits.
' Write_DTAZVFile walks files, batches and payments, picks unexported payments for iFormat_ID (and
' for sClientNo when bMultiFiles is set), and looks up the debit account in the profile's client
' setup. It passes each built record to WriteDTAZVRecord, which appends it and breaks output lines
' at 32000 characters. The header builder resets module-level totals, each payment record adds to
' them and the trailer writes them out, so these builders must run in that order for each file. In
' per-date mode each pass writes one payment date into its own file, and each header takes the
' next sequence number from the file setup.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Module WriteDTAZV
    ''' <summary>
    ''' Running total of the whole-unit parts of the amounts in the current file.
    ''' WriteQRecord_FileHeader resets it, WriteTRecord_SingleRecord adds to it and
    ''' WriteZRecord_Trailer writes it.
    ''' </summary>
    Private nFileSumAmount As Double
    ''' <summary>
    ''' Count of payment records in the current file. It follows the same reset, add and write cycle
    ''' as nFileSumAmount.
    ''' </summary>
    Private nFileNoRecords As Integer
    ''' <summary>
    ''' Characters written on the current output line. WriteDTAZVRecord uses it to break lines at
    ''' 32000 characters; it is reset at the start of each call and whenever a new per-date file is
    ''' opened.
    ''' </summary>
    Private lPositionsWritten As Long

    ''' <summary>
    ''' Returns True when every pass completes. Any error, including the setup errors raised below,
    ''' is caught and rethrown as a PaymentException that carries the current payment and the output
    ''' file name. Payments that are written get Exported set to True, so a later call skips them.
    ''' </summary>
    Function Write_DTAZVFile(ByVal oBabelFiles As valdeNia.BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sClientNo As String, ByVal sSpecial As String, ByVal sCompanyNo As String) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabel As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As valdeNia.Freetext
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim bExportoBabel As Boolean, bExportBatch As Boolean, bExportoPayment As Boolean, bFirstPayment As Boolean
        Dim sLine As String
        Dim lCounter As Integer
        Dim sCurrency As String
        Dim nCounter As Long
        Dim bFileStartWritten As Boolean
        Dim sOldI_Account As String
        Dim bTarget As Boolean
        Dim sBLZDebit As String
        Dim sCurrencyDebit As String
        Dim sAccountNumberToDebit As String
        Dim nSequenceNoTotal As Double
        Dim sBLZReceivingBank As String
        Dim sCustomer As String
        Dim dFirstPaymentDate As Date
        Dim bFileAlreadyOpened As Boolean
        Dim bExported As Boolean
        Dim bMySQL As Boolean
        Dim sDateString As String

        Try

            oFs = New Scripting.FileSystemObject
            bFirstPayment = False
            sOldI_Account = ""
            nSequenceNoTotal = 0
            sBLZDebit = ""
            sCurrencyDebit = ""
            sAccountNumberToDebit = ""
            sDateString = ""
            bTarget = False
            dFirstPaymentDate = System.DateTime.Today
            bFileAlreadyOpened = False
            lPositionsWritten = 0
            bFileStartWritten = False

            ' One sSpecial value turns on per-date mode (bMySQL). In this mode no file is opened
            ' here; instead a separate file is opened for each payment date as the passes reach
            ' it.
            If sSpecial = "ZALLEVIO" Then
                bMySQL = True
            Else
                bMySQL = False
            End If

            ' In the normal mode the single output file is opened once, in append mode, before any
            ' pass. Every record of this call goes into it.
            If Not bMySQL Then
                'Initialize the textstream-class
                oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
            End If

            'Date fixing for ZALLEVIO - payment dates in the past are set to today
            If bMySQL Then
                For Each oBabel In oBabelFiles
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            ' Payments dated before today are moved to today before any pass
                            ' starts. All past-dated payments therefore end up in the same file as
                            ' today's payments.
                            If StringToDate(oPayment.DATE_Payment) < System.DateTime.Today Then
                                oPayment.DATE_Payment = DateToString(System.DateTime.Today)
                            End If
                        Next
                    Next
                Next
            End If

            ' Marks that no header has been written in the current pass. The first payment
            ' exported in a pass writes the header and, in per-date mode, opens the file.
            bFileAlreadyOpened = False
            ' Each pass writes one complete file with header, records and trailer. For ZALLEVIO a
            ' pass takes only payments sharing one date, so payments with other dates wait for a
            ' later pass. This gives at most 300 date files per call.
            For nCounter = 1 To 300
                ' Set once any payment is written in this pass. It decides whether the trailer is
                ' written, whether the file is closed and whether the loop ends.
                bExported = False
                For Each oBabel In oBabelFiles

                    ' First scan of this file: find at least one payment for this format (and
                    ' client) that is not yet exported. A matching payment that is already
                    ' exported clears the flag again, so the flag survives only on an unexported
                    ' match.
                    bExportoBabel = False
                    For Each oBatch In oBabel.Batches
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                'Export this batch and this payment
                                If Not bMultiFiles Then
                                    bExportoBabel = True
                                Else
                                    'Only export the specified client
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bExportoBabel = True
                                    End If
                                End If
                            End If

                            If bExportoBabel Then
                                If oPayment.Exported = False Then
                                    Exit For
                                End If
                                'Reset the bExportoBabel
                                bExportoBabel = False
                            End If
                        Next oPayment
                        ' Stop scanning batches as soon as one unexported matching payment is
                        ' found in this file.
                        If bExportoBabel Then Exit For
                    Next oBatch

                    If bExportoBabel Then
                        For Each oBatch In oBabel.Batches
                            ' The same test is repeated per batch, so that batches with nothing
                            ' left to export are skipped entirely.
                            bExportBatch = False
                            For Each oPayment In oBatch.Payments
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    'Export this batch and this payment
                                    If Not bMultiFiles Then
                                        bExportBatch = True
                                    Else
                                        'Only export the specified client
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportBatch = True
                                        End If
                                    End If
                                End If

                                If bExportBatch = True Then
                                    If oPayment.Exported = False Then
                                        Exit For
                                    End If
                                    'Reset the bExportBatch
                                    bExportBatch = False
                                End If
                            Next oPayment

                            If bExportBatch = True Then

                                For Each oPayment In oBatch.Payments

                                    'First find out if we shall export this payment
                                    'The criterias are:
                                    'a) FilenameOut_ID = FilenameOut_ID && Exported = False
                                    '-------------------------------------------------------
                                    bExportoPayment = False
                                    ' A payment qualifies only if it belongs to iFormat_ID and is
                                    ' unexported. In multi-file mode its client number must also
                                    ' equal sClientNo.
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID And oPayment.Exported = False Then
                                        If Not bMultiFiles Then
                                            bExportoPayment = True
                                        Else
                                            If oPayment.VB_ClientNo = sClientNo Then
                                                bExportoPayment = True
                                            End If
                                        End If
                                    End If
                                    If oPayment.Exported Then
                                        bExportoPayment = False
                                    End If

                                    'Check if this payment has the date of the current file
                                    If bMySQL Then
                                        ' In per-date mode sDateString is empty until the first
                                        ' payment of a pass is written. That payment's date
                                        ' becomes the file date, and payments with any other date
                                        ' are left for a later pass.
                                        If oPayment.DATE_Payment = sDateString Or sDateString = "" Then
                                        Else
                                            bExportoPayment = False
                                        End If
                                    End If


                                    If bExportoPayment Then

                                        bExported = True  'For å avgjøre om vi har noe å skrive eller ikke

                                        ' The debit-account lookup is cached on I_Account. While
                                        ' consecutive payments share an account, the BLZ, currency
                                        ' and account number found earlier are reused, and bTarget
                                        ' keeps its earlier value.
                                        If oPayment.I_Account = sOldI_Account Then
                                            'The old account number have already been read
                                        Else
                                            bTarget = False

                                            'Check if we have a BLZ code (HBCI-No) for the FI
                                            If EmptyString(oPayment.VB_Profile.FileSetups(iFormat_ID).CompanyNo) Then
                                                ' A missing BLZ for the receiving institution in the
                                                ' file setup aborts the whole export through the
                                                ' Catch block.
                                                Err.Raise(17431, "Write_DTAZVFile", "No BLZ-code for receiving financial institution is stated.")
                                            Else
                                                sBLZReceivingBank = Trim(oPayment.VB_Profile.FileSetups(iFormat_ID).CompanyNo)
                                            End If

                                            'Check if we have customnumber (Order number) forwarded from the receiving financial institution
                                            If EmptyString(oPayment.VB_Profile.FileSetups(iFormat_ID).AdditionalNo) Then
                                                Err.Raise(17432, "Write_DTAZVFile", "No Customer identity (order number agreed with the financial institution receiving the file) stated")
                                            Else
                                                sCustomer = Trim(oPayment.VB_Profile.FileSetups(iFormat_ID).AdditionalNo)
                                            End If

                                            'Find the opening account, currencycode and type of numbers to be used.
                                            For Each oClient In oPayment.VB_Profile.FileSetups(iFormat_ID).Clients
                                                For Each oaccount In oClient.Accounts
                                                    If Trim(oaccount.Account) = oPayment.I_Account Or Trim(oaccount.ConvertedAccount) = oPayment.I_Account Then

                                                        If EmptyString(oaccount.ContractNo) Then
                                                            Err.Raise(17433, "Write_DTAZVFile", "The debitaccount " & oPayment.I_Account & " has no BLZ-code. You may enter information about the account in the Client setup.")
                                                        Else
                                                            ' The account's ContractNo supplies the debit BLZ,
                                                            ' which the payment record writes as 8 zero-padded
                                                            ' digits.
                                                            sBLZDebit = Trim(oaccount.ContractNo)
                                                        End If

                                                        If EmptyString(oaccount.CurrencyCode) Then
                                                            Err.Raise(17435, "Write_DTAZVFile", "The debitaccount " & oPayment.I_Account & " has no Currency. You may enter information about the account in the Client setup.")
                                                        Else
                                                            ' This currency is copied into the payment record
                                                            ' without padding. It must be exactly 3 characters
                                                            ' for the record to come to its declared length of
                                                            ' 768.
                                                            sCurrencyDebit = Trim(oaccount.CurrencyCode)
                                                        End If

                                                        ' The converted account number is preferred when one
                                                        ' exists; otherwise the plain account number is
                                                        ' used.
                                                        If EmptyString(oaccount.ConvertedAccount) Then
                                                            sAccountNumberToDebit = Trim(oaccount.Account)
                                                        Else
                                                            sAccountNumberToDebit = Trim(oaccount.ConvertedAccount)
                                                        End If

                                                        sOldI_Account = oPayment.I_Account
                                                        bTarget = True
                                                        Exit For
                                                    End If
                                                Next oaccount
                                            Next oClient

                                        End If

                                        ' If no account in the setup matched, the export stops
                                        ' here with an error naming the account.
                                        If Not bTarget Then
                                            Err.Raise(17434, "Write_DTAZVFile", "The debitaccount " & oPayment.I_Account & " is unknown to PelnoVik. You must enter information about the account in the Client setup.")
                                        End If

                                        If Not bFileAlreadyOpened Then
                                            If bMySQL Then
                                                ' The first exported payment fixes the date for this
                                                ' pass. Its date is also passed to AddTextToFilename
                                                ' together with sFilenameOut to open a separate file
                                                ' for this date.
                                                sDateString = oPayment.DATE_Payment

                                                oFs = New Scripting.FileSystemObject
                                                oFile = oFs.OpenTextFile(AddTextToFilename(sFilenameOut, oPayment.DATE_Payment, False, True), Scripting.IOMode.ForAppending, True)
                                                lPositionsWritten = 0

                                            End If

                                            'Write the FileHeader
                                            '------------------
                                            nSequenceNoTotal = oBabel.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal + 1
                                            ' The sequence number wraps after 99 so it fits the
                                            ' 2-digit header field. For example, a stored value of
                                            ' 98 gives 99, and a stored value of 99 gives 100,
                                            ' which is reset to 1.
                                            If nSequenceNoTotal > 99 Then
                                                nSequenceNoTotal = 1
                                            End If
                                            ' dFirstPaymentDate is set to today at the start and
                                            ' never changed, so the header always carries today's
                                            ' date in both of its date fields.
                                            sLine = WriteQRecord_FileHeader(oBatch, sCompanyNo, sBLZReceivingBank, sCustomer, nSequenceNoTotal, dFirstPaymentDate, sSpecial)

                                            bFileStartWritten = WriteDTAZVRecord(oFile, sLine)
                                            bFileAlreadyOpened = True
                                        End If

                                        sLine = WriteTRecord_SingleRecord(oPayment, sBLZDebit, sCurrencyDebit, sAccountNumberToDebit, sSpecial)
                                        bFileStartWritten = WriteDTAZVRecord(oFile, sLine)

                                        ' Marking the payment here stops it from qualifying in
                                        ' later passes, which is how each per-date pass moves on
                                        ' to the remaining dates.
                                        oPayment.Exported = True

                                    End If
                                Next oPayment
                            End If
                        Next
                    End If
                    ' Once a header has been written in this pass, the new sequence number is
                    ' stored back in the file setup and the profile is flagged as changed. The
                    ' next pass, or a later call, then continues from this value.
                    If bFileAlreadyOpened Then
                        oBabel.VB_Profile.FileSetups(iFormat_ID).SeqNoTotal = nSequenceNoTotal
                        oBabel.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder
                        oBabel.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.SeqNoChange
                    End If
                Next oBabel
                If bExported Then
                    ' The trailer uses the totals gathered while the payment records were built.
                    ' It is written only if this pass exported something, so the file ends with
                    ' exactly one trailer.
                    sLine = WriteZRecord_Trailer()
                    bFileStartWritten = WriteDTAZVRecord(oFile, sLine)
                End If
                bFileAlreadyOpened = False
                If Not bMySQL Then
                    ' Without ZALLEVIO all payments go into the single file opened at the start,
                    ' so one pass is enough.
                    nCounter = 301  'stop the for next
                End If
                ' A pass that exports nothing means no dates are left, so the loop ends. Setting
                ' the counter past 300 makes the Next end the loop.
                If Not bExported Then nCounter = 301  'stop the for next

                ' Clearing the date lets the next pass pick the next remaining payment date.
                sDateString = ""  ' Change of Date

                'Close the file if anything was exported
                If bExported Then
                    ' The file is closed only after a pass that wrote records. Any file still open
                    ' when the function ends is closed in the Finally block.
                    oFile.Close()
                    oFile = Nothing
                    oFs = Nothing
                End If

            Next

            Write_DTAZVFile = True
            Exit Function
        Catch ex As Exception

            Throw New Payment.PaymentException("Function: Write_DTAZVFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

    End Function
    ''' <summary>
    ''' Builds the 256-character header record and resets the file totals that the trailer will
    ''' report. The field widths add up as 4+1+8+10+35·4+6+2+6+1+2+8+68 = 256.
    ''' </summary>
    Private Function WriteQRecord_FileHeader(ByVal oBatch As valdeNia.Batch, ByVal sCompanyNo As String, ByVal sBLZCodeReceivingInstitution As String, ByVal sCustomerNoPayer As String, ByVal nSequenceNoTotal As Double, _
    ByVal dFirstPaymentDate As Date, ByVal sSpecial As String) As String
        Dim sLine As String = ""

        nFileSumAmount = 0
        nFileNoRecords = 0

        '-----------------------------------------------
        sLine = "0256" 'a1-4

        'Identifikationskennzeichen
        sLine = sLine & "Q"

        ' The receiving institution's BLZ is zero-padded on the left to 8 characters.
        sLine = sLine & PadLeft(sBLZCodeReceivingInstitution, 8, "0")
        ' The customer number agreed with the institution is zero-padded on the left to 10
        ' characters.
        sLine = sLine & PadLeft(sCustomerNoPayer, 10, "0")
        sLine = sLine & PadRight(ValidateCharacters(oBatch.VB_Profile.CompanyName), 35, " ")
        'Firmenzusatz
        sLine = sLine & Space(35)
        sLine = sLine & PadRight(ValidateCharacters(oBatch.VB_Profile.CompanyAdr1), 35, " ")
        sLine = sLine & PadRight(ValidateCharacters(oBatch.VB_Profile.CompanyCity), 35, " ")
        sLine = sLine & VB6.Format(System.DateTime.Today, "YYMMDD") ' Format YYMMDD
        ' The sequence number is written as 2 digits, so 7 becomes "07". Str adds a leading space
        ' for positive numbers, and Trim removes it before padding.
        sLine = sLine & PadLeft(Trim(Str(nSequenceNoTotal)), 2, "0")
        sLine = sLine & VB6.Format(dFirstPaymentDate, "YYMMDD") ' Format YYMMDD
        sLine = sLine & "N"
        sLine = sLine & "00"
        sLine = sLine & "00000000"

        sLine = sLine & Space(68)

        Return sLine

    End Function
    ''' <summary>
    ''' Builds one 768-character payment record, provided the debit currency has 3 characters. It
    ''' also adds to the module totals used by the trailer. The fields are appended in a fixed
    ''' order, so every branch below must add the same number of characters as its alternatives.
    ''' </summary>
    Private Function WriteTRecord_SingleRecord(ByVal oPayment As Payment, ByVal sBLZDebitAccount As String, ByVal sCurrencyDebitAccount As String, ByVal sAccountNumberToDebit As String, ByVal sSpecial As String) As String
        Dim sLine As String
        Dim bCorrectName_Adress As Boolean = True
        Dim bCheque As Boolean = False
        If oPayment.Cheque = BabelFiles.ChequeType.noCheque Then
            bCheque = False
        Else
            bCheque = True
        End If
        Dim bPostPayment As Boolean = False
        Dim bPVBA As Boolean = False
        Dim sUIBAN As String = ""
        Dim sAmountToPay As String = ""
        Dim oinvoice As Invoice
        Dim ofreetext As Freetext
        Dim sMessage As String = ""
        Dim bFirstFreetext As Boolean
        Dim nPmtLengthPmtInstr As Integer
        Dim sPmtText As String = ""

        bFirstFreetext = True
        nPmtLengthPmtInstr = 0

        'Checking if domestic or international payment:
        If IsSEPAPayment(oPayment, "", False, False) Then
            If oPayment.Priority Then
                bPVBA = True
            Else
                bPostPayment = True
            End If
        End If

        sLine = ""

        '-----------------------------------------------
        sLine = "0768" 'a1-4

        sLine = sLine & "T"

        sLine = sLine & PadLeft(sBLZDebitAccount, 8, "0")

        sLine = sLine & sCurrencyDebitAccount

        ' Only the last 10 characters of the debit account are used, zero-padded on the left. For
        ' example, "12345" becomes "0000012345".
        sLine = sLine & PadLeft(Right(sAccountNumberToDebit, 10), 10, "0")

        ' The execution date is the payment date only if it lies in the future; otherwise today's
        ' date is used.
        If StringToDate(oPayment.DATE_Payment) > System.DateTime.Today Then
            sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Payment), "YYMMDD") 'a31-36
        Else
            sLine = sLine & VB6.Format(System.DateTime.Today, "yyMMdd") 'a31-36
        End If

        sLine = sLine & "00000000"

        'Future reserve
        sLine = sLine & Space(3)

        sLine = sLine & "0000000000"

        'BIC code
        If Not bCheque Then
            ' The SWIFT code, uppercased, is used first. Without one, the branch number is used,
            ' with "///" in front of it when it is a Bankleitzahl. Writing either code clears
            ' bCorrectName_Adress, so the placeholder bank name below is used only when no code
            ' was given.
            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                sLine = sLine & PadRight(Trim(UCase(oPayment.BANK_SWIFTCode)), 11, " ")
                bCorrectName_Adress = False
            Else
                If Not EmptyString(oPayment.BANK_BranchNo) Then
                    If oPayment.BANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl Then
                        sLine = sLine & PadRight("///" & Trim(UCase(oPayment.BANK_BranchNo)), 11, " ")
                        bCorrectName_Adress = False
                    Else
                        sLine = sLine & PadRight(Trim(oPayment.BANK_BranchNo), 11, " ")
                        bCorrectName_Adress = False
                    End If
                Else
                    sLine = sLine & Space(11)
                End If
            End If
        Else
            sLine = sLine & Space(11)
        End If

        'Specifying Country code of foreign Banks
        If Not bCheque Then
            ' The bank country code is written only when there is no SWIFT code.
            If EmptyString(oPayment.BANK_SWIFTCode) Then
                If EmptyString(oPayment.BANK_CountryCode) Then
                    sLine = sLine & "   "
                Else
                    sLine = sLine & PadRight(oPayment.BANK_CountryCode, 3, " ")
                End If
            Else
                sLine = sLine & "   "
            End If
        Else
            sLine = sLine & Space(3)
        End If

        'Bank's name and adress
        If Not bCheque And Not bPostPayment Then
            If bCorrectName_Adress Then
                If EmptyString(oPayment.BANK_Name) Then
                    ' With no bank code and no bank name, a fixed placeholder name is written so
                    ' the field is not empty.
                    sLine = sLine & PadRight("UNBEKANNT", 35, " ")
                    sLine = sLine & Space(35)
                    sLine = sLine & Space(35)
                    sLine = sLine & Space(35)
                Else
                    sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.BANK_Name)), 35, " ")
                    sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.BANK_Adr1)), 35, " ")
                    sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.BANK_Adr2)), 35, " ")
                    sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.BANK_Adr3)), 35, " ")
                End If
            Else
                sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.BANK_Name)), 35, " ")
                sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.BANK_Adr1)), 35, " ")
                sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.BANK_Adr2)), 35, " ")
                sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.BANK_Adr3)), 35, " ")
            End If
        Else
            sLine = sLine & Space(140)
        End If


        If EmptyString(oPayment.E_CountryCode) Then
        End If

        sLine = sLine & PadRight(oPayment.E_CountryCode, 3, " ")

        'Beneficiary's name and adress
        If EmptyString(oPayment.E_Name) Then
            ' A beneficiary with no name gets a blank 140-character block, whatever address data
            ' the payment holds.
            sLine = sLine & Space(140)
        Else
            sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.E_Name)), 35, " ")
            sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.E_Adr1)), 35, " ")
            sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.E_Adr2)), 35, " ")
            If EmptyString(oPayment.E_City) Then
                sLine = sLine & PadRight(ValidateCharacters(Trim(oPayment.E_Adr3)), 35, " ")
            Else
                ' When a city is present, the fourth line is made of zip, city and country, with
                ' no space between zip and city. For example, zip "10115", city "Berlin" and
                ' country "DE" give "10115BERLIN DE". Only the city goes through
                ' ValidateCharacters.
                sLine = sLine & PadRight(oPayment.E_Zip & ValidateCharacters(Trim(oPayment.E_City)) & " " & oPayment.E_CountryCode, 35, " ")
            End If
        End If


        'Future reserve
        sLine = sLine & Space(70)

        'Beneficiary account
        If Not bCheque Then
            ' In every branch the beneficiary account is written with a single leading slash,
            ' added when it is missing, so "12345" becomes "/12345". The IBAN check does not
            ' change what is written.
            If bPVBA Or bPostPayment Then
                If IsIBANNumber(oPayment.E_Account, False, False, sUIBAN) <> Scripting.Tristate.TristateFalse Then
                    If Left(oPayment.E_Account, 1) <> "/" Then
                        sLine = sLine & PadRight("/" & oPayment.E_Account, 35, " ")
                    Else
                        sLine = sLine & PadRight(oPayment.E_Account, 35, " ")
                    End If
                Else
                    If Left(oPayment.E_Account, 1) <> "/" Then
                        sLine = sLine & PadRight("/" & oPayment.E_Account, 35, " ")
                    Else
                        sLine = sLine & PadRight(oPayment.E_Account, 35, " ")
                    End If
                End If
            Else
                If Left(oPayment.E_Account, 1) <> "/" Then
                    sLine = sLine & PadRight("/" & oPayment.E_Account, 35, " ")
                Else
                    sLine = sLine & PadRight(oPayment.E_Account, 35, " ")
                End If
            End If
        Else
            sLine = sLine & Space(35)
        End If

        'Currency code for the amount to be transferred
        If Len(Trim(oPayment.MON_InvoiceCurrency)) <> 3 Then
            sLine = sLine & Space(3)
        Else
            If bPVBA Or bPostPayment Then
                If Trim(oPayment.MON_InvoiceCurrency) <> "EUR" Then
                    sLine = sLine & PadRight(Trim(oPayment.MON_InvoiceCurrency), 3, " ")
                Else
                    sLine = sLine & "EUR"
                End If
            Else
                sLine = sLine & Trim(oPayment.MON_InvoiceCurrency)
            End If
        End If

        'Amount to be paid
        If bPostPayment Then
            If oPayment.MON_InvoiceAmount > 5000000 Then
            End If
        End If
        ' The amount is treated as minor units: the last two digits are the decimals. For example,
        ' 12345 is written as "00000000000123" followed by "450", and only 123 is added to
        ' nFileSumAmount.
        sAmountToPay = Trim(Str(oPayment.MON_InvoiceAmount))
        sLine = sLine & PadLeft(Left(sAmountToPay, Len(sAmountToPay) - 2), 14, "0")
        'Count up the file total, written in the Z-record
        nFileSumAmount = nFileSumAmount + Val(Left(sAmountToPay, Len(sAmountToPay) - 2))

        sLine = sLine & PadRight(Right(sAmountToPay, 2), 3, "0")

        'Payment's main message
        For Each oinvoice In oPayment.Invoices
            ' Free texts of all invoices are joined with single spaces. Only the first text is
            ' right-trimmed, and the result is padded to 140 characters.
            For Each ofreetext In oinvoice.Freetexts
                If bFirstFreetext Then
                    sMessage = RTrim(ofreetext.Text)
                    bFirstFreetext = False
                Else
                    sMessage = sMessage & " " & ofreetext.Text
                End If

            Next ofreetext
        Next oinvoice


        sLine = sLine & PadRight(ValidateCharacters(sMessage), 140, " ")

        If Not bCheque Then
            ' Chooses the two-digit instruction code. Own-account transfers or pay code "403" give
            ' 12, and an agreed or forward exchange rate gives 11. A notification gives 07 (06 for
            ' phone) when NOTI_NotificationParty is 2 and the payment is not bPVBA, and otherwise
            ' 10 (09 for phone when not bPVBA). The numeric value is kept in nPmtLengthPmtInstr
            ' for the text field below.
            If oPayment.ToOwnAccount Or oPayment.PayCode = "403" Then
                ' Foreign - own account
                sLine = sLine & "12"
                nPmtLengthPmtInstr = 12
            ElseIf oPayment.ERA_ExchRateAgreed > 0 Then
                sLine = sLine & "11"
                nPmtLengthPmtInstr = 11
            ElseIf oPayment.FRW_ForwardContractRate > 0 Then
                sLine = sLine & "11"
                nPmtLengthPmtInstr = 11
            ElseIf oPayment.NOTI_NotificationType <> "" Then
                Select Case oPayment.NOTI_NotificationType
                    Case "TELEX"
                        If oPayment.NOTI_NotificationParty = 2 And Not bPVBA Then
                            sLine = sLine & "07"
                            nPmtLengthPmtInstr = 7
                        Else
                            sLine = sLine & "10"
                            nPmtLengthPmtInstr = 10
                        End If
                    Case "PHONE"
                        If bPVBA Then
                            sLine = sLine & "10"
                            nPmtLengthPmtInstr = 10
                        ElseIf oPayment.NOTI_NotificationParty = 2 Then
                            sLine = sLine & "06"
                            nPmtLengthPmtInstr = 6
                        Else
                            sLine = sLine & "09"
                            nPmtLengthPmtInstr = 9
                        End If
                    Case "OTHER"
                        If oPayment.NOTI_NotificationParty = 2 And Not bPVBA Then
                            sLine = sLine & "07"
                            nPmtLengthPmtInstr = 7
                        Else
                            sLine = sLine & "10"
                            nPmtLengthPmtInstr = 10
                        End If
                    Case "FAX"
                        If oPayment.NOTI_NotificationParty = 2 And Not bPVBA Then
                            sLine = sLine & "07"
                            nPmtLengthPmtInstr = 7
                        Else
                            sLine = sLine & "10"
                            nPmtLengthPmtInstr = 10
                        End If
                    Case "EMAIL"
                        If oPayment.NOTI_NotificationParty = 2 And Not bPVBA Then
                            sLine = sLine & "07"
                            nPmtLengthPmtInstr = 7
                        Else
                            sLine = sLine & "10"
                            nPmtLengthPmtInstr = 10
                        End If
                    Case Else
                        If oPayment.NOTI_NotificationParty = 2 And Not bPVBA Then
                            sLine = sLine & "07"
                            nPmtLengthPmtInstr = 7
                        Else
                            sLine = sLine & "10"
                            nPmtLengthPmtInstr = 10
                        End If
                End Select
            Else ' No notification, as default
                ' Without a notification, nPmtLengthPmtInstr stays 0, which keeps the 25-character
                ' instruction text blank.
                sLine = sLine & "00"
            End If
        Else
            sLine = sLine & "00"
        End If

        sLine = sLine & "00"
        sLine = sLine & "00"
        sLine = sLine & "00"

        ' The instruction text joins attention, ident and the message to the bank. It is written
        ' only if an instruction code was set. For bPVBA payments it is written only with code 10.
        sPmtText = Trim(oPayment.NOTI_NotificationAttention) & Trim(oPayment.NOTI_NotificationIdent) & ValidateCharacters(Trim(oPayment.NOTI_NotificationMessageToBank))
        If Not bCheque Then
            If Not EmptyString(sPmtText) And nPmtLengthPmtInstr > 0 Then
                If bPVBA Then
                    If nPmtLengthPmtInstr = 10 Then
                        sLine = sLine & PadRight(sPmtText, 25, " ")
                    Else
                        sLine = sLine & Space(25)
                    End If
                Else
                    sLine = sLine & PadRight(sPmtText, 25, " ")
                End If
            Else
                sLine = sLine & Space(25)
            End If
        Else
            sLine = sLine & Space(25)
        End If

        'Charge
        If bCheque Then
            sLine = sLine & "00"
        ElseIf bPVBA Then
            sLine = sLine & "00"
        ElseIf bPostPayment Then
            sLine = sLine & "00"
        ElseIf oPayment.MON_ChargeMeAbroad Then
            If oPayment.MON_ChargeMeDomestic Then
                sLine = sLine & "01"
            Else
                sLine = sLine & "00"
            End If
        Else
            If oPayment.MON_ChargeMeDomestic Then
                sLine = sLine & "00"
            Else
                sLine = sLine & "02"
            End If
        End If

        'Payment type
        If bPVBA Then
            sLine = sLine & "11"
        ElseIf bPostPayment Then
            sLine = sLine & "00"
        ElseIf bCheque Then
            If oPayment.Cheque = BabelFiles.ChequeType.SendToPayer Then
                sLine = sLine & "30"
            Else
                sLine = sLine & "20"
            End If
        Else
            If oPayment.Priority Then
                sLine = sLine & "10"
            Else
                sLine = sLine & "00"
            End If
        End If

        sLine = sLine & PadRight(ValidateCharacters(oPayment.REF_Own), 27, " ")
        sLine = sLine & Space(35)

        sLine = sLine & "0"

        'Future reserve
        sLine = sLine & Space(51)

        sLine = sLine & "00"

        ' Counted here so the trailer's record count equals the number of payment records built
        ' since the last header.
        nFileNoRecords = nFileNoRecords + 1

        WriteTRecord_SingleRecord = sLine

    End Function
    Private Function WriteVRecord_ReportingData() As String
        Dim sLine As String


        sLine = ""
        WriteVRecord_ReportingData = sLine
    End Function
    Private Function WriteWRecord_ReportingData() As String
        Dim sLine As String

        sLine = ""
        WriteWRecord_ReportingData = sLine
    End Function
    ''' <summary>
    ''' Builds the 256-character trailer from the totals gathered since the last header. Its width
    ''' is 4+1+15+15+221. Both totals are left-padded with zeros to 15 digits.
    ''' </summary>
    Private Function WriteZRecord_Trailer() As String
        Dim sLine As String

        sLine = ""
        sLine = "0256"

        'Identifikationskennzeichen
        sLine = sLine & "Z"

        sLine = sLine & PadLeft(Trim(Str(nFileSumAmount)), 15, "0")
        sLine = sLine & PadLeft(Trim(Str(nFileNoRecords)), 15, "0")
        sLine = sLine & Space(221)

        WriteZRecord_Trailer = sLine

    End Function
    ''' <summary>
    ''' Appends one record to the open stream. When RunTime() returns False, it first checks that
    ''' the record's length matches its leading four digits. Records are not separated by line
    ''' breaks; a break is inserted only after each 32000 characters on a line.
    ''' </summary>
    Private Function WriteDTAZVRecord(ByVal oFile As Scripting.TextStream, ByVal sString As String) As Boolean

        If Not RunTime() Then
            If Val(Left(sString, 4)) <> Len(sString) Then
                Err.Raise(1234, "WriteDTAZWRecord", "Feil lengde på record" & vbCrLf & sString)
            End If
        End If


        ' A record that would overflow the line is split. For example, with 31900 characters
        ' already written, a 256-character record puts its first 100 characters on this line with
        ' a line break, and its last 156 start the next line, leaving the counter at 156.
        If lPositionsWritten + Len(sString) > 32000 Then
            oFile.WriteLine(Left(sString, 32000 - lPositionsWritten))
            oFile.Write(Mid(sString, 32001 - lPositionsWritten))
            lPositionsWritten = Len(Mid(sString, 32001 - lPositionsWritten))
        Else
            lPositionsWritten = lPositionsWritten + Len(sString)
            ' A record that ends exactly at 32000 characters closes the line with a break, and the
            ' counter restarts at 0.
            If lPositionsWritten = 32000 Then
                oFile.WriteLine(sString)
                lPositionsWritten = 0
            Else
                oFile.Write(sString)
            End If
        End If

        WriteDTAZVRecord = True

    End Function
    ''' <summary>
    ''' Uppercases the text and then passes it to CheckForValidCharacters with the extra character
    ''' list " .,-/+". Every name, address and message field goes through this before it is padded.
    ''' </summary>
    Private Function ValidateCharacters(ByVal s As String) As String
        'Convert all characters to UPPERCASE
        s = UCase(s)
        ValidateCharacters = CheckForValidCharacters(s, False, True, False, True, " .,-/+", True, "", False)

    End Function
End Module
