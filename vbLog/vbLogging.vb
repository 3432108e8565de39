Option Strict Off
Option Explicit On

''' <summary>
''' The program's own log: events are written as lines to the file at LogPath, each with its time,
''' its event type and the current Heading. The second argument of AddLogEvent is a
''' TraceEventType number (Error 2, Warning 4, Information 8) or one of the enums below.
''' </summary>
Public Class vbLogging

    Public Enum enumLogLevel
        Normal = 0
    End Enum

    Public Enum DetailLevel
        Errors = 2
        Warnings = 4
        Conditions = 8
        Verbose = 16
    End Enum

    Public Enum LogErrorLevel
        [Error] = 2
    End Enum

    Public Enum MessageType
        [Error] = 2
    End Enum

    Public Enum enumLogType
        csvInOne = 0
    End Enum

    Private sLogPath As String = ""
    Private sHeading As String = ""
    Private iLogDetail As DetailLevel = DetailLevel.Verbose
    Private iLogType As enumLogType = enumLogType.csvInOne
    Private lAutoDeleteLines As Integer = 0
    Private bLogOverWrite As Boolean = False

    Public Property LogPath() As String
        Get
            Return sLogPath
        End Get
        Set(ByVal value As String)
            sLogPath = value
        End Set
    End Property

    Public Property Heading() As String
        Get
            Return sHeading
        End Get
        Set(ByVal value As String)
            sHeading = value
        End Set
    End Property

    Public Property LogDetail() As DetailLevel
        Get
            Return iLogDetail
        End Get
        Set(ByVal value As DetailLevel)
            iLogDetail = value
        End Set
    End Property

    Public Property LogType() As enumLogType
        Get
            Return iLogType
        End Get
        Set(ByVal value As enumLogType)
            iLogType = value
        End Set
    End Property

    ''' <summary>When above 0, StartLog keeps only this many of the newest lines.</summary>
    Public Property AutoDeleteLines() As Integer
        Get
            Return lAutoDeleteLines
        End Get
        Set(ByVal value As Integer)
            lAutoDeleteLines = value
        End Set
    End Property

    Public Property LogOverWrite() As Boolean
        Get
            Return bLogOverWrite
        End Get
        Set(ByVal value As Boolean)
            bLogOverWrite = value
        End Set
    End Property

    ''' <summary>Opens the log: a new file when LogOverWrite is set, else trims it to AutoDeleteLines.</summary>
    Public Sub StartLog()
        If sLogPath = "" Then Exit Sub
        If bLogOverWrite Or Not System.IO.File.Exists(sLogPath) Then
            System.IO.File.WriteAllText(sLogPath, "")
        ElseIf lAutoDeleteLines > 0 Then
            Dim aLines() As String = System.IO.File.ReadAllLines(sLogPath)
            If aLines.Length > lAutoDeleteLines Then
                System.IO.File.WriteAllLines(sLogPath, aLines.Skip(aLines.Length - lAutoDeleteLines).ToArray())
            End If
        End If
    End Sub

    ''' <summary>Writes one event; events more detailed than LogDetail are left out.</summary>
    Public Sub AddLogEvent(ByVal sText As String, Optional ByVal iEventType As Integer = TraceEventType.Information)
        If iEventType > iLogDetail Then Exit Sub
        Dim sLine As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & ";" & iEventType.ToString() & ";" & sHeading & ";" & sText
        If sLogPath = "" Then
            Trace.WriteLine(sLine)
        Else
            System.IO.File.AppendAllText(sLogPath, sLine & Environment.NewLine)
        End If
    End Sub

End Class

Public Enum vbLogEventTypeEnum
    [Error] = 2
    Warning = 4
End Enum

Public Enum vbLogEventType
    LOGERROR = 2
End Enum

Public Enum Events
    Errors = 2
End Enum
