Imports Xunit

Public Class LogTests

    <Fact>
    Public Sub AddLogEvent_WritesHeadingAndLeavesOutEventsFinerThanTheDetail()
        Dim sPath As String = IO.Path.GetTempFileName()
        Dim oLog As New vbLog.vbLogging
        oLog.LogPath = sPath
        oLog.LogOverWrite = True
        ' With the detail at Warnings, the Error event is written and the Information event is
        ' left out, so the log holds one line.
        oLog.LogDetail = vbLog.vbLogging.DetailLevel.Warnings
        oLog.StartLog()
        oLog.Heading = "Run: "
        oLog.AddLogEvent("kept", TraceEventType.Error)
        oLog.AddLogEvent("left out", TraceEventType.Information)
        Dim aLines() As String = IO.File.ReadAllLines(sPath)
        Assert.Single(aLines)
        ' TraceEventType.Error is 2, so the line ends with the event's type number, the heading
        ' and the message, joined by semicolons.
        Assert.EndsWith(";2;Run: ;kept", aLines(0))
    End Sub

End Class
