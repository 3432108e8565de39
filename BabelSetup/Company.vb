Option Strict Off
Option Explicit On

Imports System.IO
Imports valdeNia.Loader
Imports Microsoft.Win32
Imports valdeNia
Imports valdeNia.BabelFiles
Imports Microsoft.VisualBasic


''' <summary>
''' Edits a profile that is passed in through Profile before Start is called.
''' </summary>
<System.Runtime.InteropServices.ProgId("Company_NET.Company")> Public Class Company

    Public oProfile As valdeNia.Profile
    Public bStatus As Boolean
    Private Shared frmWiz1_Company As frmWiz1_Company
    Private frmCustomized As frmCustomized
    Private frmDatabase As frmDatabase
    Private frmEmail As frmEmail

    Public WriteOnly Property Profile() As valdeNia.Profile
        Set(ByVal Value As valdeNia.Profile)
            oProfile = Value
        End Set
    End Property

    Public Sub Class_Initialize_Renamed()
        MonoDialogs.Watch()

        ' 22.02.2019 - This code will only be run inside the dll, not when running VB6-program
        If RunTime() Then
        Else
            ' Äre we running in UC?
        End If

    End Sub


    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()

    End Sub

    ''' <summary>
    ''' Fills the company form from oProfile, shows it modally and returns the form's bStatus.
    ''' </summary>
    Public Function Start() As Boolean


        On Error GoTo ErrorHandler
        ' start Company Wizard
        bStatus = True
        iWizardStepNo = 1 ' start Company Wizard
        ' Shares the profile through Setup before any form is created or shown.
        Setup.oProfile = oProfile

        frmWiz1_Company = New frmWiz1_Company
        frmCustomized = New frmCustomized
        frmDatabase = New frmDatabase
        frmEmail = New frmEmail


        frmWiz1_Company.Text = LRS(60038) 'Define Company
        frmWiz1_Company.lblHeading.Text = LRS(60038) 'Define Company
        'Company
        frmWiz1_Company.lblCompany.Text = LRS(60039) 'Name
        'Address
        frmWiz1_Company.lblAdress1.Text = LRS(60040) ' Address %1
        frmWiz1_Company.lblAdress2.Text = LRS(60040) ' Address %1
        frmWiz1_Company.lblAdress3.Text = LRS(60040) 'Address %1

        'Zip code
        frmWiz1_Company.lblZip.Text = LRS(60041) ' Zip
        'City
        frmWiz1_Company.lblCity.Text = LRS(60042) 'City
        'Company No
        frmWiz1_Company.lblCompanyNo.Text = LRS(60043) 'Company number
        'Additional number
        frmWiz1_Company.lblAdditionalNo.Text = LRS(60044) 'Additional number, typical Org.nr.
        'Backup
        frmWiz1_Company.chkBackup.Text = LRS(60045) 'Backup program files
        'Delete Backup after nn days
        frmWiz1_Company.lblDelDays.Text = LRS(60046) 'Delete Backup after nn days
        'Path for Backup
        frmWiz1_Company.lblBackupPath.Text = LRS(60047) 'Path for Backup
        frmWiz1_Company.lblMaxSizeDB.Text = LRSCommon(40001)

        Call ShowButtonCaptions(frmWiz1_Company)

        'Company
        frmWiz1_Company.txtCompany.Text = oProfile.CompanyName
        frmWiz1_Company.txtAdress1.Text = oProfile.CompanyAdr1
        frmWiz1_Company.txtAdress2.Text = oProfile.CompanyAdr2
        frmWiz1_Company.txtAdress3.Text = oProfile.CompanyAdr3
        frmWiz1_Company.txtZip.Text = oProfile.CompanyZip
        frmWiz1_Company.txtCity.Text = oProfile.CompanyCity
        frmWiz1_Company.txtCompanyNo.Text = oProfile.CompanyNo
        frmWiz1_Company.txtDivision.Text = oProfile.Division ' 18.04.2012
        frmWiz1_Company.txtAdditionalNo.Text = oProfile.AdditionalNo
        'Basesetting
        frmWiz1_Company.txtBaseCurrency.Text = oProfile.BaseCurrency

        'Backup program files
        frmWiz1_Company.chkBackup.CheckState = bVal(oProfile.Backup)
        frmWiz1_Company.txtDelDays.Text = CStr(oProfile.DelDays)
        frmWiz1_Company.txtBackupPath.Text = oProfile.BackupPath
        ' Str puts a leading space before a non-negative number, so Str(500) is " 500"; Trim
        ' removes it.
        frmWiz1_Company.txtMaxSizeDB.Text = Trim(Str(oProfile.MaxSizeDB))

        frmWiz1_Company.chkDisableAdminMenus.CheckState = bVal(oProfile.DisableAdminMenus)
        frmWiz1_Company.chkLockPelnoVik.CheckState = bVal(oProfile.LockPelnoVik)

        'Backup PelnoVik
        frmWiz1_Company.chkMakeCopyBeforeExport.CheckState = bVal(oProfile.CreateBackup)
        frmWiz1_Company.chkBeforeImport.CheckState = bVal(oProfile.BckBeforeImport)
        frmWiz1_Company.chkBeforeExport.CheckState = bVal(oProfile.BckBeforeExport)
        frmWiz1_Company.chkAfterExport.CheckState = bVal(oProfile.BckAfterExport)
        frmWiz1_Company.txtPathForBackup.Text = oProfile.ExportBackuppath
        Dim iCounter As Integer
        For iCounter = 1 To 10
            ' Trim removes the leading space Str adds, so the items read "1" to "10".
            frmWiz1_Company.cmbNoOfBackups.Items.Add(Trim(Str(iCounter)))
        Next iCounter
        ' Added after the loop, so "0" is the last entry instead of the first.
        frmWiz1_Company.cmbNoOfBackups.Items.Add("0")
        ' Items 1 to 10 sit at indexes 0 to 9 and "0" at index 10; the entry whose text matches
        ' the stored value is selected, so a stored 3 selects "3" and a stored 0 selects "0".
        frmWiz1_Company.cmbNoOfBackups.SelectedIndex = frmWiz1_Company.cmbNoOfBackups.Items.IndexOf(Trim(Str(oProfile.ExportBackupGenerations)))

        ' The whole text is selected in each database field, so typing replaces the stored value
        ' instead of appending to it.
        frmDatabase.txtConnectionString.Text = Trim$(oProfile.ConString)
        frmDatabase.txtConnectionString.SelectionStart = 0
        frmDatabase.txtConnectionString.SelectionLength = Len(Trim$(oProfile.ConString))

        frmDatabase.txtUserID.Text = Trim$(oProfile.ConUID)
        frmDatabase.txtUserID.SelectionStart = 0
        frmDatabase.txtUserID.SelectionLength = Len(Trim$(oProfile.ConUID))

        frmDatabase.txtPassword.Text = Trim$(oProfile.ConPWD)
        frmDatabase.txtPassword.SelectionStart = 0
        frmDatabase.txtPassword.SelectionLength = Len(Trim$(oProfile.ConPWD))


        ' The wizard has only this one step, so Back is disabled and Next closes it as OK.
        frmWiz1_Company.CmdBack.Enabled = False
        frmWiz1_Company.CmdNext.Text = "&OK"
        Microsoft.VisualBasic.Compatibility.VB6.Support.SetDefault(frmWiz1_Company.CmdNext, False)

        frmWiz1_Company.ShowDialog()

        ' Read after ShowDialog returns, because the form sets bStatus itself when it closes.
        bStatus = frmWiz1_Company.bStatus
        Start = bStatus

        ' frmWiz1_Company is Shared across all Company instances, so DisposeForms clears it and the
        ' next Start builds a new form.
        Call DisposeForms()

        Exit Function

' Start is never assigned on this path, so any error shows the message box and returns False.
ErrorHandler:
        MsgBox("Err")
        Call DisposeForms()

    End Function

    Private Sub DisposeForms()
        If Not frmWiz1_Company Is Nothing Then frmWiz1_Company.Dispose()
        If Not frmCustomized Is Nothing Then frmCustomized.Dispose()
        If Not frmDatabase Is Nothing Then frmDatabase.Dispose()
        If Not frmEmail Is Nothing Then frmEmail.Dispose()
        frmWiz1_Company = Nothing
        frmCustomized = Nothing
        frmDatabase = Nothing
        frmEmail = Nothing
    End Sub

End Class
