Option Compare Text
Option Strict Off
Option Explicit On



''' <summary>
''' Holds the MT101 writer, the MT940 writer and three private helpers, with no module-level fields.
''' Everything that one payment leaves for the next (current debit account, group date, PayType,
''' counters) lives in locals of the public function being run and is gone when the call returns.
''' </summary>
Module WriteSwift
    ''' <summary>
    ''' Country read from characters 5 and 6 of the debtor BIC; it picks the domestic layout.
    ''' Unknown is only the default, and no country code maps to it.
    ''' </summary>
    Private Enum SWIFTCountryCode
        Unknown = 0
        Denmark = 1
        Finland = 2
        Germany = 3
        ''' <summary>
        ''' Chosen for GB. Its domestic layout wants a sort code in :57C:, can split a British IBAN
        ''' into sort code and account, and can shorten :59: and :70: to 18 characters.
        ''' </summary>
        Great_Britain = 4
        Hong_Kong = 5
        Luxemburg = 6
        Netherlands = 7
        Norway = 8
        Poland = 9
        Singapore = 10
        Sweden = 11
        USA = 12
        ''' <summary>
        ''' Numbered after USA, so the values are not in alphabetical order. The code only compares
        ''' members by name, so reordering or renumbering them changes nothing in the output.
        ''' </summary>
        France = 13
    End Enum
    ''' <summary>
    ''' Instruction code of an international payment. This module only assigns URGP, INTC, CORT and
    ''' CHQB, and CHQB suppresses the :57A:/:57C: line.
    ''' </summary>
    Private Enum InstructionCode
        ''' <summary>
        ''' Set when an international payment is neither to an own account, urgent nor a cheque. No
        ''' :23E: line is written then, and :56A: is skipped as well, because that line needs INTC
        ''' or CORT.
        ''' </summary>
        No_Code = 0
        URGP = 1
        INTC = 2
        CORT = 3
        OTHR = 4
        EKON = 5
        ''' <summary>
        ''' Also lets an international payment go out with an empty beneficiary account. It is
        ''' picked only for cheques whose debtor BIC country is Finland or Poland; cheques from
        ''' every other country become CORT.
        ''' </summary>
        CHQB = 6
    End Enum

    ''' <summary>
    ''' Writes an MT101 file by appending to sFilenameOut. A payment is taken when VB_FilenameOut_ID
    ''' equals iFormat_ID; with bMultiFiles, I_Account and REF_Own must match as well. International
    ''' payments (PayType I) share one layout; the others use the layout of the debtor BIC's
    ''' country. Any error stops the run and is rethrown as a PaymentException for the current
    ''' payment, so True is only returned after everything was written.
    ''' </summary>
    Public Function WriteMT101File(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal iFilenameInNo As Integer, ByVal sCompanyNo As String, ByVal sBranch As String, ByVal sVersion As String, ByVal eBank As BabelFiles.Bank, ByVal sSpecial As String) As Boolean
        ' Takes the Boolean result of WriteSequenceARecord, and at the very end carries the -}
        ' closing line to the file.
        Dim sLine As String
        ' Scripting runtime object, used only to open the output stream; the Finally block
        ' releases it together with the stream.
        Dim oFileSystemObject As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        ' Selection flags at three levels: the file holds a selected payment, the batch holds one,
        ' and the current payment is one. VB.NET gives all three names in this Dim the Boolean
        ' type.
        Dim bFilenameSaved, bBabelSelected, bContinue As Boolean
        Dim bExportoBabel As Boolean

        Dim sNarrative As String
        ' Recomputed from the debtor BIC for every selected payment. It picks the domestic layout
        ' and, for international payments, also steers :21F:/:36:, the :23E: cheque code, the
        ' empty-account rule and :71A:.
        Dim eSWIFTCountryCode As SWIFTCountryCode
        ' Set for each international payment by the :23E: step. The later steps read it to decide
        ' on :56A:, on whether :57A:/:57C: is written, and on whether an empty beneficiary account
        ' is allowed.
        Dim eInstructionCode As InstructionCode
        ' Debit account of the last successful lookup. It starts as Nothing, which VB compares as
        ' an empty string, so the first payment with a non-empty account triggers a lookup, while
        ' a payment with an empty account skips the lookup and then fails the bClientFound check.
        Dim sFI_OwnAccount As String
        ' Trimmed BIC of the matched debit account. It picks the country, decides bDomestic by its
        ' first four letters, and is copied onto each payment so that :77B: can read it.
        Dim sCurrSWIFTcode As String
        ' Used only by the British and Dutch layouts. There it means the payment is neither a
        ' cheque (GB) or salary (NL) nor urgent, and it picks the shorter :59:/:70: forms; it is
        ' not related to ToOwnAccount.
        Dim bOwnaccount As Boolean
        ' Dutch layout only: True for accounts of 3 to 7 characters, which then must have a city.
        Dim bPostAccount As Boolean
        ' Records that the name and address block was written under :59:. The Swedish layout reads
        ' it to treat an empty message as an error.
        Dim bAddE_Info As Boolean
        Dim bAddressRetrieved As Boolean

        Dim sCurrentCurrency As String
        Dim lFreetexts As Long
        ' Set to 140 right before each DiminishFreetext call.
        Dim iMaxLength As Short
        ' Width of each :70: slice in the Dutch layout, 32 or 35 characters.
        Dim iLineLength As Integer
        ' yyyyMMdd execution date of the current sequence A. It starts empty, so the first
        ' selected payment never equals it and always opens a new sequence A.
        Dim sDate_Payment As String
        ' Payment details appended to the Err.Raise messages. It is rebuilt for each payment
        ' before the BIC, currency, account and reference checks, so those messages name the right
        ' payment.
        Dim sErrFixedText As String
        Dim sLine1 As String
        Dim sTmp As String
        Dim sAmount As String
        ' Holds a finished :36: line, so it can be written after :71A: instead of in the order it
        ' is built; cleared for each international payment.
        Dim sSWIFTExchRate As String
        ' The :20: reference for the next sequence A; rebuilt only when a new sequence A is due.
        Dim sFileID As String
        ' ByRef outputs of ValidateFI in the Danish layout. sFINNReturnMessage is also reused to
        ' carry the ValidateBankID message into the German and British error texts.
        Dim sFINNPostTypeMark, sFINNLedgerCode, sFINNAccountID, sFINNReturnMessage As String

        '04.10.2006 - Changed for SIS in Sweden
        '08.10.2008 - Included code for Norway
        '23.11.2006 - Valvoro translations
        '02.10.2006 - New fileformat for SEB in Sweden

        Try
            ' Set for each payment from the BIC's first four letters alone. It is separate from
            ' PayType, which IsPaymentDomestic decides, and in the international layout it only
            ' gates :21F:/:36: and :56A:.
            Dim bDomestic As Boolean
            ' Stays True until the first sequence A of the call is written. WriteSequenceARecord
            ' uses it to write the block header only once, and the check at the end uses it so
            ' that -} goes out only when a header could have been written.
            Dim bFirstSequenceA As Boolean = True

            bExportoBabel = False

            ' For this one sSpecial value, message boxes show each main step, and each box waits
            ' until the user closes it.
            If sSpecial = "LANVITIX_NV" Then
                MsgBox("In the start of the function; WriteMT101File")
            End If

            ' Opened for appending and created when missing, so lines from earlier calls to the
            ' same file stay in front.
            oFile = oFileSystemObject.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' Declared inside Try and kept across every loop, so it still holds the account found
            ' for the current debit account when later payments on that account reuse it.
            Dim oaccount As Account
            Dim oclient As Client
            Dim bClientFound As Boolean
            ' False whenever a new sequence A is due. It is set back to False on a change of debit
            ' account, of group date or of PayType, and set True right after WriteSequenceARecord.
            Dim bDateBatchWritten As Boolean = False
            ' Counts selected payments over every file and batch in this call, not per file. It
            ' goes into :20: and is the :21: fallback when a payment or invoice has no own
            ' reference.
            Dim lPaymentCounter As Long
            ' Today's date as yyyyMMdd, read once, so every payment in the call is compared
            ' against the same day even if the run passes midnight.
            Dim sNow As String

            'DATE_Production A6 'YYYYMMDD
            sNow = Format(Now(), "yyyyMMdd")
            lPaymentCounter = 0
            bClientFound = False

            ' First checks whether this file holds any selected payment at all, then each batch,
            ' then each payment. The same selection test is repeated at every level.
            For Each oBabelFile In oBabelFiles
                ' Reset for each file. This first pass only answers whether the file holds any
                ' payment to write, so files without one are skipped whole.
                bFilenameSaved = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' The selection test used at all three levels: the output id must equal
                        ' iFormat_ID, and in multi-file mode the debit account and own reference
                        ' must equal the passed values too. Under Option Compare Text both string
                        ' tests ignore case.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bFilenameSaved = True
                                ' Leaves only the payment loop; the bFilenameSaved check after
                                ' Next oPayment then leaves the batch loop.
                                Exit For
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bFilenameSaved = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next oPayment
                    If bFilenameSaved Then
                        Exit For
                    End If
                Next oBatch

                If bFilenameSaved Then

                    ' Second pass, batch by batch, so a batch with no selected payment is passed
                    ' over without entering the payment loop.
                    For Each oBatch In oBabelFile.Batches
                        bBabelSelected = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bBabelSelected = True
                                    Exit For
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bBabelSelected = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next oPayment

                        'must add this check in this loop because sFI_OwnAccount is changed here (why ?)
                        If bBabelSelected = False Then
                            bBabelSelected = False
                        Else

                            ' Third pass over the same batch. Each payment is tested again,
                            ' because a batch can mix selected and unselected payments and only
                            ' the selected ones are written.
                            For Each oPayment In oBatch.Payments

                                bContinue = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bContinue = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bContinue = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bContinue Then

                                    ' The client lookup runs only when the debit account differs
                                    ' from the one before. A new account also forces a new
                                    ' sequence A, since each sequence A carries one ordering
                                    ' account in :50H:.
                                    If Not (oPayment.I_Account = sFI_OwnAccount) Then
                                        ' Cleared before searching, so a search that finds nothing
                                        ' raises below even if an earlier account was found.
                                        bClientFound = False
                                        ' VB keeps the loop variables after Exit For, so oaccount
                                        ' and oclient still point at the matched account when both
                                        ' loops stop. WriteSequenceARecord relies on that for the
                                        ' contract number.
                                        For Each oclient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                            For Each oaccount In oclient.Accounts()
                                                ' Account is compared as stored and ConvertedAccount
                                                ' after trimming, both against the untrimmed
                                                ' I_Account. VB's Or evaluates both sides.
                                                If oaccount.Account = oPayment.I_Account Or Trim(oaccount.ConvertedAccount) = oPayment.I_Account Then
                                                    sCurrSWIFTcode = Trim(oaccount.SWIFTAddress)
                                                    ' Stored only on a match. A failed search leaves the
                                                    ' earlier value in place, and the run stops at the
                                                    ' bClientFound check anyway.
                                                    sFI_OwnAccount = oPayment.I_Account

                                                    If sSpecial = "LANVITIX_NV" Then
                                                        MsgBox("Found the client, SWIFTAdress: " & oaccount.SWIFTAddress)
                                                    End If
                                                    bClientFound = True

                                                    ' Leaves the account loop only; the client loop is
                                                    ' left by the bClientFound test just below, which
                                                    ' keeps oclient and oaccount on the matching pair.
                                                    Exit For
                                                End If

                                            Next oaccount
                                            If bClientFound Then
                                                ' sCompanyNo is only checked once an account has
                                                ' matched, because it may be written into :50H:.
                                                If EmptyString(sCompanyNo) Then
                                                    ' Inside the Try, Err.Raise surfaces as an
                                                    ' exception, so the Catch at the end wraps this
                                                    ' message in a PaymentException together with the
                                                    ' payment being handled.
                                                    Err.Raise(1, "WriteMT101File", "No Customer identity in Valvoro stated")
                                                End If
                                                Exit For
                                            End If

                                        Next oclient
                                        ' Set after every lookup, matched or not, so a payment on
                                        ' a new debit account always opens a new sequence A.
                                        bDateBatchWritten = False
                                    End If
                                    ' bClientFound keeps the result of the last lookup. A payment
                                    ' on the same account as the one before therefore passes
                                    ' without a new lookup.
                                    If Not bClientFound Then
                                        Err.Raise(1, "WriteMT101File", "The debitaccount " & oPayment.I_Account & " is unknown to PelnoVik. You must enter information about the account in the Client setup.")
                                    End If

                                    'Set aside the date_payment, so that we can check next payment if new dateline must be created.
                                    If oPayment.DATE_Payment = "19900101" Then
                                        ' That fixed date is replaced on the payment object
                                        ' itself, so the grouping below and the :30: date of a new
                                        ' sequence A both use today.
                                        oPayment.DATE_Payment = sNow
                                    End If
                                    ' yyyyMMdd strings compare in date order. A payment dated in
                                    ' the past is grouped under today's sequence A, but
                                    ' oPayment.DATE_Payment itself keeps the old date.
                                    If oPayment.DATE_Payment < sNow Then
                                        ' If the current group is already dated today, the
                                        ' past-dated payment just joins it; otherwise today
                                        ' becomes the group date and a new sequence A is due.
                                        If sNow = sDate_Payment Then
                                        Else
                                            sDate_Payment = sNow
                                            bDateBatchWritten = False
                                        End If
                                    Else
                                        ' Payments with the same date and debit account share one
                                        ' sequence A. Any change of date forces a new one.
                                        If oPayment.DATE_Payment = sDate_Payment Then
                                        Else
                                            ' A date of today or later becomes the new group date.
                                            ' Future dates pass through to :30: unchanged, so a
                                            ' file can hold several sequence A blocks for
                                            ' different days.
                                            sDate_Payment = oPayment.DATE_Payment
                                            bDateBatchWritten = False
                                        End If
                                    End If

                                    ' Stored on the payment so that :77B: below can read the
                                    ' debtor's country from it.
                                    oPayment.BANK_I_SWIFTCode = sCurrSWIFTcode

                                    ' Text added to the error messages
                                    sErrFixedText = Nothing
                                    ' Appended to each error message so the user can find the
                                    ' failing payment.
                                    sErrFixedText = "Beneficiary's name: " & oPayment.E_Name & vbCrLf
                                    sErrFixedText = sErrFixedText & "Beneficiary's account: " & oPayment.E_Account & vbCrLf
                                    ' MON_InvoiceAmount is in hundredths. Divided by 100, with the
                                    ' point from Str swapped for a comma, 12345 shows as 123,45,
                                    ' while 12300 shows as 123, since Str writes no trailing
                                    ' zeros.
                                    sErrFixedText = sErrFixedText & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf
                                    sErrFixedText = sErrFixedText & "Payer's account: " & oPayment.I_Account

                                    'First assume it is a domestic payment
                                    bDomestic = True
                                    ' 10.04.2012. Check only the first 4 characters of the BIC; must contain the code HAND
                                    If Left(sCurrSWIFTcode, 4) <> "HAND" Then
                                        ' Any other prefix turns off the :21F:/:36: and :56A:
                                        ' options of the international layout for this payment.
                                        bDomestic = False
                                    End If

                                    ' Changed 21.05.2013. Domestic definition is improved
                                    '----------------------------------------------------------
                                    Dim bTestCountryCode As Boolean = True
                                    Dim bTestAccountType As Boolean = True
                                    Dim sDefaultCurrency As String = ""
                                    ' IsPaymentDomestic decides from the payment and the debtor
                                    ' BIC, with both tests switched on. Its result, not bDomestic,
                                    ' chooses between the international layout and the country
                                    ' layouts further down.
                                    If Not IsPaymentDomestic(oPayment, sCurrSWIFTcode, bTestCountryCode, bTestAccountType, False, sDefaultCurrency) Then
                                        If sSpecial = "LANVITIX_NV" Then
                                            MsgBox("The payment is set as international in IsPaymentDomestic")
                                        End If
                                        ' Overwrites whatever PayType the payment had, including
                                        ' S, so an international salary payment is written as an
                                        ' ordinary international one.
                                        oPayment.PayType = "I"
                                    Else
                                        ' A payment already marked S keeps that type when it is
                                        ' domestic, so the salary handling below still sees it.
                                        If oPayment.PayType <> "S" Then
                                            oPayment.PayType = "D"
                                        End If
                                    End If
                                    '----------------------------------------------------------

                                    If Len(Trim(sCurrSWIFTcode)) = 8 Or Len(Trim(sCurrSWIFTcode)) = 11 Then
                                        If sSpecial = "LANVITIX_NV" Then
                                            MsgBox("Testing for the SWIFT-code: " & sCurrSWIFTcode)
                                        End If
                                        ' Characters 5 and 6 of a BIC are its country code. UCase
                                        ' lets a lower-case BIC match too, so xxxxdkxx gives
                                        ' Denmark.
                                        Select Case UCase(Mid(sCurrSWIFTcode, 5, 2))
                                            Case "DK"
                                                eSWIFTCountryCode = SWIFTCountryCode.Denmark
                                            Case "FI"
                                                eSWIFTCountryCode = SWIFTCountryCode.Finland
                                            Case "FR"
                                                eSWIFTCountryCode = SWIFTCountryCode.France
                                            Case "DE"
                                                eSWIFTCountryCode = SWIFTCountryCode.Germany
                                            Case "GB"
                                                eSWIFTCountryCode = SWIFTCountryCode.Great_Britain
                                            Case "HK"
                                                eSWIFTCountryCode = SWIFTCountryCode.Hong_Kong
                                            Case "LU"
                                                eSWIFTCountryCode = SWIFTCountryCode.Luxemburg
                                            Case "NL"
                                                eSWIFTCountryCode = SWIFTCountryCode.Netherlands
                                            Case "NO"
                                                eSWIFTCountryCode = SWIFTCountryCode.Norway
                                            Case "PL"
                                                eSWIFTCountryCode = SWIFTCountryCode.Poland
                                            Case "SG"
                                                eSWIFTCountryCode = SWIFTCountryCode.Singapore
                                            Case "SE"
                                                eSWIFTCountryCode = SWIFTCountryCode.Sweden
                                            Case "US"
                                                eSWIFTCountryCode = SWIFTCountryCode.USA
                                            Case Else
                                                ' Only the 13 listed country codes pass, so Unknown
                                                ' never reaches the layouts below. A BIC from any
                                                ' other country stops the run with the same message
                                                ' as a BIC of the wrong length.
                                                Err.Raise(1000, "WriteMT101File", "Wrong Swift code in Valvoro stated." & vbCrLf & vbCrLf & "Swiftcode:" & sCurrSWIFTcode & vbCrLf & "Debit bankgiro: " & oPayment.I_Account & vbCrLf & sErrFixedText)
                                        End Select
                                    Else
                                        ' Any BIC length other than 8 or 11, an empty BIC
                                        ' included, stops the run here, before this payment's
                                        ' sequence A or any of its lines are written.
                                        Err.Raise(1000, "WriteMT101File", "Wrong Swift code in Valvoro stated." & vbCrLf & vbCrLf & "Swiftcode:" & sCurrSWIFTcode & vbCrLf & "Debit bankgiro: " & oPayment.I_Account & vbCrLf & sErrFixedText)
                                    End If

                                    ' sCurrentCurrency holds the PayType, not a currency. A switch
                                    ' between I, D and S starts a new sequence A, so domestic and
                                    ' international payments never share one.
                                    If sCurrentCurrency <> oPayment.PayType Then
                                        ' The first selected payment always lands here, because
                                        ' sCurrentCurrency starts as Nothing and every PayType set
                                        ' above is a single letter.
                                        bDateBatchWritten = False
                                        sCurrentCurrency = oPayment.PayType
                                    End If

                                    If Not bDateBatchWritten Then
                                        If Not EmptyString(oBabelFile.File_id) Then
                                            ' The reference is cut to its last 16 characters, the
                                            ' most :20: can hold. The payment counter inside it
                                            ' gives each sequence A of one run a different
                                            ' reference.
                                            sFileID = Right(Trim$(oBabelFile.File_id) & Trim$(Str(lPaymentCounter)) & Left(Format(Now, "SSMMHHDDMMYY"), 16), 16)
                                        Else
                                            ' A 12-digit yyMMddHHmmss stamp plus the counter.
                                            ' Counter 3 gives 13 characters, kept whole; only a
                                            ' counter of five or more digits makes Right drop the
                                            ' first digits of the stamp.
                                            sFileID = Right(Format(Now, "yyMMddHHmmss") & Trim$(Str(lPaymentCounter)), 16)
                                        End If
                                        ' The account passed in is whatever the client lookup
                                        ' matched last. It is only looked up again when the debit
                                        ' account changes, so later payments on the same account
                                        ' reuse it.
                                        sLine = WriteSequenceARecord(oFile, oaccount, oPayment, eSWIFTCountryCode, sCompanyNo, sCurrSWIFTcode, sDate_Payment, lPaymentCounter, sErrFixedText, Right(sFileID, 16), bFirstSequenceA, eBank)
                                        ' Later payments with the same debit account, group date
                                        ' and PayType skip this block and add their transactions
                                        ' under the same sequence A.
                                        bDateBatchWritten = True
                                        ' Cleared once and never set again, so only the first
                                        ' sequence A of the call can carry the block header.
                                        bFirstSequenceA = False
                                    End If

                                    ' Counted after sequence A is written. The counter inside :20:
                                    ' is the number of payments before this one, and the one used
                                    ' in :21: starts at 1.
                                    lPaymentCounter = lPaymentCounter + 1

                                    'New handling 26.01.2014
                                    'Set the instructioncode
                                    If oPayment.PayType = "I" Then
                                        If sSpecial = "LANVITIX_NV" Then
                                            MsgBox("Writing an international payment")
                                        End If

                                        ' Without an own reference the running payment counter is
                                        ' used, so :21: is never empty.
                                        If EmptyString(oPayment.REF_Own) Then
                                            ' Trim$ removes the leading space that Str puts before
                                            ' a non-negative number, so the line reads :21:
                                            ' followed directly by the digits.
                                            oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                        Else
                                            ' The last 16 characters are kept, the most :21: can
                                            ' hold.
                                            oFile.WriteLine(":21:" & Right$(Trim$(oPayment.REF_Own), 16))
                                        End If

                                        'Option to write exchange rate or forward ect.
                                        sSWIFTExchRate = Nothing
                                        ' An agreed exchange rate wins over a forward contract, so
                                        ' at most one :21F: and one :36: are written. The :36:
                                        ' line is held back until after :71A:. The rate goes
                                        ' through SWIFTConvertToCorrectAmount, so its last two
                                        ' digits become decimals just like an amount.
                                        If oPayment.ERA_ExchRateAgreed <> 0 Then
                                            ' Without a deal reference nothing is written for the
                                            ' agreed rate, and the forward contract is not tried
                                            ' instead, because the ElseIf only applies when no
                                            ' agreed rate is set at all.
                                            If Not EmptyString(oPayment.ERA_DealMadeWith) Then
                                                ' :21F: and :36: need both the BIC prefix test above
                                                ' and a debtor country among the six listed; in any
                                                ' other case the rate is left out without an error.
                                                If bDomestic Then
                                                    Select Case eSWIFTCountryCode
                                                        Case SWIFTCountryCode.Denmark, SWIFTCountryCode.Germany, SWIFTCountryCode.Great_Britain, SWIFTCountryCode.Poland, SWIFTCountryCode.Sweden, SWIFTCountryCode.USA
                                                            oFile.WriteLine(":21F:" & Left(Trim$(oPayment.ERA_DealMadeWith), 16))
                                                            sSWIFTExchRate = ":36:" & SWIFTConvertToCorrectAmount(oPayment.ERA_ExchRateAgreed)
                                                    End Select
                                                End If
                                            End If
                                        ElseIf oPayment.FRW_ForwardContractRate <> 0 Then
                                            ' Same rules as for the agreed rate: a contract number
                                            ' must be present, the BIC prefix test must have
                                            ' passed, and the debtor country must be one of the
                                            ' same six.
                                            If Not EmptyString(oPayment.FRW_ForwardContractNo) Then
                                                If bDomestic Then
                                                    Select Case eSWIFTCountryCode
                                                        Case SWIFTCountryCode.Denmark, SWIFTCountryCode.Germany, SWIFTCountryCode.Great_Britain, SWIFTCountryCode.Poland, SWIFTCountryCode.Sweden, SWIFTCountryCode.USA
                                                            'See above
                                                            oFile.WriteLine(":21F:" & Left(Trim$(oPayment.FRW_ForwardContractNo), 16))
                                                            sSWIFTExchRate = ":36:" & SWIFTConvertToCorrectAmount(oPayment.FRW_ForwardContractRate)
                                                    End Select
                                                End If
                                            End If
                                        End If

                                        'Transaction Type
                                        If oPayment.ToOwnAccount Then
                                            ' An own-account transfer wins over urgency and
                                            ' cheque, so a payment with several of these flags set
                                            ' gets INTC.
                                            oFile.WriteLine(":23E:INTC")
                                            eInstructionCode = InstructionCode.INTC
                                        ElseIf oPayment.Priority Then
                                            oFile.WriteLine(":23E:URGP")
                                            eInstructionCode = InstructionCode.URGP
                                        ElseIf oPayment.Cheque > 0 Then
                                            'Different codes for Valvoro in Finland and Poland
                                            Select Case eSWIFTCountryCode
                                                ' A cheque from a Finnish or Polish debtor BIC uses
                                                ' CHQB. Every other country gets CORT, which keeps
                                                ' the :57A:/:57C: line and may also add :56A:.
                                                Case SWIFTCountryCode.Finland, SWIFTCountryCode.Poland
                                                    oFile.WriteLine(":23E:CHQB")
                                                    eInstructionCode = InstructionCode.CHQB
                                                Case Else
                                                    oFile.WriteLine(":23E:CORT")
                                                    eInstructionCode = InstructionCode.CORT
                                            End Select
                                        Else
                                            ' No :23E: line at all for this payment, and no :56A:
                                            ' below.
                                            eInstructionCode = InstructionCode.No_Code
                                        End If

                                        '32B Currency/Amount
                                        sLine1 = ":32B:"
                                        ' International payments need a 3-letter currency. Unlike
                                        ' the domestic layouts, there is no default.
                                        If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                            ' Lines already written for this payment are in the
                                            ' appended file when a check like this raises; the
                                            ' Finally block only closes the stream.
                                            Err.Raise(1000, "WriteMT101File", "No currencycode stated. The code must be 3 positions.." & vbCrLf & vbCrLf & "Currencycode:" & sCurrSWIFTcode & vbCrLf & sErrFixedText)
                                        ElseIf Len(Trim$(oPayment.MON_InvoiceCurrency)) <> 3 Then
                                            Err.Raise(1000, "WriteMT101File", "Wrong currencycode stated. The code must be 3 positions.." & vbCrLf & vbCrLf & "Currencycode:" & sCurrSWIFTcode & vbCrLf & sErrFixedText)
                                        Else
                                            sLine1 = sLine1 & Trim$(oPayment.MON_InvoiceCurrency)
                                        End If

                                        ' The whole payment amount, since the international layout
                                        ' writes one transaction per payment rather than one per
                                        ' invoice; for example, 150000 becomes 1500,00.
                                        sAmount = SWIFTConvertToCorrectAmount(oPayment.MON_InvoiceAmount)

                                        sLine1 = sLine1 & sAmount

                                        oFile.WriteLine(sLine1)

                                        If bDomestic Then
                                            If Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Then
                                                ' The correspondent bank in :56A: is written only
                                                ' for INTC and CORT.
                                                If eInstructionCode = InstructionCode.INTC Or eInstructionCode = InstructionCode.CORT Then
                                                    ' Trimmed on output only; the stored correspondent
                                                    ' BIC keeps any spaces.
                                                    oFile.WriteLine(":56A:" & Trim(oPayment.BANK_SWIFTCodeCorrBank))
                                                End If
                                            End If
                                        Else
                                        End If

                                        'For Valvoro they use a cheque-function that must use the code 57C:
                                        If Not eInstructionCode = InstructionCode.CHQB Then
                                            If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                ' Trimmed in place, so the length test and both
                                                ' output lines see the trimmed BIC, and the payment
                                                ' keeps the trimmed value after this call.
                                                oPayment.BANK_SWIFTCode = Trim(oPayment.BANK_SWIFTCode)
                                                If Len(oPayment.BANK_SWIFTCode) = 8 Or Len(oPayment.BANK_SWIFTCode) = 11 Then
                                                    ' Only branch types above 1 are written as a
                                                    ' clearing code. With a BIC, the line "://" plus two
                                                    ' letters plus the branch number comes first, and
                                                    ' the BIC follows on its own line.
                                                    If Not EmptyString(oPayment.BANK_BranchNo) And oPayment.BANK_BranchType > 1 Then
                                                        ' Added 19.06.2007
                                                        ' Note Format: ://SRTCCCCC     Where: SRT = Sort code
                                                        ' CCCCC= Key as found in K.2
                                                        sTmp = Nothing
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
                                                        oFile.WriteLine(":57A://" & sTmp & Trim(oPayment.BANK_BranchNo))
                                                        ' The BIC line has no tag of its own; it continues
                                                        ' the :57A: field started on the line before.
                                                        oFile.WriteLine(oPayment.BANK_SWIFTCode)
                                                    Else
                                                        ' A BIC with no branch number, or with a branch type
                                                        ' of 0 or 1, gives the single-line form.
                                                        oFile.WriteLine(":57A:" & oPayment.BANK_SWIFTCode)
                                                    End If
                                                Else
                                                    ' A BIC that is present but of another length stops
                                                    ' the run, even when a usable branch code is also
                                                    ' present.
                                                    Err.Raise(1000, "WriteMT101File", "Wrong SWIFT-code detected. The code must be either 8 or 11 positions." & vbCrLf & vbCrLf & "SWIFT-code:" & oPayment.BANK_SWIFTCode & vbCrLf & sErrFixedText)
                                                End If
                                            Else
                                                ' Without a BIC, the branch code alone identifies
                                                ' the beneficiary's bank, written in :57C:.
                                                If Not EmptyString(oPayment.BANK_BranchNo) And oPayment.BANK_BranchType > 1 Then
                                                    sTmp = Nothing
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
                                                    oFile.WriteLine(":57C://" & sTmp & Trim(oPayment.BANK_BranchNo))
                                                Else
                                                    ' Reached when there is no BIC and the branch number
                                                    ' is empty or its type is 0 or 1.
                                                    Err.Raise(1000, "WriteMT101File", "Neither a SWIFT-code nor a branchcode is stated. You must at least state one of the codes." & vbCrLf & vbCrLf & "SWIFT-code:" & oPayment.BANK_SWIFTCode & vbCrLf & sErrFixedText)
                                                End If
                                            End If
                                        End If

                                        sTmp = Nothing
                                        ' An empty beneficiary account is allowed only for cheques
                                        ' (CHQB) and for Swedish CORT or INTC payments. Every
                                        ' other case stops with an error.
                                        If EmptyString(oPayment.E_Account) Then
                                            ' A cheque may go without an account; :59: then starts
                                            ' with the name instead of an account.
                                            If eInstructionCode = InstructionCode.CHQB Then
                                                '57C
                                            ElseIf eSWIFTCountryCode = SWIFTCountryCode.Sweden And (eInstructionCode = InstructionCode.CORT Or eInstructionCode = InstructionCode.INTC) Then
                                            Else
                                                Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & oPayment.E_Account & vbCrLf & sErrFixedText)
                                            End If
                                        End If

                                        ' :59: gets one line for each part that is present:
                                        ' account, name, two address lines, then zip with city.
                                        ' Each part is cut to 35 characters, and the tag goes on
                                        ' whichever part comes first.
                                        sLine1 = vbNullString
                                        ' With an account, :59:/ plus the account opens the field,
                                        ' and the name and address parts follow on their own
                                        ' lines.
                                        If Not EmptyString(oPayment.E_Account) Then
                                            sLine1 = ":59:/" & Trim$(oPayment.E_Account)
                                        End If

                                        'Name and Address
                                        'Add Name
                                        If Not EmptyString(oPayment.E_Name) Then
                                            If EmptyString(sLine1) Then
                                                ' Without an account, the first part that is present
                                                ' takes the tag with no slash, for example :59:
                                                ' followed directly by the name.
                                                sLine1 = ":59:" & Left$(Trim$(oPayment.E_Name), 35)
                                            Else
                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                            End If
                                        End If
                                        'Add Adr1
                                        If Not EmptyString(oPayment.E_Adr1) Then
                                            If EmptyString(sLine1) Then
                                                sLine1 = ":59:" & Left$(Trim$(oPayment.E_Adr1), 35)
                                            Else
                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                            End If
                                        End If
                                        'Add Adr2
                                        If Not EmptyString(oPayment.E_Adr2) Then
                                            If EmptyString(sLine1) Then
                                                sLine1 = ":59:" & Left$(Trim$(oPayment.E_Adr2), 35)
                                            Else
                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                            End If
                                        End If
                                        'Add Zip and city
                                        If Not EmptyString(oPayment.E_Zip) Then
                                            If EmptyString(sLine1) Then
                                                ' Zip and city share one line, so zip 1234 and city
                                                ' C give 1234 C. An empty city leaves a trailing
                                                ' space, which the 35-character cut keeps.
                                                sLine1 = ":59:" & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                            Else
                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                            End If
                                        ElseIf Not EmptyString(oPayment.E_City) Then
                                            If EmptyString(sLine1) Then
                                                ' City alone is used only when there is no zip.
                                                sLine1 = ":59:" & Left$(Trim$(oPayment.E_City), 35)
                                            Else
                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                            End If
                                        End If

                                        ' The whole multi-line field goes out in one WriteLine,
                                        ' since the parts are already joined by CRLF. If every
                                        ' part is empty, an empty line is written.
                                        oFile.WriteLine(sLine1)


                                        '70 Remittance Information
                                        sNarrative = vbNullString
                                        ' All free texts of all invoices are joined without
                                        ' separators into one remittance text.
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreetext In oInvoice.Freetexts
                                                ' Invoices and their free texts are read in
                                                ' collection order and each text is trimmed before
                                                ' joining, so the texts "A " and " B" give AB.
                                                sNarrative = sNarrative & Trim(oFreetext.Text)
                                            Next oFreetext
                                        Next oInvoice

                                        ' :70: holds 4 lines of 35 characters, so 140 is the
                                        ' limit. With a profile in use, DiminishFreetext shortens
                                        ' the text; otherwise the tail is dropped.
                                        If Len(sNarrative) > 140 Then
                                            If oBabelFile.VB_ProfileInUse Then
                                                iMaxLength = 140
                                                ' DiminishFreetext gets the text, the 140 limit, and
                                                ' the name with the raw amount. Its result is
                                                ' written as returned, and the slicing below still
                                                ' caps it at four lines.
                                                sNarrative = WriteSEBScreen.DiminishFreetext(sNarrative, iMaxLength, oPayment.E_Name & vbCrLf & oPayment.MON_InvoiceAmount)
                                            Else
                                                ' Without a profile only the first 140 characters
                                                ' are kept; the rest is dropped.
                                                sNarrative = Left(sNarrative, 140)
                                            End If
                                        End If
                                        lFreetexts = 1
                                        ' Writes the text in 35-character slices, with :70: on the
                                        ' first only. For example, 80 characters give slices of
                                        ' 35, 35 and 10 on three lines.
                                        For lFreetexts = 1 To 4 ' 70:REMITTANCE INFORMATION (4*35)
                                            ' An empty remittance text writes no :70: line at all.
                                            If Not EmptyString(sNarrative) Then
                                                If lFreetexts = 1 Then
                                                    oFile.WriteLine(":70:" & Left$(sNarrative, 35))
                                                Else
                                                    oFile.WriteLine(Left$(sNarrative, 35))
                                                End If
                                                If Len(sNarrative) > 35 Then
                                                    ' Drops the 35 characters just written. The loop
                                                    ' stops after four lines, so nothing beyond 140
                                                    ' characters is written.
                                                    sNarrative = Mid$(sNarrative, 36)
                                                Else
                                                    sNarrative = vbNullString
                                                    Exit For
                                                End If
                                            Else
                                                Exit For
                                            End If
                                        Next lFreetexts

                                        '77B Regulatory reporting
                                        Select Case Mid(oPayment.BANK_I_SWIFTCode, 5, 2)
                                            Case "LU"
                                                ' Uses the first invoice only, even when the payment
                                                ' has several. The line is slash, code, slash,
                                                ' beneficiary country, then up to 19 characters of
                                                ' text with no separator: code C, country US and
                                                ' text Goods give /C/USGoods.
                                                sLine1 = "/" & bbGetStateBankCode(oPayment.Invoices(1).STATEBANK_Code, "LU", "", "") & "/" & Trim$(oPayment.E_CountryCode)
                                                If Not EmptyString(oPayment.Invoices(1).STATEBANK_Text) Then
                                                    sLine1 = sLine1 & Left$(Trim$(oPayment.Invoices(1).STATEBANK_Text), 19) ' TEXT TO THE STATED PAYMENT
                                                End If
                                            Case "NO"
                                                sLine1 = "/" & bbGetStateBankCode(oPayment.Invoices(1).STATEBANK_Code, "NO", "", "") & "/" & Trim$(oPayment.E_CountryCode)
                                                If Not EmptyString(oPayment.Invoices(1).STATEBANK_Text) Then
                                                    sLine1 = sLine1 & Left$(Trim$(oPayment.Invoices(1).STATEBANK_Text), 19) ' TEXT TO THE STATED PAYMENT
                                                End If
                                            Case "SE"
                                                sLine1 = "/" & bbGetStateBankCode(oPayment.Invoices(1).STATEBANK_Code, "SE", "", "") & "/" & Trim$(oPayment.E_CountryCode)
                                                If Not EmptyString(oPayment.Invoices(1).STATEBANK_Text) Then
                                                    sLine1 = sLine1 & Left$(Trim$(oPayment.Invoices(1).STATEBANK_Text), 19) 'TEXT TO THE STATED PAYMENT
                                                End If
                                            Case Else
                                                sLine1 = "//" & Mid(oPayment.BANK_I_SWIFTCode, 5, 2) 'SWIFTNR
                                        End Select

                                        oFile.WriteLine(":77B:" & sLine1)

                                        ' 71A Charge Information
                                        If eSWIFTCountryCode = SWIFTCountryCode.USA Then
                                            ' A US debtor BIC always gives OUR, whatever the two
                                            ' charge flags say.
                                            oFile.WriteLine(":71A:OUR")
                                        Else
                                            ' Charges follow two flags: both set gives OUR,
                                            ' exactly one set gives SHA, neither gives BEN.
                                            If oPayment.MON_ChargeMeDomestic Then
                                                If oPayment.MON_ChargeMeAbroad Then
                                                    oFile.WriteLine(":71A:OUR")
                                                Else
                                                    oFile.WriteLine(":71A:SHA")
                                                End If
                                            Else
                                                If oPayment.MON_ChargeMeAbroad Then
                                                    oFile.WriteLine(":71A:SHA")
                                                Else
                                                    oFile.WriteLine(":71A:BEN")
                                                End If
                                            End If
                                        End If

                                        ' Written last, so :36: follows :71A: for this payment.
                                        If Not EmptyString(sSWIFTExchRate) Then
                                            oFile.WriteLine(sSWIFTExchRate)
                                        End If

                                    Else

                                        ' Domestic payments write one transaction per invoice,
                                        ' each with its own :21:, :32B: and :59:. The amount is
                                        ' the invoice amount, not the payment amount.
                                        Select Case eSWIFTCountryCode
                                            Case SWIFTCountryCode.Denmark

                                                ' Danish layout: one transaction per invoice, each
                                                ' with a plain account, or, when the invoice carries
                                                ' a Unique_Id, a :59: form chosen by ValidateFI.
                                                For Each oInvoice In oPayment.Invoices

                                                    '21 Their Ref
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        ' lPaymentCounter counts payments, not invoices, so
                                                        ' every invoice of one payment without its own
                                                        ' reference gets the same :21: number.
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    If oPayment.PayType = "S" Then
                                                        ' Only salary gets a :23E: line in the Danish
                                                        ' layout.
                                                        oFile.WriteLine(":23E:SALY")
                                                    Else
                                                    End If

                                                    '32B In Danish Krone
                                                    sLine1 = ":32B:"
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        ' An empty currency means the local currency. Any
                                                        ' other 3-letter code is passed through.
                                                        sLine1 = sLine1 & "DKK"
                                                    ElseIf Len(Trim$(oPayment.MON_InvoiceCurrency)) <> 3 Then
                                                        Err.Raise(1000, "WriteMT101File", "Wrong currencycode detected. The code must be 3 positions." & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sErrFixedText)
                                                    Else
                                                        sLine1 = sLine1 & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If
                                                    ' The invoice amount, so each invoice of a payment
                                                    ' goes out with its own amount.
                                                    sAmount = SWIFTConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)
                                                    sLine1 = sLine1 & sAmount
                                                    oFile.WriteLine(sLine1)

                                                    '59 PAYEE NAME & ADDRESS (REQUIRED)

                                                    sTmp = vbNullString
                                                    ' Runs inside the invoice loop and changes the
                                                    ' payment itself, so later invoices of the same
                                                    ' payment see the account as already shortened.
                                                    oPayment.E_Account = Trim(oPayment.E_Account)
                                                    ' An IBAN loses its first four characters, the
                                                    ' country code and check digits, and the rest is
                                                    ' used as the account.
                                                    If ValidateIBAN(oPayment.E_Account, False) Then
                                                        ' Drops the first four characters; an 18-character
                                                        ' Danish IBAN leaves 14 characters, the bank code
                                                        ' and the account.
                                                        oPayment.E_Account = Mid(oPayment.E_Account, 5)
                                                    End If
                                                    If Len(Trim(oPayment.E_Account)) > 0 Then
                                                        ' sTmp is built from the invoice's Unique_Id. With
                                                        ' an account, "12345" gives "12-345-" and a
                                                        ' Unique_Id of one or two characters gives those
                                                        ' characters plus "-". Without an account, "12345"
                                                        ' gives "12-345". An empty sTmp means the plain
                                                        ' account form below.
                                                        If Len(oInvoice.Unique_Id) > 2 Then
                                                            sTmp = Left(oInvoice.Unique_Id, 2) & "-" & Mid(oInvoice.Unique_Id, 3) & "-" & sTmp
                                                        ElseIf Len(oInvoice.Unique_Id) > 0 Then
                                                            sTmp = Left(oInvoice.Unique_Id, 2) & "-" & sTmp
                                                        Else
                                                            sTmp = vbNullString
                                                        End If
                                                    Else
                                                        If Len(oInvoice.Unique_Id) > 0 Then
                                                            sTmp = Left(oInvoice.Unique_Id, 2) & "-" & Mid(oInvoice.Unique_Id, 3)
                                                        Else
                                                            sTmp = vbNullString
                                                        End If
                                                    End If

                                                    bAddE_Info = False
                                                    sNarrative = vbNullString
                                                    ' Salary payments (S) always use the plain account
                                                    ' form and carry no remittance text.
                                                    If oPayment.PayType = "S" Then
                                                        If Not EmptyString(oPayment.E_Account) Then
                                                            oFile.WriteLine(":59:/" & Trim$(oPayment.E_Account))
                                                        Else
                                                            Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                        End If
                                                        ' Writes the name and address block as continuation
                                                        ' lines of :59:; with nothing to write this is an
                                                        ' empty line.
                                                        oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                        bAddE_Info = False
                                                        sNarrative = vbNullString
                                                    Else
                                                        ' sTmp is empty only when the invoice has no
                                                        ' Unique_Id, so this is the ordinary transfer to an
                                                        ' account.
                                                        If Len(sTmp) = 0 Then
                                                            If Not EmptyString(oPayment.E_Account) Then
                                                                oFile.WriteLine(":59:/" & Trim$(oPayment.E_Account))
                                                            Else
                                                                Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                            End If

                                                            oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                            bAddE_Info = False
                                                            sNarrative = vbNullString
                                                            ' The invoice's free texts, trimmed and joined,
                                                            ' become the :70: text below.
                                                            For Each oFreetext In oInvoice.Freetexts
                                                                sNarrative = sNarrative & Trim(oFreetext.Text)
                                                            Next
                                                        Else
                                                            ' The return value of ValidateFI is not used; the
                                                            ' layout follows sFINNPostTypeMark as it stands
                                                            ' after the call. For 01 and 73 the free text is
                                                            ' sent. For 04/15 and 71/75 the type mark plus the
                                                            ' ledger code replaces it. A mark not listed writes
                                                            ' no :59: line.
                                                            If Not ValidateFI(sTmp, sFINNPostTypeMark, sFINNLedgerCode, sFINNAccountID, BabelFiles.FileType.HB_GlobalOnline_MT101, sFINNReturnMessage, True) Then
                                                            End If
                                                            Select Case sFINNPostTypeMark
                                                                Case "01"
                                                                    If Not EmptyString(oPayment.E_Account) Then
                                                                        ' The account follows /GIRO directly, so account 123
                                                                        ' gives :59:/GIRO123.
                                                                        oFile.WriteLine(":59:/GIRO" & Trim(oPayment.E_Account))
                                                                    Else
                                                                        Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                                    End If

                                                                    oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                                    bAddE_Info = True
                                                                    sNarrative = vbNullString
                                                                    For Each oFreetext In oInvoice.Freetexts
                                                                        sNarrative = sNarrative & Trim(oFreetext.Text)
                                                                    Next
                                                                Case "04", "15"
                                                                    If Not EmptyString(oPayment.E_Account) Then
                                                                        oFile.WriteLine(":59:/GIRO" & Trim(oPayment.E_Account))
                                                                    Else
                                                                        Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                                    End If
                                                                    oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                                    bAddE_Info = True
                                                                    ' The type mark and ledger code replace the free
                                                                    ' text; mark 04 with ledger code L gives :70:04L.
                                                                    sNarrative = sFINNPostTypeMark & sFINNLedgerCode
                                                                Case "71", "75"
                                                                    If Not EmptyString(oPayment.E_Account) Then
                                                                        ' Marks 71 and 75 put /FI instead of /GIRO before
                                                                        ' the account.
                                                                        oFile.WriteLine(":59:/FI" & Trim(oPayment.E_Account))
                                                                    Else
                                                                        Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                                    End If

                                                                    oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                                    bAddE_Info = True
                                                                    sNarrative = sFINNPostTypeMark & sFINNLedgerCode
                                                                Case "73"
                                                                    If Not EmptyString(oPayment.E_Account) Then
                                                                        oFile.WriteLine(":59:/FI" & Trim(oPayment.E_Account))
                                                                    Else
                                                                        Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                                    End If
                                                                    oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                                    ' Mark 73 writes the same /FI form as 71 and 75 but
                                                                    ' keeps the invoice's free text as the message.
                                                                    sNarrative = vbNullString
                                                                    For Each oFreetext In oInvoice.Freetexts
                                                                        sNarrative = sNarrative & Trim(oFreetext.Text)
                                                                    Next
                                                            End Select
                                                        End If
                                                    End If

                                                    ' Same 140-character limit as for international
                                                    ' :70:.
                                                    lFreetexts = 1
                                                    If Len(sNarrative) > 140 Then
                                                        If oBabelFile.VB_ProfileInUse Then
                                                            iMaxLength = 140
                                                            sNarrative = WriteSEBScreen.DiminishFreetext(sNarrative, iMaxLength, oPayment.E_Name & vbCrLf & oPayment.MON_InvoiceAmount)
                                                        Else
                                                            sNarrative = Left(sNarrative, 140)
                                                        End If
                                                    End If

                                                    lFreetexts = 1
                                                    For lFreetexts = 1 To 4 ' 70:REMITTANCE INFORMATION (4*35)
                                                        If Not EmptyString(sNarrative) Then
                                                            If lFreetexts = 1 Then
                                                                oFile.WriteLine(":70:" & Left$(sNarrative, 35))
                                                            Else
                                                                oFile.WriteLine(Left$(sNarrative, 35))
                                                            End If
                                                            If Len(sNarrative) > 35 Then
                                                                sNarrative = Mid$(sNarrative, 36)
                                                            Else
                                                                sNarrative = vbNullString
                                                                Exit For
                                                            End If
                                                        Else
                                                            Exit For
                                                        End If

                                                    Next lFreetexts

                                                Next oInvoice

                                            Case SWIFTCountryCode.Finland
                                                If sSpecial = "LANVITIX_NV" Then
                                                    MsgBox("Writing a finnish payment")
                                                End If

                                                ' Finnish layout: one transaction per invoice, each
                                                ' closed by :71A:SHA.
                                                For Each oInvoice In oPayment.Invoices

                                                    '21 Their Ref
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    ' Every Finnish domestic transaction gets a :23E:
                                                    ' line. Salary with pay code 203 gets a second one,
                                                    ' OTHR/SALY.
                                                    If oPayment.Priority Then
                                                        oFile.WriteLine(":23E:URGP")
                                                    Else
                                                        oFile.WriteLine(":23E:OTHR/DMST")
                                                    End If

                                                    ' PayCode must equal 203 for both the extra salary
                                                    ' line and the organisation-number :70: below.
                                                    If oPayment.PayType = "S" And oPayment.PayCode = "203" Then
                                                        oFile.WriteLine(":23E:OTHR/SALY")
                                                    End If

                                                    '32B Currency/Amount
                                                    sLine1 = ":32B:"
                                                    ' An empty currency is sent as EUR; any other
                                                    ' three-letter code passes unchanged.
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine1 = sLine1 & "EUR"
                                                    ElseIf Len(Trim$(oPayment.MON_InvoiceCurrency)) <> 3 Then
                                                        Err.Raise(1000, "WriteMT101File", "Wrong currencycode detected. The code must be 3 positions." & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sErrFixedText)
                                                    Else
                                                        sLine1 = sLine1 & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If
                                                    sAmount = SWIFTConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)
                                                    sLine1 = sLine1 & sAmount
                                                    oFile.WriteLine(sLine1)

                                                    sLine1 = ""
                                                    ' :57A: is written only when a BIC is present. An
                                                    ' unlisted branch type leaves ":57A:" alone on the
                                                    ' first line with the BIC below it. In this branch,
                                                    ' Chips gives CH and CC gives CC.
                                                    If Not EmptyString(oPayment.BANK_SWIFTCode) Then
                                                        ' Here any branch type other than 0 counts, unlike
                                                        ' the above-1 test of the international layout.
                                                        If Not EmptyString(oPayment.BANK_BranchNo) And oPayment.BANK_BranchType <> 0 Then
                                                            Select Case oPayment.BANK_BranchType
                                                                Case BabelFiles.BankBranchType.Fedwire
                                                                    sLine1 = ":57A://FW" & oPayment.BANK_BranchNo
                                                                Case BabelFiles.BankBranchType.SortCode
                                                                    sLine1 = ":57A://SC" & oPayment.BANK_BranchNo
                                                                Case BabelFiles.BankBranchType.Bankleitzahl
                                                                    sLine1 = ":57A://BL" & oPayment.BANK_BranchNo
                                                                Case BabelFiles.BankBranchType.Chips
                                                                    sLine1 = ":57A://CH" & oPayment.BANK_BranchNo
                                                                Case BabelFiles.BankBranchType.CC
                                                                    sLine1 = ":57A://CC" & oPayment.BANK_BranchNo
                                                                Case Else
                                                                    sLine1 = ":57A:"
                                                            End Select

                                                            ' In this form the BIC always goes on its own line
                                                            ' below the branch line.
                                                            sLine1 = sLine1 & vbCrLf & Trim$(oPayment.BANK_SWIFTCode)
                                                        Else
                                                            sLine1 = ":57A:" & Trim$(oPayment.BANK_SWIFTCode)
                                                        End If
                                                        ' The bank name, when present, becomes one more line
                                                        ' of :57A:.
                                                        If Not EmptyString(oPayment.BANK_Name) Then
                                                            sLine1 = sLine1 & vbCrLf & Trim$(oPayment.BANK_Name)
                                                        End If
                                                        ' Without a BIC no :57A: is written; a branch number
                                                        ' alone is not sent for Finland.
                                                        oFile.WriteLine(sLine1)
                                                    End If

                                                    ' An empty account stops the run after :21:, :23E:,
                                                    ' :32B: and any :57A: were written.
                                                    If EmptyString(oPayment.E_Account) Then
                                                        Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                    Else
                                                        'Finnish payment
                                                        sLine1 = ":59:/" & Trim$(oPayment.E_Account)
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                                        End If

                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                                        Else
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                            End If
                                                        End If
                                                    End If

                                                    oFile.WriteLine(sLine1)

                                                    ' For salary with pay code 203, :70: holds the
                                                    ' beneficiary's organisation number without hyphens,
                                                    ' and no free text is sent.
                                                    If oPayment.PayType = "S" And oPayment.PayCode = "203" Then
                                                        ' Without an organisation number no :70: is written
                                                        ' for such a salary payment.
                                                        If Not EmptyString(oPayment.e_OrgNo) Then
                                                            oFile.WriteLine(":70:" & Replace(Trim$(oPayment.e_OrgNo), "-", vbNullString))
                                                        End If
                                                    Else
                                                        '70 Remittance Information
                                                        If Not EmptyString(oInvoice.Unique_Id) Then
                                                            ' Rewrites the invoice's own Unique_Id, so 000123
                                                            ' becomes 123, and the checks below use the
                                                            ' shortened value.
                                                            oInvoice.Unique_Id = RemoveLeadingCharacters(oInvoice.Unique_Id, "0")
                                                            ' More than 20 characters left after the zeros are
                                                            ' removed stops the run.
                                                            If Len(Trim(oInvoice.Unique_Id)) > 20 Then
                                                                Err.Raise(1000, "WriteMT101File", "The reference stated is too long. Maximum length is 20 digits." & vbCrLf & vbCrLf & "Reference:" & Trim$(oInvoice.Unique_Id) & vbCrLf & sErrFixedText)
                                                            ElseIf Not vbIsNumeric(Trim(oInvoice.Unique_Id), "0123456789") Then
                                                                Err.Raise(1000, "WriteMT101File", "The reference stated is not valid, it must be numeric." & vbCrLf & vbCrLf & "Reference:" & Trim$(oInvoice.Unique_Id) & vbCrLf & sErrFixedText)
                                                            Else
                                                                ' The reference follows OCR with no separator, so
                                                                ' 123 gives :70:OCR123.
                                                                oFile.WriteLine(":70:OCR" & Trim(oInvoice.Unique_Id))
                                                            End If
                                                        Else
                                                            sNarrative = vbNullString
                                                            ' Without a reference the free text is used. There
                                                            ' is no 140-character step here, but the four
                                                            ' 35-character slices still stop at 140.
                                                            For Each oFreetext In oInvoice.Freetexts
                                                                sNarrative = sNarrative & Trim(oFreetext.Text)
                                                            Next oFreetext
                                                            lFreetexts = 1
                                                            For lFreetexts = 1 To 4 ' 70:REMITTANCE INFORMATION (4*35)
                                                                If Not EmptyString(sNarrative) Then
                                                                    If lFreetexts = 1 Then
                                                                        oFile.WriteLine(":70:" & Left$(sNarrative, 35))
                                                                    Else
                                                                        oFile.WriteLine(Left$(sNarrative, 35))
                                                                    End If
                                                                    If Len(sNarrative) > 35 Then
                                                                        sNarrative = Mid$(sNarrative, 36)
                                                                    Else
                                                                        sNarrative = vbNullString
                                                                        Exit For
                                                                    End If
                                                                Else
                                                                    Exit For
                                                                End If

                                                            Next lFreetexts
                                                        End If
                                                    End If

                                                    ' Written after :70: for every Finnish transaction,
                                                    ' whatever the charge flags say.
                                                    oFile.WriteLine(":71A:SHA")

                                                Next oInvoice
                                            Case SWIFTCountryCode.France
                                                ' French layout: one transaction per invoice, with
                                                ' no bank line and no :71A:.
                                                For Each oInvoice In oPayment.Invoices

                                                    '21 Their Ref
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    ' Only salary with pay code 203 gets a :23E: line in
                                                    ' the French layout.
                                                    If oPayment.PayType = "S" And oPayment.PayCode = "203" Then
                                                        oFile.WriteLine(":23E:OTHR/SALY")
                                                    End If

                                                    '32B Currency/Amount
                                                    sLine1 = ":32B:"
                                                    ' French domestic payments accept only EUR, and an
                                                    ' empty currency is read as EUR.
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine1 = sLine1 & "EUR"
                                                    ElseIf Trim$(oPayment.MON_InvoiceCurrency) = "EUR" Then
                                                        sLine1 = sLine1 & "EUR"
                                                    Else
                                                        Err.Raise(1000, "WriteMT101File", "Wrong currencycode detected. The code must be EUR." & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sErrFixedText)
                                                    End If
                                                    sAmount = SWIFTConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)
                                                    sLine1 = sLine1 & sAmount
                                                    oFile.WriteLine(sLine1)

                                                    ' Checked after :32B: has been written for this
                                                    ' invoice.
                                                    If EmptyString(oPayment.E_Account) Then
                                                        Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                    Else
                                                        sLine1 = ":59:/" & Trim$(oPayment.E_Account)
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                                        End If

                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                                        Else
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                            End If
                                                        End If
                                                    End If

                                                    oFile.WriteLine(sLine1)

                                                    '70 Remittance Information
                                                    sNarrative = vbNullString
                                                    ' All free texts of the invoice are joined; the four
                                                    ' slices below cap the text at 140 characters.
                                                    For Each oFreetext In oInvoice.Freetexts
                                                        sNarrative = sNarrative & Trim(oFreetext.Text)
                                                    Next oFreetext
                                                    lFreetexts = 1
                                                    For lFreetexts = 1 To 4 ' 70:REMITTANCE INFORMATION (4*35)
                                                        If Not EmptyString(sNarrative) Then
                                                            If lFreetexts = 1 Then
                                                                oFile.WriteLine(":70:" & Left$(sNarrative, 35))
                                                            Else
                                                                oFile.WriteLine(Left$(sNarrative, 35))
                                                            End If
                                                            If Len(sNarrative) > 35 Then
                                                                sNarrative = Mid$(sNarrative, 36)
                                                            Else
                                                                sNarrative = vbNullString
                                                                Exit For
                                                            End If
                                                        Else
                                                            Exit For
                                                        End If

                                                    Next lFreetexts
                                                Next oInvoice
                                            Case SWIFTCountryCode.Germany
                                                'Is it an IBAN ??
                                                If ValidateIBAN(oPayment.E_Account, False) Then
                                                    ' Set so the branch check below accepts the code
                                                    ' taken from the IBAN.
                                                    oPayment.BANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl
                                                    ' Characters 5 to 12 become the bank code and the
                                                    ' rest the account, so a 22-character German IBAN
                                                    ' gives an 8-digit bank code and a 10-digit account.
                                                    ' This runs once per payment, before the invoice
                                                    ' loop.
                                                    oPayment.BANK_BranchNo = Mid(oPayment.E_Account, 5, 8)
                                                    oPayment.E_Account = Mid(oPayment.E_Account, 13)
                                                End If

                                                For Each oInvoice In oPayment.Invoices

                                                    '21 Their Ref
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    '32B Currency/Amount
                                                    sLine1 = ":32B:"
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine1 = sLine1 & "EUR"
                                                    ElseIf Not (Trim$(oPayment.MON_InvoiceCurrency) = "EUR") Then
                                                        ' Only EUR or an empty currency is accepted.
                                                        Err.Raise(1000, "WriteMT101File", "Wrong currencycode detected for German local payments. The code must be EUR." & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sErrFixedText)
                                                    Else
                                                        sLine1 = sLine1 & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If

                                                    sAmount = SWIFTConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)
                                                    sLine1 = sLine1 & sAmount
                                                    oFile.WriteLine(sLine1)

                                                    ' A branch number stored with a leading "BL" loses
                                                    ' it before validation.
                                                    If Left$(oPayment.BANK_BranchNo, 2) = "BL" Then 'Bankleitzahl
                                                        oPayment.BANK_BranchNo = Mid(oPayment.BANK_BranchNo, 3)
                                                    End If
                                                    ' A missing branch type (0) is taken as a bank code.
                                                    ' Any type other than Bankleitzahl stops the file.
                                                    If Not oPayment.BANK_BranchType = BabelFiles.BankBranchType.Bankleitzahl And oPayment.BANK_BranchType <> 0 Then
                                                        Err.Raise(1000, "WriteMT101File", "Wrong branchtype stated for a domestic German payment. A BLZ code is mandatory." & vbCrLf & vbCrLf & sErrFixedText)
                                                    Else
                                                        ' ValidateBankID checks the number as a bank code
                                                        ' and returns its reason in sFINNReturnMessage,
                                                        ' which then becomes the error text.
                                                        If Not ValidateBankID(BabelFiles.BankBranchType.Bankleitzahl, oPayment.BANK_BranchNo, False, sFINNReturnMessage) Then
                                                            Err.Raise(1000, "WriteMT101File", sFINNReturnMessage & vbCrLf & vbCrLf & "BLZ Code:" & Trim$(oPayment.BANK_BranchNo) & vbCrLf & sErrFixedText)
                                                        Else
                                                            ' Every German transaction carries its bank code in
                                                            ' :57C: after //BL.
                                                            oFile.WriteLine(":57C://BL" & Trim$(oPayment.BANK_BranchNo))
                                                        End If
                                                    End If

                                                    If EmptyString(oPayment.E_Account) Then
                                                        Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                    Else
                                                        'German payment
                                                        sLine1 = ":59:/" & Trim$(oPayment.E_Account)
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                                        End If

                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                                        Else
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                            End If
                                                        End If
                                                    End If

                                                    oFile.WriteLine(sLine1)

                                                    sNarrative = vbNullString
                                                    For Each oFreetext In oInvoice.Freetexts
                                                        sNarrative = sNarrative & Trim(oFreetext.Text)
                                                    Next oFreetext

                                                    lFreetexts = 1
                                                    For lFreetexts = 1 To 4 ' 70:REMITTANCE INFORMATION (4*35)
                                                        If Not EmptyString(sNarrative) Then
                                                            If lFreetexts = 1 Then
                                                                oFile.WriteLine(":70:" & Left$(sNarrative, 35))
                                                            Else
                                                                oFile.WriteLine(Left$(sNarrative, 35))
                                                            End If
                                                            If Len(sNarrative) > 35 Then
                                                                sNarrative = Mid$(sNarrative, 36)
                                                            Else
                                                                sNarrative = vbNullString
                                                                Exit For
                                                            End If
                                                        Else
                                                            Exit For
                                                        End If

                                                    Next lFreetexts

                                                Next oInvoice

                                            Case SWIFTCountryCode.Great_Britain
                                                'Is it an IBAN ??
                                                If ValidateIBAN(Trim(oPayment.E_Account), False) Then
                                                    oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode
                                                    ' Characters 9 to 14 become the sort code and the
                                                    ' account starts at character 15, so a 22-character
                                                    ' British IBAN gives a 6-digit sort code and an
                                                    ' 8-digit account.
                                                    oPayment.BANK_BranchNo = Mid(oPayment.E_Account, 9, 6)
                                                    oPayment.E_Account = Mid(oPayment.E_Account, 15)
                                                End If

                                                For Each oInvoice In oPayment.Invoices

                                                    '21 Their Ref
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    ' A cheque clears Priority on the payment so it is
                                                    ' never also urgent. Only a payment that is neither
                                                    ' cheque nor urgent takes the short bOwnaccount
                                                    ' layout, with the name and :70: cut to 18
                                                    ' characters.
                                                    If oPayment.Cheque > 0 Then
                                                        ' Changes the payment object itself, so Priority
                                                        ' stays cleared after this call.
                                                        oPayment.Priority = False
                                                        bOwnaccount = False

                                                        '23E CHEQUE
                                                        oFile.WriteLine(":23E:CHQB")
                                                    ElseIf oPayment.Priority Then
                                                        oFile.WriteLine(":23E:URGP")
                                                        bOwnaccount = False
                                                    Else
                                                        bOwnaccount = True
                                                    End If

                                                    '32B Currency/Amount
                                                    sLine1 = ":32B:"
                                                    ' An empty currency is sent as GBP; any three-letter
                                                    ' code passes unchanged.
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine1 = sLine1 & "GBP"
                                                    ElseIf Len(Trim$(oPayment.MON_InvoiceCurrency)) <> 3 Then
                                                        Err.Raise(1000, "WriteMT101File", "Wrong currencycode detected for British local payments. The code must be GBP." & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sErrFixedText)
                                                    Else
                                                        sLine1 = sLine1 & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If

                                                    sAmount = SWIFTConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)
                                                    sLine1 = sLine1 & sAmount
                                                    oFile.WriteLine(sLine1)

                                                    ' Cheques carry no :57C: line and need no sort code.
                                                    If Not (oPayment.Cheque > 0) Then
                                                        ' Type 0 is accepted, and the number is then
                                                        ' validated as a sort code.
                                                        If Not oPayment.BANK_BranchType = BabelFiles.BankBranchType.SortCode And oPayment.BANK_BranchType <> 0 Then
                                                            Err.Raise(1000, "WriteMT101File", "Wrong branchtype stated for a domestic Britsh payment. A sort code is mandatory." & vbCrLf & vbCrLf & sErrFixedText)
                                                        Else
                                                            If Not ValidateBankID(BabelFiles.BankBranchType.SortCode, oPayment.BANK_BranchNo, False, sFINNReturnMessage) Then
                                                                Err.Raise(1000, "WriteMT101File", sFINNReturnMessage & vbCrLf & vbCrLf & "BLZ Code:" & Trim$(oPayment.BANK_BranchNo) & vbCrLf & sErrFixedText)
                                                            Else
                                                                ' The sort code goes in :57C: after //SC.
                                                                oFile.WriteLine(":57C://SC" & Trim$(oPayment.BANK_BranchNo))
                                                            End If
                                                        End If
                                                    End If

                                                    ' The short layout: account plus at most 18
                                                    ' characters of name, with no address lines. An
                                                    ' empty account gives just :59:/ here.
                                                    If bOwnaccount Then
                                                        sLine1 = ":59:/" & Trim$(oPayment.E_Account)
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Name), 18)
                                                        End If
                                                        oFile.WriteLine(sLine1)
                                                    Else
                                                        'E_Account not necessary if you receive a cheque
                                                        If EmptyString(oPayment.E_Account) And Not (oPayment.Cheque > 0) Then
                                                            Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                        Else
                                                            ' For a cheque an empty account is allowed; for an
                                                            ' urgent payment it stops the run. Cheque is
                                                            ' numeric, and any non-zero value counts as True
                                                            ' here.
                                                            If oPayment.Cheque Then
                                                                ' A cheque needs at least a name or an address line,
                                                                ' and its account may then be empty.
                                                                If EmptyString(oPayment.E_Name & oPayment.E_Adr1 & oPayment.E_Adr2 & oPayment.E_Adr3) Then
                                                                    Err.Raise(1000, "WriteMT101File", "Full name and address must be No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Name + address: " & Trim(oPayment.E_Name) & "-" & Trim(oPayment.E_Adr1) & "-" & Trim(oPayment.E_Adr2) & "-" & Trim(oPayment.E_Adr3) & "-" & Trim(oPayment.E_Zip) & "-" & Trim(oPayment.E_City) & vbCrLf & sErrFixedText)
                                                                End If
                                                            End If

                                                            ' With a cheque and no account the line starts as
                                                            ' :59:/ and the name follows on the next line.
                                                            sLine1 = ":59:/" & Trim$(oPayment.E_Account)
                                                            If Not EmptyString(oPayment.E_Name) Then
                                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr1) Then
                                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                                            End If
                                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                                            End If

                                                            If Not EmptyString(oPayment.E_Zip) Then
                                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                                            Else
                                                                If Not EmptyString(oPayment.E_City) Then
                                                                    sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                                End If
                                                            End If
                                                        End If

                                                        oFile.WriteLine(sLine1)
                                                    End If

                                                    sNarrative = vbNullString
                                                    For Each oFreetext In oInvoice.Freetexts
                                                        sNarrative = sNarrative & Trim(oFreetext.Text)
                                                    Next oFreetext
                                                    If bOwnaccount Then
                                                        ' Only the first 18 characters are kept; with no
                                                        ' free text the line is the bare :70: tag.
                                                        oFile.WriteLine(":70:" & Left$(sNarrative, 18))
                                                    Else
                                                        lFreetexts = 1
                                                        For lFreetexts = 1 To 4 ' 70:REMITTANCE INFORMATION (4*35)
                                                            If Not EmptyString(sNarrative) Then
                                                                If lFreetexts = 1 Then
                                                                    oFile.WriteLine(":70:" & Left$(sNarrative, 35))
                                                                Else
                                                                    oFile.WriteLine(Left$(sNarrative, 35))
                                                                End If
                                                                If Len(sNarrative) > 35 Then
                                                                    sNarrative = Mid$(sNarrative, 36)
                                                                Else
                                                                    sNarrative = vbNullString
                                                                    Exit For
                                                                End If
                                                            Else
                                                                Exit For
                                                            End If

                                                        Next lFreetexts
                                                    End If
                                                Next oInvoice
                                            ' Hong_Kong, Luxemburg, Norway, Poland, Singapore and
                                            ' USA have empty cases, so a domestic payment from one
                                            ' of these countries writes no transaction lines; its
                                            ' sequence A is still written and the payment is still
                                            ' marked Exported.
                                            Case SWIFTCountryCode.Hong_Kong

                                            Case SWIFTCountryCode.Luxemburg

                                            Case SWIFTCountryCode.Netherlands
                                                'Is it an IBAN ??
                                                If ValidateIBAN(oPayment.E_Account, False) Then
                                                    ' A Dutch IBAN keeps the account from character 9
                                                    ' with leading zeros removed. For example,
                                                    ' "0001234567" becomes "1234567".
                                                    oPayment.E_Account = RemoveLeadingCharacters(Mid(oPayment.E_Account, 9), "0")
                                                End If

                                                For Each oInvoice In oPayment.Invoices

                                                    '21 Their Ref
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    ' Salary (S or M) clears Priority and is sent as
                                                    ' OTHR/SALY.
                                                    If oPayment.PayType = "S" Or oPayment.PayType = "M" Then
                                                        ' Clears urgency on the payment object itself, so a
                                                        ' salary payment is never sent as urgent.
                                                        oPayment.Priority = False
                                                        bOwnaccount = False

                                                        oFile.WriteLine(":23E:OTHR/SALY")
                                                    ElseIf oPayment.Priority Then
                                                        oFile.WriteLine(":23E:URGP")
                                                        bOwnaccount = False
                                                    Else
                                                        bOwnaccount = True
                                                    End If

                                                    '32B Currency/Amount
                                                    sLine1 = ":32B:"
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine1 = sLine1 & "EUR"
                                                    ElseIf Not (Trim$(oPayment.MON_InvoiceCurrency) = "EUR") Then
                                                        Err.Raise(1000, "WriteMT101File", "Wrong currencycode detected for Dutch local payments. The code must be EUR." & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sErrFixedText)
                                                    Else
                                                        sLine1 = sLine1 & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If

                                                    sAmount = SWIFTConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)
                                                    sLine1 = sLine1 & sAmount
                                                    oFile.WriteLine(sLine1)

                                                    'Accountnumber 3-9 digits
                                                    oPayment.E_Account = Trim(oPayment.E_Account)
                                                    ' Dutch accounts must have 3 to 9 characters after
                                                    ' trimming. Fewer than 8 means a post account, which
                                                    ' needs the city, as does an urgent payment.
                                                    If Len(oPayment.E_Account) < 3 Or Len(oPayment.E_Account) > 9 Then
                                                        Err.Raise(1000, "WriteMT101File", "No or wrong accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                    Else
                                                        'Check if this is a post account
                                                        If Len(oPayment.E_Account) < 8 Then
                                                            ' The account was trimmed in place just before the
                                                            ' length test, so surrounding spaces do not count. 3
                                                            ' to 7 characters means a post account and 8 or 9 a
                                                            ' bank account: 1234567 is a post account, 123456789
                                                            ' a bank account.
                                                            bPostAccount = True
                                                        Else
                                                            bPostAccount = False
                                                        End If

                                                        If bPostAccount Or oPayment.Priority Then
                                                            ' Runs before :59: is built, so any address fields
                                                            ' it sets are included. Its return value is not
                                                            ' used.
                                                            bAddressRetrieved = RetrieveZipAndCityFromTheAddress(oPayment, True)
                                                        End If
                                                        ' Written without a further Trim, because the
                                                        ' account was trimmed in place above.
                                                        sLine1 = ":59:/" & oPayment.E_Account
                                                        If Not EmptyString(oPayment.E_Name) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Name), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
                                                        End If
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
                                                        End If
                                                        ' The city is checked after the name lines are built
                                                        ' but before zip and city are added, so
                                                        ' RetrieveZipAndCityFromTheAddress has already had
                                                        ' its chance to fill it.
                                                        If bPostAccount Then
                                                            If EmptyString(oPayment.E_City) Then
                                                                Err.Raise(1000, "WriteMT101File", "When a payment is done to a post bankaccount, the receivers city is mandatory." & vbCrLf & vbCrLf & "City:" & Trim$(oPayment.E_City) & vbCrLf & sErrFixedText)
                                                            End If
                                                        ElseIf oPayment.Priority Then
                                                            If EmptyString(oPayment.E_City) Then
                                                                Err.Raise(1000, "WriteMT101File", "When it is an urgent payment, the receivers city is mandatory." & vbCrLf & vbCrLf & "City:" & Trim$(oPayment.E_City) & vbCrLf & sErrFixedText)
                                                            End If
                                                        End If
                                                        If Not EmptyString(oPayment.E_Zip) Then
                                                            sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
                                                        Else
                                                            If Not EmptyString(oPayment.E_City) Then
                                                                sLine1 = sLine1 & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
                                                            End If
                                                        End If
                                                    End If
                                                    oFile.WriteLine(sLine1)

                                                    ' For a payment that is neither salary nor urgent, a
                                                    ' Unique_Id is an acceptgiro reference. Leading
                                                    ' zeros are removed, it must be 9 to 18 digits and
                                                    ' numeric only, and it replaces the free text.
                                                    If bOwnaccount And Not EmptyString(oInvoice.Unique_Id) Then
                                                        ' Rewrites the invoice's Unique_Id, so 000123456789
                                                        ' becomes 123456789, which has 9 digits and passes.
                                                        oInvoice.Unique_Id = RemoveLeadingCharacters(oInvoice.Unique_Id, "0")
                                                        If Len(Trim(oInvoice.Unique_Id)) > 18 Or Len(Trim(oInvoice.Unique_Id)) < 9 Then
                                                            Err.Raise(1000, "WriteMT101File", "The reference stated on the acceptgiro-payment is of wrong length. The length must be bewtween 9 and 18 digits including the form code." & vbCrLf & vbCrLf & "Reference:" & Trim$(oInvoice.Unique_Id) & vbCrLf & sErrFixedText)
                                                        ElseIf Not vbIsNumeric(Trim(oInvoice.Unique_Id), "0123456789") Then
                                                            Err.Raise(1000, "WriteMT101File", "The reference stated on the acceptgiro-payment is not valid, it must be numeric." & vbCrLf & vbCrLf & "Reference:" & Trim$(oInvoice.Unique_Id) & vbCrLf & sErrFixedText)
                                                        Else
                                                            ' The reference is written alone, with no prefix.
                                                            oFile.WriteLine(":70:" & Trim(oInvoice.Unique_Id))
                                                        End If
                                                    Else

                                                        sNarrative = vbNullString
                                                        For Each oFreetext In oInvoice.Freetexts
                                                            sNarrative = sNarrative & Trim(oFreetext.Text)
                                                        Next oFreetext
                                                        ' Non-urgent, non-salary text lines are 32
                                                        ' characters, the others 35. With four lines at
                                                        ' most, that is 128 or 140 characters, and any
                                                        ' longer text is dropped.
                                                        If bOwnaccount Then
                                                            iLineLength = 32
                                                        Else
                                                            iLineLength = 35
                                                        End If

                                                        lFreetexts = 1
                                                        For lFreetexts = 1 To 4 ' 70:REMITTANCE INFORMATION (4 lines)
                                                            If Not EmptyString(sNarrative) Then
                                                                If lFreetexts = 1 Then
                                                                    oFile.WriteLine(":70:" & Left$(sNarrative, iLineLength))
                                                                Else
                                                                    oFile.WriteLine(Left$(sNarrative, iLineLength))
                                                                End If
                                                                If Len(sNarrative) > iLineLength Then
                                                                    ' Drops what was just written: 70 characters at
                                                                    ' width 32 give lines of 32, 32 and 6.
                                                                    sNarrative = Mid$(sNarrative, iLineLength + 1)
                                                                Else
                                                                    sNarrative = vbNullString
                                                                    Exit For
                                                                End If
                                                            Else
                                                                Exit For
                                                            End If

                                                        Next lFreetexts
                                                    End If
                                                Next oInvoice
                                            Case SWIFTCountryCode.Norway

                                            Case SWIFTCountryCode.Poland

                                            Case SWIFTCountryCode.Singapore

                                            Case SWIFTCountryCode.Sweden
                                                ' Swedish layout: one transaction per invoice, with
                                                ' the account type deciding the :57C: and :59: form.
                                                For Each oInvoice In oPayment.Invoices

                                                    '21 Their Ref
                                                    If EmptyString(oInvoice.REF_Own) Then
                                                        oFile.WriteLine(":21:" & Trim$(Str(lPaymentCounter)))
                                                    Else
                                                        oFile.WriteLine(":21:" & Right$(Trim$(oInvoice.REF_Own), 16))
                                                    End If

                                                    ' Salary gets its own :23E: line.
                                                    If oPayment.PayType = "S" Then
                                                        oFile.WriteLine(":23E:SALY")
                                                    End If

                                                    '32B Currency/Amount
                                                    sLine1 = ":32B:"
                                                    If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                        sLine1 = sLine1 & "SEK"
                                                    ElseIf Len(Trim$(oPayment.MON_InvoiceCurrency)) <> 3 Then
                                                        Err.Raise(1000, "WriteMT101File", "Wrong currencycode detected. The code must be 3 positions." & vbCrLf & vbCrLf & "Currencycode:" & Trim$(oPayment.MON_InvoiceCurrency) & vbCrLf & sErrFixedText)
                                                    Else
                                                        sLine1 = sLine1 & Trim$(oPayment.MON_InvoiceCurrency)
                                                    End If

                                                    sAmount = SWIFTConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)
                                                    sLine1 = sLine1 & sAmount
                                                    oFile.WriteLine(sLine1)

                                                    'Make different handling for IBAN-codes.
                                                    If ValidateIBAN(oPayment.E_Account, False) Then
                                                        oPayment.E_Account = Trim(oPayment.E_Account)
                                                        ' Characters 5 to 8 of the IBAN choose one of three
                                                        ' ways to rebuild the account from character 9 on.
                                                        sTmp = Mid(oPayment.E_Account, 5, 4)
                                                        If sTmp = "6000" Then
                                                            ' Keeps those four characters in front of the rest
                                                            ' without leading zeros, so a rest of 00012345 gives
                                                            ' 600012345.
                                                            oPayment.E_Account = sTmp & RemoveLeadingCharacters(Mid(oPayment.E_Account, 9), "0") 'The rest are the accountnumber
                                                            oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount

                                                        ElseIf sTmp = "8000" Then
                                                            oPayment.E_Account = RemoveLeadingCharacters(Mid(oPayment.E_Account, 9), "0") 'The rest are the accountnumber
                                                            ' After the leading zeros are gone, the fifth
                                                            ' character is dropped, so 1234567890 becomes
                                                            ' 123467890.
                                                            oPayment.E_Account = (Left(oPayment.E_Account, 4) & Mid(oPayment.E_Account, 6))
                                                            oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount

                                                        Else
                                                            ' Any other value keeps only the rest, without
                                                            ' leading zeros.
                                                            oPayment.E_Account = RemoveLeadingCharacters(Mid(oPayment.E_Account, 9), "0") 'The rest are the accountnumber
                                                            oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount

                                                        End If

                                                    End If
                                                    oPayment.E_Account = Trim(oPayment.E_Account) 'So we don't get padded strings...

                                                    ' Salary always goes to a bank account. Otherwise an
                                                    ' account with no type gets one from its form. With
                                                    ' a hyphen and 8 to 10 characters it is bankgiro,
                                                    ' and the hyphen is removed. Without that, 7 to 9
                                                    ' characters is bankgiro, 10 to 14 is a bank
                                                    ' account, and 6 or fewer or 15 or more is PlusGiro.
                                                    ' Example: "123-4567" becomes bankgiro "1234567",
                                                    ' and "12345" becomes PlusGiro.
                                                    If oPayment.PayType = "S" Then
                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                                    Else
                                                        If oPayment.E_AccountType = BabelFiles.AccountType.NoAccountType And Not EmptyString(oPayment.E_Account) Then
                                                            If InStr(1, oPayment.E_Account, "-", vbTextCompare) > 0 _
                                                            And (Len(oPayment.E_Account) = 8 Or Len(oPayment.E_Account) = 9 Or Len(oPayment.E_Account) = 10) Then
                                                                oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                                oPayment.E_Account = Replace(oPayment.E_Account, "-", vbNullString)
                                                            Else
                                                                If Len(oPayment.E_Account) = 7 Or Len(oPayment.E_Account) = 8 Or Len(oPayment.E_Account) = 9 Then
                                                                    oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankgiro
                                                                Else
                                                                    ' Changed 16.07.2014
                                                                    If Len(oPayment.E_Account) > 7 And Len(oPayment.E_Account) < 15 Then
                                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_Bankaccount
                                                                    Else
                                                                        oPayment.E_AccountType = BabelFiles.AccountType.SE_PlusGiro
                                                                    End If

                                                                End If

                                                            End If
                                                        End If

                                                    End If

                                                    ' Checked after the account type is set; an empty
                                                    ' account stops the run.
                                                    If EmptyString(oPayment.E_Account) Then
                                                        Err.Raise(1000, "WriteMT101File", "No accountnumber for beneficiary stated. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.E_Account) & vbCrLf & sErrFixedText)
                                                    Else

                                                        ' For an account type not listed here, no :57C: or
                                                        ' :59: line is written.
                                                        Select Case oPayment.E_AccountType
                                                            Case BabelFiles.AccountType.SE_Bankgiro

                                                                ' Bankgiro and PlusGiro are addressed by a fixed
                                                                ' clearing code in :57C:, with the number itself in
                                                                ' :59:.
                                                                oFile.WriteLine(":57C://SE9900")
                                                                ' Written without a further Trim, because the
                                                                ' account was trimmed in place above.
                                                                oFile.WriteLine(":59:/" & oPayment.E_Account)
                                                                oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                                bAddE_Info = True

                                                                If EmptyString(oInvoice.Unique_Id) Then
                                                                    sNarrative = vbNullString
                                                                    For Each oFreetext In oInvoice.Freetexts
                                                                        sNarrative = sNarrative & Trim(oFreetext.Text)
                                                                    Next oFreetext
                                                                Else
                                                                    sNarrative = Trim(oInvoice.Unique_Id)
                                                                End If

                                                            Case BabelFiles.AccountType.SE_PlusGiro

                                                                oFile.WriteLine(":57C://SE9500")
                                                                oFile.WriteLine(":59:/" & oPayment.E_Account)
                                                                oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                                bAddE_Info = True

                                                                If EmptyString(oInvoice.Unique_Id) Then
                                                                    sNarrative = vbNullString
                                                                    For Each oFreetext In oInvoice.Freetexts
                                                                        sNarrative = sNarrative & Trim(oFreetext.Text)
                                                                    Next oFreetext
                                                                Else
                                                                    sNarrative = Trim(oInvoice.Unique_Id)
                                                                End If

                                                            ' Bank accounts get no :57C: line; the account alone
                                                            ' goes in :59:, followed by the name block.
                                                            Case BabelFiles.AccountType.SE_Bankaccount
                                                                'Ok, continue
                                                                oFile.WriteLine(":59:/" & oPayment.E_Account)

                                                                oFile.WriteLine(HBGOAddE_Info(oPayment))
                                                                bAddE_Info = True

                                                                sNarrative = vbNullString
                                                                If oPayment.PayType <> "S" Then
                                                                    For Each oFreetext In oInvoice.Freetexts
                                                                        sNarrative = sNarrative & Trim(oFreetext.Text)
                                                                    Next oFreetext
                                                                Else
                                                                    ' Salary to a bank account needs no message, so the
                                                                    ' missing-message check below does not apply.
                                                                    bAddE_Info = False
                                                                End If
                                                        End Select
                                                    End If


                                                    ' Bankgiro and PlusGiro payments need a message, and
                                                    ' an empty one stops the file. For these, a
                                                    ' Unique_Id replaces the free text.
                                                    If Not EmptyString(sNarrative) Then
                                                        If Len(sNarrative) > 140 Then
                                                            If oBabelFile.VB_ProfileInUse Then
                                                                iMaxLength = 140
                                                                sNarrative = WriteSEBScreen.DiminishFreetext(sNarrative, iMaxLength, oPayment.E_Name & vbCrLf & oPayment.MON_InvoiceAmount)
                                                            Else
                                                                sNarrative = Left(sNarrative, 140)
                                                            End If
                                                        End If
                                                        lFreetexts = 1
                                                        For lFreetexts = 1 To 4 ' 70:REMITTANCE INFORMATION (4*35)
                                                            If Not EmptyString(sNarrative) Then
                                                                If lFreetexts = 1 Then
                                                                    oFile.WriteLine(":70:" & Left$(sNarrative, 35))
                                                                Else
                                                                    oFile.WriteLine(Left$(sNarrative, 35))
                                                                End If
                                                                If Len(sNarrative) > 35 Then
                                                                    sNarrative = Mid$(sNarrative, 36)
                                                                Else
                                                                    sNarrative = vbNullString
                                                                    Exit For
                                                                End If
                                                            Else
                                                                Exit For
                                                            End If

                                                        Next lFreetexts
                                                    Else
                                                        If bAddE_Info Then
                                                            Err.Raise(1000, "WriteMT101File", "No message to beneficiary is stated. It is mandatory." & vbCrLf & vbCrLf & sErrFixedText)
                                                        End If
                                                    End If

                                                Next oInvoice
                                            Case SWIFTCountryCode.USA
                                        End Select

                                    End If

                                    ' Set only after every line of the payment was written, so an
                                    ' error earlier leaves the payment unmarked.
                                    oPayment.Exported = True

                                End If

                            Next oPayment

                        End If

                    Next oBatch
                End If

            Next oBabelFile
            'Before start writing the -} footer record:
            If Not bFirstSequenceA And (eBank = BabelFiles.Bank.Danske_Bank_dk Or eBank = BabelFiles.Bank.Danske_Bank_NO Or eBank = BabelFiles.Bank.Danske_Bank_SF) Then
                ' Written only when at least one sequence A went out and eBank is one of the three
                ' values that also get the block header, so the header and -} come in pairs.
                sLine = "-}"
                oFile.WriteLine(sLine)
            End If


        Catch ex As System.Exception
            ' Wraps any error, Err.Raise included, with the payment the loops were on and the
            ' output file name, so the caller can report both.
            Throw New Payment.PaymentException("Function: WriteShipNetFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            ' Runs on success and on error, so the file is always closed.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFileSystemObject Is Nothing Then
                oFileSystemObject = Nothing
            End If
        End Try

        WriteMT101File = True

    End Function
    ''' <summary>
    ''' Writes sequence A of an MT101 message: :20:, the ordering customer in :50H:, and the
    ''' execution date in :30:. It is called once for each group of payments with the same debit
    ''' account, execution date and PayType.
    ''' </summary>
    Private Function WriteSequenceARecord(ByVal oFile As Scripting.TextStream, ByVal oaccount As Account, ByVal oPayment As Payment, ByVal eCountryCode As SWIFTCountryCode, ByVal sCompanyNo As String, ByVal sI_Swift As String, ByVal sExecutionDate As String, ByVal lPaymentCounter As Long, ByVal sErrFixedText As String, ByVal sFileID As String, ByVal bFirstSequenceA As Boolean, ByVal eBank As BabelFiles.Bank) As Boolean
        Dim sLine As String
        sLine = ""

        ' The header goes only before the first sequence A of the run; later sequences stay inside
        ' the same block.
        If bFirstSequenceA And (eBank = BabelFiles.Bank.Danske_Bank_dk Or eBank = BabelFiles.Bank.Danske_Bank_NO Or eBank = BabelFiles.Bank.Danske_Bank_SF) Then
            ' The header text is fixed and not built from the parameters. Its {4: block stays open
            ' for every later sequence A and is closed by the -} line that WriteMT101File writes
            ' at the end.
            sLine = "{1:F01DABAFIHHXXXX}{2:I101DABAFIHHXXXXN}{4:"
            oFile.WriteLine(sLine)
        End If
        ' sFileID arrives already cut to at most 16 characters.
        sLine = ":20:" & sFileID
        oFile.WriteLine(sLine)

        If oPayment.PayType = "I" Then
        Else
        End If
        ' :50H: carries the debit account, then the account's contract number, or sCompanyNo when
        ' the account has none.
        If EmptyString(oPayment.I_Account) Then
            ' Raised here, the error goes up to the Catch of WriteMT101File like that function's
            ' own errors.
            Err.Raise(1000, "WriteHBGlobalOnline_MT101File", "No debit account stated for ordering customer. It is mandatory." & vbCrLf & vbCrLf & "Accountnumber:" & Trim$(oPayment.I_Account) & vbCrLf & sErrFixedText)
        Else
            oFile.WriteLine(":50H:/" & Trim$(oPayment.I_Account))
            ' oaccount is the matched account object here: WriteMT101File raises before calling
            ' unless a lookup matched, and keeps that object while the debit account stays the
            ' same.
            If EmptyString(oaccount.ContractNo) Then
                ' sCompanyNo was checked to be non-empty when the account was matched, so this
                ' line is never blank.
                oFile.WriteLine(sCompanyNo)
            Else
                oFile.WriteLine(Trim$(oaccount.ContractNo))
            End If
        End If
        ' The yyyyMMdd date is cut to yyMMdd.
        oFile.WriteLine(":30:" & Mid(sExecutionDate, 3)) 'Settlement Date

        ' Returns True whenever it returns; failures leave by Err.Raise instead.
        WriteSequenceARecord = True

    End Function
    ''' <summary>
    ''' Turns an amount in hundredths into SWIFT amount text with a decimal comma and no thousands
    ''' separators. Every :32B:, :36:, :60F:, :61:, :62F: and :64: value in this module goes through
    ''' here.
    ''' </summary>
    Private Function SWIFTConvertToCorrectAmount(ByVal nAmountToConvert As Double) As String
        Dim sTmp As String
        ' Str puts a leading space before a non-negative number. Trim removes it, so the length
        ' tests below count digits only.
        sTmp = Trim$(Str(nAmountToConvert))
        ' A one-digit value gets two leading zeros, so 5 gives 0,05.
        If Len(sTmp) = 1 Then
            sTmp = "0,0" & sTmp
        ElseIf Len(sTmp) = 2 Then
            sTmp = "0," & sTmp
        Else
            sTmp = sTmp
            ' Amounts come in as whole hundredths, so the last two digits become the decimals
            ' after a comma. 12345 gives "123,45", 42 gives "0,42" and 5 gives "0,05".
            sTmp = Left(sTmp, Len(sTmp) - 2) & "," & Right(sTmp, 2)
        End If
        ' A negative amount keeps its minus sign, so -12345 gives -123,45. The MT940 code removes
        ' the sign with Abs or Replace; the MT101 code passes amounts on as they are.
        SWIFTConvertToCorrectAmount = sTmp

    End Function
    ''' <summary>
    ''' Builds the beneficiary name and address lines, each cut to 35 characters and joined with
    ''' CRLF. When the name is empty the leading CRLF is removed, so the text does not start with a
    ''' blank line.
    ''' </summary>
    Private Function HBGOAddE_Info(ByVal oPayment As Payment) As String
        Dim sTmp As String

        sTmp = vbNullString
        If Not EmptyString(oPayment.E_Name) Then
            ' The name, when present, starts the text with no line break before it.
            sTmp = sTmp & Left$(Trim$(oPayment.E_Name), 35)
        End If
        If Not EmptyString(oPayment.E_Adr1) Then
            sTmp = sTmp & vbCrLf & Left$(Trim$(oPayment.E_Adr1), 35)
        End If
        If Not EmptyString(oPayment.E_Adr2) Then
            sTmp = sTmp & vbCrLf & Left$(Trim$(oPayment.E_Adr2), 35)
        End If
        If Not EmptyString(oPayment.E_Zip) Then
            ' Zip and city share one line, cut to 35 characters together, just as in the :59:
            ' lines of WriteMT101File.
            sTmp = sTmp & vbCrLf & Left$(Trim$(oPayment.E_Zip) & " " & Trim$(oPayment.E_City), 35)
        Else
            If Not EmptyString(oPayment.E_City) Then
                sTmp = sTmp & vbCrLf & Left$(Trim$(oPayment.E_City), 35)
            End If
        End If
        If Left$(sTmp, 2) = vbCrLf Then
            sTmp = Mid$(sTmp, 3)
        End If
        ' Returns an empty string when every field is empty; callers then write an empty line.
        HBGOAddE_Info = sTmp
    End Function


    ''' <summary>
    ''' Writes an MT940 statement by appending to sFilenameOut. There is one header with an opening
    ''' balance for each debit account and date, one :61: and :86: pair per invoice, and one closing
    ''' balance at the end. Payments are selected as in WriteMT101File.
    ''' </summary>
    Public Function WriteMT940File(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal iFilenameInNo As Integer, ByVal sCompanyNo As String, ByVal sBranch As String, ByVal sVersion As String, ByVal eBank As BabelFiles.Bank, ByVal sSpecial As String) As Boolean
        Dim oFileSystemObject As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext
        Dim bFilenameSaved, bBabelSelected, bContinue As Boolean
        Dim bExportoBabel As Boolean
        ' Reused below to hold the yyyyMMdd payment date, which the :61: lines and the closing
        ' balances read.
        Dim sNarrative As String
        ' Formatted amount text; :61: and :86: of the same invoice use it, and the balance lines
        ' reuse it for their own amounts.
        Dim sText As String
        ' Joined free text of one invoice, rebuilt for every invoice.
        Dim sFreetext As String
        Dim sLine As String
        Dim sLine1 As String
        Dim lPaymentCounter As Long
        ' Currency of the matched debit account; every :60F:, :62F: and :64: line uses it rather
        ' than the payment currency.
        Dim sICurrCode As String
        Dim sCurrSWIFTcode As String
        Dim oaccount As Account
        Dim oclient As Client
        Dim bClientFound As Boolean
        Dim sDate_Payment As String
        ' False whenever a new statement header, :20: through :60F:, is due.
        Dim bMT940FirstLineWritten As Boolean
        Dim bFirstMT940 As Boolean
        Dim sFI_OwnAccount As String
        Dim sTmp As String
        Dim sNow940 As String

        ' Decided per file from the output setup. When True, the D/C marks in :61: are reversed
        ' and :86: uses the /REMI/ and /BENM/ layout.
        Dim bPayment940 As Boolean = False
        ' Running total of invoice amounts over every file, batch and account in the call.
        Dim nSumTransferAmount As Double = 0
        ' Batch of the last exported payment, used for the closing balances.
        Dim oLastBatch As Batch = Nothing
        Dim bGlobalOnline As Boolean = True

        Try
            bExportoBabel = False

            ' Appends, and creates the file when missing, just like WriteMT101File.
            oFile = oFileSystemObject.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)
            bMT940FirstLineWritten = False
            bFirstMT940 = True
            ' Today's date as yyyyMMdd, read once for the whole call.
            sNow940 = Format(Now(), "yyyyMMdd")

            For Each oBabelFile In oBabelFiles
                'Check if it is a ShipNet payment
                If oBabelFile.VB_Profile.FileSetups(oBabelFile.VB_Profile.FileSetups(iFormat_ID).FileSetupOut).Enum_ID = BabelFiles.FileType.ShipNet Then
                    ' The type read is that of the setup named by FileSetupOut of this format's
                    ' setup. Only this type sets the flag, and it is decided again for each file.
                    bPayment940 = True
                ElseIf oBabelFile.VB_Profile.FileSetups(oBabelFile.VB_Profile.FileSetups(iFormat_ID).FileSetupOut).Enum_ID = BabelFiles.FileType.Shipnet_Stocksund Then
                    bPayment940 = False
                    bGlobalOnline = True
                ElseIf oBabelFile.VB_Profile.FileSetups(oBabelFile.VB_Profile.FileSetups(iFormat_ID).FileSetupOut).Enum_ID = BabelFiles.FileType.Telepay Then
                    bPayment940 = False
                Else
                    bPayment940 = False
                End If

                ' Same three-pass selection as WriteMT101File: file, batch, then payment.
                bFilenameSaved = False

                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bFilenameSaved = True
                                Exit For
                            Else
                                If oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bFilenameSaved = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next oPayment
                    If bFilenameSaved Then
                        Exit For
                    End If
                Next oBatch

                If bFilenameSaved Then

                    For Each oBatch In oBabelFile.Batches
                        bBabelSelected = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bBabelSelected = True
                                    Exit For
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bBabelSelected = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next oPayment

                        'must add this check in this loop because sFI_OwnAccount is changed here (why ?)
                        If bBabelSelected = False Then
                            bBabelSelected = False
                        Else

                            For Each oPayment In oBatch.Payments

                                bContinue = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bContinue = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bContinue = True
                                            End If
                                        End If
                                    End If
                                End If

                                If bContinue Then

                                    ' Same lookup as in WriteMT101File, but it also takes the
                                    ' account's currency and does not check sCompanyNo.
                                    If Not (oPayment.I_Account = sFI_OwnAccount) Then
                                        bClientFound = False
                                        For Each oclient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                            For Each oaccount In oclient.Accounts()
                                                If oaccount.Account = oPayment.I_Account Or Trim(oaccount.ConvertedAccount) = oPayment.I_Account Then
                                                    ' Taken from the account, so every balance line of
                                                    ' this statement uses the account currency.
                                                    sICurrCode = oaccount.CurrencyCode
                                                    sCurrSWIFTcode = Trim(oaccount.SWIFTAddress)
                                                    sFI_OwnAccount = oPayment.I_Account
                                                    bClientFound = True
                                                    Exit For
                                                End If

                                            Next oaccount
                                            If bClientFound Then
                                                Exit For
                                            End If

                                        Next oclient
                                        ' A new debit account forces a new statement header.
                                        bMT940FirstLineWritten = False
                                    End If
                                    If Not bClientFound Then
                                        ' The file is closed and set to Nothing before raising, so
                                        ' the Finally block does not close it again.
                                        oFile.Close()
                                        oFile = Nothing
                                        oFileSystemObject = Nothing
                                        Err.Raise(1, "WriteMT940File", "The debitaccount " & oPayment.I_Account & " is unknown to PelnoVik. You must enter information about the account in the Client setup.")
                                    End If

                                    'Set aside the date_payment, so that we can check next payment if new dateline must be created.
                                    If oPayment.DATE_Payment < sNow940 Then
                                        ' No fixed-date replacement here. A past-dated payment is
                                        ' grouped under today, but the payment keeps its own date,
                                        ' which :61: then uses.
                                        If sNow940 = sDate_Payment Then
                                        Else
                                            sDate_Payment = sNow940
                                            bMT940FirstLineWritten = False
                                        End If
                                    Else

                                        If oPayment.DATE_Payment = sDate_Payment Then
                                        Else
                                            sDate_Payment = oPayment.DATE_Payment
                                            bMT940FirstLineWritten = False
                                        End If
                                    End If

                                    ' sNarrative holds the payment date in yyyyMMdd here, not
                                    ' text. The :61: lines and the closing balances read it.
                                    sNarrative = oPayment.DATE_Payment
                                    oPayment.BANK_I_SWIFTCode = sCurrSWIFTcode

                                    sTmp = Nothing
                                    sTmp = "Beneficiary's name: " & oPayment.E_Name & vbCrLf
                                    sTmp = sTmp & "Beneficiary's account: " & oPayment.E_Account & vbCrLf
                                    sTmp = sTmp & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf
                                    sTmp = sTmp & "Payer's account: " & oPayment.I_Account

                                    'Write the statement header
                                    If Not bMT940FirstLineWritten Then
                                        ' For this sSpecial value, :20: uses a 12-digit timestamp
                                        ' and :25: only the account. Otherwise :20: uses a
                                        ' 14-digit timestamp and :25: puts the BIC before the
                                        ' account. Both timestamps fit the 16 characters of :20:.
                                        If sSpecial = "VALVORO_MT940" Then
                                            sLine = ":20:" & Format(Now, "yyMMddHHmmss")
                                        Else
                                            sLine = ":20:" & Format(Now, "yyyyMMddHHmmss")
                                        End If
                                        oFile.WriteLine(sLine)
                                        If sSpecial = "VALVORO_MT940" Then
                                            sLine = ":25:" & oPayment.I_Account.Trim()
                                        Else
                                            sLine = ":25:" & sCurrSWIFTcode & "/" & oPayment.I_Account.Trim()
                                        End If
                                        oFile.WriteLine(sLine)
                                        ' The batch id becomes the statement number.
                                        sLine = ":28C:" & oBatch.Batch_ID
                                        oFile.WriteLine(sLine)

                                        '60F: OPENING BALANCE
                                        sLine = ":60F:"
                                        ' A negative balance is D; zero and positive are C.
                                        If oBatch.MON_BalanceIN < 0 Then
                                            sLine = sLine & "D"
                                        Else
                                            sLine = sLine & "C"
                                        End If
                                        ' Comparing a string with a number converts both to
                                        ' numbers, so these yyyyMMdd values compare as numbers.
                                        ' Subtracting 10 goes back ten in the day digits, which
                                        ' across a month start is not ten calendar days. An
                                        ' opening balance date older than that is replaced with
                                        ' the payment date.
                                        If oBatch.DATE_BalanceIN < oPayment.DATE_Payment - 10 Then
                                            ' Changes the batch itself. The first two characters
                                            ' are then dropped to give yyMMdd.
                                            oBatch.DATE_BalanceIN = oPayment.DATE_Payment
                                        End If
                                        sLine = sLine & Mid$(oBatch.DATE_BalanceIN, 3)
                                        ' Currency of the account, not of the payment.
                                        sLine = sLine & sICurrCode
                                        ' Abs removes the sign, which the D/C mark written just
                                        ' before already gives.
                                        sText = SWIFTConvertToCorrectAmount(System.Math.Abs(oBatch.MON_BalanceIN))
                                        sLine = sLine & sText
                                        oFile.WriteLine(sLine)
                                        bMT940FirstLineWritten = True
                                        bFirstMT940 = False
                                    End If

                                    lPaymentCounter = lPaymentCounter + 1

                                    '61 statementline
                                    For Each oInvoice In oPayment.Invoices
                                        ' nSumTransferAmount adds up every invoice in every
                                        ' selected file. It is used only for the closing balance
                                        ' of two sSpecial values.
                                        nSumTransferAmount = nSumTransferAmount + oInvoice.MON_InvoiceAmount
                                        sText = SWIFTConvertToCorrectAmount(oInvoice.MON_InvoiceAmount)
                                        ' SWIFT amounts carry no sign; the direction is shown only
                                        ' by the D/C mark.
                                        sText = Replace(sText, "-", "")

                                        sLine1 = ":61:"
                                        ' Characters 3 to 8 of the yyyyMMdd payment date give the
                                        ' value date yyMMdd, and characters 5 to 8 give the entry
                                        ' date MMdd.
                                        sLine1 = sLine1 & Mid$(sNarrative, 3, 6) & Mid$(sNarrative, 5, 4)
                                        ' For ShipNet output the marks are the reverse of the
                                        ' other formats.
                                        If bPayment940 Then
                                            If oInvoice.MON_InvoiceAmount < 0 Then
                                                sLine1 = sLine1 & "C"
                                            Else
                                                sLine1 = sLine1 & "D"
                                            End If
                                        Else
                                            If oInvoice.MON_InvoiceAmount < 0 Then
                                                sLine1 = sLine1 & "D"
                                            Else
                                                sLine1 = sLine1 & "C"
                                            End If
                                        End If
                                        sLine1 = sLine1 & sText
                                        ' For this sSpecial value the transaction type FTR follows
                                        ' the amount. Otherwise REF_Bank1 follows the amount
                                        ' directly.
                                        If sSpecial = "VALVORO_MT940" Then
                                            sLine1 = sLine1 & "FTR"
                                        End If
                                        ' REF_Bank1 follows the amount, or FTR, directly, with no
                                        ' separator.
                                        sLine1 = sLine1 & oPayment.REF_Bank1
                                        If Not bPayment940 Then
                                            ' Except for ShipNet output, the payment date without
                                            ' its century goes between the two bank references.
                                            sLine1 = sLine1 & Mid$(sNarrative, 3)
                                        End If
                                        ' REF_Bank2 closes the line. When bPayment940 is False,
                                        ' amount 123,45 with references R1 and R2 ends as
                                        ' 123,45R1, then the yyMMdd date, then R2.
                                        sLine1 = sLine1 & oPayment.REF_Bank2
                                        oFile.WriteLine(sLine1)

                                        '7.1.16: Added trim() to the freetext
                                        sFreetext = ""
                                        For Each oFreetext In oInvoice.Freetexts
                                            ' Each text is trimmed, then all are joined with no
                                            ' separator.
                                            sFreetext = sFreetext & oFreetext.Text.Trim()
                                        Next oFreetext
                                        ' The joined free text is written on its own line right
                                        ' after :61:, cut to 140 characters.
                                        If Not EmptyString(sFreetext) Then
                                            ' Reduce to 140 characters
                                            sLine1 = Trim(Left(sFreetext, 140))
                                            oFile.WriteLine(sLine1)
                                        End If
                                        ' :86: layout. ShipNet gives /REMI/ with the full free
                                        ' text and /BENM/ with name and account. The sSpecial
                                        ' value gives /REMI/ with the structured reference or the
                                        ' first free text, then /ORDP/ with the name. All others
                                        ' give /ORDP/ with the name and reference, then the
                                        ' currency and amount.
                                        If bPayment940 Then
                                            ' Uses the full joined free text, not the
                                            ' 140-character cut written above.
                                            sLine1 = ":86:/REMI/" & sFreetext
                                            oFile.WriteLine(sLine1)
                                            ' The name trimmed and the account as stored,
                                            ' separated by one space.
                                            sLine1 = "/BENM/" & oPayment.E_Name.Trim() & " " & oPayment.E_Account
                                            oFile.WriteLine(sLine1)
                                        Else
                                            If sSpecial = "VALVORO_MT940" Then
                                                sLine1 = ":86:/REMI/"

                                                If Not EmptyString(oInvoice.Unique_Id) Then
                                                    sLine1 = sLine1 & oInvoice.Unique_Id.Trim()
                                                ElseIf oInvoice.Freetexts.Count > 0 Then
                                                    ' Only the first free text is used. It is followed
                                                    ' by ///, a line break, and /ORDP/ on the next line,
                                                    ' so text T gives :86:/REMI/T/// and then /ORDP/
                                                    ' with the name and a slash.
                                                    sLine1 = sLine1 & oInvoice.Freetexts(1).Text.Trim() & "///" & vbCrLf
                                                Else
                                                    ' With neither reference nor text, four slashes come
                                                    ' before /ORDP/.
                                                    sLine1 = sLine1 & "////"
                                                End If

                                                sLine1 = sLine1 & "/ORDP/"
                                                sLine1 = sLine1 & oPayment.E_Name & "/"
                                            Else
                                                sLine1 = ":86:/ORDP/"
                                                sLine1 = sLine1 & oPayment.E_Name & "/"
                                                If Not EmptyString(oInvoice.Unique_Id) Then
                                                    ' Reference R, currency EUR and amount 12345 give
                                                    ' :86:/ORDP/Name/R//OCMT/EUR123,45; without a
                                                    ' reference the part after the name is //// instead
                                                    ' of R//OCMT/.
                                                    sLine1 = sLine1 & oInvoice.Unique_Id.Trim() & "//OCMT/"
                                                Else
                                                    sLine1 = sLine1 & "////"
                                                End If
                                                ' Currency of the payment here, while the balance
                                                ' lines use the account currency.
                                                sLine1 = sLine1 & oPayment.MON_InvoiceCurrency
                                                sLine1 = sLine1 & sText
                                            End If
                                            oFile.WriteLine(sLine1)
                                        End If
                                    Next oInvoice


                                    ' Set only after the :61: and :86: lines of all its invoices
                                    ' were written.
                                    oPayment.Exported = True
                                    ' Remembered so the closing balances use the batch of the last
                                    ' exported payment.
                                    oLastBatch = oBatch
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile


            If Not oLastBatch Is Nothing Then
                ' Points oBatch at the batch of the last exported payment. With the two sSpecial
                ' values below, that batch's closing balance is then overwritten with the
                ' call-wide total, which includes the invoices of every account written.
                oBatch = oLastBatch
            End If
            ' For these two sSpecial values the closing balance is replaced with the sum of all
            ' invoices written, instead of the batch's own value.
            If sSpecial = "TELDAFEN_RETUR" Or sSpecial = "TELDAFEN_OCR" Then
                'must re-calculate the balance out
                oBatch.MON_BalanceOUT = nSumTransferAmount
            End If

            '62F: FINAL CLOSING BALANCE (M)
            '================================
            'Find D/C mark from Balance OUT
            sLine = ":62F:"
            ' The closing balances use oBatch, sICurrCode and sNarrative as the last handled
            ' payment left them. So :62F: and :64: describe the last account and batch written.
            If oBatch.MON_BalanceOUT < 0 Then
                sLine = sLine & "D"
            Else
                sLine = sLine & "C"
            End If
            'Write yymmdd and check that the date is correct or use datepayment of the last payment
            If oBatch.DATE_BalanceOUT < sNarrative - 10 Then
                ' Same numeric comparison as for :60F:; sNarrative still holds the date of the
                ' last handled payment, and the batch date is changed on the object itself.
                oBatch.DATE_BalanceOUT = sNarrative
            End If
            sLine = sLine & Mid$(oBatch.DATE_BalanceOUT, 3)
            sLine = sLine & sICurrCode
            ' Abs strips the sign; the D/C mark written just before gives the direction.
            sText = SWIFTConvertToCorrectAmount(System.Math.Abs(oBatch.MON_BalanceOUT))
            sLine = sLine & sText
            oFile.WriteLine(sLine)


            '64: CURRENTLY AVAILABLE BALANCE
            '================================
            'Find D/C mark from Balance OUT
            sLine = ":64:"
            ' :64: repeats the closing balance as the available balance.
            If oBatch.MON_BalanceOUT < 0 Then
                sLine = sLine & "D"
            Else
                sLine = sLine & "C"
            End If
            'Write yymmdd and check that the date is correct or use datepayment of the last payment
            If oBatch.DATE_BalanceOUT < sNarrative - 10 Then
                ' The date was already fixed for :62F:, so this test finds the same date and :64:
                ' repeats it.
                oBatch.DATE_BalanceOUT = sNarrative
            End If
            sLine = sLine & Mid$(oBatch.DATE_BalanceOUT, 3)
            sLine = sLine & sICurrCode
            sText = SWIFTConvertToCorrectAmount(System.Math.Abs(oBatch.MON_BalanceOUT))
            sLine = sLine & sText
            oFile.WriteLine(sLine)


        Catch ex As System.Exception

            ' Wraps any error with the current payment and the file name, as WriteMT101File does.
            Throw New Payment.PaymentException("Function: WriteShipNetFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFileSystemObject Is Nothing Then
                oFileSystemObject = Nothing
            End If

        End Try

        ' Reached only when the Try block finished, since the Catch always throws.
        WriteMT940File = True

    End Function

End Module
