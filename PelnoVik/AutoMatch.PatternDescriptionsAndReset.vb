' Reads matching patterns and KID layout settings from the BBDB database into two-dimensional
' string arrays, clears one company's imported data after guarding checks, shows the login dialog,
' and records a single ERP hit on a payment. Each database routine opens its own valdeNia.DAL with
' TypeOfDB BBDB, builds SQL by concatenating the numeric ids, and closes the connection when it
' finishes. FindDescription nests a second DAL inside the outer read loop. ResetDBValues counts
' rows before each delete or update so it can compare the counts with RecordsAffected afterwards.
' DRADERAFindCorrectItem reads the current hit from the module-level oMyERPDal.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text.RegularExpressions
Imports valdeNia.BabelFiles

Partial Module AutoMatch

    ''' <summary>
    ''' Returns descriptions indexed as (PatternGroup_ID, n), with n starting at 1 for each group.
    ''' The result is Nothing when no pattern group is read or when anything throws.
    ''' </summary>
    Public Function FindDescription(ByRef lCompanyNo As Integer, ByRef lClientID As Integer, ByRef lDBProfile_ID As Integer) As String(,)
        Dim oERPDal As valdeNia.DAL
        Dim oERPDalLine As valdeNia.DAL
        Dim sMySQL As String
        Dim bFirstPatternGroup As Boolean = True
        ' Holds the highest group id, because the groups come newest first. It fixes the first
        ' dimension of the result, so every later group id fits below it.
        Dim iFirstPatternGroup As Short = 0
        Dim iPatternGroup_ID As Integer = -1
        Dim iMaxDescriptionsPerGroup As Integer = 0
        ' Current upper bound of the second dimension. It only grows, so it ends one above the
        ' largest description count of any group.
        Dim iDescriptionPointer As Short = -1
        Dim sDescriptions(,) As String
        Dim aDescriptions(,) As String

        Try
            ' open database 
            oERPDal = New valdeNia.DAL
            oERPDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oERPDal.ConnectToDB() Then
                Throw New System.Exception(oERPDal.ErrorMessage)
            End If
            ' Profile 99 takes the company's groups from every DB profile. Any other value
            ' restricts the query to that DBProfile_ID.
            If lDBProfile_ID = 99 Then
                ' Pick Pattern from SETUP
                sMySQL = "Select * FROM PatternGroup WHERE Company_ID = " & Trim$(Str(lCompanyNo)) & " ORDER BY PatternGroup_ID DESC"
            Else
                ' Descending order makes the first row read the largest PatternGroup_ID, which the
                ' array sizing relies on.
                sMySQL = "Select * FROM PatternGroup WHERE Company_ID = " & Trim$(Str(lCompanyNo)) & " AND DBProfile_ID = " & Trim$(Str(lDBProfile_ID)) & " ORDER BY PatternGroup_ID DESC"
            End If

            oERPDal.SQL = sMySQL
            With oERPDal
                If .Reader_Execute Then
                    Do While oERPDal.Reader_ReadRecord
                        iPatternGroup_ID = -1
                        If bFirstPatternGroup Then
                            iFirstPatternGroup = oERPDal.Reader_GetString("PatternGroup_ID")
                            bFirstPatternGroup = False
                        End If

                        iPatternGroup_ID = Val(oERPDal.Reader_GetString("PatternGroup_ID"))
                        ' With no client, descriptions come from Pattern joined to ERPQuery rows
                        ' of Type above 100. Otherwise they come from the client's own Pattern
                        ' rows for this group.
                        If lClientID = 0 Then
                            ' Standard mapping:
                            sMySQL = "SELECT DISTINCT P.Company_ID, P.PatternGroup_ID, E.Type, KID, P.Description FROM Pattern P RIGHT OUTER JOIN ERPQuery E on P.PatternGroup_ID = E.DescGroup WHERE P.Company_ID = " & Trim$(Str(lCompanyNo)) & " AND P.PatternGroup_ID = " & oERPDal.Reader_GetString("PatternGroup_ID") & " AND E.Type > 100"
                        Else

                            sMySQL = "SELECT * FROM Pattern WHERE Company_ID = " & Trim$(Str(lCompanyNo)) & " AND Client_ID = " & Trim$(Str(lClientID)) & " AND PatternGroup_ID = " & oERPDal.Reader_GetString("PatternGroup_ID")
                        End If
                        ' The outer reader on oERPDal is still open while this query runs, so the
                        ' inner query gets its own DAL. That DAL is opened and closed once per
                        ' group.
                        oERPDalLine = New valdeNia.DAL
                        oERPDalLine.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
                        If Not oERPDalLine.ConnectToDB() Then
                            Throw New System.Exception(oERPDalLine.ErrorMessage)
                        End If

                        oERPDalLine.SQL = sMySQL
                        ' The per-group counter is reset, so each group's descriptions start again
                        ' at index 1.
                        iMaxDescriptionsPerGroup = 0
                        If oERPDalLine.Reader_Execute Then
                            Do While oERPDalLine.Reader_ReadRecord
                                iMaxDescriptionsPerGroup = iMaxDescriptionsPerGroup + 1
                                ' Example: the first row gives count 1 and bound 2. A later group
                                ' with 3 rows raises the bound to 4. A group with fewer rows
                                ' leaves the bound unchanged.
                                If iMaxDescriptionsPerGroup + 1 > iDescriptionPointer Then
                                    iDescriptionPointer = iMaxDescriptionsPerGroup + 1
                                    ' ReDim Preserve can only change the last dimension. The first
                                    ' dimension therefore stays at iFirstPatternGroup on every
                                    ' call.
                                    ReDim Preserve sDescriptions(iFirstPatternGroup, iDescriptionPointer)
                                End If
                                sDescriptions(iPatternGroup_ID, iMaxDescriptionsPerGroup) = oERPDalLine.Reader_GetString("Description")
                                ' Descriptions of KID patterns get a leading "KID" so that callers
                                ' can tell them apart in the same array.
                                If oERPDalLine.Reader_GetString("KID") = "True" Then
                                    sDescriptions(iPatternGroup_ID, iMaxDescriptionsPerGroup) = "KID" & sDescriptions(iPatternGroup_ID, iMaxDescriptionsPerGroup)
                                End If

                            Loop
                        End If
                        If Not oERPDalLine Is Nothing Then
                            oERPDalLine.Close()
                            oERPDalLine = Nothing
                        End If
                    Loop
                End If
            End With    ' With oERPDal


        Catch ex As Exception

            ' aDescriptions is never filled, so a failure returns Nothing and drops any rows
            ' already read.
            sDescriptions = aDescriptions

        Finally
            If Not oERPDal Is Nothing Then
                oERPDal.Close()
                oERPDal = Nothing
            End If
            ' This close covers an exception raised while an inner DAL is still open mid-group.
            If Not oERPDalLine Is Nothing Then
                oERPDalLine.Close()
                oERPDalLine = Nothing
            End If
        End Try

        Return sDescriptions

    End Function
    ''' <summary>
    ''' Returns a 10-row array with one column per KIDDescription row for the given account. On any
    ''' failure it returns a single column of defaults.
    ''' </summary>
    Public Function FindKIDDescription(ByRef lCompanyNo As Integer, ByRef oClient As valdeNia.Client, ByRef lClientID As Integer, ByRef sAccount As String) As String(,)
        Dim oERPDal As valdeNia.DAL
        Dim sMySQL As String
        Dim iAccount_ID As Integer = 0
        ' Declared As Object and used late-bound. It starts at -1 so the first row lands in column
        ' 0.
        Dim iCounter As Object = -1
        Dim oAccount As valdeNia.Account
        Dim bAccountFound As Boolean = False
        Dim bDBError As Boolean = False
        Dim aKIDdescription(,) As String
        Try
            ' open database 
            oERPDal = New valdeNia.DAL
            oERPDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If Not oERPDal.ConnectToDB() Then
                Throw New System.Exception(oERPDal.ErrorMessage)
            End If
            ' Takes the first account whose Account, or trimmed ConvertedAccount, equals sAccount.
            ' Its Account_ID keys the query.
            For Each oAccount In oClient.Accounts
                If oAccount.Account = sAccount Or Trim(oAccount.ConvertedAccount) = sAccount Then
                    iAccount_ID = oAccount.Account_ID
                    bAccountFound = True
                    Exit For
                End If
            Next oAccount
            If bAccountFound Then
                ' The client filter uses oClient.Client_ID rather than the lClientID argument.
                sMySQL = "Select * FROM KIDDescription WHERE Company_ID = " & Trim$(Str(lCompanyNo)) & " AND Client_ID = " & Trim$(Str(oClient.Client_ID)) & " AND Account_ID = " & Trim$(Str(iAccount_ID))

                With oERPDal
                    .SQL = sMySQL
                    If .Reader_Execute Then
                        If oERPDal.Reader_HasRows Then
                            Do While oERPDal.Reader_ReadRecord
                                iCounter = iCounter + 1
                                ' Row meanings are: 0 KID length, 1-2 client start and length, 3-4
                                ' customer start and length, 5-6 invoice start and length, 7
                                ' CDVControl, 8 KIDMask, 9 AllowNegative.
                                ReDim Preserve aKIDdescription(9, iCounter)
                                aKIDdescription(0, iCounter) = oERPDal.Reader_GetString("KIDLength")
                                aKIDdescription(1, iCounter) = oERPDal.Reader_GetString("StartPosClient")
                                aKIDdescription(2, iCounter) = oERPDal.Reader_GetString("LengthClient")
                                aKIDdescription(3, iCounter) = oERPDal.Reader_GetString("StartPosCustomer")
                                aKIDdescription(4, iCounter) = oERPDal.Reader_GetString("LengthCustomer")
                                aKIDdescription(5, iCounter) = oERPDal.Reader_GetString("StartPosInvoice")
                                aKIDdescription(6, iCounter) = oERPDal.Reader_GetString("LengthInvoice")
                                aKIDdescription(7, iCounter) = oERPDal.Reader_GetString("CDVControl")
                                aKIDdescription(8, iCounter) = oERPDal.Reader_GetString("KIDMask")
                                aKIDdescription(9, iCounter) = oERPDal.Reader_GetString("AllowNegative")
                                ' Each start/length pair is normalised so that a missing part is
                                ' marked "-1". Example: client start 0 with length 5 makes length
                                ' "-1". Client length 0 makes start "-1" whatever it was.
                                If Val(aKIDdescription(2, iCounter)) < 1 Then
                                    ' No Lengthclient
                                    aKIDdescription(1, iCounter) = "-1"
                                Else
                                    If Val(aKIDdescription(1, iCounter)) < 1 Then
                                        aKIDdescription(2, iCounter) = "-1"
                                    End If
                                End If
                                If Val(aKIDdescription(4, iCounter)) < 1 Then
                                    ' No LengthCustomer
                                    aKIDdescription(3, iCounter) = "-1"
                                Else
                                    If Val(aKIDdescription(3, iCounter)) < 1 Then
                                        aKIDdescription(4, iCounter) = "-1"
                                    End If
                                End If
                                If Val(aKIDdescription(6, iCounter)) < 1 Then
                                    ' No LengthInvoice
                                    aKIDdescription(5, iCounter) = "-1"
                                Else
                                    If Val(aKIDdescription(5, iCounter)) < 1 Then
                                        aKIDdescription(6, iCounter) = "-1"
                                    End If
                                End If
                            Loop
                        Else
                            ' An account with no KIDDescription rows is treated like a database
                            ' error and gets the default column.
                            bDBError = True
                        End If
                    Else
                        bDBError = True
                    End If
                End With    ' With oERPDal
            Else
                bDBError = True
            End If

        Catch ex As Exception
            bDBError = True
        Finally
            If Not oERPDal Is Nothing Then
                oERPDal.Close()
                oERPDal = Nothing
            End If
        End Try
        ' The ReDim without Preserve discards any columns read before an exception. Callers then
        ' see one column: every numeric setting "-1", an empty mask, and AllowNegative "False".
        If bDBError = True Then
            ReDim aKIDdescription(9, 0)
            aKIDdescription(0, 0) = "-1"
            aKIDdescription(1, 0) = "-1"
            aKIDdescription(2, 0) = "-1"
            aKIDdescription(3, 0) = "-1"
            aKIDdescription(4, 0) = "-1"
            aKIDdescription(5, 0) = "-1"
            aKIDdescription(6, 0) = "-1"
            aKIDdescription(7, 0) = "-1"
            aKIDdescription(8, 0) = ""
            aKIDdescription(9, 0) = "False"
        End If
        Return aKIDdescription

    End Function
    ''' <summary>
    ''' Deletes the company's ImportInformation and BabelFile rows and zeroes two FileSetup flags,
    ''' after confirmation. Returns True when the counts verify or the user declines, and False when
    ''' blocked.
    ''' </summary>
    Public Function ResetDBValues(ByRef iCompany_ID As Short) As Boolean
        Dim oDalResetValues As valdeNia.DAL
        Dim sMySQL As String

        oDalResetValues = Nothing
        oDalResetValues = New valdeNia.DAL
        oDalResetValues.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        ' There is no Try here, so connection and query failures propagate to the caller as
        ' exceptions.
        If Not oDalResetValues.ConnectToDB() Then
            Throw New System.Exception(oDalResetValues.ErrorMessage)
        End If

        ' First we must controll that all companies are autmached off! If not we can't reset data;
        sMySQL = "SELECT * FROM Company WHERE ManMatchFromERP = True AND Company_ID = " & Trim$(Str(iCompany_ID))

        oDalResetValues.SQL = sMySQL
        If Not oDalResetValues.Reader_Execute Then
            Throw New System.Exception(LRSCommon(45002) & oDalResetValues.ErrorMessage)
        End If

        ' Any row means this company has ManMatchFromERP set. The reset is refused with an
        ' informational message.
        If oDalResetValues.Reader_HasRows Then
            ' Disonnect all users from PelnoVik first!
            MsgBox(LRS(17518), MsgBoxStyle.Information, LRS(17519))
            ResetDBValues = False
            Exit Function
        End If

        ' Payments reported as locked by the manual matching form also block the reset.
        Dim aArrMessage(,) As Object = frmMATCH_Manual.FindPaymentsLocked(True, False)

        If Not Array_IsEmpty(aArrMessage) Then
            MsgBox(LRS(17512) & vbCrLf & vbCrLf & LRS(17513, Replace(LRS(50707), "&", ""), Replace(LRS(50700), "&", "")), MsgBoxStyle.Information, LRS(17519))
            ResetDBValues = False
            Exit Function
        End If

        Dim sMsg As String
        Dim lAnswer As Short

        sMsg = LRS(48003)  'This operation can not be undone.

        lAnswer = MsgBox(sMsg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, LRS(48002)) 'Reset values from ERP-system.

        Dim bVerified As Boolean
        Dim sMSG_Header As String
        Dim sMSG_Text As String

        ' Only Yes proceeds. Answering No skips to the end with bVerified True.
        If lAnswer = vbYes Then
            bVerified = False
            Dim iImportOccurance As Integer = 0
            Dim iImportDeleted As Integer = 0
            Dim iERPOccurance As Integer = 0
            Dim iERPDeleted As Integer = 0
            Dim iSetupOccurance As Integer = 0
            Dim iSetupUpdated As Integer = 0

            ' Delete all external "resetable" records;
            ' ********************************
            ' Delete all ImportInformation;
            ' ********************************
            sMySQL = "SELECT Count(*) AS Occurance FROM ImportInformation WHERE Company_ID = " & Trim$(Str(iCompany_ID))
            oDalResetValues.SQL = sMySQL
            ' Each table is counted first so the count can be compared with the rows actually
            ' affected.
            iImportOccurance = 0
            If Not oDalResetValues.Reader_Execute Then
                Throw New System.Exception(LRSCommon(45002) & oDalResetValues.ErrorMessage)
            Else
                Do While oDalResetValues.Reader_ReadRecord
                    ' Count(*) yields one row. The string is converted implicitly to Integer under
                    ' Option Strict Off.
                    iImportOccurance = oDalResetValues.Reader_GetString("Occurance")
                Loop
            End If
            sMySQL = "DELETE FROM ImportInformation WHERE Company_ID = " & Trim$(Str(iCompany_ID))
            oDalResetValues.SQL = sMySQL
            If oDalResetValues.ExecuteNonQuery Then
                ' RecordsAffected from this delete becomes the second number of the comparison.
                iImportDeleted = oDalResetValues.RecordsAffected
            Else
                Throw New System.Exception(LRSCommon(45002) & vbCrLf & oDalResetValues.ErrorMessage)
            End If

            ' ********************************
            ' Delete all BabelFile;
            ' ********************************
            sMySQL = "SELECT Count(*) AS Occurance FROM BabelFile WHERE Company_ID = " & Trim$(Str(iCompany_ID))
            oDalResetValues.SQL = sMySQL
            iERPOccurance = 0
            If Not oDalResetValues.Reader_Execute Then
                Throw New System.Exception(LRSCommon(45002) & oDalResetValues.ErrorMessage)
            Else
                Do While oDalResetValues.Reader_ReadRecord
                    iERPOccurance = oDalResetValues.Reader_GetString("Occurance")
                Loop
            End If
            sMySQL = "DELETE FROM BabelFile WHERE Company_ID = " & Trim$(Str(iCompany_ID))
            oDalResetValues.SQL = sMySQL
            If oDalResetValues.ExecuteNonQuery Then
                iERPDeleted = oDalResetValues.RecordsAffected
            Else
                Throw New System.Exception(LRSCommon(45002) & vbCrLf & oDalResetValues.ErrorMessage)
            End If

            ' ********************************
            ' Update FileSetup
            ' ********************************
            sMySQL = "SELECT Count(*) AS Occurance FROM FileSetup WHERE Company_ID = " & Trim$(Str(iCompany_ID))

            oDalResetValues.SQL = sMySQL
            iSetupOccurance = 0
            If Not oDalResetValues.Reader_Execute Then
                Throw New System.Exception(LRSCommon(45002) & oDalResetValues.ErrorMessage)
            Else
                Do While oDalResetValues.Reader_ReadRecord
                    iSetupOccurance = oDalResetValues.Reader_GetString("Occurance")
                Loop
            End If
            ' 23.11.2015 - Added reset of SavedPaymentsExists and ErrorOnExit
            sMySQL = "UPDATE FileSetup SET ErrorOnExit = 0, SavedPaymentsExists = 0 WHERE Company_ID = " & Trim$(Str(iCompany_ID))

            ' FileSetup rows are kept. Only ErrorOnExit and SavedPaymentsExists are set to 0, and
            ' every matching row counts as updated.
            oDalResetValues.SQL = sMySQL
            If oDalResetValues.ExecuteNonQuery Then
                iSetupUpdated = oDalResetValues.RecordsAffected
            Else
                Throw New System.Exception(LRSCommon(45002) & vbCrLf & oDalResetValues.ErrorMessage)
            End If

            ' Verification needs all three pairs equal. Example: 12 ImportInformation rows counted
            ' but 11 deleted gives the "Problems" header, though the deletes are already done.
            If iImportOccurance = iImportDeleted Then
                If iERPOccurance = iERPDeleted Then
                    If iSetupOccurance = iSetupUpdated Then
                        bVerified = True
                    End If
                End If
            End If
            sMSG_Text = ""

            If bVerified Then
                sMSG_Header = LRS(48004) 'OK
                sMSG_Text = LRS(48005) 'The following datatables are cleared:
                sMSG_Text = sMSG_Text & vbCrLf & vbCrLf
            Else
                sMSG_Header = LRS(48006) 'Problems
                sMSG_Text = LRS(48007) 'Problems clearing the following datatables:
                sMSG_Text = sMSG_Text & vbCrLf & vbCrLf
            End If
            ' The summary lists counted and affected numbers per table, whichever header was
            ' chosen.
            sMSG_Text = sMSG_Text & LRS(48008) & Trim$(Str(iImportOccurance)) & vbCrLf
            sMSG_Text = sMSG_Text & LRS(48009) & Trim$(Str(iImportDeleted)) & vbCrLf & vbCrLf
            sMSG_Text = sMSG_Text & LRS(48010) & Trim$(Str(iERPOccurance)) & vbCrLf
            sMSG_Text = sMSG_Text & LRS(48009) & Trim$(Str(iERPDeleted)) & vbCrLf & vbCrLf
            sMSG_Text = sMSG_Text & LRS(48011) & Trim$(Str(iSetupOccurance)) & vbCrLf
            sMSG_Text = sMSG_Text & LRS(48012) & Trim$(Str(iSetupUpdated)) & vbCrLf
            MsgBox(sMSG_Text, MsgBoxStyle.Information, sMSG_Header)

        Else
            ' A declined reset still returns True.
            bVerified = True
        End If


        If Not oDalResetValues Is Nothing Then
            oDalResetValues.Close()
            oDalResetValues = Nothing
        End If

        ResetDBValues = bVerified

    End Function
    ''' <summary>
    ''' The body is empty, so any call returns False and leaves its arguments unchanged.
    ''' </summary>
    Private Function UpdateHowMatchedArray(ByRef aHowMatched() As String, ByRef AQueries() As String, ByRef iCompany_ID As Short) As Boolean

    End Function

    ''' <summary>
    ''' Shows frmLogin modally and passes the entered credentials back through the ByRef arguments.
    ''' The function itself returns Nothing.
    ''' </summary>
    Public Function ShowLoginForm(ByRef sUID As String, ByRef sPWD As String)
        Dim iError As Short = 1
        iError = iError + 1

        'Show the login form
        'The returning values are sUID and sPWD
        If EmptyString(sUID) Then
            ' With no user id supplied, the field is prefilled from the Windows "Username"
            ' environment variable.
            frmLogin.txtUID.Text = Environ("Username")
        Else
            frmLogin.txtUID.Text = sUID
        End If
        frmLogin.txtPWD.Text = ""
        ' The default cursor is shown while the dialog is up. The wait cursor is restored once it
        ' closes.
        Windows.Forms.Cursor.Current = Cursors.Default
        frmLogin.ShowDialog()
        Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Trimmed values are written back only when the form reports that a password was entered.
        If frmLogin.bPasswordEntered Then
            sUID = Trim(frmLogin.txtUID.Text)
            sPWD = Trim(frmLogin.txtPWD.Text)
        Else
            ' Cancelling raises error 27001 with its localised text, so callers must handle that
            ' error.
            Err.Raise(27001, "ShowLoginForm", LRS(27001))
            iError = 4
        End If
    End Function
    ''' <summary>
    ''' Applies the ERP hit to oPayment when exactly one valid name was found. It adds duplicate
    ''' notes when several were found. Returns True in every branch, including no hit.
    ''' </summary>
    Private Function DRADERAFindCorrectItem(ByRef aRCValidPS_ID(,) As String, ByRef oPayment As valdeNia.Payment, ByRef iRCValidNames As Integer, ByRef bProposeMatch As Boolean, ByRef sHowMatched As String, ByRef bMatchedOnAmount As Boolean, Optional ByVal sSpecial As String = "") As Boolean
        Dim oInvoice As valdeNia.Invoice
        Dim oFreeText As valdeNia.Freetext
        Dim iNoOfImportedTransactions As Integer = 0
        Dim bMatched As Boolean = True
        Dim bContinue As Boolean = True
        Dim sText As String = ""

        ' The unique-hit branch reads invoice and customer data from oMyERPDal after selecting the
        ' marked payment there.
        If iRCValidNames = 1 Then
            ' Found a unique match;
            ' ********************
            oMyERPDal.Reader_UseMarkedPayment()

            ' ********************
            ' NEW 05.06.2007
            ' Change logic, to take account of several invoices per payment,
            ' where each invoice should be matched against transaction, not the payment;
            If oPayment.Invoices.Count = 1 Then
                ' Invoice fields are filled only when the payment has exactly one invoice. With
                ' more, only the payment status and HowMatched change.
                For Each oInvoice In oPayment.Invoices
                    oInvoice.MATCH_Matched = True
                    oInvoice.MATCH_MatchType = valdeNia.BabelFiles.MatchType.Matched_on_Amount
                    ' Amount matches only fill a blank InvoiceNo. MyField and MatchID are copied
                    ' only when the ERP values are non-empty.
                    If bMatchedOnAmount Then
                        If EmptyString(oInvoice.InvoiceNo) Then
                            oInvoice.InvoiceNo = oMyERPDal.InvoiceNo
                            If Not EmptyString(oMyERPDal.MyField) Then
                                oInvoice.MyField = oMyERPDal.MyField
                            End If
                            If Not EmptyString(oMyERPDal.MatchID) Then
                                oInvoice.MATCH_ID = oMyERPDal.MatchID
                            End If
                        Else
                            ' do nothing. Should only be filling blank InvoiceNo here.
                        End If
                    Else    ' normal matching
                        ' For ERP MyField "M", the invoice keeps its own InvoiceNo. If that is
                        ' blank, bContinue drops the payment to MatchedOnAmount below.
                        If oMyERPDal.MyField = "M" Then
                            If EmptyString(oInvoice.InvoiceNo) Then
                                bContinue = False
                            End If
                        Else
                            oInvoice.InvoiceNo = oMyERPDal.InvoiceNo
                        End If
                        oInvoice.MyField = oMyERPDal.MyField
                        oInvoice.MATCH_ID = oMyERPDal.MatchID
                    End If
                    If sSpecial = "PRIRARA" Then
                        If Not EmptyString(oMyERPDal.Name) Then
                            oInvoice.MATCH_ERPName = oMyERPDal.Name
                        End If
                    End If

                    ' The ERP name is built from the non-empty parts joined by "-". Example:
                    ' customer 1001, name N, no ZIP, Adr2 A gives "1001-N-A". If the customer
                    ' number is empty, the text starts with "-".
                    oInvoice.CustomerNo = oMyERPDal.CustomerNo
                    If Not EmptyString(oMyERPDal.CustomerNo) Then
                        sText = oMyERPDal.CustomerNo
                    End If
                    If Not EmptyString(oMyERPDal.Name) Then
                        sText = sText & "-" & oMyERPDal.Name
                    End If
                    If Not EmptyString(oMyERPDal.ZIP) Then
                        sText = sText & "-" & oMyERPDal.ZIP
                    End If
                    If Not EmptyString(oMyERPDal.Adr2) Then
                        sText = sText & "-" & oMyERPDal.Adr2
                    End If
                    oInvoice.MATCH_ERPName = sText
                Next oInvoice
            End If
            ' ********************

            If bProposeMatch Then
                ' A proposed match, or a normal match lacking an invoice number, gets
                ' MatchedOnAmount. Otherwise the payment gets Matched.
                oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.MatchedOnAmount
            Else
                If bContinue Then
                    oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.Matched
                Else
                    oPayment.MATCH_Matched = valdeNia.BabelFiles.MatchStatus.MatchedOnAmount
                End If
            End If
            bMatched = True
            ' HowMatched is recorded only in the unique-hit branch.
            oPayment.MATCH_HowMatched = sHowMatched

        ElseIf iRCValidNames > 0 Then
            ' several matches ;(
            ' ******************
            For Each oInvoice In oPayment.Invoices
                ' Notes are added only when this invoice has MATCH_Final set.
                If oInvoice.MATCH_Final Then

                    oFreeText = oInvoice.Freetexts.Add()
                    oFreeText.Qualifier = 3
                    oFreeText.Text = "Mulig dublett funnet:"

                    ' Column k of aRCValidPS_ID is one candidate. Its rows 0 to 3 are joined with
                    ' spaces and cut to 40 characters per freetext line.
                    For iNoOfImportedTransactions = 0 To UBound(aRCValidPS_ID, 2)
                        oFreeText = oInvoice.Freetexts.Add()
                        oFreeText.Qualifier = 3
                        oFreeText.Text = Left(aRCValidPS_ID(0, iNoOfImportedTransactions) & " " & aRCValidPS_ID(1, iNoOfImportedTransactions) & " " & aRCValidPS_ID(2, iNoOfImportedTransactions) & " " & aRCValidPS_ID(3, iNoOfImportedTransactions), 40)
                    Next iNoOfImportedTransactions
                    ' We will only write these texts to one of the myfields, otherwise file will be BIG!
                End If
                ' Exit For sits outside the If, so only the first invoice is ever examined.
                Exit For
            Next oInvoice
            bMatched = True
        Else
            ' NOT found in ERP !
        End If

        ' bMatched starts True and is never cleared, so callers cannot detect the not-found case
        ' from this value.
        DRADERAFindCorrectItem = bMatched

    End Function

End Module
