' Writes payments to a semicolon-separated text file. A payment gives one line, or, when its
' file's Special value is NORSK_FENRATIA, one line per final invoice with a non-zero amount.
' WriteMySoftCRM walks the accounts returned by GetAccounts, then every file, batch and payment.
' Each payment that qualifies is passed to WriteMySoftCRMTransaction, which builds the line. A
' payment qualifies when it is not yet exported, is not OCR, is on that account and is assigned to
' the requested output format. Setting Exported on each handled payment keeps it out of later
' passes and later calls, and Option Compare Text makes the = and <> string tests below
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Scripting
Imports System.Math

Partial Module WriteSpecial

    ''' <summary>
    ''' Appends to sFilenameOut and only ever returns True, because every exception is rethrown as a
    ''' PaymentException. When bMultiFiles is False every qualifying payment is written; when it is
    ''' True, a payment also needs I_Account equal to sI_Account and REF_Own equal to sOwnRef.
    ''' </summary>
    Function WriteMySoftCRM(ByVal oBabelFiles As BabelFiles, ByVal bMultiFiles As Boolean, ByVal sFilenameOut As String, ByVal iFormat_ID As Integer, ByVal sI_Account As String, ByVal sOwnRef As String) As Boolean
        Dim oFs As New Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim oBabelFile As BabelFile
        Dim oBatch As Batch
        Dim oPayment As Payment
        Dim sLine As String
        Dim bExportoBabel As Boolean
        Dim bBatchStartWritten As Boolean
        Dim bPaymentStartWritten As Boolean
        Dim bContentPassed As Boolean
        Dim sTmp As String = ""
        Dim aAccountArray(,) As String
        Dim iAccountCounter As Integer
        ' Account of the last profile lookup, so further payments on the same account reuse
        ' sGLAccount and sNoMatchAccount without searching the profile again.
        Dim sOldAccountNo As String
        Dim i As Double
        ' Counts batches that get written, across all files and accounts; other formats use it to
        ' number archive references of the form *90000000.
        Dim nCounter As Long
        Dim oInvoice As Invoice
        Dim oClient As Client
        Dim oFreetext As Freetext
        Dim oFileSetup As FileSetup
        Dim oAccount As Account
        Dim bExportStrangeInvoice As Boolean

        Dim sName As String
        Dim dDate As Date
        Dim nAmount As Double
        Dim sArchiveRef As String
        Dim sId As String
        Dim sRef1 As String
        Dim sRef2 As String
        Dim sBirthNumber As String
        Dim sGLAccount As String
        Dim sFreetext As String
        Dim nCount As Long
        Dim nOwnid As Integer
        ' Despite its name, it serves as the found flag of the profile account search.
        Dim bCreditnote As Boolean
        Dim sNoMatchAccount As String

        Try

            bContentPassed = False
            sOldAccountNo = vbNullString
            sGLAccount = vbNullString
            bCreditnote = False
            nCounter = 0
            bExportStrangeInvoice = False

            ' Open outputfile;
            oFile = oFs.OpenTextFile(sFilenameOut, IOMode.ForAppending, True, Tristate.TristateFalse)

            ' Each column of the returned two-dimensional array is one account, with the account
            ' number in row 1, so output is grouped by this account order rather than by file
            ' order.
            aAccountArray = GetAccounts(oBabelFiles.VB_Profile.Company_ID, 0)

            For iAccountCounter = 0 To UBound(aAccountArray, 2)
                ' A payment whose I_Account never appears in row 1 of the array is never written.
                sTmp = aAccountArray(1, iAccountCounter)
                For Each oBabelFile In oBabelFiles
                    ' First pass over the file only decides whether it holds any payment to write,
                    ' so files with nothing to export are skipped whole.
                    bExportoBabel = False
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' XNET - 30.01.2013 - Added NOT IsOCR
                            If Not oPayment.Exported Then
                                If oPayment.I_Account = sTmp Then
                                    'XNET - 15.02.2013
                                    If Not IsOCR(oPayment.PayCode) Then
                                        ' XOKNET - ADDED THIS CHECK 08.02.2012
                                        ' XokNET - 07.06.2010
                                        ' Added check on I_Account;
                                        If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                            If Not bMultiFiles Then

                                                bExportoBabel = True
                                            Else
                                                If oPayment.I_Account = sI_Account Then
                                                    If oPayment.REF_Own = sOwnRef Then

                                                        bExportoBabel = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' Exit For leaves only the innermost loop, so the flag is checked
                            ' again at the batch level to stop both loops at the first hit.
                            If bExportoBabel Then
                                Exit For
                            End If
                        Next oPayment
                        If bExportoBabel Then
                            Exit For
                        End If
                    Next oBatch
                    If bExportoBabel Then

                        ' Second pass per batch, where bBatchStartWritten first acts as the flag
                        ' that the batch holds a qualifying payment, using the same tests as the
                        ' file pass.
                        For Each oBatch In oBabelFile.Batches
                            bBatchStartWritten = False
                            For Each oPayment In oBatch.Payments
                                If Not oPayment.Exported Then
                                    If oPayment.I_Account = sTmp Then
                                        If Not IsOCR(oPayment.PayCode) Then
                                            If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                                If Not bMultiFiles Then
                                                    bBatchStartWritten = True
                                                Else
                                                    If oPayment.I_Account = sI_Account Then
                                                        If oPayment.REF_Own = sOwnRef Then
                                                            bBatchStartWritten = True
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        If bBatchStartWritten Then
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next oPayment

                            If bBatchStartWritten Then
                                ' Incremented before any payment of the batch is written, so the
                                ' first written batch gets 1.
                                nCounter = nCounter + 1
                                For Each oPayment In oBatch.Payments

                                    ' The same tests run again per payment, because a qualifying
                                    ' batch can still hold exported, OCR, other-account or
                                    ' other-format payments.
                                    bPaymentStartWritten = False

                                    ' XNET - 30.01.2013 - Added NOT IsOCR
                                    If Not oPayment.Exported Then
                                        If oPayment.I_Account = sTmp Then
                                            'XNET - 15.02.2013
                                            If Not IsOCR(oPayment.PayCode) Then
                                                ' XokNET 07.06.2010
                                                ' Added check on I_Account;
                                                If oPayment.VB_FilenameOut_ID = iFormat_ID Then
                                                    If Not bMultiFiles Then
                                                        bPaymentStartWritten = True
                                                    Else
                                                        If oPayment.I_Account = sI_Account Then
                                                            If oPayment.REF_Own = sOwnRef Then
                                                                bPaymentStartWritten = True
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    If bPaymentStartWritten Then

                                        ' Looks up the payment's account in the profile's clients
                                        ' to get its GL account and the client whose no-match
                                        ' account is needed.
                                        If UCase(oBabelFile.Special) = "NORSK_FENRATIA" Then
                                            ' Check if we have a new accountno. If so, we have
                                            ' to find the accounts GL account.
                                            If oPayment.I_Account <> sOldAccountNo Then
                                                ' When VB_ProfileInUse is False nothing is looked up
                                                ' and sOldAccountNo stays unchanged, so sGLAccount
                                                ' and sNoMatchAccount keep values from an earlier
                                                ' payment or stay unset.
                                                If oPayment.VB_ProfileInUse Then
                                                    ' Reset before each search so a hit for an earlier
                                                    ' account cannot count.
                                                    bCreditnote = False
                                                    For Each oFileSetup In oBabelFile.VB_Profile.FileSetups
                                                        For Each oClient In oFileSetup.Clients
                                                            For Each oAccount In oClient.Accounts
                                                                ' Both sides are trimmed, so padding in either
                                                                ' account number does not prevent a match.
                                                                If Trim(oPayment.I_Account) = Trim(oAccount.Account) Then
                                                                    sGLAccount = Trim(oAccount.GLAccount)
                                                                    sOldAccountNo = oPayment.I_Account
                                                                    bCreditnote = True
                                                                    Exit For
                                                                End If
                                                            Next oAccount
                                                            If bCreditnote Then
                                                                Exit For
                                                            End If
                                                        Next oClient
                                                        If bCreditnote Then
                                                            Exit For
                                                        End If
                                                    Next oFileSetup
                                                    ' An account found in no client raises error 12003,
                                                    ' which the Catch wraps in a PaymentException, so no
                                                    ' line is written for that file from this payment
                                                    ' on.
                                                    If bCreditnote Then
                                                        ' oClient still refers to the matching client here,
                                                        ' because every loop was left with Exit For at the
                                                        ' hit.
                                                        sNoMatchAccount = GetNoMatchAccount(oBabelFile.VB_Profile.Company_ID, oClient.Client_ID, "", "", "", "", "", "", "", "", "", "")
                                                    Else
                                                        'Account not found, we cannot create voucher
                                                        Err.Raise(12003, "WritePelnoVik_InnbetalingsFile", LRS(12003, oPayment.I_Account, Nothing, Nothing))
                                                    End If
                                                End If
                                            End If
                                        End If

                                        sName = oPayment.E_Name
                                        nAmount = oPayment.MON_TransferredAmount

                                        If UCase(oBabelFile.Special) = "NORSK_FENRATIA" Then
                                            dDate = StringToDate(oPayment.DATE_Payment)
                                            ' Leading asterisks are stripped one per iteration;
                                            ' the loop bound is fixed at entry, which is enough to
                                            ' strip them all, so "**12345" becomes "12345" and
                                            ' "***" becomes empty.
                                            sArchiveRef = Trim$(oBatch.REF_Bank)

                                            For nCount = 1 To Len(sArchiveRef)
                                                If Left(sArchiveRef, 1) = "*" Then
                                                    sArchiveRef = Mid(sArchiveRef, 2)
                                                Else
                                                    Exit For
                                                End If
                                            Next nCount

                                            ' With a single payment in the batch and a non-empty
                                            ' REF_Bank1, reference 1 is the batch's REF_Bank as it
                                            ' stands, asterisks included; otherwise it is the
                                            ' payment's REF_Bank1.
                                            If oBatch.Payments.Count = 1 And Not EmptyString(oPayment.REF_Bank1) Then
                                                sLine = sLine & PadLeft(sArchiveRef, 15, " ")
                                                sRef1 = oBatch.REF_Bank
                                            Else
                                                sLine = sLine & PadLeft(sArchiveRef, 15, " ")
                                                sRef1 = oPayment.REF_Bank1
                                            End If
                                            sRef2 = oPayment.REF_Bank2
                                        Else
                                            dDate = StringToDate(oPayment.DATE_Payment)
                                            If Trim(oBatch.REF_Bank) = "*90000000" Then
                                                sArchiveRef = Replace(oBatch.REF_Bank, "*", "0")
                                                ' The counter replaces the last digits: with
                                                ' nCounter 12, Str gives " 12", trimmed to "12", so
                                                ' "090000000" keeps its first seven characters
                                                ' "0900000" and becomes "090000012".
                                                sArchiveRef = Left(sArchiveRef, Len(sArchiveRef) - Len(Trim(Str(nCounter)))) & Trim(Str(nCounter))
                                            Else
                                                ' Any other reference only has each asterisk turned
                                                ' into 0, so "*1234" gives "01234".
                                                sArchiveRef = Replace(oBatch.REF_Bank, "*", "0")
                                            End If
                                            sRef1 = oPayment.REF_Bank1
                                            sRef2 = oPayment.REF_Bank2
                                        End If

                                        sFreetext = vbNullString
                                        If UCase(oBabelFile.Special) = "NORSK_FENRATIA" Then

                                            ' nOwnid counts across all originally matched
                                            ' invoices, so only the first two freetexts with
                                            ' qualifier below 3 are kept, joined by a space; Exit
                                            ' For leaves only the freetext loop, so later invoices
                                            ' stop at their first qualifying text.
                                            nOwnid = 0
                                            sFreetext = vbNullString
                                            For Each oInvoice In oPayment.Invoices
                                                If oInvoice.MATCH_Original Then
                                                    For Each oFreetext In oInvoice.Freetexts
                                                        If oFreetext.Qualifier < 3 Then
                                                            nOwnid = nOwnid + 1
                                                            If nOwnid = 1 Then
                                                                sFreetext = RTrim$(oFreetext.Text)
                                                            ElseIf nOwnid = 2 Then
                                                                sFreetext = sFreetext & " " & RTrim$(oFreetext.Text)
                                                            Else
                                                                Exit For
                                                            End If
                                                        End If
                                                    Next oFreetext
                                                End If
                                            Next oInvoice
                                            ' Example: texts "ABC" and "DEF" with payer "NAME"
                                            ' give "ABC DEF - NAME"; with no qualifying text the
                                            ' result starts with " - ".
                                            sFreetext = sFreetext & " - " & Trim$(oPayment.E_Name)

                                            ' Set a flag if a matched invoice lacks invoiceno or MyField.
                                            ' May be used to identify transaction to be transferred
                                            ' to in-house system (to be entered manually)
                                            For Each oInvoice In oPayment.Invoices
                                                ' Only final, matched invoices not matched on GL are
                                                ' checked, and once set the flag stays True for
                                                ' every later payment in this call.
                                                If oInvoice.MATCH_Final Then
                                                    If oInvoice.MATCH_Matched Then
                                                        If Not bExportStrangeInvoice Then
                                                            ' XNET FEB2013
                                                            ' Added following If-statement
                                                            If Not oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
                                                                If EmptyString(oInvoice.InvoiceNo) Then
                                                                    bExportStrangeInvoice = True
                                                                ElseIf EmptyString(oInvoice.MyField) Then
                                                                    bExportStrangeInvoice = True
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Next
                                        Else

                                            ' Other formats join every freetext of every invoice,
                                            ' each trimmed and prefixed by a space.
                                            For Each oInvoice In oPayment.Invoices
                                                For Each oFreetext In oInvoice.Freetexts
                                                    sFreetext = sFreetext & " " & Trim$(oFreetext.Text)
                                                Next oFreetext
                                            Next oInvoice
                                            ' Drops the leading space, so " A B" becomes "A B";
                                            ' with no freetexts the text stays empty.
                                            sFreetext = Mid$(sFreetext, 2)

                                        End If

                                        If UCase(oBabelFile.Special) = "NORSK_FENRATIA" Then
                                            oPayment.StatusSplittedFreetext = 0
                                            ' StatusSplittedFreetext is set to 0 before
                                            ' ExtractBirthNumber reads the payment, and only a
                                            ' non-empty result overwrites e_OrgNo.
                                            sBirthNumber = ExtractBirthNumber(oPayment)
                                            If Len(sBirthNumber) > 0 Then
                                                If UCase(oBabelFile.Special) = "NORSK_FENRATIA" Then
                                                    oPayment.e_OrgNo = sBirthNumber
                                                End If
                                            End If
                                        End If

                                        If UCase(oBabelFile.Special) = "NORSK_FENRATIA" Then
                                            For Each oInvoice In oPayment.Invoices
                                                ' A payment split over several final invoices gives
                                                ' several lines, and zero-amount invoices give none;
                                                ' the archive and both bank references pass through
                                                ' TransformDnBNORReference first.
                                                If oInvoice.MATCH_Final Then
                                                    If Not oInvoice.MON_InvoiceAmount = 0 Then
                                                        sLine = WriteMySoftCRMTransaction(UCase(oBabelFile.Special), sName, nAmount, dDate, TransformDnBNORReference(sArchiveRef), sId, oPayment.I_Account, oPayment.E_Account, TransformDnBNORReference(sRef1), TransformDnBNORReference(sRef2), _
                                                            sFreetext, oPayment.PayCode, oPayment, sGLAccount, sNoMatchAccount, oInvoice)
                                                        ' Len of an empty or Nothing result is 0, so an
                                                        ' invoice matched on GL writes nothing.
                                                        If Len(sLine) > 0 Then
                                                            oFile.WriteLine(sLine)
                                                        End If
                                                    End If
                                                End If
                                            Next oInvoice
                                        Else
                                            ' Other formats write one line built from the first
                                            ' invoice of the collection, with references
                                            ' unchanged.
                                            sLine = WriteMySoftCRMTransaction(UCase(oBabelFile.Special), sName, nAmount, dDate, sArchiveRef, sId, oPayment.I_Account, oPayment.E_Account, sRef1, sRef2, _
                                                sFreetext, oPayment.PayCode, oPayment, sGLAccount, sNoMatchAccount, oPayment.Invoices(1))

                                            If Len(sLine) > 0 Then
                                                oFile.WriteLine(sLine)
                                            End If
                                        End If
                                        ' Set even when no line was written, so the payment is not
                                        ' offered again in later account iterations or later
                                        ' calls.
                                        oPayment.Exported = True
                                    End If
                                Next oPayment
                            End If
                        Next oBatch
                    End If
                Next oBabelFile
            Next iAccountCounter

        Catch ex As Exception

            ' oPayment is the last payment the loops reached, or Nothing if the error came before
            ' any, and is carried in the exception with the file name.
            Throw New Payment.PaymentException("Function: WriteMySoftCRM" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' Closing in Finally keeps lines already written in the file even when an error is
            ' rethrown.
            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Builds one line of twelve columns: customer number, quoted name, invoice reference, quoted
    ''' ID type, amount, quoted currency type, date, quoted archive reference, from account, text,
    ''' to account and payment ID. It returns Nothing when the invoice is matched on GL.
    ''' </summary>
    Function WriteMySoftCRMTransaction(ByVal sSpecial As String, ByVal sName As String, _
        ByVal nAmount As Double, ByVal dDate As Date, ByVal sArchiveRef As String, _
        ByVal sId As String, ByVal sToAccount As String, ByVal sFromAccount As String, ByVal sRef1 As String, _
        ByVal sRef2 As String, ByVal sFreetext As String, ByVal sPayCode As String, _
        ByVal oPayment As Payment, ByVal sGLAccount As String, ByVal sNoMatchAccount As String, ByVal oInvoice As Invoice) As String

        Dim i As Long
        Dim sLine As String
        Dim bCustomerNoEqualNoMatchAccount As Boolean
        Dim bAllIsWritten As Boolean = False
        Dim sFreetextLocal As String
        Dim oFreetext As Freetext
        Dim sAmount As String


        ' For NORSK_FENRATIA the passed text is dropped and only this invoice's freetexts are
        ' used. Each freetext with qualifier above 3 is put in front of the text so far, so "A"
        ' then "B" gives "B A ".
        If sSpecial = "NORSK_FENRATIA" Then
            sFreetextLocal = ""
        Else
            sFreetextLocal = sFreetext
        End If
        ' Only qualifier above 3 counts here, so for NORSK_FENRATIA a freetext with qualifier 3 or
        ' below never reaches the line.
        For Each oFreetext In oInvoice.Freetexts
            If oFreetext.Qualifier > 3 Then
                sFreetextLocal = RTrim(oFreetext.Text) & " " & sFreetextLocal
            End If
        Next oFreetext

        ' Invoices matched on GL skip the whole block, leaving the result Nothing so the caller
        ' writes no line.
        If Not oInvoice.MATCH_MatchType = BabelFiles.MatchType.MatchedOnGL Then
            ' The flag is True, and the customer column filled, only when CustomerNo is non-empty
            ' and differs from the no-match account, compared trimmed and case-insensitive.
            If UCase(Trim$(oInvoice.CustomerNo)) = UCase(Trim$(sNoMatchAccount)) Then
                bCustomerNoEqualNoMatchAccount = False
            ElseIf EmptyString(oInvoice.CustomerNo) Then
                bCustomerNoEqualNoMatchAccount = False
            Else
                bCustomerNoEqualNoMatchAccount = True
            End If

            If bCustomerNoEqualNoMatchAccount Then
                ' The name column follows, quoted with any double quotes inside removed, so the
                ' name cannot break the quoting.
                sLine = oInvoice.CustomerNo.Trim & ";"
            Else
                sLine = ";"
            End If

            ' Kundens navn
            sLine = sLine & Chr(34) & Replace(sName.Trim, Chr(34), vbNullString) & Chr(34) & ";"

            ' Fakturanummer
            Dim bInvoiceNotEqualMatchID As Boolean
            ' With a MATCH_ID the reference is MATCH_ID with type K, unless MyField is M and
            ' InvoiceNo is six digits that differ from MATCH_ID; then InvoiceNo is written with
            ' type A. For example, MATCH_ID "10045", MyField "M" and InvoiceNo "123456" write
            ' 123456 and "A".
            If Not EmptyString(oInvoice.MATCH_ID) Then
                bInvoiceNotEqualMatchID = False
                'OK! Fakturanummer satt!
                If oInvoice.MyField.Trim = "M" Then
                    If Not EmptyString(oInvoice.InvoiceNo) Then
                        ' Under Option Compare Text this test ignores case, so numbers differing
                        ' only in letter case count as equal.
                        If oInvoice.InvoiceNo.Trim <> oInvoice.MATCH_ID.Trim Then
                            ' Length is taken before trimming, so " 123456" has length 7 and falls
                            ' through to MATCH_ID with type K.
                            If oInvoice.InvoiceNo.Length = 6 Then
                                'The invoiceno contains 6 numeric chars, must be an instNo
                                If vbIsNumeric(oInvoice.InvoiceNo, "0123456789") Then
                                    bInvoiceNotEqualMatchID = True
                                End If
                            End If
                        End If
                    End If
                End If
                If bInvoiceNotEqualMatchID Then
                    'Read Invoice from field InvoiceNo
                    sLine = sLine & oInvoice.InvoiceNo.Trim & ";"
                    'Type of ID = A
                    sLine = sLine & Chr(34) & "A" & Chr(34) & ";"
                Else
                    sLine = sLine & oInvoice.MATCH_ID.Trim & ";"
                    'Type of ID = K
                    sLine = sLine & Chr(34) & "K" & Chr(34) & ";"
                End If

            Else
                'No MATCH_ID
                sLine = sLine & "999999;"

                'Type of ID = A
                sLine = sLine & Chr(34) & "A" & Chr(34) & ";"
            End If


            ' Beløpet
            sAmount = Trim$(Str(oInvoice.MON_InvoiceAmount))
            ' Str uses a period as decimal separator and leaves a leading space for non-negative
            ' values, which Trim$ removes, so 1250.5 becomes "1250.5" and -99 becomes "-99". The
            ' value is the invoice amount, not the payment's transferred amount.
            sLine = sLine & sAmount & ";"

            'Type of currency = B
            sLine = sLine & Chr(34) & "B" & Chr(34) & ";"

            ' Dato
            If dDate > Date.FromOADate(Now.ToOADate - 1000) Then
                ' A date more than 1000 days before now, including an unset Date, is replaced by
                ' today's date; the dots in the format are literal, giving day.month.four-digit
                ' year.
                sLine = sLine & Format(dDate, "dd.MM.yyyy") & ";"
            Else
                sLine = sLine & Format(Now, "dd.MM.yyyy") & ";"
            End If

            ' Kvitteringsnr
            sLine = sLine & Chr(34) & sArchiveRef.Trim & Chr(34) & ";"

            ' Fravreod
            sLine = sLine & sFromAccount & ";"

            ' Tekst
            sFreetextLocal = Replace(Replace(Replace(sFreetextLocal, "|", "1"), Chr(34), vbNullString), ";", ",")
            ' Pipes become "1", double quotes are removed and semicolons become commas, so the
            ' text cannot close a quoted field or add a column.
            sLine = sLine & sFreetextLocal & ";"

            ' Transferannotation "Fra Konto"
            sLine = sLine & oPayment.I_Account & ";"

            ' TransferID
            sLine = sLine & oPayment.Unique_PaymentID

            If bAllIsWritten Then
                ' sett tom streng i retur, og derved unngå skriving til fil
                WriteMySoftCRMTransaction = vbNullString
            Else
                ' The last column, Unique_PaymentID, has no trailing semicolon, so the line ends
                ' with the ID itself.
                WriteMySoftCRMTransaction = sLine
            End If
        End If

    End Function


End Module
