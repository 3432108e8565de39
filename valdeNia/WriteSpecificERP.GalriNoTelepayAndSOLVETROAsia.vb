' Produces three kinds of output from the BabelFiles object tree: a semicolon-separated,
' space-padded record for a payment posted without a match; Telepay files of return payments built
' from invoices matched as returns; and an appended Visma Business import block of GL entries. The
' record builder only returns text for its caller to write. The Telepay routine assembles a fresh
' one-file, one-batch BabelFiles tree, hands it to WriteTelepay2File once per qualifying account,
' saves the profile's counters after each write, and then requires every built payment to be
' flagged Exported. The Visma routine looks up each receiving account in the profile, writes
' header and GL lines, and stores the advanced voucher number on the client without saving. Option
' Compare Text makes the = and InStr string tests below case-insensitive, and both writers rethrow
' every failure as a Payment.PaymentException carrying a payment and the output file name.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Partial Module WriteSpecificERP

    ''' <summary>
    ''' Builds one "H" line for a payment booked to sGLAccount without a match. The method only
    ''' returns the text, so the caller decides where it goes. nAmount is written unsigned, and its
    ''' sign is carried by the Type column instead.
    ''' </summary>
    Private Function WriteGalriNo_NotMatchedRecord(ByVal oPayment As Payment, ByVal nAmount As Double, ByVal oClient As Client, ByVal sFreetext As String, ByVal sGLAccount As String, ByVal nCurrencyAmount As Double, ByVal sCurrency As String, ByVal sBatchRef As String) As String

        Dim sLine As String = ""
        Dim sDate As String
        Dim nArrayAccountType As Short

        nArrayAccountType = CShort(GetNoMatchAccountType(oPayment.VB_Profile.Company_ID, oClient.Client_ID))

        sLine = "H;" '1 Rectype 
        sLine = sLine & " ;" '2 Selskapsnummer
        sLine = sLine & Space(8) & ";" '3 Ubrukt
        sLine = sLine & PadRight(oClient.Division, 8, " ") & ";" '4 Avdelingsnr
        sLine = sLine & PadRight(oClient.VoucherType, 10, " ") & ";" '5 Type bilag
        sLine = sLine & PadRight(oPayment.VoucherNo, 20, " ") & ";" '6 Løpenummer

        ' Column 7 prefers the value date, then the payment date, then today, and "19900101" is
        ' treated as an unset date. Column 8 below uses the opposite preference, so the two
        ' columns differ only when both dates are set and differ.
        sDate = ""
        If oPayment.DATE_Value <> "19900101" Then
            sDate = oPayment.DATE_Value
        Else
            If oPayment.DATE_Payment <> "19900101" Then
                sDate = oPayment.DATE_Payment
            Else
                sDate = DateToString(Now())
            End If
        End If
        sLine = sLine & sDate & ";" ' 7Valuteringsdato
        sDate = vbNullString
        If oPayment.DATE_Payment <> "19900101" Then
            sDate = oPayment.DATE_Payment
        Else
            If oPayment.DATE_Value <> "19900101" Then
                sDate = oPayment.DATE_Value
            Else
                sDate = DateToString(Now())
            End If
        End If
        sLine = sLine & sDate & ";" '8 Valueringsdato 2

        sLine = sLine & PadRight(sGLAccount, 45, " ") & ";" '9'ansvar-Aktivitet-Objekt-Prosjekt-Avtale
        sLine = sLine & Space(25) & ";" ' 10 KundeNrSelger
        sLine = sLine & Space(15) & ";" ' 11 FakturaNr
        sLine = sLine & Space(9) & ";" ' 12 Betalingsinfo 78 13
        ' An empty batch reference still writes 30 blanks, so every later column keeps its
        ' position.
        If Not EmptyString(sBatchRef) Then
            sLine = sLine & PadRight(sBatchRef, 30, " ") & ";" ' 14 Referanse
        Else
            sLine = sLine & Space(30) & ";" ' 14 Referanse
        End If

        ' The minus sign is stripped from the converted amount text and the direction moves to the
        ' next column. For example, nAmount = -150 gives 20 spaces plus "150" followed by "D",
        ' while 150 gives the same text followed by "C". Zero is written as "C".
        sLine = sLine & PadLeft(Trim(Replace(nAmount, "-", "")), 23, " ") & ";" '15 Beløp
        If nAmount < 0 Then
            sLine = sLine & "D" & ";" '16 Type
        Else
            sLine = sLine & "C" & ";" '16 Type
        End If
        sLine = sLine & sCurrency & ";" ' 17 Valutakode
        sLine = sLine & Space(22) & "0;" ' 18 Eksportert
        sLine = sLine & Space(15) & ";" '19 ValorMvaKode
        sLine = sLine & Space(3) & ";" '20 Tom
        ' Semicolons and Chr(157) are removed from the name and from the free text below, because
        ' a stray semicolon would shift every following column of the delimited line.
        sLine = sLine & PadRight(Replace(Replace(oPayment.E_Name, ";", ""), Chr(157), ""), 35, " ") & ";" '21 Kundenavn
        sLine = sLine & (PadRight(Replace(Replace(sFreetext, ";", ""), Chr(157), ""), 80, " ") & ";") '22 Fritekst
        ' The counterparty account is written only when it is exactly 11 characters long and its
        ' fifth character is not "9". For example, "12345678901" is kept, while "12349678901"
        ' gives 50 blanks.
        If Len(oPayment.E_Account) = 11 And Not Mid(oPayment.E_Account, 5, 1) = "9" Then
            sLine = sLine & PadRight(oPayment.E_Account, 50, " ") & ";" '23 BetalingsKtoNr (ikke VISA-nr)
        Else
            sLine = sLine & Space(50) & ";" '23 BetalingsKtoNr
        End If
        If Not EmptyString(oPayment.I_Account) Then
            ' The last column has no trailing semicolon, so the line ends with the padded own
            ' account.
            sLine = sLine & PadRight(oPayment.I_Account, 50, " ") ' 24 VårKtoNr
        Else
            sLine = sLine & Space(50)
        End If

        WriteGalriNo_NotMatchedRecord = sLine


    End Function
    ''' <summary>
    ''' Turns every invoice that is final, matched and has MATCH_ID "RET" into a Telepay payment in
    ''' a new BabelFiles tree. It then writes that tree with WriteTelepay2File for each account that
    ''' has a SWIFT address in the file setup numbered iVB_FilenameInNo, and checks that every built
    ''' payment came back marked Exported. It returns True only when nothing is thrown; any failure,
    ''' including an unexported payment, surfaces as a PaymentException.
    ''' </summary>
    Private Function WriteGalriNo_PrepareAndWriteTelepayFile(ByVal oLocalBabelFiles As BabelFiles, ByVal sFileNameTelepay As String, ByVal iFormat_ID As Integer, ByVal iVB_FilenameInNo As Integer, _
    ByVal sCompanyNo As String) As Boolean
        Dim oLocalBabelFile As BabelFile
        Dim oLocalBatch As Batch
        Dim oLocalPayment As Payment
        Dim oLocalInvoice As Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim oTelepayBabelFiles As valdeNia.BabelFiles
        Dim oTelepayBabelFile As valdeNia.BabelFile
        Dim bFirstBabelFile As Boolean = False
        Dim oTelepayBatch As valdeNia.Batch
        Dim bFirstBatch As Boolean = False
        Dim oTelepayPayment As valdeNia.Payment
        Dim oTelepayInvoice As valdeNia.Invoice
        Dim oTelepayFreeText As valdeNia.Freetext
        Dim sE_Account As String = String.Empty
        Dim sOCR As String = String.Empty
        Dim bCreate601 As Boolean = False
        Dim oFileSetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim sFileEnding As String
        Dim bReturn As Boolean
        Dim sMyString As String
        Dim iClientSeqNoTotal As Integer
        Dim sProductionNo As String

        Try
            ' initiate objects
            oTelepayBabelFiles = New BabelFiles()
            ' A single output file and a single batch receive every return payment, whichever
            ' local file or batch the invoice came from.
            oTelepayBabelFile = oTelepayBabelFiles.Add
            oTelepayBabelFile.DATE_Production = DateToString(Now)
            oTelepayBabelFile.CreateBatches()
            oTelepayBatch = oTelepayBabelFile.Batches.Add


            For Each oLocalBabelFile In oLocalBabelFiles


                ' transfering of fields og objects

                If bFirstBabelFile = False Then
                    ' Only the first local file's name, special code, profile and setup IDs are
                    ' copied onto the output file; later files contribute payments only.
                    bFirstBabelFile = True
                    With oTelepayBabelFile
                        .FilenameIn = oLocalBabelFile.FilenameIn
                        .Special = oLocalBabelFile.Special
                        .StatusCode = "00"
                        .VB_FilenameInNo = oLocalBabelFile.VB_FilenameInNo
                        .VB_FileSetupID = oLocalBabelFile.VB_FileSetupID
                        .VB_Profile = oLocalBabelFile.VB_Profile
                        .VB_ProfileInUse = oLocalBabelFile.VB_ProfileInUse
                    End With

                End If

                For Each oLocalBatch In oLocalBabelFile.Batches

                    If bFirstBatch = False Then
                        ' Likewise only the first local batch sets the output batch's import
                        ' format and profile.
                        bFirstBatch = True
                        With oTelepayBatch
                            .ImportFormat = oLocalBatch.ImportFormat
                            .VB_Profile = oLocalBatch.VB_Profile
                            .VB_ProfileInUse = oLocalBatch.VB_ProfileInUse
                            .StatusCode = "00"
                        End With


                    End If


                    For Each oLocalPayment In oLocalBatch.Payments

                        For Each oLocalInvoice In oLocalPayment.Invoices

                            ' Each qualifying invoice becomes its own payment with exactly one
                            ' invoice, so one original payment can yield several return payments.
                            If oLocalInvoice.MATCH_Final Then
                                If oLocalInvoice.MATCH_Matched Then

                                    If oLocalInvoice.MATCH_ID = "RET" Then


                                        oTelepayPayment = oTelepayBatch.Payments.Add
                                        oTelepayPayment.VB_Profile = oLocalPayment.VB_Profile
                                        oTelepayPayment.VB_ProfileInUse = oLocalPayment.VB_ProfileInUse
                                        oTelepayPayment.VB_ClientNo = oLocalPayment.VB_ClientNo
                                        oTelepayPayment.ImportFormat = oLocalPayment.ImportFormat
                                        oTelepayPayment.StatusCode = "00"
                                        oTelepayPayment.Exported = False
                                        oTelepayPayment.E_Name = oLocalPayment.E_Name
                                        oTelepayPayment.E_Adr1 = oLocalPayment.E_Adr1
                                        oTelepayPayment.E_Adr2 = oLocalPayment.E_Adr2
                                        oTelepayPayment.E_Adr3 = oLocalPayment.E_Adr3
                                        oTelepayPayment.E_City = oLocalPayment.E_City
                                        oTelepayPayment.E_Zip = oLocalPayment.E_Zip
                                        ' The return is dated today, not with the original
                                        ' payment's date.
                                        oTelepayPayment.DATE_Payment = DateToString(Date.Now)
                                        ' The invoice's MyField, when filled, overrides the
                                        ' original payment's counterparty account as the account
                                        ' the return is paid to.
                                        If EmptyString(oLocalInvoice.MyField) Then
                                            sE_Account = Trim$(oLocalPayment.E_Account)
                                        Else
                                            sE_Account = Trim$(oLocalInvoice.MyField)
                                        End If
                                        oTelepayPayment.E_Account = sE_Account
                                        oTelepayPayment.I_Account = oLocalPayment.I_Account
                                        oTelepayPayment.MON_InvoiceCurrency = oLocalPayment.MON_InvoiceCurrency
                                        oTelepayInvoice = oTelepayPayment.Invoices.Add
                                        oTelepayInvoice.MON_InvoiceAmount = oLocalInvoice.MON_InvoiceAmount
                                        oTelepayInvoice.ImportFormat = oLocalInvoice.ImportFormat
                                        oTelepayInvoice.MON_TransferredAmount = 0
                                        oTelepayInvoice.StatusCode = "00"
                                        ' Qualifier-4 free texts are trimmed and joined into one
                                        ' candidate reference before the pay code is chosen.
                                        sOCR = String.Empty
                                        For Each oFreeText In oLocalInvoice.Freetexts
                                            If oFreeText.Qualifier = 4 Then
                                                sOCR = sOCR & Trim$(oFreeText.Text)
                                            End If
                                        Next oFreeText
                                        bCreate601 = False
                                        ' A structured 601 payment is made only when the reference
                                        ' starts with "*", is under 26 characters in all, and
                                        ' vbIsNumeric accepts the rest against the digit set. For
                                        ' example, "*1234567" gives Unique_Id "1234567" and
                                        ' PayCode 601. Anything else becomes a 602 payment that
                                        ' carries the original qualifier-4 texts.
                                        If Left$(sOCR, 1) = "*" Then
                                            If Len(sOCR) < 26 Then
                                                If vbIsNumeric(Mid$(sOCR, 2), "0123456789") Then
                                                    bCreate601 = True
                                                End If
                                            End If
                                        End If

                                        If bCreate601 Then
                                            oTelepayInvoice.Unique_Id = Mid$(sOCR, 2)
                                            oTelepayPayment.PayCode = "601"
                                        Else
                                            ' Fritekstmelding print.
                                            For Each oFreeText In oLocalInvoice.Freetexts
                                                If oFreeText.Qualifier = 4 Then ' FreeText on InvoiceLevel
                                                    oTelepayFreeText = oTelepayInvoice.Freetexts.Add
                                                    oTelepayFreeText.Text = oFreeText.Text
                                                End If
                                            Next oFreeText
                                            oTelepayPayment.PayCode = "602"

                                        End If
                                        ' The payment amount equals its single invoice's amount,
                                        ' and the payment is tagged with iFormat_ID as its output
                                        ' format.
                                        oTelepayPayment.MON_InvoiceAmount = oTelepayInvoice.MON_InvoiceAmount
                                        oTelepayPayment.VB_FilenameOut_ID = CShort(iFormat_ID)


                                    End If ' invoice returned
                                End If
                            End If
                        Next oLocalInvoice
                    Next oLocalPayment
                Next oLocalBatch

            Next oLocalBabelFile
            ' Runs once, after every return payment has been added to the batch.
            oTelepayBatch.AddInvoiceAmountOnBatch()
            ' Remove filesuffix if given
            sProductionNo = sFileNameTelepay
            ' The extension starts at the first dot and is removed from the base name. For
            ' example, "RET.TXT" gives ending ".TXT" and base "RET". A name without a dot keeps
            ' the whole name as its base and gets ".Dat".
            If InStr(sFileNameTelepay, ".") > 0 Then
                sFileEnding = Mid$(sFileNameTelepay, InStr(sFileNameTelepay, "."))
                sProductionNo = Replace(sProductionNo, sFileEnding, "")
            Else
                sFileEnding = ".Dat"
            End If

            ' Update with new format_id, and output name:
            For Each oFileSetup In oLocalBabelFile.VB_Profile.FileSetups
                ' The profile is reached through oLocalBabelFile as the loop above left it. The
                ' Exit For means only the first setup whose ID equals iVB_FilenameInNo is
                ' processed.
                If oFileSetup.FileSetup_ID = iVB_FilenameInNo Then
                    For Each oClient In oFileSetup.Clients
                        For Each oaccount In oClient.Accounts
                            ' Each account with a SWIFT address gets its own file named base +
                            ' SWIFT address + "_" + account + ending. For example, base "RET",
                            ' SWIFT "BANKNOKK", account "12345678901" and ending ".TXT" give
                            ' "RETBANKNOKK_12345678901.TXT". The same tree is passed every time,
                            ' with the account number as an argument.
                            If Not EmptyString(oaccount.SWIFTAddress) Then
                                ' find filename for Telepay
                                sFileNameTelepay = sProductionNo & Trim$(oaccount.SWIFTAddress) & "_" & oaccount.Account & sFileEnding

                                WriteTelepay2File(oTelepayBabelFiles, True, sFileNameTelepay, iFormat_ID, oaccount.Account, String.Empty, iVB_FilenameInNo, sCompanyNo, String.Empty, "", False, False, oClient.SeqNoTotal, iClientSeqNoTotal, oClient.ClientNo, "RETURNPAYMENTS", BabelFiles.Bank.Miderel_NO, Nothing, Nothing)
                                ' The value iClientSeqNoTotal holds after the write is stored on
                                ' the client less one. The status flags mark client, setup and
                                ' profile as changed so that the Save(1) that follows persists
                                ' them.
                                oClient.SeqNoTotal = iClientSeqNoTotal - 1
                                oClient.Status = Profile.CollectionStatus.Changed 'Changed
                                oFileSetup.Status = Profile.CollectionStatus.ChangeUnder 'ChangeUnder
                                oLocalBabelFile.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder 'ChangeUnder
                                ' Saving after each account's file means counters from files
                                ' already written stay stored even if a later write throws.
                                oLocalBabelFile.VB_Profile.Save(1)

                            End If
                        Next
                    Next
                    Exit For
                End If
            Next

            bReturn = True
            ' Every payment built above must have been flagged Exported by the writer. Any that
            ' was not makes the method fail, and the message describes only the last such payment,
            ' because sMyString is rebuilt for each one.
            For Each oTelepayBabelFile In oTelepayBabelFiles
                For Each oTelepayBatch In oTelepayBabelFile.Batches
                    For Each oTelepayPayment In oTelepayBatch.Payments

                        If Not oTelepayPayment.Exported Then
                            bReturn = False

                            sMyString = "Function: WriteGalriNo_PrepareAndWriteTelepayFile" & vbCrLf
                            sMyString = sMyString & "Betalers navn: " & oTelepayPayment.E_Name & vbCrLf
                            sMyString = sMyString & "Mottakers konto: " & oTelepayPayment.E_Account & vbCrLf
                            ' MON_InvoiceAmount is in hundredths and is shown with a decimal
                            ' comma, so 12345 becomes "123,45".
                            sMyString = sMyString & "Beløp: " & oTelepayPayment.MON_InvoiceCurrency & " " & Replace$(LTrim$(Str(oTelepayPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf
                            sMyString = sMyString & "Belastningskonto: " & oTelepayPayment.I_Account
                        End If
                    Next oTelepayPayment
                Next oTelepayBatch
            Next oTelepayBabelFile
            If bReturn = False Then
                ' This exception is itself caught below and rewrapped, so callers receive a
                ' PaymentException in every failure case.
                Throw New System.Exception(LRS(12007) & vbCrLf & vbCrLf & sMyString)
            End If

        Catch ex As System.Exception

            ' oLocalPayment is whichever local payment the loops last reached, which is not
            ' necessarily the one involved in the failure.
            Throw New Payment.PaymentException("Function: WriteGalriNo_PrepareAndWriteTelepayFile" & vbCrLf & ex.Message, ex, oLocalPayment, "", sFileNameTelepay)

        Finally
            If oTelepayBatch Is Nothing Then
                oTelepayBatch = Nothing
            End If
            If oTelepayBabelFile Is Nothing Then
                oTelepayBabelFile = Nothing
            End If
            If oTelepayBabelFiles Is Nothing Then
                oTelepayBabelFiles = Nothing
            End If
        End Try

        ' Reached only when no exception was thrown; the method never returns False.
        Return True


    End Function
    ''' <summary>
    ''' Appends GL entries for the payments of client sClientNo, or for all payments when
    ''' bMultiFiles is False. A new header block is started when a new client is met and the current
    ''' block already has entries. At most one pair of lines is written per batch, and only for
    ''' accounts whose GL account is one of four listed numbers. The client's voucher number is
    ''' advanced and stored in the profile, which is marked changed but not saved here.
    ''' </summary>
    Function WriteVisma_Business_SOLVETROAsia(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean
        Dim oFile As Scripting.FileSystemObject
        Dim oFileW As Scripting.TextStream
        Dim sLine As String
        Dim x As Double
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oFilesetup As FileSetup
        Dim oClient As Client
        Dim oaccount As Account
        Dim iNoOfTransactions As Double = 0
        Dim nVoucherSequence As Double
        Dim bFound As Boolean
        Dim bPaymentForClient As Boolean
        Dim bAccountFound As Boolean
        Dim sGLAccount As String
        Dim sClientVoucherNumber As String = "0"
        Dim nPaymentVoucherSequence As Double

        Dim sVoucherType As String = "0"
        Dim bCorpAccount As Boolean = False
        Dim bFoundFirstKID As Boolean = False
        Dim bPaymentReplacedWithKID As Boolean = False
        Dim bFirstLine As Boolean = True
        Dim sOldI_Account As String = ""

        Dim sOldClientNo As String = ""


        Try

            bFoundFirstKID = False
            bPaymentReplacedWithKID = False

            oFile = New Scripting.FileSystemObject
            ' Mode 8 opens the file for appending and True creates it if missing, so repeated
            ' calls add to the same file; TristateFalse writes it as ASCII.
            oFileW = oFile.OpenTextFile(sFilenameOut, 8, True, Scripting.Tristate.TristateFalse)


            For Each oBabelFile In oBabelFiles


                ' This first scan only decides whether the babel file holds any payment for the
                ' client, and it stops at the first hit.
                bCorpAccount = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bCorpAccount = True
                        Else
                            If oPayment.VB_ClientNo = sClientNo Then
                                bCorpAccount = True
                            End If
                        End If

                        If bCorpAccount Then
                            Exit For
                        End If
                    Next oPayment
                    If bCorpAccount Then
                        Exit For
                    End If
                Next oBatch

                If bCorpAccount Then

                    nVoucherSequence = 0

                    For Each oBatch In oBabelFile.Batches

                        ' Check if there are any valid payments in this batch
                        ' If this batch has only payments sent to other clients,
                        ' we shouldne treat it.
                        bFound = False
                        ' The same test is run per batch, so batches holding only other clients'
                        ' payments produce no lines and leave the voucher number untouched.
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bFound = True
                            Else
                                If oPayment.VB_ClientNo = sClientNo Then
                                    bFound = True
                                End If
                            End If
                        Next oPayment


                        If bFound Then

                            ' Reset for each batch. Together with the flag set after the first
                            ' client payment, it limits GL output to one pair of lines per batch.
                            bPaymentReplacedWithKID = False
                            x = 0

                            For Each oPayment In oBatch.Payments

                                bPaymentForClient = False
                                If Not bMultiFiles Then
                                    bPaymentForClient = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bPaymentForClient = True
                                    End If
                                End If

                                If bPaymentForClient Then

                                    ' Find Account for this BankAccount
                                    If (oPayment.I_Account <> sOldI_Account) Then
                                        ' The lookup runs only when the receiving account differs
                                        ' from the previously looked-up one. Otherwise sGLAccount,
                                        ' oaccount and bAccountFound keep their values from the
                                        ' last lookup, even across batches and babel files.
                                        If oPayment.VB_ProfileInUse Then
                                            sI_Account = oPayment.I_Account
                                            bAccountFound = False
                                            For Each oFilesetup In oBabelFile.VB_Profile.FileSetups
                                                For Each oClient In oFilesetup.Clients
                                                    For Each oaccount In oClient.Accounts

                                                        ' A match on either the account number or its
                                                        ' converted form selects the account. The Exit For
                                                        ' statements stop all three loops at the first
                                                        ' match, leaving oClient and oaccount pointing at it
                                                        ' for the code below.
                                                        If sI_Account = oaccount.Account Or sI_Account = oaccount.ConvertedAccount Then

                                                            sGLAccount = Trim(oaccount.GLAccount.Trim)
                                                            sOldI_Account = oPayment.I_Account
                                                            bAccountFound = True
                                                            If sOldClientNo <> oClient.ClientNo Then
                                                                If oBatch.VB_ProfileInUse Then
                                                                    ' An empty client voucher type keeps the previous
                                                                    ' type, which starts as "0". A "#" splits it into
                                                                    ' type and client voucher number: "GL#500" gives
                                                                    ' type "GL" and number "500".
                                                                    If Len(oClient.VoucherType) > 0 Then
                                                                        sVoucherType = oClient.VoucherType
                                                                    End If
                                                                    If InStr(sVoucherType, "#") > 0 Then
                                                                        sClientVoucherNumber = Mid$(sVoucherType, InStr(sVoucherType, "#") + 1)
                                                                        sVoucherType = Left(sVoucherType, InStr(sVoucherType, "#") - 1)
                                                                    End If
                                                                End If
                                                                sOldClientNo = oClient.ClientNo
                                                                ' every new client, create an own voucherno
                                                                ' Or first time

                                                                If bFirstLine Or iNoOfTransactions > 0 Then
                                                                    ' A header block is written for the first client, or
                                                                    ' for a later client when the current block already
                                                                    ' holds entries. A client met while the block is
                                                                    ' still empty reuses that block together with its
                                                                    ' voucher sequence.
                                                                    sLine = "@FIRM_BEGIN(14010)"
                                                                    oFileW.WriteLine(sLine)

                                                                    ' The block's voucher number is the client's stored
                                                                    ' VoucherNo plus one, so "41" gives 42, and every
                                                                    ' line of the block shares it.
                                                                    nPaymentVoucherSequence = CDbl(oClient.VoucherNo) + 1

                                                                    sLine = "@WaBnd ( Descr, SrNo, ValDt)"
                                                                    oFileW.WriteLine(sLine)
                                                                    sLine = "PelnoVik " & sVoucherType & " " & oBatch.DATE_Production

                                                                    oFileW.WriteLine(sLine)

                                                                    sLine = WriteVisma_Business_HeadersSOLVETRO()
                                                                    oFileW.WriteLine(sLine)
                                                                    bFirstLine = False
                                                                    iNoOfTransactions = 0

                                                                End If
                                                            End If
                                                            Exit For
                                                        End If

                                                    Next oaccount
                                                    If bAccountFound Then Exit For

                                                Next oClient
                                                If bAccountFound Then Exit For

                                            Next oFilesetup
                                        End If
                                    End If

                                    ' Error 12003 is rewrapped by the catch below. Because
                                    ' bAccountFound is reset only inside the lookup, a payment
                                    ' that skips the lookup inherits the previous result.
                                    If Not bAccountFound Then
                                        Err.Raise(12003, "WritePelnoVik_VismaBusiness_SOLVETROAsia", LRS(12003))
                                    End If
                                    ' Write GL-entry for original payment
                                    If Not bPaymentReplacedWithKID Then
                                        ' Only the first client payment of each batch reaches
                                        ' here, and only the four listed GL accounts produce
                                        ' lines. A batch total of zero writes nothing.
                                        If oaccount.GLAccount.Trim = "15612" Or oaccount.GLAccount.Trim = "15613" Or oaccount.GLAccount.Trim = "15614" Or oaccount.GLAccount.Trim = "15616" Then
                                            ' If here, then we want to cancel the credit entered on the GL-account for
                                            ' the current companies funds outside Norway:
                                            ' And enter the credit amount in the original GL_account
                                            ' First debet the GLAccount
                                            If Not oBatch.MON_InvoiceAmount = 0 Then
                                                ' Both lines use the whole batch total and take
                                                ' their remaining data from the batch's first
                                                ' payment, which need not be the client payment that
                                                ' triggered them. The second line carries the
                                                ' negated total to GLResultsAccount under the same
                                                ' voucher.
                                                sLine = WriteVisma_Business_SOLVETROAsia_GLRecord(oBatch.Payments(1), oBatch.MON_InvoiceAmount, oaccount.GLAccount.Trim, nPaymentVoucherSequence, sVoucherType, sClientVoucherNumber, oaccount.CurrencyCode)
                                                oFileW.WriteLine(sLine)
                                                ' Credit the GL in Payment.I_account
                                                sLine = WriteVisma_Business_SOLVETROAsia_GLRecord(oBatch.Payments(1), oBatch.MON_InvoiceAmount * -1, oaccount.GLResultsAccount.Trim, nPaymentVoucherSequence, sVoucherType, sClientVoucherNumber, oaccount.CurrencyCode)
                                                oFileW.WriteLine(sLine)
                                                ' Counts one per pair. A nonzero count lets the next
                                                ' new client open its own header block.
                                                iNoOfTransactions = iNoOfTransactions + 1
                                            End If
                                        End If
                                        ' Set even when no lines were written, so later payments
                                        ' in the same batch never write GL entries.
                                        bPaymentReplacedWithKID = True
                                    End If
                                End If

                            Next oPayment

                            ' Stores the voucher sequence on the client from the last lookup,
                            ' trimming the leading space Str adds, so 42 becomes "42". The status
                            ' flags mark the client, profile and setup so that a later profile
                            ' save keeps it.
                            If oBatch.VB_ProfileInUse Then
                                oClient.VoucherNo = Trim$(Str(nPaymentVoucherSequence))
                                oClient.Status = Profile.CollectionStatus.Changed 'Changed
                                oBatch.VB_Profile.Status = Profile.CollectionStatus.ChangeUnder 'ChangeUnder
                                oBatch.VB_Profile.FileSetups(iFormat_ID).Status = Profile.CollectionStatus.ChangeUnder 'ChangeUnder

                            End If
                        End If  ' if bFound
                    Next oBatch

                End If ' if bCorpAccount
            Next oBabelFile

            ' The closing @FIRM_END is written once, only when the babel file at index 1 has
            ' Special equal to SOLVETRO_INNBETALINGER after ToUpper, however many @FIRM_BEGIN
            ' headers were written.
            If oBabelFiles(1).Special.ToUpper = "SOLVETRO_INNBETALINGER" Then
                sLine = "@FIRM_END(14010)"
                oFileW.WriteLine(sLine)
            End If


        Catch ex As System.Exception
            ' oPayment is the payment the loops last reached when the failure occurred.
            Throw New Payment.PaymentException("Function: WriteVisma_Business_SOLVETROAsia" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' The stream is closed on both success and failure, so lines already appended stay in
            ' the file.
            If Not oFileW Is Nothing Then
                oFileW.Close()
                oFileW = Nothing
            End If
            If Not oFile Is Nothing Then
                oFile = Nothing
            End If
        End Try

        Return True

    End Function

End Module
