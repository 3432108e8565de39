' Picks the database, licence and company for one run and publishes them as SetEnvironment
' entries, not only through the return value. BB_DatabasePathInitiate first looks for
' COMPANYNAME1, or COMPANYNAMEn for a passed company number, in the application config. If that
' key is found, the chosen company's numbered SQL_SERVER, ACCESS2016, BB_CONNECTIONSTRING and
' LICENSEPATH settings decide the entries, and frmDatabases asks the user to choose when two or
' more companies are listed. Without such a key it falls back to an INI file, whose [CompanyN]
' sections can offer the same choice, or to fixed Profile.mdb and Babel.Lic paths. The value
' handed back is the company name, and any runtime error comes out as error 15013 after BabelBase
' is cleared.
Option Strict Off
Option Explicit On

Imports BabelFiles.vbBabel
Imports Scripting
Imports System.Reflection
Imports Microsoft.win32
Imports System.Diagnostics
Imports vb = Microsoft.VisualBasic

Partial Module Start
    ''' <summary>
    ''' Inside BB_DatabasePathInitiate the parameter of the same name hides this module field, so
    ''' the debug boxes there follow the caller's argument and not this field.
    ''' </summary>
    Public bDEBUG As Boolean
    '==============================
    ' Public functions and subs
    '==============================
    Public Function BB_DatabasePathInitiate(ByVal bDEBUG As Boolean, Optional ByVal lCompanyNo As Integer = 0) As String
        '==========================================================================
        ' VB Script to find the database
        ' to be used with Pelnovik
        '
        ' Rettet 31.08.2004
        '==========================================================================
        Dim sIniFile As String
        ' sBBDatabaseFile and sLicensePath are set only on the routes without a config company.
        ' They serve as the defaults passed to ProfileGetItem, or, when no INI file is found, as
        ' the database and licence values that get published.
        Dim sBBDatabaseFile As String
        Dim sLicensePath As String
        Dim iValidFrom As Short
        ' On the config route this becomes True only once COMPANYNAME2 exists. On the INI route it
        ' becomes True as soon as a [Company1] BBName exists, so a single company section already
        ' leads to the selection dialog.
        Dim bMultiCompanyinINI As Boolean

        ' The dialog is created on every call but is shown only when a company must be picked. It
        ' is closed explicitly only on the INI route.
        Dim oStartDlg As New frmDatabases
        Dim sSection As String
        Dim sKey As String
        Dim sDatabaseValue As String = ""
        Dim sLicenseValue As String = ""
        Dim sTxt As String
        Dim sCompanies() As String
        Dim sCompanyName As String
        Dim oFs As Scripting.FileSystemObject
        Dim sBBName As String
        ' Set when the config file names a company. It makes the whole INI and fallback block
        ' below be skipped, so the config route must publish its own environment entries.
        Dim bFoundCompanyInAppSettings As Object = False
        Dim sTypeOfDB As String

        ' Every runtime error from here on jumps to errBBPath. That includes the raised 60223,
        ' ToUpper on a missing setting and Left with a negative length. The caller then sees only
        ' error 15013.
        On Error GoTo errBBPath

        ' sBBName starts empty and is what the normal end returns, so any route that never reads a
        ' company name returns "".
        BB_DatabasePathInitiate = ""
        sBBName = ""
        sCompanies = Nothing
        bFoundCompanyInAppSettings = False

        If bDEBUG Then
            MsgBox("In BB_DatabasepathInitiate, Top", MsgBoxStyle.Information, "DEBUG")
        End If

        ' Both branches of RunTime() run the same selection logic. This branch adds the debug
        ' boxes, searches for the INI file and makes a bare Access file name absolute. The other
        ' branch uses fixed development paths instead.
        If RunTime() Then
            ' With no number passed, COMPANYNAME1 decides whether the config route is used. With a
            ' number n, COMPANYNAMEn decides, so a number with no matching key drops to the file
            ' fallback.
            If lCompanyNo = 0 Then
                sCompanyName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME1")
            Else
                sCompanyName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME" & lCompanyNo.ToString)
            End If

            If bDEBUG Then
                MsgBox("Searching for database" & vbCrLf & _
                "Default databasename: " & sBBDatabaseFile & vbCrLf & _
                "Default licensename: " & sLicensePath & vbCrLf & _
                "Default INI-file: " & sIniFile, MsgBoxStyle.Information, "DEBUG")
            End If

            ' With no COMPANYNAME key in the config file the search falls back to Profile.mdb and
            ' Babel.Lic beside the executable, plus an optional PelnoVik.ini.
            If EmptyString(sCompanyName) Then
                If bDEBUG Then
                    MsgBox("No entry found in PelnoVik.exe.config.", MsgBoxStyle.Information, "DEBUG")
                End If
                ' ikke sett opp database i Config-file
                sBBDatabaseFile = My.Application.Info.DirectoryPath & "\Profile.mdb"
                sLicensePath = My.Application.Info.DirectoryPath & "\Babel.Lic"
                ' check for PelnoVik.ini
                ' 1. In App.path 
                sIniFile = My.Application.Info.DirectoryPath & "\PelnoVik.ini"
                ' 2. In windir
                If Dir(sIniFile) = "" Then
                    ' windir is read from the machine-level environment, not from the process
                    ' environment.
                    sIniFile = Environment.GetEnvironmentVariable("windir", EnvironmentVariableTarget.Machine) & "\PelnoVik.ini"
                    ' 3. in homedrive
                    If Dir(sIniFile) = "" Then
                        ' The home-drive path is kept even if it does not exist. The Dir test
                        ' further down then fails, and the fixed Profile.mdb and Babel.Lic paths
                        ' are used.
                        sIniFile = Environ("homedrive") & "\PelnoVik.ini"
                    End If
                End If
                If bDEBUG Then
                    MsgBox("In BB_Databasepath; After search for INI-file. INifile = " & vbCrLf & sIniFile, MsgBoxStyle.Information, "DEBUG")
                End If
            Else
                ' Is set up with multiple databases.
                If bDEBUG Then
                    MsgBox("Found an entry in PelnoVik.exe.config", MsgBoxStyle.Information, "DEBUG")
                End If
                sIniFile = ""
                ' This flag makes the INI block at the end be skipped for this run.
                bFoundCompanyInAppSettings = True

                bMultiCompanyinINI = False

                ' A passed company number skips the scan. sCompanies then stays Nothing and
                ' bMultiCompanyinINI stays False, so the number is used directly without a dialog.
                If lCompanyNo > 0 Then
                    'No need to search if companyno is passed from calling function
                Else
                    ' Loop to find which companies that are set up
                    iValidFrom = 1
                    ' The scan stops at the first gap or after 1000. Example: COMPANYNAME1 and
                    ' COMPANYNAME2 are set and COMPANYNAME3 is missing. The scan ends with
                    ' iValidFrom = 3 and two names stored.
                    Do Until iValidFrom > 1000
                        sCompanyName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME" & iValidFrom.ToString)
                        If Len(sCompanyName) > 0 Then
                            If iValidFrom = 2 Then
                                ' there must be at least 2 companies
                                bMultiCompanyinINI = True
                            End If
                            ' The array grows by one per company, and the index is the company
                            ' number minus one. That is why list positions map back to numbers by
                            ' adding 1.
                            ReDim Preserve sCompanies(iValidFrom - 1)
                            sCompanies(iValidFrom - 1) = sCompanyName
                        Else
                            Exit Do
                        End If
                        iValidFrom = iValidFrom + 1
                    Loop
                End If


                If bMultiCompanyinINI Then

                    If bDEBUG Then
                        MsgBox("This is a multicompany solution." & vbCrLf & (iValidFrom).ToString & " companies found.", MsgBoxStyle.Information, "DEBUG")
                    End If
                    ' We have more than 1 company in the INI-file
                    oStartDlg.lstDatabases.Items.Clear()
                    ' The list holds the names in company-number order, which keeps SelectedIndex
                    ' + 1 equal to the company number.
                    For iValidFrom = 0 To UBound(sCompanies)
                        oStartDlg.lstDatabases.Items.Add(sCompanies(iValidFrom))
                    Next iValidFrom
                    If lCompanyNo = 0 Then
                        'Remark this 'If' to avoid questions
                        oStartDlg.lstDatabases.SelectedIndex = 0
                        ' Select items
                        oStartDlg.ShowDialog()
                        ' Any result other than OK ends the whole program through End. Nothing is
                        ' returned and nothing is raised.
                        If oStartDlg.DialogResult = DialogResult.OK Then
                            ' Example: the user picks the second list entry, index 1. lCompanyNo
                            ' becomes 2, and the COMPANYNAME2, SQL_SERVER2, BB_CONNECTIONSTRING2
                            ' and LICENSEPATH2 keys are read below.
                            lCompanyNo = oStartDlg.lstDatabases.SelectedIndex + 1
                        Else
                            End
                        End If
                        If bDEBUG Then
                            MsgBox("User has selected companyno. " & vbCrLf & (lCompanyNo).ToString & " companies found.", MsgBoxStyle.Information, "DEBUG")
                        End If
                    Else
                        ' lCompanyno was given from calling function
                        sSection = "Company" & LTrim(Str(lCompanyNo))
                    End If
                Else
                    ' The passed company number is used as it stands. It is not checked against
                    ' the scanned list.
                    If lCompanyNo > 0 Then
                        If bDEBUG Then
                            MsgBox("The company is passed from calling function." & vbCrLf & "Company paseed: " & lCompanyNo.ToString, MsgBoxStyle.Information, "DEBUG")
                        End If
                    Else
                        ' Only 1 company set up -> use Company1 if not past from calling function
                        lCompanyNo = 1
                        If bDEBUG Then
                            MsgBox("BB_DatabasepathInititate:Only 1 company stated, use that one.", MsgBoxStyle.Information, "DEBUG")
                        End If
                    End If
                End If

                If bDEBUG Then
                    MsgBox("BB_DatabasepathInititate: FØR sTypeOfDB=", MsgBoxStyle.Information, "DEBUG")
                End If
                ' New 02.06.2009
                sTypeOfDB = System.Configuration.ConfigurationManager.AppSettings("SQL_SERVER" & lCompanyNo.ToString)
                If bDEBUG Then
                    MsgBox("In BB_DatabasepathInitiate, sTypeOfDB=" & sTypeOfDB, MsgBoxStyle.Information, "DEBUG")
                End If

                ' "FALSE" is matched without regard to case, and any other value selects the SQL
                ' Server branch. A missing SQL_SERVERn key leaves Nothing, so ToUpper raises and
                ' the error handler reports 15013.
                If sTypeOfDB.ToUpper = "FALSE" Then
                    ' check if Access2016
                    If System.Configuration.ConfigurationManager.AppSettings("ACCESS2016" & lCompanyNo.ToString) = "TRUE" Then
                        ' Access2016
                        If bDEBUG Then
                            MsgBox("In BB_DatabasepathInitiate, ACCESS2016=True" & sDatabaseValue, MsgBoxStyle.Information, "DEBUG")
                        End If
                        ' The unnumbered ACCESS2016, SQL_SERVER and BB_CONNECTIONSTRING entries
                        ' are set from the chosen company's numbered ones, in the environment as
                        ' BabelBase is (AppSettings is read-only).
                        SetEnvironment("ACCESS2016", "TRUE")
                        ' access2016 found in ConfigFile
                        SetEnvironment("SQL_SERVER", "FALSE")
                        ' How the connection string is published depends on the database type. The
                        ' Access2016 branch writes it to both BabelBase and BB_CONNECTIONSTRING,
                        ' plain Access writes only BabelBase, and SQL Server writes only
                        ' BB_CONNECTIONSTRING.
                        sDatabaseValue = System.Configuration.ConfigurationManager.AppSettings("BB_CONNECTIONSTRING" & lCompanyNo.ToString)
                        If bDEBUG Then
                            MsgBox("In BB_DatabasepathInitiate, (Access2016) sDatabaseValue=" & sDatabaseValue, MsgBoxStyle.Information, "DEBUG")
                        End If
                        SetEnvironment("BabelBase", sDatabaseValue)
                        SetEnvironment("BB_CONNECTIONSTRING", sDatabaseValue)

                        sLicenseValue = System.Configuration.ConfigurationManager.AppSettings("LICENSEPATH" & lCompanyNo.ToString)
                        SetEnvironment("BabelLicense", sLicenseValue)

                        ' The name is read again for the final company number. This is the value
                        ' the function returns on the config route.
                        sBBName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME" & lCompanyNo.ToString)
                    Else
                        ' Access
                        SetEnvironment("SQL_SERVER", "FALSE")
                        ' access found in ConfigFile
                        sDatabaseValue = System.Configuration.ConfigurationManager.AppSettings("BB_CONNECTIONSTRING" & lCompanyNo.ToString)
                        ' A name without a folder lies beside the program: handed on with its folder.
                        If Len(sDatabaseValue) > 0 And InStr(sDatabaseValue, "\") + InStr(sDatabaseValue, "/") = 0 Then sDatabaseValue = My.Application.Info.DirectoryPath & "\" & sDatabaseValue
                        ' Example: a value of Profile.mdb contains neither \ nor / and becomes
                        ' <executable folder>\Profile.mdb. A value like C:\Data\Profile.mdb is
                        ' kept unchanged.
                        If bDEBUG Then
                            MsgBox("In BB_DatabasepathInitiate, sDatabaseValue=" & sDatabaseValue, MsgBoxStyle.Information, "DEBUG")
                        End If
                        SetEnvironment("BabelBase", sDatabaseValue)

                        sLicenseValue = System.Configuration.ConfigurationManager.AppSettings("LICENSEPATH" & lCompanyNo.ToString)
                        SetEnvironment("BabelLicense", sLicenseValue)

                        sBBName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME" & lCompanyNo.ToString)
                    End If


                Else
                    If bDEBUG Then
                        MsgBox("In BB_DatabasepathInitiate, SQLServer=True" & sDatabaseValue, MsgBoxStyle.Information, "DEBUG")
                    End If
                    ' In this branch BabelBase is not set by this call. Code that reads the SQL
                    ' Server connection must take it from BB_CONNECTIONSTRING.
                    SetEnvironment("SQL_SERVER", "TRUE")
                    ' SQL-server found in ConfigFile
                    sDatabaseValue = System.Configuration.ConfigurationManager.AppSettings("BB_CONNECTIONSTRING" & lCompanyNo.ToString)
                    SetEnvironment("BB_CONNECTIONSTRING", sDatabaseValue)

                    sLicenseValue = System.Configuration.ConfigurationManager.AppSettings("LICENSEPATH" & lCompanyNo.ToString)
                    SetEnvironment("BabelLicense", sLicenseValue)

                    sBBName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME" & lCompanyNo.ToString)
                End If
                'End of new 02.06.2009

                ' XNET 01.04.2014
                If String.IsNullOrEmpty(sDatabaseValue) Then
                    ' A missing connection string or licence path is only reported through the LRS
                    ' message, with the company number and name filled in. Execution goes on and
                    ' the name is still returned.
                    MsgBox(LRS(15036, lCompanyNo.ToString, sBBName), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
                    sDatabaseValue = ""
                End If
                If String.IsNullOrEmpty(sLicenseValue) Then
                    MsgBox(LRS(15037, lCompanyNo.ToString, sBBName), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
                    sDatabaseValue = ""
                End If


            End If

        Else
            ' In develop
            '*********************************************************************************************
            If lCompanyNo = 0 Then
                ' Outside RunTime() the same steps run without most debug boxes. With no company
                ' in the config file, fixed development paths under c:\projects\pelnovik are used
                ' instead of the executable folder.
                sCompanyName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME1")
            Else
                sCompanyName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME" & lCompanyNo.ToString)
            End If
            If EmptyString(sCompanyName) Then

                sBBDatabaseFile = "c:\projects\pelnovik\profiles\Profile.mdb"
                sLicensePath = "c:\projects\pelnovik\profiles\Babel.Lic"
                ' In develop we laod the ini-file located here.
                sIniFile = "c:\projects\pelnovik\PelnoVik.ini"
            Else
                ' Is set up with multiple databases.
                sIniFile = ""
                bFoundCompanyInAppSettings = True

                bMultiCompanyinINI = False

                If lCompanyNo > 0 Then
                    'No need to search if companyno is passed from calling function
                Else
                    ' Loop to find which companies that are set up
                    iValidFrom = 1
                    ' This is the same scan as in the runtime branch. It stops at the first
                    ' missing COMPANYNAMEn or after 1000 entries.
                    Do Until iValidFrom > 1000
                        sCompanyName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME" & iValidFrom.ToString)
                        If Len(sCompanyName) > 0 Then
                            If iValidFrom = 2 Then
                                ' there must be at least 2 companies
                                bMultiCompanyinINI = True
                            End If
                            ReDim Preserve sCompanies(iValidFrom - 1)
                            sCompanies(iValidFrom - 1) = sCompanyName
                        Else
                            Exit Do
                        End If
                        iValidFrom = iValidFrom + 1
                    Loop
                End If


                If bMultiCompanyinINI Then

                    ' We have more than 1 company in the INI-file
                    oStartDlg.lstDatabases.Items.Clear()
                    For iValidFrom = 0 To UBound(sCompanies)
                        oStartDlg.lstDatabases.Items.Add(sCompanies(iValidFrom))
                    Next iValidFrom
                    If lCompanyNo = 0 Then
                        'Remark this 'If' to avoid questions
                        oStartDlg.lstDatabases.SelectedIndex = 0
                        ' Select items
                        oStartDlg.ShowDialog()
                        If oStartDlg.DialogResult = DialogResult.OK Then
                            ' The selected list index plus one gives the company number, just as
                            ' in the runtime branch. Cancelling the dialog ends the program.
                            lCompanyNo = oStartDlg.lstDatabases.SelectedIndex + 1
                        Else
                            End
                        End If
                    Else
                        ' lCompanyno was given from calling function
                        sSection = "Company" & LTrim(Str(lCompanyNo))
                    End If
                Else
                    If lCompanyNo > 0 Then
                        ' do nothing
                    Else
                        ' Only 1 company set up -> use Company1 if not past from calling function
                        lCompanyNo = 1
                    End If
                End If
                ' New 02.06.2009
                sTypeOfDB = System.Configuration.ConfigurationManager.AppSettings("SQL_SERVER" & lCompanyNo.ToString)
                ' The same type rules apply here. Only a case-insensitive "FALSE" picks Access,
                ' and a missing key raises and reaches errBBPath.
                If sTypeOfDB.ToUpper = "FALSE" Then
                    ' check if Access2016

                    If System.Configuration.ConfigurationManager.AppSettings("ACCESS2016" & lCompanyNo.ToString) = "TRUE" Then
                        SetEnvironment("ACCESS2016", "TRUE")
                        SetEnvironment("SQL_SERVER", "FALSE")
                        sDatabaseValue = System.Configuration.ConfigurationManager.AppSettings("BB_CONNECTIONSTRING" & lCompanyNo.ToString)
                        SetEnvironment("BabelBase", sDatabaseValue)
                        SetEnvironment("BB_CONNECTIONSTRING", sDatabaseValue)

                        sLicenseValue = System.Configuration.ConfigurationManager.AppSettings("LICENSEPATH" & lCompanyNo.ToString)
                        SetEnvironment("BabelLicense", sLicenseValue)

                        sBBName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME" & lCompanyNo.ToString)
                    Else
                        SetEnvironment("SQL_SERVER", "FALSE")
                        ' access found in ConfigFile
                        sDatabaseValue = System.Configuration.ConfigurationManager.AppSettings("BB_CONNECTIONSTRING" & lCompanyNo.ToString)
                        ' Unlike the runtime branch, a bare file name is published here exactly as
                        ' it is written in the config.
                        SetEnvironment("BabelBase", sDatabaseValue)

                        sLicenseValue = System.Configuration.ConfigurationManager.AppSettings("LICENSEPATH" & lCompanyNo.ToString)
                        SetEnvironment("BabelLicense", sLicenseValue)

                        sBBName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME" & lCompanyNo.ToString)
                    End If
                Else
                    SetEnvironment("SQL_SERVER", "TRUE")
                    ' SQL-server found in ConfigFile
                    sDatabaseValue = System.Configuration.ConfigurationManager.AppSettings("BB_CONNECTIONSTRING" & lCompanyNo.ToString)
                    SetEnvironment("BB_CONNECTIONSTRING", sDatabaseValue)

                    sLicenseValue = System.Configuration.ConfigurationManager.AppSettings("LICENSEPATH" & lCompanyNo.ToString)
                    SetEnvironment("BabelLicense", sLicenseValue)

                    sBBName = System.Configuration.ConfigurationManager.AppSettings("COMPANYNAME" & lCompanyNo.ToString)
                End If
                'End of new 02.06.2009

                ' XNET 01.04.2014
                If String.IsNullOrEmpty(sDatabaseValue) Then
                    ' These messages are the same as in the runtime branch. They report the
                    ' missing value and let execution continue.
                    MsgBox(LRS(15036, lCompanyNo.ToString, sBBName), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
                    sDatabaseValue = ""
                End If
                If String.IsNullOrEmpty(sLicenseValue) Then
                    MsgBox(LRS(15037, lCompanyNo.ToString, sBBName), MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
                    sDatabaseValue = ""
                End If

            End If
            '*********************************************************************************************
        End If  ' end of if runtime/develop

        '****************************************
        ' Test for INI-FILE

        If Not bFoundCompanyInAppSettings Then
            If bDEBUG Then
                MsgBox("In BB_DatabasepathInitiate, bFoundCompanyInAppSettings=True" & sDatabaseValue, MsgBoxStyle.Information, "DEBUG")
            End If
            ' The INI file is used only if Dir finds it. Otherwise the fixed fallback paths become
            ' the published values.
            If Len(Dir(sIniFile)) > 0 And sIniFile.Length > 0 Then
                ' Reset to ""
                sDatabaseValue = ""
                sLicenseValue = ""
                If bDEBUG Then
                    MsgBox("Found INI-file: " & sIniFile, MsgBoxStyle.Information, "DEBUG")
                End If

                sSection = "BBDatabase"
                sKey = "BBDatabasePath"
                ' Get the path for the Babel.mdb
                ' Default path
                sDatabaseValue = ProfileGetItem(sSection, sKey, sBBDatabaseFile, sIniFile)

                ' Path for License
                sSection = "BBLicense"
                sKey = "BBLicensePath"
                ' The licence path comes from [BBLicense] BBLicensePath, with the fallback licence
                ' path passed as the third argument.
                sLicenseValue = ProfileGetItem(sSection, sKey, sLicensePath, sIniFile)

                ' Check for multicompany
                If Len(sLicenseValue) > 0 Then
                    iValidFrom = 1
                    Do Until iValidFrom > 1000
                        ' Sections are named Company1, Company2 and so on, and the scan stops at
                        ' the first section without a BBName. Example: [Company1] and [Company2]
                        ' have names and [Company3] does not, so two entries are listed.
                        sSection = "Company" & LTrim(Str(iValidFrom))
                        sKey = "BBName"
                        sCompanyName = ProfileGetItem(sSection, sKey, "", sIniFile)

                        If Len(sCompanyName) > 0 Then
                            bMultiCompanyinINI = True
                            ReDim Preserve sCompanies(iValidFrom - 1)
                            sCompanies(iValidFrom - 1) = sCompanyName
                        Else
                            Exit Do
                        End If
                        iValidFrom = iValidFrom + 1
                    Loop

                    ' We have got all the databases in the Ini-file in 'sCompanies'

                    If bMultiCompanyinINI Then
                        If bDEBUG Then
                            MsgBox("In BB_DatabasepathInitiate; Multicompany INI-file", MsgBoxStyle.Information, "DEBUG")
                        End If
                        ' We have more than 1 company in the INI-file
                        oStartDlg.lstDatabases.Items.Clear()
                        For iValidFrom = 0 To UBound(sCompanies)
                            oStartDlg.lstDatabases.Items.Add(sCompanies(iValidFrom))
                        Next iValidFrom
                        If lCompanyNo = 0 Then
                            'Remark this 'If' to avoid questions
                            oStartDlg.lstDatabases.SelectedIndex = 0
                            ' Select items
                            oStartDlg.ShowDialog()
                            If oStartDlg.DialogResult = DialogResult.OK Then
                                lCompanyNo = oStartDlg.lstDatabases.SelectedIndex + 1
                            Else
                                End
                            End If
                            ' After OK this gives the same number as lCompanyNo, so the section
                            ' matches the company chosen in the dialog.
                            sSection = "Company" & CStr((oStartDlg.lstDatabases.SelectedIndex + 1))
                        Else
                            ' lCompanyno was given from calling function
                            sSection = "Company" & LTrim(Str(lCompanyNo))
                        End If
                        ' Get the path for the Databases
                        If lCompanyNo > 0 Then
                            ' Get the path for the Databases
                            sKey = "BBDatabasePath"

                            ' Default path
                            sCompanyName = ProfileGetItem(sSection, sKey, sBBDatabaseFile, sIniFile)
                            'PelnoVik, NO
                            sCompanyName = Replace(sCompanyName, "Ã–", "Ö")
                            ' An empty or missing database file is reported, and both BabelBase
                            ' and sDatabaseValue are cleared. The empty value later gives Left a
                            ' length of -4, which raises and leads to error 15013.
                            If Len(sCompanyName) = 0 Or Dir(sCompanyName) = "" Then
                                MsgBox("Error finding PelnoVik database" & vbCrLf & "Database:" & sCompanyName, MsgBoxStyle.Critical)
                                sDatabaseValue = ""
                                ' March 15, 2018
                                SetEnvironment("BabelBase", "")
                            Else
                                ' succeed in finding database
                                sDatabaseValue = sCompanyName
                            End If
                            ' Path for License
                            sKey = "BBLicensePath"
                            ' Default path
                            sCompanyName = ProfileGetItem(sSection, sKey, sBBDatabaseFile, sIniFile)
                            'PelnoVik, NO
                            sCompanyName = Replace(sCompanyName, "Ã–", "Ö")
                            ' The licence is checked in the same way: Dir must find the file, or
                            ' the licence value and BabelLicense are cleared.
                            If Len(sCompanyName) = 0 Or Dir(sCompanyName) = "" Then
                                MsgBox("Error finding PelnoVik license" & vbCrLf & "License:" & sCompanyName, MsgBoxStyle.Critical)
                                sLicenseValue = ""
                                ' March 15, 2018
                                SetEnvironment("BabelLicense", "")
                            Else
                                sLicenseValue = sCompanyName
                            End If

                            sKey = "BBName"

                            ' This is the only INI route that sets sBBName. The single-file and
                            ' fallback routes return "".
                            sBBName = ProfileGetItem(sSection, sKey, sBBDatabaseFile, sIniFile)
                        Else
                            End
                        End If
                    Else
                        ' is not multicompany;
                        ' not necessary to find database; - nothing wrong.
                    End If
                    ' The dialog is closed and released here, whether or not it was shown.
                    oStartDlg.Close()
                    oStartDlg = Nothing
                Else ' INI-file, not multicompany
                    sSection = "BBDatabase"
                    sKey = "BBDatabasePath"

                    ' Get the path for the Babel.mdb
                    ' Default path
                    sDatabaseValue = ProfileGetItem(sSection, sKey, sBBDatabaseFile, sIniFile)

                    ' Path for License
                    sSection = "BBLicense"
                    sKey = "BBLicensePath"
                    ' Default path
                    sLicenseValue = ProfileGetItem(sSection, sKey, sLicensePath, sIniFile)

                    If bDEBUG Then
                        MsgBox("Not multicompany INI-file" & vbCrLf & _
                        "Databasefile: " & sDatabaseValue & vbCrLf & _
                        "Licensefile: " & sLicenseValue, MsgBoxStyle.Information, "DEBUG")
                    End If

                End If

            Else
                'INI-file not found

                sDatabaseValue = sBBDatabaseFile
                ' With no INI file, the fixed fallback paths are published. These are either the
                ' executable-folder paths or the development paths, depending on RunTime().
                sLicenseValue = sLicensePath

                If bDEBUG Then
                    MsgBox("No INI-file found" & vbCrLf & _
                    "Databasefile: " & sDatabaseValue & vbCrLf & _
                    "Licensefile: " & sLicenseValue, MsgBoxStyle.Information, "DEBUG")
                End If

            End If

            ' Let us see if we can connect!
            oFs = New Scripting.FileSystemObjectClass
            '==============================================================
            ' Test for repairing

            If oFs.FileExists(Left(sDatabaseValue, Len(sDatabaseValue) - 4) & "_repairing.mdb") Then
                ' The marker name drops the last four characters and adds _repairing.mdb. Example:
                ' C:\Data\Profile.mdb becomes C:\Data\Profile_repairing.mdb. If that file exists,
                ' 60223 is raised and errBBPath turns it into 15013 with the same text.
                Err.Raise(60223, "BB_DataBasePathInitiate", LRS(60223))
            Else
                ' This assignment to the function name does not reach callers, because the Return
                ' sBBName below replaces it.
                BB_DatabasePathInitiate = sDatabaseValue
            End If
            If bDEBUG Then
                MsgBox("In BB_DatabasepathInitiate, End; BB_DatabasePath=" & sDatabaseValue, MsgBoxStyle.Information, "DEBUG")
            End If
            ' Put the path in the environment.
            If Not oFs Is Nothing Then
                oFs = Nothing
            End If
            ' Only the INI and fallback routes write BabelBase and BabelLicense here. An empty
            ' value overwrites any earlier entry with "".
            SetEnvironment("BabelBase", sDatabaseValue)
            SetEnvironment("BabelLicense", sLicenseValue)
        End If
        '********************************************************************************************

        If bDEBUG Then
            MsgBox("In BB_DatabasepathInitiate, sBBName=" & sBBName & " " & sDatabaseValue, MsgBoxStyle.Information, "DEBUG")
        End If

        ' The company name is returned, not the path. The path reaches other code only through the
        ' environment entries.
        Return sBBName

' All errors end up here, including the deliberate 60223 raise.
errBBPath:

        If Not oFs Is Nothing Then
            oFs = Nothing
        End If

        ' BabelBase is cleared so that later code does not pick up a database path from a
        ' selection that failed.
        SetEnvironment("BabelBase", "")

        sTxt = Err.Description
        ' The original error number is replaced by 15013, but its description is kept. Callers can
        ' only tell failures apart by their text.
        Err.Raise(15013, "BB_DatabasePathInitiate", sTxt)
        Return BB_DatabasePathInitiate

    End Function

End Module
