' Lets the user choose how the program signs in to the SQL server: either Windows authentication,
' or a user ID and password kept in the application's appSettings. On load, the form reads
' VismaSQLWINAUTH, VismaSQLUID and VismaSQLPW, and it hides the credential fields when Windows
' authentication is set. Saving writes all three keys back to the executable's configuration file,
' and the password passes through Forward.Match before it is stored. The bPW_Error flag links Save
' and Close: if the last save found the two password boxes unequal, closing ends the whole
' application.
Imports Microsoft.VisualBasic.Compatibility
Imports VB = Microsoft.VisualBasic
Imports System.Configuration
Imports System.Text.RegularExpressions
Imports PelnoVik.Visma1410.TempNamespace


Public Class frmVisma_SQLPassword
    ''' <summary>
    ''' Set by cmdSave_Click and read by cmdClose_Click; it is True only when the most recent save
    ''' attempt was rejected because the password boxes differed.
    ''' </summary>
    Dim bPW_Error As Boolean = False

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub frmVisma_SQLPassword_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sUID As String = ""
        Dim sPW As String = ""
        Dim bWindowsAuth As Boolean = False
        Dim objConfig As Object

        FormLRSCaptions(Me)
        FormVismaStyle(Me, "", 650)
        ' Only the exact string "TRUE" turns Windows authentication on, so a missing key or "true"
        ' leaves it off. Setting Checked here raises chkWindowsAuthentication_CheckedChanged,
        ' which clears the text boxes; this happens before the config values are read, so the
        ' reads below refill them.
        If System.Configuration.ConfigurationManager.AppSettings("VismaSQLWINAUTH") = "TRUE" Then
            bWindowsAuth = True
            chkWindowsAuthentication.Checked = True
        End If

        ' read values from config
        txtUserID.Text = System.Configuration.ConfigurationManager.AppSettings("VismaSQLUID")
        ' The box receives the value as it is stored in the config, which is the Forward.Match
        ' result written by cmdSave_Click, not the text the user typed; txtPassword2 stays empty.
        txtPassword.Text = System.Configuration.ConfigurationManager.AppSettings("VismaSQLPW")

        If bWindowsAuth Then
            chkWindowsAuthentication.Checked = True
            lblUserID.Visible = False
            lblPassword.Visible = False
            lblPassword2.Visible = False
            txtUserID.Visible = False
            txtPassword.Visible = False
            txtPassword2.Visible = False
        Else
            If txtUserID.Text = "" Then
                txtUserID.Text = ""
            End If
        End If

    End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim sPW As String = ""
        Dim oDb As valdeNia.DAL = Nothing
        Dim objConfig As Object
        Dim sKey1 As String
        Dim sKey2 As String
        Dim sUID As String
        Dim sPassword As String
        Dim iSM As Integer
        Dim bEncrypt As Boolean

        ' With ConfigurationUserLevel.None this opens the running executable's own config file.
        ' Edits reach disk only through Save, and RefreshSection makes later
        ' ConfigurationManager.AppSettings reads load the saved file instead of the cached
        ' section.
        objConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)

        ' Encrypt PW
        sKey1 = "<ENCRYPTION_KEY_1>"
        sKey2 = "<ENCRYPTION_KEY_2>"
        bEncrypt = True

        ' In Windows mode the user ID and password are stored as empty strings and the flag
        ' becomes TRUE, so nothing is left of earlier SQL credentials.
        If chkWindowsAuthentication.Checked = True Then
            bPW_Error = False ' No errors

            ' Each key is removed before Add; otherwise Add on an existing key would combine the
            ' new value with the old one instead of replacing it.
            objConfig.AppSettings.Settings.remove("VismaSQLWINAUTH")
            ' refresh the appSettings section in memory
            ConfigurationManager.RefreshSection("appSettings")
            objConfig.Save(ConfigurationSaveMode.Modified)
            objConfig.AppSettings.Settings.Add("VismaSQLWINAUTH", "TRUE")
            ConfigurationManager.RefreshSection("appSettings")
            objConfig.Save(ConfigurationSaveMode.Modified)

            objConfig.AppSettings.Settings.remove("VismaSQLUID")
            ' refresh the appSettings section in memory
            ConfigurationManager.RefreshSection("appSettings")
            objConfig.Save(ConfigurationSaveMode.Modified)
            objConfig.AppSettings.Settings.Add("VismaSQLUID", "")
            ConfigurationManager.RefreshSection("appSettings")
            objConfig.Save(ConfigurationSaveMode.Modified)

            objConfig.AppSettings.Settings.remove("VismaSQLPW")
            ' refresh the appSettings section in memory
            ConfigurationManager.RefreshSection("appSettings")
            objConfig.Save(ConfigurationSaveMode.Modified)
            objConfig.AppSettings.Settings.Add("VismaSQLPW", "")
            ConfigurationManager.RefreshSection("appSettings")
            objConfig.Save(ConfigurationSaveMode.Modified)
            MsgBox(LRS(61024), vbInformation)

        Else
            'Check the password
            If txtPassword.Text <> txtPassword2.Text Then
                MsgBox(LRS(61026), vbExclamation + vbOKOnly)
                ' No key is written in this case, and the flag makes the next Close end the
                ' program.
                bPW_Error = True
            Else
                bPW_Error = False ' No errors

                objConfig.AppSettings.Settings.remove("VismaSQLWINAUTH")
                ConfigurationManager.RefreshSection("appSettings")
                objConfig.Save(ConfigurationSaveMode.Modified)
                objConfig.AppSettings.Settings.Add("VismaSQLWINAUTH", "FALSE")
                ConfigurationManager.RefreshSection("appSettings")
                objConfig.Save(ConfigurationSaveMode.Modified)

                objConfig.AppSettings.Settings.remove("VismaSQLUID")
                ConfigurationManager.RefreshSection("appSettings")
                objConfig.Save(ConfigurationSaveMode.Modified)
                objConfig.AppSettings.Settings.Add("VismaSQLUID", txtUserID.Text)
                ConfigurationManager.RefreshSection("appSettings")
                objConfig.Save(ConfigurationSaveMode.Modified)

                objConfig.AppSettings.Settings.remove("VismaSQLPW")
                ConfigurationManager.RefreshSection("appSettings")
                objConfig.Save(ConfigurationSaveMode.Modified)

                ' The stored password is whatever Forward.Match returns for the typed text and the
                ' two keys. In this step Save comes before RefreshSection, so the refreshed
                ' section already contains the new value.
                objConfig.AppSettings.Settings.Add("VismaSQLPW", Forward.Match(txtPassword.Text, sKey1, sKey2, RegexOptions.Singleline))
                objConfig.Save(ConfigurationSaveMode.Modified)
                ConfigurationManager.RefreshSection("appSettings")
                MsgBox(LRS(61022), vbInformation)


            End If
        End If

    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Me.Close()
        Me.Hide()
        ' End stops the process at once, so any caller waiting on this form never regains control.
        If bPW_Error = True Then
            ' Terminate
            End
        End If
    End Sub

    ''' <summary>
    ''' Checking the box clears the user ID and the first password. Unchecking it only shows the
    ''' fields again and does not restore the earlier values.
    ''' </summary>
    Private Sub chkWindowsAuthentication_CheckedChanged(sender As Object, e As EventArgs) Handles chkWindowsAuthentication.CheckedChanged
        If chkWindowsAuthentication.Checked Then
            lblUserID.Visible = False
            lblPassword.Visible = False
            lblPassword2.Visible = False
            txtUserID.Visible = False
            txtPassword.Visible = False
            txtPassword2.Visible = False
            txtUserID.Text = ""
            txtPassword.Text = ""
        Else
            lblUserID.Visible = True
            lblPassword.Visible = True
            lblPassword2.Visible = True
            txtUserID.Visible = True
            txtPassword.Visible = True
            txtPassword2.Visible = True
        End If
    End Sub
End Class
