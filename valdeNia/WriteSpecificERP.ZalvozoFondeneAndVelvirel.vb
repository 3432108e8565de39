Option Compare Text
Option Strict Off
Option Explicit On

Imports valdeNia.BabelFiles
Imports valdeNia.Payment
Imports valdeNia.Invoice
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Module WriteSpecificERP

    ''' <summary>
    ''' Appends semicolon-separated lines to sFilenameOut. Accepted payments are grouped by account
    ''' and batch bank reference. Each group can get an "IB" opening line, then one record line per
    ''' invoice from WriteZalvozo_fondeneRecord, then a "UB" closing line. Returns True when nothing
    ''' was thrown; any error comes back as a PaymentException.
    ''' </summary>
    Public Function WriteZalvozo_fondene(ByRef oBabelFiles As valdeNia.BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String) As Boolean

        Dim oFs As Scripting.FileSystemObject
        Dim oFile As Scripting.TextStream
        Dim sOldI_Account As String
        Dim sOldRef As String
        ' dBEDefaultedAmount is the value printed in the UB line. It is overwritten with the
        ' batch's No_Of_Transactions for each accepted payment, so a UB line carries the value
        ' from the last payment written in its group.
        Dim dOldAmount, dBEDefaultedAmount As Double
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim oClient As valdeNia.Client
        Dim oaccount As valdeNia.Account
        Dim oPayment As Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As Freetext
        Dim iPayCounter As Short
        Dim sLine, sVBLine As String
        Dim oFilesetup As FileSetup
        Dim sNarrative As String
        Dim bFoundPayment As Boolean
        Dim sTmp As String
        Dim nCounter As Double
        ' bFileStartWritten is True while an IB line has been written without its UB line. It
        ' guards both the UB line inside the loop and the final one after all files.
        Dim bFileStartWritten As Boolean
        Dim bInvoiceOK As Boolean
        Dim bFoundOKPayment As Boolean
        Dim sGLAccount As String
        Dim bFoundOKAccount As Boolean
        Dim sCurrency As String
        Dim sAccount As String
        Dim sBalanceDate As String
        Dim bMarkFuture As Boolean
        Dim bFoundFuturePayments As Boolean

        Dim dCleanAmount, dAmount As Double

        Try
            bFoundFuturePayments = False
            bMarkFuture = False
            bFileStartWritten = False
            sCurrency = ""
            bInvoiceOK = True

            ' Both remembered keys start empty, so the first accepted payment opens a group unless
            ' its I_Account and its batch REF_Bank are both empty.
            sOldI_Account = ""
            sOldRef = ""

            dOldAmount = 0
            dBEDefaultedAmount = 0
            sBalanceDate = ""
            sAccount = ""

            oFs = New Scripting.FileSystemObject

            ' The file is opened for appending and created if missing, so earlier content stays
            ' and new lines follow it.
            oFile = oFs.OpenTextFile(sFilenameOut, Scripting.IOMode.ForAppending, True)

            ' A first pass over each BabelFile only decides whether it holds any accepted payment.
            ' Files with none are skipped entirely.
            For Each oBabel In oBabelFiles

                bFoundPayment = False

                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        ' Without bMultiFiles every payment is accepted. Otherwise only payments
                        ' whose VB_ClientNo equals sClientNo are accepted, compared without regard
                        ' to case because of Option Compare Text.
                        If Not bMultiFiles Then
                            bFoundPayment = True
                        Else
                            If oPayment.VB_ClientNo = sClientNo Then
                                bFoundPayment = True
                            End If
                        End If
                        If bFoundPayment Then Exit For
                    Next oPayment
                    If bFoundPayment Then Exit For
                Next oBatch

                If bFoundPayment = True Then
                    bMarkFuture = False

                    dAmount = 0
                    ' Each batch is pre-scanned for an accepted payment. Batches without one are
                    ' skipped, and payments that fail the filter are skipped one by one below.
                    For Each oBatch In oBabel.Batches
                        ' Reset per batch so that one batch's result does not carry over to the
                        ' next.
                        bFoundPayment = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bFoundPayment = True
                            Else
                                If oPayment.VB_ClientNo = sClientNo Then
                                    bFoundPayment = True
                                End If
                            End If
                        Next oPayment
                        If bFoundPayment = True Then
                            dCleanAmount = 0
                            For Each oPayment In oBatch.Payments
                                bFoundOKPayment = False
                                If Not bMultiFiles Then
                                    bFoundOKPayment = True
                                Else
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bFoundOKPayment = True
                                    End If
                                End If
                                If bFoundOKPayment Then
                                    ' New account or new statement - close the previous balance and open a new one
                                    If sOldI_Account <> oPayment.I_Account Or sOldRef <> oBatch.REF_Bank Then
                                        ' The closing line reuses the currency, account and date
                                        ' captured when the group was opened.
                                        If bFileStartWritten Then
                                            sLine = ""
                                            sLine = "UB;" & sCurrency & ";" & ConvertFromAmountToString(dBEDefaultedAmount, "", ",") & ";" & sAccount & ";" & sBalanceDate
                                            oFile.WriteLine(sLine)
                                            bFileStartWritten = False
                                        End If
                                        ' An IB line is written only for the two import formats
                                        ' tested here. For any other format no group is opened, so
                                        ' no UB line follows and only record lines are written.
                                        If oBabel.ImportFormat = BabelFiles.FileType.MT940E_Handelbanken Or oBabel.ImportFormat = BabelFiles.FileType.MT940E_Handelbanken_DEBANDCRED Then
                                            sLine = ""
                                            ' The currency is padded on the left with spaces to
                                            ' three characters.
                                            sCurrency = PadLeft(oPayment.MON_InvoiceCurrency, 3, " ")
                                            sBalanceDate = VB6.Format(StringToDate(oBatch.DATE_Production), "DD.MM.YYYY")
                                            sAccount = Trim(oPayment.I_Account)
                                            ' The third field of the IB line is the batch's
                                            ' No_Of_Records, formatted by the same helper as the
                                            ' amounts, with a comma separator.
                                            sLine = "IB;" & sCurrency & ";" & ConvertFromAmountToString(oBatch.No_Of_Records, "", ",") & ";" & sAccount & ";" & sBalanceDate
                                            oFile.WriteLine(sLine)
                                            bFileStartWritten = True
                                        End If
                                        ' The pair is remembered even when no IB line was written,
                                        ' so later payments with the same account and reference do
                                        ' not trigger this block again.
                                        sOldI_Account = oPayment.I_Account
                                        sOldRef = oBatch.REF_Bank
                                    End If
                                    ' This is set after any UB line for the previous group has
                                    ' been written, so the new value only reaches the next UB
                                    ' line.
                                    dBEDefaultedAmount = oBatch.No_Of_Transactions
                                    ' One line per invoice. A payment without invoices writes
                                    ' nothing but is still flagged as exported.
                                    For Each oInvoice In oPayment.Invoices
                                        sLine = WriteZalvozo_fondeneRecord(oBatch, oPayment, oInvoice, oPayment.VB_ClientNo, sGLAccount, False)
                                        oFile.WriteLine(sLine)
                                    Next oInvoice
                                    oPayment.Exported = True
                                End If
                            Next oPayment
                        End If
                    Next oBatch
                End If
            Next oBabel

            ' Closes the last open group after all files, so every IB line written is followed by
            ' a UB line.
            If bFileStartWritten Then
                sLine = ""
                sLine = "UB;" & sCurrency & ";" & ConvertFromAmountToString(dBEDefaultedAmount, "", ",") & ";" & sAccount & ";" & sBalanceDate
                oFile.WriteLine(sLine)
                bFileStartWritten = False
            End If

        Catch ex As Exception

            ' Errors are rethrown with the current payment attached. The Finally still closes the
            ' file, so lines already written stay in it.
            Throw New valdeNia.Payment.PaymentException("Function: WriteZalvozo_fondene" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not oFile Is Nothing Then
                oFile.Close()
                oFile = Nothing
            End If

            If Not oFs Is Nothing Then
                oFs = Nothing
            End If

        End Try

        ' Reached only when nothing was thrown.
        WriteZalvozo_fondene = True

    End Function
    ''' <summary>
    ''' Builds one semicolon-separated record line for a single invoice. Every field, the last
    ''' included, is followed by ';', so the field order must stay fixed.
    ''' </summary>
    Private Function WriteZalvozo_fondeneRecord(ByRef oBatch As valdeNia.Batch, ByRef oPayment As valdeNia.Payment, ByRef oInvoice As valdeNia.Invoice, ByRef sClientNo As String, ByRef sGLAccount As String, ByRef bCounterPost As Boolean) As String
        'Lag haugen av postering
        Dim sLine As String
        Dim sNarrative As String
        Dim oFreeText As valdeNia.Freetext

        sLine = ""
        ' The record type depends on the payment's ImportFormat: 1 gives "OC;" and 2 gives "AG;".
        ' For any other format PayCode decides: "510" gives "OC;", "611" gives "AG;", and anything
        ' else gives "NN;".
        If oPayment.ImportFormat = 1 Then
            sLine = "OC;"
        ElseIf oPayment.ImportFormat = 2 Then
            sLine = "AG;"
        Else
            If oPayment.PayCode = "510" Then
                sLine = "OC;"

            ElseIf oPayment.PayCode = "611" Then
                sLine = "AG;"
            Else
                sLine = "NN;"
            End If
        End If

        sLine = sLine & Trim(oPayment.I_Account) & ";"
        sLine = sLine & VB6.Format(StringToDate(oPayment.DATE_Value), "DD.MM.YYYY") & ";"
        ' The invoice amount is formatted by ConvertFromAmountToString with a comma as the decimal
        ' separator.
        sLine = sLine & ConvertFromAmountToString(oInvoice.MON_InvoiceAmount, "", ",") & ";"
        sLine = sLine & Trim(oInvoice.Unique_Id) & ";"
        sLine = sLine & Trim(oPayment.E_Account) & ";"
        sLine = sLine & Trim(oBatch.REF_Bank) & ";"
        sLine = sLine & Trim(oPayment.REF_Bank1) & ";"
        sLine = sLine & Trim(oPayment.REF_Own) & ";"
        ' Name, both address lines and city are trimmed and cut to 35 characters. The zip code is
        ' only trimmed.
        sLine = sLine & Left(Trim(oPayment.E_Name), 35) & ";"
        sLine = sLine & Left(Trim(oPayment.E_Adr1), 35) & ";"
        sLine = sLine & Left(Trim(oPayment.E_Adr2), 35) & ";"
        sLine = sLine & Trim(oPayment.E_Zip) & ";"
        sLine = sLine & Left(Trim(oPayment.E_City), 35) & ";"

        sNarrative = ""
        ' Freetexts are joined without a separator, and the loop stops once the text passes 50
        ' characters. For example, two 30-character texts give 60 characters, the loop exits, and
        ' the result is trimmed and cut to 50.
        For Each oFreeText In oInvoice.Freetexts
            sNarrative = sNarrative & oFreeText.Text
            If Len(sNarrative) > 50 Then
                Exit For
            End If
        Next oFreeText
        sLine = sLine & Left(Trim(sNarrative), 50) & ";"

        WriteZalvozo_fondeneRecord = sLine

    End Function

    ''' <summary>
    ''' Inserts one database row per final invoice of each accepted payment, using SQL built by
    ''' WriteEurosoftDetailRecord. All rows go into a single transaction, which is committed at the
    ''' end and rolled back on any error. A payment is accepted only if it passes the account and
    ''' client filter and has at least one invoice not matched on GL.
    ''' </summary>
    Public Function WriteVelvirel(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef eTypeofRecords As BabelFiles.TypeofRecords) As Boolean
        Dim oBabel As BabelFile
        Dim oBatch As Batch
        Dim iPayCounter As Short
        Dim sLine, sAccount As String

        Dim nCounter As Double

        Dim oFilesetup As FileSetup
        Dim oaccount As valdeNia.Account
        Dim oClient As valdeNia.Client
        Dim oPayment As Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oFreetext As Freetext

        Dim bFoundPayment As Boolean
        Dim bFoundOKAccount As Boolean
        Dim bFoundOKPayment As Boolean

        Dim iCompany_ID As Integer
        Dim iDBProfile_ID As Short
        Dim sConnString As String
        Dim sMyUID As String, sMyPWD As String
        Dim aERPDBInfo(,,) As String
        Dim aAmountArray() As Double

        Dim oVelvirelDAL As DAL = Nothing
        Dim oDalEDI As DAL = Nothing
        Dim sSQL As String
        Dim iNB As Integer
        Dim bCheckHCP As Boolean
        Dim sErrorString As String

        Dim sGLAccount As String
        Dim sFreeInvNo As String
        Dim nCounterFreeInvNo As Short
        Dim sErrorMessage As String
        Dim dAmount As Double


        Try
            bCheckHCP = False
            iCompany_ID = 1
            iDBProfile_ID = 1

            ' ERP database info is read for company 1 and profile 1. Index (0,1,0) supplies the
            ' user id and (0,2,0) the password.
            aERPDBInfo = bb_utils.GetERPDBInfo(iCompany_ID, iDBProfile_ID, -1)

            sConnString = sFilenameOut
            sMyUID = aERPDBInfo(0, 1, 0)
            sMyPWD = aERPDBInfo(0, 2, 0)
            ' Both replacements work on an upper-cased copy. The user id inserted here is
            ' therefore upper-cased again by the next line, while the password keeps its case.
            sConnString = Replace(UCase(sConnString), "=UID", "=" & sMyUID)
            sConnString = Replace(UCase(sConnString), "=PWD", "=" & sMyPWD)

            ' Two connections are opened to the same company and profile. oDalEDI is handed to
            ' WriteEurosoftDetailRecord, and oVelvirelDAL runs the inserts. A failed connect
            ' throws with the DAL's error message.
            oDalEDI = New DAL
            oDalEDI.TypeOfDB = DAL.DatabaseType.ERPDB
            oDalEDI.Company_ID = iCompany_ID
            oDalEDI.DBProfile_ID = 1
            If oDalEDI.ConnectToDB() = False Then
                Throw New System.Exception(oDalEDI.ErrorMessage)
            End If

            oVelvirelDAL = New DAL
            oVelvirelDAL.TypeOfDB = DAL.DatabaseType.ERPDB
            oVelvirelDAL.Company_ID = iCompany_ID
            oVelvirelDAL.DBProfile_ID = 1
            If oVelvirelDAL.ConnectToDB() = False Then
                Throw New System.Exception(oVelvirelDAL.ErrorMessage)
            End If

            ' bCheckHCP turns True only after the transaction has begun, so the Catch rolls back
            ' only errors raised from this point on.
            oVelvirelDAL.TEST_UseCommitFromOutside = True
            oVelvirelDAL.TEST_BeginTrans()
            bCheckHCP = True

            ' The first pass accepts a BabelFile only if some payment passes the filter and has an
            ' invoice whose MatchType is not MatchedOnGL. A payment whose invoices are all
            ' GL-matched, or that has no invoices, does not count.
            For Each oBabel In oBabelFiles

                bFoundPayment = False
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        If Not bMultiFiles Then
                            bFoundPayment = True
                        Else
                            ' Only export payments from specific company
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bFoundPayment = True
                                    End If
                                Else
                                    ' If VB_ClientNo is not set, just export
                                    ' It's true that something which was supposed to be filtered is exported,
                                    ' but we will pick it up at one time, and be able to correct it.
                                    ' If we don't export it, we wouldn't ever be able to export it
                                    bFoundPayment = True
                                End If
                            End If
                        End If
                        If bFoundPayment = True Then
                            ' The flag is cleared and set again only when a non-GL invoice is
                            ' found, so the account and client test alone is not enough.
                            bFoundPayment = False
                            For Each oInvoice In oPayment.Invoices
                                If oInvoice.MATCH_MatchType <> MatchType.MatchedOnGL Then
                                    bFoundPayment = True
                                    Exit For
                                End If
                            Next oInvoice
                        End If
                        If bFoundPayment Then Exit For
                    Next oPayment
                    If bFoundPayment Then Exit For
                Next oBatch

                If bFoundPayment = True Then

                    dAmount = 0
                    For Each oBatch In oBabel.Batches
                        bFoundPayment = False
                        For Each oPayment In oBatch.Payments
                            If Not bMultiFiles Then
                                bFoundPayment = True
                            Else
                                ' Only export payments from specific company
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bFoundPayment = True
                                        End If
                                    Else
                                        ' If VB_ClientNo is not set, just export
                                        bFoundPayment = True
                                    End If
                                End If
                            End If
                            If bFoundPayment Then
                                bFoundPayment = False
                                For Each oInvoice In oPayment.Invoices
                                    If oInvoice.MATCH_MatchType <> MatchType.MatchedOnGL Then
                                        bFoundPayment = True
                                        Exit For
                                    End If
                                Next oInvoice
                            End If
                            If bFoundPayment Then Exit For
                        Next oPayment
                        ' The final pass also skips payments already flagged as exported, so a
                        ' payment is sent at most once across calls on the same objects.
                        If bFoundPayment = True Then
                            For Each oPayment In oBatch.Payments
                                bFoundOKPayment = False
                                ' only export from from selected account in a multifile-setup
                                If Not oPayment.Exported Then
                                    If Not bMultiFiles Then
                                        bFoundOKPayment = True
                                    Else
                                        ' Only export payments from specific company
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bFoundOKPayment = True
                                                End If
                                            Else
                                                ' If VB_ClientNo is not set, just export
                                                bFoundOKPayment = True
                                            End If
                                        End If
                                    End If
                                End If
                                If bFoundOKPayment Then
                                    bFoundOKPayment = False
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_MatchType <> MatchType.MatchedOnGL Then
                                            bFoundOKPayment = True
                                            Exit For
                                        End If
                                    Next oInvoice
                                End If
                                If bFoundOKPayment = True Then
                                    ' A payment with a zero amount that is not matched gets no
                                    ' row. It is still flagged as exported so later runs pass it
                                    ' by.
                                    If IsEqualAmount(0, oPayment.MON_InvoiceAmount) Then
                                        If oPayment.MATCH_Matched = MatchStatus.NotMatched Then
                                            'Skip to next payment
                                            bFoundOKPayment = False
                                            oPayment.Exported = True
                                        End If
                                    End If
                                End If
                                If bFoundOKPayment Then

                                    sErrorMessage = "Function: WriteVelvirel"
                                    'Include info about this payment in case of an error.
                                    sErrorMessage = "Beneficiary's name: " & oPayment.E_Name & vbCrLf
                                    sErrorMessage = sErrorMessage & "Beneficiary's account: " & oPayment.E_Account & vbCrLf
                                    sErrorMessage = sErrorMessage & "Amount: " & oPayment.MON_InvoiceCurrency & " " & Replace(LTrim(Str(oPayment.MON_InvoiceAmount / 100)), ".", ",") & vbCrLf
                                    sErrorMessage = sErrorMessage & "Payer's account: " & oPayment.I_Account

                                    ' TreatVelvirelGLPostings runs with False before any row is
                                    ' sent for the payment. If it fails, error 1000 carries its
                                    ' message to the Catch, and the transaction is rolled back.
                                    If Not TreatVelvirelGLPostings(oPayment, False, sErrorString) Then
                                        Err.Raise(1000, "WriteVelvirel", sErrorString)
                                    End If

                                    ' The profile lookup runs only when the account differs from
                                    ' the last one found. Otherwise sGLAccount, oClient and
                                    ' bFoundOKAccount keep their values from that lookup.
                                    If oPayment.I_Account <> sAccount Then
                                        If oPayment.VB_ProfileInUse Then
                                            bFoundOKAccount = False
                                            For Each oFilesetup In oBabel.VB_Profile.FileSetups
                                                For Each oClient In oFilesetup.Clients
                                                    For Each oaccount In oClient.Accounts
                                                        If oPayment.I_Account = oaccount.Account Then
                                                            sGLAccount = Trim(oaccount.GLAccount)
                                                            sAccount = oPayment.I_Account
                                                            bFoundOKAccount = True
                                                            Exit For
                                                        End If
                                                    Next oaccount
                                                    If bFoundOKAccount Then
                                                        Exit For
                                                    End If
                                                Next oClient
                                                If bFoundOKAccount Then
                                                    Exit For
                                                End If
                                            Next oFilesetup
                                        End If
                                    End If
                                    ' bFoundOKAccount starts False, so a first payment with no
                                    ' profile in use, or an account missing from every client,
                                    ' raises 12003 and rolls back every row inserted in this call.
                                    If Not bFoundOKAccount Then
                                        Err.Raise(12003, "WriteVelvirel", LRS(12003))
                                    End If


                                    ' sFreeInvNo joins, with a space, the first two freetexts that
                                    ' have a Qualifier below 3 across all original invoices,
                                    ' because the counter is shared. For example, "INV 10" and
                                    ' "INV 11" give "INV 10 INV 11".
                                    nCounterFreeInvNo = 0
                                    sFreeInvNo = ""
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Original Then
                                            For Each oFreetext In oInvoice.Freetexts
                                                If oFreetext.Qualifier < 3 Then
                                                    nCounterFreeInvNo = nCounterFreeInvNo + 1
                                                    If nCounterFreeInvNo = 1 Then
                                                        sFreeInvNo = RTrim(oFreetext.Text)
                                                    ElseIf nCounterFreeInvNo = 2 Then
                                                        sFreeInvNo = sFreeInvNo & " " & RTrim(oFreetext.Text)
                                                    Else
                                                        Exit For
                                                    End If
                                                End If
                                            Next oFreetext
                                        End If
                                    Next oInvoice ' invoice

                                    ' Every final invoice gets a row, including GL-matched ones.
                                    ' The GL test above only decides whether the payment is
                                    ' exported at all.
                                    For Each oInvoice In oPayment.Invoices
                                        'This must be one line per invoice, and not per payment
                                        If oInvoice.MATCH_Final Then
                                            ' oClient is the client from the latest account
                                            ' lookup.
                                            sSQL = WriteEurosoftDetailRecord(oPayment, oInvoice, eTypeofRecords, Trim(Str(iNB)), sFreeInvNo, oClient, oBabel.EDI_MessageNo, oDalEDI)

                                            'Send Detail record to Velvirel
                                            oVelvirelDAL.SQL = sSQL
                                            ' Each statement must affect exactly one row. Any
                                            ' other count raises 34222, and a failed execution
                                            ' throws with the DAL's message; either way the Catch
                                            ' rolls back.
                                            If oVelvirelDAL.ExecuteNonQuery Then
                                                If oVelvirelDAL.RecordsAffected <> 1 Then
                                                    Err.Raise(34222, "WriteVelvirel", "En uventet feil oppstod ved skriving av post til Velvirel." & vbCrLf & "SQL: " & sSQL & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                                End If
                                            Else
                                                Throw New System.Exception(LRSCommon(45002) & vbCrLf & oVelvirelDAL.ErrorMessage)
                                            End If
                                        End If
                                    Next oInvoice

                                    ' The flag is set in memory after all rows of the payment were
                                    ' sent. The rollback in the Catch does not clear it.
                                    oPayment.Exported = True

                                End If
                            Next oPayment
                        End If
                    Next oBatch

                End If
            Next oBabel
            ' A single commit covers every row from every file in this call.
            oVelvirelDAL.TEST_CommitTrans()

        Catch ex As Exception

            ' Rollback is attempted only if the transaction had begun.
            If bCheckHCP Then
                oVelvirelDAL.TEST_Rollback()
            End If

            Throw New valdeNia.Payment.PaymentException("Function: WriteVelvirel" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally

            If Not oClient Is Nothing Then
                oClient = Nothing
            End If
            If Not oaccount Is Nothing Then
                oaccount = Nothing
            End If

            ' Both connections are closed whether the call committed or rolled back.
            If Not oVelvirelDAL Is Nothing Then
                oVelvirelDAL.Close()
                oVelvirelDAL = Nothing
            End If

            If Not oDalEDI Is Nothing Then
                oDalEDI.Close()
                oDalEDI = Nothing
            End If

        End Try

        ' Reached only when nothing was thrown.
        WriteVelvirel = True

    End Function

End Module
