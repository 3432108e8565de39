Option Strict Off
Option Explicit On

Partial Module Start
    ''' <summary>
    ''' LoadProfile sets it to 0 before it loads the profile.
    ''' </summary>
    Public nProfiles As Short
    ''' <summary>
    ''' Set at the start from the licence (service V, IsThisVismaIntegrator). The Run button leaves a
    ''' profile run to Visma mode when it is True.
    ''' </summary>
    Public bVismaIntegrator As Boolean

    ''' <summary>
    ''' The program's start. BB_DatabasePathInitiate finds the database and the licence and hands
    ''' them on as BabelBase and BabelLicense; the licence is read; then the command line chooses the
    ''' mode: a Visma command line with /U or /D opens frmVisma_Start, one without them
    ''' frmVisma_Setup; a profile short name as the only argument (the desktop shortcut) runs that
    ''' profile unattended; with no argument the main window frmStart opens. Any error, the
    ''' licence's refusal among them, is shown by ErrorHandling and ends the program.
    ''' </summary>
    Public Sub Main()
        Dim oLicense As valdeNia.License
        Dim oVismaCommandLine As VismaCommandLine
        Dim oProfile As valdeNia.Profile
        Dim aProfiles(0) As String

        Try
            BB_DatabasePathInitiate(bDEBUG)
            ' The constructor reads the licence (LicRead) and throws when it refuses it.
            oLicense = New valdeNia.License
            bVismaIntegrator = IsThisVismaIntegrator()

            oVismaCommandLine = New VismaCommandLine
            If oVismaCommandLine.IsExport Or oVismaCommandLine.IsImport Then
                System.Windows.Forms.Application.Run(New frmVisma_Start)
            ElseIf Not EmptyString(oVismaCommandLine.SystemDatabase) Then
                System.Windows.Forms.Application.Run(New frmVisma_Setup)
            ElseIf Not EmptyString(Trim(Command())) Then
                aProfiles(0) = Trim(Command())
                oProfile = New valdeNia.Profile
                oProfile.Load(1)
                ImportExport(aProfiles, oProfile, 1, True, True, Nothing, False, False, False, Nothing, "", True, True, False)
            Else
                System.Windows.Forms.Application.Run(frmStart.Instance)
            End If
        Catch ex As Exception
            ErrorHandling(Err, "", "PelnoVik", False, False, Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Reports an error the caller caught: its number and text, after sText when that adds to them,
    ''' in a message titled sModule unless bSilent, and in the log when bLog.
    ''' </summary>
    Public Sub ErrorHandling(ByVal oErr As ErrObject, ByVal sText As String, ByVal sModule As String, ByVal bSilent As Boolean, ByVal bLog As Boolean, ByVal oLog As vbLog.vbLogging, ByVal aFilesArray(,) As String)
        Dim sMessage As String

        sMessage = Trim(Str(oErr.Number)) & ": " & oErr.Description
        If Not EmptyString(sText) And sText <> oErr.Description Then
            sMessage = sText & vbNewLine & sMessage
        End If
        ReportError(sMessage, sModule, bSilent, bLog, oLog)
    End Sub

    ''' <summary>
    ''' Reports a failed import: the exception's text with the file and the last line read.
    ''' </summary>
    Public Sub ExPaymentErrorHandling(ByVal ex As valdeNia.Payment.PaymentException, ByVal sModule As String, ByVal bSilent As Boolean, ByVal bLog As Boolean, ByVal oLog As vbLog.vbLogging, ByVal aFilesArray(,) As String)
        Dim sMessage As String

        sMessage = ex.Message
        If Not EmptyString(ex.FilenameImported) Then
            sMessage = sMessage & vbNewLine & ex.FilenameImported
        End If
        If Not EmptyString(ex.LastLineRead) Then
            sMessage = sMessage & vbNewLine & ex.LastLineRead
        End If
        ReportError(sMessage, sModule, bSilent, bLog, oLog)
    End Sub

    Private Sub ReportError(ByVal sMessage As String, ByVal sModule As String, ByVal bSilent As Boolean, ByVal bLog As Boolean, ByVal oLog As vbLog.vbLogging)
        If bLog And Not oLog Is Nothing Then
            oLog.Heading = "PelnoVik ERROR: "
            oLog.AddLogEvent(sModule & ": " & sMessage, vbLog.vbLogEventTypeEnum.Error)
        End If
        If Not bSilent Then
            MsgBox(sMessage, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly, sModule)
        End If
    End Sub

    ''' <summary>
    ''' The database's version: the last VersionNo of its Version table, "" when it can't be read.
    ''' </summary>
    Public Function GetVersion(ByVal bDEBUG As Boolean) As String
        Dim oDB As valdeNia.DAL = Nothing
        Dim sVersion As String = ""

        Try
            oDB = New valdeNia.DAL
            oDB.TypeOfDB = valdeNia.DAL.DatabaseType.BBDB
            If oDB.ConnectToDB() Then
                oDB.SQL = "Select VersionNo From Version"
                If oDB.Reader_Execute() Then
                    Do While oDB.Reader_ReadRecord
                        sVersion = oDB.Reader_GetString("VersionNo", True)
                    Loop
                End If
            End If
            If bDEBUG Then
                MsgBox("In GetVersion, VersionNo=" & sVersion & " " & oDB.ErrorMessage, MsgBoxStyle.Information, "DEBUG")
            End If
        Finally
            If Not oDB Is Nothing Then
                oDB.Close()
            End If
        End Try
        Return sVersion
    End Function

End Module

Partial Friend Class frmStart
    ''' <summary>
    ''' The main window: the form's default instance, the one Sub Main shows.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As frmStart
        Get
            Return My.Forms.frmStart
        End Get
    End Property
End Class
