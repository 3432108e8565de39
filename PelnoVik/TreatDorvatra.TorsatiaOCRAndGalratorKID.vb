' Validates and routes incoming payment data held in BabelFiles objects, walking the same file,
' batch, payment and invoice hierarchy in each function. TreatSpecial_Galrator_ValidateKID checks
' final matched invoices and halts with a message box at the first bad MATCH_ID.
' TreatTorsatia_Test appends one line per invoice to an export text file. TreatTorsatia_OCR
' auto-matches OCR invoices by KID prefix and length, copies payments with any failing invoice
' into a second BabelFiles set with PayCode 601, marks the originals exported, and saves that set
' once at the end. All three wrap any error in a Payment.PaymentException.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports valdeNia
Imports vbLog

Partial Module TreatDorvatra

    ''' <summary>
    ''' Returns True only when every final, Matched invoice has a MATCH_ID that is 14 characters
    ''' after trimming and passes vbIsNumeric with digits only. It returns False at the first
    ''' failure without checking later invoices, so the caller sees at most one bad KID per call.
    ''' </summary>
    Public Function TreatSpecial_Galrator_ValidateKID(ByVal oBabelFiles As BabelFiles) As Boolean
        Dim bx As Boolean
        Dim sMsg As String

        Try

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' Invoices that are not final, or final with any other match type, are
                            ' skipped and never make the function fail.
                            If oInvoice.MATCH_Final Then
                                If oInvoice.MATCH_MatchType = BabelFiles.MatchType.Matched Then
                                    bx = True
                                    ' bx starts True for each invoice and either check can clear
                                    ' it. For example "12345678901234" passes both checks, while a
                                    ' 13-digit value fails the length check.
                                    If Len(Trim(oInvoice.MATCH_ID)) <> 14 Then
                                        bx = False
                                    End If
                                    'Attention: vbIsNumeric is not OK with arrays (strings is OK).
                                    If vbIsNumeric(oInvoice.MATCH_ID, "0123456789") = False Then
                                        bx = False
                                    End If
                                    ' The message names the payer, the payment amount, the payer
                                    ' account and the invoice amount, so the user can find the
                                    ' payment in manual matching. It is shown before returning
                                    ' False.
                                    If Not bx Then
                                        ' 12.04.2019
                                        ' new - popup! Need to stop import!
                                        sMsg = "Feil KID " & Trim(oInvoice.MATCH_ID) & " funnet på en postering på følgende innbetaling:" & vbCrLf
                                        sMsg = sMsg & "Betalers navn: " & oPayment.E_Name & vbCrLf
                                        sMsg = sMsg & "Innbetalt beløp: " & ConvertFromAmountToString(oPayment.MON_InvoiceAmount, ".", ",") & vbCrLf
                                        sMsg = sMsg & "Betalers konto: " & oPayment.E_Account & vbCrLf
                                        sMsg = sMsg & "Poster beløp på feilKID: " & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, ".", ",") & vbCrLf & vbCrLf
                                        sMsg = sMsg & "Vennligst gå inn på manuell avstemming og poster om innbetalingen!"
                                        MsgBox(sMsg, MsgBoxStyle.Critical, "FEIL KID PÅ POSTERING")
                                        Return False
                                    End If

                                End If 'If oInvoice.MATCH_MatchType = BabelFiles.MatchType.Matched Then
                            End If 'If oInvoice.MATCH_Final Then
                        Next
                    Next
                Next
            Next

        Catch ex As System.Exception

            ' oBabelFile and oPayment are not declared inside this function but are still read
            ' here in the Catch, so they come from the enclosing module and hold the last item the
            ' loops reached. That lets the wrapped exception name the file and payment being
            ' processed.
            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        ' Reached only when no invoice failed, including when there are no files, batches or
        ' invoices at all.
        Return True

    End Function
    ''' <summary>
    ''' Writes "Unique_Id;amount" for every invoice in every payment, whatever its match state or
    ''' pay code, and always returns True unless an exception is rethrown.
    ''' </summary>
    Public Function TreatTorsatia_Test(ByVal oBabelFiles As BabelFiles, ByVal sFilenameOut As String) As Boolean
        Dim oFs As New Scripting.FileSystemObject
        Dim oTStream As Scripting.TextStream
        Dim sLine As String
        Try

            ' The output name is first adjusted by AddTextToFilename with the text "EKSPORT-", so
            ' the file written is not the one passed in.
            sFilenameOut = AddTextToFilename(sFilenameOut, "EKSPORT-", False, True)
            ' ForAppending with create set to True adds to an existing file or creates a new one,
            ' so repeated runs accumulate lines instead of replacing them.
            oTStream = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        For Each oInvoice In oPayment.Invoices
                            ' The amount is formatted by ConvertFromAmountToString with "" and "."
                            ' as its separator arguments, which differ from the "." and "," used
                            ' in the message text of the KID check.
                            sLine = oInvoice.Unique_Id & ";" & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ".")
                            oTStream.WriteLine(sLine)
                        Next
                    Next
                Next
            Next

        Catch ex As System.Exception

            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        Finally
            ' The stream is closed in Finally, so the file is released whether the loops finish or
            ' an exception is wrapped and rethrown.
            If Not oTStream Is Nothing Then
                oTStream.Close()
            End If
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Reads two ERP settings, then checks every OCR payment's invoices against account and
    ''' KID-prefix rules. Fully valid payments get MATCH_Reset. Any payment with a failing invoice
    ''' is copied with PayCode 601 into a second BabelFiles set, its KIDs are added as free text,
    ''' the original is marked exported, and the copies are saved once after all loops finish.
    ''' </summary>
    Public Function TreatTorsatia_OCR(ByVal oBabelFiles As BabelFiles) As Boolean
        Dim bOK As Boolean
        Dim bMatched As Boolean
        Dim bEKKIDOK As Boolean
        Dim bExportOK As Boolean
        Dim sUnique_ID As String
        Dim bAlternativeKIDcheck As Boolean
        Dim oBabelFiles2 As BabelFiles
        Dim oBabelFile2 As BabelFile
        Dim oBatch2 As Batch
        Dim oPayment2 As Payment
        Dim oBatches2 As Batches
        Dim oPayments2 As Payments
        Dim aEKKID(,,) As String
        Dim cEKKID As String
        Dim i As Integer
        Dim aAccounts(,,) As String
        Dim bUseDefaultAccount As Boolean = False
        Dim bEKKIDAccount1Filled As Boolean = False
        Dim sTmp As String
        Dim cTmp As String
        Dim iCount As Integer

        ' 20.09.2021 - NB! This is almost a copy of the ZalreVik ToTax version.


        Try

            'LIKE 7* - Only Privatia
            'Számlaszám = 15065112814
            'Az első EKKID betét számla

            aAccounts = GetERPDBInfo(1, 3, -1)
            If Not Array_IsEmpty(aAccounts) Then
                For i = 0 To aAccounts.GetUpperBound(2)
                    If aAccounts(0, 2, i).ToUpper = "TORSATIA_FJERNKONTI" Then
                        bAlternativeKIDcheck = True
                    End If
                Next i
            End If

            ' Picks the first ERP row whose third column, upper-cased, is TORSATIA_NY_EKKID, and
            ' takes its first column as the rule string. Later rows with the same tag are ignored.
            aEKKID = GetERPDBInfo(1, 1, -1)
            If Not Array_IsEmpty(aEKKID) Then
                For i = 0 To aEKKID.GetUpperBound(2)
                    If aEKKID(0, 2, i).ToUpper = "TORSATIA_NY_EKKID" Then
                        cEKKID = aEKKID(0, 0, i)
                        Exit For
                    End If
                Next i
            End If

            If EmptyString(cEKKID) Then
                'If nothing is found in ERPInfo set default values for 15065112814 account
                ReDim aEKKID(0, 1, 1)
                aEKKID(0, 0, 0) = "15065112814"
                aEKKID(0, 1, 0) = "5"
                aEKKID(0, 0, 1) = "DEFAULT"
                aEKKID(0, 1, 1) = "7"
                bEKKIDOK = False
            Else
                ' Splits the rule string on "&" into pairs of account and start digit. For example
                ' "ACCOUNT=A;START=5&ACCOUNT=DEFAULT;START=7" gives aAccounts(0,0,0)="A",
                ' (0,1,0)="5", (0,0,1)="DEFAULT", (0,1,1)="7". The loop stops at the first empty
                ' piece.
                i = -1
                Do
                    i = i + 1
                    ' i counts from 0, while xDelim is given i + 1 as the piece number.
                    sTmp = xDelim(cEKKID, "&", i + 1, "", "", "")
                    If EmptyString(sTmp) Then Exit Do
                    If i = 0 Then
                        ReDim aAccounts(0, 1, i)
                    Else
                        ReDim Preserve aAccounts(0, 1, i)
                    End If
                    ' Only the text "ACCOUNT=" and "START=" is removed, so a piece without those
                    ' prefixes is stored as written.
                    aAccounts(0, 0, i) = xDelim(sTmp, ";", 1, "", "", "").Replace("ACCOUNT=", "") 'The account
                    aAccounts(0, 1, i) = xDelim(sTmp, ";", 2, "", "", "").Replace("START=", "") 'The starting number for the KID to be put into the "right" account
                Loop
                bEKKIDOK = True
            End If

            ' bExportOK becomes True when at least one payment is diverted, and only then is
            ' oBabelFiles2 created and saved.
            bExportOK = False

            For Each oBabelFile In oBabelFiles
                For Each oBatch In oBabelFile.Batches
                    For Each oPayment In oBatch.Payments
                        ' Only process OCR Payments, not AvtaleGiro;
                        If IsOCR(oPayment.PayCode) Then
                            ' Each OCR payment starts as valid and one failing invoice makes the
                            ' whole payment invalid. Payments with other pay codes end the payment
                            ' loop for the current batch only, so later batches and files are
                            ' still examined.
                            bOK = True
                            bMatched = False 'Is set in case of Telepay2 file with underlying OCR as valid payments
                            'Check if EKKID
                            If bEKKIDOK Then
                                For i = 0 To aAccounts.GetUpperBound(2)
                                    If oPayment.I_Account = aAccounts(0, 0, i) Or aAccounts(0, 0, i) = "DEFAULT" Then
                                        For Each oInvoice In oPayment.Invoices
                                            If Not EmptyString(oInvoice.Unique_Id) Then
                                                sUnique_ID = oInvoice.Unique_Id.Trim

                                                ' A KID is accepted only if its first character
                                                ' equals the start digit and its trimmed length is
                                                ' 10 or 15. For example "5123456789" under START=5
                                                ' is matched, while "512345678" (length 9) or
                                                ' "7123456789" makes bOK False.
                                                If sUnique_ID.Substring(0, 1) = aAccounts(0, 1, i) Then
                                                    If sUnique_ID.Length = 10 Or sUnique_ID.Length = 15 Then
                                                        oInvoice.MATCH_Matched = True
                                                        oInvoice.MATCH_MatchType = BabelFiles.MatchType.Matched
                                                        oInvoice.MATCH_ID = sUnique_ID
                                                        bMatched = True
                                                    Else
                                                        ' When RunTime() returns False, a file-system object
                                                        ' is created and released here without being used,
                                                        ' so this branch only sets bOK.
                                                        If Not RunTime() Then
                                                            Dim fs As New Scripting.FileSystemObject
                                                            fs = Nothing
                                                        End If
                                                        bOK = False
                                                    End If
                                                Else
                                                    If Not RunTime() Then
                                                        Dim fs As New Scripting.FileSystemObject
                                                        fs = Nothing
                                                    End If
                                                    bOK = False
                                                End If
                                            Else
                                                If Not RunTime() Then
                                                    Dim fs As New Scripting.FileSystemObject
                                                    fs = Nothing
                                                End If
                                                bOK = False
                                            End If
                                        Next oInvoice
                                        ' Only the first matching rule row is applied to a
                                        ' payment. If no row applies, the invoices are left
                                        ' unchanged and the payment counts as valid.
                                        Exit For
                                    End If
                                Next i
                            Else
                                ' Without ERP rules, payments to this one account need KIDs
                                ' starting with "5", and payments to every other account need KIDs
                                ' starting with "7". Both also require a length of 10 or 15.
                                If oPayment.I_Account = "15065112814" Then
                                    'Only customer numbers starting with 5 are accepted on this account
                                    For Each oInvoice In oPayment.Invoices
                                        If Not EmptyString(oInvoice.Unique_Id) Then
                                            sUnique_ID = oInvoice.Unique_Id.Trim
                                            If sUnique_ID.Substring(0, 1) = "5" Then
                                                If sUnique_ID.Length = 10 Or sUnique_ID.Length = 15 Then
                                                    oInvoice.MATCH_Matched = True
                                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.Matched
                                                    oInvoice.MATCH_ID = sUnique_ID
                                                    bMatched = True
                                                Else
                                                    ' Avoid sending this to manual matching due to the
                                                    'list of wrong KID's
                                                    If Not RunTime() Then
                                                        ' When RunTime() returns False, each rejected KID is
                                                        ' appended as "name-amount-KID". OpenTextFile is
                                                        ' called with create set to False, so the file must
                                                        ' already exist; otherwise the error is wrapped and
                                                        ' rethrown like any other.
                                                        Dim fs As New Scripting.FileSystemObject
                                                        Dim oTStream As Scripting.TextStream
                                                        oTStream = fs.OpenTextFile("C:\Slett\Torsatia\20220324\Feil KID.txt", Scripting.IOMode.ForAppending, False)
                                                        ' MON_InvoiceAmount is divided by 100 before
                                                        ' ToString. For example 12345 is written as 123.45
                                                        ' or 123,45, depending on the current culture.
                                                        oTStream.WriteLine(oPayment.E_Name & "-" & (oInvoice.MON_InvoiceAmount / 100).ToString & "-" & oInvoice.Unique_Id)
                                                        oTStream.Close()

                                                        fs = Nothing

                                                    End If
                                                    bOK = False
                                                End If
                                            Else
                                                ' Avoid sending this to manual matching due to the
                                                'list of wrong KID's
                                                If Not RunTime() Then
                                                    Dim fs As New Scripting.FileSystemObject
                                                    Dim oTStream As Scripting.TextStream
                                                    oTStream = fs.OpenTextFile("C:\Slett\Torsatia\20220324\Feil KID.txt", Scripting.IOMode.ForAppending, False)
                                                    oTStream.WriteLine(oPayment.E_Name & "-" & (oInvoice.MON_InvoiceAmount / 100).ToString & "-" & oInvoice.Unique_Id)
                                                    oTStream.Close()

                                                    fs = Nothing

                                                End If
                                                bOK = False
                                            End If
                                        Else
                                            ' Avoid sending this to manual matching due to the
                                            'list of wrong KID's
                                            If Not RunTime() Then
                                                Dim fs As New Scripting.FileSystemObject
                                                Dim oTStream As Scripting.TextStream
                                                oTStream = fs.OpenTextFile("C:\Slett\Torsatia\20220324\Feil KID.txt", Scripting.IOMode.ForAppending, False)
                                                oTStream.WriteLine(oPayment.E_Name & "-" & (oInvoice.MON_InvoiceAmount / 100).ToString & "-" & oInvoice.Unique_Id)
                                                oTStream.Close()

                                                fs = Nothing

                                            End If
                                            bOK = False
                                        End If
                                    Next oInvoice
                                Else
                                    'Account 15065110025
                                    'In this case only the Privatia customers are accepted,
                                    'meaning that the customernumber starts with 7 not 5
                                    For Each oInvoice In oPayment.Invoices
                                        ' In this other-account branch, rejected KIDs only set bOK
                                        ' and nothing is written to a file.
                                        If Not EmptyString(oInvoice.Unique_Id) Then
                                            sUnique_ID = oInvoice.Unique_Id.Trim
                                            If sUnique_ID.Substring(0, 1) = "7" Then
                                                If sUnique_ID.Length = 10 Or sUnique_ID.Length = 15 Then
                                                    oInvoice.MATCH_Matched = True
                                                    oInvoice.MATCH_MatchType = BabelFiles.MatchType.Matched
                                                    oInvoice.MATCH_ID = sUnique_ID
                                                    bMatched = True
                                                Else
                                                    bOK = False
                                                End If
                                            Else
                                                bOK = False
                                            End If
                                        Else
                                            bOK = False
                                        End If
                                    Next oInvoice
                                End If
                            End If
                            ' Invoices may have been marked Matched above, but a payment that
                            ' passed completely is then handled by MATCH_Reset, and bMatched is
                            ' cleared.
                            If bOK Then
                                oPayment.MATCH_Reset()
                                bMatched = False
                                'Set the E_Account empty after the validation
                                If bAlternativeKIDcheck Then
                                    ' E_Account is cleared only after validation, because the
                                    ' account checks above read I_Account and not E_Account.
                                    oPayment.E_Account = ""
                                End If
                            Else
                                ' oBabelFiles2, oBabelFile2 and oBatch2 are each created once per
                                ' call, on the first invalid payment. Every later invalid payment,
                                ' even from another file or batch, is added to that first file and
                                ' batch copy.
                                If oBabelFiles2 Is Nothing Then
                                    oBabelFiles2 = New BabelFiles
                                    oBabelFiles2.VB_Profile = oBabelFiles.VB_Profile
                                    ' MATCH_MatchOCR is set on the new collection before anything
                                    ' is saved through it.
                                    oBabelFiles2.MATCH_MatchOCR = True  '30.05.2019
                                End If
                                If oBabelFile2 Is Nothing Then
                                    oBabelFile2 = CopyBabelFileObject(oBabelFile)
                                    oBabelFile2.Batches = Nothing
                                    oBatches2 = New Batches
                                    oBabelFile2.Batches = oBatches2
                                    oBabelFiles2.VB_AddWithObject(oBabelFile2)
                                End If
                                If oBatch2 Is Nothing Then
                                    oBatch2 = New Batch
                                    CopyBatchObject(oBatch, oBatch2)
                                    oBatch2.Payments = Nothing
                                    oPayments2 = New Payments
                                    oBatch2.Payments = oPayments2
                                    oBabelFile2.Batches.VB_AddWithObject(oBatch2)
                                End If

                                oPayment2 = New Vbbabel.Payment
                                CopyPaymentObject(oPayment, oPayment2, -1)
                                ' Each copy gets PayCode 601, so it is stored under a different
                                ' pay code than the original OCR payment.
                                oPayment2.PayCode = "601"
                                'Content in FreeText (additional or missing information)
                                For Each oInvoice In oPayment2.Invoices
                                    ' The KID is added as free text on each copied invoice with a
                                    ' non-empty Unique_Id.
                                    If Not EmptyString(oInvoice.Unique_Id) Then
                                        oFreeText = oInvoice.Freetexts.Add("")
                                        oFreeText.Text = "KID: " & oInvoice.Unique_Id.Trim
                                    End If
                                Next oInvoice
                                oBatch2.Payments.VB_AddWithObject(oPayment2)

                                ' The original payment and all of its invoices are flagged
                                ' Exported after being copied, which sets them apart from the
                                ' payments handled by MATCH_Reset.
                                oPayment.Exported = True
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.Exported = True
                                Next
                                bExportOK = True
                            End If
                        Else
                            ' We have found a non-ocr-payment. Due to the layout of Telepay2, all OCR payments
                            ' are first in a Telepay2-file. Hence, if we find the first non-OCR, we can quit the loop!
                            Exit For
                        End If
                    Next oPayment
                Next oBatch
            Next oBabelFile

            ' Saving happens once, after all files are processed, and only if some payment was
            ' diverted. A False result from MATCH_SaveData is turned into an exception, which the
            ' Catch below wraps again.
            If bExportOK Then
                If Not oBabelFiles2.MATCH_SaveData(True, False, True, False, "", False, False) Then
                    Throw New Exception("En uspesifisert feil oppstod ved lagring av OCR-poster med feil KID.")
                End If
            End If
        Catch ex As System.Exception

            ' As in the other functions, the module-level oBabelFile and oPayment give the wrapped
            ' exception the current file name and payment. When oBabelFile is Nothing, the
            ' exception is built from the message and inner exception only.
            If Not oBabelFile Is Nothing Then
                Throw New Payment.PaymentException(ex.Message, ex, oPayment, "", oBabelFile.FilenameIn)
            Else
                Throw New Payment.PaymentException(ex.Message, ex)
            End If

        End Try

        ' Success is always True. Failures reach the caller only as a thrown PaymentException.
        Return True

    End Function

End Module
