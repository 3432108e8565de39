Option Strict Off

Imports System.ComponentModel
Imports System.Threading

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    Public WithEvents cmbGARTEVOSetCode As System.Windows.Forms.ComboBox

    Private oGARTEVODal As valdeNia.DAL

    'Toolbar constants

    ''' <summary>
    ''' Loads client, posting accounts, KID texts, ERP connection and search names for the given
    ''' account. It returns False after a message when no client matches the account. Other failures
    ''' are raised as errors.
    ''' </summary>
    Public Function LoadSQLs_OLD(ByRef sAccount As String) As Boolean
        Dim i As Integer
        Dim bFound As Boolean
        Dim bGetNewUserInfo As Boolean
        Dim sUser As String
        Dim sPWD As String
        Dim sSQL As String

        LoadSQLs_OLD = True

        ' All loading happens only when the account differs from the last call. Repeating the same
        ' account returns True without touching client, SQLs or connections.
        If sOldAccountNo <> sAccount Then
            sOldAccountNo = sAccount

            ' Retrieve information about the client from the database
            oClient = Start.FindClient(CType(oBabelFiles.VB_Profile, valdeNia.Profile), oBabelFiles.Item(1).VB_FileSetupID, sOldAccountNo, _
            oBabelFiles.Item(1).FilenameIn, oBabelFiles.Item(1).VB_FilenameInNo, False)

            If Not oClient Is Nothing Then

                ' For this special, client 901 clears sOldClientNo, so the client block below runs
                ' again even when the client number has not changed.
                If sSpecial = "VISMA_COLLECTORS" Then
                    If oClient.ClientNo = "901" Then
                        ' do NOT try to load new Client if 
                        sOldClientNo = ""
                    End If
                End If

                ' The client-level setup below runs only when the client number changes, so
                ' several accounts of one client share the same SQLs and connection.
                If sOldClientNo <> oClient.ClientNo Then
                    sOldClientNo = oClient.ClientNo

                    ' The first call, with True, is only used to read the observation account and
                    ' type from row (1,0) and (2,0). The same array is then overwritten with the
                    ' full list below, so these two reads must stay before that call.
                    aQuickPostingAccounts = GetQuickPostingAccounts(1, oClient.Client_ID, True)

                    ' An empty result raises 15704, which stops the client setup, so every client
                    ' must have at least one posting account set up.
                    If Not Array_IsEmpty(aQuickPostingAccounts) Then
                        sObservationAccount = aQuickPostingAccounts(1, 0)
                        sObservationType = aQuickPostingAccounts(2, 0)
                    Else
                        ' No need for posting
                        Err.Raise(15704, "LoadSQLs", LRS(15704))
                    End If

                    ' Retrieve QuickPostingAccounts, to be aasble to use as shortcut to GL-account posts
                    ' --------------------------------------------------------------------------------------
                    aQuickPostingAccounts = GetQuickPostingAccounts(1, oClient.Client_ID, False)

                    ' Retrieve all KIDs and all GL-accounts, to be able to prompt for correct description
                    ' ------------------------------------------------------------------------------------
                    aKIDDesc = FindKIDDescription(1, oClient, oClient.Client_ID, sAccount)


                    'Prepare table for collectors to retrieve possible clients
                    ' Prepare and connect  to SQL-server
                    If sSpecial = "VISMA_COLLECTORS" Then
                        ' Check if connected. If so, close
                        If Not oERPDal Is Nothing Then
                            ' Any earlier connection is closed before a new collector connection
                            ' replaces it, so only one ERP connection is held at a time.
                            oERPDal.Close()
                            oERPDal = Nothing
                        End If

                        ' Open connection to SQL
                        oERPDal = New valdeNia.DAL
                        oERPDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB
                        oERPDal.TypeOfMatching = valdeNia.DAL.MatchingType.Manual

                        If Not EmptyString(sUser) Then
                            oERPDal.UserID = sUser
                        End If
                        If Not EmptyString(sPWD) Then
                            oERPDal.Password = sPWD
                        End If
                        oERPDal.Company_ID = oBabelFiles.VB_Profile.Company_ID
                        oERPDal.DBProfile_ID = oClient.DBProfile_ID

                        If Not oERPDal.ConnectToDB() Then
                            Err.Raise(24125, "LoadSQLs", oERPDal.ErrorMessage)
                        End If

                        sVismaCollectorsPossibleClients = VISMA_CollectorsRetriveClients(oERPDal, oClient, sAccount, oBabelFiles.VB_Profile.Company_ID.ToString) '5.10.14 - added last parameter
                    End If

                    'XNET 15.12.2011 Changed next If line - added thing about iOldDBProfileID = oClient.DBProfile_ID because of crash
                    'after sendt batch to Webservice, received a new payment
                    If Not iOldDBProfileID = oClient.DBProfile_ID Then

                        iOldDBProfileID = oClient.DBProfile_ID   'XNET - 09.01.2012 - changed from Import_ID

                        'Close old connections
                        If Not oERPDal Is Nothing Then
                            oERPDal.Close()
                            oERPDal = Nothing
                        End If
                        If Not oGARTEVODal Is Nothing Then
                            oGARTEVODal.Close()
                            oGARTEVODal = Nothing
                        End If

                        bFound = False
                        ' Find the correct ERP - covered in SEARCH_SQL
                        For i = 0 To UBound(aQueryArray)
                            If oClient.DBProfile_ID = Val(aQueryArray(i, 3, 0)) Then
                                'OK, found the correct one
                                bFound = True
                                iERPArrayIndex = CShort(i)
                                Exit For
                            End If
                        Next
                        If bFound Then

                            ' . Fill form with correct names for search-criterias, read from the DBProfile

                            ' If we have to login to ERP, for instance when client use windows login,
                            ' We have to be able to use sUser + sPWD when appropriate
                            sUser = ""
                            sPWD = ""
                            ' Credentials are reset first, so a previous profile's user and
                            ' password are not carried over to this connection. The values stored
                            ' at (i,1,0) and (i,2,0) are offered as defaults in the login form.
                            If HaveToShowLoginForm(aQueryArray(iERPArrayIndex, 0, 0), aQueryArray(iERPArrayIndex, 1, 0), aQueryArray(iERPArrayIndex, 2, 0)) Then
                                ' ask for new userinfo
                                sUser = aQueryArray(iERPArrayIndex, 1, 0)
                                sPWD = aQueryArray(iERPArrayIndex, 2, 0)
                                bGetNewUserInfo = ShowLoginForm(sUser, sPWD)
                            End If


                            ' Open connection to SQL
                            oERPDal = New valdeNia.DAL
                            oERPDal.TypeOfDB = valdeNia.DAL.DatabaseType.ERPDB

                            'USE or TEMPORARY IF
                            oERPDal.TypeOfMatching = valdeNia.DAL.MatchingType.Manual


                            If Not EmptyString(sUser) Then
                                oERPDal.UserID = sUser
                            End If
                            If Not EmptyString(sPWD) Then
                                oERPDal.Password = sPWD
                            End If
                            oERPDal.Company_ID = oBabelFiles.VB_Profile.Company_ID
                            oERPDal.DBProfile_ID = oClient.DBProfile_ID

                            If Not oERPDal.ConnectToDB() Then
                                Err.Raise(24125, "LoadSQLs", oERPDal.ErrorMessage)
                            End If

                            ' Find text for behandlings_type_id
                            If sSpecial = "GARTEVO" Then
                                ' Outside runtime, two fixed entries are added instead of reading
                                ' the table.
                                If RunTime() Then
                                    ' Open DB


                                    sSQL = "SELECT behandling_type_id, navn FROM behandling_type order by behandling_type_id ASC"


                                    oERPDal.SQL = sSQL
                                    If Not oERPDal.Reader_Execute() Then
                                        Err.Raise(45002, , oERPDal.ErrorMessage)
                                    Else
                                        cmbGARTEVOSetCode.Items.Clear()
                                        Do While oERPDal.Reader_ReadRecord
                                            cmbGARTEVOSetCode.Items.Add(oERPDal.Reader_GetString("behandling_type_id") & " - " & oERPDal.Reader_GetString("navn"))
                                        Loop
                                    End If
                                    ' This needs at least one row from behandling_type. An empty
                                    ' table leaves the list empty, and setting index 0 then
                                    ' throws.
                                    cmbGARTEVOSetCode.SelectedIndex = 0
                                Else
                                    cmbGARTEVOSetCode.Items.Add("00 - KID")
                                    cmbGARTEVOSetCode.Items.Add("01 - Ikke KID")
                                End If
                            End If
                            ' Init names of searchfields
                            sNameSeekAmount = aQueryArray(iERPArrayIndex, 4, 1)
                            sNameSeekAccount = aQueryArray(iERPArrayIndex, 4, 2)
                            sNameSeekInvoice = aQueryArray(iERPArrayIndex, 4, 3)
                            sNameSeekFree1 = aQueryArray(iERPArrayIndex, 4, 4)
                            sNameSeekFree2 = aQueryArray(iERPArrayIndex, 4, 5)
                            ' The free fields 3 to 7 exist only when the third dimension is large
                            ' enough. Otherwise these names keep whatever they held before.
                            If UBound(aQueryArray, 3) > 5 Then
                                sNameSeekFree3 = aQueryArray(iERPArrayIndex, 4, 6)
                            End If
                            If UBound(aQueryArray, 3) > 6 Then
                                sNameSeekFree4 = aQueryArray(iERPArrayIndex, 4, 7)
                            End If
                            If UBound(aQueryArray, 3) > 7 Then
                                sNameSeekFree5 = aQueryArray(iERPArrayIndex, 4, 8)
                            End If
                            If UBound(aQueryArray, 3) > 8 Then
                                sNameSeekFree6 = aQueryArray(iERPArrayIndex, 4, 9)
                            End If
                            If UBound(aQueryArray, 3) > 9 Then
                                sNameSeekFree7 = aQueryArray(iERPArrayIndex, 4, 10)
                            End If


                            ' Collect SQL if ERP-SQL should be checked before payment is matched again
                            ' Only for activated in BBEXE.XML
                            If bERPSQLExist Then

                                ' Type code 8 in (i,1,n) marks the SQL that checks a payment is
                                ' still open in the ERP, and code 9 marks the retrieve-all SQL. If
                                ' several entries carry the same code, the last one wins.
                                For i = 0 To UBound(aQueryArray, 3)
                                    If Val(aQueryArray(iERPArrayIndex, 1, i)) = 8 Then
                                        sCheckERPSQL = aQueryArray(iERPArrayIndex, 0, i)
                                    End If
                                    If Val(aQueryArray(iERPArrayIndex, 1, i)) = 9 Then
                                        sRetrieveAllFromERPSQL = aQueryArray(iERPArrayIndex, 0, i)
                                    End If
                                Next i
                                ' A missing check SQL is fatal only when the open-in-ERP check is
                                ' switched on.
                                If EmptyString((sCheckERPSQL)) And bCheckIfPaymentIsOpenInERP Then
                                    Err.Raise(1, "LoadSQLs", "PelnoVik is not able to find a SQL " & vbCrLf & "that checks if the payment in PelnoVik also is open in the ERP-system.")
                                End If
                            End If


                            ' Change visible text for Search in menu
                            mnuFindAmount.Text = sNameSeekAmount
                            mnuFindCustomer.Text = sNameSeekAccount
                            mnuFindInvoice.Text = sNameSeekInvoice
                            mnuSeekFree1.Text = sNameSeekFree1
                            mnuSeekFree2.Text = sNameSeekFree2
                            mnuSeekFree3.Text = sNameSeekFree3
                            mnuSeekFree4.Text = sNameSeekFree4
                            mnuSeekFree5.Text = sNameSeekFree5
                            mnuSeekFree6.Text = sNameSeekFree6
                            mnuSeekFree7.Text = sNameSeekFree7
                            ' Change toolbar tooltip-text for Search
                            ToolbarMatchManual.Items.Item(BtnFindAmount).ToolTipText = sNameSeekAmount
                            ToolbarMatchManual.Items.Item(BtnFindAccount).ToolTipText = sNameSeekAccount
                            ToolbarMatchManual.Items.Item(BtnFindInvoice).ToolTipText = sNameSeekInvoice
                            ToolbarMatchManual.Items.Item(BtnSeekFree1).ToolTipText = sNameSeekFree1
                            ToolbarMatchManual.Items.Item(BtnSeekFree2).ToolTipText = sNameSeekFree2
                            ToolbarMatchManual.Items.Item(BtnSeekFree3).ToolTipText = sNameSeekFree3
                            ToolbarMatchManual.Items.Item(BtnSeekFree4).ToolTipText = sNameSeekFree4
                            ToolbarMatchManual.Items.Item(BtnSeekFree5).ToolTipText = sNameSeekFree5
                            ToolbarMatchManual.Items.Item(BtnSeekFree6).ToolTipText = sNameSeekFree6
                            ToolbarMatchManual.Items.Item(BtnSeekFree7).ToolTipText = sNameSeekFree7

                            ' Disable some searchfunctions for some Dataset (ERP-systems)
                            ' We have the following (values in brackets from the datasets):
                            ' Column  (0)  = Seek amount
                            '         (1)  = Seek Customer
                            '         (2)  = Seek Invoice
                            '         (3)  = Seek free 1
                            '         (4)  = Seek free 2
                            '         (5)  = Seek free 3
                            '         (6)  = Seek Text from Invoice
                            '         (7)  = Seek Invoiceamount
                            '         (8)  = Mark Old Payment as Matched

                            If Len(aQueryArray(iERPArrayIndex, 0, 1)) > 0 Then
                                ToolbarMatchManual.Items.Item(BtnFindAmount).Enabled = True
                                mnuFindAmount.Enabled = True
                            Else
                                ToolbarMatchManual.Items.Item(BtnFindAmount).Enabled = False
                                mnuFindAmount.Enabled = False
                                mnuFindAmount.Visible = False
                            End If

                            If Len(aQueryArray(iERPArrayIndex, 0, 2)) > 0 Then
                                ToolbarMatchManual.Items.Item(BtnFindAccount).Enabled = True
                                mnuFindCustomer.Enabled = True
                            Else
                                ToolbarMatchManual.Items.Item(BtnFindAccount).Enabled = False
                                mnuFindCustomer.Enabled = False
                                mnuFindCustomer.Visible = False
                            End If

                            If Len(aQueryArray(iERPArrayIndex, 0, 3)) > 0 Then
                                ToolbarMatchManual.Items.Item(BtnFindInvoice).Enabled = True
                                mnuFindInvoice.Enabled = True
                            Else
                                ToolbarMatchManual.Items.Item(BtnFindInvoice).Enabled = False
                                mnuFindInvoice.Enabled = False
                                mnuFindInvoice.Visible = False
                            End If

                            ' A free search is shown only when its SQL text at (i,0,n) is
                            ' non-empty.
                            If Len(aQueryArray(iERPArrayIndex, 0, 4)) > 0 Then
                                ToolbarMatchManual.Items.Item(BtnSeekFree1).Visible = True
                                mnuSeekFree1.Enabled = True
                            Else
                                ToolbarMatchManual.Items.Item(BtnSeekFree1).Visible = False
                                mnuSeekFree1.Enabled = False
                                mnuSeekFree1.Visible = False
                            End If

                            If Len(aQueryArray(iERPArrayIndex, 0, 5)) > 0 Then
                                ToolbarMatchManual.Items.Item(BtnSeekFree2).Visible = True
                                mnuSeekFree2.Enabled = True
                            Else
                                ToolbarMatchManual.Items.Item(BtnSeekFree2).Visible = False
                                mnuSeekFree2.Enabled = False
                                mnuSeekFree2.Visible = False
                            End If

                            If UBound(aQueryArray, 3) > 5 Then
                                If Len(aQueryArray(iERPArrayIndex, 0, 6)) > 0 Then
                                    ToolbarMatchManual.Items.Item(BtnSeekFree3).Visible = True
                                    mnuSeekFree3.Enabled = True
                                Else
                                    ToolbarMatchManual.Items.Item(BtnSeekFree3).Visible = False
                                    mnuSeekFree3.Enabled = False
                                    mnuSeekFree3.Visible = False
                                End If
                            End If

                            ' When the dimension exists but the SQL is empty, the button and menu
                            ' are left in their current state. They are hidden only when the
                            ' dimension is too small.
                            If UBound(aQueryArray, 3) > 6 Then
                                If Len(aQueryArray(iERPArrayIndex, 0, 7)) > 0 Then
                                    ToolbarMatchManual.Items.Item(BtnSeekFree4).Visible = True
                                    mnuSeekFree4.Enabled = True
                                End If
                            Else
                                ToolbarMatchManual.Items.Item(BtnSeekFree4).Visible = False
                                mnuSeekFree4.Enabled = False
                                mnuSeekFree4.Visible = False
                            End If

                            If UBound(aQueryArray, 3) > 7 Then
                                If Len(aQueryArray(iERPArrayIndex, 0, 8)) > 0 Then
                                    ToolbarMatchManual.Items.Item(BtnSeekFree5).Visible = True
                                    mnuSeekFree5.Enabled = True
                                End If
                            Else
                                ToolbarMatchManual.Items.Item(BtnSeekFree5).Visible = False
                                mnuSeekFree5.Enabled = False
                                mnuSeekFree5.Visible = False
                            End If

                            If UBound(aQueryArray, 3) > 8 Then
                                If Len(aQueryArray(iERPArrayIndex, 0, 9)) > 0 Then
                                    ToolbarMatchManual.Items.Item(BtnSeekFree6).Visible = True
                                    mnuSeekFree6.Enabled = True
                                End If
                            Else
                                ToolbarMatchManual.Items.Item(BtnSeekFree6).Visible = False
                                mnuSeekFree6.Enabled = False
                                mnuSeekFree6.Visible = False
                            End If

                            If UBound(aQueryArray, 3) > 9 Then
                                If Len(aQueryArray(iERPArrayIndex, 0, 10)) > 0 Then
                                    ToolbarMatchManual.Items.Item(BtnSeekFree7).Visible = True
                                    mnuSeekFree7.Enabled = True
                                End If
                            Else
                                ToolbarMatchManual.Items.Item(BtnSeekFree7).Visible = False
                                mnuSeekFree7.Enabled = False
                                mnuSeekFree7.Visible = False
                            End If

                        Else '  of if bFound
                            Err.Raise(19503, "Manual Matching", LRS(19503, oClient.Name))
                            LoadSQLs_OLD = False
                        End If

                    End If
                End If
            Else
                ' No client for this account. The user is told, and the account is still
                ' remembered in sOldAccountNo, so the same account is not looked up again.
                MsgBox(LRS(19702, sAccount), MsgBoxStyle.Information)
                LoadSQLs_OLD = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Steps to the next payment (Mode 1) or the next open invoice, and shows it. It returns False
    ''' when nothing further is available.
    ''' </summary>
    Private Function NextItem(Optional ByRef bUnLock As Boolean = True) As Boolean
        Dim s As String
        Dim nMatchPaymentNo As Double
        Dim nMatchBatchNo As Double
        Dim nFileNameNo As Double
        Dim bMatch As Boolean '** added
        Dim bContinue As Boolean
        Dim i As Integer

        On Error GoTo ERR_NEXTITEM

        ' Capture the position of the payment currently shown before stepping. These numbers are
        ' used later to unlock it once a new payment is accepted, and to reload it when no further
        ' payment exists.
        nFileNameNo = oBabelFiles.Item(1).Index
        nMatchBatchNo = oBabelFiles.Item(1).Batches(1).Index
        nMatchPaymentNo = oBabelFiles.Item(1).Batches(1).Payments(1).Index

        ' First check if an open invoice has been selected. If yes, match before we move on
        bContinue = True
        ' If the user has selected rows in the matched grid that are not yet saved, nothing moves
        ' and the function returns True, so the pending selection is not lost.
        If CheckIfChangesAreDoneInSPRMatched() = True Then
            bContinue = False
            bMatch = False
        End If

        NextItem = True
        If bContinue Then
            MnuMatch.Enabled = True
            bMatch = False
            If Mode = 1 Then
                ' Loop throug til paymemnt that is not locked

                i = 10
                ' Keep stepping until a payment can be taken. Payments locked by another user, or
                ' no longer open in the ERP, are skipped. The loop also ends when
                ' MATCH_NextPayment reports no more payments.
                Do While bMatch = False

                    i = 20

                    If oBabelFiles.MATCH_NextPayment(True, False, sSpecial) = True Then
                        i = 30

                        bLastPaymentReachedAndMatched = False

                        ' a little logic here:
                        ' We allways start with the first (=lRealInvoiceCounter 1)
                        ' As soon as one sub-payment is isMatched, we lower lRealInvoiceCounter
                        ' This counter points to the next sub_payment not matched
                        lRealInvoiceCounter = 1
                        If bActivePaymentIsMatched Then
                            ' Then Previous was matched, look for the next result
                            bActivePaymentIsMatched = False
                        End If

                        i = 40
                        ' A payment locked by another user is skipped, and bMatch stays False so
                        ' the loop continues.
                        If IsPaymentLocked(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches(1).Index, oBabelFiles.Item(1).Batches(1).Payments(1).Index, bManMatchFromERP) Then
                            ' next payment is locked by other user, jump to the next one
                            i = 50
                            bMatch = False
                        Else
                            bMatch = True
                        End If

                        If bMatch = True Then
                            ' 19.06.2018
                            ' Added ReLoad of SQLs here, since it seems to be lost sometimes
                            i = 60
                            'we are not locked in method NextItem, we must lock this payment
                            If bERPSQLExist Then
                                ' modified to be able to check all accounts for one client
                                ' 28.04.2016 - moved from after UnlockPayment to avoid
                                ' "lock fights" running BabelDirect and Webrun
                                i = 70
                                ' The client SQLs must be loaded for the new payment's account
                                ' before the open check, because sCheckERPSQL and oClient depend
                                ' on that account.
                                If Not LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account) Then
                                    i = 80
                                    ' allow browse back and forth without saving, just get the matchingsQL
                                    ExitManual(True, False)
                                End If
                                i = 90
                                ' Check if Payment is open in the ERP-system
                                If CheckIfPaymentIsOpenInERP(oBabelFiles.Item(1).Batches(1).Payments(1), oClient, sCheckERPSQL, bCheckIfPaymentIsOpenInERP, True, Nothing, 0) Then
                                    bMatch = True
                                    i = 100
                                    ' Unlock
                                    UnlockPayment(nFileNameNo, nMatchBatchNo, nMatchPaymentNo, False)
                                    i = 110
                                Else
                                    ' Unlock
                                    i = 120
                                    UnlockPayment(oBabelFiles.Item(1).Index, oBabelFiles.Item(1).Batches(1).Index, oBabelFiles.Item(1).Batches(1).Payments(1).Index, False)
                                    ' Not open, step to next payment
                                    bMatch = False
                                    i = 130
                                End If
                            Else
                                ' Fixed, old version failed;
                                ' - old version came from NextInvoice
                                ' does not check that payment is locked when manually matching payment after payment
                                i = 140
                                If Not LoadSQLs(oBabelFiles.Item(1).Batches(1).Payments(1).I_Account) Then
                                    i = 150
                                    ' allow browse back and forth without saving, just get the matchingsQL
                                    ExitManual(True, False)
                                End If
                                i = 160
                                ' if not using SQL check, lock payment here
                                'YES, this way it will not change many times, but last instans it is locked
                                UnlockPayment(nFileNameNo, nMatchBatchNo, nMatchPaymentNo, False)
                                i = 170
                            End If
                            If bMatch Then
                                ' OK, we have a payment and showed it on the screen.
                                ' SHOW DATA, including navigation, all data from disk
                                i = 180
                                ShowData(True)
                                i = 190
                            End If
                        Else
                            ' Do nothing, will look for next payment in the loop
                        End If

                    Else
                        lblError.Text = oBabelFiles.MATCH_ErrorText
                        DeActivate_Activate_Controls(False)
                        ' Setting bMatch ends the loop, since there is no next payment to step to.
                        bMatch = True

                        ' plukket fra Finish_MatchrapportNormal
                        Beep()
                        ' varsle om at vi har mottatt nye Meldinger
                        ' varsle om feil/advarsler
                        MsgBox(oBabelFiles.MATCH_ErrorText, MsgBoxStyle.Exclamation)
                        NextItem = False

                        ' No next payment exists, so reload the payment captured at the start,
                        ' which keeps the screen on a valid item. If that reload fails, an error
                        ' is raised into the handler below.
                        If oBabelFiles.MATCH_RetrieveData(False, oBabelFiles.VB_Profile.Company_ID, False, False, True, nFileNameNo, nMatchBatchNo, nMatchPaymentNo) = False Then
                            Err.Raise(1, "NextItem", "An unexpected error has occured, Contact Your dealer!")
                        End If

                    End If

                Loop

            Else
                ' Move through Openinvoices
                i = 300
                ' Invoice mode. Lock handling and the open-in-ERP check do not apply here.
                If NextInvoice() Then
                    ' if SearchSQLs return an open invoice
                    ' OK, we have a payment and showed it on the screen.
                    i = 310
                    ShowData(False)

                    i = 320
                Else
                    ' if SearchSQLs return no open invoice
                    lblError.Text = LRS(60102)
                    Beep()
                    NextItem = False

                End If
            End If
        End If

        '-- Set default object for buttons and controls, depending on settings.
        i = 500
        ' Focus moves to the invoice search box only after the form is loaded and the box is
        ' usable. Without an ERP connection, focus goes to the matched grid instead.
        If bLoaded = True And ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Enabled = True And ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Visible = True Then
            '-- When using Visma Collectors, if no searchcriterias provided, and no connection, set focus to
            '   Account/Customer = Payers Account
            If bNoERPConnection = True Then
                SetFocusInsprMatched()
            Else
                ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Select()
            End If
        Else
            ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text = ToolbarMatchManual.Items.Item(BtntxtInvoiceSeek).Text
        End If

        i = 510
        On Error GoTo 0
        Exit Function
ERR_NEXTITEM:
        ' i is a step marker set before each risky call, so the message shows roughly how far
        ' NextItem got. Errors are shown to the user here and not raised, and the return value
        ' stays whatever was last assigned, which is True for most steps.
        s = "ErrorNo: " & Trim$(Str(i)) & vbCrLf & Err.Description
        MsgBox(s, MsgBoxStyle.Exclamation, "NextItem")

    End Function

End Class
