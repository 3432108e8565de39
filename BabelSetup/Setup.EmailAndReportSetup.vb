' Loads e-mail settings from a profile object into the e-mail form, fills the accounts form from
' the database, and prepares the report setup forms. Fill_frmEmail copies the profile's mail
' fields onto frmEmail. Fill_frmZenmeTro_TBIW_Accounts runs one SQL query through a DAL and lists
' each matching account as a tab-separated line. FindReportName turns a report number into its
' display label, and both FillAvailableReports and ReportSetupAndShow use it for their lists.
' ReportSetupAndShow creates the report forms once, reuses them on later calls, and passes the
' shared printer and SQL forms between them.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports Microsoft.VisualBasic

Partial Friend Module Setup

#Region "Private and friend functions for the setup/frmWiz"
  '-------------------------------------------------------------------------------------------
  ' Private function Fill_frmEmail (Friend)
  ' Fill the frmEmail object depending on the oProfile object
  ' Returns True when the texts are filled in on frmEmail
  '--------------------------------
  ' Changed first time : 18.04.2005
  '-------------------------------------------------------------------------------------------
    Private Function Fill_frmEmail(ByRef oProfile As Object, ByVal frmEmail As BabelSetup.frmEmail) As Boolean

        ' EmailSMTP is treated as a truth value, and exactly one of the two radio buttons ends up
        ' checked.
        If oProfile.EmailSMTP Then
            ' SMTP activated
            frmEmail.optMAPI.Checked = False
            frmEmail.optSMTP.Checked = True
        Else
            ' MAPI activated
            frmEmail.optMAPI.Checked = True
            frmEmail.optSMTP.Checked = False
        End If

        'Fill the texts on the frmEmail
        frmEmail.txtSender.Text = Trim(oProfile.EmailSender)
        frmEmail.txtDisplayName.Text = Trim(oProfile.EmailDisplayName)
        frmEmail.txtAutoSender.Text = Trim(oProfile.EmailAutoSender)
        frmEmail.txtAutoDisplayName.Text = Trim(oProfile.EmailAutoDisplayName)
        frmEmail.txtAutoReceiver.Text = Trim(oProfile.EmailAutoReceiver)
        frmEmail.txtReplyAdress.Text = Trim(oProfile.EmailReplyAdress)
        frmEmail.txtSMTPHost.Text = Trim(oProfile.EmailSMTPHost)

        ' The selection length is set to the trimmed length of each value, which is the length of
        ' the text just placed in the box, so the whole entry is selected when the form is shown.
        frmEmail.txtSender.SelectionLength = Len(Trim(oProfile.EmailSender))
        frmEmail.txtDisplayName.SelectionLength = Len(Trim(oProfile.EmailDisplayName))
        frmEmail.txtAutoSender.SelectionLength = Len(Trim(oProfile.EmailAutoSender))
        frmEmail.txtAutoDisplayName.SelectionLength = Len(Trim(oProfile.EmailAutoDisplayName))
        frmEmail.txtAutoReceiver.SelectionLength = Len(Trim(oProfile.EmailAutoReceiver))
        frmEmail.txtReplyAdress.SelectionLength = Len(Trim(oProfile.EmailReplyAdress))
        frmEmail.txtSMTPHost.SelectionLength = Len(Trim(oProfile.EmailSMTPHost))

        ' A blank or whitespace-only support address is replaced by a fixed default, so this field
        ' is never left empty.
        If Len(Trim(oProfile.EmailSupport)) = 0 Then
            frmEmail.txtSupport.Text = "support@zenlafen.net"
        Else
            frmEmail.txtSupport.Text = Trim(oProfile.EmailSupport)
        End If

        frmEmail.txtCCSupport.Text = Trim(oProfile.EmailCCSupport)
        frmEmail.txtSupport.SelectionLength = Len(Trim$(oProfile.EmailSupport))
        frmEmail.txtCCSupport.SelectionLength = Len(Trim$(oProfile.EmailCCSupport))

        ' No step above returns False, so once the function finishes without an exception it
        ' reports True.
        Fill_frmEmail = True

    End Function

    ''' <summary>
    ''' Lists every account linked to the current company and to this filesetup in lstAccounts. If
    ''' the connection fails or the query cannot run, an exception carrying the DAL error text is
    ''' thrown.
    ''' </summary>
    Private Sub Fill_frmZenmeTro_TBIW_Accounts(ByRef oFilesetup As valdeNia.Filesetup)
        Dim myDal As valdeNia.DAL = Nothing
        Dim sMySQL As String = ""
        Dim iCount As Integer = 0

        myDal = New valdeNia.DAL
        myDal.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
        ' The connection is opened before the Try block, so the Finally below only handles a DAL
        ' that is already connected.
        If Not myDal.ConnectToDB() Then
            Throw New Exception(myDal.ErrorMessage)
        End If

        'Select all the accounts that belongs to that company and that FileSetup_ID


        ' XNET - 14.09.2011
        ' Changed order from Client_ID to Account
        sMySQL = "SELECT A.Client_ID, A.Account_ID, A.Account, " & _
          "A.GLAccount, A.GLResultsAccount, A.ConvertedAccount, " & _
          "A.ContractNo, A.AvtaleGiroID, A.SWIFTAddr, " & _
          "A.AccountCountryCode, A.CurrencyCode, A.DebitAccountCountryCode " & _
          "FROM Account A, Client C, ClientFormat F " & _
          "WHERE C.Company_ID = " & Trim$(Str(oProfile.Company_ID)) & _
          " AND F.FormatIn =" & Str(oFilesetup.FileSetup_ID) & _
          " AND F.Client_ID = C.Client_ID AND F.Company_ID = C.Company_ID " & _
          "AND C.Client_ID = A.Client_ID AND C.Company_ID = A.Company_ID " & _
          "ORDER BY Account"

        myDal.SQL = sMySQL

        Try
        If myDal.Reader_Execute Then
            With frmZenmeTro_TBIW_Accounts
                .lstAccounts.Items.Clear()
                If myDal.Reader_HasRows Then
                    ' Each row becomes one list entry. The fields are joined with tabs in a fixed
                    ' order that ends with Client_ID, so code that splits an entry by tab depends
                    ' on that order.
                    Do While myDal.Reader_ReadRecord

                        'Add elements to the ListBox
                        listitem = New _MyListBoxItem("", 0)
                        ' The Account value goes through PadRight with a width of 100 and a space,
                        ' and the other columns follow after tab characters.
                        listitem.ItemString = PadRight(myDal.Reader_GetString("Account", True), 100, " ") & vbTab & myDal.Reader_GetString("GLAccount", True) & vbTab & myDal.Reader_GetString("GLResultsAccount", True) & vbTab & _
                                      myDal.Reader_GetString("ConvertedAccount", True) & vbTab & myDal.Reader_GetString("ContractNo", True) & vbTab & _
                                      myDal.Reader_GetString("AvtaleGiroID", True) & vbTab & myDal.Reader_GetString("SWIFTAddr", True) & vbTab & _
                                      myDal.Reader_GetString("AccountCountryCode", True) & vbTab & myDal.Reader_GetString("CurrencyCode", True) & vbTab & _
                                      myDal.Reader_GetString("DebitAccountCountryCode", True) & vbTab & myDal.Reader_GetString("Client_ID", True)
                        ' Account_ID is kept as the item's data, so a selected line can be traced
                        ' back to its Account row. The value must be convertible by CInt.
                        listitem.ItemData = CInt(myDal.Reader_GetString("Account_ID", True))

                        .lstAccounts.Items.Add(listitem)
                        iCount = iCount + 1
                    Loop

                    ' When exactly one account matches, it is selected automatically. With zero or
                    ' several matches, nothing is selected and the user must choose.
                    If iCount = 1 Then
                        'Autoselect
                        .lstAccounts.SelectedIndex = 0
                    Else
                        .lstAccounts.SelectedIndex = -1
                    End If

                Else
                    iCount = 0
                    .lstAccounts.SelectedIndex = -1
                End If
            End With
        Else
            ' The message starts with the localized text from LRSCommon(45002), followed by the
            ' DAL's error text.
            Throw New Exception(LRSCommon(45002) & myDal.ErrorMessage)
        End If

        Finally
        ' The DAL is always closed here, including when reading or building the list throws.
        If Not (myDal Is Nothing) Then
            myDal.Close()
            myDal = Nothing
        End If
        End Try

    End Sub

    '====================================================================================================================
    Private Sub FillAvailableReports(ByVal lst As System.Windows.Forms.ComboBox)
        ' Fills the combo box with a fixed set of report numbers. Each item's data is the report
        ' number and its label comes from FindReportName. Number 602 has a label in FindReportName
        ' but is not offered in this list.
        lst.Items.Clear()

        lst.Items.Add(New _MyListBoxItem(FindReportName(1), 1))
        lst.Items.Add(New _MyListBoxItem(FindReportName(2), 2))
        lst.Items.Add(New _MyListBoxItem(FindReportName(3), 3))
        lst.Items.Add(New _MyListBoxItem(FindReportName(4), 4))
        lst.Items.Add(New _MyListBoxItem(FindReportName(5), 5))
        lst.Items.Add(New _MyListBoxItem(FindReportName(7), 7)) ' 15.09.2009 03 changed to 7
        lst.Items.Add(New _MyListBoxItem(FindReportName(11), 11))
        lst.Items.Add(New _MyListBoxItem(FindReportName(12), 12))
        lst.Items.Add(New _MyListBoxItem(FindReportName(503), 503))
        lst.Items.Add(New _MyListBoxItem(FindReportName(504), 504))
        lst.Items.Add(New _MyListBoxItem(FindReportName(505), 505))
        lst.Items.Add(New _MyListBoxItem(FindReportName(506), 506))
        lst.Items.Add(New _MyListBoxItem(FindReportName(507), 507))
        lst.Items.Add(New _MyListBoxItem(FindReportName(508), 508))
        lst.Items.Add(New _MyListBoxItem(FindReportName(509), 509))
        lst.Items.Add(New _MyListBoxItem(FindReportName(510), 510))
        lst.Items.Add(New _MyListBoxItem(FindReportName(512), 512))
        lst.Items.Add(New _MyListBoxItem(FindReportName(603), 603))
        lst.Items.Add(New _MyListBoxItem(FindReportName(912), 912))
        lst.Items.Add(New _MyListBoxItem(FindReportName(950), 950))
        lst.Items.Add(New _MyListBoxItem(FindReportName(990), 990))
        lst.Items.Add(New _MyListBoxItem(FindReportName(1001), 1001))
        lst.Items.Add(New _MyListBoxItem(FindReportName(1003), 1003))

    End Sub
    ''' <summary>
    ''' Most labels are localized text from LRS followed by the report number, padded to three
    ''' digits, in parentheses. For example, 1 gives LRS(60262) &amp; " (001)". An unknown number
    ''' does not throw; it returns a "not available" message as the label.
    ''' </summary>
    Public Function FindReportName(ByVal iNo As Integer) As String

        Select Case iNo
            Case 1
                FindReportName = LRS(60262) & " (001)"
            Case 2
                FindReportName = LRS(60263) & " (002)"
            Case 3
                FindReportName = LRS(60264) & " (003)"
            Case 4
                FindReportName = LRS(60322) & " (004)"
            Case 5
                FindReportName = LRS(60323) & " (005)"
            Case 7
                FindReportName = "Incoming ACH/Lockbox (007)"
            Case 11
                FindReportName = LRS(60265) & " (011)"
            Case 12
                FindReportName = "CONTRL (012)"
            Case 503
                FindReportName = LRS(60259) & " (503)"
            Case 504
                FindReportName = LRS(60260) & " (504)"
            Case 505
                FindReportName = LRS(60261) & " (505)"
            Case 506
                FindReportName = LRS(60368) & " (506)"
            Case 507
                FindReportName = LRS(60369) & " (507)"
            Case 508
                FindReportName = LRS(60419) & " (508)"
            Case 509
                FindReportName = LRS(60430) & " (509)"
            Case 510
                FindReportName = LRS(60431) & " (510)"
            Case 512
                FindReportName = LRS(60623) & " (512)"
            Case 602
                FindReportName = LRS(60390) & " (602)"
            Case 603
                FindReportName = LRS(60595) & " (603)"
            Case 912
                FindReportName = LRS(60550) & " (912)"
            Case 950
                ' Any "&" is removed from the localized text because it is a keyboard-accelerator
                ' marker in Windows Forms captions, which should not show in a list label.
                FindReportName = Replace(LRS(60137), "&", "") & " (950)"
            Case 990
                FindReportName = LRS(60037) & " (990)"
            Case 1001
                FindReportName = LRS(60690) & " (1001)"
            Case 1003
                FindReportName = "Melvario (1003)"
            Case Else
                FindReportName = "Report: " & iNo.ToString & " is not available!"
        End Select

    End Function

    ''' <summary>
    ''' Each form is created only if it does not exist yet, so later calls reuse the same instances
    ''' and whatever state they hold.
    ''' </summary>
    Private Sub ReportSetupAndShow()
        If frmWiz_Report Is Nothing Then
            frmWiz_Report = New frmWiz_Report
        End If
        If frmReportAdvanced Is Nothing Then
            frmReportAdvanced = New frmReportAdvanced
            ' The available-reports list is filled only when the form is first created, which
            ' keeps repeated calls from adding duplicate items.
            FillAvailableReports(frmReportAdvanced.lstReport)
        End If
        If frmReportPrinter Is Nothing Then
            frmReportPrinter = New frmReportPrinter
        End If
        If frmReportSQL Is Nothing Then
            frmReportSQL = New frmReportSQL
        End If

        frmWiz_Report.SetfrmReportAdvanced(frmReportAdvanced)
        frmWiz_Report.PassfrmReportPrinter(frmReportPrinter)

        With frmWiz_Report.lstReport
            .Items.Clear()
            ' Each configured report is listed with its Index as item data. If it has no custom
            ' ReportName, the standard label for its ReportNo is used instead.
            For Each oReport In oFilesetup.Reports
                If EmptyString(oReport.ReportName) Then 'ReportName (Øverste til høyre i frmWiz_Report
                    .Items.Add(New _MyListBoxItem(FindReportName(oReport.ReportNo), oReport.Index))
                Else
                    .Items.Add(New _MyListBoxItem(Trim(oReport.ReportName), oReport.Index))
                End If
            Next
        End With

        ' If oReport is still Nothing after the loop, a new Report object is created so that later
        ' code has one to work with.
        If oReport Is Nothing Then
            oReport = New valdeNia.Report
        End If
        With frmReportAdvanced.lstSorting
            .Items.Clear()
            .Items.Add(LRS(60563))
            .Items.Add(LRS(60564))
            .Items.Add(LRS(60565))
            .Items.Add(LRS(60566))
            .Items.Add(LRS(60567))
            .Items.Add(LRS(60568))
            .Items.Add(LRS(60626))
        End With

        ' XNET 16.10.2012
        With frmReportAdvanced.lstReportWhen
            .Items.Clear()
            ' Each timing option carries a fixed numeric code (1000 up to 9999) as its item data.
            ' The stored value is therefore the code rather than the list position, and adding
            ' entries does not change existing codes.
            .Items.Add(New _MyListBoxItem(LRS(60569), 1000)) 'Ved ENDRET MOTTAKER
            .Items.Add(New _MyListBoxItem(LRS(60570), 1100)) 'Ved BYTTE AV SIDE
            .Items.Add(New _MyListBoxItem(LRS(60571), 1200)) 'Ved BYTTE AV Fil
            .Items.Add(New _MyListBoxItem(LRS(60572), 2000)) 'Normal alle kunder
            .Items.Add(New _MyListBoxItem(LRS(60573), 2100)) 'Normal utvalgt kunde
            .Items.Add(New _MyListBoxItem(LRS(60574), 4000)) 'IMMEDIATE alle kunder
            .Items.Add(New _MyListBoxItem(LRS(60575), 4010)) 'IMMEDIATE utvalgt kunder
            ' XNET 10.11.2011
            .Items.Add(New _MyListBoxItem(LRS(60622), 5000)) 'Ved MANUELL KJØRING/PÅMINNELSER
            .Items.Add(New _MyListBoxItem(LRS(60688), 9999)) 'Ikke GL, bare rapporter, lister etc.
        End With

        ' The shared printer and SQL forms are passed to both setup forms, and the filesetup goes
        ' to frmWiz_Report, so the forms work on the same objects.
        frmReportAdvanced.PassfrmReportPrinter(frmReportPrinter)
        frmReportAdvanced.PassfrmReportSQL(frmReportSQL)
        frmWiz_Report.PassfrmReportSQL(frmReportSQL)
        frmWiz_Report.PassFilesetup(oFilesetup)

    End Sub
#End Region

End Module
