' Stand-in for the Windows Script Host's shell object (COM "WScript.Shell", IWshRuntimeLibrary):
' CreateShortcut and the shortcut's members that the parts call. There are no .lnk files here:
' Save writes the shortcut at the path asked for as a desktop entry, a plain text file.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

Namespace IWshRuntimeLibrary

    Public Interface IWshShortcut
        Property TargetPath As String
        Property Arguments As String
        Property WindowStyle As Integer
        Property Description As String
        Property WorkingDirectory As String
        Sub Save()
    End Interface

    <ProgId("WScript.Shell")>
    Public Class WshShell

        Public Function CreateShortcut(ByVal PathLink As String) As Object
            Return New WshShortcut(PathLink)
        End Function

    End Class

    Public Class WshShortcut
        Implements IWshShortcut

        Private ReadOnly sFullName As String

        Friend Sub New(ByVal PathLink As String)
            sFullName = PathLink
        End Sub

        Public Property TargetPath As String = "" Implements IWshShortcut.TargetPath
        Public Property Arguments As String = "" Implements IWshShortcut.Arguments
        Public Property WindowStyle As Integer = 1 Implements IWshShortcut.WindowStyle
        Public Property Description As String = "" Implements IWshShortcut.Description
        Public Property WorkingDirectory As String = "" Implements IWshShortcut.WorkingDirectory

        Public Sub Save() Implements IWshShortcut.Save
            Dim sExec As String = """" & TargetPath & """" & If(Arguments = "", "", " """ & Arguments & """")
            File.WriteAllLines(sFullName, {"[Desktop Entry]", "Type=Application", "Name=" & Path.GetFileNameWithoutExtension(sFullName),
                                           "Comment=" & Description, "Exec=" & sExec, "Path=" & WorkingDirectory})
        End Sub

    End Class

End Namespace
