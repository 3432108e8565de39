' Opens a correction dialog for one payment in a set of imported files and writes the user's edits
' back into the payment objects. The dialog is filled from the payment and marked up from a table
' of validation findings. The caller sets BabelFiles, Filename and InfoArray, and optionally
' ShowAll or EditAll, then calls Show and reads CorrectReturn afterwards. Show finds the file,
' batch, payment and invoice from a position key in the findings table, fills four forms, colours
' and locks fields per finding, then reopens the modal main form until it returns 1 to 4. Saving
' copies back the fields named by findings, widened to all fields by ShowAll or EditAll, and
' Delete removes the payment from its batch. Option Compare Text makes every string comparison in
' this class case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports valdeNia.DataAccess
Imports valdeNia.BabelFiles

''' <summary>
''' Registered for COM under the ProgId Correct_NET.Correct. Each instance holds the inputs for a
''' Show call, the payment it resolved and the result code of its last dialog.
''' </summary>
<System.Runtime.InteropServices.ProgId("Correct_NET.Correct")> Public Class Correct
    'Variables to hold property values
    Private oBabelFiles As BabelFiles
    ''' <summary>
    ''' Batch that holds the payment being corrected. Show sets it, and the Delete branch uses it to
    ''' remove the payment and reindex the remaining ones.
    ''' </summary>
    Private oBatch As Batch
    ''' <summary>
    ''' Payment being corrected. Show sets it before any form is filled, and PopulateNBCodes reads
    ''' it, so that helper only works after Show has assigned this field.
    ''' </summary>
    Private oPayment As Payment

    Private sFilename As String 'Holds value for Filename Property of class
    ''' <summary>
    ''' Findings table with one column per finding. Row 0 of column 0 holds the comma-separated
    ''' file, batch, payment and invoice positions. Row 1 holds the information name matched in
    ''' Show, row 2 the message text, row 3 the error flag, row 4 the correctable flag and row 5 a
    ''' payment type text. Only column 0 supplies the position key.
    ''' </summary>
    Private aInfoArray(,) As Object 'Holds value for the InfoArray-property of class
    ''' <summary>
    ''' Last value returned by the main form's iReturnValue. It stays 0 until Show has run the
    ''' dialog at least once.
    ''' </summary>
    Private iCorrectReturn As Integer
    ''' <summary>
    ''' When True, every field is enabled and Save copies every field back, but the receiver name,
    ''' address and account are written only for findings that allow it.
    ''' </summary>
    Private bShowAllPayments As Boolean 'Holds value for showallpayments
    ''' <summary>
    ''' When True, every finding counts as correctable, so no warnings are counted and nothing is
    ''' locked by the correctable flag. All fields are enabled, and Save also writes the receiver
    ''' name, address and account unconditionally.
    ''' </summary>
    Private bEditAll As Boolean

    '-------------------------------------------------------------------------
    ' Name: BabelFiles
    'Purpose:
    ' Global maintenance of Collection of Babelfile objects
    'Description:
    'BabelFiles.Add(o_newBabelFiles)
    ' Add added after import of file
    '-------------------------------------------------------------------------
    Public Property BabelFiles() As BabelFiles
        Get
            BabelFiles = oBabelFiles
        End Get
        Set(Value As BabelFiles)
            oBabelFiles = Value
        End Set
    End Property
    ''' <summary>
    ''' Write-only. Show puts it in the main form's file name box and also hands it to the form's
    ''' Filename property.
    ''' </summary>
    Public WriteOnly Property Filename() As String
        Set(Value As String)
            sFilename = Value
        End Set
    End Property
    ''' <summary>
    ''' Must be set before Show, which indexes column 0 and rows 0 to 5 with no bounds check. The
    ''' table therefore needs at least one column and six rows.
    ''' </summary>
    Public WriteOnly Property InfoArray() As Object(,)
        Set(Value As Object(,))
            aInfoArray = VB6.CopyArray(Value)
        End Set
    End Property
    ''' <summary>
    ''' Narrows the stored Integer to Short for the caller. It is meaningful only after Show has
    ''' returned.
    ''' </summary>
    Public ReadOnly Property CorrectReturn() As Short
        Get
            CorrectReturn = CShort(iCorrectReturn)
        End Get
    End Property

    ''' <summary>
    ''' Set before Show. See bShowAllPayments for what it widens.
    ''' </summary>
    Public WriteOnly Property ShowAll() As Boolean
        'Inn-property
        Set(Value As Boolean)
            bShowAllPayments = Value
        End Set
    End Property
    ''' <summary>
    ''' Set before Show. See bEditAll for its effect on marking, counting and saving.
    ''' </summary>
    Public WriteOnly Property EditAll() As Boolean
        Set(Value As Boolean)
            bEditAll = Value
        End Set
    End Property
    Sub Class_Terminate_Renamed()

    End Sub
    ''' <summary>
    ''' Runs the whole correction session and follows a fixed order. It resolves the payment from
    ''' the key, fills the four forms, applies each finding's colour, icon, lock and Tag, and
    ''' enables everything under ShowAll or EditAll. It then shows the main form in a loop and acts
    ''' on its return value. All four forms are created here and disposed once the loop ends, so
    ''' none of them outlives a call.
    ''' </summary>
    Sub Show()

        Dim iCounter As Integer
        Dim iNoOfErrors As Integer, iNoOfWarnings As Integer
        Dim sFreetext As String, aFreetexts(,) As String
        Dim sTmp As String, bCorrect As Boolean
        Dim sError As String, bThisInfoIsError As Boolean
        Dim sAccount As String
        Dim iCounter2 As Integer, frmCorrectX As frmCorrect
        Dim frmCorrectNameAddress As frmCorrectNameAddress
        Dim frmCorrectBank As frmCorrectBank
        Dim frmCorrectOther As frmCorrectOther
        Dim oBabelFile As BabelFile
        Dim oInvoice As Invoice
        Dim oFreetext As Freetext

        Dim iBabel As Integer
        Dim iBatch As Integer
        Dim iPayment As Integer
        Dim iInvoice As Integer

        Dim iSubstrPos As Short

        ' The bank, other and name/address forms are never shown from here. They are handed to the
        ' main form, which is the only one opened with ShowDialog.
        frmCorrectX = New frmCorrect
        frmCorrectNameAddress = New frmCorrectNameAddress
        frmCorrectBank = New frmCorrectBank
        frmCorrectOther = New frmCorrectOther

        '29.08.2017 - Added
        iBabel = xDelim(aInfoArray(0, 0), ",", 1, "", "", "")
        ' Together with iBabel above, these take parts 2 to 4 of the comma-delimited key in
        ' aInfoArray(0, 0) through xDelim. With Option Strict Off the returned text converts
        ' implicitly to Integer, so a non-numeric part raises an exception here.
        iBatch = xDelim(aInfoArray(0, 0), ",", 2, "", "", "")
        iPayment = xDelim(aInfoArray(0, 0), ",", 3, "", "", "")
        iInvoice = xDelim(aInfoArray(0, 0), ",", 4, "", "", "")

        ' The file, batch and payment positions are used directly as collection indexes. The
        ' invoice position is only used later, behind invoice-count checks.
        oBabelFile = oBabelFiles.Item(iBabel)
        oBatch = oBabelFile.Batches.Item(iBatch)
        oPayment = oBatch.Payments.Item(iPayment)

        frmCorrectX.txtFilename.Text = sFilename
        ' Amounts are held in hundredths, so 123456 is shown as 1,234.56, with grouping and
        ' decimal separators following the current culture.
        frmCorrectX.txtTotalAmount.Text = Format(oBabelFile.MON_InvoiceAmount / 100, "##,##0.00")
        frmCorrectX.txtNoOfPayments.Text = CStr(oBabelFile.No_Of_Transactions)
        frmCorrectX.txtI_Name.Text = oPayment.I_Name
        frmCorrectX.txtI_Account.Text = oPayment.I_Account
        frmCorrectX.txtCompanyNo.Text = oBabelFile.IDENT_Sender
        frmCorrectX.txtPayOwnRef.Text = oPayment.REF_Own

        If aInfoArray(5, 0) = "FI Payment" Or aInfoArray(5, 0) = "General Payment" Or aInfoArray(5, 0) = "ACH Payment" Or aInfoArray(5, 0) = "Salary" Then
            sTmp = oPayment.E_Name & vbCrLf & oPayment.E_Adr1 & vbCrLf & oPayment.E_Adr2
            sTmp = sTmp & vbCrLf & oPayment.E_Adr3 & " " & oPayment.E_Zip
            sTmp = sTmp & " " & oPayment.E_City
        Else
            sTmp = oPayment.E_Name & vbCrLf & oPayment.E_Adr1 & vbCrLf & oPayment.E_Adr2
            sTmp = sTmp & vbCrLf & oPayment.E_Adr3 & vbCrLf & oPayment.E_Zip
            sTmp = sTmp & " " & oPayment.E_City
        End If

        frmCorrectX.txtE_Name_Adress.Text = sTmp
        frmCorrectX.txtE_Account.Text = oPayment.E_Account

        ' The stored date string is turned into a date for display by StringToDate. Save and
        ' Correct & copy turn the box text back with DateToString.
        frmCorrectX.txtDate_Payment.Text = CStr(StringToDate(oPayment.DATE_Payment))

        frmCorrectX.txtDate_Payment.Text = CStr(StringToDate(oPayment.DATE_Payment))
        frmCorrectX.txtPayMON_InvoiceAmount.Text = Format(oPayment.MON_InvoiceAmount / 100, "##,##0.00")
        frmCorrectX.txtMON_InvoiceCurrency.Text = oPayment.MON_InvoiceCurrency
        frmCorrectX.txtPayType.Text = oPayment.PayType

        ' A blank or "0" cheque value leaves the box unchecked, and any other value checks it.
        ' Save writes 2 for checked and 0 for unchecked.
        If Trim(oPayment.Cheque) = "" Or CStr(oPayment.Cheque) = "0" Then
            frmCorrectX.chkCheque.CheckState = System.Windows.Forms.CheckState.Unchecked
        Else
            frmCorrectX.chkCheque.CheckState = System.Windows.Forms.CheckState.Checked
        End If

        ' And does not short-circuit, so both counts are always evaluated. The amount comes from
        ' the keyed invoice, while the own reference and free text always come from invoice 1.
        If oPayment.Invoices.Count > 0 And oPayment.Invoices.Count >= iInvoice Then
            frmCorrectX.txtInvMON_InvoiceAmount.Text = Format(oPayment.Invoices.Item(iInvoice).MON_InvoiceAmount / 100, "##,##0.00")
            frmCorrectX.txtInvOwnRef.Text = oPayment.Invoices(1).REF_Own

            'Build freetext into one string
            '-----------------------------------
            If oPayment.Invoices(1).Freetexts.Count = 0 Or _
                (oPayment.DnBNORTBIPayType = "REF" And Not EmptyString(oPayment.Invoices(1).Unique_Id)) Then
                ' The unique id replaces the free text in two cases: when invoice 1 has no free
                ' texts, or when DnBNORTBIPayType is "REF" and the id is not empty.
                sFreetext = oPayment.Invoices(1).Unique_Id
            Else
                sFreetext = vbNullString
                ' Free text lines are joined with no separator, so lines "ABC" and "DEF" show as
                ' "ABCDEF".
                For Each oFreetext In oPayment.Invoices(1).Freetexts
                    sFreetext = sFreetext & oFreetext.Text
                Next oFreetext
            End If
        End If
        frmCorrectX.txtFreetext.Text = sFreetext

        ' The label text depends on the notification party. A value of 1 uses LRS text 60127, and
        ' anything else uses 60144.
        If oPayment.NOTI_NotificationParty = 1 Then
            frmCorrectBank.lblBank_Info.Text = LRS(60127, Nothing, Nothing, Nothing)
        Else
            frmCorrectBank.lblBank_Info.Text = LRS(60144, Nothing, Nothing, Nothing)
        End If
        frmCorrectBank.txtBank_Info.Text = oPayment.NOTI_NotificationMessageToBank

        ' Branch types above 1 show the branch number, and lower types show the SWIFT code. Save
        ' reverses this using the type read back from the combo.
        If oPayment.BANK_BranchType > 1 Then
            frmCorrectBank.txtBank_ID.Text = oPayment.BANK_BranchNo
        Else
            frmCorrectBank.txtBank_ID.Text = oPayment.BANK_SWIFTCode
        End If

        'Added 18.12.2020
        'Fill cmbBank_IDType
        frmCorrectBank.cmbBank_IDType.Items.Clear()
        ' Item order matters, because the selected index is the branch type minus one. Type 1
        ' selects SWIFT and type 3 selects SortCode. Save turns the chosen item's text back into a
        ' type with vb_Translate_FromBranchType.
        frmCorrectBank.cmbBank_IDType.Items.Add("SWIFT")
        frmCorrectBank.cmbBank_IDType.Items.Add("FedWire")
        frmCorrectBank.cmbBank_IDType.Items.Add("SortCode")
        frmCorrectBank.cmbBank_IDType.Items.Add("Bankleitzahl")
        frmCorrectBank.cmbBank_IDType.Items.Add("CHIPS")
        frmCorrectBank.cmbBank_IDType.Items.Add("US_ABA")
        frmCorrectBank.cmbBank_IDType.Items.Add("Bankleitzahl_Austria")
        frmCorrectBank.cmbBank_IDType.Items.Add("MEPS")
        frmCorrectBank.cmbBank_IDType.Items.Add("BSB")
        frmCorrectBank.cmbBank_IDType.Items.Add("CC") ' Added 23.06.2023
        frmCorrectBank.cmbBank_IDType.Items.Add("ZA bankcode")


        ' With no branch type and an empty SWIFT code, a blank twelfth item (index 11) is added
        ' and selected. With no branch type but a SWIFT code, SWIFT at index 0 is selected as the
        ' default.
        If oPayment.BANK_BranchType = BankBranchType.NoBranchType Then
            If EmptyString(oPayment.BANK_SWIFTCode) Then
                frmCorrectBank.cmbBank_IDType.Items.Add("")
                frmCorrectBank.cmbBank_IDType.SelectedIndex = frmCorrectBank.cmbBank_IDType.Items.Count - 1
            Else
                'Default to SWIFT
                frmCorrectBank.cmbBank_IDType.SelectedIndex = 0
            End If
        Else
            ' Setting SelectedIndex beyond the list raises an exception, so a stored branch type
            ' here has to fall within the eleven listed entries.
            frmCorrectBank.cmbBank_IDType.SelectedIndex = oPayment.BANK_BranchType - 1
        End If

        frmCorrectBank.txtBank_Adr1.Text = oPayment.BANK_Name
        frmCorrectBank.txtBank_Adr2.Text = oPayment.BANK_Adr1
        frmCorrectBank.txtBank_Adr3.Text = oPayment.BANK_Adr2
        frmCorrectBank.txtBank_Adr4.Text = oPayment.BANK_Adr3

        ' The correspondent bank id box is filled from the SWIFT code field, whatever the stored
        ' correspondent branch type is.
        frmCorrectBank.txtCorrBank_ID.Text = oPayment.BANK_SWIFTCodeCorrBank
        'Fill cmbCorrBank_IDType
        frmCorrectBank.cmbCorrBank_IDType.Items.Clear()
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("SWIFT")
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("FedWire")
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("SortCode")
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("Bankleitzahl")
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("CHIPS")
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("US_ABA")
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("Bankleitzahl_Austria")
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("MEPS")
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("BSB")
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("CC")
        frmCorrectBank.cmbCorrBank_IDType.Items.Add("ZA bankcode")
        'End added 18.12.2020
        If oPayment.BANK_BranchTypeCorrBank = BankBranchType.NoBranchType Then
            ' Same scheme as the bank combo, but the placeholder added for no type and no SWIFT
            ' code is "-". The vbNullString comparison also matches an empty string.
            If oPayment.BANK_SWIFTCodeCorrBank = vbNullString Then
                frmCorrectBank.cmbCorrBank_IDType.Items.Add("-")
                frmCorrectBank.cmbCorrBank_IDType.SelectedIndex = frmCorrectBank.cmbCorrBank_IDType.Items.Count - 1
            Else
                frmCorrectBank.cmbCorrBank_IDType.SelectedIndex = 0
            End If
        Else
            ' Uses the same minus-one mapping as the bank combo, so a correspondent type of 2
            ' selects FedWire.
            frmCorrectBank.cmbCorrBank_IDType.SelectedIndex = oPayment.BANK_BranchTypeCorrBank - 1
        End If

        frmCorrectBank.txtCorrBank_Adr1.Text = oPayment.BANK_NameAddressCorrBank1
        frmCorrectBank.txtCorrBank_Adr2.Text = oPayment.BANK_NameAddressCorrBank2
        frmCorrectBank.txtCorrBank_Adr3.Text = oPayment.BANK_NameAddressCorrBank3
        frmCorrectBank.txtCorrBank_Adr4.Text = oPayment.BANK_NameAddressCorrBank4

        ' bVal turns the stored charge flags into check box states. Save passes the check box
        ' states back through bVal.
        frmCorrectBank.chkChargeMeDomestic.CheckState = bVal(oPayment.MON_ChargeMeDomestic)
        frmCorrectBank.chkChargeMeAbroad.CheckState = bVal(oPayment.MON_ChargeMeAbroad)

        ' The main form receives the filled bank form here and the other form further down. The
        ' name/address form is handed over inside the dialog loop instead.
        frmCorrectX.PassfrmCorrectBank(frmCorrectBank)

        'Other - the rest ********
        If oPayment.ERA_Date <> "19900101" Then
            ' The date "19900101" marks a missing contract date and leaves the box empty. Save
            ' writes the same value back for an empty box, so the marker survives a round trip.
            frmCorrectOther.txtDate_Contract.Text = CStr(StringToDate(oPayment.ERA_Date))
        End If
        frmCorrectOther.txtERA_DealMadeWith.Text = oPayment.ERA_DealMadeWith
        ' An agreed rate of zero means no rate and shows an empty box. Save turns an empty box
        ' back into 0.
        If oPayment.ERA_ExchRateAgreed <> 0 Then
            frmCorrectOther.txtERA_ExchangeRateAgreed.Text = CStr(oPayment.ERA_ExchRateAgreed)
        Else
            frmCorrectOther.txtERA_ExchangeRateAgreed.Text = vbNullString
        End If
        frmCorrectOther.txtERA_ContractRef.Text = oPayment.FRW_ForwardContractNo

        ' Only invoice 1's current code is offered until PopulateNBCodes replaces the list with
        ' the full set. With no invoices, neither the combo nor the text box is filled here.
        If oPayment.Invoices.Count > 0 Then
            'Fill cmbStateBank_Code and txtStateBank_Text
            frmCorrectOther.cmbStateBank_Code.Items.Add(oPayment.Invoices(1).STATEBANK_Code)
            frmCorrectOther.cmbStateBank_Code.SelectedIndex = 0
            frmCorrectOther.txtStateBank_Text.Text = oPayment.Invoices(1).STATEBANK_Text
        End If

        ' The payment's Priority is used directly as a condition. The Save paths write it back
        ' from the check box state.
        If oPayment.Priority Then
            frmCorrectOther.chkUrgent.CheckState = System.Windows.Forms.CheckState.Checked
        Else
            frmCorrectOther.chkUrgent.CheckState = System.Windows.Forms.CheckState.Unchecked
        End If

        frmCorrectOther.txtE_Countrycode.Text = oPayment.E_CountryCode

        frmCorrectX.PassfrmCorrectOther(frmCorrectOther)

        ' The main form gets the same BabelFiles reference the caller set, together with the file
        ' name.
        frmCorrectX.BabelFiles_Renamed = oBabelFiles
        frmCorrectX.Filename = sFilename
        'Check Payment Information for errors - From InfoArray
        '----------------------------------------------------------
        For iCounter = 0 To UBound(aInfoArray, 2)
            ' Each column is one finding. For each one this loop sets the pay type text, updates
            ' the error and warning counts and marks the matching field. A later column overwrites
            ' whatever an earlier one set on the same control.
            sTmp = aInfoArray(1, iCounter) 'Contains - Info_Name

            'Is this information an actual error?
            If aInfoArray(3, iCounter) = "0" Or aInfoArray(3, iCounter) = Nothing Then
                ' A flag of "0", or an unset or empty value, makes the finding a warning. Any
                ' other value makes it an error.
                bThisInfoIsError = False
            Else
                bThisInfoIsError = True
            End If

            ' The Tag keeps the message with a one-letter kind prefix: "Missing name" becomes
            ' "EMissing name" for an error and "WMissing name" for a warning. The unmatched-name
            ' branch strips the letter again with Mid(sError, 2).
            sError = IIf(bThisInfoIsError, "E" & aInfoArray(2, iCounter), "W" & aInfoArray(2, iCounter))

            'Disable the field if the information is correct or saved but not an error
            bCorrect = IIf(aInfoArray(4, iCounter) = "0", False, True)

            ' EditAll overrides the table's correctable flag for every finding, so no field below
            ' is locked by the Not bCorrect tests. Fields that are always set read-only stay
            ' read-only.
            If bEditAll Then
                bCorrect = True
            End If
            'Show PayType
            If Len(Trim(aInfoArray(5, iCounter))) > 0 Then
                ' The pay type box is rewritten for every finding, so the last column decides it.
                ' A non-blank type text in that column wins. Otherwise the DnBNORTBIPayType, or
                ' failing that the PayType code, is translated.
                frmCorrectX.txtPayType.Text = Trim(aInfoArray(5, iCounter))
            Else
                If oPayment.DnBNORTBIPayType = "REF" Then
                    frmCorrectX.txtPayType.Text = "Reference"
                ElseIf oPayment.DnBNORTBIPayType = "FIK" Then
                    frmCorrectX.txtPayType.Text = "FI-/Girokort"
                Else
                    ' Codes D, I, M and S map to LRS texts 60139 to 60142. Any other code,
                    ' including a blank one, gets 60143.
                    Select Case oPayment.PayType
                        Case "D"
                            frmCorrectX.txtPayType.Text = LRS(60139, Nothing, Nothing, Nothing)
                        Case "I"
                            frmCorrectX.txtPayType.Text = LRS(60140, Nothing, Nothing, Nothing)
                        Case "M"
                            frmCorrectX.txtPayType.Text = LRS(60141, Nothing, Nothing, Nothing)
                        Case "S"
                            frmCorrectX.txtPayType.Text = LRS(60142, Nothing, Nothing, Nothing)
                        Case Else
                            frmCorrectX.txtPayType.Text = LRS(60143, Nothing, Nothing, Nothing)
                    End Select
                End If
            End If

            ' Errors are always counted. A non-error counts as a warning only when bCorrect is
            ' False, so under EditAll the warning count stays 0. For example, rows 3 and 4 of
            ' ("1","1"), ("0","0") and ("0","1") give 1 error and 1 warning.
            If bThisInfoIsError Then
                iNoOfErrors = iNoOfErrors + 1
            Else
                If Not bThisInfoIsError And bCorrect Then
                Else
                    iNoOfWarnings = iNoOfWarnings + 1
                End If
            End If

            ' Each known name marks its field the same way: red text, then either the Image2 icon
            ' for an error or the imgExclamation icon with the same index for a warning. The field
            ' is also enabled, locked when not correctable, and tagged with sError. Both branches
            ' set red text, so only the icon tells errors from warnings.
            Select Case UCase(sTmp)
                Case "BABEL_COMPANYNO"
                    If bThisInfoIsError Then
                        frmCorrectX.txtCompanyNo.ForeColor = System.Drawing.Color.Red
                        ' Index 5 of both icon arrays belongs to the company number box. Each
                        ' main-form field below uses its own fixed index in both arrays.
                        frmCorrectX.Image2.Item(5).Visible = True
                    Else
                        frmCorrectX.txtCompanyNo.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(5).Visible = True
                    End If
                    If Not bCorrect Then
                        frmCorrectX.txtCompanyNo.ReadOnly = True
                    End If
                    ' ReadOnly was already set just before this line when needed, so enabling the
                    ' box keeps its text visible but not editable.
                    frmCorrectX.txtCompanyNo.Enabled = True
                    frmCorrectX.txtCompanyNo.Tag = sError
                Case "BABEL_MON_INVOICEAMOUNT"
                    If bThisInfoIsError Then
                        frmCorrectX.txtTotalAmount.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(1).Visible = True
                    Else
                        frmCorrectX.txtTotalAmount.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(1).Visible = True
                    End If
                    ' The file total box is always read-only, whatever the correctable flag or
                    ' EditAll says.
                    frmCorrectX.txtTotalAmount.Enabled = True
                    frmCorrectX.txtTotalAmount.ReadOnly = True
                    frmCorrectX.txtTotalAmount.Tag = sError
                Case "PAYMENT_I_NAME"
                    If bThisInfoIsError Then
                        frmCorrectX.txtI_Name.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(3).Visible = True
                    Else
                        frmCorrectX.txtI_Name.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(3).Visible = True
                    End If
                    frmCorrectX.txtI_Name.Enabled = True
                    If Not bCorrect Then
                        frmCorrectX.txtI_Name.ReadOnly = True
                    End If
                    frmCorrectX.txtI_Name.Tag = sError
                Case "PAYMENT_I_ACCOUNT"
                    If bThisInfoIsError Then
                        frmCorrectX.txtI_Account.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(4).Visible = True
                    Else
                        frmCorrectX.txtI_Account.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(4).Visible = True
                    End If
                    ' The debit account box is always read-only here, even when the finding is
                    ' correctable or EditAll is set.
                    frmCorrectX.txtI_Account.ReadOnly = True
                    frmCorrectX.txtI_Account.Enabled = True
                    frmCorrectX.txtI_Account.Tag = sError
                Case "PAYMENT_REF_OWN"
                    If bThisInfoIsError Then
                        frmCorrectX.txtPayOwnRef.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(6).Visible = True
                    Else
                        frmCorrectX.txtPayOwnRef.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(6).Visible = True
                    End If
                    If Not bCorrect Then frmCorrectX.txtPayOwnRef.ReadOnly = True
                    frmCorrectX.txtPayOwnRef.Enabled = True
                    frmCorrectX.txtPayOwnRef.Tag = sError
                ' Any of the six receiver name and address findings marks the one combined box,
                ' all using icon 7.
                Case "PAYMENT_E_NAME", "PAYMENT_E_ADR1", "PAYMENT_E_ADR2", "PAYMENT_E_ADR3", "PAYMENT_E_ZIP", "PAYMENT_E_CITY"
                    If bThisInfoIsError Then
                        frmCorrectX.txtE_Name_Adress.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(7).Visible = True
                    Else
                        frmCorrectX.txtE_Name_Adress.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(7).Visible = True
                    End If
                    ' When correctable, the combined box stays read-only and editing goes through
                    ' the name/address form, whose fields are filled here and read back by Save.
                    ' The button that opens that form is enabled here only when ShowAll is off.
                    ' The ShowAll/EditAll block further down enables it anyway.
                    If bCorrect Then
                        If Not bShowAllPayments Then
                            frmCorrectX.cmdENameAdress.Enabled = True
                        End If
                        frmCorrectX.txtE_Name_Adress.ReadOnly = True

                        frmCorrectX.txtE_Name_Adress.Enabled = True
                        frmCorrectNameAddress.txtName.Text = oPayment.E_Name

                        frmCorrectNameAddress.txtAdr1.Text = oPayment.E_Adr1
                        frmCorrectNameAddress.txtAdr2.Text = oPayment.E_Adr2
                        frmCorrectNameAddress.txtAdr3.Text = oPayment.E_Adr3
                        frmCorrectNameAddress.txtZIP.Text = oPayment.E_Zip
                        frmCorrectNameAddress.txtCity.Text = oPayment.E_City

                    End If
                    frmCorrectX.txtE_Name_Adress.Tag = sError
                Case "PAYMENT_E_ACCOUNT"
                    If bThisInfoIsError Then
                        frmCorrectX.txtE_Account.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(8).Visible = True
                    Else
                        frmCorrectX.txtE_Account.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(8).Visible = True
                    End If
                    If Not bCorrect Then frmCorrectX.txtE_Account.ReadOnly = True
                    ' Unless ShowAll is set, the account box is made read-only whatever the
                    ' correctable flag says. EditAll on its own does not undo this.
                    If Not bShowAllPayments Then frmCorrectX.txtE_Account.ReadOnly = True
                    frmCorrectX.txtE_Account.Enabled = True
                    ' For FI payments, the displayed account is prefixed with the keyed invoice's
                    ' unique id: its first two characters, a dash, the rest, another dash, then
                    ' the account. Id "71123456" and account "8765" show "71-123456-8765". Save
                    ' splits that text back at the dashes.
                    If Trim(aInfoArray(5, iCounter)) = "FI Payment" Then
                        sAccount = oPayment.E_Account
                        If oPayment.Invoices.Count > 0 Then
                            If Len(sAccount) > 0 Then
                                If Len(oPayment.Invoices.Item(iInvoice).Unique_Id) > 2 Then
                                    sAccount = Left(oPayment.Invoices.Item(iInvoice).Unique_Id, 2) & "-" & Mid(oPayment.Invoices.Item(iInvoice).Unique_Id, 3) & "-" & sAccount
                                Else
                                    ' Ids of one or two characters give just the prefix and the
                                    ' account, so "71" and "8765" show "71-8765". An empty id
                                    ' gives "-8765".
                                    sAccount = Left(oPayment.Invoices.Item(iInvoice).Unique_Id, 2) & "-" & sAccount
                                End If
                            Else
                                ' With no account, the id alone is shown, split after two
                                ' characters, so "71123" shows "71-123". When both are empty, the
                                ' box is emptied.
                                If Len(oPayment.Invoices.Item(iInvoice).Unique_Id) > 0 Then
                                    sAccount = Left(oPayment.Invoices.Item(iInvoice).Unique_Id, 2) & "-" & Mid(oPayment.Invoices.Item(iInvoice).Unique_Id, 3)
                                Else
                                    sAccount = vbNullString
                                End If
                            End If
                        End If
                        ' Only the FI branch replaces the account text. Other types keep the plain
                        ' account filled in earlier.
                        frmCorrectX.txtE_Account.Text = sAccount
                    End If
                    frmCorrectX.txtE_Account.Tag = sError
                Case "PAYMENT_DATE_PAYMENT"
                    If bThisInfoIsError Then
                        frmCorrectX.txtDate_Payment.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(9).Visible = True
                    Else
                        frmCorrectX.txtDate_Payment.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(9).Visible = True
                    End If
                    If Not bCorrect Then frmCorrectX.txtDate_Payment.ReadOnly = True
                    frmCorrectX.txtDate_Payment.Enabled = True
                    frmCorrectX.txtDate_Payment.Tag = sError
                Case "PAYMENT_MON_INVOICEAMOUNT"
                    If bThisInfoIsError Then
                        frmCorrectX.txtPayMON_InvoiceAmount.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(10).Visible = True
                    Else
                        frmCorrectX.txtPayMON_InvoiceAmount.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(10).Visible = True
                    End If

                    ' The payment amount box is disabled outright, so it cannot be edited, and
                    ' Save has no case for it.
                    frmCorrectX.txtPayMON_InvoiceAmount.Enabled = False
                    frmCorrectX.txtPayMON_InvoiceAmount.Tag = sError
                Case "PAYMENT_MON_INVOICECURRENCY"
                    If bThisInfoIsError Then
                        frmCorrectX.txtMON_InvoiceCurrency.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(11).Visible = True
                    Else
                        frmCorrectX.txtMON_InvoiceCurrency.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(11).Visible = True
                    End If
                    frmCorrectX.txtMON_InvoiceCurrency.ReadOnly = True
                    frmCorrectX.txtMON_InvoiceCurrency.Enabled = True
                    frmCorrectX.txtMON_InvoiceCurrency.Tag = sError
                Case "PAYMENT_PAYTYPE"
                    If bThisInfoIsError Then
                        frmCorrectX.txtPayType.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(12).Visible = True
                    Else
                        frmCorrectX.txtPayType.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(12).Visible = True
                    End If
                    If Not bCorrect Then frmCorrectX.txtPayType.ReadOnly = True
                    frmCorrectX.txtPayType.Enabled = True
                    frmCorrectX.txtPayType.Tag = sError
                Case "INVOICE_MON_INVOICEAMOUNT"
                    If bThisInfoIsError Then
                        frmCorrectX.txtInvMON_InvoiceAmount.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(13).Visible = True
                    Else
                        frmCorrectX.txtInvMON_InvoiceAmount.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(13).Visible = True
                    End If
                    frmCorrectX.txtInvMON_InvoiceAmount.ReadOnly = True
                    frmCorrectX.txtInvMON_InvoiceAmount.Enabled = True
                    frmCorrectX.txtInvMON_InvoiceAmount.Tag = sError
                Case "INVOICE_REF_OWN"
                    If bThisInfoIsError Then
                        frmCorrectX.txtInvOwnRef.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(14).Visible = True
                    Else
                        frmCorrectX.txtInvOwnRef.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(14).Visible = True
                    End If
                    If Not bCorrect Then frmCorrectX.txtInvOwnRef.ReadOnly = True
                    frmCorrectX.txtInvOwnRef.Enabled = True
                    frmCorrectX.txtInvOwnRef.Tag = sError
                ' The country code box lives on the other form, but its main-form marker reuses
                ' icon 7, shared with the receiver name and address.
                Case "E_COUNTRYCODE"
                    If bThisInfoIsError Then
                        frmCorrectOther.txtE_Countrycode.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(7).Visible = True
                    Else
                        frmCorrectOther.txtE_Countrycode.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(7).Visible = True
                    End If
                    If Not bCorrect Then frmCorrectOther.txtE_Countrycode.ReadOnly = True
                    frmCorrectOther.txtE_Countrycode.Enabled = True
                    frmCorrectOther.txtE_Countrycode.Tag = sError
                Case "FREETEXT"
                    If bThisInfoIsError Then
                        frmCorrectX.txtFreetext.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(15).Visible = True
                    Else
                        frmCorrectX.txtFreetext.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(15).Visible = True
                    End If
                    If Not bCorrect Then frmCorrectX.txtFreetext.ReadOnly = True
                    frmCorrectX.txtFreetext.Enabled = True
                    frmCorrectX.txtFreetext.Tag = sError
                ' Icon 16 on the main form summarises every bank-form finding. On the bank form
                ' itself, the id box gets icons 0 and 1, and its type combo is enabled with it.
                Case "PAYMENT_BANK_SWIFTCODE", "PAYMENT_BANK_BRANCHNO", "PAYMENT_BANK_BRANCHTYPE"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(16).Visible = True
                        frmCorrectBank.txtBank_ID.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.Image2.Item(0).Visible = True
                        frmCorrectBank.Image2.Item(1).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(16).Visible = True
                        frmCorrectBank.txtBank_ID.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.imgExclamation.Item(0).Visible = True
                        frmCorrectBank.imgExclamation.Item(1).Visible = True
                    End If
                    frmCorrectBank.txtBank_ID.Enabled = True
                    frmCorrectBank.cmbBank_IDType.Enabled = True
                    If Not bCorrect Then frmCorrectBank.txtBank_ID.ReadOnly = True
                    frmCorrectBank.txtBank_ID.Tag = sError
                ' Any bank name or address finding colours only the first box red. It still
                ' enables and tags all four boxes, and locks all four when not correctable.
                Case "PAYMENT_BANK_NAME", "PAYMENT_BANK_ADR1", "PAYMENT_BANK_ADR2", "PAYMENT_BANK_ADR3"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(16).Visible = True
                        frmCorrectBank.txtBank_Adr1.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.Image2.Item(3).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(16).Visible = True
                        frmCorrectBank.txtBank_Adr1.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.imgExclamation.Item(3).Visible = True
                    End If
                    If Not bCorrect Then
                        frmCorrectBank.txtBank_Adr1.ReadOnly = True
                        frmCorrectBank.txtBank_Adr2.ReadOnly = True
                        frmCorrectBank.txtBank_Adr3.ReadOnly = True
                        frmCorrectBank.txtBank_Adr4.ReadOnly = True
                    End If
                    frmCorrectBank.txtBank_Adr1.Enabled = True
                    frmCorrectBank.txtBank_Adr1.Tag = sError
                    frmCorrectBank.txtBank_Adr2.Enabled = True
                    frmCorrectBank.txtBank_Adr2.Tag = sError
                    frmCorrectBank.txtBank_Adr3.Enabled = True
                    frmCorrectBank.txtBank_Adr3.Tag = sError
                    frmCorrectBank.txtBank_Adr4.Enabled = True
                    frmCorrectBank.txtBank_Adr4.Tag = sError

                ' Both spellings of the correspondent branch-number name are accepted here,
                ' alongside the SWIFT code and type names.
                Case "PAYMENT_BANK_SWIFTCODECORRBANK", "PAYMENT_BANK_BRANCHNO_CORRBANK", "PAYMENT_BANK_BRANCHNOCODECORRBANK", "PAYMENT_BANK_BRANCHTYPECORRBANK"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(16).Visible = True
                        frmCorrectBank.txtCorrBank_ID.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.Image2.Item(8).Visible = True
                        frmCorrectBank.Image2.Item(9).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(16).Visible = True
                        frmCorrectBank.txtCorrBank_ID.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.imgExclamation.Item(8).Visible = True
                        frmCorrectBank.imgExclamation.Item(9).Visible = True
                    End If
                    If Not bCorrect Then frmCorrectBank.txtCorrBank_ID.ReadOnly = True
                    frmCorrectBank.txtCorrBank_ID.Enabled = True
                    frmCorrectBank.cmbCorrBank_IDType.Enabled = True
                    frmCorrectBank.txtCorrBank_ID.Tag = sError

                ' Correspondent name and address findings follow the bank address pattern: only
                ' the first box turns red, icon 11 shows, and all four boxes are enabled, tagged
                ' and locked together.
                Case "PAYMENT_BANK_NAMEADDRESSCORRBANK1", "PAYMENT_BANK_NAMEADDRESSCORRBANK2", "PAYMENT_BANK_NAMEADDRESSCORRBANK3", "PAYMENT_BANK_NAMEADDRESSCORRBANK4"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(16).Visible = True
                        frmCorrectBank.txtCorrBank_Adr1.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.Image2.Item(11).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(16).Visible = True
                        frmCorrectBank.txtCorrBank_Adr1.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.imgExclamation.Item(11).Visible = True
                    End If
                    If Not bCorrect Then
                        frmCorrectBank.txtCorrBank_Adr1.ReadOnly = True
                        frmCorrectBank.txtCorrBank_Adr2.ReadOnly = True
                        frmCorrectBank.txtCorrBank_Adr3.ReadOnly = True
                        frmCorrectBank.txtCorrBank_Adr4.ReadOnly = True
                    End If
                    frmCorrectBank.txtCorrBank_Adr1.Enabled = True
                    frmCorrectBank.txtCorrBank_Adr1.Tag = sError
                    frmCorrectBank.txtCorrBank_Adr2.Enabled = True
                    frmCorrectBank.txtCorrBank_Adr2.Tag = sError
                    frmCorrectBank.txtCorrBank_Adr3.Enabled = True
                    frmCorrectBank.txtCorrBank_Adr3.Tag = sError
                    frmCorrectBank.txtCorrBank_Adr4.Enabled = True
                    frmCorrectBank.txtCorrBank_Adr4.Tag = sError
                ' The notification message is marked on the bank form with icon 7, and the main
                ' form again shows its bank summary icon 16.
                Case "PAYMENT_NOTI_NOTIFICATIONMESSAGETOBANK"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(16).Visible = True
                        frmCorrectBank.txtBank_Info.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.Image2.Item(7).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(16).Visible = True
                        frmCorrectBank.txtBank_Info.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.imgExclamation.Item(7).Visible = True
                    End If
                    If Not bCorrect Then frmCorrectBank.txtBank_Info.ReadOnly = True
                    frmCorrectBank.txtBank_Info.Enabled = True
                    frmCorrectBank.txtBank_Info.Tag = sError
                ' Check boxes have no ReadOnly property, so the correctable flag has no effect on
                ' these. They are enabled for every such finding.
                Case "PAYMENT_MON_CHARGEMEABROAD"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(16).Visible = True
                        frmCorrectBank.chkChargeMeAbroad.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.Image2.Item(16).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(16).Visible = True
                        frmCorrectBank.chkChargeMeAbroad.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.imgExclamation.Item(16).Visible = True
                    End If
                    If Not bCorrect Then
                    End If
                    frmCorrectBank.chkChargeMeAbroad.Enabled = True
                    frmCorrectBank.chkChargeMeAbroad.Tag = sError
                Case "PAYMENT_MON_CHARGEMEDOMESTIC"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(16).Visible = True
                        frmCorrectBank.chkChargeMeDomestic.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.Image2.Item(10).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(16).Visible = True
                        frmCorrectBank.chkChargeMeDomestic.ForeColor = System.Drawing.Color.Red
                        frmCorrectBank.imgExclamation.Item(10).Visible = True
                    End If
                    If Not bCorrect Then
                    End If
                    frmCorrectBank.chkChargeMeDomestic.Enabled = True
                    frmCorrectBank.chkChargeMeDomestic.Tag = sError
                ' The cheque check box sits on the main form and uses index 18 in both icon
                ' arrays. Like the charge boxes, it is enabled whatever the correctable flag says.
                Case "PAYMENT_CHEQUE" 'Added 03.05.2005
                    If bThisInfoIsError Then
                        frmCorrectX.chkCheque.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.Image2.Item(18).Visible = True
                    Else
                        frmCorrectX.chkCheque.ForeColor = System.Drawing.Color.Red
                        frmCorrectX.imgExclamation.Item(18).Visible = True
                    End If
                    If Not bCorrect Then
                    End If
                    frmCorrectX.chkCheque.Enabled = True
                    frmCorrectX.chkCheque.Tag = sError
                ' Every contract finding raises the main-form summary icon 17 and enables all four
                ' contract boxes together. A date finding or a dealer finding locks all four when
                ' not correctable.
                Case "PAYMENT_ERA_DATE"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(17).Visible = True
                        frmCorrectOther.txtDate_Contract.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.Image2.Item(1).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(17).Visible = True
                        frmCorrectOther.txtDate_Contract.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.imgExclamation.Item(1).Visible = True
                    End If
                    If Not bCorrect Then
                        frmCorrectOther.txtDate_Contract.ReadOnly = True
                        frmCorrectOther.txtERA_ContractRef.ReadOnly = True
                        frmCorrectOther.txtERA_DealMadeWith.ReadOnly = True
                        frmCorrectOther.txtERA_ExchangeRateAgreed.ReadOnly = True
                    End If
                    frmCorrectOther.txtDate_Contract.Enabled = True
                    frmCorrectOther.txtERA_ContractRef.Enabled = True
                    frmCorrectOther.txtERA_DealMadeWith.Enabled = True
                    frmCorrectOther.txtERA_ExchangeRateAgreed.Enabled = True
                Case "PAYMENT_ERA_DEALMADEWITH"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(17).Visible = True
                        frmCorrectOther.txtERA_DealMadeWith.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.Image2.Item(2).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(17).Visible = True
                        frmCorrectOther.txtERA_DealMadeWith.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.imgExclamation.Item(2).Visible = True
                    End If
                    If Not bCorrect Then
                        frmCorrectOther.txtDate_Contract.ReadOnly = True
                        frmCorrectOther.txtERA_ContractRef.ReadOnly = True
                        frmCorrectOther.txtERA_DealMadeWith.ReadOnly = True
                        frmCorrectOther.txtERA_ExchangeRateAgreed.ReadOnly = True
                    End If
                    frmCorrectOther.txtDate_Contract.Enabled = True
                    frmCorrectOther.txtERA_ContractRef.Enabled = True
                    frmCorrectOther.txtERA_DealMadeWith.Enabled = True
                    frmCorrectOther.txtERA_ExchangeRateAgreed.Enabled = True
                    frmCorrectOther.txtERA_DealMadeWith.Tag = sError
                Case "PAYMENT_ERA_EXCHRATEAGREED"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(17).Visible = True
                        frmCorrectOther.txtERA_ExchangeRateAgreed.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.Image2.Item(3).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(17).Visible = True
                        frmCorrectOther.txtERA_ExchangeRateAgreed.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.imgExclamation.Item(3).Visible = True
                    End If
                    ' Rate findings and contract-number findings lock only the rate, dealer and
                    ' contract-number boxes when not correctable, leaving the date box editable.
                    If Not bCorrect Then
                        frmCorrectOther.txtERA_ContractRef.ReadOnly = True
                        frmCorrectOther.txtERA_DealMadeWith.ReadOnly = True
                        frmCorrectOther.txtERA_ExchangeRateAgreed.ReadOnly = True
                    End If
                    frmCorrectOther.txtDate_Contract.Enabled = True
                    frmCorrectOther.txtERA_ContractRef.Enabled = True
                    frmCorrectOther.txtERA_DealMadeWith.Enabled = True
                    frmCorrectOther.txtERA_ExchangeRateAgreed.Enabled = True
                    frmCorrectOther.txtERA_ExchangeRateAgreed.Tag = sError
                Case "PAYMENT_FRW_FORWARDCONTRACTNO"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(17).Visible = True
                        frmCorrectOther.txtERA_ContractRef.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.Image2.Item(4).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(17).Visible = True
                        frmCorrectOther.txtERA_ContractRef.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.imgExclamation.Item(4).Visible = True
                    End If
                    If Not bCorrect Then
                        frmCorrectOther.txtERA_ContractRef.ReadOnly = True
                        frmCorrectOther.txtERA_DealMadeWith.ReadOnly = True
                        frmCorrectOther.txtERA_ExchangeRateAgreed.ReadOnly = True
                    End If
                    frmCorrectOther.txtDate_Contract.Enabled = True
                    frmCorrectOther.txtERA_ContractRef.Enabled = True
                    frmCorrectOther.txtERA_DealMadeWith.Enabled = True
                    frmCorrectOther.txtERA_ExchangeRateAgreed.Enabled = True
                    frmCorrectOther.txtERA_ContractRef.Tag = sError
                ' When correctable, the text box is unlocked and the code combo is refilled with
                ' the full list by PopulateNBCodes. Otherwise the combo keeps only the single
                ' current code added during loading.
                Case "INVOICE_STATEBANK_CODE"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(17).Visible = True
                        frmCorrectOther.cmbStateBank_Code.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.Image2.Item(5).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(17).Visible = True
                        frmCorrectOther.cmbStateBank_Code.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.imgExclamation.Item(5).Visible = True
                    End If

                    If Not bCorrect Then
                    Else
                        frmCorrectOther.txtStateBank_Text.Enabled = True
                        frmCorrectOther.txtStateBank_Text.ReadOnly = False
                        PopulateNBCodes(frmCorrectOther)
                    End If
                    frmCorrectOther.cmbStateBank_Code.Enabled = True
                    frmCorrectOther.cmbStateBank_Code.Tag = sError
                ' When correctable, the code combo is enabled and refilled as for a code finding.
                ' When not, only the text box is locked.
                Case "INVOICE_STATEBANK_TEXT"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(17).Visible = True
                        frmCorrectOther.txtStateBank_Text.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.Image2.Item(6).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(17).Visible = True
                        frmCorrectOther.txtStateBank_Text.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.imgExclamation.Item(6).Visible = True
                    End If
                    If Not bCorrect Then
                        frmCorrectOther.txtStateBank_Text.ReadOnly = True
                    Else
                        frmCorrectOther.cmbStateBank_Code.Enabled = True
                        PopulateNBCodes(frmCorrectOther)
                    End If
                    frmCorrectOther.txtStateBank_Text.Enabled = True
                    frmCorrectOther.txtStateBank_Text.Tag = sError
                ' The urgent check box is on the other form and uses index 8 there. Like the other
                ' check boxes, it is enabled regardless of the correctable flag.
                Case "PAYMENT_PRIORITY"
                    If bThisInfoIsError Then
                        frmCorrectX.Image2.Item(17).Visible = True
                        frmCorrectOther.chkUrgent.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.Image2.Item(8).Visible = True
                    Else
                        frmCorrectX.imgExclamation.Item(17).Visible = True
                        frmCorrectOther.chkUrgent.ForeColor = System.Drawing.Color.Red
                        frmCorrectOther.imgExclamation.Item(8).Visible = True
                    End If
                    If Not bCorrect Then
                    End If
                    frmCorrectOther.chkUrgent.Enabled = True
                    frmCorrectOther.chkUrgent.Tag = sError
                    'Error message
                Case Else
                    ' A name with no case of its own is treated as a general message. Its text,
                    ' with the kind letter stripped, goes to lblErrMessage, and a later unmatched
                    ' finding overwrites it.
                    frmCorrectX.lblErrMessage.Text = Mid(sError, 2)

                    ' The error count covers findings seen so far in this loop. Once any error has
                    ' been counted, the message turns red with icon 19, even when the current
                    ' finding is only a warning.
                    If iNoOfErrors > 0 Then
                        frmCorrectX.Image2.Item(19).Visible = True
                        frmCorrectX.imgExclamation.Item(19).Visible = False
                        frmCorrectX.lblErrMessage.ForeColor = System.Drawing.Color.Red
                    End If
            End Select

        Next iCounter

        ' Str puts a leading space before non-negative numbers, so 2 errors give the text of 60105
        ' followed by " 2", and three spaces separate the warning part.
        frmCorrectX.lblNoOfErrors.Text = LRS(60105, Nothing, Nothing, Nothing) & Str(iNoOfErrors) & "   " & LRS(60106, Nothing, Nothing, Nothing) & Str(iNoOfWarnings)

        ' Runs after all findings and enables every editable field, overriding the per-finding
        ' choices. Any ReadOnly set above is kept.
        If bShowAllPayments Or bEditAll Then
            frmCorrectX.txtE_Account.Enabled = True

            frmCorrectX.cmdENameAdress.Enabled = True

            frmCorrectNameAddress.txtName.Text = oPayment.E_Name

            frmCorrectNameAddress.txtAdr1.Text = oPayment.E_Adr1
            frmCorrectNameAddress.txtAdr2.Text = oPayment.E_Adr2
            frmCorrectNameAddress.txtAdr3.Text = oPayment.E_Adr3
            frmCorrectNameAddress.txtZIP.Text = oPayment.E_Zip
            frmCorrectNameAddress.txtCity.Text = oPayment.E_City

            frmCorrectX.txtMON_InvoiceCurrency.Enabled = True
            frmCorrectX.txtI_Name.Enabled = True
            frmCorrectX.txtPayOwnRef.Enabled = True
            frmCorrectX.txtDate_Payment.Enabled = True
            frmCorrectX.txtInvOwnRef.Enabled = True
            frmCorrectX.txtFreetext.Enabled = True

            frmCorrectBank.txtBank_ID.Enabled = True
            frmCorrectBank.cmbBank_IDType.Enabled = True
            frmCorrectBank.txtBank_Adr1.Enabled = True
            ' These Tags take whatever sError the last finding left, not a message of their own.
            frmCorrectBank.txtBank_Adr1.Tag = sError
            frmCorrectBank.txtBank_Adr2.Enabled = True
            frmCorrectBank.txtBank_Adr2.Tag = sError
            frmCorrectBank.txtBank_Adr3.Enabled = True
            frmCorrectBank.txtBank_Adr3.Tag = sError
            frmCorrectBank.txtBank_Adr4.Enabled = True
            frmCorrectBank.txtBank_Adr4.Tag = sError

            frmCorrectBank.txtCorrBank_ID.Enabled = True
            frmCorrectBank.cmbCorrBank_IDType.Enabled = True
            frmCorrectBank.txtCorrBank_Adr1.Enabled = True
            frmCorrectBank.txtCorrBank_Adr1.Tag = sError
            frmCorrectBank.txtCorrBank_Adr2.Enabled = True
            frmCorrectBank.txtCorrBank_Adr2.Tag = sError
            frmCorrectBank.txtCorrBank_Adr3.Enabled = True
            frmCorrectBank.txtCorrBank_Adr3.Tag = sError
            frmCorrectBank.txtCorrBank_Adr4.Enabled = True
            frmCorrectBank.txtCorrBank_Adr4.Tag = sError

            frmCorrectBank.txtBank_Info.Enabled = True
            frmCorrectBank.chkChargeMeAbroad.Enabled = True
            frmCorrectBank.chkChargeMeDomestic.Enabled = True
            frmCorrectX.chkCheque.Enabled = True

            frmCorrectOther.txtDate_Contract.Enabled = True

            frmCorrectOther.txtERA_ContractRef.Enabled = True
            frmCorrectOther.txtERA_DealMadeWith.Enabled = True
            frmCorrectOther.txtERA_ExchangeRateAgreed.Enabled = True

            frmCorrectOther.txtERA_ContractRef.Enabled = True
            frmCorrectOther.txtERA_DealMadeWith.Enabled = True
            frmCorrectOther.txtERA_ExchangeRateAgreed.Enabled = True

            frmCorrectOther.txtERA_ContractRef.Enabled = True
            frmCorrectOther.txtERA_DealMadeWith.Enabled = True
            frmCorrectOther.txtERA_ExchangeRateAgreed.Enabled = True

            frmCorrectOther.txtERA_ContractRef.Enabled = True
            frmCorrectOther.txtERA_DealMadeWith.Enabled = True
            frmCorrectOther.txtERA_ExchangeRateAgreed.Enabled = True

            frmCorrectOther.cmbStateBank_Code.Enabled = True
            frmCorrectOther.cmbStateBank_Code.Enabled = True

            ' PopulateNBCodes reads invoice 1 of the payment, so this block needs the payment to
            ' have at least one invoice.
            PopulateNBCodes(frmCorrectOther)

            frmCorrectOther.txtStateBank_Text.Enabled = True
            frmCorrectOther.chkUrgent.Enabled = True
            frmCorrectOther.txtE_Countrycode.Enabled = True
        End If

        ' The main form is shown again and again until it returns 1 to 4. A return of 5 (Correct &
        ' copy), or any other value, leads to another showing.
        Do While True
            ' The name/address form is handed to the main form again before every showing.
            frmCorrectX.PassfrmCorrectNameAddress(frmCorrectNameAddress)
            frmCorrectX.ShowDialog()
            ' Read after the modal form closes, and kept in the field that CorrectReturn reports
            ' once Show returns.
            iCorrectReturn = frmCorrectX.iReturnValue

            Select Case iCorrectReturn
                ' Copies back only the fields named by findings. The invoice amount, invoice own
                ' reference and free text names are listed further down with no write.
                Case 1 'OK - Save
                    For iCounter = 0 To UBound(aInfoArray, 2)
                        sTmp = aInfoArray(1, iCounter) 'Contains - Info_Name

                        Select Case UCase(sTmp)
                            Case "PAYMENT_E_NAME", "PAYMENT_E_ADR1", "PAYMENT_E_ADR2", "PAYMENT_E_ADR3", "PAYMENT_E_ZIP", "PAYMENT_E_CITY"

                                ' Unlike the marking loop, this check ignores EditAll. Under
                                ' EditAll, the name and address are still written by the block
                                ' after this loop.
                                bCorrect = IIf(aInfoArray(4, iCounter) = "0", False, True)

                                If bCorrect Then
                                    oPayment.E_Name = frmCorrectNameAddress.txtName.Text
                                    oPayment.E_Adr1 = frmCorrectNameAddress.txtAdr1.Text
                                    oPayment.E_Adr2 = frmCorrectNameAddress.txtAdr2.Text
                                    oPayment.E_Adr3 = frmCorrectNameAddress.txtAdr3.Text
                                    oPayment.E_Zip = frmCorrectNameAddress.txtZIP.Text
                                    oPayment.E_City = frmCorrectNameAddress.txtCity.Text
                                End If
                            Case "PAYMENT_DATE_PAYMENT"
                                ' The box text goes back into the stored date form with
                                ' DateToString, the reverse of the StringToDate used when loading.
                                oPayment.DATE_Payment = DateToString(frmCorrectX.txtDate_Payment.Text)
                            Case "PAYMENT_MON_INVOICECURRENCY"
                                oPayment.MON_InvoiceCurrency = frmCorrectX.txtMON_InvoiceCurrency.Text
                            Case "PAYMENT_I_NAME"
                                oPayment.I_Name = frmCorrectX.txtI_Name.Text
                            Case "PAYMENT_I_ACCOUNT"
                                oPayment.I_Account = frmCorrectX.txtI_Account.Text
                            Case "BABEL_COMPANYNO"
                                oBabelFile.IDENT_Sender = frmCorrectX.txtCompanyNo.Text
                            Case "PAYMENT_REF_OWN"
                                oPayment.REF_Own = frmCorrectX.txtPayOwnRef.Text
                            Case "PAYMENT_E_ACCOUNT"

                                '21.10.2010 Fix FI field
                                If aInfoArray(5, 0) = "FI Payment" Then
                                    ' Counts the dashes by comparing the length with and without
                                    ' them. "71-123456-8765" is 14 characters long and 12 without
                                    ' dashes, giving 2. Only one or two dashes lead to a split.
                                    ' Any other count leaves the account and id unchanged.
                                    iSubstrPos = Len(frmCorrectX.txtE_Account.Text) - Len(Replace(frmCorrectX.txtE_Account.Text, "-", ""))
                                    If iSubstrPos > 0 And iSubstrPos < 3 Then
                                        ' The account is the text after the last dash. The id is
                                        ' everything before that dash with the dashes removed.
                                        ' "71-123456-8765" gives account "8765" and id "71123456",
                                        ' reversing the display format.
                                        oPayment.E_Account = Mid(frmCorrectX.txtE_Account.Text, InStrRev(frmCorrectX.txtE_Account.Text, "-") + 1)
                                        If oPayment.Invoices.Count > 0 Then
                                            oPayment.Invoices.Item(iInvoice).Unique_Id = Replace(Left(frmCorrectX.txtE_Account.Text, InStrRev(frmCorrectX.txtE_Account.Text, "-") - 1), "-", "")
                                        End If
                                    End If
                                Else
                                    ' Other payment types take the box text as the account
                                    ' unchanged. The FI test here reads only the first finding's
                                    ' type text.
                                    oPayment.E_Account = frmCorrectX.txtE_Account.Text
                                End If
                            Case "PAYMENT_CHEQUE" 'Added 03.05.2005
                                ' A checked box stores 2 and an unchecked one stores 0. When
                                ' loading, any value other than blank or "0" counts as checked.
                                oPayment.Cheque = IIf(frmCorrectX.chkCheque.CheckState = System.Windows.Forms.CheckState.Checked, 2, 0)
                            Case "PAYMENT_NOTI_NOTIFICATIONMESSAGETOBANK"
                                oPayment.NOTI_NotificationMessageToBank = frmCorrectBank.txtBank_Info.Text
                            Case "PAYMENT_BANK_SWIFTCODE", "PAYMENT_BANK_BRANCHTYPE", "PAYMENT_BANK_BRANCHNO"
                                ' The chosen combo text decides the branch type. For SWIFT the id
                                ' box becomes the SWIFT code; otherwise it becomes the branch
                                ' number. The other field is cleared so only one of the two holds
                                ' a value.
                                oPayment.BANK_BranchType = vb_Translate_FromBranchType(frmCorrectBank.cmbBank_IDType.Text)
                                If oPayment.BANK_BranchType = BabelFiles.BankBranchType.SWIFT Then
                                    oPayment.BANK_SWIFTCode = frmCorrectBank.txtBank_ID.Text
                                    oPayment.BANK_BranchNo = vbNullString
                                Else
                                    oPayment.BANK_BranchNo = frmCorrectBank.txtBank_ID.Text
                                    oPayment.BANK_SWIFTCode = vbNullString
                                End If
                            Case "PAYMENT_BANK_NAME", "PAYMENT_BANK_ADR1", "PAYMENT_BANK_ADR2", "PAYMENT_BANK_ADR3"
                                oPayment.BANK_Name = frmCorrectBank.txtBank_Adr1.Text
                                oPayment.BANK_Adr1 = frmCorrectBank.txtBank_Adr2.Text
                                oPayment.BANK_Adr2 = frmCorrectBank.txtBank_Adr3.Text
                                oPayment.BANK_Adr3 = frmCorrectBank.txtBank_Adr4.Text
                            Case "PAYMENT_BANK_SWIFTCODECORRBANK", "PAYMENT_BANK_BRANCHTYPECORRBANK", "PAYMENT_BANK_BRANCHNOCODECORRBANK", "PAYMENT_BANK_BRANCHNO_CORRBANK"
                                ' Same rule as for the bank: the chosen correspondent type decides
                                ' whether the id box fills the SWIFT code or the branch number,
                                ' and the other field is cleared.
                                oPayment.BANK_BranchTypeCorrBank = vb_Translate_FromBranchType(frmCorrectBank.cmbCorrBank_IDType.Text)
                                If oPayment.BANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SWIFT Then
                                    oPayment.BANK_SWIFTCodeCorrBank = frmCorrectBank.txtCorrBank_ID.Text
                                    oPayment.BANK_BranchNoCorrBank = vbNullString
                                Else
                                    oPayment.BANK_BranchNoCorrBank = frmCorrectBank.txtCorrBank_ID.Text
                                    oPayment.BANK_SWIFTCodeCorrBank = vbNullString
                                End If
                            Case "PAYMENT_BANK_NAMEADDRESSCORRBANK1", "PAYMENT_BANK_NAMEADDRESSCORRBANK2", "PAYMENT_BANK_NAMEADDRESSCORRBANK3", "PAYMENT_BANK_NAMEADDRESSCORRBANK4"
                                oPayment.BANK_NameAddressCorrBank1 = frmCorrectBank.txtCorrBank_Adr1.Text
                                oPayment.BANK_NameAddressCorrBank2 = frmCorrectBank.txtCorrBank_Adr2.Text
                                oPayment.BANK_NameAddressCorrBank3 = frmCorrectBank.txtCorrBank_Adr3.Text
                                oPayment.BANK_NameAddressCorrBank4 = frmCorrectBank.txtCorrBank_Adr4.Text
                            Case "PAYMENT_MON_CHARGEMEABROAD"
                                oPayment.MON_ChargeMeAbroad = bVal(frmCorrectBank.chkChargeMeAbroad.CheckState)
                            Case "PAYMENT_MON_CHARGEMEDOMESTIC"
                                oPayment.MON_ChargeMeDomestic = bVal(frmCorrectBank.chkChargeMeDomestic.CheckState)
                            Case "PAYMENT_ERA_DATE", "PAYMENT_ERA_DEALMADEWITH", "PAYMENT_ERA_EXCHRATEAGREED", "PAYMENT_FRW_FORWARDCONTRACTNO"
                                ' Any one of the four contract findings writes all four contract
                                ' fields. An empty date box is stored as the "19900101" marker
                                ' that loading hides.
                                If Not EmptyString(frmCorrectOther.txtDate_Contract.Text) Then
                                    oPayment.ERA_Date = DateToString(frmCorrectOther.txtDate_Contract.Text)
                                Else
                                    oPayment.ERA_Date = "19900101"
                                End If
                                oPayment.ERA_DealMadeWith = frmCorrectOther.txtERA_DealMadeWith.Text
                                If Len(Trim(frmCorrectOther.txtERA_ExchangeRateAgreed.Text)) > 0 Then
                                    ' CDbl raises an exception for text that is not a number in
                                    ' the current culture. The EditAll path below uses Val
                                    ' instead, which reads the leading number and stops at the
                                    ' first character it cannot use.
                                    oPayment.ERA_ExchRateAgreed = CDbl(frmCorrectOther.txtERA_ExchangeRateAgreed.Text)
                                Else
                                    oPayment.ERA_ExchRateAgreed = 0
                                End If
                                oPayment.FRW_ForwardContractNo = frmCorrectOther.txtERA_ContractRef.Text
                            Case "INVOICE_STATEBANK_CODE", "INVOICE_STATEBANK_TEXT"
                                ' Code and text are copied to every invoice of the payment, not
                                ' only invoice 1. The code keeps just the first two characters of
                                ' the combo text, the same part PopulateNBCodes compares.
                                For Each oInvoice In oPayment.Invoices
                                    oInvoice.STATEBANK_Code = Left(frmCorrectOther.cmbStateBank_Code.Text, 2)
                                    oInvoice.STATEBANK_Text = frmCorrectOther.txtStateBank_Text.Text
                                Next
                            Case "PAYMENT_PRIORITY"
                                ' With Option Strict Off the check box state converts implicitly
                                ' to Priority. The EditAll path below passes it through bVal
                                ' instead.
                                oPayment.Priority = frmCorrectOther.chkUrgent.CheckState
                            Case "E_COUNTRYCODE"
                                oPayment.E_CountryCode = frmCorrectOther.txtE_Countrycode.Text
                                'Error message
                            Case "INVOICE_MON_INVOICEAMOUNT", "INVOICE_REF_OWN", "FREETEXT"
                        End Select

                    Next iCounter

                    ' ShowAll or EditAll write every field back after the per-finding loop. Fields
                    ' already written above are written again from the same boxes.
                    If bShowAllPayments Or bEditAll Then
                        If bEditAll Then
                            oPayment.E_Name = frmCorrectNameAddress.txtName.Text
                            oPayment.E_Adr1 = frmCorrectNameAddress.txtAdr1.Text
                            oPayment.E_Adr2 = frmCorrectNameAddress.txtAdr2.Text
                            oPayment.E_Adr3 = frmCorrectNameAddress.txtAdr3.Text
                            oPayment.E_Zip = frmCorrectNameAddress.txtZIP.Text
                            oPayment.E_City = frmCorrectNameAddress.txtCity.Text
                            ' Takes the text after the last dash. With no dash, InStrRev returns 0
                            ' and the whole text is kept. "71-123456-8765" gives "8765", and
                            ' "12345" stays "12345". The invoice unique id is not updated on this
                            ' path.
                            oPayment.E_Account = Mid(frmCorrectX.txtE_Account.Text, InStrRev(frmCorrectX.txtE_Account.Text, "-") + 1)
                        End If
                        oPayment.DATE_Payment = DateToString(frmCorrectX.txtDate_Payment.Text)
                        oPayment.MON_InvoiceCurrency = frmCorrectX.txtMON_InvoiceCurrency.Text
                        oPayment.I_Name = frmCorrectX.txtI_Name.Text
                        oBabelFile.IDENT_Sender = frmCorrectX.txtCompanyNo.Text
                        oPayment.REF_Own = frmCorrectX.txtPayOwnRef.Text
                        oPayment.Cheque = IIf(frmCorrectX.chkCheque.CheckState = System.Windows.Forms.CheckState.Checked, 2, 0)
                        oPayment.NOTI_NotificationMessageToBank = frmCorrectBank.txtBank_Info.Text
                        oPayment.BANK_BranchType = vb_Translate_FromBranchType(frmCorrectBank.cmbBank_IDType.Text)
                        If oPayment.BANK_BranchType = BabelFiles.BankBranchType.SWIFT Then
                            oPayment.BANK_SWIFTCode = frmCorrectBank.txtBank_ID.Text
                            oPayment.BANK_BranchNo = vbNullString
                        Else
                            oPayment.BANK_BranchNo = frmCorrectBank.txtBank_ID.Text
                            oPayment.BANK_SWIFTCode = vbNullString
                        End If
                        oPayment.BANK_Name = frmCorrectBank.txtBank_Adr1.Text
                        oPayment.BANK_Adr1 = frmCorrectBank.txtBank_Adr2.Text
                        oPayment.BANK_Adr2 = frmCorrectBank.txtBank_Adr3.Text
                        oPayment.BANK_Adr3 = frmCorrectBank.txtBank_Adr4.Text

                        oPayment.BANK_BranchTypeCorrBank = vb_Translate_FromBranchType(frmCorrectBank.cmbCorrBank_IDType.Text)
                        If oPayment.BANK_BranchTypeCorrBank = BabelFiles.BankBranchType.SWIFT Then
                            oPayment.BANK_SWIFTCodeCorrBank = frmCorrectBank.txtCorrBank_ID.Text
                            oPayment.BANK_BranchNoCorrBank = vbNullString
                        Else
                            oPayment.BANK_BranchNoCorrBank = frmCorrectBank.txtCorrBank_ID.Text
                            oPayment.BANK_SWIFTCodeCorrBank = vbNullString
                        End If
                        oPayment.BANK_NameAddressCorrBank1 = frmCorrectBank.txtCorrBank_Adr1.Text
                        oPayment.BANK_NameAddressCorrBank2 = frmCorrectBank.txtCorrBank_Adr2.Text
                        oPayment.BANK_NameAddressCorrBank3 = frmCorrectBank.txtCorrBank_Adr3.Text
                        oPayment.BANK_NameAddressCorrBank4 = frmCorrectBank.txtCorrBank_Adr4.Text
                        oPayment.MON_ChargeMeAbroad = bVal(frmCorrectBank.chkChargeMeAbroad.CheckState)
                        oPayment.MON_ChargeMeDomestic = bVal(frmCorrectBank.chkChargeMeDomestic.CheckState)
                        If Not EmptyString(frmCorrectOther.txtDate_Contract.Text) Then
                            oPayment.ERA_Date = DateToString(frmCorrectOther.txtDate_Contract.Text)
                        Else
                            oPayment.ERA_Date = "19900101"
                        End If
                        oPayment.ERA_DealMadeWith = frmCorrectOther.txtERA_DealMadeWith.Text
                        If Len(Trim(frmCorrectOther.txtERA_ExchangeRateAgreed.Text)) > 0 Then
                            ' Val is used here where the per-finding path uses CDbl, so text such
                            ' as "9.5x" stores 9.5 instead of raising an exception.
                            oPayment.ERA_ExchRateAgreed = Val(frmCorrectOther.txtERA_ExchangeRateAgreed.Text)
                        Else
                            oPayment.ERA_ExchRateAgreed = 0
                        End If
                        oPayment.FRW_ForwardContractNo = frmCorrectOther.txtERA_ContractRef.Text
                        For Each oInvoice In oPayment.Invoices
                            oInvoice.STATEBANK_Code = Left(frmCorrectOther.cmbStateBank_Code.Text, 2)
                            oInvoice.STATEBANK_Text = frmCorrectOther.txtStateBank_Text.Text
                        Next
                        ' The urgent state goes through bVal here, unlike the direct conversion in
                        ' the per-finding path.
                        oPayment.Priority = bVal(frmCorrectOther.chkUrgent.CheckState)
                        oPayment.E_CountryCode = frmCorrectOther.txtE_Countrycode.Text
                        ' Writes invoice 1's own reference unconditionally, so this path needs at
                        ' least one invoice.
                        oPayment.Invoices(1).REF_Own = frmCorrectX.txtInvOwnRef.Text
                    End If
                    Exit Do

                Case 2 'Delete
                    ' Walks the payment positions from last to first, looking for the keyed
                    ' position. When found, that payment is removed once and the search stops. A
                    ' position outside 1 to Count removes nothing.
                    For iCounter2 = oBatch.Payments.Count To 1 Step -1
                        If iCounter2 = Val(xDelim(aInfoArray(0, 0), ",", 3, "", "", "")) Then
                            oBatch.Payments.Remove(CInt(Val(xDelim(aInfoArray(0, 0), ",", 3, "", "", ""))))
                            Exit For
                        End If

                    Next iCounter2
                    ' Called after the search whether or not a payment was removed.
                    oBatch.ReIndexPayments()
                    Exit Do
                Case 3 'Cancel
                    Exit Do
                ' A return of 4 ends the loop the same way as Cancel, with nothing written back
                ' here.
                Case 4
                    Exit Do
                ' Builds a change list without writing to the payment and without leaving the
                ' loop, so the main form opens again afterwards. The list is local and is rebuilt
                ' from scratch each time.
                Case 5 'Correct & copy
                    'Populate the aFreeText-array

                    For iCounter = 0 To UBound(aInfoArray, 2)
                        ' Sizes the list to four rows (message, name, old value, new value) by as
                        ' many columns as the findings table. Repeating this on each pass keeps
                        ' the same size.
                        ReDim Preserve aFreetexts(3, UBound(aInfoArray, 2))
                        sTmp = aInfoArray(1, iCounter) 'Contains - Info_Name
                        ' Row 0 takes the finding's message text from row 2 of the table. Row 1
                        ' takes its name, which the grouped bank cases below replace with a
                        ' combined label.
                        aFreetexts(0, iCounter) = aInfoArray(2, iCounter)
                        'Name_of_Information
                        aFreetexts(1, iCounter) = sTmp
                        Select Case UCase(sTmp)
                            Case "PAYMENT_E_NAME"
                                aFreetexts(2, iCounter) = oPayment.E_Name
                                aFreetexts(3, iCounter) = frmCorrectNameAddress.txtName.Text
                            Case "PAYMENT_E_ADR1"
                                aFreetexts(2, iCounter) = oPayment.E_Adr1
                                aFreetexts(3, iCounter) = frmCorrectNameAddress.txtAdr1.Text
                            Case "PAYMENT_E_ADR2"
                                aFreetexts(2, iCounter) = oPayment.E_Adr2
                                aFreetexts(3, iCounter) = frmCorrectNameAddress.txtAdr2.Text
                            Case "PAYMENT_E_ADR3"
                                aFreetexts(2, iCounter) = oPayment.E_Adr3
                                aFreetexts(3, iCounter) = frmCorrectNameAddress.txtAdr3.Text
                            Case "PAYMENT_E_ZIP"
                                aFreetexts(2, iCounter) = oPayment.E_Zip
                                aFreetexts(3, iCounter) = frmCorrectNameAddress.txtZIP.Text
                            Case "PAYMENT_E_CITY"
                                aFreetexts(2, iCounter) = oPayment.E_City
                                aFreetexts(3, iCounter) = frmCorrectNameAddress.txtCity.Text
                            Case "PAYMENT_DATE_PAYMENT"
                                aFreetexts(2, iCounter) = oPayment.DATE_Payment
                                ' The old date stays in its stored form, and the new one is
                                ' converted with DateToString, so both use the same form.
                                aFreetexts(3, iCounter) = DateToString(frmCorrectX.txtDate_Payment.Text)
                            Case "PAYMENT_MON_INVOICECURRENCY"
                                aFreetexts(2, iCounter) = oPayment.MON_InvoiceCurrency
                                aFreetexts(3, iCounter) = frmCorrectX.txtMON_InvoiceCurrency.Text
                            Case "PAYMENT_I_NAME"
                                aFreetexts(2, iCounter) = oPayment.I_Name
                                aFreetexts(3, iCounter) = frmCorrectX.txtI_Name.Text
                            Case "PAYMENT_I_ACCOUNT"
                                aFreetexts(2, iCounter) = oPayment.I_Account
                                aFreetexts(3, iCounter) = frmCorrectX.txtI_Account.Text
                            Case "BABEL_COMPANYNO"
                                aFreetexts(2, iCounter) = oBabelFile.IDENT_Sender
                                aFreetexts(3, iCounter) = frmCorrectX.txtCompanyNo.Text
                            Case "PAYMENT_REF_OWN"
                                aFreetexts(2, iCounter) = oPayment.REF_Own
                                aFreetexts(3, iCounter) = frmCorrectX.txtPayOwnRef.Text
                            Case "PAYMENT_E_ACCOUNT"
                                aFreetexts(2, iCounter) = oPayment.E_Account
                                aFreetexts(3, iCounter) = frmCorrectX.txtE_Account.Text
                            Case "PAYMENT_CHEQUE" 'Added 03.05.2005
                                aFreetexts(2, iCounter) = oPayment.Cheque
                                ' The old value is the stored cheque value. The new one is the
                                ' check box state number, 1 when checked or 0 when not, rather
                                ' than the 2 or 0 that Save writes.
                                aFreetexts(3, iCounter) = frmCorrectX.chkCheque.CheckState
                            Case "PAYMENT_NOTI_NOTIFICATIONMESSAGETOBANK"
                                aFreetexts(2, iCounter) = oPayment.NOTI_NotificationMessageToBank
                                aFreetexts(3, iCounter) = frmCorrectBank.txtBank_Info.Text
                            Case "PAYMENT_BANK_BRANCHTYPE", "PAYMENT_BANK_BRANCHNO", "PAYMENT_BANK_SWIFTCODE"
                                ' The three bank id names collapse into one combined entry whose
                                ' old value joins type, SWIFT code and branch number with " - ".
                                aFreetexts(1, iCounter) = "Payment_BANK_BranchType - Payment_BANK_SWIFTCode - Payment_BANK_BranchNo"
                                aFreetexts(2, iCounter) = oPayment.BANK_BranchType & " - " & oPayment.BANK_SWIFTCode & " - " & oPayment.BANK_BranchNo
                                ' The new value follows the old "type - SWIFT - branch" layout.
                                ' For a translated type above 1 the id goes in the branch slot,
                                ' otherwise in the SWIFT slot. A type of 3 with id "12345" gives
                                ' "3 -    - 12345".
                                If vb_Translate_FromBranchType(frmCorrectBank.cmbBank_IDType.Text) > 1 Then
                                    aFreetexts(3, iCounter) = vb_Translate_FromBranchType(frmCorrectBank.cmbBank_IDType.Text) & " -    - " & frmCorrectBank.txtBank_ID.Text
                                Else
                                    aFreetexts(3, iCounter) = vb_Translate_FromBranchType(frmCorrectBank.cmbBank_IDType.Text) & " - " & frmCorrectBank.txtBank_ID.Text & " - "
                                End If
                            Case "PAYMENT_BANK_NAME", "PAYMENT_BANK_ADR1", "PAYMENT_BANK_ADR2", "PAYMENT_BANK_ADR3"
                                aFreetexts(1, iCounter) = "Payment_BANK_Name - Payment_BANK_Adr1 - Payment_BANK_Adr2 - Payment_BANK_Adr3"
                                ' The old and new values join the name and three address lines
                                ' with " - ", using the same one-box shift as Save.
                                aFreetexts(2, iCounter) = oPayment.BANK_Name & " - " & oPayment.BANK_Adr1 & " - " & oPayment.BANK_Adr2 & " - " & oPayment.BANK_Adr3
                                aFreetexts(3, iCounter) = frmCorrectBank.txtBank_Adr1.Text & " - " & frmCorrectBank.txtBank_Adr2.Text & " - " & frmCorrectBank.txtBank_Adr3.Text & " - " & frmCorrectBank.txtBank_Adr4.Text
                            Case "PAYMENT_BANK_BRANCHTYPECORRBANK", "PAYMENT_BANK_BRANCHNOCODECORRBANK", "PAYMENT_BANK_SWIFTCODECORRBANK"
                                aFreetexts(1, iCounter) = "Payment_BANK_BranchTypeCorrBank - Payment_BANK_SWIFTCodeCorrBank - Payment_BANK_BranchNoCodeCorrBank"
                                aFreetexts(2, iCounter) = oPayment.BANK_BranchTypeCorrBank & " - " & oPayment.BANK_SWIFTCodeCorrBank & " - " & oPayment.BANK_BranchNoCorrBank
                                If vb_Translate_FromBranchType(frmCorrectBank.cmbCorrBank_IDType.Text) > 1 Then
                                    aFreetexts(3, iCounter) = vb_Translate_FromBranchType(frmCorrectBank.cmbCorrBank_IDType.Text) & " -    - " & frmCorrectBank.txtCorrBank_ID.Text
                                Else
                                    aFreetexts(3, iCounter) = vb_Translate_FromBranchType(frmCorrectBank.cmbCorrBank_IDType.Text) & " - " & frmCorrectBank.txtCorrBank_ID.Text & " - "
                                End If
                            Case "PAYMENT_BANK_NAMEADDRESSCORRBANK1", "PAYMENT_BANK_NAMEADDRESSCORRBANK2", "PAYMENT_BANK_NAMEADDRESSCORRBANK3", "PAYMENT_BANK_NAMEADDRESSCORRBANK4"
                                aFreetexts(1, iCounter) = "Payment_BANK_NameAddressCorrBank1 - Payment_BANK_NameAddressCorrBank2 - Payment_BANK_NameAddressCorrBank3 - Payment_NameAddressCorrBank4"
                                aFreetexts(2, iCounter) = oPayment.BANK_NameAddressCorrBank1 & " - " & oPayment.BANK_NameAddressCorrBank2 & " - " & oPayment.BANK_NameAddressCorrBank3 & " - " & oPayment.BANK_NameAddressCorrBank4
                                aFreetexts(3, iCounter) = frmCorrectBank.txtCorrBank_Adr1.Text & " - " & frmCorrectBank.txtCorrBank_Adr2.Text & " - " & frmCorrectBank.txtCorrBank_Adr3.Text & " - " & frmCorrectBank.txtCorrBank_Adr4.Text
                            Case "PAYMENT_ERA_DATE"
                                aFreetexts(2, iCounter) = oPayment.ERA_Date
                                aFreetexts(3, iCounter) = DateToString(frmCorrectOther.txtDate_Contract.Text)
                            Case "PAYMENT_ERA_DEALMADEWITH"
                                aFreetexts(2, iCounter) = oPayment.ERA_DealMadeWith
                                aFreetexts(3, iCounter) = frmCorrectOther.txtERA_DealMadeWith.Text
                            Case "PAYMENT_ERA_EXCHRATEAGREED"
                                aFreetexts(2, iCounter) = oPayment.ERA_ExchRateAgreed
                                ' The rate follows the same rule as the per-finding save: an empty
                                ' box becomes 0, and non-numeric text makes CDbl raise an
                                ' exception.
                                aFreetexts(3, iCounter) = If(Len(Trim(frmCorrectOther.txtERA_ExchangeRateAgreed.Text)) > 0, CDbl(frmCorrectOther.txtERA_ExchangeRateAgreed.Text), 0)
                            Case "PAYMENT_FRW_FORWARDCONTRACTNO"
                                aFreetexts(2, iCounter) = oPayment.FRW_ForwardContractNo
                                aFreetexts(3, iCounter) = frmCorrectOther.txtERA_ContractRef.Text
                            Case "INVOICE_STATEBANK_CODE"
                                aFreetexts(2, iCounter) = oPayment.Invoices(1).STATEBANK_Code
                                ' Only the first two characters of the combo text are recorded,
                                ' matching what Save stores in each invoice.
                                aFreetexts(3, iCounter) = Left(frmCorrectOther.cmbStateBank_Code.Text, 2)
                            Case "INVOICE_STATEBANK_TEXT"
                                aFreetexts(2, iCounter) = oPayment.Invoices(1).STATEBANK_Text
                                aFreetexts(3, iCounter) = frmCorrectOther.txtStateBank_Text.Text
                            Case "PAYMENT_PRIORITY"
                                ' The old value is the stored Priority, and the new one is the
                                ' urgent check box state as a number.
                                aFreetexts(2, iCounter) = oPayment.Priority
                                aFreetexts(3, iCounter) = frmCorrectOther.chkUrgent.CheckState
                        End Select
                    Next iCounter
            End Select
        Loop

        ' Runs once the loop ends. The three helper forms are disposed separately because they
        ' were only handed to the main form, never shown from here.
        frmCorrectX.Close()
        frmCorrectX.Dispose()
        frmCorrectNameAddress.Dispose()
        frmCorrectBank.Dispose()
        frmCorrectOther.Dispose()
        frmCorrectX = Nothing

    End Sub
    ''' <summary>
    ''' Replaces the code combo's items with a blank entry followed by the list from LoadNBCodes,
    ''' and selects the entry whose first two characters equal invoice 1's trimmed code. It reads
    ''' the class field oPayment, so Show must have set it and the payment must have an invoice.
    ''' </summary>
    Private Sub PopulateNBCodes(ByVal frmCorrectOther As frmCorrectOther)
        Dim aNBCodes() As String
        Dim ix As Long

        ' Added 16.09.2009
        'Fill cmbStateBank_Code
        For ix = frmCorrectOther.cmbStateBank_Code.Items.Count - 1 To 0 Step -1
            ' Removing from the last index down keeps the remaining indexes valid while items are
            ' deleted.
            frmCorrectOther.cmbStateBank_Code.Items.RemoveAt(ix)
        Next ix

        ' The code list is used from index 1 upward, so its element 0 is never added to the combo.
        aNBCodes = LoadNBCodes(False, True)
        ' End added 16.09.2009

        frmCorrectOther.cmbStateBank_Code.Items.Add("   ") ' Added 16.09.2009
        ' The blank entry takes combo index 0, so array element ix lands at combo index ix and can
        ' be selected by the same number. With codes in elements 1 to 3 and invoice code "12", a
        ' match in element 2 selects combo index 2. An empty array leaves only the blank entry.
        If Not Array_IsEmpty(aNBCodes) Then
            For ix = 1 To UBound(aNBCodes)
                frmCorrectOther.cmbStateBank_Code.Items.Add(aNBCodes(ix))
                ' If several entries match, the last one stays selected. With no match nothing is
                ' selected, because the list was emptied first and adding items selects none.
                If Trim(oPayment.Invoices.Item(1).STATEBANK_Code) = Left(aNBCodes(ix), 2) Then
                    frmCorrectOther.cmbStateBank_Code.SelectedIndex = ix
                End If
            Next ix
        End If

    End Sub

End Class
