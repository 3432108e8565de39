Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports System.ServiceModel
Imports valdeNia
Imports valdeNia.DAL
Imports System.IO
Imports System.Data.OleDb
Imports System.Linq


Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prepares queries and client options, counts items, releases the current user's locks,
    ''' saves imported files and positions the first payment. It returns True when a payment has
    ''' been positioned, and also when the user stops at the GARDAVEX_HAMAR database check.
    ''' Otherwise it returns False, with lAction and bJustGetOutOfHere telling the caller why.
    ''' Errors raised with Err.Raise are not handled here and reach the caller.
    ''' </summary>
    Public Function Startmatching() As Boolean

        'Window are made active in Sub New - object frmMatchManualLoader
        'Start the matching in Sub New - object frmMatchManualLoader
        frmMATCH_ManualLoader()

        ' This is an exact, case-sensitive comparison against the profile company name.
        If Me.oBabelFiles.VB_Profile.Companyname = "Renlabex Justitia AS" Then
            bThisIsRenlabex = True
        End If

        ' Kan ikke sette denne før vi har lest oppsett:
        ' XOKNET 01.02.2012 added next line because of debt. trans. for Forsyning orange;
        bERPSQLExist = False
        ' On by default. The client checks further down switch it off.
        bCheckIfPaymentIsOpenInERP = True

        ' XNET 14.03.2013 for EVDAREL
        sEvdarelSQLToGetRolle = ""
        bEvdarelMessageboxRoleAlreadyShown = False

        bJustGetOutOfHere = False

        bNoERPConnection = False

        Dim bBbupgrade As Boolean
        bBbupgrade = False
        sOldAccountNo = ""
        sOldClientNo = ""

        Dim bReturnValue As Boolean
        Dim bSQLLoaded As Boolean
        Dim sFilesetupID As String
        Dim lID As Long
        Dim sIDIString As String
        Dim oBabelFile As valdeNia.BabelFile
        Dim oBatch As valdeNia.Batch
        Dim oPayment As valdeNia.Payment
        Dim oInvoice As valdeNia.Invoice
        Dim oLockedBabelFiles As valdeNia.BabelFiles
        Dim iCounter As Integer
        Dim i As Short
        Dim iAnswer As Short
        Dim bSlutt As Boolean


        Call Toolbar_Load()

        ' Runs before the first test of sSpecial below.
        SetSpecialInternal()

        If bManMatchFromERP And bSaveBabelFiles Then

            ' ODIN leaves without numbering, saving or retrieving anything.
            If sSpecial = "ODIN" Then
                lAction = 1
                Startmatching = False
            Else

                sFilesetupID = bb_utils.FindUniqueERPIDInfo(oBabelFiles.VB_Profile.Company_ID)
                If vb_Utils.EmptyString(sFilesetupID) Then
                    ' Without a stored ERP ID base no payment can be numbered, so the run
                    ' stops with error 9900.
                    Err.Raise(9900, "StartMatching", "No unique ID for the ERP System is stated.")
                Else
                    bReturnValue = bb_utils.FindNumericPartOfString(Trim(sFilesetupID), lID, sIDIString)
                End If

                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        For Each oPayment In oBatch.Payments
                            ' if bManMatchFromERP not set manual ID from PelnoVik
                            lID = lID + 1
                            oPayment.Unique_ERPID = sIDIString & lID.ToString
                        Next oPayment
                    Next oBatch
                Next oBabelFile

                ' Stores the last ID handed out so the next run continues after it. With no
                ' payments the counter is written back unchanged.
                bb_utils.UpdateUniqueERPIDInfo(oBabelFiles.VB_Profile.Company_ID, sIDIString & lID.ToString)

                ' The collections are emptied only after a successful save. A failed save
                ' raises 9900 with the collection's error text.
                If oBabelFiles.MATCH_SaveData(False, False, True, False, "", False, False) = False Then
                    Err.Raise(9900, "StartMatching", oBabelFiles.MATCH_ErrorText)
                Else
                    oBabelFiles.MATCH_EmptyCollections()

                    bb_utils.UpdateProgressInBBDB(1400, sFilesetup_ID, oBabelFiles.VB_Profile.Company_ID)
                    bb_utils.UpdateSavedPaymentsMark(oBabelFiles.VB_Profile.Company_ID, sFilesetup_ID, True)

                End If

                ' when used FastMatching additional tasks for automatching/retrieve from ERP
                If sSpecial = "EVDAREL" Or sSpecial = "SERGELNORGE" Then
                    ' The retrieve flags differ per client. Any failure sets lAction to -1,
                    ' shows the error and raises 9900.
                    If oBabelFiles.MATCH_RetrieveData(False, 1, True, False, True, 0, 0, 0) = False Then
                        lAction = -1
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                        Err.Raise(9900, "StartMatching", oBabelFiles.MATCH_ErrorText)
                    Else
                    End If
                ElseIf sSpecial = "GARDAVEX_HAMAR" Then
                    If oBabelFiles.MATCH_RetrieveData(False, 1, True, True, True, 0, 0, 0) = False Then
                        lAction = -1
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                        Err.Raise(9900, "StartMatching", oBabelFiles.MATCH_ErrorText)
                    Else
                    End If
                ElseIf sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "IXDEDOR" Or sSpecial = "RALRAREN_NORGE" Then
                    If oBabelFiles.MATCH_RetrieveData(False, 1, True, True, True, 0, 0, 0) = False Then
                        lAction = -1
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                        Err.Raise(9900, "StartMatching", oBabelFiles.MATCH_ErrorText)
                    Else
                    End If
                Else
                    If oBabelFiles.MATCH_RetrieveData(False, 1, False, True, True, 0, 0, 0) = False Then
                        lAction = -1
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                        Err.Raise(9900, "StartMatching", oBabelFiles.MATCH_ErrorText)
                    Else
                    End If
                End If

                ' For these two clients matched payments stay in the collections. For all
                ' others they are removed after the retrieve.
                If sSpecial <> "MIDERO ENERGI" And sSpecial <> "DALLELIN KRAFT" Then
                    ' Remove all matched payment at ones !
                    If oBabelFiles.MATCH_RemoveMatchedPayments(True) = False Then
                        lAction = -1
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                        Err.Raise(9900, "ExitManual", oBabelFiles.MATCH_ErrorText)
                    Else
                    End If

                Else

                End If
                ' This branch never shows a payment. After numbering, saving and retrieving it
                ' always returns False with lAction 1.
                lAction = 1
                Startmatching = False

            End If

        Else

            ' Before matching starts, the Access database must have primary keys on the
            ' Invoice and Freetext tables.
            If sSpecial = "GARDAVEX_HAMAR" Then
                'Check if GARTEVO's DB-structure is intact
                oGARTEVODal = New DAL
                oGARTEVODal.TypeOfDB = DAL.DatabaseType.BBDB
                bReturnValue = oGARTEVODal.ConnectToDB()
                If Not bReturnValue Then
                    Throw New Exception(oGARTEVODal.ErrorMessage)
                End If
                Dim dbData As OleDbConnection
                ' The connection string is taken from the DAL, whose own connection is closed.
                ' The check runs on this separate connection.
                dbData = New OleDbConnection(oGARTEVODal.Connectionstring)
                oGARTEVODal.Close()
                dbData.Open()

                Dim schemaTable As DataTable
                Dim vbAnswer As MsgBoxResult

                ' The restriction array is catalog, schema, table. No rows means the table has
                ' no primary key.
                schemaTable = dbData.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, New Object() {Nothing, Nothing, "Invoice"})
                If schemaTable.Rows.Count = 0 Then
                    vbAnswer = MsgBox("Det ser ut til at database er ødelagt." & vbCrLf & "Det anbefales at du kontakter Nordlys Systemer." & vbCrLf & vbCrLf & "Ønsker du å fortsette?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "INDEX ØDELAGT!")
                    If vbAnswer = MsgBoxResult.Yes Then
                    Else
                        ' Declining returns True before any query, counter or lock has been
                        ' prepared.
                        dbData.Close()
                        Startmatching = True
                        Exit Function
                    End If
                End If

                schemaTable = dbData.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Primary_Keys, New Object() {Nothing, Nothing, "Freetext"})
                If schemaTable.Rows.Count = 0 Then
                    vbAnswer = MsgBox("Det ser ut til at database er ødelagt." & vbCrLf & "Det anbefales at du kontakter Nordlys Systemer." & vbCrLf & vbCrLf & "Ønsker du å fortsette?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "INDEX ØDELAGT!")
                    If vbAnswer = MsgBoxResult.Yes Then
                    Else
                        dbData.Close()
                        Startmatching = True
                        Exit Function
                    End If
                End If
                dbData.Close()
            End If

            Call setMatchedColumns()

            ' Finn ERP-info som kan brukes oftere enn ved hver matchet record;
            aQueryArray = bb_utils.GetERPDBInfo(oBabelFiles.VB_Profile.Company_ID, 2, -1)
            aVerificationArray = bb_utils.GetERPDBInfo(oBabelFiles.VB_Profile.Company_ID, 4, -1)
            If vb_Utils.Array_IsEmpty(aVerificationArray) Then
                bVerificationExists = False
            Else
                ' Only an array whose third dimension reaches index 1 or more turns validation
                ' on. A single entry at index 0 does not.
                If UBound(aVerificationArray, 3) > 0 Then
                    bVerificationExists = True
                    PrepareValidation()
                Else
                    bVerificationExists = False
                End If
            End If

            'XNET 14.03.2013 for EVDAREL
            If sSpecial = "EVDAREL" Then
                bCheckIfPaymentIsOpenInERP = False ' do not check for open items against ERP
                ' have to check thru all SQL to see which is for Rolle party
                For iCounter = 0 To UBound(aQueryArray, 3)
                    ' 04.03.2014 - changed to .Rolle as in QUERY within .BAT
                    If Val(aQueryArray(0, 1, iCounter)) = 201 Then
                        bERPSQLExist = True
                        sEvdarelSQLToGetRolle = aQueryArray(iERPArrayIndex, 0, iCounter)
                        Exit For
                    End If
                Next iCounter

                If vb_Utils.EmptyString(sEvdarelSQLToGetRolle) Then
                    Err.Raise(33301, "StartMatching", "Det er ikke angitt noe SQL for å sjekke roller på en sak.")
                End If

            ElseIf sSpecial = "GARTEVO" Or sSpecial = "TORSATIA" Or sSpecial = "BKK_AGRESSO" Then
                bCheckIfPaymentIsOpenInERP = False ' do not check for open items against ERP
            End If

            If sSpecial = "ARKIV" Then
                bCheckIfPaymentIsOpenInERP = False
            End If
            If sSpecial = "SG FINANS" Or sSpecial = "MIDERO ENERGI" Or sSpecial = "DALLELIN KRAFT" Or sSpecial = "ODIN" Then
                bCheckIfPaymentIsOpenInERP = False ' Always import babelfile into PelnoVik for these clients, and open items
            End If
            If sSpecial = "XDEMO" Or sSpecial = "AKTIV_KAPITAL" Or sSpecial = "UPDAYTOTALS" Or sSpecial = "VISMA_COLLECTORS" Or sSpecial = "GARDAVEX_HAMAR" Or sSpecial = "OBTAFEN_PORTEFOLJE" Or sSpecial = "IXDEDOR" Or sSpecial = "RALRAREN_NORGE" Then
                bCheckIfPaymentIsOpenInERP = False ' Always import Visma Collectors-files into PelnoVik
            End If
            If sSpecial = "ODIN" Or sSpecial = "ALNETRO" Or sSpecial = "ALNETRO_UK" Then
                bCheckIfPaymentIsOpenInERP = False
            End If

            ' Reset here, so any value set earlier in this method, the EVDAREL query search
            ' included, is decided again from aQueryArray below.
            bERPSQLExist = False
            If Not vb_Utils.Array_IsEmpty(aQueryArray) Then
                ' Updated 15.09.2008 - changed in UI
                'UPGRADE_WARNING: Couldn't resolve default property of object aQueryArray. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If bManMatchFromERP Then
                    'UPGRADE_WARNING: Couldn't resolve default property of object aQueryArray. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If bCheckIfPaymentIsOpenInERP Then
                        ' There is no Exit For here, so when several queries share type 8 or
                        ' type 9 the last one wins. The type 201 search above keeps the first
                        ' instead.
                        For iCounter = 0 To UBound(aQueryArray, 3)
                            If Val(aQueryArray(0, 1, iCounter)) = 8 Then
                                bERPSQLExist = True
                                sCheckERPSQL = aQueryArray(iERPArrayIndex, 0, iCounter)
                            End If
                            If Val(aQueryArray(0, 1, iCounter)) = 9 Then
                                bERPSQLExist = True
                                sRetrieveAllFromERPSQL = aQueryArray(iERPArrayIndex, 0, iCounter)
                            End If
                        Next iCounter
                        ' Without a type 8 or 9 query the open-item check is turned off.
                        ' bERPSQLExist is still set, so manual matching runs on the payments
                        ' read from the PelnoVik data.
                        If Not bERPSQLExist Then
                            bCheckIfPaymentIsOpenInERP = False
                            'No SQL stated. Read the payment from babelFiles and let the user Unlock the item once matched
                            bERPSQLExist = True
                        End If

                    Else
                        sCheckERPSQL = ""
                        bERPSQLExist = True
                    End If
                Else
                    bERPSQLExist = False
                End If
            Else
                'Yes, we define this as if the connection to the ERP doesn't function
                bNoERPConnection = True
            End If

            ' Sep29-2020
            If sSpecial = "NFR" Then
                bCheckIfPaymentIsOpenInERP = False
                bERPSQLExist = True
                bNoERPConnection = True
            End If

            ' Have to Check if there are items to be matched !
            lRealInvoiceCounter = 1
            lTotalNoOfPayments = 0
            lNoOfMatched = 0
            ' Without saved files the counts come from the database. bBbupgrade starts False
            ' and only this call can change it.
            If Not bSaveBabelFiles Then
                'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles().VB_Profile.Company_ID. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                bReturnValue = bb_utils.CountMatchedItems(oBabelFiles.VB_Profile.Company_ID, lTotalNoOfPayments, lNoOfMatched, bBbupgrade)
            Else
                bSlutt = False
                For Each oBabelFile In oBabelFiles
                    For Each oBatch In oBabelFile.Batches
                        If oBatch.Payments.Count > 0 Then
                            ' A batch is classed by the PayCode of its first payment only. OCR
                            ' and autogiro batches are left out of the count unless
                            ' bAlsoMatchOCR is set. Item is 1-based, hence the Count check
                            ' first.
                            If (vb_Utils.IsOCR(oBatch.Payments.Item(1).PayCode) Or vb_Utils.IsAutogiro(oBatch.Payments.Item(1).PayCode)) And bAlsoMatchOCR = False Then
                                'Have to check for matched if not autogiro or AlsoMatchOCR is true
                            Else
                                For Each oPayment In oBatch.Payments

                                    ' XNET 15.04.2013 some changes related to lGroup_ID etc.
                                    ' v2.1.0.2
                                    If Not bSlutt Then
                                        If oPayment.MATCH_Matched = BabelFiles.MatchStatus.Matched Then
                                            bSlutt = True
                                        ElseIf oPayment.MATCH_Matched = BabelFiles.MatchStatus.PartlyMatched Then
                                            bSlutt = True
                                        End If
                                    End If
                                    ' This counts invoices, not payments, and only those
                                    ' marked MATCH_Final. Two payments with 3 and 2 final
                                    ' invoices, 4 of them matched, give lTotalNoOfPayments 5
                                    ' and lNoOfMatched 4.
                                    For Each oInvoice In oPayment.Invoices
                                        If oInvoice.MATCH_Final Then
                                            lTotalNoOfPayments = lTotalNoOfPayments + 1
                                            If oInvoice.MATCH_Matched Then
                                                lNoOfMatched = lNoOfMatched + 1
                                            End If
                                        End If
                                    Next oInvoice
                                Next oPayment
                            End If
                        End If
                    Next oBatch
                Next oBabelFile
            End If

            If Not oBabelFile Is Nothing Then
                ' For ODIN in Oslo the total is recounted per payment instead of per final
                ' invoice, while lNoOfMatched keeps the invoice-based count from above.
                ' Excluded payments get StatusCode -1.
                If sSpecial = "ODIN" And oBabelFile.VB_Profile.CompanyCity.ToUpper = "OSLO" Then
                    lTotalNoOfPayments = 0
                    For Each oBabelFile In oBabelFiles
                        For Each oBatch In oBabelFile.Batches
                            For Each oPayment In oBatch.Payments
                                If oPayment.PayCode = "603" Or (oPayment.E_Account = "47503034081" And oPayment.E_Name = "SPAREBANK 1 VERDIPAPIRSERVICE AS") Then
                                    ' Not included
                                    oPayment.StatusCode = -1
                                ElseIf oPayment.PayCode = "603" Or (oPayment.E_Account = "47503034081" And oPayment.UltimateE_Name = "SPAREBANK 1 VERDIPAPIRSERVICE AS") Then
                                    ' Not included
                                    oPayment.StatusCode = -1
                                Else
                                    lTotalNoOfPayments = lTotalNoOfPayments + 1
                                End If
                            Next oPayment
                        Next oBatch
                    Next oBabelFile
                End If
            End If

            '21.09.2020 - If nothing to match from file - quit ! (Ixdedor)
            If lTotalNoOfPayments = 0 And Not bManMatchFromERP And Not bSlutt Then

                MsgBox(LRS(60226, Nothing, Nothing, Nothing), MsgBoxStyle.Information)
                bJustGetOutOfHere = True
                Startmatching = False
                lAction = 1
            ElseIf lNoOfMatched = lTotalNoOfPayments And Not bManMatchFromERP And Not bSlutt And Not bBbupgrade Then
                MsgBox(LRS(60148, Nothing, Nothing, Nothing), MsgBoxStyle.Information)
                ' All final invoices are already matched. Locks are still released and files
                ' saved before the first payment is shown.
                Dim vLockArray As Object = FindPaymentsLocked(True, False)

                'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray(0, ?). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Not vb_Utils.Array_IsEmpty(vLockArray) Then
                    ' i is a Short, so a lock array whose second dimension goes past 32767
                    ' overflows when the loop bound is converted.
                    For i = 0 To UBound(vLockArray, 2)
                        'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray(3, ?). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray(0, ?). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        If Environ("Username") = vLockArray(0, i) Then
                            ' A fresh collection is made for each lock and used only to show
                            ' payee and amount in the question. It is dropped after each lock.
                            oLockedBabelFiles = New BabelFiles
                            'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray(2, ?). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray(3, ?). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray(4, ?). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.VB_Profile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.VB_Profile.Company_ID. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            oLockedBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, Val(vLockArray(2, i)), Val(vLockArray(3, i)), Val(vLockArray(4, i)))
                            'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            If oLockedBabelFiles.Count > 0 Then
                                'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.Item().Batches. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                If Not oLockedBabelFiles.Item(1).Batches Is Nothing Then
                                    'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.Item().Batches(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    If Not oLockedBabelFiles.Item(1).Batches(1).Payments Is Nothing Then
                                        'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.Item().Batches().Payments(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                        iAnswer = MsgBox(LRS(15602, oLockedBabelFiles.Item(1).Batches(1).Payments(1).E_Name, vb_Utils.ConvertFromAmountToString(oLockedBabelFiles.Item(1).Batches(1).Payments(1).MON_InvoiceAmount, ".", ","), Nothing), MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(15603, Nothing, Nothing, Nothing))
                                        ' Yes releases the lock. No leaves at once with False
                                        ' and bJustGetOutOfHere set, so locks later in the
                                        ' array are not touched.
                                        If iAnswer = MsgBoxResult.Yes Then
                                            'UnLock the item
                                            UnlockPayment(Val(vLockArray(2, i)), Val(vLockArray(3, i)), Val(vLockArray(4, i)), False)
                                        Else
                                            bJustGetOutOfHere = True
                                            Startmatching = False
                                            Cursor.Current = System.Windows.Forms.Cursors.Default
                                            Exit Function
                                        End If
                                    Else
                                        ' When the locked payment cannot be loaded, the lock
                                        ' is released without asking.
                                        UnlockPayment(Val(vLockArray(2, i)), Val(vLockArray(3, i)), Val(vLockArray(4, i)), False)
                                    End If
                                Else
                                    UnlockPayment(Val(vLockArray(2, i)), Val(vLockArray(3, i)), Val(vLockArray(4, i)), False)
                                End If
                            End If
                            oLockedBabelFiles = Nothing
                        End If
                    Next i
                End If

                If Not bManMatchFromERP Then
                    If bSaveBabelFiles Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        If oBabelFiles.MATCH_SaveData(False, False, False, False, "", False, False) = False Then
                            Err.Raise(9900, "StartMatching", oBabelFiles.MATCH_ErrorText)
                        Else
                            oBabelFiles.MATCH_EmptyCollections()

                            bb_utils.UpdateProgressInBBDB(1400, sFilesetup_ID, oBabelFiles.VB_Profile.Company_ID)
                            bb_utils.UpdateSavedPaymentsMark(oBabelFiles.VB_Profile.Company_ID, sFilesetup_ID, True)
                        End If

                    Else
                        bb_utils.UpdateProgressInBBDB(1400, sFilesetup_ID, oBabelFiles.VB_Profile.Company_ID)
                        bb_utils.UpdateSavedPaymentsMark(oBabelFiles.VB_Profile.Company_ID, sFilesetup_ID, True)

                    End If

                    'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If oBabelFiles.MATCH_FirstPayment(False, False, False) Then

                        ' The SQLs are chosen by the receiving account of the first payment in
                        ' the collection.
                        bSQLLoaded = LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account)
                        If Not bSQLLoaded Then
                            ExitManual(True, False)
                        End If

                        'Changed 15.09.2008
                        If bb_utils.IsPaymentLocked(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches(1).Index, oBabelFiles.Item(1).Batches(1).Payments(1).Index, bManMatchFromERP) Then
                            Call NextItem(False)
                        End If

                        Call ShowData(True)
                    Else
                        'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.MATCH_ErrorText. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                    End If 'End MATCH_FirstPayment
                    ' Set only after a payment has been positioned.
                    oBabelFiles.MyUserID = Environ("Username")
                    Startmatching = True
                Else
                    ' Even when no payment is shown, imported files are saved and the same
                    ' progress step as the other paths is stored.
                    Startmatching = False

                    ' HERE WE MUST SAVE THE FILE, BUT COUNTERS ARE ALREADY WRONG

                    ' If the user is not allowed to manually match and save - then we have to save here
                    If bSaveBabelFiles Then

                        If oBabelFiles.MATCH_SaveData(False, False, False, False, "", False, False) = False Then
                            Err.Raise(9900, "StartMatching", oBabelFiles.MATCH_ErrorText)
                        Else
                            oBabelFiles.MATCH_EmptyCollections()

                            bb_utils.UpdateProgressInBBDB(1400, sFilesetup_ID, oBabelFiles.VB_Profile.Company_ID)
                            bb_utils.UpdateSavedPaymentsMark(oBabelFiles.VB_Profile.Company_ID, sFilesetup_ID, True)

                        End If
                    Else

                        bb_utils.UpdateProgressInBBDB(1400, sFilesetup_ID, oBabelFiles.VB_Profile.Company_ID)
                        bb_utils.UpdateSavedPaymentsMark(oBabelFiles.VB_Profile.Company_ID, sFilesetup_ID, True)

                    End If
                End If
                ' AGAIN - THE BELOW FUNCTION FOR BOTH ERP and not ERP

                ' AND STOP HERE :-))
            Else

                'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                Dim vLockArray As Object = FindPaymentsLocked(True, False)

                'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray(0, ?). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If Not vb_Utils.Array_IsEmpty(vLockArray) Then
                    For i = 0 To UBound(vLockArray, 2)
                        'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray(3, ?). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        'UPGRADE_WARNING: Couldn't resolve default property of object vLockArray(0, ?). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        If Environ("Username") = vLockArray(0, i) Then
                            oLockedBabelFiles = New BabelFiles
                            'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.VB_Profile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.VB_Profile.Company_ID. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            oLockedBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, Val(vLockArray(2, i)), Val(vLockArray(3, i)), Val(vLockArray(4, i)))
                            'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFile. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            If oLockedBabelFiles.Count > 0 Then
                                'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.Item().Batches. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                If Not oLockedBabelFiles.Item(1).Batches Is Nothing Then
                                    'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.Item().Batches(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                    If Not oLockedBabelFiles.Item(1).Batches(1).Payments Is Nothing Then
                                        'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.Item().Batches().Payments(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                        iAnswer = MsgBox(LRS(15602, oLockedBabelFiles.Item(1).Batches(1).Payments(1).E_Name, vb_Utils.ConvertFromAmountToString(oLockedBabelFiles.Item(1).Batches(1).Payments(1).MON_InvoiceAmount, ".", ","), Nothing), MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(15603, Nothing, Nothing, Nothing))
                                        If iAnswer = MsgBoxResult.Yes Then
                                            'UnLock the item
                                            UnlockPayment(Val(vLockArray(2, i)), Val(vLockArray(3, i)), Val(vLockArray(4, i)), False)
                                        Else
                                            bJustGetOutOfHere = True
                                            Startmatching = False
                                            Cursor.Current = System.Windows.Forms.Cursors.Default
                                            Exit Function
                                        End If
                                    Else
                                        UnlockPayment(Val(vLockArray(2, i)), Val(vLockArray(3, i)), Val(vLockArray(4, i)), False)
                                    End If
                                Else
                                    UnlockPayment(Val(vLockArray(2, i)), Val(vLockArray(3, i)), Val(vLockArray(4, i)), False)
                                End If
                            End If
                            oLockedBabelFiles = Nothing
                        End If
                    Next i
                End If


                If Not bManMatchFromERP Then
                    If bSaveBabelFiles Then
                        If oBabelFiles.MATCH_SaveData(False, False, False, False, "", False, False) = False Then
                            Err.Raise(9900, "StartMatching", oBabelFiles.MATCH_ErrorText)
                        Else
                            oBabelFiles.MATCH_EmptyCollections()

                            bb_utils.UpdateProgressInBBDB(1400, sFilesetup_ID, oBabelFiles.VB_Profile.Company_ID)
                            bb_utils.UpdateSavedPaymentsMark(oBabelFiles.VB_Profile.Company_ID, sFilesetup_ID, True)

                        End If
                    Else
                        bb_utils.UpdateProgressInBBDB(1400, sFilesetup_ID, oBabelFiles.VB_Profile.Company_ID)
                        bb_utils.UpdateSavedPaymentsMark(oBabelFiles.VB_Profile.Company_ID, sFilesetup_ID, True)
                    End If

                    If Mid(sSpecial, 1, 4) = "ZENRITEC" Then
                        ZENRITEC_CheckAutoMatchedForDate()
                    End If


                    ' The default filter is tried first. When it finds nothing, the search is
                    ' repeated with FilterType "ALL", and the filter is set back to
                    ' "ANONYMOUS" afterwards whatever the result.
                    If oBabelFiles.MATCH_FirstPayment(False, True, False) Then
                        bSQLLoaded = LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account)
                        If Not bSQLLoaded Then
                            ExitManual(True, False)
                        End If
                        If bb_utils.IsPaymentLocked(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches(1).Index, oBabelFiles.Item(1).Batches(1).Payments(1).Index, bManMatchFromERP) Then
                            Call NextItem(False)
                        End If

                        Call ShowData(True)
                    Else
                        oBabelFiles.FilterType = "ALL"
                        If oBabelFiles.MATCH_FirstPayment(False, False, True) Then
                            bSQLLoaded = LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account)
                            If Not bSQLLoaded Then
                                ExitManual(True, False)
                            End If

                            Call ShowData(True)
                        Else
                            'UPGRADE_WARNING: Couldn't resolve default property of object oBabelFiles.MATCH_ErrorText. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            lblError.Text = oBabelFiles.MATCH_ErrorText
                        End If
                        oBabelFiles.FilterType = "ANONYMOUS"
                    End If
                    oBabelFiles.MyUserID = Environ("Username")
                    Startmatching = True
                Else

                    'Temporary fix Nov 13 2018
                    'Can't match all items in Gardavex if user has started several matching-instances
                    mnuCoordinateORandBBDB.Enabled = True
                    ' END Temporary fix


                    If oBabelFiles.MATCH_FirstPayment(True, True, False) Then
                        ' bContinue is declared inside this block, so it is set False before
                        ' each use.
                        Dim bContinue As Boolean

                        If bERPSQLExist Then

                            bContinue = False

                            bSQLLoaded = LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account)
                            If Not bSQLLoaded Then
                                ExitManual(True, False)
                            End If
                            ' A payment is shown only when it is still open in the ERP system
                            ' and not locked. Otherwise NextItem(True) looks for the next one.
                            If bb_utils.CheckIfPaymentIsOpenInERP(oBabelFiles.Item(1).Batches(1).Payments(1), oClient, sCheckERPSQL, bCheckIfPaymentIsOpenInERP, True, Nothing, 0) Then

                                '11.12.15 - Check if the payment is locked before we show the payment
                                If bb_utils.IsPaymentLocked(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches(1).Index, oBabelFiles.Item(1).Batches(1).Payments(1).Index, bManMatchFromERP) Then
                                    bContinue = False
                                Else
                                    bContinue = True
                                    Call ShowData(True)

                                    oBabelFiles.MyUserID = Environ("Username")
                                    Startmatching = True
                                End If
                            Else
                                bContinue = False
                            End If

                            If Not bContinue Then
                                If NextItem(True) Then
                                    Call ShowData(True)
                                    oBabelFiles.MyUserID = Environ("Username")
                                    Startmatching = True
                                Else
                                    ' When no further payment qualifies, Yes restarts from the
                                    ' first payment of the unfiltered search with the same
                                    ' checks. No sets oBabelFiles to Nothing, so callers must
                                    ' not use it after a False result.
                                    iAnswer = MsgBox(LRS(15604, Nothing, Nothing, Nothing), MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(15605, Nothing, Nothing, Nothing))
                                    If iAnswer = MsgBoxResult.Yes Then
                                        If oBabelFiles.MATCH_FirstPayment(False, False, False) Then
                                            If bb_utils.CheckIfPaymentIsOpenInERP(oBabelFiles.Item(1).Batches(1).Payments(1), oClient, sCheckERPSQL, bCheckIfPaymentIsOpenInERP, True, Nothing, 0) Then
                                                '11.12.15 - Check if the payment is locked before we show the payment
                                                If bb_utils.IsPaymentLocked(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches(1).Index, oBabelFiles.Item(1).Batches(1).Payments(1).Index, bManMatchFromERP) Then
                                                    bContinue = False
                                                Else
                                                    bContinue = True
                                                    Call ShowData(True)
                                                    oBabelFiles.MyUserID = Environ("Username")
                                                    Startmatching = True
                                                End If
                                            Else
                                                bContinue = False
                                            End If

                                            If Not bContinue Then

                                                If NextItem(True) Then
                                                    Call ShowData(True)
                                                    oBabelFiles.MyUserID = Environ("Username")
                                                    Startmatching = True
                                                Else
                                                    Startmatching = False
                                                End If
                                            End If

                                        Else
                                            ' No item in filtered collection
                                            oBabelFiles = Nothing
                                            Startmatching = False
                                            Cursor.Current = System.Windows.Forms.Cursors.Default
                                        End If
                                    Else
                                        oBabelFiles = Nothing
                                        Startmatching = False
                                        Cursor.Current = System.Windows.Forms.Cursors.Default
                                    End If

                                End If
                            Else

                            End If
                        Else
                            ' bERPSQLExist can only be False here when the ERP query array was
                            ' empty and the client is not NFR, because every other path with
                            ' bManMatchFromERP set leaves it True.
                            Startmatching = False
                            MsgBox(LRS(19722, Nothing, Nothing, Nothing), MsgBoxStyle.Information, LRS(19723, Nothing, Nothing, Nothing))
                        End If
                    Else
                        ' This falls back to FilterType "ALL". Unlike the path without ERP,
                        ' the filter is not set back afterwards.
                        oBabelFiles.FilterType = "ALL"
                        If oBabelFiles.MATCH_FirstPayment(True, False, False) Then
                            If bERPSQLExist Then
                                bSQLLoaded = LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account)
                                If Not bSQLLoaded Then
                                    ExitManual(True, False)
                                End If
                                Call ShowData(True)
                                oBabelFiles.MyUserID = Environ("Username")

                                '12.05.2020 - for OCRS only
                                DeActivate_Activate_Controls(False)

                                Startmatching = True
                            Else
                                Startmatching = False
                                MsgBox(LRS(19722, Nothing, Nothing, Nothing), MsgBoxStyle.Information, LRS(19723, Nothing, Nothing, Nothing))
                            End If
                        Else
                            lblError.Text = oBabelFiles.MATCH_ErrorText
                            Call EmptyLabelsInTheForm()
                            MsgBox(oBabelFiles.MATCH_ErrorText, MsgBoxStyle.Exclamation)
                            Startmatching = False
                        End If
                    End If

                End If

            End If
        End If

    End Function
End Class
