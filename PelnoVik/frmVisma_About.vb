' Shows an about box with the executable's product version, the PelnoVik database version, the
' install folder and the log-file path. On load it reads connection settings from the command
' line, connects through Start, derives the log path, applies captions and styling, and then runs
' one query against bbSetup. The close button hides the form instead of disposing it, so the same
' instance can be shown again.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms

Friend Class frmVisma_About
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the about text from the command-line settings and the PelnoVik database; if the
    ''' version query fails, the designer's placeholder text stays.
    ''' </summary>
    Private Sub frmVisma_About_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim oMyDal As valdeNia.DAL = Nothing
        Dim sMyConnString As String
        Dim sPath As String

        Dim bReturnValue As Boolean
        Dim sSelectString As Object
        Dim sVersion As String
        Dim sString As String = ""

        Dim sSystemDB As String
        Dim sBBDB As String
        Dim sUser As Object
        Dim sUID As String
        Dim sPWD As String
        Dim sInstance As String

        Dim oCmdLine As New VismaCommandLine

        sSystemDB = oCmdLine.SystemDatabase
        sBBDB = oCmdLine.BBDatabase
        sUser = oCmdLine.User
        sUID = oCmdLine.UID
        sPWD = oCmdLine.PWD
        sInstance = oCmdLine.Instance

        oCmdLine = Nothing

        oMyDal = Start.ConnectToVismaBusinessDB(False, sMyConnString, True, "")
        ' The log path is the PelnoVik program-data folder for the system database, with
        ' "\Log.txt" appended.
        sPath = Start.Visma_RetrieveProgramDataPelnoVik(oMyDal, sSystemDB) & "\Log.txt"

        ' Captions and styling are applied before the query, so the form is styled even when no
        ' version is found.
        Call FormLRSCaptions(Me)
        Call FormVismaStyle(Me, "", 650)

        ' The three-part name reads bbSetup from the PelnoVik database given on the command line.
        sSelectString = "SELECT bbDBVersion FROM " & sBBDB & ".dbo.bbSetup"
        oMyDal.SQL = sSelectString

        bReturnValue = oMyDal.Reader_Execute(-1)

        If bReturnValue Then
            ' Only the first returned row is read, so a single bbDBVersion value is shown.
            oMyDal.Reader_ReadRecord()
            sMyConnString = "frmVisma_About, find bbDBVersion."

            sVersion = oMyDal.Reader_GetString("bbDBVersion", True)

            sString = "Visma Payment (PelnoVik) from Visma / Northwind Software" & vbCrLf
            sString = sString & LRS(60045, Nothing, Nothing, Nothing) & " " & Replace(FileVersionInfo.GetVersionInfo(My.Application.Info.DirectoryPath & "\PelnoVik.exe").ProductVersion, ".0.", ".") & vbCrLf ' Versjon
            sString = sString & LRS(35284, Nothing, Nothing, Nothing) & " " & sVersion & vbCrLf ' Systemversjon
            sString = sString & "Visma Payment (PelnoVik) " & My.Application.Info.DirectoryPath & vbCrLf
            sString = sString & LRS(60364, Nothing, Nothing, Nothing) & " " & sPath & vbCrLf & vbCrLf ' Loggmappe


            txtAbout.Text = sString
            ' A zero-length selection at the end leaves no text highlighted when the form opens.
            txtAbout.Select(txtAbout.Text.Length, 0)

        End If
    End Sub
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Hide()
    End Sub
End Class
