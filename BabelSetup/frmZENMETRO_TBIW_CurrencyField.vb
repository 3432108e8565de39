''' <summary>
''' Lets the user pick which currency oFilesetup.CurrencyToUse names. Form_Load fills the combo with
''' three fixed entries and selects the one that matches the stored value. SaveInfo writes the
''' choice back to oFilesetup before the form hides.
''' </summary>
Friend Class frmZENMETRO_TBIW_CurrencyField
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub cmdCancel_Click()
        Me.Hide()
    End Sub

    Private Sub cmdOK_Click()
        SaveInfo()
        Me.Hide()
    End Sub

    Private Sub Form_Load()
        FormvbStyle(Me, "dollar.jpg", 400, 110)
        FormLRSCaptions(Me)

        cmbCode.Items.Add("<No selection>")
        cmbCode.Items.Add("Invoicecurrency")
        cmbCode.Items.Add("Transfercurrency")
        ' Any stored value other than these two strings, including empty, selects "<No
        ' selection>".
        If oFilesetup.CurrencyToUse = "INVOICECURRENCY" Then
            cmbCode.SelectedIndex = 1
        ElseIf oFilesetup.CurrencyToUse = "TRANSFERCURRENCY" Then
            cmbCode.SelectedIndex = 2
        Else
            cmbCode.SelectedIndex = 0
        End If
    End Sub

    Private Sub SaveInfo()
        ' The indexes follow the order in which Form_Load adds the items. Index 0, or no selection
        ' at all, clears the setting to an empty string.
        If cmbCode.SelectedIndex = 1 Then
            oFilesetup.CurrencyToUse = "INVOICECURRENCY"
        ElseIf cmbCode.SelectedIndex = 2 Then
            oFilesetup.CurrencyToUse = "TRANSFERCURRENCY"
        Else
            oFilesetup.CurrencyToUse = ""
        End If

    End Sub
End Class
