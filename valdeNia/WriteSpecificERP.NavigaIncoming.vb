' Appends tab-separated incoming-payment lines to a text file, with one line for each qualifying
' invoice. Each payment qualifies if it is not yet exported and its format ID matches; in
' multi-file mode its own account must also match. Payments are then split by OCR pay code
' according to bKIDOnly. Walking the nested collections, the code finds the first account in the
' profile's file setups that matches the payment's own account, and it writes that account's GL
' result account into every line. Each written payment is flagged Exported so later calls skip it.
' If no line was written and this call created the file, the file is removed. Option Compare Text
' makes every string "=" and "<>" here case-insensitive, including the "NAVIGA" and
' "SOLVETRO_INNBETALINGER" checks.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports Scripting
Partial Module WriteSpecificERP

    ''' <summary>
    ''' Returns True when the loops finish, and otherwise wraps any error in a PaymentException.
    ''' sClientNo and sOwnRef are not read. bMultiFiles adds the account test against sI_Account to
    ''' the payment filter. bKIDOnly True keeps only OCR payments, and False keeps only non-OCR
    ''' payments.
    ''' </summary>
    Function Write_NavigaIncoming(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String, ByVal sSpecial As String, ByVal sClientNo As String, ByVal bKIDOnly As Boolean) As Boolean
        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim oInvoice As Invoice
        Dim oFreeText As Freetext
        Dim bExportoBabel As Boolean
        Dim bExportBatch As Boolean
        Dim bExportPayment As Boolean
        Dim sLine As String
        Dim nSum As Double
        Dim nVat As Double
        Dim sMessage As String

        Dim sTempMessage As String
        Dim sNewMessage As String
        Dim sOldResultAccount As String
        Dim bAccountFound As Boolean
        Dim iSequence As Integer
        Dim oFileSetup As valdeNia.FileSetup
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim sOldI_Account As String
        Dim iCounter As Integer
        Dim bFileExisted As Boolean

        Try
            '09.01.2020 - This function is totally changed
            oFs = New Scripting.FileSystemObject
            ' Checked before opening, because OpenTextFile with create set to True makes the file
            ' exist; the deletion at the end depends on knowing whether this call created it.
            bFileExisted = System.IO.File.Exists(sFilenameOut)
            ' ForAppending adds to any existing content, so repeated calls against one file
            ' accumulate lines.
            oFile = oFs.OpenTextFile(sFilenameOut, IOMode.ForAppending, True)

            sLine = ""
            sOldResultAccount = ""
            sOldI_Account = ""
            iCounter = 0

            ' sLine is still empty here, so every call begins by appending a blank line to the
            ' file.
            oFile.WriteLine(sLine)

            ' Qualification is tested three times: once per BabelFile, once per batch, once per
            ' payment. The outer passes only decide whether to descend. The bKIDOnly filter is
            ' applied at payment level alone, so a batch can be entered yet write nothing.
            For Each oBabel In oBabelFiles
                bExportoBabel = False

                ' Mark file for export
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        ' A payment qualifies when it is not exported and its VB_FilenameOut_ID
                        ' equals iFormat_ID. In multi-file mode, its I_Account must also equal
                        ' sI_Account.
                        If Not oPayment.Exported Then
                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                If Not bMultiFiles Then
                                    bExportoBabel = True
                                Else
                                    If oPayment.I_Account = sI_Account Then
                                        bExportoBabel = True
                                    End If
                                End If
                            End If

                            ' The first qualifying payment is enough to select the BabelFile, so
                            ' the scan stops there.
                            If bExportoBabel Then
                                Exit For
                            End If

                        End If
                    Next oPayment
                    If bExportoBabel Then
                        Exit For
                    End If
                Next

                If bExportoBabel Then
                    For Each oBatch In oBabel.Batches
                        bExportBatch = False

                        ' Mark file for export
                        For Each oPayment In oBatch.Payments
                            If Not oPayment.Exported Then
                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                    If Not bMultiFiles Then
                                        bExportBatch = True
                                    Else
                                        If oPayment.I_Account = sI_Account Then
                                            bExportBatch = True
                                        End If
                                    End If
                                End If

                                If bExportBatch Then
                                    Exit For
                                End If
                            End If
                        Next oPayment
                        ' Only batches holding at least one qualifying payment are walked payment
                        ' by payment.
                        If bExportBatch Then
                            For Each oPayment In oBatch.Payments
                                bExportPayment = False
                                If Not oPayment.Exported Then
                                    If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                        If Not bMultiFiles Then
                                            bExportPayment = True
                                        Else
                                            If oPayment.I_Account = sI_Account Then
                                                bExportPayment = True
                                            End If
                                        End If
                                    End If
                                End If

                                ' Together with the next test, this splits the output by pay code:
                                ' OCR payments go out only when bKIDOnly is True, and all others
                                ' only when it is False.
                                If bKIDOnly = True And IsOCR(oPayment.PayCode) = False Then
                                    bExportPayment = False
                                End If
                                If bKIDOnly = False And IsOCR(oPayment.PayCode) Then
                                    bExportPayment = False
                                End If

                                If bExportPayment Then
                                    'LINE 1 - Hele linja
                                    sLine = vbTab

                                    ' The result account is looked up again only when the
                                    ' payment's account differs from the last one found. If no
                                    ' account matches, sOldResultAccount is left empty
                                    ' and the lookup repeats for the next payment.
                                    If Not oPayment.I_Account = sOldI_Account Then
                                        ' The lookup below runs only when VB_ProfileInUse is set.
                                        ' Otherwise the result account stays empty and
                                        ' sOldI_Account keeps its old value.
                                        sOldResultAccount = ""
                                        'Find new mapping
                                        ' Find ClientNo if ProfileInUse
                                        If oPayment.VB_ProfileInUse Then

                                            sI_Account = oPayment.I_Account
                                            bAccountFound = False

                                            ' The search runs through every file setup, client and
                                            ' account. The first account whose number equals the
                                            ' payment's I_Account wins, and the three Exit For
                                            ' steps stop it there.
                                            For Each oFileSetup In oBabel.VB_Profile.FileSetups
                                                For Each oClient In oFileSetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If sI_Account = oaccount.Account Then
                                                            sOldResultAccount = Trim$(oaccount.GLResultsAccount)
                                                            sOldI_Account = oPayment.I_Account
                                                            bAccountFound = True
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    If bAccountFound Then Exit For
                                                Next oClient
                                                If bAccountFound Then Exit For
                                            Next oFileSetup
                                        End If
                                    End If

                                    For Each oInvoice In oPayment.Invoices
                                        ' Every invoice of an OCR payment is written. For other
                                        ' payments an invoice needs MATCH_Final, plus either a
                                        ' non-GL match with MyField "NAVIGA" or a customer match,
                                        ' whatever MyField holds.
                                        If IsOCR(oPayment.PayCode) Or (oInvoice.MATCH_Final = True And oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL And oInvoice.MyField = "NAVIGA") Or (oInvoice.MATCH_Final = True And oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnCustomer) Then

                                            ' An invoice already flagged Exported is skipped. This
                                            ' function itself does not set that flag.
                                            If Not oInvoice.Exported Then

                                                'Added 03.01.2020 - Only one line for each  Unique_ID
                                                sLine = Nothing 'Reset the line; We will create a new line
                                                ' The counter runs per call, starting at 0. Field 5
                                                ' is today's date as yyyyMMdd with the counter
                                                ' appended, so the third line written carries the
                                                ' date followed by "3". The counter also decides the
                                                ' deletion at the end. Field 6 reorders DATE_Payment
                                                ' from yyyyMMdd into MM/dd/yyyy.
                                                iCounter = iCounter + 1

                                                sMessage = ""
                                                sTempMessage = ""

                                                ' Freetexts with Qualifier above 3 are collected
                                                ' apart and placed first. Texts "A" (qualifier 1)
                                                ' and "B" (qualifier 4) give "BA".
                                                For Each oFreeText In oInvoice.Freetexts
                                                    If oFreeText.Qualifier > 3 Then
                                                        sTempMessage = sTempMessage & Trim$(oFreeText.Text)
                                                    Else
                                                        sMessage = sMessage & Trim$(oFreeText.Text)
                                                    End If
                                                Next oFreeText
                                                ' Tabs are stripped only from the lower-qualifier
                                                ' part, while the comma removal on the next line
                                                ' covers the whole message. This keeps commas from
                                                ' splitting the text field.
                                                sMessage = sTempMessage & Replace(sMessage, vbTab, "")
                                                sMessage = Replace(sMessage, ",", "")

                                                '1.	Tag – NMG
                                                sLine = sLine & "NMG" & vbTab
                                                '2.	Krediter – Debitor konto (Kunde nr hos NAVIGA)
                                                ' ID2 i avstemming
                                                sLine = sLine & sOldResultAccount & vbTab

                                                '4.	Debet konto ( Avstemmingskonto kunde nr hos NAVIGA)
                                                sLine = sLine & oInvoice.CustomerNo & vbTab
                                                '5.	Kreditbetrag dette feltet er så langt vi er kjent ikke i bruk (ikke i bruk)
                                                sLine = sLine & DateTime.Today.ToString("yyyyMMdd") & iCounter.ToString & vbTab
                                                '6.	Fakturadato (settes til en gyldig dato)
                                                ' Don't know what to put here, so I'll put dete from payment
                                                sLine = sLine & Mid$(oPayment.DATE_Payment, 5, 2) & "/" & Mid$(oPayment.DATE_Payment, 7, 2) & "/" & Left$(oPayment.DATE_Payment, 4) & vbTab
                                                '7.	Betalingsdato (settes til en gyldig dato) (Ikke i bruk)
                                                sLine = sLine & vbTab
                                                '8.	Krediterbeløp (beløpet må være med 0. desimal, for eksempel 300 som tilsvarer kr 3,00
                                                If sSpecial = "SOLVETRO_INNBETALINGER" And oInvoice.MyField3 <> "" Then
                                                    ' For this special, MyField3 holds ';'-separated
                                                    ' amounts that are summed into field 8. With
                                                    ' "100;20;5" the loop adds 100, 20 and 5 to give
                                                    ' 125.
                                                    sTempMessage = oInvoice.MyField3
                                                    nSum = 0
                                                    iSequence = 1
                                                    Do While True
                                                        ' xDelim is called with position iSequence. The loop
                                                        ' ends at the first empty result or after position
                                                        ' 99.
                                                        sNewMessage = xDelim(sTempMessage, ";", iSequence, "", "", "")
                                                        If Len(sNewMessage) > 0 Then
                                                            nSum = nSum + CDbl(xDelim(sTempMessage, ";", iSequence, "", "", ""))
                                                        Else
                                                            Exit Do
                                                        End If
                                                        iSequence = iSequence + 1
                                                        If iSequence > 99 Then
                                                            Exit Do
                                                        End If
                                                    Loop
                                                    ' The comma-to-dot replace forces a dot decimal
                                                    ' separator whatever the locale, so 125 becomes
                                                    ' "125.00".
                                                    sLine = sLine & CStr(Replace(Format(nSum, "###0.00"), ",", "."))
                                                    sLine = sLine & vbTab
                                                Else
                                                    ' MON_InvoiceAmount is divided by 100, so 30000 is
                                                    ' written as "300.00".
                                                    sLine = sLine & CStr(Replace(Format(oInvoice.MON_InvoiceAmount / 100, "###0.00"), ",", "."))
                                                    sLine = sLine & vbTab
                                                End If

                                                '9.	Debitbeløp hva debet beløp skal være settes feltet til 0.00 (Ikke i bruk)
                                                sLine = sLine & "0" & vbTab
                                                '10.	Reskontrobilag (ikke i bruk)
                                                If Not oPayment.MATCH_Matched < 2 Then
                                                    ' The invoice number is written only when the
                                                    ' payment's MATCH_Matched is 2 or more. Otherwise
                                                    ' the column stays empty.
                                                    sLine = sLine & oInvoice.InvoiceNo & vbTab
                                                Else
                                                    sLine = sLine & vbTab
                                                End If

                                                '11.	Fakturabeløp (ikke i bruk)
                                                sLine = sLine & vbTab
                                                '12.	Fakturanummer (Merk at ved betaling av åpne poster er det som fører på fakturabeløp og uten fakturanummer)

                                                If sSpecial = "SOLVETRO_INNBETALINGER" And oInvoice.MyField3 <> "" Then
                                                    ' Here the raw MyField3 text goes out, not the sum,
                                                    ' with commas turned into dots: "100,5;20" becomes
                                                    ' "100.5;20".
                                                    sLine = sLine & Replace(oInvoice.MyField3, ",", ".") & vbTab
                                                Else
                                                    sLine = sLine & CStr(Replace(Format(oInvoice.MON_InvoiceAmount / 100, "###0.00"), ",", "."))
                                                    sLine = sLine & vbTab
                                                End If

                                                '13.	Valuta (ikke i bruk – kan utelates fra linjen)
                                                sLine = sLine & oPayment.MON_InvoiceCurrency & vbTab

                                                '14.	Kundenr (ikke i bruk)
                                                sLine = sLine & vbTab
                                                '15.	(tom)
                                                sLine = sLine & vbTab
                                                '16.	Konto (ikke i bruk)
                                                sLine = sLine & vbTab
                                                '17.	Mva konto (ikke i bruk)
                                                sLine = sLine & vbTab
                                                '18.	Mva beløp (ikke i bruk)
                                                sLine = sLine & vbTab
                                                '19.	Mva prosent (ikke i bruk)
                                                sLine = sLine & vbTab
                                                ' This second tab adds an extra empty column, so the
                                                ' text field sits one column further right than the
                                                ' list of fields suggests.
                                                sLine = sLine & vbTab
                                                '20.	Text (ikke i bruk)
                                                If IsOCR(oPayment.PayCode) Then
                                                    ' OCR lines carry the fixed text "OCR". Other lines
                                                    ' carry "Babel " followed by at most 60 characters
                                                    ' of the prepared message.
                                                    sLine = sLine & "OCR" & vbTab
                                                Else
                                                    sLine = sLine & "Babel " & Left$(sMessage, 60) & vbTab
                                                End If
                                                ' This leaves one more empty column between the text
                                                ' and the last field.
                                                sLine = sLine & vbTab

                                                '21.	Oppdragsnummer (4 sisteileden i oppdragsnr fra kundene)

                                                If IsOCR(oPayment.PayCode) Then
                                                    ' The last field has no trailing tab. OCR lines end
                                                    ' with the invoice's Unique_Id, and other lines end
                                                    ' with MATCH_ID only when an invoice number exists.
                                                    sLine = sLine & oInvoice.Unique_Id
                                                Else
                                                    If oInvoice.InvoiceNo <> "" Then
                                                        sLine = sLine & (oInvoice.MATCH_ID)
                                                    Else
                                                        sLine = sLine & ""
                                                    End If
                                                End If

                                                ' Each qualifying invoice becomes one line,
                                                ' terminated by WriteLine.
                                                oFile.WriteLine(sLine)

                                            End If
                                        End If
                                    Next

                                    ' The payment is flagged even when none of its invoices passed
                                    ' the filter above, so later calls with the same format ID
                                    ' will not pick it up again.
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabel

            ' The stream is closed and released before any delete, so the file is not held open.
            ' Clearing oFile here also stops Finally from closing it a second time.
            oFile.Close()
            oFile = Nothing
            oFs = Nothing

            ' When no invoice line was written, the file is deleted if this call created it.
            If iCounter = 0 And Not bFileExisted Then
                ' A file that existed before this call is kept even when empty-handed, so it
                ' retains the blank line appended at the start.
                System.IO.File.Delete(sFilenameOut)
            End If

            Return True

        Catch ex As Exception

            ' oPayment is whichever payment the loops reached last. It is Nothing if the failure
            ' came before any payment was visited.
            Throw New Payment.PaymentException("Function: Write_NavigaIncoming" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' This closes the stream when an exception left it open. On the normal path oFile is
            ' already Nothing.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
        End Try

    End Function

End Module
