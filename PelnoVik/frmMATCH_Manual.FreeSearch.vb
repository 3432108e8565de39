Option Strict Off
Option Explicit On

Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs one search per ERP connection slot, from 0 to iERPArrayIndex. For each slot it picks
    ''' the query template for seek button iSeekNo from aQueryArray and works out the text to search
    ''' for. It fills the template's placeholders, executes it through the slot's DAL, and either
    ''' loads the rows into gridERP via sprERP_Fill or hides the result frame. sExtSeekString, when
    ''' not empty, replaces every other source of search text. sRTVAmount is read only by the
    ''' EVDAREL_FNR branch.
    ''' </summary>
    Private Sub FreeSearch(ByRef iSeekNo As Short, Optional ByRef sRTVAmount As String = "", Optional ByVal sExtSeekString As String = "")
        ' *********************************************************************************
        ' Make a free search - search whatever you can write
        ' *********************************************************************************

        Dim sSQL As String
        ' Holds the template after its placeholders are replaced; this is the text handed to
        ' oERPDal.SQL.
        Dim sSQLFreeSeek As String
        ' Declared once outside the loop and not reset per pass, so text found for one connection
        ' carries into the next pass unless a branch below clears it.
        Dim sSeekString As String
        ' Trimmed, upper-cased special-case code from the second-dimension index 2 of aQueryArray;
        ' it selects the Select Case branch, and an empty value means a plain BB_MyText
        ' substitution.
        Dim sSpecialString As String
        ' In the GARTEVO_NAME branch, receives the part of the search text after "+", which goes
        ' into the BB_MyText2 placeholder.
        Dim sTmpString As String
        Dim It As Integer

        Dim rsTmpReader As valdeNia.DAL
        Dim bInsertOppAvdeling As Boolean
        ' Becomes True after the plain (empty special code) branch gets rows, so a later
        ' connection with no rows leaves the grid filled; it is also handed to sprERP_Fill.
        Dim bSearchMade As Boolean
        Dim sOppAvdeling As String
        ' Passed to PrepareSQL in the plain branch; only the SG FINANS case sets it, from
        ' txtSGCustomerNo.
        Dim sRetName As String = ""
        ' Words of a name split on single spaces, used by the BB_NAMEANDZIP and EVDAREL_NAME
        ' branches.
        Dim sTmpName() As String
        Dim y As Integer
        ' Index of the ERP connection slot, also used as the first index into aQueryArray.
        Dim lCounter As Integer
        Dim sNoZeroInvAmount As String

        ' Any runtime error, including the exceptions thrown when Reader_Execute fails, jumps to
        ' errFreeSearch, which ends the whole search without visiting the remaining connections.
        On Error GoTo errFreeSearch

        ' Set global flags;
        bFilterIsOn = True
        ' Recomputed per connection from whether its SQL contains BBRET_Filter, so after the loop
        ' it reflects the last connection that had a DAL.
        bFilterInUse = False

        sOppAvdeling = ""
        sSeekString = ""
        ' The wait cursor is restored both after the loop and in the error handler.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        bInsertOppAvdeling = False
        ' Build search string ;
        sNoZeroInvAmount = ""

        ' Slots 0 to 4 map to oERPDal1 to oERPDal5; oERPDal is the shared working reference used
        ' by every branch below.
        For lCounter = 0 To iERPArrayIndex
            ' Added 15.01.2008
            If lCounter = 0 Then
                ' A slot without a DAL sets oERPDal to Nothing, so the pass shows the
                ' no-connection message instead of querying the previous slot's connection.
                If Not oERPDal1 Is Nothing Then
                    oERPDal = oERPDal1
                Else
                    oERPDal = Nothing
                End If
            ElseIf lCounter = 1 Then
                If Not oERPDal2 Is Nothing Then
                    oERPDal = oERPDal2
                Else
                    oERPDal = Nothing
                End If
            ElseIf lCounter = 2 Then
                If Not oERPDal3 Is Nothing Then
                    oERPDal = oERPDal3
                Else
                    oERPDal = Nothing
                End If
            ElseIf lCounter = 3 Then
                If Not oERPDal4 Is Nothing Then
                    oERPDal = oERPDal4
                Else
                    oERPDal = Nothing
                End If
            ElseIf lCounter = 4 Then
                If Not oERPDal5 Is Nothing Then
                    oERPDal = oERPDal5
                Else
                    oERPDal = Nothing
                End If
            End If

            ' The DAL is tagged with the search name from aQueryArray(lCounter, 4, 3) and the
            ' profile's company name and code before any SQL is assigned.
            If Not oERPDal Is Nothing Then
                oERPDal.NameOfSearch = aQueryArray(lCounter, 4, 3)
                oERPDal.NameOfCompany = oBabelFile.VB_Profile.CompanyName
                oERPDal.CodeOfCompany = oBabelFile.VB_Profile.Custom1Value
            End If
            If Not oERPDal Is Nothing Then

                ' Seek buttons 1 to 6 read third index 4 to 9, that is button n reads column n +
                ' 3; for example iSeekNo = 3 reads the SQL from aQueryArray(lCounter, 0, 6) and
                ' the special code from aQueryArray(lCounter, 2, 6). Button 7 reads column
                ' BtnDeleteLine.
                If iSeekNo = 1 Then
                    sSQL = aQueryArray(lCounter, 0, 4)
                    sSpecialString = Trim(UCase(aQueryArray(lCounter, 2, 4)))
                ElseIf iSeekNo = 2 Then
                    sSQL = aQueryArray(lCounter, 0, 5)
                    sSpecialString = Trim(UCase(aQueryArray(lCounter, 2, 5)))
                ElseIf iSeekNo = 3 Then
                    sSQL = aQueryArray(lCounter, 0, 6)
                    sSpecialString = Trim(UCase(aQueryArray(lCounter, 2, 6)))
                ElseIf iSeekNo = 4 Then
                    sSQL = aQueryArray(lCounter, 0, 7)
                    sSpecialString = Trim(UCase(aQueryArray(lCounter, 2, 7)))
                ElseIf iSeekNo = 5 Then
                    sSQL = aQueryArray(lCounter, 0, 8)
                    sSpecialString = Trim(UCase(aQueryArray(lCounter, 2, 8)))
                ElseIf iSeekNo = 6 Then
                    sSQL = aQueryArray(lCounter, 0, 9)
                    sSpecialString = Trim(UCase(aQueryArray(lCounter, 2, 9)))
                ElseIf iSeekNo = 7 Then
                    sSQL = aQueryArray(lCounter, 0, BtnDeleteLine)
                    sSpecialString = Trim(UCase(aQueryArray(lCounter, 2, BtnDeleteLine)))
                End If
                ' CUSTOMERNO is treated as no special code, so such templates go through the plain
                ' BB_MyText branch.
                If sSpecialString.ToUpper = "CUSTOMERNO" Then
                    ' added 27.11.2012 for a few ERP-differences in database
                    sSpecialString = ""
                End If

                ' The error label is cleared on each pass, so only the last connection's message
                ' stays visible.
                lblError.Text = ""

                ' 4.Way of getting the string to seek on :
                If Not EmptyString(sExtSeekString) Then
                    ' An external search string wins over all other sources and is re-applied on
                    ' every pass, even after a branch has cleared sSeekString.
                    sSeekString = sExtSeekString
                End If

                ' When still empty, the first source that yields text wins, in this order: toolbar
                ' text box, dummy text for the MALGRUPPE codes, selected notification text, payer
                ' account for TELNOFEN_ACCOUNT, clipboard, dummy "X" for the FIRE codes, and the
                ' payer name label for GALRATOR on button 1.
                If EmptyString(sSeekString) Then
                    ' First : We have seekstring from CustomerNotificationData;
                    If Len(ToolbarMatchManual.Items(BtntxtFreeSeek).Text) > 0 Then
                        ' Most branches clear this toolbar text after running, so typed text is
                        ' consumed by one search.
                        sSeekString = ToolbarMatchManual.Items(BtntxtFreeSeek).Text
                        ' special, for ActivityNo/OCR
                    ElseIf sSpecialString = "FENRATIA_MALGRUPPE" Then
                        ' "XXXXX" is a marker that lets the empty-text gate below pass; the
                        ' MALGRUPPE branch recognises it and puts an empty string into BB_MyText.
                        sSeekString = "XXXXX"
                    ElseIf sSpecialString = "DRADERA_MALGRUPPE" Then
                        ' added 01.09.2017
                        sSeekString = "XXXXX"
                        ' Second : If nothing in Database-textfield, we take a marked/selected part of the text in customerNotificationResult;
                    ElseIf Len(txtNotification.SelectedText) > 0 Then
                        ' Remove CR/LF;
                        sSeekString = Replace(Replace(Trim(txtNotification.SelectedText), vbCr, ""), vbLf, "")
                    ElseIf sSpecialString = "TELNOFEN_ACCOUNT" Then
                        ' If the payer has no account, the search text stays empty and the
                        ' not-found path is taken for this connection.
                        If Not EmptyString(oPayment.E_Account) Then
                            sSeekString = Trim(oPayment.E_Account)
                        End If
                        ' clipboard
                    ElseIf Not EmptyString(My.Computer.Clipboard.GetText) Then
                        ' Third : Then we take the clipboard's content (CTRL + V) and put it into the seekString;
                        sSeekString = My.Computer.Clipboard.GetText
                        ' NB CTRL + V only exports the content of clipboard into a textfile
                        ' To access the clipboard directly you have to use :
                        ' My.Computer.Clipboard.SetText("XXXX")
                        ' Clipboard.GetText -> clipboard-text can also be set to equal a variable (strString = Clipboard.GetText)
                        If sSeekString = "Clipboard.GetText" Then
                            ' Clipboard content that is exactly the literal "Clipboard.GetText" is
                            ' discarded and counts as empty.
                            sSeekString = ""
                        End If
                    ElseIf (sSpecialString = "TELNOFEN_FIRE") Or (sSpecialString = "KN_FIRE") Or (sSpecialString = "FENRATIA_FIRE") Then
                        ' A non-empty dummy so FIRE searches pass the empty-text gate; the FIRE
                        ' branch still substitutes this "X" into BB_MyText.
                        sSeekString = "X"

                    ElseIf iSeekNo = 1 And sSpecial = "GALRATOR" Then
                        ' For GALRATOR on button 1, the payer name shown on the form becomes the
                        ' search text.
                        sSeekString = lblPayerName.Text

                    End If

                End If

                ' Remove NonNumeric values in Customer_IdentityCode.
                ' Customer_IdentityCode can contains numbers and aphabetic characters.
                ' the customer_IdentityCode with accountNo will only contains Numerics
                If iSeekNo = 1 And sSpecial = "SOLVETRO_INNBETALINGER" Then
                    ' Applied only for SOLVETRO_INNBETALINGER on button 1, after all sources above
                    ' have been tried.
                    sSeekString = KeepNumericsOnly(sSeekString)
                End If

                ' RENNOREN and DEMO fall back to the first 8 characters of the payer name,
                ' trimmed; for example "Ola Nordmann AS" gives "Ola Nord". When bUseUltimateInfo
                ' is set, the ultimate payer name is used instead.
                If iSeekNo = 1 And (sSpecial = "RENNOREN" Or sSpecial = "DEMO") Then
                    If EmptyString(sSeekString) Then
                        If bUseUltimateInfo Then
                            sSeekString = Trim(Microsoft.VisualBasic.Left(oPayment.UltimateE_Name, 8))
                        Else
                            sSeekString = Trim(Microsoft.VisualBasic.Left(oPayment.E_Name, 8))
                        End If
                    End If
                End If

                ' Case-insensitive test (CompareMethod.Text) for the filter placeholder in the
                ' template.
                If InStr(1, sSQL, "BBRET_Filter", CompareMethod.Text) > 0 Then
                    ' Set global flag for filter
                    bFilterInUse = True
                Else
                    bFilterInUse = False
                End If

                If sSpecial = "VISMA_COLLECTORS" Then
                    sSQLFreeSeek = Replace(sSQLFreeSeek, "BB_CollectorClients", sVismaCollectorsPossibleClients, , , CompareMethod.Text)
                End If
                ' For MELROREN on button 1, non-numeric text is emptied, which makes the gate
                ' below show "no customers" instead of running the query.
                If sSpecial = "MELROREN" And iSeekNo = 1 Then
                    ' NB!! PRIMITIVE. DO NOT DO MATCH IF NOT NUMERIC (SHOULD NOT BE NECESSARY
                    ' WHEN WE CAN GET MORE THAN 1 FIELD TO INNER JOIN ON
                    If Not vbIsNumeric(sSeekString) Then
                        sSeekString = ""
                    End If
                ElseIf sSpecial = "SG FINANS" Then
                    ' With the region box checked, the quoted 'BB_ClientNo' placeholder is swapped
                    ' for the column AD.ClientManagerBranch, so the client test compares against
                    ' the branch column.
                    If chkSGRegion.CheckState = System.Windows.Forms.CheckState.Checked Then
                        sSQL = Replace(sSQL, "'BB_ClientNo'", "AD.ClientManagerBranch", , , CompareMethod.Text)
                    End If
                    ' Without a customer number, the ClientNumber clause is cut out; the template
                    ' must contain that clause exactly (case-insensitive) or nothing is removed.
                    ' Otherwise the trimmed number reaches PrepareSQL as sRetName.
                    If EmptyString(txtSGCustomerNo.Text) Then
                        sSQL = Replace(sSQL, "AND AD.ClientNumber = RIGHT('0000000' + 'BB_CustomerNo',7)", "", , , CompareMethod.Text)
                        sRetName = ""
                    Else
                        sRetName = Trim(txtSGCustomerNo.Text)
                    End If
                End If
                ' SELMEMEX gets a dummy "XXX" so an empty search still passes the gate and runs.
                If sSpecial = "SELMEMEX" And sSeekString = "" Then
                    sSeekString = "XXX"
                End If

                ' Have seekstring "" if we are to do a FreeSeek on a 'SimpleMatch'-case (without any template-code) ;
                If sSeekString <> "" Or Trim(sSpecialString) = "K90_NAME" Or Trim(sSpecialString) = "BB_NAMEANDZIP" Then


                    ' The gate above lets K90_NAME and BB_NAMEANDZIP run even with no search text;
                    ' every other code needs non-empty text.
                    Select Case Trim(sSpecialString)
                        Case ""
                            ' Single quotes are doubled before going into the SQL literal, for
                            ' example O'Brien becomes O''Brien.
                            sSQLFreeSeek = Replace(sSQL, "BB_MyText", Replace(sSeekString, "'", "''"), , , CompareMethod.Text)
                            ' The amount is (TotalDebit - TotalCredit) in hundredths, rounded; for
                            ' example 1234.56 - 200.00 = 1034.56 gives "103456". Str adds a
                            ' leading space for positive numbers, which Trim removes.
                            sSQLFreeSeek = bb_utils.PrepareSQL(sSQLFreeSeek, oPayment, oClient.ClientNo, Trim(Str(Math.Round((TotalDebit() - TotalCredit()) * 100, 0))), sRetName, oClient.Name)

                            ' BB_HistoryDays is replaced only when the text box exists, holds text
                            ' and the placeholder is found.
                            If Not txtHistoryDays Is Nothing Then
                                If txtHistoryDays.Text.Length <> 0 And sSQLFreeSeek.IndexOf("BB_HistoryDays", 1) > 0 Then
                                    sSQLFreeSeek = Replace(sSQLFreeSeek, "BB_HistoryDays", txtHistoryDays.Text, , , CompareMethod.Text)
                                End If
                            End If

                            If sSpecial = "VISMA_COLLECTORS" Then
                                sSQLFreeSeek = Replace(sSQLFreeSeek, "BB_CollectorClients", sVismaCollectorsPossibleClients, , , CompareMethod.Text)
                            End If


                            ' Templates marked "NOT IN USE" or "IKKE I BRUK" in any case are
                            ' skipped entirely; the grid and labels keep whatever earlier passes
                            ' left.
                            If Not sSQLFreeSeek.ToUpper.Contains("NOT IN USE") And Not sSQLFreeSeek.ToUpper.Contains("IKKE I BRUK") Then

                                oERPDal.SQL = sSQLFreeSeek
                                ' A failed execution becomes an exception carrying the DAL's
                                ' message, which lands in errFreeSearch.
                                If Not oERPDal.Reader_Execute() Then
                                    Throw New Exception(oERPDal.ErrorMessage)
                                End If

                                If oERPDal.Reader_HasRows Then

                                    ' sprERP_Fill receives whether an earlier connection already
                                    ' produced rows.
                                    sprERP_Fill(False, bSearchMade)

                                    lblError.Text = ""

                                    ' Set after filling, so a following connection without rows
                                    ' skips the clearing block below.
                                    bSearchMade = True

                                Else
                                    ' bSearchMade is to prevent executing this code for each extra field in query
                                    If Not bSearchMade Then
                                        frameSeekResult.Visible = False
                                        gridERP.Rows.Clear()
                                        lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                        lblError.Text = LRS(60150) ' ingen kunder funnet
                                        FilterVisible(False)
                                    End If
                                End If
                            End If
                            ' Only the toolbar text is cleared here; sSeekString keeps its value
                            ' for the next connection.
                            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = ""

                        Case "BB_NAMEANDZIP" '("bb_NameAndZip")
                            ' Entry for Customers in Microsoft Navision, where we first look for Name and then
                            ' Try further to match on Zipcode
                            ' NAME
                            ' We start with the Lastname, and try more names if nothing found

                            sTmpName = Split(Trim(oPayment.E_Name), " ")
                            ' Only the last word of the payer name is used, for example "Kari
                            ' Nordmann" gives "Nordmann"; the search text typed by the user plays
                            ' no part in this branch.
                            sSQLFreeSeek = Replace(sSQL, "BB_Name", Replace(sTmpName(UBound(sTmpName)), "'", "''"), , , CompareMethod.Text)

                            ' This branch passes the payment's invoice amount via Str, not the
                            ' debit/credit difference, and no sRetName.
                            sSQLFreeSeek = bb_utils.PrepareSQL(sSQLFreeSeek, oPayment, oClient.ClientNo, Trim(Str(oPayment.MON_InvoiceAmount)), , oClient.Name)

                            oERPDal.SQL = sSQLFreeSeek
                            If Not oERPDal.Reader_Execute() Then
                                Throw New Exception(oERPDal.ErrorMessage)
                            End If

                            ' Unlike the plain branch, a connection without rows here clears the
                            ' grid even if an earlier connection found rows.
                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = ""
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If

                            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = ""


                        Case "K90_NAME"
                            ' K90_Search receives the key "Navn=" with the text, runs the query on
                            ' oERPDal itself, and the result is read through Reader_HasRows; there
                            ' is no Reader_Execute call in the K90 branches.
                            AutoMatch.K90_Search("Navn=" + sSeekString, sSQL, oPayment.MON_InvoiceAmount, oERPDal, oPayment.VB_Profile.Custom1Value.Trim)

                            If oERPDal.Reader_HasRows Then

                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = Nothing
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If

                        Case "K90_REFNR"
                            ' Same pattern as K90_NAME, with the key "Refnr=".
                            AutoMatch.K90_Search("Refnr=" + sSeekString, sSQL, oPayment.MON_InvoiceAmount, oERPDal, oPayment.VB_Profile.Custom1Value.Trim)

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = Nothing
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If

                        Case "K90_TREKK"
                            ' Same pattern, with the key "Trekk=".
                            AutoMatch.K90_Search("Trekk=" + sSeekString, sSQL, oPayment.MON_InvoiceAmount, oERPDal, oPayment.VB_Profile.Custom1Value.Trim)

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = Nothing
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If

                        Case "K90_MCSAK_PNO"
                            ' Same pattern, with the key "CaseNo_Id=".
                            AutoMatch.K90_Search("CaseNo_Id=" + sSeekString, sSQL, oPayment.MON_InvoiceAmount, oERPDal, oPayment.VB_Profile.Custom1Value.Trim)

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = Nothing
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If

                        Case "K90_MN_REF2"
                            ' Same pattern, with the key "MN_Ref2=".
                            AutoMatch.K90_Search("MN_Ref2=" + sSeekString, sSQL, oPayment.MON_InvoiceAmount, oERPDal, oPayment.VB_Profile.Custom1Value.Trim)

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = Nothing
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If

                        Case "K90_MCSAK"
                            ' Same pattern, with the key "CaseNo=".
                            AutoMatch.K90_Search("CaseNo=" + sSeekString, sSQL, oPayment.MON_InvoiceAmount, oERPDal, oPayment.VB_Profile.Custom1Value.Trim)

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = Nothing
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If


                        Case "K90_MCKID"
                            ' Same pattern, with the key "KID=".
                            AutoMatch.K90_Search("KID=" + sSeekString, sSQL, oPayment.MON_InvoiceAmount, oERPDal, oPayment.VB_Profile.Custom1Value.Trim)

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = Nothing
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If
                        Case "K90_FRI"
                            ' Same pattern, with the key "Fri="; unlike the K90 branches above,
                            ' this one clears the search text afterwards.
                            AutoMatch.K90_Search("Fri=" + sSeekString, sSQL, oPayment.MON_InvoiceAmount, oERPDal, oPayment.VB_Profile.Custom1Value.Trim)

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = Nothing
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If
                            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = Nothing
                            ' With sSeekString cleared, the next connection re-derives its text
                            ' from the remaining sources or takes the not-found path.
                            sSeekString = Nothing

                        Case "K90_SUPER"

                            ' K90_SUPER passes the text to K90_Search without any key prefix.
                            AutoMatch.K90_Search(sSeekString, sSQL, oPayment.MON_InvoiceAmount, oERPDal, oPayment.VB_Profile.Custom1Value.Trim)

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = ""
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If
                            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = ""
                            sSeekString = ""

                        Case "GARTEVO_NAME"
                            ' We add an option to use a "+" to indicate a part of a certain firstname with a following lastname
                            ' In that case we don;t look in the firstname-field, only the lastname
                            ' Meaning that unless you use "+", you must match on the complete fullname in the invoice to
                            ' make it work ok.
                            If InStr(1, sSeekString, "+", CompareMethod.Text) > 0 Then
                                ' Lastname is between blank and "+";
                                If Not bSearchMade Then
                                    ' Splits at the first "+": for "Hans+Ol", sSeekString becomes
                                    ' "Hans" and sTmpString becomes "Ol". This runs only before
                                    ' any row has been found.
                                    sTmpString = Mid(sSeekString, InStr(1, sSeekString, "+", CompareMethod.Text) + 1)
                                    sSeekString = Microsoft.VisualBasic.Left(sSeekString, InStr(1, sSeekString, "+", CompareMethod.Text) - 1)
                                End If
                            Else
                                sTmpString = ""
                                sSeekString = sSeekString
                            End If
                            If Not EmptyString(sTmpString) Then
                                ' The part after "+" fills BB_MyText2.
                                sSQLFreeSeek = Replace(sSQL, "BB_MyText2", Replace(sTmpString, "'", "''"), , , CompareMethod.Text)
                            Else
                                ' Without "+", the whole firstname clause is removed. This Replace
                                ' uses the default binary compare, so the template must contain
                                ' the clause with exactly this spelling and case.
                                sSQLFreeSeek = Replace(sSQL, " AND a.fornavn like UPPER('%BB_MyText2%')", "")

                            End If
                            ' BB_MyText is replaced after BB_MyText2. Done the other way round,
                            ' "BB_MyText2" would turn into the search text followed by "2".
                            sSQLFreeSeek = Replace(sSQLFreeSeek, "BB_MyText", Replace(sSeekString, "'", "''"), , , CompareMethod.Text)

                            ' Called without sRetName or client name, unlike the plain branch.
                            sSQLFreeSeek = bb_utils.PrepareSQL(sSQLFreeSeek, oPayment, oClient.ClientNo, Trim(Str(oPayment.MON_InvoiceAmount)))
                            oERPDal.SQL = sSQLFreeSeek
                            If Not oERPDal.Reader_Execute() Then
                                Throw New Exception(oERPDal.ErrorMessage)
                            End If

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = ""
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If
                            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = ""
                            sSeekString = ""
                        Case "TELNOFEN_FIRE", "KN_FIRE", "FENRATIA_FIRE", "FENRATIA_MALGRUPPE", "DRADERA_MALGRUPPE" ' added 03.03.2017
                            ' removed BB_MyText2 to avoid massive searching 01.05.2012
                            If sSpecialString = "FENRATIA_MALGRUPPE" Or sSpecialString = "DRADERA_MALGRUPPE" Then
                                ' The "XXXXX" marker set earlier means no real text was found, so
                                ' BB_MyText is emptied rather than filled with the marker.
                                If sSeekString = "XXXXX" Then
                                    ' then do nothing
                                    sSQLFreeSeek = Replace(sSQL, "BB_MyText", "", , , CompareMethod.Text)
                                Else
                                    sSQLFreeSeek = Replace(sSQL, "BB_MyText", Replace(sSeekString, "'", "''"), , , CompareMethod.Text)
                                End If
                            Else
                                sSQLFreeSeek = Replace(sSQL, "BB_MyText", Replace(sSeekString, "'", "''"), , , CompareMethod.Text)
                                ' The FIRE codes also fill payer name, zip and one address into
                                ' BB_Adr2: Adr1 if present, otherwise Adr2, otherwise empty.
                                ' Quotes are doubled in each.
                                sSQLFreeSeek = Replace(sSQLFreeSeek, "BB_Name", Replace(oPayment.E_Name, "'", "''"), , , CompareMethod.Text)
                                If Not EmptyString(oPayment.E_Adr1) Then
                                    sSQLFreeSeek = Replace(sSQLFreeSeek, "BB_Adr2", Replace(oPayment.E_Adr1, "'", "''"), , , CompareMethod.Text)
                                ElseIf Not EmptyString(oPayment.E_Adr2) Then
                                    sSQLFreeSeek = Replace(sSQLFreeSeek, "BB_Adr2", Replace(oPayment.E_Adr2, "'", "''"), , , CompareMethod.Text)
                                Else
                                    sSQLFreeSeek = Replace(sSQLFreeSeek, "BB_Adr2", "", , , CompareMethod.Text)
                                End If

                                sSQLFreeSeek = Replace(sSQLFreeSeek, "BB_Zip", Replace(oPayment.E_Zip, "'", "''"), , , CompareMethod.Text)
                            End If
                            sSQLFreeSeek = bb_utils.PrepareSQL(sSQLFreeSeek, oPayment, oClient.ClientNo, Trim(Str(oPayment.MON_InvoiceAmount)))
                            oERPDal.SQL = sSQLFreeSeek
                            If Not oERPDal.Reader_Execute() Then
                                Throw New Exception(oERPDal.ErrorMessage)
                            End If

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = ""
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If
                            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = ""
                            sSeekString = ""
                        Case "EVDAREL_NAME"

                            ' Split on single spaces, so repeated spaces yield empty words that
                            ' still add CONTAINS clauses.
                            sTmpName = Split(Trim(sSeekString), " ")

                            ' fix problem with "BB_MyText"-field !!
                            ' First we take one word and replace then the actual word into the field
                            For y = 0 To UBound(sTmpName) ' 10.02.2020 - Divide in take each word then add the others as:
                                ' x AND CONTAIN(navn, y) > 0
                                ' z AND CONTAIN(navn, y) > 0 etc
                                If y = 0 Then
                                    ' The first word fills BB_MyText. Each further word is
                                    ' appended at the end of the query as " AND CONTAINS(navn,
                                    ' '...') > 0", so the template must end where an AND condition
                                    ' can follow. For example, "Per Olav Hansen" adds clauses for
                                    ' Olav and Hansen.
                                    sSQLFreeSeek = Replace(sSQL, "BB_MyText", Replace(sTmpName(y), "'", "''"), , , CompareMethod.Text)
                                Else
                                    sSQLFreeSeek = sSQLFreeSeek & " AND CONTAINS(navn, '" & Replace(sTmpName(y), "'", "''") & "') > 0"
                                End If
                            Next y

                            ' v 2.0.11 and 2.1
                            sSQLFreeSeek = bb_utils.PrepareSQL(sSQLFreeSeek, oPayment, oClient.ClientNo, Trim(Str(oPayment.MON_InvoiceAmount)))

                            oERPDal.SQL = sSQLFreeSeek
                            If Not oERPDal.Reader_Execute() Then
                                Throw New Exception(oERPDal.ErrorMessage)
                            End If

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = ""
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If
                            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = ""
                            sSeekString = ""

                        Case "EVDAREL_FNR"

                            sSQLFreeSeek = Replace(sSQL, "BB_MyText", Replace(sSeekString, "'", "''"), , , CompareMethod.Text)
                            ' This branch alone uses the caller's sRTVAmount as the amount for
                            ' PrepareSQL.
                            sSQLFreeSeek = bb_utils.PrepareSQL(sSQLFreeSeek, oPayment, oClient.ClientNo, sRTVAmount)

                            oERPDal.SQL = sSQLFreeSeek
                            If Not oERPDal.Reader_Execute() Then
                                Throw New Exception(oERPDal.ErrorMessage)
                            End If

                            If oERPDal.Reader_HasRows Then
                                sprERP_Fill(False, bSearchMade)

                                lblSeek.Text = ""
                                lblError.Text = ""
                            Else
                                frameSeekResult.Visible = False
                                gridERP.Rows.Clear()
                                lblSeek.Text = LRS(60150) ' ingen kunder funnet
                                lblError.Text = LRS(60150) ' ingen kunder funnet
                                FilterVisible(False)
                            End If
                            ToolbarMatchManual.Items(BtntxtFreeSeek).Text = ""
                            sSeekString = ""

                        Case Else
                            ' An unknown special code only shows a message; no query runs for that
                            ' connection.
                            MsgBox("FreeSearch: Error in SpecialCase " & Trim(sSpecialString), MsgBoxStyle.Exclamation)
                    End Select
                Else
                    ' Reached when the gate fails, typically because the search text is empty.
                    lblSeek.Text = LRS(60150) ' nummerseek - ingen kunder funnet
                    FilterVisible(False)
                    gridERP.Rows.Clear()
                    frameSeekResult.Visible = False
                End If
            Else
                ' No DAL exists for this slot; the localized message LRS(60106) is shown and the
                ' results are cleared.
                lblError.Text = LRS(60106)
                lblSeek.Text = LRS(60150)
                FilterVisible(False)
                gridERP.Rows.Clear()
                frameSeekResult.Visible = False
            End If
        Next lCounter

        ' Clears the selection so the same selected notification text is not picked up as search
        ' text next time.
        txtNotification.SelectionLength = 0
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ' 04.03.2019  added
        If bLoaded And gridERP.Enabled And frameSeekResult.Visible = True Then
            gridERP.Focus()
        End If

        ' Exit Sub keeps a normal run from falling into the error handler.
        Exit Sub

' The handler resets the cursor, toolbar text and grid, then shows the localized message with
' Err.Description. It does not resume, so any remaining connections are skipped.
errFreeSearch:


        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        ToolbarMatchManual.Items(BtntxtFreeSeek).Text = ""
        gridERP.Rows.Clear()
        MsgBox(LRS(15601) & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Exclamation)

    End Sub

End Class
