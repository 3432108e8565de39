' An About dialog that restyles itself on load, moves its heading label onto the top-left picture,
' and offers a button that opens a download address and another that converts the program's Access
' .mdb database to .accdb. The conversion runs after a chain of confirmations, rewrites the
' application settings to point at the new file, and then ends the program. The string sOldString
' records each step reached so the error message can report where a failure happened.
Option Strict Off
Option Explicit On
Imports System.IO
Friend Class frmAbout
	Inherits System.Windows.Forms.Form
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub
	
	Private Sub frmAbout_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim objControl As System.Windows.Forms.Control
        FormvbStyle(Me, "dollar.jpg", 850, 100)
		
		' A label set to Transparent shows its parent's background, so the heading is made a child
		' of the picture at the origin; its location then counts from the picture's corner.
		For Each objControl In Controls
			If TypeName(objControl) = "PictureBox" Then
				' This name picture cannot be written on.
				' Use this one instead!
				If objControl.Left = 0 And objControl.Top = 0 Then
					lblHeading.Location = New System.Drawing.Point(180, 18)
					lblHeading.BackColor = System.Drawing.Color.Transparent
					lblHeading.Parent = objControl
				End If
			End If
		Next objControl
	End Sub

    Private Sub UpgradeToAccess2016()
        Dim oConfigFile As Object
        Dim sOldDatabase As String
        Dim sNewDatabase As String
        Dim sOldString As String = ""

        oConfigFile = System.Configuration.ConfigurationManager.OpenExeConfiguration(Configuration.ConfigurationUserLevel.None)

        Try
            sOldString = "0001 - Start"

            If MsgBox(LRS(60441) & vbCrLf & My.Application.Info.DirectoryPath & vbCrLf & vbCrLf & LRS(60442) & vbCrLf & vbCrLf & LRS(60293), MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                ' The conversion stops if the current database already ends in .accdb, or if the
                ' user declines.
                sOldDatabase = BB_DatabasePath(False, True, True)

                If InStr(sOldDatabase.ToLower, ".accdb") > 0 Then
                    MsgBox(LRS(60437), MsgBoxStyle.Exclamation)
                Else
                    If MsgBox(LRS(60438), MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then

                        ' The whole path is lowercased before the extension swap, so
                        ' "C:\Data\Books.MDB" becomes "c:\data\books.accdb". If the path has no
                        ' ".mdb", the result is the same lowercased path, which already exists, so
                        ' the check below reports it instead of converting.
                        sNewDatabase = Replace(sOldDatabase.ToLower, ".mdb", ".accdb")
                        If File.Exists(sNewDatabase) Then
                            MsgBox(LRS(60439) & vbCrLf & sNewDatabase, MsgBoxStyle.Exclamation)
                        Else

                            sOldString = "0010 - Before ConvertAccessProject"
                            Dim oAccessApp As New Microsoft.Office.Interop.Access.Application()
                            ' Access writes the converted copy in its 2007 file format and leaves
                            ' the old .mdb in place. Access is then quit.
                            oAccessApp.ConvertAccessProject(sOldDatabase, sNewDatabase, Microsoft.Office.Interop.Access.AcFileFormat.acFileFormatAccess2007)
                            oAccessApp.Quit(Microsoft.Office.Interop.Access.AcQuitOption.acQuitSaveAll)

                            sOldString = "0011 - After ConvertAccessProject"


                            Dim oLicense As New valdeNia.License

                            ' Each setting is removed before it is added so the key holds only the
                            ' new value.
                            oConfigFile.AppSettings.Settings.Remove("COMPANYNAME1")
                            oConfigFile.AppSettings.Settings.Add("COMPANYNAME1", oLicense.LicName)

                            oLicense = Nothing

                            sOldString = "0101 - COMPANYNAME1 set"

                            oConfigFile.AppSettings.Settings.Remove("SQL_SERVER1")
                            oConfigFile.AppSettings.Settings.Add("SQL_SERVER1", "FALSE")

                            sOldString = "0102 - SQL_SERVER1 set"

                            oConfigFile.AppSettings.Settings.Remove("ACCESS20161")
                            oConfigFile.AppSettings.Settings.Add("ACCESS20161", "TRUE")

                            sOldString = "0103 - ACCESS20161 set"

                            oConfigFile.AppSettings.Settings.Remove("DATABASEPATH1")
                            oConfigFile.AppSettings.Settings.Add("DATABASEPATH1", sNewDatabase)

                            sOldString = "0104 - DATABASEPATH1 set"

                            oConfigFile.AppSettings.Settings.Remove("LICENSEPATH1")
                            oConfigFile.AppSettings.Settings.Add("LICENSEPATH1", BB_LicensePath)

                            sOldString = "0105 - LICENSEPATH1 set"

                            oConfigFile.AppSettings.Settings.Remove("BB_CONNECTIONSTRING1")
                            ' The connection string setting receives the bare file path, the same
                            ' value as DATABASEPATH1.
                            oConfigFile.AppSettings.Settings.Add("BB_CONNECTIONSTRING1", sNewDatabase)

                            sOldString = "0106 - BB_CONNECTIOSTRING1 set"

                            ' Only the changed settings are written to the executable's config
                            ' file. The refresh drops the cached appSettings so later reads see
                            ' the new values.
                            oConfigFile.Save(Configuration.ConfigurationSaveMode.Modified)

                            sOldString = "0110 - Configuration modified"

                            System.Configuration.ConfigurationManager.RefreshSection("appSettings")

                            sOldString = "0111 - Configuration saved"

                            ' End stops the whole application right after the message.
                            MsgBox(LRS(60440) & vbCrLf & LRS(15006) & ".", MsgBoxStyle.Exclamation)
                            End

                        End If

                    End If

                End If
            End If

        Catch ex As Exception
            ' sOldString names the last step that completed before the exception.
            MsgBox(LRS(60443) & vbCrLf & vbCrLf & LRS(60444) & vbCrLf & vbCrLf & "Error:" & sOldString, MsgBoxStyle.Critical)

        End Try
    End Sub

    Private Sub TeamViewer_Click(sender As Object, e As EventArgs) Handles frmTeamViewer.Click
        Dim sFileName As String
        sFileName = "https://download.teamviewer.com/download/TeamViewerQS.exe"

        ' The "open" verb passes the address to the system's default handler, and 5 is the Win32
        ' show-window value for showing the window.
        bb_utils.ShellExecute(Me.Handle.ToInt32, "open", sFileName, "", "", 5)

    End Sub

    Private Sub cmdAccess2016_Click(sender As Object, e As EventArgs) Handles cmdAccess2016.Click
        UpgradeToAccess2016()
    End Sub
End Class
