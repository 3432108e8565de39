' Turns imported payments into line-based export files of colon-tagged fields, one file per
' payment category. WriteSEBScreenFile selects the payments for the requested format and stamps
' each with its debit bank's SWIFT address. It then has AddSEBScreenPaymentTypeToThePayment store
' a category in DnBNORTBIPayType and raise a module flag. For each raised flag it either stops
' with an error, or names a file, lets SEBScreenCheckExportFile approve it, and calls DoTheExport,
' which appends only payments of that category plus a count and sum trailer.
' WriteSEBScreen_International, WriteSEBScreen_DK and WriteSEBScreen_Germany are standalone
' single-file writers, and every writer zeroes the shared module totals when it opens its file.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
''' <summary>
''' Option Compare Text at the top makes every = and &lt;&gt; between strings in this module
''' case-insensitive. So debit accounts, own references, the pay type "I", currency codes such as
''' "SEK" and the "ESSE" prefix test all match regardless of letter case. The module keeps its
''' totals and category flags in module-level variables, so they survive between calls until a
''' writer or WriteSEBScreenFile resets them.
''' </summary>
Friend Module WriteSEBScreen
	
	''' <summary>
	''' Running sum of the exported amounts in the payments' stored units, which are hundredths,
	''' since every writer divides by 100 or hands the value to ConvertFromAmountToString when
	''' printing it. Each writer sets it to zero right after opening its file, so the trailer of one
	''' file never includes amounts from an earlier call.
	''' </summary>
	Dim nFileSumAmount As Double
	''' <summary>
	''' Record counter for the trailer's :Z1: line, zeroed together with nFileSumAmount. Being a
	''' Short, it can hold at most 32767 records for one file. In DoTheExport a PayCode 601 payment
	''' adds one per invoice rather than one per payment.
	''' </summary>
	Dim nFileNoRecords As Short
	''' <summary>
	''' Category flags, cleared at the start of WriteSEBScreenFile and raised by
	''' AddSEBScreenPaymentTypeToThePayment while payments are classified. WriteSEBScreenFile reads
	''' them afterwards in a fixed order to decide which files to write and which categories end the
	''' export with an error. Because they are module-level, a value left over from an earlier call
	''' would leak into the next one without that reset.
	''' </summary>
	Dim bInternalTransfersExists As Boolean
	Dim bInternationalPaymentsExists As Boolean
	Dim bAdviceToReceiveExists As Boolean 'Not implemented yet
	Dim bSwedishBGCPaymentsExists As Boolean
	Dim bUeberwissungExists As Boolean
	Dim bUeberwissungSammlerExists As Boolean
	Dim bBACSExists As Boolean
	Dim bCHAPSExists As Boolean
	Dim bChipsAndFedsExists As Boolean
	Dim bPMJFinlandExists As Boolean
	Dim bFrenchVirementsExists As Boolean
	Dim bFrenchPrelevementsExists As Boolean
	Dim bFrenchLCRExists As Boolean
	Dim bDanishDomesticExists As Boolean
	Dim bAccountInOtherBankExists As Boolean

    ''' <summary>
    ''' Entry point for the category-split export. Returns True when every raised category was
    ''' written. It returns False as soon as SEBScreenCheckExportFile refuses a file; files written
    ''' for earlier categories then stay on disk and later ones are not attempted. Errors reach the
    ''' caller as Payment.PaymentException. iFilenameInNo, sCompanyNo, sBranch, sVersion and both
    ''' sequence numbers are used only when forwarding the OtherBank payments to WriteTelepayFile.
    ''' </summary>
    Public Function WriteSEBScreenFile(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String, ByRef iFilenameInNo As Short, ByRef sCompanyNo As String, ByRef sBranch As String, ByRef sVersion As String, ByRef nSequenceNumberStart As Double, ByRef nSequenceNumberEnd As Double, Optional ByRef bFILE_OverWrite As Boolean = False, Optional ByRef bFILE_WarningIfExists As Boolean = False) As Boolean

        ' XNET 10.11.2010 - Added optional-part for File_Overwrite/Warningifexists
        ' XOKNET - 25.04.2011
        ' --------------------------------------------------------------
        ' XOKNET - 05.11.2012 Changes to allow XML-format on SEBScreen-files
        ' Also changed WriteSEBScreen to handle both :32B:, :72: on one line and on seperate lines
        ' XOKNET 27.11.2012 WriteSEBScreen - E_Name only 35 char, rest to new E_Name-line
        '                                  - Error message when no credit bankaccount for domestic,
        '                                    per mail 27.11.2012 from SEBSCREEN.
        ' Removed slash(/) from error message, when credit account i blank, 04.01.2013
        ' Changed with passing of filename with XXXYYYZZZ, so we can produce more than one file, 27.02.2018
        ' Code optimized for handling of intermediate bankinfo, 14.07.2020

        ' Use this one for setup of batchpayments for SEBScreen.
        ' The code will check if internal transfer, international payments,
        ' Advice to receive

        ' All payments to the same account will go to the same file.
        ' Maybe one file to each debit account  ??

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim bFileExist As Boolean
        Dim bx As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim bExportoBabel As Boolean
        Dim sOldAccountNo As String
        Dim aFavoriteClassAccounts(,) As String

        Dim s As String
        Dim sDivider As String
        Dim bx_AllExported As Boolean

        Dim sClientNo As String
        Dim bErrorIfNotFixedPosition As Boolean ' XNET 03.10.2012

        Dim sSwiftAdress As String
        Dim oFreeText As Freetext
        Dim sMessage As String

        Dim nPos As Short
        Dim nPosPunkt As Short
        Dim sAvsender As String
        Dim bWriteOK As Boolean

        Dim oClient As Client
        Dim oaccount As Account

        ' All flags are cleared before classification because they are module-level. Without this,
        ' a category seen in an earlier call would trigger a file write or an error in this call
        ' even when no such payment is present now.
        bInternalTransfersExists = False
        bInternationalPaymentsExists = False
        bAdviceToReceiveExists = False
        bSwedishBGCPaymentsExists = False
        bUeberwissungExists = False
        bUeberwissungSammlerExists = False
        bBACSExists = False
        bCHAPSExists = False
        bChipsAndFedsExists = False
        bPMJFinlandExists = False
        bFrenchVirementsExists = False
        bFrenchPrelevementsExists = False
        bFrenchLCRExists = False
        bDanishDomesticExists = False
        bAccountInOtherBankExists = False

        Try

            ' First pass over a BabelFile: it looks for any payment that belongs to this export
            ' and skips the whole BabelFile when there is none. The match rule, repeated
            ' throughout the module, needs VB_FilenameOut_ID equal to iFormat_ID. When bMultiFiles
            ' is True, the debit account must also equal sI_Account and the own reference must
            ' equal sOwnRef.
            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        'XNET - 09.11.2010
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                            ElseIf oPayment.I_Account = sI_Account Then
                                If oPayment.REF_Own = sOwnRef Then
                                    bExportoBabel = True
                                End If
                            End If

                        End If
                        ' Leaving the payment loop on the first match, and the batch loop right
                        ' after, keeps this pre-check to a single hit.
                        If bExportoBabel Then Exit For
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch

                If bExportoBabel Then 'Only if payment found

                ' Second pass, batch by batch: bx_AllExported turns True as soon as one payment of
                ' the batch passes the same match test. Only then are the batch's payments visited
                ' one by one below.
                For Each oBatch In oBabelFile.Batches
                    'Don't export if the batch is already exported
                    bx_AllExported = False
                    For Each oPayment In oBatch.Payments
                        'XNET - 09.11.2010
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bx_AllExported = True
                                Exit For
                            ElseIf oPayment.I_Account = sI_Account Then
                                If oPayment.REF_Own = sOwnRef Then
                                    bx_AllExported = True
                                    Exit For
                                End If
                            End If

                        End If
                    Next oPayment

                    If Not bx_AllExported Then
                        bx_AllExported = False
                    Else

                        ' Third pass: each payment is tested again, because a batch can hold
                        ' payments for other formats, accounts or references. Only the ones that
                        ' match are stamped and classified.
                        For Each oPayment In oBatch.Payments
                            'XNET - 09.11.2010
                            bExportoBabel = False
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportoBabel = True
                                ElseIf oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bExportoBabel = True
                                    End If
                                End If
                            End If

                            If bExportoBabel = True Then

                                'XNET 15.07.2013
                                bx = False 'Flag passing of for each client

                                'New code 15.07.2013 To handel import from SWIFT MT103 and filetype "ZenmeTroNor ExportText"
                                If oPayment.I_Account <> sOldAccountNo Then
                                    ' Blanking here means a failed lookup cannot reuse the address
                                    ' of the previous account, so the empty check below catches
                                    ' it.
                                    sSwiftAdress = ""
                                    'No attemp to handle companies with more than one SWIFT-adress
                                    For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                        For Each oaccount In oClient.Accounts
                                            If oaccount.Account = oPayment.I_Account Or Trim$(oaccount.ConvertedAccount) = oPayment.I_Account Then
                                                sSwiftAdress = oaccount.SWIFTAddress
                                                sOldAccountNo = oPayment.I_Account
                                                bx = True
                                                Exit For
                                            End If
                                        Next oaccount
                                        If bx = True Then Exit For
                                    Next oClient
                                End If

                                'New code 15.07.2013  To handel import from SWIFT MT103 and filetype "ZenmeTroNor ExportText"
                                If EmptyString(sSwiftAdress) Then
                                    ' A debit account without a SWIFT address stops the whole
                                    ' export with error 1000. The Catch below wraps it in a
                                    ' PaymentException naming this function. No file has been
                                    ' opened yet at this point, because all writing happens after
                                    ' the classification loops finish.
                                    Err.Raise(1000, "WriteSEBScreenFile", "No SWIFT addreess stated on the debit account." & vbCrLf & vbCrLf & "Account: " & oPayment.I_Account)
                                End If
                                ' The debit bank's SWIFT code is stored on the payment because
                                ' AddSEBScreenPaymentTypeToThePayment classifies from it.
                                ' DoTheExport also writes it into :50: and, as a fallback, into
                                ' :CE:.
                                oPayment.BANK_I_SWIFTCode = sSwiftAdress
                                'End of new code 15.07.2013

                                AddSEBScreenPaymentTypeToThePayment(oPayment)
                            End If
                        Next oPayment
                    End If
                Next oBatch

                End If
            Next oBabelFile

            ' Only the backslash is searched for when splitting the output path below, so a
            ' forward-slash path is treated as having no folder part.
            sDivider = "\" 'XNET 10.11.2010
            ' XNET 10.11.2010 , 10.11.2010
            ' Create dummy Dim, will be overwritten during export in a For/Next-loop
        Dim sFilenameOutFixed As String

        Dim iPos1 As Short
        Dim iPos2 As Short
        ' Inserts the placeholder XXXYYYZZZ before the file extension so each category can
        ' substitute its own suffix. For out\pay.txt the last backslash is at 4 and the dot is at
        ' 5 within \pay.txt, so Left takes 4+5-2 = 7 characters (out\pay). The result is
        ' out\payXXXYYYZZZ.txt, later out\pay_International.txt.
        iPos1 = InStrRev(sFilenameOut, sDivider, , CompareMethod.Text)
        ' Without any backslash, the search for the extension starts at the first character of the
        ' whole name.
        If iPos1 = 0 Then iPos1 = 1
        iPos2 = InStrRev(Mid(sFilenameOut, iPos1), ".", , CompareMethod.Text)
        ' iPos2 counts from iPos1, so iPos1 + iPos2 - 1 is the dot's absolute position and the
        ' placeholder lands right before it. A dot that appears only in a folder name is ignored,
        ' because the search starts at the last backslash.
        If iPos2 > 1 Then
            sFilenameOutFixed = Left(sFilenameOut, iPos1 + iPos2 - 2) & "XXXYYYZZZ" & Mid(sFilenameOut, iPos1 + iPos2 - 1)
        Else
            ' With no extension the placeholder is appended, so out\pay becomes out\payXXXYYYZZZ
            ' and, for example, out\pay_Chips. A name that is only an extension, such as .txt,
            ' also lands here because its dot sits at position 1.
            sFilenameOutFixed = sFilenameOut & "XXXYYYZZZ"
        End If
            ' -------------------------------------------------------------------------------------



            ' Export of an version that can handle internal transfers
            ' Do not continue if internal transfers exists

            If bInternalTransfersExists Then

                ' Internal transfers are refused before any file is written: error 1001 ends the
                ' export. The message shows beneficiary, amount and debit account, with the amount
                ' printed as MON_InvoiceAmount / 100 and its decimal point swapped for a comma.
                Err.Raise(1001, "WriteSEBScreenFile", "PelnoVik is not adapted to SEBScreen internal transfers." & vbCrLf & "Beneficiary's name: " & oPayment.E_Name & vbCrLf & "Beneficiary's account: " & oPayment.E_Account & vbCrLf & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf & "Payer's account: " & oPayment.I_Account & vbCrLf & vbCrLf & "Please contact Your dealer.")

            End If


            ' Sepcial SEBScreen-check funciton that checks existence for one format at a time,
            ' and give the file the paymenttype as part of the format
            ' --------------------------------

            ' International payments
            If bInternationalPaymentsExists Then

                ' Every written category follows the same steps: swap the placeholder for a
                ' suffix, let SEBScreenCheckExportFile approve or refuse the file, then let
                ' DoTheExport append the payments whose DnBNORTBIPayType equals the category
                ' string. The strings International, SwedishBGC, Ueberwissung and Chips must stay
                ' identical to the ones AddSEBScreenPaymentTypeToThePayment assigns, or nothing is
                ' written.
                If SEBScreenCheckExportFile(oBabelFiles, Replace(sFilenameOutFixed, "XXXYYYZZZ", "_International"), bFILE_OverWrite, bFILE_WarningIfExists) Then
                    'Write the file for international payments
                    bx = DoTheExport(oBabelFiles, bMultiFiles, Replace(sFilenameOutFixed, "XXXYYYZZZ", "_International"), iFormat_ID, sI_Account, sOwnRef, "International")
                Else
                    ' A refused file ends the function with False at once. Files already written
                    ' for categories checked earlier in this sequence stay on disk, and later
                    ' categories are not written.
                    WriteSEBScreenFile = False
                    Exit Function
                End If

            End If

            If bAdviceToReceiveExists Then

                ' Advice to receive is refused with error 1001. Because it is checked after the
                ' International file, that file may already exist when this error is raised.
                Err.Raise(1001, "WriteSEBScreenFile", "PelnoVik is not adapted to SEBScreen advice to receive." & vbCrLf & "Beneficiary's name: " & oPayment.E_Name & vbCrLf & "Beneficiary's account: " & oPayment.E_Account & vbCrLf & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf & "Payer's account: " & oPayment.I_Account & vbCrLf & vbCrLf & "Please contact Your dealer.")
            End If

            ' Swedish BGC-payments
            If bSwedishBGCPaymentsExists Then

                ' Swedish payments get their own file with the _SwedishBGC suffix. DoTheExport
                ' writes them in the :10:…:27: layout, using bankgiro and pay-code rules.
                If SEBScreenCheckExportFile(oBabelFiles, Replace(sFilenameOutFixed, "XXXYYYZZZ", "_SwedishBGC"), bFILE_OverWrite, bFILE_WarningIfExists) Then
                    'Write the file for Swedish BGC-payments
                    bx = DoTheExport(oBabelFiles, bMultiFiles, Replace(sFilenameOutFixed, "XXXYYYZZZ", "_SwedishBGC"), iFormat_ID, sI_Account, sOwnRef, "SwedishBGC")
                Else
                    ' Same early exit as for International: earlier files remain and the remaining
                    ' categories are skipped.
                    WriteSEBScreenFile = False
                    Exit Function
                End If

            End If

            If bUeberwissungExists Then
                ' German transfers are written with the _Ueberwissung suffix. DoTheExport opens
                ' that file with the :E1:/:E2:/:E3: header before the first record.
                If SEBScreenCheckExportFile(oBabelFiles, Replace(sFilenameOutFixed, "XXXYYYZZZ", "_Ueberwissung"), bFILE_OverWrite, bFILE_WarningIfExists) Then
                    'Write the file for german transfers
                    bx = DoTheExport(oBabelFiles, bMultiFiles, Replace(sFilenameOutFixed, "XXXYYYZZZ", "_Ueberwissung"), iFormat_ID, sI_Account, sOwnRef, "Ueberwissung")
                Else
                    ' A refusal here leaves the International and Swedish files, if any, in place.
                    WriteSEBScreenFile = False
                    Exit Function
                End If

            End If

            If bUeberwissungSammlerExists Then
                ' The categories checked from here on without their own file (überwissung sammler,
                ' BACS, CHAPS, PMJ Finland, the French variants and Danish domestic) each end the
                ' export with error 1001 when their flag is set. They are tested in this order, so
                ' only the first raised one is reported, and files written above remain.
                Err.Raise(1001, "WriteSEBScreenFile", "PelnoVik is not adapted to SEBScreen überwissung sammler." & vbCrLf & "Beneficiary's name: " & oPayment.E_Name & vbCrLf & "Beneficiary's account: " & oPayment.E_Account & vbCrLf & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf & "Payer's account: " & oPayment.I_Account & vbCrLf & vbCrLf & "Please contact Your dealer.")

            End If

            If bBACSExists Then
                Err.Raise(1001, "WriteSEBScreenFile", "PelnoVik is not adapted to SEBScreen BACS." & vbCrLf & "Beneficiary's name: " & oPayment.E_Name & vbCrLf & "Beneficiary's account: " & oPayment.E_Account & vbCrLf & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf & "Payer's account: " & oPayment.I_Account & vbCrLf & vbCrLf & "Please contact Your dealer.")
            End If

            If bCHAPSExists Then
                Err.Raise(1001, "WriteSEBScreenFile", "PelnoVik is not adapted to SEBScreen CHAPS." & vbCrLf & "Beneficiary's name: " & oPayment.E_Name & vbCrLf & "Beneficiary's account: " & oPayment.E_Account & vbCrLf & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf & "Payer's account: " & oPayment.I_Account & vbCrLf & vbCrLf & "Please contact Your dealer.")
            End If

            If bChipsAndFedsExists Then
                ' Payments from a US debit bank go to the _Chips file. DoTheExport writes them
                ' with a header carrying the debit account, then a bank code, an intermediary bank
                ' block, or both.
                If SEBScreenCheckExportFile(oBabelFiles, Replace(sFilenameOutFixed, "XXXYYYZZZ", "_Chips"), bFILE_OverWrite, bFILE_WarningIfExists) Then
                    'Write the file
                    bx = DoTheExport(oBabelFiles, bMultiFiles, Replace(sFilenameOutFixed, "XXXYYYZZZ", "_Chips"), iFormat_ID, sI_Account, sOwnRef, "Chips")
                Else
                    ' As with the other categories, the function stops with False and earlier
                    ' files are kept.
                    WriteSEBScreenFile = False
                    Exit Function
                End If
            End If

            If bPMJFinlandExists Then
                Err.Raise(1001, "WriteSEBScreenFile", "PelnoVik is not adapted to SEBScreen PMJ Finland." & vbCrLf & "Beneficiary's name: " & oPayment.E_Name & vbCrLf & "Beneficiary's account: " & oPayment.E_Account & vbCrLf & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf & "Payer's account: " & oPayment.I_Account & vbCrLf & vbCrLf & "Please contact Your dealer.")

            End If

            If bFrenchVirementsExists Then
                Err.Raise(1001, "WriteSEBScreenFile", "PelnoVik is not adapted to SEBScreen french virements." & vbCrLf & "Beneficiary's name: " & oPayment.E_Name & vbCrLf & "Beneficiary's account: " & oPayment.E_Account & vbCrLf & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf & "Payer's account: " & oPayment.I_Account & vbCrLf & vbCrLf & "Please contact Your dealer.")
            End If

            If bFrenchPrelevementsExists Then
                Err.Raise(1001, "WriteSEBScreenFile", "PelnoVik is not adapted to SEBScreen french prelevements." & vbCrLf & "Beneficiary's name: " & oPayment.E_Name & vbCrLf & "Beneficiary's account: " & oPayment.E_Account & vbCrLf & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf & "Payer's account: " & oPayment.I_Account & vbCrLf & vbCrLf & "Please contact Your dealer.")
            End If

            If bFrenchLCRExists Then
                Err.Raise(1001, "WriteSEBScreenFile", "PelnoVik is not adapted to SEBScreen french LCR." & vbCrLf & "Beneficiary's name: " & oPayment.E_Name & vbCrLf & "Beneficiary's account: " & oPayment.E_Account & vbCrLf & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf & "Payer's account: " & oPayment.I_Account & vbCrLf & vbCrLf & "Please contact Your dealer.")
            End If

            If bDanishDomesticExists Then
                Err.Raise(1001, "WriteSEBScreenFile", "PelnoVik is not adapted to SEBScreen danish domestic." & vbCrLf & "Beneficiary's name: " & oPayment.E_Name & vbCrLf & "Beneficiary's account: " & oPayment.E_Account & vbCrLf & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf & "Payer's account: " & oPayment.I_Account & vbCrLf & vbCrLf & "Please contact Your dealer.")
            End If

            ' Account in other bank
            If bAccountInOtherBankExists Then
                ' Payments whose debit SWIFT code does not start with ESSE are written by
                ' WriteTelepayFile rather than DoTheExport. The fixed client number 9999999 passed
                ' here equals the VB_ClientNo that AddSEBScreenPaymentTypeToThePayment stamps on
                ' those payments; the other arguments are forwarded as received.
                If SEBScreenCheckExportFile(oBabelFiles, Replace(sFilenameOutFixed, "XXXYYYZZZ", "_OtherBank"), bFILE_OverWrite, bFILE_WarningIfExists) Then
                    'Write the file
                    ' Will be Telepay International !
                    bx = WriteTelepayFile(oBabelFiles, True, Replace(sFilenameOutFixed, "XXXYYYZZZ", "_OtherBank"), iFormat_ID, sI_Account, sOwnRef, iFilenameInNo, sCompanyNo, sBranch, sVersion, False, True, False, nSequenceNumberStart, nSequenceNumberEnd, "9999999", "SEB")
                Else
                    ' Last possible refusal; all category files written before it stay on disk.
                    WriteSEBScreenFile = False
                    Exit Function
                End If
            End If

        Catch ex As Payment.PaymentException
            ' A PaymentException, such as the one DoTheExport throws, is rethrown with its
            ' message, inner exception, last line read and imported file name kept, but with no
            ' payment attached. This keeps it from being wrapped a second time by the general
            ' handler below.
            Throw New Payment.PaymentException(ex.Message, ex.InnerException, Nothing, ex.LastLineRead, ex.FilenameImported)
        Catch ex As Exception

            'XNET 10.04.2012 - Errormessage changed
            Throw New Payment.PaymentException("Function: WriteSEBScreenFile" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

        End Try

        ' Reached only when no file was refused; an exception skips this assignment.
        WriteSEBScreenFile = True

    End Function
    ''' <summary>
    ''' Decides whether sFilenameOut may be written. It returns True when the file does not exist,
    ''' or when it exists and overwriting is allowed. In that case the file is deleted here so that
    ''' DoTheExport, which opens in append mode, starts from an empty file. It returns False when
    ''' overwriting is off, when the user answers No, or when a warning is required but no profile
    ''' is in use.
    ''' </summary>
    Private Function SEBScreenCheckExportFile(ByRef oBabelFiles As BabelFiles, ByRef sFilenameOut As String, ByRef bFILE_OverWrite As Boolean, ByRef bFILE_WarningIfExists As Boolean) As Boolean
        ' XNET 10.11.2010
        ' Checks of the exportfile exists, give warnings if it exists and a OK/Cancel-submission
        Dim oFs As Scripting.FileSystemObject
        Dim bFileExist As Boolean
        Dim iAnswer As Short
        Dim aFavoriteClassAccounts As Object
        Dim bProfileInUse As Boolean

        oFs = New Scripting.FileSystemObject

        ' bProfileInUse follows only the first BabelFile and stays False for a missing or empty
        ' collection. It decides whether message boxes may be shown.
        If Not oBabelFiles Is Nothing Then
            If oBabelFiles.Count > 0 Then
                If oBabelFiles.Item(1).VB_ProfileInUse Then
                    bProfileInUse = True
                Else
                    bProfileInUse = False
                End If
            End If
        End If

        ' Nothing needs deciding when the file is absent; control falls through to return True.
        bFileExist = oFs.FileExists(sFilenameOut)
        If bFileExist = True Then
            If bFILE_OverWrite Then
                ' A warning is wanted before overwriting: with a profile in use the user is asked;
                ' without one the file is refused without asking.
                If bFILE_WarningIfExists Then
                    If bProfileInUse Then
                        ' The Yes/No question uses LRS text 12004 with the file name. The title is
                        ' LRS text 60003 with its " %1" placeholder removed and "!" appended, the
                        ' same title used for the refusal message below.
                        iAnswer = MsgBox(LRS(12004, sFilenameOut, Nothing, Nothing), MsgBoxStyle.YesNo + MsgBoxStyle.Question, Replace(LRS(60003, Nothing, Nothing, Nothing), " %1", "") & "!")

                        If iAnswer = vbNo Then
                            oFs = Nothing
                            Return False
                        End If
                    Else
                        ' PelnoVik Express;
                        Return False
                    End If
                End If

                ' The old file is removed so the append-mode open in DoTheExport starts empty.
                ' With force False, FileSystemObject does not delete a read-only file and raises
                ' an error, which propagates to the caller's Catch.
                oFs.DeleteFile(sFilenameOut, False)
                'XNET 10.11.2010 - if not overwrite and warning
            Else
                ' Overwriting is not allowed: a profile run shows a critical message with the file
                ' name, and either way the file is refused.
                If bProfileInUse Then
                    MsgBox(LRS(60003, sFilenameOut, Nothing, Nothing) & vbCrLf & vbCrLf & LRS(10017, Nothing, Nothing, Nothing), MsgBoxStyle.Critical, Replace(LRS(60003, Nothing, Nothing, Nothing), " %1", "") & "!") 'XNET 07.10.2017
                End If
                Return False
                ' XNET 10.11.2010 - end if
            End If
        End If
        ' Reached when the file did not exist or was deleted above.
        oFs = Nothing
        Return True

    End Function

    ''' <summary>
    ''' Appends to sFilenameOut every payment that matches the export selection and whose
    ''' DnBNORTBIPayType equals sPayType, using that category's tag layout. Each written payment is
    ''' marked Exported and added to the module totals, and a :Z1:/:Z2: trailer closes the file once
    ''' a record exists. Validation failures raise error 1000 with sMessage; all errors leave as a
    ''' PaymentException naming DoTheExport. The file is closed in Finally, so lines written before
    ''' an error stay in it.
    ''' </summary>
    Private Function DoTheExport(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sPayType As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim bFileExist As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bExportoBabel As Boolean
        Dim sChqFrom As String
        Dim sSeqType As String
        Dim sOldAccountNo As String
        Dim aFavoriteClassAccounts(,) As String
        Dim iAnswer As Integer

        Dim s As String
        Dim sDivider As String
        Dim bx_AllExported As Boolean

        Dim sGroupDate As String

        Dim sClientNo As String
        Dim bErrorIfNotFixedPosition As Boolean ' XNET 03.10.2012

        Dim sSwiftAdress As String
        Dim sFreetext As String
        Dim sMessage As String

        Dim nPos As Short
        Dim nPosPunkt As Short
        Dim sAvsender As String
        Dim bWriteOK As Boolean

        Dim bWriteError As Boolean 'XNET 05.11.2012
        Dim aErrorArray As String(,) 'XNET 11.12.2013
        Dim sExportDefinition As String 'XNET 25.11.2014
        Dim bAddEndDelimiter As Boolean 'XNET 25.11.2014

        Dim bNorwegianFile As Boolean 'Header :E1:-:E3: written
        Dim bNoRecords As Boolean 'Trailer prepared

        Dim sBLZ As String 'XNET 05.11.2012 Used by Germany exports
        Dim bIllegalBankCode As Boolean 'XNET 05.11.2012 Used by Germany exports
        Dim sIllegalBankCode As String 'XNET 05.11.2012 Used by Germany exports
        Dim sTempBLZ As String ' 13.12.2013

        Dim sTmp2 As String ' 02.01.2014

        Dim iNoOfDigits As Short 'XNET 20.03.2015 - Used when testing IBAN and Bankaccount
        Dim sPayCode As String 'XNET 20.08.2018

        Dim bx As Boolean
        Dim bx1 As Boolean
        Dim bx2 As Boolean
        Dim bWriteName As Boolean
        Dim oClient As Client
        Dim oaccount As Account
        Dim iAllowedLength As Short
        Dim sErrorText As String
 
        Try

            sDivider = "\" 'XNET 10.11.2010

            'Open the file;
            oFs = New Scripting.FileSystemObject

            ' bNorwegianFile records that the :E1:/:E2:/:E3: header has been written. It is local,
            ' so each call writes the header at most once, just before its first Ueberwissung or
            ' Chips record. bNoRecords records that the trailer template exists.
            bNorwegianFile = False
            bNoRecords = False

            ' FileSystemObject opens the file for appending, creates it when missing (True), and
            ' writes ASCII (TristateFalse). Appending is why SEBScreenCheckExportFile must delete
            ' an approved existing file first.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            ' Zeroed here because every writer in the module shares these totals.
            nFileSumAmount = 0
            nFileNoRecords = 0

            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Same three-pass selection as in WriteSEBScreenFile, with the category
                        ' filter DnBNORTBIPayType = sPayType added in front of every test.
                        If oPayment.DnBNORTBIPayType = sPayType Then
                            'XNET - 09.11.2010
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportoBabel = True
                                ElseIf oPayment.I_Account = sI_Account Then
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

                If bExportoBabel Then 'Only if payment found

                    For Each oBatch In oBabelFile.Batches
                        'Don't export if the batch is already exported
                        bx_AllExported = False
                        ' A batch is visited only when it holds at least one payment of this
                        ' category that also passes the format, account and reference test.
                        For Each oPayment In oBatch.Payments
                            If oPayment.DnBNORTBIPayType = sPayType Then
                                'XNET - 09.11.2010
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bx_AllExported = True
                                        Exit For
                                    ElseIf oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bx_AllExported = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            End If
                        Next oPayment

                        If Not bx_AllExported Then
                            bx_AllExported = False
                        Else

                            ' Each payment is tested again here, because a batch can mix
                            ' categories and formats.
                            For Each oPayment In oBatch.Payments
                                If oPayment.DnBNORTBIPayType = sPayType Then
                                    'XNET - 09.11.2010
                                    bExportoBabel = False
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If Not bMultiFiles Then
                                            bExportoBabel = True
                                        ElseIf oPayment.I_Account = sI_Account Then
                                            If oPayment.REF_Own = sOwnRef Then
                                                bExportoBabel = True
                                            End If
                                        End If
                                    End If

                                    ' The first test in this block requires the category; this one
                                    ' adds the format, account and reference match.
                                    If bExportoBabel = True Then

                                        'XNET 15.07.2013
                                        bx = False 'Flag passing of for each client

                                        'New code 15.07.2013 To handel import from SWIFT MT103 and filetype "ZenmeTroNor ExportText"
                                        If oPayment.I_Account <> sOldAccountNo Then
                                            'No attemp to handle companies with more than one SWIFT-adress
                                            For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                                ' Same client and account search as in
                                                ' WriteSEBScreenFile, but here sSwiftAdress feeds
                                                ' the :E2: header and the :CE: field. sOldAccountNo
                                                ' starts empty, so the first payment always triggers
                                                ' the search unless its own debit account is empty.
                                                For Each oaccount In oClient.Accounts
                                                    If oaccount.Account = oPayment.I_Account Or Trim$(oaccount.ConvertedAccount) = oPayment.I_Account Then
                                                        sSwiftAdress = oaccount.SWIFTAddress
                                                        sOldAccountNo = oPayment.I_Account
                                                        bx = True
                                                        Exit For
                                                    End If
                                                Next oaccount
                                                If bx = True Then Exit For
                                            Next oClient
                                        End If
                                        'End of new code 15.07.2013 To handel import from SWIFT MT103 and filetype "ZenmeTroNor ExportText"

                                        'Get invoice/FreeText
                                        sFreetext = Nothing
                                        ' Collects the free texts of all invoices into one string,
                                        ' each trimmed piece preceded by a space, so the result
                                        ' starts with a space. For example, texts Rent and May
                                        ' give " Rent May". This string feeds :70:, :DB:, :GB: and
                                        ' the non-601 :26: lines below.
                                        For Each oInvoice In oPayment.Invoices
                                            For Each oFreeText In oInvoice.Freetexts
                                                sFreetext = sFreetext & " " & Trim(oFreeText.Text)
                                            Next oFreeText
                                        Next oInvoice

                                        sMessage = vbNullString
                                        ' sMessage is appended to every validation error below so
                                        ' the user can tell which payment failed. The amount is
                                        ' printed in whole units with a comma: 123450 gives 1234,5
                                        ' because Str drops the trailing zero.
                                        sMessage = "Beneficiary's name: " & oPayment.E_Name & vbCrLf
                                        sMessage = sMessage & "Beneficiary's account: " & oPayment.E_Account & vbCrLf
                                        sMessage = sMessage & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf
                                        sMessage = sMessage & "Payer's account: " & oPayment.I_Account

                                        ' Only the category passed by WriteSEBScreenFile reaches
                                        ' this Select. Internal, Advice, UeberwissungSammler and
                                        ' OtherBank write nothing here.
                                        Select Case sPayType
                                            Case "Internal"
                                                'Not adapted to SEBScreen internal transfers
                                            Case "International"
                                                '20 Reference
                                                ' XOKNET 05.11.2010
                                                sLine = ":20:" & Right(Trim(oPayment.REF_Own), 12)
                                                ' The :20: reference above keeps the last 12
                                                ' characters of the trimmed own reference, so
                                                ' ABCDEFGHIJKLMNOP becomes EFGHIJKLMNOP.
                                                ' WriteSEBScreen_International keeps the first 12
                                                ' instead. The International record continues with
                                                ' :30:, :32B:, :50:, optional :54A:/:54D:, :57x:,
                                                ' :59:, :70:, :71A: and :72:, in that order.
                                                oFile.WriteLine(sLine)

                                                ' 30 Value date DDMMYY
                                                ' Changed to YYMMDD
                                                sLine = ":30:" & Mid(oPayment.DATE_Payment, 3)
                                                ' Mid from the third character drops the first two
                                                ' characters of DATE_Payment, which shortens a
                                                ' leading four-digit year to two digits.
                                                oFile.WriteLine(sLine)

                                                ' 32B Curr and amount 15 char
                                                If EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                    ' An empty currency ends the export with error 1000;
                                                    ' no default currency is assumed for international
                                                    ' payments, unlike the Swedish and German
                                                    ' categories.
                                                    Err.Raise(1000, "DoTheExport_SEBScreen", "No currency is stated on the payment." & vbCrLf & "Maximum length is 8 digits." & vbCrLf & vbCrLf & "Credit bankgiro: " & oPayment.E_Account & vbCrLf & sMessage)
                                                Else
                                                    ' Currency code followed directly by the amount as
                                                    ' formatted by ConvertFromAmountToString, with no
                                                    ' separator between them.
                                                    sLine = ":32B:" & oPayment.MON_InvoiceCurrency & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",")
                                                End If
                                                oFile.WriteLine(sLine)

                                                ' 50 Payment details - account
                                                If EmptyString(oPayment.I_Account) Then
                                                    ' A debit account is mandatory. When present it is
                                                    ' written together with the SWIFT code that
                                                    ' WriteSEBScreenFile stamped on the payment, joined
                                                    ' by a slash.
                                                    Err.Raise(1000, "DoTheExport_SEBScreen", "No debit account is stated on the payment." & vbCrLf & vbCrLf & sMessage)
                                                Else
                                                    sLine = ":50:" & oPayment.I_Account
                                                    sLine = sLine & "/" & oPayment.BANK_I_SWIFTCode
                                                    ' XNET 10.04.2014
                                                    oFile.WriteLine(sLine)
                                                End If
                                                ' XNET 09.12.2013
                                                ' Added if AND write only to paytoothercurrency
                                                If Len(oPayment.BANK_NameAddressCorrBank1) > 0 Then
                                                    sLine = ":54A:" & oPayment.BANK_SWIFTCodeCorrBank
                                                    oFile.WriteLine(sLine)
                                                    sLine = ":54D:" & oPayment.BANK_NameAddressCorrBank1
                                                    oFile.WriteLine(sLine)
                                                    sLine = Left(oPayment.BANK_NameAddressCorrBank2 & oPayment.BANK_NameAddressCorrBank3 & oPayment.BANK_NameAddressCorrBank4, 35)
                                                    oFile.WriteLine(sLine)
                                                End If

                                                ' 57 Creditbank
                                                If EmptyString(oPayment.BANK_SWIFTCode) And EmptyString(oPayment.BANK_BranchNo) Then
                                                    ' The beneficiary bank must be identified by a SWIFT
                                                    ' code or a branch number, and a credit account is
                                                    ' required in every case.
                                                    Err.Raise(1000, "DoTheExport_SEBScreen", "No SWIFT code stated on the payment." & vbCrLf & vbCrLf & sMessage)
                                                Else
                                                    If EmptyString(oPayment.E_Account) Then
                                                        Err.Raise(1000, "DoTheExport_SEBScreen", "No credit account is stated on the payment." & vbCrLf & vbCrLf & sMessage)
                                                    Else
                                                        ' 57A is used when a SWIFT code exists, or when a
                                                        ' branch number is given without a bank name. Its
                                                        ' layout is :57A:/account, then the SWIFT code, then
                                                        ' branch type and number when a branch number
                                                        ' exists. A payment with no SWIFT code but both a
                                                        ' branch number and a bank name falls through to the
                                                        ' 57D layout below.
                                                        If (EmptyString(oPayment.BANK_Name) And Not EmptyString(oPayment.BANK_BranchNo)) Or (Not EmptyString(oPayment.BANK_SWIFTCode)) Then
                                                            sLine = ":57A:/" & oPayment.E_Account
                                                            oFile.WriteLine(sLine)
                                                            sLine = oPayment.BANK_SWIFTCode
                                                            oFile.WriteLine(sLine)
                                                            If Len(oPayment.BANK_BranchNo) > 0 Then
                                                                sLine = oPayment.BANK_BranchType & oPayment.BANK_BranchNo
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        Else
                                                            If EmptyString(oPayment.BANK_BranchNo) Then
                                                                sLine = ":57B:/" & oPayment.E_Account
                                                                oFile.WriteLine(sLine)

                                                                sLine = oPayment.BANK_Name
                                                                oFile.WriteLine(sLine)

                                                                If Len(oPayment.BANK_Adr1) > 0 Then
                                                                    sLine = oPayment.BANK_Adr1
                                                                    oFile.WriteLine(sLine)
                                                                End If

                                                            Else
                                                                ' 57D layout: credit account, branch type and
                                                                ' number, bank name, and the first bank address line
                                                                ' when present.
                                                                sLine = ":57D:/" & oPayment.E_Account
                                                                oFile.WriteLine(sLine)
                                                                sLine = oPayment.BANK_BranchType & oPayment.BANK_BranchNo
                                                                oFile.WriteLine(sLine)

                                                                sLine = oPayment.BANK_Name
                                                                oFile.WriteLine(sLine)

                                                                If Len(oPayment.BANK_Adr1) > 0 Then
                                                                    sLine = oPayment.BANK_Adr1
                                                                    oFile.WriteLine(sLine)
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                ' 59 Beneficiary - over 5 lines
                                                If EmptyString(oPayment.E_Name) Then
                                                    ' The beneficiary name is mandatory. It opens :59:,
                                                    ' followed by up to three untagged address lines,
                                                    ' each written only when non-empty.
                                                    Err.Raise(1000, "DoTheExport_SEBScreen", "Receivers name is not stated on the payment." & vbCrLf & vbCrLf & sMessage)
                                                Else
                                                    sLine = ":59:" & oPayment.E_Name
                                                    oFile.WriteLine(sLine)

                                                    If Len(oPayment.E_Adr1) > 0 Then
                                                        sLine = oPayment.E_Adr1
                                                        oFile.WriteLine(sLine)
                                                    End If

                                                    If Len(oPayment.E_Adr2) > 0 Then
                                                        sLine = oPayment.E_Adr2
                                                        oFile.WriteLine(sLine)
                                                    End If

                                                    If Len(oPayment.E_Adr3) > 0 Then
                                                        sLine = oPayment.E_Adr3
                                                        oFile.WriteLine(sLine)
                                                    End If
                                                End If

                                                'XNET 04.08.2011 - jump out an "shorten" text
                                                If Len(sFreetext) > 140 Then
                                                    ' Over 140 characters: with a profile in use the
                                                    ' user trims the text in DiminishFreetext; otherwise
                                                    ' it is cut to 140. The value 140 equals the four
                                                    ' 35-character lines written below.
                                                    If oBabelFile.VB_ProfileInUse Then
                                                        iAllowedLength = 140
                                                        sFreetext = DiminishFreetext(sFreetext, iAllowedLength, sMessage)
                                                    Else
                                                        sFreetext = Left(sFreetext, 140)
                                                    End If
                                                End If

                                                'XNET 28.04.2011 - Changed for SEBSCREEN, max 35 char each line
                                                If Len(sFreetext) > 0 Then
                                                    ' The text is written as at most four 35-character
                                                    ' slices: :70: with characters 1–35, then 36–70,
                                                    ' 71–105 and 106–140 without a tag. An 80-character
                                                    ' text gives :70: plus 35 characters, a line of 35
                                                    ' and a final line of 10.
                                                    sLine = ":70:" & Left(sFreetext, 35)
                                                    oFile.WriteLine(sLine)
                                                End If

                                                If Len(sFreetext) > 35 Then
                                                    sLine = Mid(sFreetext, 36, 35)
                                                    oFile.WriteLine(sLine)
                                                End If

                                                If Len(sFreetext) > 70 Then
                                                    sLine = Mid(sFreetext, 71, 35)
                                                    oFile.WriteLine(sLine)
                                                End If
                                                If Len(sFreetext) > 105 Then
                                                    sLine = Mid(sFreetext, 106, 35)
                                                    oFile.WriteLine(sLine)
                                                End If

                                                ' USA-payments in USD must get charges OUR

                                                ' XNET - 01.07.2013
                                                ' New rules for charges, choices in FilesetupOut SEBScreen (before 1st July 2013)
                                                ' ForeignCharges		DomesticCharges
                                                ' 0	BEN				0	BEN
                                                ' 1	SHA				1	SHA
                                                ' 2	OUR				2	OUR

                                                'Post 1 July 2013
                                                ' Need to check ChargeMeDomestic and ChargeMeAbroad on the payment
                                                ' ----------------
                                                ' Null/Null = BEN
                                                ' One of the fields Is 1 = SHA
                                                ' Both fields = 1 = OUR


                                                ' XOKNET 13.07.2011 - allways OUR for USA
                                                If Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "US" And oPayment.MON_InvoiceCurrency = "USD" Then
                                                    ' Characters 5 and 6 of a SWIFT/BIC code are its
                                                    ' country code. A debit bank coded US paying in USD
                                                    ' always gets OUR, whatever the payment's charge
                                                    ' flags say.
                                                    sLine = ":71A:OUR"
                                                    oFile.WriteLine(sLine)
                                                Else
                                                    ' Charge mapping: both ChargeMeDomestic and
                                                    ' ChargeMeAbroad set gives OUR, neither set gives
                                                    ' BEN, and exactly one set gives SHA.
                                                    If oPayment.MON_ChargeMeDomestic = True And oPayment.MON_ChargeMeAbroad = True Then
                                                        sLine = ":71A:OUR"
                                                        oFile.WriteLine(sLine)
                                                    ElseIf oPayment.MON_ChargeMeDomestic = False And oPayment.MON_ChargeMeAbroad = False Then
                                                        sLine = ":71A:BEN"
                                                        oFile.WriteLine(sLine)
                                                    Else
                                                        sLine = ":71A:SHA"
                                                        oFile.WriteLine(sLine)
                                                    End If
                                                End If

                                                ' 72 Bank info, max 6 lines
                                                ' Only the first line has :72: at the beginning
                                                sLine = vbNullString

                                                ' The first :72: line always carries a priority:
                                                ' PRI=X for a US debit bank regardless of the
                                                ' payment; otherwise PRI=X when Priority is set and
                                                ' PRI=N when not. The following :72: content is
                                                ' written as untagged continuation lines.
                                                If Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "US" Then
                                                    sLine = ":72:PRI=X"
                                                Else
                                                    If oPayment.Priority = True Then
                                                        sLine = ":72:PRI=X"
                                                    Else
                                                        sLine = ":72:PRI=N"
                                                    End If
                                                End If
                                                oFile.WriteLine(sLine)
                                                sLine = vbNullString

                                                ' Extra state bank lines are added only for debit
                                                ' banks coded NO or SE, and only from the first
                                                ' invoice. Payments without invoices get nothing
                                                ' more.
                                                If Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "NO" Then
                                                    ' Norwegian version SE/NO/US
                                                    If oPayment.Invoices.Count > 0 Then ' 17.08.2010
                                                        ' The line is built as CBR RK=<code>, then CY= with
                                                        ' the beneficiary country, then CO=NO, with LN= and
                                                        ' the state bank date appended when present. With a
                                                        ' date but no code, the line starts with a space, as
                                                        ' in " LN=…".
                                                        If Len(oPayment.Invoices.Item(1).STATEBANK_Code) > 0 Then
                                                            ' National bankcode
                                                            sLine = sLine & "CBR RK=" & oPayment.Invoices.Item(1).STATEBANK_Code
                                                            ' The CY= part is added only for a beneficiary
                                                            ' country code of exactly two characters; any other
                                                            ' length leaves it out.
                                                            If Len(oPayment.E_CountryCode) = 2 Then
                                                                sLine = sLine & " CY=" & oPayment.E_CountryCode
                                                            End If
                                                            sLine = sLine & " CO=NO"
                                                        End If

                                                        If Len(oPayment.Invoices.Item(1).STATEBANK_DATE) > 0 Then
                                                            sLine = sLine & " LN=" & oPayment.Invoices.Item(1).STATEBANK_DATE
                                                        End If

                                                        ' 02.01.2014
                                                        If Not EmptyString(sLine) Then
                                                            ' The line is written only when something was
                                                            ' gathered, so a payment without state bank code or
                                                            ' date gets no extra line here.
                                                            oFile.WriteLine(sLine)
                                                        End If

                                                        If Not EmptyString(oPayment.Invoices.Item(1).STATEBANK_Text) Then
                                                            ' The state bank text is trimmed, then split at 35
                                                            ' characters into at most two lines. A 50-character
                                                            ' text gives lines of 35 and 15; characters beyond
                                                            ' 70 are not written.
                                                            sLine = Trim(oPayment.Invoices.Item(1).STATEBANK_Text)
                                                            ' 20.01.2014 changed >34 to >35. Often the last char is a blank
                                                            If Len(sLine) > 35 Then
                                                                oFile.WriteLine(Left(sLine, 35))
                                                                oFile.WriteLine(Mid(sLine, 36, 35))
                                                            Else
                                                                oFile.WriteLine(sLine)
                                                            End If

                                                        End If
                                                    End If

                                                ElseIf Mid(oPayment.BANK_I_SWIFTCode, 5, 2) = "SE" Then

                                                    ' Swedish version SE/NO/US
                                                    If oPayment.Invoices.Count > 0 Then ' 17.08.2010
                                                        ' Same layout as the NO branch but ending in CO=SE.
                                                        ' Debit banks in other countries get only the
                                                        ' priority line.
                                                        If Len(oPayment.Invoices.Item(1).STATEBANK_Code) > 0 Then
                                                            ' National bankcode
                                                            sLine = sLine & "CBR RK=" & oPayment.Invoices.Item(1).STATEBANK_Code
                                                            If Len(oPayment.E_CountryCode) = 2 Then
                                                                sLine = sLine & " CY=" & oPayment.E_CountryCode
                                                            End If
                                                            sLine = sLine & " CO=SE"
                                                        End If

                                                        If Len(oPayment.Invoices.Item(1).STATEBANK_DATE) > 0 Then
                                                            sLine = sLine & " LN=" & oPayment.Invoices.Item(1).STATEBANK_DATE
                                                        End If

                                                        ' 02.01.2014
                                                        If Not EmptyString(sLine) Then
                                                            oFile.WriteLine(sLine)
                                                        End If

                                                        If Not EmptyString(oPayment.Invoices.Item(1).STATEBANK_Text) Then
                                                            sLine = Trim(oPayment.Invoices.Item(1).STATEBANK_Text)
                                                            ' 20.01.2014 changed from len>34
                                                            If Len(sLine) > 35 Then
                                                                oFile.WriteLine(Left(sLine, 35))
                                                                oFile.WriteLine(Mid(sLine, 36, 35))
                                                            Else
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If
                                                    End If

                                                End If

                                                ' Totals and the Exported flag change only after
                                                ' every line of the payment has been written, so a
                                                ' payment that fails validation is neither counted
                                                ' nor marked.
                                                nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
                                                nFileNoRecords = nFileNoRecords + 1
                                                oPayment.Exported = True

                                                If bNoRecords = False Then
                                                    ' The trailer template is made once per call with
                                                    ' placeholders for count and sum, which are filled
                                                    ' in after the last BabelFile. For example, it
                                                    ' becomes :Z1:3 and :Z2: with the formatted sum.
                                                    sGroupDate = ":Z1:BB_NoOfRecords" & vbCrLf
                                                    sGroupDate = sGroupDate & ":Z2:BB_FileSumAmount"
                                                    bNoRecords = True
                                                End If

                                            Case "Advice"
                                            Case "SwedishBGC"

                                                ' XNET 23.08.2016
                                                ' Payments with PayCode "601" are written with one record per invoice
                                                ' -----------------------------------------------------------------------------------
                                                If oPayment.PayCode = "601" Then
                                                    ' PayCode 601 writes one record per invoice, each
                                                    ' with the invoice's own amount instead of the
                                                    ' payment's. Every other pay code writes one record
                                                    ' per payment. Both layouts share :10: reference,
                                                    ' :11: date, :13: amount, :14: debit account, :15:
                                                    ' credit bankgiro, :17: name, :25: or :26:
                                                    ' reference/text, and :27: priority.
                                                    For Each oInvoice In oPayment.Invoices

                                                        ' These flags choose which checks and lines apply:
                                                        ' with bx True the :15: bankgiro and PRI=PG/BG lines
                                                        ' are used. The name, address, postal code and city
                                                        ' requirements tied to bx1 or bx2 apply only when
                                                        ' one of those is True.
                                                        bx = True
                                                        bx1 = False
                                                        bx2 = False

                                                        ' The reference joins the invoice's own reference
                                                        ' and then the payment's, trims the result, and
                                                        ' keeps the last 12 characters. INV0001 and PAY12345
                                                        ' give 0001PAY12345. When both are empty, no :10:
                                                        ' line is written.
                                                        If Not EmptyString(oInvoice.REF_Own & oPayment.REF_Own) Then
                                                            sLine = ":10:" & Right(Trim(oInvoice.REF_Own & oPayment.REF_Own), 12)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                        sLine = ":11:" & Mid(oPayment.DATE_Payment, 3)
                                                        oFile.WriteLine(sLine)

                                                        If Not EmptyString(oPayment.MON_InvoiceCurrency) Then
                                                            ' Only SEK and EUR are accepted; any other currency
                                                            ' raises error 1000. An empty currency is written as
                                                            ' SEK in the Else branch.
                                                            If oPayment.MON_InvoiceCurrency = "SEK" Or oPayment.MON_InvoiceCurrency = "EUR" Then
                                                                sLine = ":13:" & oPayment.MON_InvoiceCurrency & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ",")
                                                                oFile.WriteLine(sLine)
                                                            Else
                                                                Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal currency stated on the payment." & vbCrLf & vbCrLf & "Currency: " & oPayment.MON_InvoiceCurrency & vbCrLf & sMessage)

                                                            End If
                                                        Else
                                                            sLine = ":13:SEK" & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ",")
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                        sLine = ":14:" & oPayment.I_Account
                                                        oFile.WriteLine(sLine)

                                                        If bx = True Then
                                                            ' Dashes are removed from the credit account and the
                                                            ' result is stored back on the payment, so 123-4567
                                                            ' becomes 1234567. A value longer than 8 characters
                                                            ' is refused unless IsIBANNumber returns something
                                                            ' other than TristateFalse.
                                                            oPayment.E_Account = Replace(oPayment.E_Account, "-", Nothing)
                                                            If Len(Trim(oPayment.E_Account)) > 8 And IsIBANNumber(oPayment.E_Account, False, True, "") = Scripting.Tristate.TristateFalse Then
                                                                Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal credit bankgiro stated on the payment." & vbCrLf & "Maximum length is 8 digits." & vbCrLf & vbCrLf & "Credit bankgiro: " & oPayment.E_Account & vbCrLf & sMessage)
                                                            Else
                                                                sLine = ":15:" & Trim(oPayment.E_Account)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If
                                                        If bx1 = True Then
                                                            ' The direct-credit variant allows up to 16
                                                            ' characters before refusing, again unless
                                                            ' IsIBANNumber does not return TristateFalse.
                                                            If Len(Trim(oPayment.E_Account)) > 16 And IsIBANNumber(oPayment.E_Account, False, True, "") = Scripting.Tristate.TristateFalse Then
                                                                Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal credit account stated on the payment." & vbCrLf & "Maximum length is 16 digits." & vbCrLf & vbCrLf & "Credit account: " & oPayment.E_Account & vbCrLf & sMessage)
                                                            Else
                                                                sLine = ":16:" & Trim(oPayment.E_Account)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If

                                                        If bx1 = True Or bx2 = True Then
                                                            ' A name is required for the direct-credit and
                                                            ' money-order variants, and the error text states
                                                            ' which of the two failed. For the bankgiro variant
                                                            ' :17: is written only when a name exists.
                                                            If EmptyString(oPayment.E_Name) Then
                                                                sErrorText = "Beneficiary name is required for a XXXXX."
                                                                If bx1 = True Then
                                                                    sErrorText = Replace(sErrorText, "XXXXX", "Direct Credit")
                                                                Else
                                                                    sErrorText = Replace(sErrorText, "XXXXX", "Money Order")
                                                                End If
                                                                Err.Raise(1000, "DoTheExport_SEBScreen", "WriteSEBScreen", sErrorText & vbCrLf & sMessage)
                                                            Else
                                                                sLine = ":17:" & Left(Trim(oPayment.E_Name), 35)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        Else
                                                            bWriteName = False
                                                            If Not EmptyString(oPayment.E_Name) Then
                                                                sLine = ":17:" & Left(Trim(oPayment.E_Name), 35)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If

                                                        If bx1 = True Or bx2 = True Then
                                                            If EmptyString(oPayment.E_Zip) Then
                                                                ' When no postal code is set, the first address line
                                                                ' whose first ten characters, with spaces removed,
                                                                ' start with five characters accepted by vbIsNumeric
                                                                ' supplies it. For 123 45 CITY, the text 12345CIT
                                                                ' yields 12345. Adr2 is tried only when Adr1 fails,
                                                                ' and Adr3 only after that.
                                                                If vbIsNumeric(Left(Replace(Left(oPayment.E_Adr1, 10), " ", Nothing), 5), "0123456789") Then
                                                                    oPayment.E_Zip = Left(Replace(Left(oPayment.E_Adr1, 10), " ", Nothing), 5)
                                                                    If EmptyString(oPayment.E_City) Then
                                                                        ' A space within the first six characters means the
                                                                        ' code spans six positions, so the city starts at
                                                                        ' character 7; otherwise at character 6. For 123 45
                                                                        ' CITY the city keeps a leading space, which Trim
                                                                        ' removes when :21: is written. The address line is
                                                                        ' emptied so it is not repeated as :18:.
                                                                        If InStr(1, Left(oPayment.E_Adr1, 6), " ") > 0 Then  'Space either in pos 5 or 6 (SWEDEN - 12345-CITY ELLER 123 45-CITY)
                                                                            oPayment.E_City = Mid$(oPayment.E_Adr1, 7) 'OK, skip first 6
                                                                        Else
                                                                            oPayment.E_City = Mid$(oPayment.E_Adr1, 6) '?????, error in Norwegian address, but skip first 5 anyway
                                                                        End If
                                                                        oPayment.E_Adr1 = vbNullString
                                                                    End If
                                                                ElseIf vbIsNumeric(Left(Replace(Left(oPayment.E_Adr2, 10), " ", Nothing), 5), "0123456789") Then
                                                                    oPayment.E_Zip = Left(Replace(Left(oPayment.E_Adr2, 10), " ", Nothing), 5)
                                                                    If EmptyString(oPayment.E_City) Then
                                                                        If InStr(1, Left(oPayment.E_Adr2, 6), " ") > 0 Then  'Space either in pos 5 or 6 (SWEDEN - 12345-CITY ELLER 123 45-CITY)
                                                                            oPayment.E_City = Mid$(oPayment.E_Adr2, 7) 'OK, skip first 6
                                                                        Else
                                                                            oPayment.E_City = Mid$(oPayment.E_Adr2, 6) '?????, error in Norwegian address, but skip first 5 anyway
                                                                        End If
                                                                        oPayment.E_Adr2 = vbNullString
                                                                    End If
                                                                ElseIf vbIsNumeric(Left(Replace(Left(oPayment.E_Adr3, 10), " ", Nothing), 5), "0123456789") Then
                                                                    oPayment.E_Zip = Left(Replace(Left(oPayment.E_Adr3, 10), " ", Nothing), 5)
                                                                    If EmptyString(oPayment.E_City) Then
                                                                        If InStr(1, Left(oPayment.E_Adr3, 6), " ") > 0 Then  'Space either in pos 5 or 6 (SWEDEN - 12345-CITY ELLER 123 45-CITY)
                                                                            oPayment.E_City = Mid$(oPayment.E_Adr3, 7) 'OK, skip first 6
                                                                        Else
                                                                            oPayment.E_City = Mid$(oPayment.E_Adr3, 6) '?????, error in Norwegian address, but skip first 5 anyway
                                                                        End If
                                                                        oPayment.E_Adr3 = vbNullString
                                                                    End If

                                                                End If
                                                            End If

                                                            ' The first address line, trimmed and cut to 35
                                                            ' characters, goes to :18:; the second goes to :19:
                                                            ' below under the same rule.
                                                            If Not EmptyString(oPayment.E_Adr1) Then
                                                                sLine = ":18:" & Left(Trim(oPayment.E_Adr1), 35)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If

                                                        If bx1 = True Or bx2 = True Then
                                                            If Not EmptyString(oPayment.E_Adr2) Then
                                                                sLine = ":19:" & Left(Trim(oPayment.E_Adr2), 35)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If

                                                        If bx1 = True Or bx2 = True Then
                                                            ' A postal code is required for the direct-credit
                                                            ' and money-order variants and is cut to 5
                                                            ' characters. For other variants the :20: line
                                                            ' depends on bWriteName.
                                                            If EmptyString(oPayment.E_Zip) Then
                                                                sErrorText = "Beneficiary postal code is required for a XXXXX."
                                                                If bx1 = True Then
                                                                    sErrorText = Replace(sErrorText, "XXXXX", "Direct Credit")
                                                                Else
                                                                    sErrorText = Replace(sErrorText, "XXXXX", "Money Order")
                                                                End If
                                                                Err.Raise(1000, "DoTheExport_SEBScreen", "WriteSEBScreen", sErrorText & vbCrLf & sMessage)
                                                            Else
                                                                sLine = ":20:" & Left(Trim(oPayment.E_Zip), 5)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        Else
                                                            If bWriteName Then
                                                                sLine = ":20:" & Left(Trim(oPayment.E_Zip), 5)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If

                                                        If bx1 = True Or bx2 = True Then
                                                            ' The city is required under the same conditions as
                                                            ' the postal code and is written trimmed but without
                                                            ' a length cut.
                                                            If EmptyString(oPayment.E_City) Then
                                                                sErrorText = "Beneficiary city code is required for a XXXXX."
                                                                If bx1 = True Then
                                                                    sErrorText = Replace(sErrorText, "XXXXX", "Direct Credit")
                                                                Else
                                                                    sErrorText = Replace(sErrorText, "XXXXX", "Money Order")
                                                                End If
                                                                Err.Raise(1000, "DoTheExport_SEBScreen", "WriteSEBScreen", sErrorText & vbCrLf & sMessage)
                                                            Else
                                                                sLine = ":21:" & Trim(oPayment.E_City)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        Else
                                                            If bWriteName Then
                                                                sLine = ":21:" & Trim(oPayment.E_City)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If

                                                        If Not EmptyString(oInvoice.Unique_Id) Then
                                                            ' :25: carries the last 25 characters of the
                                                            ' invoice's unique id. The invoice's own free texts
                                                            ' go to :26: only when that id is empty, so an
                                                            ' invoice never gets both.
                                                            sLine = ":25:" & Right(Trim(oInvoice.Unique_Id), 25)
                                                            oFile.WriteLine(sLine)
                                                        Else
                                                            ' sFreetext is rebuilt from this invoice alone,
                                                            ' replacing the all-invoice text collected earlier;
                                                            ' each piece is again preceded by a space.
                                                            sFreetext = ""
                                                            For Each oFreeText In oInvoice.Freetexts
                                                                sFreetext = sFreetext & " " & Trim(oFreeText.Text)
                                                            Next oFreeText

                                                            ' Same 140-character limit as :70:, since :26: plus
                                                            ' three continuation lines hold 4 × 35 characters.
                                                            If Len(sFreetext) > 140 Then
                                                                If oBabelFile.VB_ProfileInUse Then
                                                                    iAllowedLength = 140
                                                                    sFreetext = DiminishFreetext(sFreetext, iAllowedLength, sMessage)
                                                                Else
                                                                    sFreetext = Left(sFreetext, 140)
                                                                End If
                                                            End If

                                                            If Len(sFreetext) > 0 Then
                                                                ' Each step writes up to 35 characters and removes
                                                                ' them with Mid from position 36. At most four lines
                                                                ' appear: :26: and three untagged ones. A
                                                                ' 50-character text gives :26: with 35 characters
                                                                ' and a line with 15.
                                                                sLine = ":26:" & Left(sFreetext, 35)
                                                                oFile.WriteLine(sLine)

                                                                sFreetext = Mid(sFreetext, 36)
                                                                If Len(sFreetext) > 0 Then
                                                                    sLine = Left(sFreetext, 35)
                                                                    oFile.WriteLine(sLine)

                                                                    sFreetext = Mid(sFreetext, 36)
                                                                    If Len(sFreetext) > 0 Then
                                                                        sLine = Left(sFreetext, 35)
                                                                        oFile.WriteLine(sLine)

                                                                        sFreetext = Mid(sFreetext, 36)
                                                                        If Len(sFreetext) > 0 Then
                                                                            sLine = Left(sFreetext, 35)
                                                                            oFile.WriteLine(sLine)
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If

                                                        If bx = True Then
                                                            ' PayCode 190 selects PRI=PG; every other code, 601
                                                            ' included, selects PRI=BG.
                                                            If oPayment.PayCode = "190" Then
                                                                sLine = ":27:PRI=PG"
                                                            Else
                                                                sLine = ":27:PRI=BG"
                                                            End If
                                                            oFile.WriteLine(sLine)

                                                        ElseIf bx1 = True Then
                                                            sLine = ":27:PRI=DIRECT CREDIT"
                                                            oFile.WriteLine(sLine)

                                                        ElseIf bx2 = True Then
                                                            sLine = ":27:PRI=MONEY ORDER"
                                                            oFile.WriteLine(sLine)
                                                        End If

                                                        ' Each invoice counts as one record and adds its own
                                                        ' amount. A 601 payment with three invoices
                                                        ' therefore adds three to nFileNoRecords and the
                                                        ' three invoice amounts to the sum.
                                                        nFileSumAmount = nFileSumAmount + oInvoice.MON_InvoiceAmount
                                                        nFileNoRecords = nFileNoRecords + 1
                                                        oPayment.Exported = True

                                                        If bNoRecords = False Then
                                                            sGroupDate = ":Z1:BB_NoOfRecords" & vbCrLf
                                                            sGroupDate = sGroupDate & ":Z2:BB_FileSumAmount"
                                                            bNoRecords = True
                                                        End If
                                                    Next oInvoice
                                                Else

                                                    ' XNET 23.08.2016 Old code
                                                    ' ------------------------

                                                    bx = True
                                                    bx1 = False
                                                    bx2 = False


                                                    ' Single-record layout: :10: takes the last 12
                                                    ' characters of the payment's own reference alone
                                                    ' and is omitted when that reference is empty.
                                                    If EmptyString(oPayment.REF_Own) = False Then
                                                        sLine = ":10:" & Right(Trim(oPayment.REF_Own), 12)
                                                        oFile.WriteLine(sLine)
                                                    End If
                                                    sLine = ":11:" & Mid(oPayment.DATE_Payment, 3)
                                                    oFile.WriteLine(sLine)

                                                    If EmptyString(oPayment.MON_InvoiceCurrency) = False Then
                                                        If oPayment.MON_InvoiceCurrency = "SEK" Or oPayment.MON_InvoiceCurrency = "EUR" Then
                                                            ' The payment's total amount is used here, unlike
                                                            ' the per-invoice amounts in the 601 layout.
                                                            sLine = ":13:" & oPayment.MON_InvoiceCurrency & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",")
                                                            oFile.WriteLine(sLine)
                                                        Else
                                                            Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal currency stated on the payment." & vbCrLf & vbCrLf & "Currency: " & oPayment.MON_InvoiceCurrency & vbCrLf & sMessage)
                                                        End If
                                                    Else
                                                        sLine = ":13:SEK" & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",")
                                                        oFile.WriteLine(sLine)
                                                    End If

                                                    sLine = ":14:" & oPayment.I_Account
                                                    oFile.WriteLine(sLine)

                                                    If bx = True Then
                                                        ' Same dash removal and 8-character bankgiro rule as
                                                        ' in the 601 layout, applied once per payment.
                                                        oPayment.E_Account = Replace(oPayment.E_Account, "-", Nothing)
                                                        If Len(Trim(oPayment.E_Account)) > 8 And IsIBANNumber(oPayment.E_Account, False, True, "") = Scripting.Tristate.TristateFalse Then
                                                            Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal credit bankgiro stated on the payment." & vbCrLf & "Maximum length is 8 digits." & vbCrLf & vbCrLf & "Credit bankgiro: " & oPayment.E_Account & vbCrLf & sMessage)
                                                        Else
                                                            sLine = ":15:" & Trim(oPayment.E_Account)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    End If
                                                    If bx1 = True Then
                                                        If Len(Trim(oPayment.E_Account)) > 16 And IsIBANNumber(oPayment.E_Account, False, True, "") = Scripting.Tristate.TristateFalse Then
                                                            Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal credit account stated on the payment." & vbCrLf & "Maximum length is 16 digits." & vbCrLf & vbCrLf & "Credit account: " & oPayment.E_Account & vbCrLf & sMessage)
                                                        Else
                                                            sLine = ":16:" & Trim(oPayment.E_Account)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    End If

                                                    If bx1 = True Or bx2 = True Then
                                                        If EmptyString(oPayment.E_Name) Then
                                                            sErrorText = "Beneficiary name is required for a XXXXX."
                                                            If bx1 = True Then
                                                                sErrorText = Replace(sErrorText, "XXXXX", "Direct Credit")
                                                            Else
                                                                sErrorText = Replace(sErrorText, "XXXXX", "Money Order")
                                                            End If
                                                            Err.Raise(1000, "DoTheExport_SEBScreen", "WriteSEBScreen", sErrorText & vbCrLf & sMessage)
                                                        Else
                                                            sLine = ":17:" & Left(Trim(oPayment.E_Name), 35)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    Else
                                                        bWriteName = False
                                                        If EmptyString(oPayment.E_Name) = False Then
                                                            sLine = ":17:" & Left(Trim(oPayment.E_Name), 35)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    End If

                                                    If bx1 = True Or bx2 = True Then
                                                        If EmptyString(oPayment.E_Zip) Then
                                                            ' Same postal code and city extraction as in the 601
                                                            ' layout, tried on Adr1, then Adr2, then Adr3.
                                                            If vbIsNumeric(Left(Replace(Left(oPayment.E_Adr1, 10), " ", Nothing), 5), "0123456789") Then
                                                                oPayment.E_Zip = Left(Replace(Left(oPayment.E_Adr1, 10), " ", Nothing), 5)
                                                                If EmptyString(oPayment.E_City) Then
                                                                    If InStr(1, Left(oPayment.E_Adr1, 6), " ") > 0 Then  'Space either in pos 5 or 6 (SWEDEN - 12345-CITY ELLER 123 45-CITY)
                                                                        oPayment.E_City = Mid$(oPayment.E_Adr1, 7) 'OK, skip first 6
                                                                    Else
                                                                        oPayment.E_City = Mid$(oPayment.E_Adr1, 6) '?????, error in Norwegian address, but skip first 5 anyway
                                                                    End If
                                                                    oPayment.E_Adr1 = vbNullString
                                                                End If
                                                            ElseIf vbIsNumeric(Left(Replace(Left(oPayment.E_Adr2, 10), " ", Nothing), 5), "0123456789") Then
                                                                oPayment.E_Zip = Left(Replace(Left(oPayment.E_Adr2, 10), " ", Nothing), 5)
                                                                If EmptyString(oPayment.E_City) Then
                                                                    If InStr(1, Left(oPayment.E_Adr2, 6), " ") > 0 Then  'Space either in pos 5 or 6 (SWEDEN - 12345-CITY ELLER 123 45-CITY)
                                                                        oPayment.E_City = Mid$(oPayment.E_Adr2, 7) 'OK, skip first 6
                                                                    Else
                                                                        oPayment.E_City = Mid$(oPayment.E_Adr2, 6) '?????, error in Norwegian address, but skip first 5 anyway
                                                                    End If
                                                                    oPayment.E_Adr2 = vbNullString
                                                                End If
                                                            ElseIf vbIsNumeric(Left(Replace(Left(oPayment.E_Adr3, 10), " ", Nothing), 5), "0123456789") Then
                                                                oPayment.E_Zip = Left(Replace(Left(oPayment.E_Adr3, 10), " ", Nothing), 5)
                                                                If EmptyString(oPayment.E_City) Then
                                                                    If InStr(1, Left(oPayment.E_Adr3, 6), " ") > 0 Then  'Space either in pos 5 or 6 (SWEDEN - 12345-CITY ELLER 123 45-CITY)
                                                                        oPayment.E_City = Mid$(oPayment.E_Adr3, 7) 'OK, skip first 6
                                                                    Else
                                                                        oPayment.E_City = Mid$(oPayment.E_Adr3, 6) '?????, error in Norwegian address, but skip first 5 anyway
                                                                    End If
                                                                    oPayment.E_Adr3 = vbNullString
                                                                End If

                                                            End If
                                                        End If

                                                        If Not EmptyString(oPayment.E_Adr1) Then
                                                            sLine = ":18:" & Left(Trim(oPayment.E_Adr1), 35)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    End If

                                                    If bx1 = True Or bx2 = True Then
                                                        If Not EmptyString(oPayment.E_Adr2) Then
                                                            sLine = ":19:" & Left(Trim(oPayment.E_Adr2), 35)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    End If

                                                    If bx1 = True Or bx2 = True Then
                                                        If EmptyString(oPayment.E_Zip) Then
                                                            sErrorText = "Beneficiary postal code is required for a XXXXX."
                                                            If bx1 = True Then
                                                                sErrorText = Replace(sErrorText, "XXXXX", "Direct Credit")
                                                            Else
                                                                sErrorText = Replace(sErrorText, "XXXXX", "Money Order")
                                                            End If
                                                            Err.Raise(1000, "DoTheExport_SEBScreen", "WriteSEBScreen", sErrorText & vbCrLf & sMessage)
                                                        Else
                                                            sLine = ":20:" & Left(Trim(oPayment.E_Zip), 5)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    Else
                                                        If bWriteName Then
                                                            sLine = ":20:" & Left(Trim(oPayment.E_Zip), 5)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    End If

                                                    If bx1 = True Or bx2 = True Then
                                                        If EmptyString(oPayment.E_City) Then
                                                            sErrorText = "Beneficiary city code is required for a XXXXX."
                                                            If bx1 = True Then
                                                                sErrorText = Replace(sErrorText, "XXXXX", "Direct Credit")
                                                            Else
                                                                sErrorText = Replace(sErrorText, "XXXXX", "Money Order")
                                                            End If
                                                            Err.Raise(1000, "DoTheExport_SEBScreen", "WriteSEBScreen", sErrorText & vbCrLf & sMessage)
                                                        Else
                                                            sLine = ":21:" & Trim(oPayment.E_City)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    Else
                                                        If bWriteName Then
                                                            sLine = ":21:" & Trim(oPayment.E_City)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    End If

                                                    'XNET 19.07.2012 - Added check for only one invoice and Uniqe_ID on invoice
                                                    If bx = True Then
                                                        ' :25: is written only for a payment with exactly
                                                        ' one invoice whose unique id is set; with several
                                                        ' invoices no unique id is used.
                                                        If oPayment.Invoices.Count = 1 Then
                                                            If EmptyString(oPayment.Invoices.Item(1).Unique_Id) = False Then
                                                                sLine = ":25:" & Right(Trim(oPayment.Invoices.Item(1).Unique_Id), 25)
                                                                oFile.WriteLine(sLine)
                                                            End If
                                                        End If
                                                    End If

                                                    'XNET 19.07.2012 - Added splitting of FreeText between :26: and following lines (2 - 4)
                                                    If Len(sFreetext) > 140 Then
                                                        ' sFreetext still holds the text collected from all
                                                        ' invoices at the start of this payment, leading
                                                        ' space included, and is limited to 140 characters
                                                        ' here.
                                                        If oBabelFile.VB_ProfileInUse Then
                                                            iAllowedLength = 140
                                                            sFreetext = DiminishFreetext(sFreetext, iAllowedLength, sMessage)
                                                        Else
                                                            sFreetext = Left(sFreetext, 140)
                                                        End If
                                                    End If

                                                    ' Same four-slice split as in the 601 layout: :26:
                                                    ' with the first 35 characters, then up to three
                                                    ' untagged lines of 35.
                                                    If Len(sFreetext) > 0 Then
                                                        sLine = ":26:" & Left(sFreetext, 35)
                                                        oFile.WriteLine(sLine)

                                                        sFreetext = Mid(sFreetext, 36)
                                                        If Len(sFreetext) > 0 Then
                                                            sLine = Left(sFreetext, 35)
                                                            oFile.WriteLine(sLine)

                                                            sFreetext = Mid(sFreetext, 36)
                                                            If Len(sFreetext) > 0 Then
                                                                sLine = Left(sFreetext, 35)
                                                                oFile.WriteLine(sLine)

                                                                sFreetext = Mid(sFreetext, 36)
                                                                If Len(sFreetext) > 0 Then
                                                                    sLine = Left(sFreetext, 35)
                                                                    oFile.WriteLine(sLine)
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                    If bx = True Then
                                                        If oPayment.PayCode = "190" Then
                                                            sLine = ":27:PRI=PG"
                                                        Else
                                                            sLine = ":27:PRI=BG"
                                                        End If
                                                        oFile.WriteLine(sLine)

                                                    ElseIf bx1 = True Then
                                                        sLine = ":27:PRI=DIRECT CREDIT"
                                                        oFile.WriteLine(sLine)

                                                    ElseIf bx2 = True Then
                                                        sLine = ":27:PRI=MONEY ORDER"
                                                        oFile.WriteLine(sLine)
                                                    End If

                                                    ' One record per payment, adding the payment's total
                                                    ' amount.
                                                    nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
                                                    nFileNoRecords = nFileNoRecords + 1
                                                    oPayment.Exported = True

                                                    If bNoRecords = False Then
                                                        sGroupDate = ":Z1:BB_NoOfRecords" & vbCrLf
                                                        sGroupDate = sGroupDate & ":Z2:BB_FileSumAmount"
                                                        bNoRecords = True
                                                    End If
                                                End If

                                            Case "Ueberwissung"
                                                ' Before the first Ueberwissung record of this call,
                                                ' the three-line header is written: :E1:D, :E2: with
                                                ' the debit account's SWIFT address, and :E3:S. The
                                                ' address comes from the account resolved for the
                                                ' first exported payment, and an empty address
                                                ' raises error 1000.
                                                If Not bNorwegianFile Then
                                                    bNoRecords = False
                                                    sLine = ":E1:D"
                                                    oFile.WriteLine(sLine)

                                                    If Len(sSwiftAdress) > 0 Then
                                                        sLine = ":E2:" & sSwiftAdress
                                                    Else
                                                        Err.Raise(1000, "DoTheExport_SEBScreen", "WriteSEBScreen", "No SWIFT-address found for the debit bankaccount." & vbCrLf & "Please enter the SWIFT-address in the Client Setup.")
                                                    End If
                                                    oFile.WriteLine(sLine)

                                                    sLine = ":E3:S"
                                                    oFile.WriteLine(sLine)
                                                    bNorwegianFile = True
                                                End If

                                                ' Both values are cleared for each payment so the
                                                ' bank code check does not inherit the previous
                                                ' payment's result.
                                                bIllegalBankCode = False
                                                sBLZ = Nothing

                                                ' XNET 15.03.2013 - If IBAN, take BLZ and account from the IBAN
                                                If IsIBANNumber(oPayment.E_Account, False, False, sBLZ) <> Scripting.Tristate.TristateFalse Then
                                                    ' A credit account that IsIBANNumber does not reject
                                                    ' as TristateFalse is split by fixed positions.
                                                    ' Characters 5–12 become the eight-character bank
                                                    ' code in BANK_BranchNo, and characters 13 onward
                                                    ' become the account. A 22-character IBAN thus
                                                    ' leaves a 10-character account, and both payment
                                                    ' fields are overwritten.
                                                    oPayment.BANK_BranchNo = Mid(oPayment.E_Account, 5, 8)
                                                    oPayment.E_Account = Mid(oPayment.E_Account, 13)
                                                End If

                                                ' :CA: takes BANK_BranchNo when it is exactly eight
                                                ' digits. Otherwise an eight-digit code is sought in
                                                ' the bank name after every BL and // is removed, so
                                                ' //BL12345678 gives 12345678. Anything else raises
                                                ' error 1000 showing the branch number, or the
                                                ' stripped name when no branch number exists.
                                                If Len(oPayment.BANK_BranchNo) = 8 And vbIsNumeric(oPayment.BANK_BranchNo, "0123456789") Then
                                                    sLine = ":CA:" & oPayment.BANK_BranchNo
                                                Else
                                                    If Left(oPayment.BANK_Name, 4) = "//BL" Or Left(oPayment.BANK_Name, 2) = "BL" Or Left(oPayment.BANK_Name, 2) = "//" Then
                                                        ' Get BLZ from the bankname
                                                        sTempBLZ = Replace(Replace(oPayment.BANK_Name, "BL", ""), "//", "")

                                                        If Len(sTempBLZ) = 8 And vbIsNumeric(sTempBLZ, "0123456789") Then
                                                            sLine = ":CA:" & sTempBLZ
                                                        Else
                                                            bIllegalBankCode = True
                                                        End If
                                                    Else
                                                        bIllegalBankCode = True
                                                    End If
                                                End If
                                                If bIllegalBankCode Then
                                                    If Len(oPayment.BANK_BranchNo) > 0 Then
                                                        sBLZ = oPayment.BANK_BranchNo
                                                    Else
                                                        sBLZ = sTempBLZ
                                                    End If
                                                    Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal or no BLZ (bankcode) stated on the payment." & vbCrLf & vbCrLf & "BLZ: " & sBLZ & vbCrLf & sMessage)
                                                Else
                                                    oFile.WriteLine(sLine)
                                                End If
                                                oPayment.E_Account = Trim(oPayment.E_Account)
                                                ' The trimmed credit account is stored back and must
                                                ' be all digits, 6 to 10 characters long. 12345 (5
                                                ' characters) and 12345678901 (11 characters) are
                                                ' both refused.
                                                If Len(oPayment.E_Account) > 5 And Len(oPayment.E_Account) < 11 And vbIsNumeric(oPayment.E_Account, "0123456789") Then
                                                    sLine = ":CB:" & oPayment.E_Account
                                                    oFile.WriteLine(sLine)
                                                Else
                                                    Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal or no credit account number stated on the payment." & vbCrLf & vbCrLf & "Credit account number: " & oPayment.E_Account & vbCrLf & sMessage)
                                                End If
                                                If EmptyString(oPayment.MON_InvoiceCurrency) = False Then
                                                    ' Only EUR is accepted; an empty currency is written
                                                    ' as EUR in the Else branch.
                                                    If oPayment.MON_InvoiceCurrency = "EUR" Then
                                                        sLine = ":CC:" & oPayment.MON_InvoiceCurrency & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",")
                                                        oFile.WriteLine(sLine)
                                                    Else
                                                        Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal currency stated on the payment." & vbCrLf & vbCrLf & "Currency: " & oPayment.MON_InvoiceCurrency & vbCrLf & sMessage)
                                                    End If
                                                Else
                                                    sLine = ":CC:EUR" & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",")
                                                    oFile.WriteLine(sLine)
                                                End If

                                                If Not EmptyString(sSwiftAdress) Then
                                                    ' :CE: prefers the debit SWIFT address found in the
                                                    ' profile and falls back to the one stamped on the
                                                    ' payment.
                                                    sLine = ":CE:" & sSwiftAdress
                                                Else
                                                    sLine = ":CE:" & oPayment.BANK_I_SWIFTCode
                                                End If
                                                oFile.WriteLine(sLine)
                                                ' The debit account must be shorter than 11
                                                ' characters; the length is measured without
                                                ' trimming.
                                                If Len(oPayment.I_Account) < 11 Then
                                                    sLine = ":CF:" & oPayment.I_Account
                                                    oFile.WriteLine(sLine)
                                                Else
                                                    Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal debit account number stated on the payment." & vbCrLf & vbCrLf & "Debit account number: " & oPayment.I_Account & vbCrLf & sMessage)
                                                End If
                                                If EmptyString(oPayment.E_Name) = False Then
                                                    ' The name is mandatory and cut to its first 27
                                                    ' characters.
                                                    sLine = ":DA:" & Left(oPayment.E_Name, 27)
                                                    oFile.WriteLine(sLine)
                                                Else
                                                    Err.Raise(1000, "DoTheExport_SEBScreen", "No beneficiary name stated on the payment. It's mandatory." & vbCrLf & vbCrLf & sMessage)
                                                End If

                                                ' Text for this type is limited to 104 characters.
                                                If Len(sFreetext) > 104 Then
                                                    ' 104 is four lines of 26. Above that, the user
                                                    ' trims the text in DiminishFreetext when a profile
                                                    ' is in use; otherwise it is cut.
                                                    If oBabelFile.VB_ProfileInUse Then
                                                        iAllowedLength = 104
                                                        sFreetext = DiminishFreetext(sFreetext, iAllowedLength, sMessage)
                                                    Else
                                                        sFreetext = Left(sFreetext, 104)
                                                    End If
                                                End If

                                                If Len(sFreetext) > 0 Then
                                                    ' :DB: carries the text in 26-character slices, each
                                                    ' prefixed by 2: characters 1–26, 27–52, 53–78 and
                                                    ' 79–104. A 60-character text gives :DB:2 plus 26,
                                                    ' then 2 plus 26, then 2 plus 8.
                                                    sLine = ":DB:2" & Left(sFreetext, 26)
                                                    oFile.WriteLine(sLine)
                                                End If

                                                If Len(sFreetext) > 26 Then
                                                    sLine = "2" & Mid(sFreetext, 27, 26)
                                                    oFile.WriteLine(sLine)
                                                End If

                                                If Len(sFreetext) > 52 Then
                                                    sLine = "2" & Mid(sFreetext, 53, 26)
                                                    oFile.WriteLine(sLine)
                                                End If

                                                If Len(sFreetext) > 78 Then
                                                    sLine = "2" & Mid(sFreetext, 79, 26)
                                                    oFile.WriteLine(sLine)
                                                End If

                                                ' The same fixed :DC: value is written for every
                                                ' record; it does not depend on the payment.
                                                sLine = ":DC:51000"
                                                oFile.WriteLine(sLine)

                                                nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
                                                nFileNoRecords = nFileNoRecords + 1
                                                oPayment.Exported = True

                                                If bNoRecords = False Then
                                                    sGroupDate = ":Z1:BB_NoOfRecords" & vbCrLf
                                                    sGroupDate = sGroupDate & ":Z2:BB_FileSumAmount"
                                                    bNoRecords = True
                                                End If

                                            Case "UeberwissungSammler"
                                                ' Do not write out in File
                                            Case "Chips"

                                                ' XNET 03.01.2014
                                                ' New logic for chips/Fed
                                                ' ------------------------
                                                If Not bNorwegianFile Then
                                                    ' Before the first Chips record, writes :E1:D, :E2:
                                                    ' with the debit SWIFT address, and :E3:S followed
                                                    ' by the trimmed debit account. The account must be
                                                    ' 1 to 8 characters, otherwise error 1000. All three
                                                    ' values come from the first Chips payment of this
                                                    ' call.
                                                    bNoRecords = False
                                                    sLine = ":E1:D"
                                                    oFile.WriteLine(sLine)
                                                    If Len(sSwiftAdress) > 0 Then
                                                        sLine = ":E2:" & sSwiftAdress
                                                    Else
                                                        Err.Raise(1000, "DoTheExport_SEBScreen", "WriteSEBScreen", "No SWIFT-address found for the debit bankaccount." & vbCrLf & "Please enter the SWIFT-address in the Client Setup." & vbCrLf & sMessage)
                                                    End If
                                                    oFile.WriteLine(sLine)


                                                    ' XNET 20.08.2018
                                                    ' Coded changed to handle new paycodes for 3rd party (SEB Denmark)
                                                    If EmptyString(oPayment.I_Account) Then
                                                        Err.Raise(1000, "DoTheExport_SEBScreen", "No debit account stated on the payments." & vbCrLf & vbCrLf & sMessage)
                                                    ElseIf Len(Trim(oPayment.I_Account)) > 8 Then
                                                        Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal debit account number stated on the payments." & vbCrLf & vbCrLf & "Debit account number: " & Trim(oPayment.I_Account) & vbCrLf & sMessage)
                                                    Else
                                                        sLine = ":E3:S" & Trim(oPayment.I_Account)
                                                        oFile.WriteLine(sLine)
                                                    End If

                                                    bNorwegianFile = True
                                                End If

                                                ' bx True means the beneficiary bank still needs a
                                                ' name and address; bx1 True means intermediary bank
                                                ' data must follow. A branch number of 1–11
                                                ' characters of type Chips or Fedwire goes to :CA:
                                                ' and settles the bank. Type SWIFT writes the SWIFT
                                                ' code to :CA: and needs intermediary data; any
                                                ' other type leaves bx True.
                                                bx = True
                                                bx1 = False
                                                If Len(oPayment.BANK_BranchNo) > 0 And Len(oPayment.BANK_BranchNo) < 12 Then 'Changed from 10 - 09.10.2017
                                                    If oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Chips Or oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.Fedwire Then
                                                        bx = False
                                                        bx1 = False
                                                        sLine = ":CA:" & oPayment.BANK_BranchNo
                                                        oFile.WriteLine(sLine)
                                                    ElseIf oPayment.BANK_BranchType = valdeNia.BabelFiles.BankBranchType.SWIFT Then
                                                        bx = False
                                                        bx1 = True
                                                        sLine = ":CA:" & oPayment.BANK_SWIFTCode
                                                        oFile.WriteLine(sLine)
                                                    End If
                                                End If

                                                ' The trimmed credit account must be 1 to 15
                                                ' characters; 16 or more, or an empty one, raises
                                                ' error 1000.
                                                If Len(Trim(oPayment.E_Account)) > 0 And Len(Trim(oPayment.E_Account)) < 16 Then
                                                    sLine = ":CB:" & Trim(oPayment.E_Account)
                                                    oFile.WriteLine(sLine)
                                                Else
                                                    Err.Raise(1000, "DoTheExport_SEBScreen", "Illegal or no credit account number stated on the payment." & vbCrLf & vbCrLf & "Credit account number: " & oPayment.E_Account & vbCrLf & sMessage)
                                                End If

                                                ' :CC: holds only the amount, with no currency code
                                                ' in front.
                                                sLine = ":CC:" & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, "", ",")
                                                oFile.WriteLine(sLine)

                                                If bx = True Then
                                                    ' Without a usable bank code, a bank name plus at
                                                    ' least one address line are needed. :CD: gets the
                                                    ' name and :CE: the three address lines joined by
                                                    ' spaces and cut to 35, so A, B and an empty third
                                                    ' give "A B ". This also sets bx1.
                                                    If Not EmptyString(oPayment.BANK_Name) And Not EmptyString(oPayment.BANK_Adr1 & oPayment.BANK_Adr2 & oPayment.BANK_Adr3) Then
                                                        bx1 = True 'We write the name/bank instead !!!
                                                        sLine = ":CD:" & oPayment.BANK_Name
                                                        oFile.WriteLine(sLine)
                                                        sLine = ":CE:" & Left(Trim(oPayment.BANK_Adr1) & " " & Trim(oPayment.BANK_Adr2) & " " & Trim(oPayment.BANK_Adr3), 35)
                                                        oFile.WriteLine(sLine)
                                                    Else
                                                        If Not EmptyString(oPayment.BANK_BranchNo) Then
                                                            ' The error shows the branch number, or the
                                                            ' beneficiary SWIFT code when no branch number
                                                            ' exists, followed by the bank name and address
                                                            ' exactly as stored.
                                                            sErrorText = oPayment.BANK_BranchNo
                                                        Else
                                                            sErrorText = oPayment.BANK_SWIFTCode
                                                        End If
                                                        Err.Raise(1000, "DoTheExport_SEBScreen", "You must either state a credit account bank code " & vbCrLf & " or bankname and address when doing a CHIPS or FED payment." & vbCrLf & vbCrLf & "Credit account bank code: " & sErrorText & "Credit bankname: " & oPayment.BANK_Name & "Credit bankaddress: " & oPayment.BANK_Adr1 & oPayment.BANK_Adr2 & oPayment.BANK_Adr3 & vbCrLf & sMessage)
                                                    End If
                                                End If

                                                ' :GA: carries the full beneficiary name with no
                                                ' length cut; an empty name raises error 1000.
                                                If Not EmptyString(oPayment.E_Name) Then
                                                    sLine = ":GA:" & oPayment.E_Name
                                                    oFile.WriteLine(sLine)
                                                Else
                                                    Err.Raise(1000, "DoTheExport_SEBScreen", "Benficiary's name are not stated on the payment. Name is mandatory" & vbCrLf & vbCrLf & sMessage)
                                                End If

                                                ' 210 is six lines of 35. Longer text is trimmed by
                                                ' the user when a profile is in use, otherwise cut.
                                                If Len(sFreetext) > 210 Then
                                                    If oBabelFile.VB_ProfileInUse Then
                                                        iAllowedLength = 210
                                                        sFreetext = DiminishFreetext(sFreetext, iAllowedLength, sMessage)
                                                    Else
                                                        sFreetext = Left(sFreetext, 210)
                                                    End If
                                                End If

                                                If Len(sFreetext) > 0 Then
                                                    ' Six 35-character slices: :GB: with 1–35, then
                                                    ' 36–70, 71–105 and 106–140 untagged. A second :GB:
                                                    ' tag carries 141–175, and 176–210 follows untagged.
                                                    ' Texts over 140 characters therefore start a new
                                                    ' :GB: group.
                                                    sLine = ":GB:" & Left(sFreetext, 35)
                                                    oFile.WriteLine(sLine)
                                                End If
                                                If Len(sFreetext) > 35 Then
                                                    sLine = Mid(sFreetext, 36, 35)
                                                    oFile.WriteLine(sLine)
                                                End If
                                                If Len(sFreetext) > 70 Then
                                                    sLine = Mid(sFreetext, 71, 35)
                                                    oFile.WriteLine(sLine)
                                                End If
                                                If Len(sFreetext) > 105 Then
                                                    sLine = Mid(sFreetext, 106, 35)
                                                    oFile.WriteLine(sLine)
                                                End If
                                                If Len(sFreetext) > 140 Then
                                                    sLine = ":GB:" & Mid(sFreetext, 141, 35)
                                                    oFile.WriteLine(sLine)
                                                End If
                                                If Len(sFreetext) > 175 Then
                                                    sLine = Mid(sFreetext, 176, 35)
                                                    oFile.WriteLine(sLine)
                                                End If

                                                If bx1 = True Then
                                                    If Not EmptyString(oPayment.BANK_BranchNoCorrBank) Or Not EmptyString(oPayment.BANK_SWIFTCodeCorrBank) Then
                                                        If Not EmptyString(oPayment.BANK_BranchNoCorrBank) Then
                                                            sLine = ":HA:" & Trim(oPayment.BANK_BranchNoCorrBank)
                                                            oFile.WriteLine(sLine)
                                                        Else
                                                            sLine = ":HA:" & Trim(oPayment.BANK_SWIFTCodeCorrBank)
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    ElseIf Not EmptyString(oPayment.BANK_NameAddressCorrBank1) And Not EmptyString(oPayment.BANK_NameAddressCorrBank2 & oPayment.BANK_NameAddressCorrBank3) Then
                                                        sLine = ":HD:" & Trim(oPayment.BANK_NameAddressCorrBank1)
                                                        oFile.WriteLine(sLine)
                                                        sLine = ":HE:" & Left(Trim(oPayment.BANK_NameAddressCorrBank2) & " " & Trim(oPayment.BANK_NameAddressCorrBank3), 35)
                                                        oFile.WriteLine(sLine)
                                                    Else
                                                        Err.Raise(1000, "DoTheExport_SEBScreen", "No bank code are stated on this payment," & vbCrLf & "therefore intermediary bankinformation are mandatory." & vbCrLf & "However no intermediary bankinformation are found." & vbCrLf & vbCrLf & sMessage)
                                                    End If
                                                End If

                                                nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
                                                nFileNoRecords = nFileNoRecords + 1
                                                oPayment.Exported = True

                                                If bNoRecords = False Then
                                                    sGroupDate = ":Z1:BB_NoOfRecords" & vbCrLf
                                                    sGroupDate = sGroupDate & ":Z2:BB_FileSumAmount"
                                                    bNoRecords = True
                                                End If

                                            ' OtherBank payments are written by WriteTelepayFile
                                            ' in WriteSEBScreenFile and never reach this file.
                                            Case "OtherBank"
                                                'Done outside this routine

                                        End Select 'Case paymentype
                                    End If
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile

            ' Fill in nofrecords+sum in the trailer
            If Not EmptyString(sGroupDate) Then
                ' The placeholders in the template are replaced with the final count and the sum
                ' formatted by ConvertFromAmountToString; three records give :Z1:3. The trailer is
                ' written once, after all BabelFiles, and only when at least one record was
                ' written. A call that exports nothing adds no lines to the file.
                If InStr(1, sGroupDate, "BB_NoOfRecords", CompareMethod.Text) > 0 Then
                    sGroupDate = Replace(sGroupDate, "BB_NoOfRecords", LTrim(Str(nFileNoRecords)), 1, -1, CompareMethod.Text)
                End If
                If InStr(1, sGroupDate, "BB_FileSumAmount", CompareMethod.Text) > 0 Then
                    sGroupDate = Replace(sGroupDate, "BB_FileSumAmount", ConvertFromAmountToString(nFileSumAmount, "", ","), 1, -1, CompareMethod.Text)
                End If
                oFile.WriteLine(sGroupDate)
            End If

        Catch ex As Exception

            'XNET 10.04.2012 - Errormessage changed
            Throw New Payment.PaymentException("Function: DoTheExport" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Close the files
            If Not oFile Is Nothing Then
                ' The stream is closed even when an exception is propagating, so lines already
                ' written are flushed to disk.
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only without an exception; failures leave through the PaymentException thrown in
        ' the Catch.
        DoTheExport = True

    End Function
	
    ''' <summary>
    ''' Writes one file with every matching payment of PayType "I" in the :20:…:72: layout, then an
    ''' unconditional :Z1: count and :Z2: sum. Unlike DoTheExport it validates nothing and ignores
    ''' DnBNORTBIPayType. It matches debit accounts on Account only, not ConvertedAccount, and
    ''' formats amounts itself. Payments of other pay types are skipped and not marked Exported.
    ''' </summary>
    Public Function WriteSEBScreen_International(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean


        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim bFileExist As Boolean
        Dim bx As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bExportoBabel As Boolean
        Dim bx_AllExported As Boolean
        Dim sNarrativeValue As String

        Dim oAccount As Account
        Dim oClient As Client
        Dim sSWIFTAddress As String
        Dim sOldAccountNo As String

        Try

            'Open the file;
            oFs = New Scripting.FileSystemObject
            ' Opened for appending and created when missing. This function does no existence
            ' check, so an existing file gets new lines added at its end.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            nFileSumAmount = 0
            nFileNoRecords = 0


            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Same selection rule as the rest of the module: same format, plus same
                        ' debit account and own reference when bMultiFiles is True.
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                            ElseIf oPayment.I_Account = sI_Account Then
                                If oPayment.REF_Own = sOwnRef Then
                                    bExportoBabel = True
                                End If
                            End If
                        End If
                        If bExportoBabel Then Exit For
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch

                If bExportoBabel Then 'Only if payment found

                    For Each oBatch In oBabelFile.Batches
                        'Don't export if the batch is already exported
                        bx_AllExported = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bx_AllExported = True
                                    Exit For
                                ElseIf oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bx_AllExported = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next oPayment

                        If Not bx_AllExported Then
                            bx_AllExported = False
                        Else

                            For Each oPayment In oBatch.Payments
                                bExportoBabel = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportoBabel = True
                                    ElseIf oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If

                                If bExportoBabel = True Then

                                    'BANK_I_SWIFTCode MUST BE STATED
                                    'CODE IS A COPY FROM WriteSEBSCREEN

                                    bx = False
                                    ' The SWIFT address is looked up only when the debit account
                                    ' changes, comparing it with the stored Account of each client
                                    ' account in this format's setup.
                                    If oPayment.I_Account <> sOldAccountNo Then
                                        For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                            For Each oAccount In oClient.Accounts
                                                If oAccount.Account = oPayment.I_Account Then
                                                    sSWIFTAddress = oAccount.SWIFTAddress
                                                    sOldAccountNo = oPayment.I_Account
                                                    bx = True
                                                    Exit For
                                                End If
                                            Next oAccount
                                            If bx = True Then Exit For
                                        Next oClient
                                    End If
                                    ' The debit SWIFT code is stored on the payment before the
                                    ' :50: line that prints it.
                                    oPayment.BANK_I_SWIFTCode = sSWIFTAddress
                                    sNarrativeValue = "" ' Gets the value
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreeText In oInvoice.Freetexts
                                            ' Free texts are joined without any separator, so Rent
                                            ' and May give RentMay.
                                            sNarrativeValue = sNarrativeValue & Trim(oFreeText.Text)
                                        Next oFreeText
                                    Next oInvoice

                                    ' Only PayType "I" (or "i", given the text comparison)
                                    ' produces lines; every other pay type falls into the empty
                                    ' Case Else.
                                    Select Case oPayment.PayType

                                        Case "I"
                                            '20 Reference
                                            ' XOKNET 05.11.2010
                                            'Limited to 12
                                            sLine = ":20:" & Left(oPayment.REF_Own, 12)
                                            ' The first 12 characters of the untrimmed own
                                            ' reference are kept, so leading spaces count toward
                                            ' the 12.
                                            oFile.WriteLine(sLine)

                                            ' 30 Value date DDMMYY
                                            ' Changed to YYMMDD
                                            'Limited to 6
                                            sLine = ":30:" & Mid(oPayment.DATE_Payment, 3)
                                            oFile.WriteLine(sLine)

                                            ' 32B Curr and amount 15 char
                                            'Max 3 for currency code (EUR/NOK/GBP/USD etc.)
                                            'Must have delimiter (decimal, .t. NOT recognized!)
                                            sLine = ":32B:" & oPayment.MON_InvoiceCurrency & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",")
                                            ' The amount is printed as MON_InvoiceAmount / 100
                                            ' with the decimal point turned into a comma. 150000
                                            ' gives EUR1500 and 123456 gives EUR1234,56.
                                            oFile.WriteLine(sLine)

                                            sLine = ":50:" & oPayment.I_Account
                                            ' The slash and SWIFT code are added only when a debit
                                            ' SWIFT code was found.
                                            If Len(oPayment.BANK_I_SWIFTCode) > 0 Then
                                                sLine = sLine & "/" & oPayment.BANK_I_SWIFTCode
                                            End If
                                            oFile.WriteLine(sLine)

                                            '54A: CorrBankSWIFT
                                            '54D: CorrBankName
                                            '          BankAddress(Branch, Street, etc)
                                            If Len(oPayment.BANK_NameAddressCorrBank1) > 0 Then
                                                sLine = ":54A:" & oPayment.BANK_SWIFTCodeCorrBank
                                                oFile.WriteLine(sLine)
                                                sLine = ":54D:" & oPayment.BANK_NameAddressCorrBank1
                                                oFile.WriteLine(sLine)
                                                sLine = Left(oPayment.BANK_NameAddressCorrBank2 & oPayment.BANK_NameAddressCorrBank3 & oPayment.BANK_NameAddressCorrBank4, 35)
                                                oFile.WriteLine(sLine)
                                            End If

                                            ' 57 Creditbank
                                            sLine = ":57A:/" & oPayment.E_Account
                                            ' Always 57A, with no check that a SWIFT code or
                                            ' credit account exists. The branch type and number
                                            ' follow only when a branch number is set.
                                            oFile.WriteLine(sLine)
                                            sLine = oPayment.BANK_SWIFTCode
                                            oFile.WriteLine(sLine)
                                            If Len(oPayment.BANK_BranchNo) > 0 Then
                                                sLine = oPayment.BANK_BranchType & oPayment.BANK_BranchNo
                                                oFile.WriteLine(sLine)
                                            End If

                                            '59:  Beneficiary name and address lines
                                            sLine = ":59:" & oPayment.E_Name
                                            ' Name and up to three non-empty address lines are
                                            ' written as stored, with no length cut.
                                            oFile.WriteLine(sLine)

                                            If Len(oPayment.E_Adr1) > 0 Then
                                                sLine = oPayment.E_Adr1
                                                oFile.WriteLine(sLine)
                                            End If

                                            If Len(oPayment.E_Adr2) > 0 Then
                                                sLine = oPayment.E_Adr2
                                                oFile.WriteLine(sLine)
                                            End If

                                            If Len(oPayment.E_Adr3) > 0 Then
                                                sLine = oPayment.E_Adr3
                                                oFile.WriteLine(sLine)
                                            End If

                                            If Len(sNarrativeValue) > 0 Then
                                                ' Same four 35-character slices as the :70: lines in
                                                ' DoTheExport, but with no 140-character limit, so
                                                ' text past character 140 is not written.
                                                sLine = ":70:" & Left(sNarrativeValue, 35)
                                                oFile.WriteLine(sLine)
                                            End If

                                            If Len(sNarrativeValue) > 35 Then
                                                sLine = Mid(sNarrativeValue, 36, 35)
                                                oFile.WriteLine(sLine)
                                            End If

                                            If Len(sNarrativeValue) > 70 Then
                                                sLine = Mid(sNarrativeValue, 71, 35)
                                                oFile.WriteLine(sLine)
                                            End If
                                            If Len(sNarrativeValue) > 105 Then
                                                sLine = Mid(sNarrativeValue, 106, 35)
                                                oFile.WriteLine(sLine)
                                            End If

                                            ' Same OUR/BEN/SHA mapping as DoTheExport, without the
                                            ' rule that forces OUR for US debit banks paying in
                                            ' USD.
                                            If oPayment.MON_ChargeMeDomestic = True And oPayment.MON_ChargeMeAbroad = True Then
                                                sLine = ":71A:OUR"
                                                oFile.WriteLine(sLine)
                                            ElseIf oPayment.MON_ChargeMeDomestic = False And oPayment.MON_ChargeMeAbroad = False Then
                                                sLine = ":71A:BEN"
                                                oFile.WriteLine(sLine)
                                            Else
                                                sLine = ":71A:SHA"
                                                oFile.WriteLine(sLine)
                                            End If

                                            ' Bank info - Priority
                                            sLine = vbNullString
                                            ' A :72: line appears only for priority payments and
                                            ' then holds PRI=E; other payments get no :72: line at
                                            ' all.
                                            If oPayment.Priority = True Then
                                                sLine = "PRI=E"
                                            End If
                                            If Len(sLine) > 0 Then
                                                sLine = ":72:" & Trim(sLine)
                                                oFile.WriteLine(sLine)
                                            End If

                                            ' Each written payment adds one record and its amount
                                            ' in hundredths to the module totals.
                                            nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
                                            nFileNoRecords = nFileNoRecords + 1
                                            oPayment.Exported = True

                                        Case Else
                                    End Select 'Case paymentype
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile


            ' ---- Z1
            'Write number of records in file
            sLine = ":Z1:" & LTrim(Str(nFileNoRecords))
            ' Written even when no payment matched, giving :Z1:0 and :Z2:0. Two payments of 150000
            ' and 25050 give :Z1:2 and :Z2:1750,5.
            oFile.WriteLine(sLine)

            ' ---- Z2
            'Write total amount in file
            sLine = ":Z2:" & Replace(LTrim(Str(nFileSumAmount / 100)), ".", ",")
            oFile.WriteLine(sLine)

        Catch ex As Exception
            ' Any error, including a failed open, is rethrown as a PaymentException naming this
            ' function and carrying the current payment.
            Throw New Payment.PaymentException("Function: WriteSEBScreen_International" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
        Finally
            ' Close the files
            If Not oFile Is Nothing Then
                ' Closing in Finally keeps the stream from staying open after an exception.
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        WriteSEBScreen_International = True

    End Function
	''' <summary>
	''' Writes one file with every matching payment whose PayType is not "I". Each record opens with
	''' a :BDT: line and carries reference, date, amount, a :33: charge code, debit and credit
	''' accounts, name, optional postal lines, text and an optional :THD: line. It ends with the
	''' same unconditional :Z1:/:Z2: trailer as WriteSEBScreen_International, and no field is
	''' validated.
	''' </summary>
	Public Function WriteSEBScreen_DK(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean


		Dim oFs As Scripting.FileSystemObject
		Dim oFile As Scripting.TextStream
		Dim sLine As String
		Dim bFileExist As Boolean
        Dim bx As Boolean
        Dim oBabelFile As BabelFile
		Dim oBatch As Batch
		Dim oPayment As Payment
		Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bExportoBabel As Boolean
        Dim bx_AllExported As Boolean
        Dim sNarrativeValue As String

        Try

            'Open the file;
            oFs = New Scripting.FileSystemObject
            ' Opened in append mode and created when missing, without any existence check.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            nFileSumAmount = 0
            nFileNoRecords = 0


            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                            ElseIf oPayment.I_Account = sI_Account Then
                                If oPayment.REF_Own = sOwnRef Then
                                    bExportoBabel = True
                                End If
                            End If
                        End If
                        If bExportoBabel Then Exit For
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch

                If bExportoBabel Then 'Only if payment found

                    For Each oBatch In oBabelFile.Batches
                        'Don't export if the batch is already exported
                        bx_AllExported = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bx_AllExported = True
                                    Exit For
                                ElseIf oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bx_AllExported = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next oPayment

                        If Not bx_AllExported Then
                            bx_AllExported = False
                        Else

                            For Each oPayment In oBatch.Payments
                                bExportoBabel = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportoBabel = True
                                    ElseIf oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If

                                If bExportoBabel = True Then
                                    sNarrativeValue = "" ' Gets the value
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreeText In oInvoice.Freetexts
                                            ' Free texts are joined without separators, as in
                                            ' WriteSEBScreen_International.
                                            sNarrativeValue = sNarrativeValue & Trim(oFreeText.Text)
                                        Next oFreeText
                                    Next oInvoice

                                    ' PayType "I" is skipped here; all other pay types, including
                                    ' empty ones, take the Case Else record layout.
                                    Select Case oPayment.PayType

                                        Case "I"

                                        Case Else
                                            '     BDT Debetdetaljer 1 *
                                            sLine = ":BDT:"
                                            ' Every record in this file starts with a bare :BDT:
                                            ' line.
                                            oFile.WriteLine(sLine)

                                            '20 Reference
                                            sLine = ":20:" & Trim(oPayment.REF_Own)
                                            ' The full trimmed own reference is written with no
                                            ' length cut.
                                            oFile.WriteLine(sLine)

                                            ' 30 Value date DDMMYY
                                            ' Changed to YYMMDD
                                            sLine = ":30:" & Mid(oPayment.DATE_Payment, 3)
                                            oFile.WriteLine(sLine)

                                            ' 32B Curr and amount 15 char
                                            sLine = ":32B:" & oPayment.MON_InvoiceCurrency & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",")
                                            oFile.WriteLine(sLine)

                                            '         CH Charges           1 * Betalingen/avs.
                                            If Len(oPayment.E_Account) = 0 Then
                                                ' Charge code rules: 1 when there is no credit
                                                ' account; for PayCode 301 the first two characters
                                                ' of the first invoice's Unique_Id; otherwise 0 for
                                                ' priority and 2 for the rest. Unique_Id 71ABC gives
                                                ' :33:71 here and :THD:ABC further down.
                                                sLine = ":33:1"
                                            ElseIf oPayment.PayCode = "301" Then
                                                ' Followloco
                                                sLine = ":33:" & Left(oPayment.Invoices.Item(1).Unique_Id, 2)
                                            Else
                                                '  XNET - 04.01.2012
                                                '  Pay codes other than 301 (followloco) must have SHA or BEN (not both on one)
                                                '  -----------------------------------
                                                If oPayment.Priority Then
                                                    sLine = ":33:0"
                                                Else
                                                    sLine = ":33:2"
                                                End If
                                            End If
                                            oFile.WriteLine(sLine)

                                            '         DF Debiterkonto      1 O
                                            sLine = ":50:" & oPayment.I_Account
                                            ' The debit account is written without a SWIFT code.
                                            oFile.WriteLine(sLine)

                                            '         DH Beneficention     1 *
                                            If Len(oPayment.E_Account) > 0 Then
                                                ' :57A: holds the credit account directly, with no
                                                ' leading slash, and is left out when there is no
                                                ' credit account.
                                                sLine = ":57A:" & oPayment.E_Account
                                                oFile.WriteLine(sLine)
                                            End If
                                            '      Betalingsdetaljer 2 *
                                            sLine = ":59:" & oPayment.E_Name
                                            oFile.WriteLine(sLine)
                                            ' Without a credit account, four postal lines always
                                            ' follow the name: address 1 and 2 cut to 33, postal
                                            ' code cut to 4, and city cut to 33. Each is replaced
                                            ' by "-" when empty, so the line count stays fixed.
                                            If Len(oPayment.E_Account) = 0 Then
                                                If Len(oPayment.E_Adr1) > 0 Then
                                                    sLine = Left(oPayment.E_Adr1, 33)
                                                Else
                                                    sLine = "-"
                                                End If
                                                oFile.WriteLine(sLine)
                                                If Len(oPayment.E_Adr2) > 0 Then
                                                    sLine = Left(oPayment.E_Adr2, 33)
                                                Else
                                                    sLine = "-"
                                                End If
                                                oFile.WriteLine(sLine)
                                                If Len(oPayment.E_Zip) > 0 Then
                                                    sLine = Left(oPayment.E_Zip, 4)
                                                Else
                                                    sLine = "-"
                                                End If
                                                oFile.WriteLine(sLine)
                                                If Len(oPayment.E_City) > 0 Then
                                                    sLine = Left(oPayment.E_City, 33)
                                                Else
                                                    sLine = "-"
                                                End If
                                                oFile.WriteLine(sLine)
                                            End If

                                            '         70 Modtageroplysning 1
                                            If Len(sNarrativeValue) > 0 Then
                                                ' Same four 35-character text slices as the other
                                                ' writers; text past character 140 is not written.
                                                sLine = ":70:" & Left(sNarrativeValue, 35)
                                                oFile.WriteLine(sLine)
                                            End If
                                            If Len(sNarrativeValue) > 35 Then
                                                sLine = Mid(sNarrativeValue, 36, 35)
                                                oFile.WriteLine(sLine)
                                            End If
                                            If Len(sNarrativeValue) > 70 Then
                                                sLine = Mid(sNarrativeValue, 71, 35)
                                                oFile.WriteLine(sLine)
                                            End If
                                            If Len(sNarrativeValue) > 105 Then
                                                sLine = Mid(sNarrativeValue, 106, 35)
                                                oFile.WriteLine(sLine)
                                            End If

                                            '        THD  Datooplysning
                                            If oPayment.PayCode = "301" Then
                                                ' For PayCode 301, :THD: carries the first invoice's
                                                ' Unique_Id from its third character on, the part
                                                ' not used in :33:.
                                                sLine = ":THD:" & Mid(oPayment.Invoices.Item(1).Unique_Id, 3)
                                                oFile.WriteLine(sLine)
                                            End If


                                            ' One record per written payment.
                                            nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
                                            nFileNoRecords = nFileNoRecords + 1
                                            oPayment.Exported = True

                                    End Select 'Case paymentype
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile


            ' ---- Z1
            'Write number of records in file
            sLine = ":Z1:" & LTrim(Str(nFileNoRecords))
            ' The trailer is written even when no payment matched, giving :Z1:0 and :Z2:0.
            oFile.WriteLine(sLine)

            ' ---- Z2
            'Write total amount in file, decimal separator is ','.
            sLine = ":Z2:" & Replace(LTrim(Str(nFileSumAmount / 100)), ".", ",")
            ' The sum in hundredths is divided by 100 and printed with a comma, so 250075 gives
            ' 2500,75.
            oFile.WriteLine(sLine)

        Catch ex As Exception
            Throw New Payment.PaymentException("Function: WriteSEBScreen_DK" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
         Finally
            ' Close the files
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        ' Reached only without an exception.
        WriteSEBScreen_DK = True

    End Function
    ''' <summary>
    ''' Writes one file of German transfers: the :E1:/:E2:/:E3: header first, then a :CA:…:DC:
    ''' record for every matching payment, then :Z1:/:Z2:. The header is written before any payment
    ''' is examined, so a call with nothing to export still produces a header and a zero trailer. No
    ''' field is validated and PayType is not consulted.
    ''' </summary>
    Public Function WriteSEBScreen_Germany(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sOwnRef As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sLine As String
        Dim bFileExist As Boolean
        Dim bx As Boolean
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bExportoBabel As Boolean
        Dim bx_AllExported As Boolean
        Dim sNarrativeValue As String

        Dim oAccount As Account
        Dim oClient As Client
        Dim sSWIFTAddress As String
        Dim sOldAccountNo As String

        'Open the file;
        Try
            oFs = New Scripting.FileSystemObject
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True, Scripting.Tristate.TristateFalse)
            nFileSumAmount = 0
            nFileNoRecords = 0

            ' Changed 30.04.2010
            sLine = ":E1:D"
            ' The header's first line is written unconditionally, before the SWIFT search below.
            oFile.WriteLine(sLine)

            ' Walks the clients and accounts of the first BabelFile's profile, assigning each
            ' account's SWIFT address in turn. It stops at the first whose first eight characters
            ' are ESSEDEFF. If none qualifies, sSWIFTAddress ends as the last account's value and
            ' the fixed ESSEDEFFXXX goes into :E2: instead.
            For Each oClient In oBabelFiles(1).VB_Profile.FileSetups(iFormat_ID).Clients
                For Each oAccount In oClient.Accounts

                    sSWIFTAddress = oAccount.SWIFTAddress
                    If Len(sSWIFTAddress) > 0 And Left(sSWIFTAddress, 8) = "ESSEDEFF" Then

                        Exit For
                    End If
                Next oAccount

                If Left(sSWIFTAddress, 8) = "ESSEDEFF" Then
                    Exit For
                End If
            Next oClient

            If Left(sSWIFTAddress, 8) = "ESSEDEFF" Then
                sLine = ":E2:" & sSWIFTAddress
            Else
                sLine = ":E2:ESSEDEFFXXX" ' Find SWIFT from accountstable. If not set, use Frankfurt?
            End If
            oFile.WriteLine(sLine)

            sLine = ":E3:S"
            oFile.WriteLine(sLine)

            For Each oBabelFile In oBabelFiles
                bExportoBabel = False
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                            If Not bMultiFiles Then
                                bExportoBabel = True
                            ElseIf oPayment.I_Account = sI_Account Then
                                If oPayment.REF_Own = sOwnRef Then
                                    bExportoBabel = True
                                End If
                            End If
                        End If
                        If bExportoBabel Then Exit For
                    Next oPayment
                    If bExportoBabel Then Exit For
                Next oBatch

                If bExportoBabel Then 'Only if payment found

                    For Each oBatch In oBabelFile.Batches
                        'Don't export if the batch is already exported
                        bx_AllExported = False
                        For Each oPayment In oBatch.Payments
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bx_AllExported = True
                                    Exit For
                                ElseIf oPayment.I_Account = sI_Account Then
                                    If oPayment.REF_Own = sOwnRef Then
                                        bx_AllExported = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next oPayment

                        If Not bx_AllExported Then
                            bx_AllExported = False
                        Else

                            For Each oPayment In oBatch.Payments
                                bExportoBabel = False
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportoBabel = True
                                    ElseIf oPayment.I_Account = sI_Account Then
                                        If oPayment.REF_Own = sOwnRef Then
                                            bExportoBabel = True
                                        End If
                                    End If
                                End If

                                If bExportoBabel = True Then

                                    'BANK_I_SWIFTCode MUST BE STATED
                                    'CODE IS A COPY FROM WriteSEBSCREEN

                                    ' New code added 30.04.2010
                                    ' Used for import from Norwegian NOVA-file
                                    '---------------------------------------------
                                    bx = False

                                    ' New code 16.07.2010 to handel import from SWIFT MT103
                                    If oPayment.I_Account <> sOldAccountNo Then
                                        ' Looked up again per debit account, this time by exact
                                        ' Account match; this overwrites the value used for the
                                        ' header.
                                        For Each oClient In oBatch.VB_Profile.FileSetups(iFormat_ID).Clients
                                            For Each oAccount In oClient.Accounts
                                                If oAccount.Account = oPayment.I_Account Then
                                                    sSWIFTAddress = oAccount.SWIFTAddress
                                                    sOldAccountNo = oPayment.I_Account
                                                    bx = True
                                                    Exit For
                                                End If
                                            Next oAccount
                                            If bx = True Then Exit For
                                        Next oClient
                                    End If
                                    'End of new code 16.07.2010
                                    'End of new code 30.04.2010

                                    oPayment.BANK_I_SWIFTCode = sSWIFTAddress
                                    sNarrativeValue = "" ' Gets the value
                                    For Each oInvoice In oPayment.Invoices
                                        For Each oFreeText In oInvoice.Freetexts
                                            ' Free texts are joined without separators before
                                            ' being cut into 27-character lines.
                                            sNarrativeValue = sNarrativeValue & Trim(oFreeText.Text)
                                        Next oFreeText
                                    Next oInvoice

                                    ' Normally this information will be given in the import file,
                                    ' and can be picked from there
                                    If Len(oPayment.BANK_BranchNo) > 0 Then
                                        ' :CA: uses any non-empty branch number as it stands.
                                        ' Otherwise every BL and // is stripped from the bank
                                        ' name, so //BL12345678 gives 12345678. When neither
                                        ' applies, the literal text Unknown BLZ is written.
                                        sLine = ":CA:" & oPayment.BANK_BranchNo
                                    Else
                                        If Left(oPayment.BANK_Name, 4) = "//BL" Or Left(oPayment.BANK_Name, 2) = "BL" Or Left(oPayment.BANK_Name, 2) = "//" Then
                                            sLine = ":CA:" & Replace(Replace(oPayment.BANK_Name, "BL", ""), "//", "")
                                        Else
                                            sLine = ":CA:Unknown BLZ"
                                        End If
                                    End If
                                    oFile.WriteLine(sLine)

                                    ' Credit account, currency with amount, debit SWIFT code,
                                    ' debit account and name follow, all as stored and without
                                    ' length checks.
                                    sLine = ":CB:" & Trim(oPayment.E_Account)
                                    oFile.WriteLine(sLine)

                                    ' Amount printed as MON_InvoiceAmount / 100 with a comma,
                                    ' directly after the currency code, so EUR and 150050 give
                                    ' EUR1500,5.
                                    sLine = ":CC:" & oPayment.MON_InvoiceCurrency & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",")
                                    oFile.WriteLine(sLine)

                                    sLine = ":CE:" & oPayment.BANK_I_SWIFTCode
                                    oFile.WriteLine(sLine)

                                    sLine = ":CF:" & oPayment.I_Account
                                    oFile.WriteLine(sLine)

                                    sLine = ":DA:" & oPayment.E_Name
                                    oFile.WriteLine(sLine)

                                    If Len(sNarrativeValue) > 0 Then
                                        ' Text lines each start with 2 and carry 27 characters:
                                        ' 1–27, 28–54, 55–81 and 82–108. Text beyond 108 is not
                                        ' written, and no shortening dialog is offered here.
                                        sLine = ":DB:2" & Left(sNarrativeValue, 27)
                                        oFile.WriteLine(sLine)
                                    End If

                                    If Len(sNarrativeValue) > 27 Then
                                        sLine = "2" & Mid(sNarrativeValue, 28, 27)
                                        oFile.WriteLine(sLine)
                                    End If

                                    If Len(sNarrativeValue) > 54 Then
                                        sLine = "2" & Mid(sNarrativeValue, 55, 27)
                                        oFile.WriteLine(sLine)
                                    End If

                                    If Len(sNarrativeValue) > 81 Then
                                        sLine = "2" & Mid(sNarrativeValue, 82, 27)
                                        oFile.WriteLine(sLine)
                                    End If

                                    ' The same fixed :DC: value closes every record, as in
                                    ' DoTheExport's Ueberwissung layout.
                                    sLine = ":DC:51000"
                                    oFile.WriteLine(sLine)

                                    nFileSumAmount = nFileSumAmount + oPayment.MON_InvoiceAmount
                                    nFileNoRecords = nFileNoRecords + 1
                                    oPayment.Exported = True

                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabelFile


            ' ---- Z1
            'Write number of records in file
            sLine = ":Z1:" & LTrim(Str(nFileNoRecords))
            ' Trailer with count and sum, written even when no payment matched.
            oFile.WriteLine(sLine)

            ' ---- Z2
            'Write total amount in file
            sLine = ":Z2:" & Replace(LTrim(Str(nFileSumAmount / 100)), ".", ",")
            oFile.WriteLine(sLine)
        Catch ex As Exception
            Throw New Payment.PaymentException("Function: WriteSEBScreen_Germany" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)
         Finally
            ' Close the files
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        WriteSEBScreen_Germany = True

    End Function
	''' <summary>
	''' Classifies one payment from the debit SWIFT code already stored on it, setting
	''' DnBNORTBIPayType and the matching module flag; the first rule that applies wins. A code not
	''' starting with ESSE becomes OtherBank. A payment IsPaymentDomestic rejects becomes
	''' International. Otherwise the country in characters 5–6 picks SwedishBGC (SE), Ueberwissung
	''' (DE) or Chips (US). Any other country gets no category.
	''' </summary>
	Private Function AddSEBScreenPaymentTypeToThePayment(ByRef oPayment As Payment) As Boolean
		' Country codes used in the debit bank's SWIFT code:
		' SE = SWEDEN
		' NO = NORWAY
		' FI = FINLAND
		' GB/BR= Britain/UK
		' US = USA
		' DK = Denmark
		' DE = Germany
		' FR = France
		' ES = Spain

		oPayment.PayTypeSetInImport = False
		' Checked before the domestic test, so a foreign bank's payment is always OtherBank even
		' if it is domestic. The comparison ignores case because of Option Compare Text.
		If Left(oPayment.BANK_I_SWIFTCode, 4) <> "ESSE" Then
			bAccountInOtherBankExists = True
			oPayment.DnBNORTBIPayType = "OtherBank"
			' The fixed client number set here is the same one WriteSEBScreenFile passes to
			' WriteTelepayFile for the OtherBank file.
			oPayment.VB_ClientNo = "9999999"
			Exit Function
		End If

        ' IsPaymentDomestic gets the payment and its debit SWIFT code. Any payment it does not
        ' report as domestic goes to the International file, whatever the debit bank's country.
        If Not IsPaymentDomestic(oPayment, oPayment.BANK_I_SWIFTCode, True, True, False, "") Then
            bInternationalPaymentsExists = True
            oPayment.DnBNORTBIPayType = "International"
            Exit Function
        End If

        ' Characters 5–6 of the debit SWIFT code give the debit bank's country; only SE, DE and US
        ' lead to a file here.
        Select Case Mid(oPayment.BANK_I_SWIFTCode, 5, 2)

            Case "SE"
                bSwedishBGCPaymentsExists = True
                oPayment.DnBNORTBIPayType = "SwedishBGC"

            Case "DE"
                bUeberwissungExists = True
                oPayment.DnBNORTBIPayType = "Ueberwissung"
            Case "US"
                bChipsAndFedsExists = True
                oPayment.DnBNORTBIPayType = "Chips"
            Case Else
        End Select

    End Function
    ''' <summary>
    ''' Shows a modal dialog for trimming sFreetext to iAllowedLength characters and returns the
    ''' edited text. On cancel it returns the original text unchanged, which can still exceed the
    ''' limit. Callers then write only their fixed number of slices, so the excess is not written.
    ''' sPaymentInfoToBeShown, usually sMessage, identifies the payment in the dialog.
    ''' </summary>
    Public Function DiminishFreetext(ByRef sFreetext As String, ByRef iAllowedLength As Short, Optional ByRef sPaymentInfoToBeShown As String = "") As String
        Dim myForm As New frmDiminishFreetext

        FormvbStyle(myForm, "", 0, 110)
        myForm.Text = LRSCommon(64045, Nothing, Nothing, Nothing)
        myForm.lblTextWithinLimit.Text = LRSCommon(64046, Nothing, Nothing, Nothing)
        myForm.lblTextOutsideLimit.Text = LRSCommon(64047, Nothing, Nothing, Nothing)
        ' The explanation text receives the limit as its parameter, trimmed because Str puts a
        ' leading space before positive numbers.
        myForm.lblExplaination.Text = LRSCommon(64049, Trim(Str(iAllowedLength)), Nothing, Nothing)
        ' MaxLength keeps the user from typing past the limit in the box whose text is returned.
        myForm.txtTextWithinLimit.MaxLength = iAllowedLength
        ' The text is split at the limit: with 140 allowed, a 150-character text puts characters
        ' 1–140 in the editable box and 141–150 in the other box.
        myForm.txtTextWithinLimit.Text = Left(sFreetext, iAllowedLength)
        myForm.txtTextOutsideLimit.Text = Mid(sFreetext, iAllowedLength + 1)
        myForm.lblPaymentInfo.Text = LRSCommon(64048, Nothing, Nothing, Nothing) & vbCrLf & sPaymentInfoToBeShown
        myForm.ShowDialog()

        ' Read before Dispose below, because the returned text comes from the form's text box.
        If Not myForm.bCancelled Then
            DiminishFreetext = myForm.txtTextWithinLimit.Text
        Else
            DiminishFreetext = sFreetext
        End If
        ' The form is disposed on both paths, after the result has been taken from it.
        myForm.Dispose()
    End Function
End Module
