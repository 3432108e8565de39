' Configures the manual matching form for the active customer profile and stores the values it is
' given before it runs. SetSpecialInternal first loads the column labels and sets default field
' widths and the filter state. It then branches on sSpecial to show, move or disable controls and
' to change widths. One branch opens an archive connection, and another reads a currency-check
' query from the ERP setup. The setters write into the same form fields this code reads. For
' example, SetBabelFiles must run before the branch that reads oBabelFiles.VB_Profile, or that
' read fails on a null object.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports System.Diagnostics.Debug
Imports valdeNia
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmMATCH_Manual
    Inherits System.Windows.Forms.Form

#Region "Global declarations"

#End Region

    ''' <summary>
    ''' Returns nothing explicitly, so the Boolean result stays False. All of its work is done
    ''' through form fields and controls.
    ''' </summary>
    Private Function SetSpecialInternal() As Boolean
        Dim aArchive() As String
        Dim aERPInfo(,,) As String
        Dim i As Int64
        Dim oDal As valdeNia.DAL = Nothing

        ' Fills the label variables passed to it. Nothing is done on failure, so the lines below
        ' use whatever values those variables hold either way.
        If Not RetrieveLabels(oDal, "1", sBBRET_CustomerNoLabel, sBBRET_InvoiceNoLabel, sBBRET_ClientNoLabel, sBBRET_VendroNoLabel, sBBRET_CurrencyLabel, sBBRET_ExchangeRateLabel, sBBRET_GeneralLedgerLabel, sBBRET_VoucherNoLabel, sBBRET_NameLabel, sBBRET_FreetextLabel, sBBRET_CurrencyAmountLabel, sBBRET_Currency2Label, sBBRET_DiscountLabel, sBBRET_BackPaymentLabel, sBBRET_MyFieldLabel, sBBRET_MyField2Label, sBBRET_MyField3Label, sBBRET_Dim1Label, sBBRET_Dim2Label, sBBRET_Dim3Label, sBBRET_Dim4Label, sBBRET_Dim5Label, sBBRET_Dim6Label, sBBRET_Dim7Label, sBBRET_Dim8Label, sBBRET_Dim9Label, sBBRET_Dim10Label) Then
        End If

        ' The invoice search field on the toolbar takes its caption and tooltip from the
        ' invoice-number label, so both follow the label setup.
        Me.ToolbarMatchManual.Items(BtnlblInvoiceSeek).Text = sBBRET_InvoiceNoLabel
        Me.ToolbarMatchManual.Items(BtntxtInvoiceSeek).ToolTipText = sBBRET_InvoiceNoLabel
        ' The filter captions come from LRS. One profile below replaces them with other LRS
        ' entries.
        sBBRET_FilterOnLabel = LRS(55029)
        sBBRET_FilterOffLabel = LRS(55030)

        ' Try making default settings
        iBBRET_ClientNoWidth = 8
        ' Defaults are set before the Select so each profile only overrides the widths it needs;
        ' SISMO, NFR, DRAVOBEX/COAST and VOLMAX do.
        iBBRET_CustomerNoWidth = 8
        iBBRET_InvoiceNoWidth = 8
        iBBRET_LedgerAccountWidth = 6
        bLedgerAccountHasFixedWidth = False

        ' The filter starts on. Only one branch turns it off, and that branch also clears
        ' bFilterDefaultValue.
        bFilterIsOn = True

        ' Any sSpecial value not listed falls to Case Else, which only handles the import button.
        Select Case sSpecial
            Case "LINDORFF"
                cmdImportFile.Visible = True

            Case "GARDAVEX_OP"
                ' 0903 Denne skal være filterpassiv
                ToolbarMatchManual.Items(BtnContinue).Enabled = False
            Case "CONECT_INKASSO"
                ' 0903 Denne skal være filterpassiv
                ToolbarMatchManual.Items(BtnContinue).Enabled = False

            Case "ODIN"
                mnuFilterSpecial.Visible = True
                ' Shows the currency code in the menu text. For example, sFilter "VALUTA-USD"
                ' gives "- Valuta - USD", while any value not starting with "VALUTA-" gives just
                ' "- Valuta".
                mnuFilterSpecial.Text = "- Valuta" & IIf(VB.Left$(sFilter, 7) = "VALUTA-", " - " & VB.Right(sFilter, 3), "")
                ' Assumes first 2 fields is clientnamen and clientno. Hardcoded as we have no knowledge
                'about the other fields in BBRET.TXT ;-)
                If bUseArchive Then
                    oArchive = New vbArchive.Archive
                    ReDim Preserve aArchive(3)
                    ' The array returned here replaces the one sized above. Element 0 is passed as
                    ' text and element 1 through Val, which yields 0 for non-numeric text.
                    aArchive = GetArchiveInfo(1)
                    oArchive.InitiateAndConnect(aArchive(0), Val(aArchive(1)))
                End If

            Case "AKTIV_KAPITAL"
                ' Added 17.03.2010 - In-activate button "Lagre betaling", to prevent asking for person to make changes. Chnges will not be saved to database.
                ToolbarMatchManual.Items(BtnContinue).Enabled = False
            Case "KREDINOR_K90", "KREDINOR_K90NY"
                lblVoucherNo.Visible = True
            Case "KN"
                ' Positions are written in twips and converted to pixels for the current screen,
                ' so placement scales with display DPI.
                cmdDRADERANameAddress.Top = VB6.TwipsToPixelsY(120)
                cmdDRADERANameAddress.Visible = True
                lblDRADERAType.Visible = True
            Case "REDCROSS", "LHL" 'added LHL 21.09.2015
                cmdDRADERANameAddress.Top = VB6.TwipsToPixelsY(140)
                cmdDRADERANameAddress.Left = VB6.TwipsToPixelsX(6200)

                cmdDRADERANameAddress.Visible = True
                lblDRADERAType.Visible = True
            Case "SISMO"
                ' Added 25.10.2011

                ' XNET 17.01.2013
                cmbSISMOSetCode.Visible = True
                cmbSISMOSetCode.Enabled = True
                cmdImportFile.Visible = True

                ' Both flags are cleared so this profile opens with the filter off.
                bFilterDefaultValue = False 'Legg alltid inn regelen "Vis ikke FI/FII - ekskl utenl)"
                bFilterIsOn = False
                lblVoucherNo.Visible = True
                ' legg inn checkbox for spesialmerking
                chkSpecialMark.Text = "Mottatt spesifikasjonsliste"
                chkSpecialMark.Enabled = True
                chkSpecialMark.Visible = True
                chkSpecialMark.Top = VB6.TwipsToPixelsY(5250)
                chkSpecialMark.Left = VB6.TwipsToPixelsX(6000)
                ' set new width for invoiceno
                iBBRET_InvoiceNoWidth = 28
            Case "SPBK1_PORTEFOLJE", "MODHI_NORGE", "ARAGORN"
                chkSpecialMark.Text = "Mottatt spesifikasjonsliste"
                chkSpecialMark.Enabled = True
                chkSpecialMark.Visible = True
                chkSpecialMark.Top = VB6.TwipsToPixelsY(1100)
                chkSpecialMark.Left = VB6.TwipsToPixelsX(300)
            Case "SG FINANS"
                ' Converts the form's top and the search label's height to twips, adds 150 twips,
                ' and converts the sum back to pixels.
                chkSGRegion.Top = VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + VB6.PixelsToTwipsY(Me.lblSeek.Height) + 150)
                chkSGRegion.Left = VB6.TwipsToPixelsX(lSeek_Left + 4600)
                chkSGRegion.Visible = True
                chkSGRegion.Enabled = True
                lblVoucherNo.Visible = True
                lblVoucherNo.Width = VB6.TwipsToPixelsX(1900)
                txtLBLSGCustomerNo.Visible = False
                txtSGCustomerNo.Visible = False
                chkSGRegion.Visible = False
                txtLBLSGCustomerNo.Enabled = False
                txtSGCustomerNo.Enabled = False
                chkSGRegion.Enabled = False

                cmbSISMOSetCode.Visible = True
                cmbSISMOSetCode.Enabled = True
                ' The four set codes are added in this order, and SelectedIndex 0 picks "Vanlig".
                cmbSISMOSetCode.Items.Add("Vanlig")
                cmbSISMOSetCode.Items.Add("Inkasso")
                cmbSISMOSetCode.Items.Add("Direkte")
                cmbSISMOSetCode.Items.Add("Eksportinnbetaling")
                cmbSISMOSetCode.SelectedIndex = 0

                sBBRET_FilterOnLabel = LRS(55031)
                sBBRET_FilterOffLabel = LRS(55032)

                ToolbarMatchManual.Items(BtnContinue).Enabled = False

                aERPInfo = GetERPDBInfo(oBabelFiles.VB_Profile.Company_ID, 5, -1)
                ' Scans the third dimension of the ERP info for an entry tagged CHECK_AGREEMENTCUR
                ' in slot 4 and keeps its trimmed slot 0 text. If several entries match, the last
                ' one wins. If none match, sSGValidateCurrencySQL keeps its earlier value.
                For i = 0 To UBound(aERPInfo, 3)
                    If UCase(aERPInfo(0, 4, i)) = "CHECK_AGREEMENTCUR" Then
                        sSGValidateCurrencySQL = Trim(aERPInfo(0, 0, i))
                    End If
                Next i

            Case "SKAGERAK ENERGI"
                ToolbarMatchManual.Items(BtnContinue).Enabled = False
            Case "VISMA_COLLECTORS"
                'Added 21.01.2021
                ToolbarMatchManual.Items(BtnContinue).Enabled = False
            Case "NFR"
                'Added 14.01.2022
                iBBRET_ClientNoWidth = 8
                iBBRET_CustomerNoWidth = 12
                iBBRET_InvoiceNoWidth = 12
            Case "DRAVOBEX", "COAST"
                'Hardcoded because of the ERP Nav
                iBBRET_LedgerAccountWidth = 10
                bLedgerAccountHasFixedWidth = True
            Case "BERGENEHOLM"
                'HARDCODED RULE
                cmdDRADERANameAddress.Text = "Endre postering"
                cmdDRADERANameAddress.Top = VB6.TwipsToPixelsY(120)
                cmdDRADERANameAddress.Left = VB6.TwipsToPixelsX(6500)
                cmdDRADERANameAddress.Width = VB6.TwipsToPixelsX(1500)
                cmdDRADERANameAddress.Visible = True
                cmdDRADERANameAddress.Enabled = True
            Case "VOLMAX"
                'HARDCODED RULE, Ledgeraccount can have 6 or 8 numbers
                '6 numbers ==> ClientNo
                '8 numbers ==> CustomerNo
                iBBRET_LedgerAccountWidth = 8
                ' A width of 8 covers the longer of the two allowed lengths, and without a fixed
                ' width the 6-digit accounts also pass the length test.
                bLedgerAccountHasFixedWidth = False
            Case "BKK_AGRESSO"
                ToolbarMatchManual.Items(BtnContinue).Enabled = False
                'Made mandatory to use Combomatch due to validating theirs inputfiles
            Case Else
                ' Without a profile, the import button appears only when swap files exist, and it
                ' is placed at a fixed spot near the top.
                If bSwapFilesExists Then
                    cmdImportFile.Top = VB6.TwipsToPixelsY(120)
                    cmdImportFile.Left = VB6.TwipsToPixelsX(6800)
                    cmdImportFile.Visible = True
                    cmdImportFile.Enabled = True
                End If

        End Select

    End Function
    ''' <summary>
    ''' The setters below only copy their argument into a form field and return the default False.
    ''' SetSpecialInternal reads the values they set, so they have to be called before it.
    ''' </summary>
    Public Function SetSaveBabelFiles(ByRef bSave As Boolean) As Boolean
        bSaveBabelFiles = bSave
    End Function
    Friend Function SetBabelFiles(ByRef oImportObj As BabelFiles) As Boolean
        oBabelFiles = oImportObj
    End Function
    Public Function SetFilesetup_ID(ByRef s As String) As Boolean
        sFilesetup_ID = s
    End Function
    Public Function SetAlsoMatchOCR(ByRef b As Boolean) As Boolean
        bAlsoMatchOCR = b
    End Function
    ''' <summary>
    ''' bUseArchive is read by the currency-filter branch of SetSpecialInternal. It only opens an
    ''' archive connection if this was set to True beforehand.
    ''' </summary>
    Public Function SetUseArchive(ByVal b As Boolean) As Boolean
        bUseArchive = b
    End Function

End Class
