' Writes incoming payments into an ERP database by running SQL templates read from the export
' setup. WriteDatabase_Innbetaling walks files, batches, payments and invoices. At each level it
' decides whether any payment passes the account, client and record-type filters, then fills each
' template's placeholders from the payment data, the clock and the first row of earlier select
' statements. Values read at one level feed every lower level and the final terminate step, so
' statements run strictly in the order initiate, file, batch, payment, terminate. EscapeSqlText
' doubles single quotes in payment values before they are spliced into SQL text.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' With Option Compare Text, every = and &lt;&gt; between strings in this module ignores case,
''' including Select Case. So the account, client-number and special-marker tests match whatever the
''' letter case. The Replace and InStr calls pass CompareMethod.Text explicitly for the same effect.
''' </summary>
Module WriteDatabase
    ''' <summary>
    ''' Exports the payments selected by bMultiFiles, sI_Account, sClientNo and eTypeofRecords
    ''' through the SQL statements configured for the ERP database. The run has four levels:
    ''' initiate once, then file, batch and one statement per invoice, then terminate once.
    ''' The function returns True whenever no exception is thrown. Every failure is rethrown as a
    ''' PaymentException.
    ''' </summary>
    Function WriteDatabase_Innbetaling(ByRef oBabelFiles As BabelFiles, ByRef bMultiFiles As Boolean, ByRef sFilenameOut As String, ByRef iFormat_ID As Short, ByRef sI_Account As String, ByRef sClientNo As String, ByRef eTypeofRecords As BabelFiles.TypeofRecords) As Boolean
        ' Alle opplysninger om det som skal skrives hentes ut i eksportsetup.

        Dim sSQL_I_Parameter1 As String = ""
        Dim sSQL_I_Parameter2 As String = ""
        Dim sSQL_F_Parameter1 As String = ""
        Dim sSQL_F_Parameter2 As String = ""
        Dim sSQL_B_Parameter1 As String = ""
        Dim sSQL_B_Parameter2 As String = ""
        Dim sSQL_P_Parameter1 As String = ""
        Dim sSQL_P_Parameter2 As String = ""
        Dim sSQL_T_Parameter1 As String = ""
        Dim sSQL_T_Parameter2 As String = ""
        ' These are declared outside the Try so that Catch can hand the current payment to the
        ' exception and Finally can clear the others. A failure before the payment loops reaches
        ' Catch with oPayment still Nothing.
        Dim oPayment As Payment
        Dim oClient As Client
        Dim oAccount As Account
        ' Starts as Nothing so Finally can tell whether a connection object was ever created.
        Dim oERPDB As DAL = Nothing

        Try
            ' Company id, format id and profile id are fixed values here; together they pick the
            ' setup rows that GetERPDBInfo returns and the connection profile used below.
            Dim iCompany_ID As Integer = 1
            Dim iRecordsWritten As Integer = 0
            Dim iFormat_ID_Obvitix As Short = 3
            ' The loop below treats index (0, 4, i) as the role name of statement i and (0, 0, i)
            ' as its SQL text, so only the first slice of the first dimension is read.
            Dim aERPArray(,,) As String

            ' ERPDB is not covered by PelnoVik License, so always set that we ar using ERPDB for this program
            aERPArray = bb_utils.GetERPDBInfo(iCompany_ID, iFormat_ID_Obvitix, -1)
            ' Type, company and profile must be set before ConnectToDB. A failed connect throws
            ' with the DAL's own error text, and the Finally block still closes the object.
            oERPDB = New DAL
            oERPDB.TypeOfDB = DAL.DatabaseType.ERPDB
            oERPDB.Company_ID = iCompany_ID
            oERPDB.DBProfile_ID = 1
            ' Open database
            If Not oERPDB.ConnectToDB Then
                Throw New System.Exception(oERPDB.ErrorMessage)
            End If

            Dim dAmount As Double = 0
            Dim bClientOK As Boolean = False
            ' The *_Parameters variables keep each level's select text after filling. Later
            ' EmptyString tests on them decide whether that level's returned values get
            ' substituted. The *_Add_Parameters variables hold the update text being built.
            Dim sSQL_I_Parameters As String = ""
            Dim sSQL_I_Add_Parameters As String = ""
            Dim sSQL_F_Parameters As String = ""
            Dim sSQL_F_Add_Parameters As String = ""
            Dim sSQL_B_Parameters As String = ""
            Dim sSQL_B_Add_Parameters As String = ""
            Dim sSQL_P_Parameters As String = ""
            Dim sSQL_P_Add_Parameters As String = ""
            Dim sSQL_T_Parameters As String = ""
            Dim sSQL_T_Add_Parameters As String = ""

            ' There is one select and one update per level. A role missing from the setup leaves
            ' its variable unassigned, and the matching step below is skipped when EmptyString
            ' finds it empty.
            Dim sSQL_Select_Initiate, sSQL_Update_Initiate As String
            Dim sSQL_Select_File, sSQL_Update_File As String
            Dim sSQL_Select_Batch, sSQL_Update_Batch As String
            Dim sSQL_Select_Payment, sSQL_Update_Payment As String
            Dim sSQL_Select_Terminate, sSQL_Update_Terminate As String

            Dim dFileAmount As Double
            Dim dTotalAmount As Double
            Dim bFileSetupOK As Boolean
            Dim bICLSaldoOK As Boolean
            Dim bOCRPaymentCreated As Boolean
            Dim bExportoBatchPart As Boolean
            Dim bExportoPaymentPart As Boolean
            Dim bAccountFound As Boolean
            Dim sOldI_Account As String
            Dim sClientREC As String
            Dim sClientGL As String
            Dim sFreetext As String
            Dim iTeller As Short
            Dim i As Integer
            Dim oFileSetup As FileSetup
            Dim oBabel As BabelFile
            Dim oBatch As Batch
            Dim oInvoice As Invoice
            Dim oFreetext As Freetext

            ' Find the SQL statements from the setup
            For i = 0 To UBound(aERPArray, 3)
                ' UCase on the role name makes the match case-free. The statement text is
                ' upper-cased too, which turns every placeholder and any quoted literal in a
                ' template into capitals. That is why every placeholder Replace must compare as
                ' text.
                Select Case UCase(aERPArray(0, 4, i))
                    Case "SELECT_INITIATE"
                        sSQL_Select_Initiate = UCase(aERPArray(0, 0, i))
                    Case "UPDATE_INITIATE"
                        sSQL_Update_Initiate = UCase(aERPArray(0, 0, i))
                    Case "SELECT_FILE"
                        sSQL_Select_File = UCase(aERPArray(0, 0, i))
                    Case "UPDATE_FILE"
                        sSQL_Update_File = UCase(aERPArray(0, 0, i))
                    Case "SELECT_BATCH"
                        sSQL_Select_Batch = UCase(aERPArray(0, 0, i))
                    Case "UPDATE_BATCH"
                        sSQL_Update_Batch = UCase(aERPArray(0, 0, i))
                    Case "SELECT_PAYMENT"
                        sSQL_Select_Payment = UCase(aERPArray(0, 0, i))
                    Case "UPDATE_PAYMENT"
                        sSQL_Update_Payment = UCase(aERPArray(0, 0, i))
                    Case "SELECT_TERMINATE"
                        sSQL_Select_Terminate = UCase(aERPArray(0, 0, i))
                    Case "UPDATE_TERMINATE"
                        sSQL_Update_Terminate = UCase(aERPArray(0, 0, i))
                End Select
            Next i


            ' The initiate select runs once, before any file is examined, and only when the setup
            ' supplies it.
            If Not EmptyString(sSQL_Select_Initiate) Then
                sSQL_I_Parameters = sSQL_Select_Initiate
                oERPDB.SQL = sSQL_I_Parameters
                If oERPDB.Reader_Execute(-1) Then
                    Do While oERPDB.Reader_ReadRecord
                        ' A column is read only when the select text names its BBRET alias, so a
                        ' template that returns one value simply leaves the other empty.
                        If InStr(1, sSQL_I_Parameters, "BBRET_I_PARAMETER1", CompareMethod.Text) > 0 Then
                            sSQL_I_Parameter1 = oERPDB.Reader_GetString("BBRET_I_PARAMETER1", True)
                        Else
                            sSQL_I_Parameter1 = ""
                        End If
                        If InStr(1, sSQL_I_Parameters, "BBRET_I_PARAMETER2", CompareMethod.Text) > 0 Then
                            sSQL_I_Parameter2 = oERPDB.Reader_GetString("BBRET_I_PARAMETER2", True)
                        Else
                            sSQL_I_Parameter2 = ""
                        End If
                        Exit Do
                    Loop
                Else
                    ' A failed select aborts the run with the LRSCommon text followed by the DAL's
                    ' error message.
                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oERPDB.ErrorMessage)
                End If
            End If
            ' The initiate update runs once, even when no payment in any file later qualifies.
            If Not EmptyString(sSQL_Update_Initiate) Then
                sSQL_I_Add_Parameters = sSQL_Update_Initiate
                If Not EmptyString(sSQL_I_Parameters) Then
                    ' A placeholder is replaced only when its value is non-empty. An empty or
                    ' missing result leaves the literal placeholder text in the statement sent to
                    ' the database.
                    If sSQL_I_Parameter1 <> "" Then
                        sSQL_I_Add_Parameters = Replace(sSQL_I_Add_Parameters, "BB_I_Parameter1", sSQL_I_Parameter1, , , CompareMethod.Text)
                    End If

                    If sSQL_I_Parameter2 <> "" Then
                        sSQL_I_Add_Parameters = Replace(sSQL_I_Add_Parameters, "BB_I_Parameter2", sSQL_I_Parameter2, , , CompareMethod.Text)
                    End If
                End If
                ' Now is read separately for each placeholder and each statement, so date and time
                ' values can differ slightly between statements of one run.
                sSQL_I_Add_Parameters = Replace(sSQL_I_Add_Parameters, "BB_SysDate", VB6.Format(Now, "YYYYMMDD"), , , CompareMethod.Text)
                sSQL_I_Add_Parameters = Replace(sSQL_I_Add_Parameters, "BB_SysTime", VB6.Format(Now, "hhmmss"), , , CompareMethod.Text)

                oERPDB.SQL = sSQL_I_Add_Parameters
                ' True from ExecuteNonQuery only means the statement ran; affecting zero rows is
                ' treated as an error too. Err.Raise inside the Try is caught by the Catch below
                ' and rewrapped like every other failure.
                If oERPDB.ExecuteNonQuery Then
                    If Not (oERPDB.RecordsAffected > 0) Then
                        Err.Raise(34222, "WriteDatabase_Innbetaling", "En uventet feil oppstod ved skriving av initialiseringsrecord." & vbCrLf & "SQL: " & sSQL_I_Add_Parameters & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                    End If
                Else
                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oERPDB.ErrorMessage)
                End If
            End If

            bICLSaldoOK = True
            sOldI_Account = ""
            sClientREC = "18990000" ' Må settes for å hindre advarsel om variabelen ikke er satt

            ' For each file, this first pass only decides whether any payment qualifies, so
            ' file-level statements run only for files with work to do. The same test is repeated
            ' per batch and again per payment.
            For Each oBabel In oBabelFiles
                bOCRPaymentCreated = False
                For Each oBatch In oBabel.Batches
                    For Each oPayment In oBatch.Payments
                        ' Filter step one: without bMultiFiles every payment passes. Otherwise the
                        ' payment's I_Account must equal sI_Account, or sI_Account must be empty.
                        ' A payment that carries a client number must also equal sClientNo, while
                        ' one without a client number passes. Example: with sI_Account empty and
                        ' sClientNo "5", a payment with client "" passes and one with client "7"
                        ' fails.
                        If (Not bMultiFiles) Then
                            bOCRPaymentCreated = True
                        Else
                            If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                If Len(oPayment.VB_ClientNo) > 0 Then
                                    If oPayment.VB_ClientNo = sClientNo Then
                                        bOCRPaymentCreated = True
                                    End If
                                Else
                                    bOCRPaymentCreated = True
                                End If
                            End If
                        End If
                        ' Filter step two, by record type: OCRonly keeps only payments whose
                        ' PayCode IsOCR accepts. Every other type drops OCR payments and keeps a
                        ' non-OCR payment only if at least one invoice is not MatchedOnGL.
                        ' Example: a non-OCR payment whose two invoices are both MatchedOnGL is
                        ' dropped.
                        If bOCRPaymentCreated Then
                            If eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then
                                If Not IsOCR(oPayment.PayCode) Then
                                    bOCRPaymentCreated = False
                                End If
                            Else
                                If IsOCR(oPayment.PayCode) Then
                                    bOCRPaymentCreated = False
                                Else
                                    bOCRPaymentCreated = False
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then
                                            bOCRPaymentCreated = True
                                            Exit For
                                        End If
                                    Next oInvoice
                                End If
                            End If
                        End If
                        ' The first payment that passes both steps ends the scan of this file. The
                        ' flag is reset once per file and is False whenever the scan continues.
                        If bOCRPaymentCreated Then
                            Exit For
                        End If
                    Next oPayment
                    If bOCRPaymentCreated Then
                        Exit For
                    End If
                Next oBatch

                ' Only the payment loop checks Exported. A file whose qualifying payments were all
                ' exported earlier still gets its file and batch statements.
                If bOCRPaymentCreated Then

                    ' Get some selects and updates for File from the profile!
                    If (Not EmptyString(sSQL_Select_File)) Then
                        sSQL_F_Parameter1 = ""
                        sSQL_F_Parameter2 = ""
                        sSQL_F_Parameters = sSQL_Select_File
                        oERPDB.SQL = sSQL_F_Parameters
                        ' As at the initiate level, only the first row is read, and each column is
                        ' read only when the select names it.
                        If oERPDB.Reader_Execute(-1) Then
                            Do While oERPDB.Reader_ReadRecord
                                If InStr(1, sSQL_F_Parameters, "BBRET_F_PARAMETER1", CompareMethod.Text) > 0 Then
                                    sSQL_F_Parameter1 = oERPDB.Reader_GetString("BBRET_F_PARAMETER1", True)
                                Else
                                    sSQL_F_Parameter1 = ""
                                End If
                                If InStr(1, sSQL_F_Parameters, "BBRET_F_PARAMETER2", CompareMethod.Text) > 0 Then
                                    sSQL_F_Parameter2 = oERPDB.Reader_GetString("BBRET_F_PARAMETER2", True)
                                Else
                                    sSQL_F_Parameter2 = ""
                                End If
                                Exit Do
                            Loop
                        Else
                            ' A failed file select aborts everything still to come, including
                            ' later files.
                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oERPDB.ErrorMessage)
                        End If
                    End If

                    'Update file
                    If Not (EmptyString(sSQL_Update_File)) Then
                        sSQL_F_Add_Parameters = sSQL_Update_File

                        ' Insert paramters from initiate
                        If Not EmptyString(sSQL_I_Parameters) Then
                            If sSQL_I_Parameter1 <> "" Then
                                sSQL_F_Add_Parameters = Replace(sSQL_F_Add_Parameters, "BB_I_Parameter1", sSQL_I_Parameter1, , , CompareMethod.Text)
                            End If

                            If sSQL_I_Parameter2 <> "" Then
                                sSQL_F_Add_Parameters = Replace(sSQL_F_Add_Parameters, "BB_I_Parameter2", sSQL_I_Parameter2, , , CompareMethod.Text)
                            End If
                        End If

                        ' Insert paramters from select file
                        If Not EmptyString(sSQL_F_Parameters) Then
                            If sSQL_F_Parameter1 <> "" Then
                                sSQL_F_Add_Parameters = Replace(sSQL_F_Add_Parameters, "BB_F_Parameter1", sSQL_F_Parameter1, , , CompareMethod.Text)
                            End If

                            If sSQL_F_Parameter2 <> "" Then
                                sSQL_F_Add_Parameters = Replace(sSQL_F_Add_Parameters, "BB_F_Parameter2", sSQL_F_Parameter2, , , CompareMethod.Text)
                            End If
                        End If
                        oERPDB.SQL = sSQL_F_Add_Parameters

                        If oERPDB.ExecuteNonQuery Then
                            ' Zero affected rows raises an error that the Catch turns into a
                            ' PaymentException, ending the run.
                            If Not (oERPDB.RecordsAffected > 0) Then
                                Err.Raise(34222, "WriteDatabase_Innbetaling", "En uventet feil oppstod ved skriving av filoppdatering." & vbCrLf & "SQL: " & sSQL_F_Add_Parameters & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                            End If
                        Else
                            Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oERPDB.ErrorMessage)
                        End If
                    End If


                    dFileAmount = 0

                    ' This batch pass repeats the same two-step filter to find whether this batch
                    ' has at least one qualifying payment before its batch statements run.
                    For Each oBatch In oBabel.Batches
                        bExportoBatchPart = False
                        For Each oPayment In oBatch.Payments
                            If (Not bMultiFiles) Then
                                bExportoBatchPart = True
                            Else
                                If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                    If Len(oPayment.VB_ClientNo) > 0 Then
                                        If oPayment.VB_ClientNo = sClientNo Then
                                            bExportoBatchPart = True
                                        End If
                                    Else
                                        bExportoBatchPart = True
                                    End If
                                End If
                            End If
                            If bExportoBatchPart Then
                                If eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then
                                    If Not IsOCR(oPayment.PayCode) Then
                                        bExportoBatchPart = False
                                    End If
                                Else
                                    If IsOCR(oPayment.PayCode) Then
                                        bExportoBatchPart = False
                                    Else
                                        bExportoBatchPart = False
                                        For Each oInvoice In oPayment.Invoices
                                            If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then
                                                bExportoBatchPart = True
                                                Exit For
                                            End If
                                        Next oInvoice
                                    End If
                                End If
                            End If
                            If bExportoBatchPart Then
                                Exit For
                            End If
                        Next oPayment
                        ' Batch statements run only for batches holding a qualifying payment;
                        ' other batches in the same file are passed over entirely.
                        If bExportoBatchPart Then

                            ' Get some selects and updates for Batch from the profile!
                            If Not EmptyString(sSQL_Select_Batch) Then
                                sSQL_B_Parameter1 = ""
                                sSQL_B_Parameter2 = ""
                                sSQL_B_Parameters = sSQL_Select_Batch
                                oERPDB.SQL = sSQL_B_Parameters
                                If oERPDB.Reader_Execute(-1) Then
                                    Do While oERPDB.Reader_ReadRecord
                                        If InStr(1, sSQL_B_Parameters, "BBRET_B_PARAMETER1", CompareMethod.Text) > 0 Then
                                            sSQL_B_Parameter1 = oERPDB.Reader_GetString("BBRET_B_PARAMETER1", True)
                                        Else
                                            sSQL_B_Parameter1 = ""
                                        End If
                                        If InStr(1, sSQL_B_Parameters, "BBRET_B_PARAMETER2", CompareMethod.Text) > 0 Then
                                            sSQL_B_Parameter2 = oERPDB.Reader_GetString("BBRET_B_PARAMETER2", True)
                                        Else
                                            sSQL_B_Parameter2 = ""
                                        End If
                                        Exit Do
                                    Loop
                                Else
                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oERPDB.ErrorMessage)
                                End If
                            End If

                            'Update bunt
                            If Not (EmptyString(sSQL_Update_Batch)) Then
                                sSQL_B_Add_Parameters = sSQL_Update_Batch

                                ' Insert paramters from initiate
                                If Not EmptyString(sSQL_I_Parameters) Then
                                    If sSQL_I_Parameter1 <> "" Then
                                        sSQL_B_Add_Parameters = Replace(sSQL_B_Add_Parameters, "BB_I_Parameter1", sSQL_I_Parameter1, , , CompareMethod.Text)
                                    End If

                                    If sSQL_I_Parameter2 <> "" Then
                                        sSQL_B_Add_Parameters = Replace(sSQL_B_Add_Parameters, "BB_I_Parameter2", sSQL_I_Parameter2, , , CompareMethod.Text)
                                    End If
                                End If

                                ' Insert paramters from select file
                                If Not EmptyString(sSQL_F_Parameters) Then
                                    If sSQL_F_Parameter1 <> "" Then
                                        sSQL_B_Add_Parameters = Replace(sSQL_B_Add_Parameters, "BB_F_Parameter1", sSQL_F_Parameter1, , , CompareMethod.Text)
                                    End If

                                    If sSQL_F_Parameter2 <> "" Then
                                        sSQL_B_Add_Parameters = Replace(sSQL_B_Add_Parameters, "BB_F_Parameter2", sSQL_F_Parameter2, , , CompareMethod.Text)
                                    End If
                                End If

                                ' Insert paramters from select batch
                                If Not EmptyString(sSQL_B_Parameters) Then
                                    If sSQL_B_Parameter1 <> "" Then
                                        sSQL_B_Add_Parameters = Replace(sSQL_B_Add_Parameters, "BB_B_Parameter1", sSQL_B_Parameter1, , , CompareMethod.Text)
                                    End If

                                    If sSQL_B_Parameter2 <> "" Then
                                        sSQL_B_Add_Parameters = Replace(sSQL_B_Add_Parameters, "BB_B_Parameter2", sSQL_B_Parameter2, , , CompareMethod.Text)
                                    End If
                                End If

                                ' The statement is handed to the DAL only after all substitutions,
                                ' so any placeholder left unreplaced reaches the database as
                                ' literal text.
                                oERPDB.SQL = sSQL_B_Add_Parameters

                                ' As at every level, failure or zero affected rows ends the whole
                                ' run. Statements already executed are not reversed by this
                                ' function.
                                If oERPDB.ExecuteNonQuery Then
                                    If Not (oERPDB.RecordsAffected > 0) Then
                                        Err.Raise(34222, "WriteDatabase_Innbetaling", "En uventet feil oppstod ved skriving av bunt." & vbCrLf & "SQL: " & sSQL_B_Add_Parameters & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                    End If
                                Else
                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oERPDB.ErrorMessage)
                                End If

                            End If

                            bFileSetupOK = False
                            dTotalAmount = 0
                            For Each oPayment In oBatch.Payments
                                bExportoPaymentPart = False
                                ' Payments already marked Exported are skipped, so callers sharing
                                ' these payment objects write each payment at most once.
                                If Not oPayment.Exported Then
                                    If (Not bMultiFiles) Then
                                        bExportoPaymentPart = True
                                    Else
                                        ' This is the same account/client test and record-type
                                        ' test as in the two earlier passes, now deciding for the
                                        ' single payment.
                                        If oPayment.I_Account = sI_Account Or EmptyString(sI_Account) Then
                                            If Len(oPayment.VB_ClientNo) > 0 Then
                                                If oPayment.VB_ClientNo = sClientNo Then
                                                    bExportoPaymentPart = True
                                                End If
                                            Else
                                                bExportoPaymentPart = True
                                            End If
                                        End If
                                    End If
                                    If bExportoPaymentPart Then
                                        If eTypeofRecords = BabelFiles.TypeofRecords.OCRonly Then
                                            If Not IsOCR(oPayment.PayCode) Then
                                                bExportoPaymentPart = False
                                            End If
                                        Else
                                            If IsOCR(oPayment.PayCode) Then
                                                bExportoPaymentPart = False
                                            Else
                                                bExportoPaymentPart = False
                                                For Each oInvoice In oPayment.Invoices
                                                    If oInvoice.MATCH_MatchType <> BabelFiles.MatchType.MatchedOnGL Then
                                                        bExportoPaymentPart = True
                                                        Exit For
                                                    End If
                                                Next oInvoice
                                            End If
                                        End If
                                    End If
                                    If bExportoPaymentPart Then

                                        ' The account lookup runs only when the account differs
                                        ' from the last one found, so consecutive payments to the
                                        ' same account reuse the earlier result.
                                        If oPayment.I_Account <> sOldI_Account Then
                                            If oPayment.VB_ProfileInUse Then
                                                bAccountFound = False
                                                ' The lookup searches every file setup, client and
                                                ' account in the file's profile and stops at the
                                                ' first account whose number equals the payment's
                                                ' I_Account.
                                                For Each oFileSetup In oBabel.VB_Profile.FileSetups
                                                    For Each oClient In oFileSetup.Clients
                                                        For Each oAccount In oClient.Accounts
                                                            If oPayment.I_Account = oAccount.Account Then
                                                                sClientGL = Trim(oAccount.GLAccount)
                                                                sOldI_Account = oPayment.I_Account
                                                                bAccountFound = True
                                                                Exit For
                                                            End If
                                                        Next oAccount
                                                        If bAccountFound Then
                                                            Exit For
                                                        End If
                                                    Next oClient
                                                    If bAccountFound Then
                                                        Exit For
                                                    End If
                                                Next oFileSetup
                                            End If
                                        End If
                                        ' When the profile is not in use, or the account is not in
                                        ' it, bAccountFound keeps its earlier value. If that value
                                        ' is False, the run aborts through the Catch with the LRS
                                        ' message.
                                        If Not bAccountFound Then
                                            Err.Raise(12003, "WriteSI_SIRI", LRS(12003, Nothing, Nothing, Nothing))
                                        End If

                                        ' This collects the text of at most two free-text lines
                                        ' with Qualifier below 3, taken from invoices marked
                                        ' MATCH_Original and joined by one space. Example:
                                        ' qualifying texts "Ref 1  " and "Order 9" give "Ref 1
                                        ' Order 9". A third qualifying line stops the inner loop,
                                        ' and the counter keeps later invoices from adding more.
                                        iTeller = 0
                                        sFreetext = ""
                                        For Each oInvoice In oPayment.Invoices
                                            If oInvoice.MATCH_Original Then
                                                For Each oFreetext In oInvoice.Freetexts
                                                    If oFreetext.Qualifier < 3 Then
                                                        iTeller = iTeller + 1
                                                        If iTeller = 1 Then
                                                            sFreetext = RTrim(oFreetext.Text)
                                                        ElseIf iTeller = 2 Then
                                                            sFreetext = sFreetext & " " & RTrim(oFreetext.Text)
                                                        Else
                                                            Exit For
                                                        End If
                                                    End If
                                                Next oFreetext
                                            End If
                                        Next oInvoice

                                        ' Each invoice of a qualifying payment gets its own select
                                        ' and update. A payment with three invoices therefore
                                        ' produces three update statements and raises the counter
                                        ' by three.
                                        For Each oInvoice In oPayment.Invoices
                                            ' Get some selects and updates for Payment
                                            If Not EmptyString(sSQL_Select_Payment) Then
                                                ' These are cleared per invoice, so a select
                                                ' returning no row leaves the P values empty instead
                                                ' of carrying over the previous invoice's values.
                                                sSQL_P_Parameter1 = ""
                                                sSQL_P_Parameter2 = ""
                                                sSQL_P_Parameters = sSQL_Select_Payment
                                                ' Customer number, invoice number and currency are
                                                ' trimmed, and together with the value date they go
                                                ' through EscapeSqlText. BB_InvoiceIdentifier
                                                ' receives the invoice number as well. Inserted
                                                ' values keep their own case; only the template was
                                                ' upper-cased.
                                                sSQL_P_Parameters = Replace(sSQL_P_Parameters, "BB_CustomerNo", EscapeSqlText(Trim(oInvoice.CustomerNo)), 1, -1, CompareMethod.Text)
                                                sSQL_P_Parameters = Replace(sSQL_P_Parameters, "BB_InvoiceNo", EscapeSqlText(Trim(oInvoice.InvoiceNo)), 1, -1, CompareMethod.Text)
                                                sSQL_P_Parameters = Replace(sSQL_P_Parameters, "BB_InvoiceIdentifier", EscapeSqlText(Trim(oInvoice.InvoiceNo)), 1, -1, CompareMethod.Text)
                                                sSQL_P_Parameters = Replace(sSQL_P_Parameters, "BB_Currency", EscapeSqlText(Trim(oPayment.MON_InvoiceCurrency)), 1, -1, CompareMethod.Text)
                                                ' The amount goes through ConvertFromAmountToString
                                                ' with an empty string and a period as its extra
                                                ' arguments, and it is not passed through
                                                ' EscapeSqlText.
                                                sSQL_P_Parameters = Replace(sSQL_P_Parameters, "BB_Amount", ConvertFromAmountToString(CDbl(oInvoice.MON_InvoiceAmount), "", "."), 1, -1, CompareMethod.Text)
                                                sSQL_P_Parameters = Replace(sSQL_P_Parameters, "BB_ValueDate", EscapeSqlText(oPayment.DATE_Value), 1, -1, CompareMethod.Text)
                                                sSQL_P_Parameters = Replace(sSQL_P_Parameters, "BB_SysDate", VB6.Format(Now, "YYYYMMDD"), , , CompareMethod.Text)
                                                sSQL_P_Parameters = Replace(sSQL_P_Parameters, "BB_SysTime", VB6.Format(Now, "hhmmss"), , , CompareMethod.Text)
                                                oERPDB.SQL = sSQL_P_Parameters
                                                ' Only the first row is read, and each P column only
                                                ' when the select names its BBRET alias.
                                                If oERPDB.Reader_Execute(-1) Then
                                                    Do While oERPDB.Reader_ReadRecord
                                                        If InStr(1, sSQL_P_Parameters, "BBRET_P_PARAMETER1", CompareMethod.Text) > 0 Then
                                                            sSQL_P_Parameter1 = oERPDB.Reader_GetString("BBRET_P_PARAMETER1", True)
                                                        Else
                                                            sSQL_P_Parameter1 = ""
                                                        End If
                                                        If InStr(1, sSQL_P_Parameters, "BBRET_P_PARAMETER2", CompareMethod.Text) > 0 Then
                                                            sSQL_P_Parameter2 = oERPDB.Reader_GetString("BBRET_P_PARAMETER2", True)
                                                        Else
                                                            sSQL_P_Parameter2 = ""
                                                        End If
                                                        Exit Do
                                                    Loop
                                                Else
                                                    ' A failed payment select aborts the run before this
                                                    ' invoice's update, so the payment stays unexported.
                                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oERPDB.ErrorMessage)
                                                End If
                                            End If

                                            'Update payment
                                            If Not (EmptyString(sSQL_Update_Payment)) Then
                                                ' The payment update can use placeholders from all
                                                ' four earlier sources: initiate, file, batch and
                                                ' this invoice's select.
                                                sSQL_P_Add_Parameters = sSQL_Update_Payment

                                                ' Insert paramters from initiate
                                                If Not EmptyString(sSQL_I_Parameters) Then
                                                    If sSQL_I_Parameter1 <> "" Then
                                                        sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_I_Parameter1", sSQL_I_Parameter1, , , CompareMethod.Text)
                                                    End If

                                                    If sSQL_I_Parameter2 <> "" Then
                                                        sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_I_Parameter2", sSQL_I_Parameter2, , , CompareMethod.Text)
                                                    End If
                                                End If

                                                ' Insert paramters from select file
                                                If Not EmptyString(sSQL_F_Parameters) Then
                                                    If sSQL_F_Parameter1 <> "" Then
                                                        sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_F_Parameter1", sSQL_F_Parameter1, , , CompareMethod.Text)
                                                    End If

                                                    If sSQL_F_Parameter2 <> "" Then
                                                        sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_F_Parameter2", sSQL_F_Parameter2, , , CompareMethod.Text)
                                                    End If
                                                End If

                                                ' Insert paramters from select bunt
                                                If Not EmptyString(sSQL_B_Parameters) Then

                                                    ' B values come from the current batch's select and
                                                    ' are substituted only when non-empty, as at the
                                                    ' other levels.
                                                    If sSQL_B_Parameter1 <> "" Then
                                                        sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_B_Parameter1", sSQL_B_Parameter1, , , CompareMethod.Text)
                                                    End If

                                                    If sSQL_B_Parameter2 <> "" Then
                                                        sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_B_Parameter2", sSQL_B_Parameter2, , , CompareMethod.Text)
                                                    End If
                                                End If

                                                ' Insert paramters from select payment
                                                If Not EmptyString(sSQL_P_Parameters) Then
                                                    ' Unlike the other levels, the P values replace
                                                    ' their placeholders even when empty. An invoice
                                                    ' whose select returned nothing therefore gets empty
                                                    ' text where BB_P_Parameter1 and BB_P_Parameter2
                                                    ' stood.
                                                    sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_P_Parameter1", sSQL_P_Parameter1, , , CompareMethod.Text)
                                                    sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_P_Parameter2", sSQL_P_Parameter2, , , CompareMethod.Text)
                                                End If


                                                ' The counter is raised before it is inserted and is
                                                ' never reset between files or batches, so the first
                                                ' invoice written in the run gets 1. It counts only
                                                ' updates actually built; without an update-payment
                                                ' statement it stays 0 and the terminate step is
                                                ' skipped.
                                                iRecordsWritten = iRecordsWritten + 1

                                                ' Insert counter as #detailRecord
                                                sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_InvoiceCounter", Trim(Str(iRecordsWritten)), , , CompareMethod.Text)

                                                ' The update receives the same invoice and payment
                                                ' values as the select, after the level parameters.
                                                ' Because substitutions run in sequence, text
                                                ' inserted earlier is also searched by these later
                                                ' replacements.
                                                sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_CustomerNo", EscapeSqlText(Trim(oInvoice.CustomerNo)), , , CompareMethod.Text)
                                                sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_InvoiceNo", EscapeSqlText(Trim(oInvoice.InvoiceNo)), , , CompareMethod.Text)
                                                sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_InvoiceIdentifier", EscapeSqlText(Trim(oInvoice.InvoiceNo)), , , CompareMethod.Text)
                                                sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_Currency", EscapeSqlText(Trim(oPayment.MON_InvoiceCurrency)), , , CompareMethod.Text)
                                                sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_Amount", ConvertFromAmountToString(CDbl(oInvoice.MON_InvoiceAmount), "", "."), , , CompareMethod.Text)
                                                ' The value date is escaped but not trimmed, unlike
                                                ' the invoice and customer numbers.
                                                sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_ValueDate", EscapeSqlText(oPayment.DATE_Value), , , CompareMethod.Text)
                                                sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_SysDate", VB6.Format(Now, "YYYYMMDD"), , , CompareMethod.Text)
                                                sSQL_P_Add_Parameters = Replace(sSQL_P_Add_Parameters, "BB_SysTime", VB6.Format(Now, "hhmmss"), , , CompareMethod.Text)

                                                oERPDB.SQL = sSQL_P_Add_Parameters

                                                ' Zero affected rows, or a failed execute, aborts
                                                ' the whole run, including files not yet reached.
                                                If oERPDB.ExecuteNonQuery Then
                                                    If Not (oERPDB.RecordsAffected > 0) Then
                                                        Err.Raise(34222, "WriteDatabase_Innbetaling", "En uventet feil oppstod ved skriving av betaling." & vbCrLf & "SQL: " & sSQL_P_Add_Parameters & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                                                    End If
                                                Else
                                                    Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oERPDB.ErrorMessage)
                                                End If

                                            End If

                                        Next oInvoice

                                        ' The payment is marked exported after all its invoices
                                        ' are handled, whether or not an update statement was
                                        ' configured. A failure on any invoice skips this line and
                                        ' leaves the payment unmarked.
                                        oPayment.Exported = True

                                    End If
                                End If

                            Next oPayment

                        End If

                    Next oBatch

                End If ' bOCRPaymentCreated

            Next oBabel

            ' Terminate statements run only if at least one payment update was executed during
            ' this call.
            If iRecordsWritten > 0 Then

                ' Get some selects and updates for Terminate from the profile!
                If Not EmptyString(sSQL_Select_Terminate) Then
                    sSQL_T_Parameter1 = ""
                    sSQL_T_Parameter2 = ""
                    sSQL_T_Parameters = sSQL_Select_Terminate
                    oERPDB.SQL = sSQL_T_Parameters
                    ' Only the first returned row is used, and each T column only when the select
                    ' names its BBRET alias.
                    If oERPDB.Reader_Execute(-1) Then
                        Do While oERPDB.Reader_ReadRecord
                            If InStr(1, sSQL_T_Parameters, "BBRET_T_PARAMETER1", CompareMethod.Text) > 0 Then
                                sSQL_T_Parameter1 = oERPDB.Reader_GetString("BBRET_T_PARAMETER1", True)
                            Else
                                sSQL_T_Parameter1 = ""
                            End If
                            If InStr(1, sSQL_T_Parameters, "BBRET_T_PARAMETER2", CompareMethod.Text) > 0 Then
                                sSQL_T_Parameter2 = oERPDB.Reader_GetString("BBRET_T_PARAMETER2", True)
                            Else
                                sSQL_T_Parameter2 = ""
                            End If
                            Exit Do
                        Loop
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & oERPDB.ErrorMessage)
                    End If
                End If
                'Update
                If Not (EmptyString(sSQL_Update_Terminate)) Then
                    sSQL_T_Add_Parameters = sSQL_Update_Terminate

                    ' Insert paramters from initiate
                    If Not EmptyString(sSQL_I_Parameters) Then
                        If sSQL_I_Parameter1 <> "" Then
                            sSQL_T_Add_Parameters = Replace(sSQL_T_Add_Parameters, "BB_I_Parameter1", sSQL_I_Parameter1, , , CompareMethod.Text)
                        End If

                        If sSQL_I_Parameter2 <> "" Then
                            sSQL_T_Add_Parameters = Replace(sSQL_T_Add_Parameters, "BB_I_Parameter2", sSQL_I_Parameter2, , , CompareMethod.Text)
                        End If
                    End If

                    ' Insert paramters from select file
                    If Not EmptyString(sSQL_F_Parameters) Then
                        If sSQL_F_Parameter1 <> "" Then
                            sSQL_T_Add_Parameters = Replace(sSQL_T_Add_Parameters, "BB_F_Parameter1", sSQL_F_Parameter1, , , CompareMethod.Text)
                        End If

                        If sSQL_F_Parameter2 <> "" Then
                            sSQL_T_Add_Parameters = Replace(sSQL_T_Add_Parameters, "BB_F_Parameter2", sSQL_F_Parameter2, , , CompareMethod.Text)
                        End If
                    End If

                    ' Insert paramters from select terminate
                    If Not EmptyString(sSQL_T_Parameters) Then
                        If sSQL_T_Parameter1 <> "" Then
                            sSQL_T_Add_Parameters = Replace(sSQL_T_Add_Parameters, "BB_T_Parameter1", sSQL_T_Parameter1, , , CompareMethod.Text)
                        End If

                        If sSQL_T_Parameter2 <> "" Then
                            sSQL_T_Add_Parameters = Replace(sSQL_T_Add_Parameters, "BB_T_Parameter2", sSQL_T_Parameter2, , , CompareMethod.Text)
                        End If
                    End If

                    ' Here BB_InvoiceCounter is the run total; for example, two files with 3 and 4
                    ' invoices written give 7.
                    sSQL_T_Add_Parameters = Replace(sSQL_T_Add_Parameters, "BB_InvoiceCounter", Trim(Str(iRecordsWritten)), , , CompareMethod.Text)

                    sSQL_T_Add_Parameters = Replace(sSQL_T_Add_Parameters, "BB_SysDate", VB6.Format(Now, "YYYYMMDD"), , , CompareMethod.Text)
                    sSQL_T_Add_Parameters = Replace(sSQL_T_Add_Parameters, "BB_SysTime", VB6.Format(Now, "hhmmss"), , , CompareMethod.Text)
                    oERPDB.SQL = sSQL_T_Add_Parameters

                    ' A zero-row terminate update fails the call, even though every payment update
                    ' has already run and the payments are marked exported.
                    If oERPDB.ExecuteNonQuery Then
                        If Not (oERPDB.RecordsAffected > 0) Then
                            Err.Raise(34222, "WriteDatabase_Innbetaling", "En uventet feil oppstod ved skriving av avslutningsrecord." & vbCrLf & "SQL: " & sSQL_T_Add_Parameters & vbCrLf & vbCrLf & "PelnoVik avbrytes!")
                        End If
                    Else
                        Throw New System.Exception(LRSCommon(45002, Nothing, Nothing, Nothing) & vbCrLf & oERPDB.ErrorMessage)
                    End If
                End If

            End If

            ' Special for LANVITIX: mark all payments as exported
            If oBabelFiles.Count > 0 Then
                If oBabelFiles.Item(1).Cargo.Special = "LANVITIX_SF" Then
                    For Each oBabel In oBabelFiles
                        For Each oBatch In oBabel.Batches
                            For Each oPayment In oBatch.Payments
                                oPayment.Exported = True
                            Next
                        Next
                    Next
                End If
            End If

        Catch ex As Exception
            ' Every failure, including the Err.Raise errors, leaves as a PaymentException. It
            ' carries the function name, the original message and exception, the payment variable
            ' as it stood at that moment, and sFilenameOut.
            Throw New Payment.PaymentException("Function: WriteDatabase_Innbetaling" & vbCrLf & ex.Message, ex, oPayment, "", sFilenameOut)

        Finally
            ' The connection is closed on both success and failure, including when ConnectToDB
            ' itself failed, because the DAL object exists by then.
            If oERPDB IsNot Nothing Then
                oERPDB.Close()
                oERPDB = Nothing
            End If

            ' These only drop the local references to the profile's client and account objects.
            If Not oClient Is Nothing Then
                oClient = Nothing
            End If
            If Not oAccount Is Nothing Then
                oAccount = Nothing
            End If
        End Try
        ' This is reached only when no exception escaped, so callers see either True or an
        ' exception, never False.
        Return True

    End Function

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal; for example, a'b
    ''' becomes a''b. Nothing yields an empty string instead of failing in Replace.
    ''' </summary>
    Friend Function EscapeSqlText(ByVal sValue As String) As String
        If sValue Is Nothing Then
            Return ""
        End If
        Return Replace(sValue, "'", "''")
    End Function

End Module
