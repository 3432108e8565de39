Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Security.Cryptography

Partial Module bb_utils

    ''' <summary>
    ''' Masks password values in a connection string so it can be shown or logged. Any failure
    ''' inside returns only the mask text rather than throwing.
    ''' </summary>
    Public Function AnonymizePWD(ByVal sOriginalString As Object) As String

        Dim sResult As String
        Dim sPWDString As String = ""
        Dim iCounter As Integer
        Dim PWDSkipEnding As Integer = -1
        Dim iStartPwd As Integer = -1
        Dim lPWDsearch As Integer = -1

        ' 14.03.2013 - new sub
        ' Search for words:
        ' ";PWD=" ; ";PWD ="; "; PWD="; "; PWD ="
        '
        ' Will search through all and replace everything we find
        ' with "XXXXX"
        '
        ' Currently, it will replace everything between "PWD=" and ";", when the ";" comes within 44 chars
        ' If there is no such ";", it replaces the next 20 chars, or the rest of the string if it is shorter
        Try
            If EmptyString(sOriginalString) Then
                AnonymizePWD = ""
                Exit Function

            End If
            sResult = sOriginalString
            ' The four spellings are tried in turn. The match is case-sensitive, so a lower-case
            ' "pwd=" is left as is.
            For iCounter = 1 To 4
                Select Case iCounter
                    Case 1
                        sPWDString = ";PWD="
                    Case 2
                        sPWDString = "; PWD="
                    Case 3
                        sPWDString = ";PWD ="
                    Case 4
                        sPWDString = "; PWD ="

                    Case Else

                End Select
                If sResult.Contains(sPWDString) Then
                    iStartPwd = -1
                    PWDSkipEnding = -1
                    lPWDsearch = 0
                    Do
                        ' The search starts at lPWDsearch so the text just masked is not found
                        ' again. The index is relative to that point and is made absolute on the
                        ' next line.
                        iStartPwd = sResult.Substring(lPWDsearch).IndexOf(sPWDString) ' find start of PWD
                        If iStartPwd > -1 Then
                            iStartPwd = iStartPwd + sPWDString.Length + lPWDsearch
                            PWDSkipEnding = -1
                            PWDSkipEnding = sResult.Substring(iStartPwd).IndexOf(";") ' gets an idea of how long the password is
                            ' With "a;PWD=secret;b" there are 6 characters before ";", so "secret"
                            ' becomes "XXXXX". Only the value at iStartPwd is replaced.
                            ' With no ";" within 44 characters, a fixed 20 characters are masked,
                            ' or the rest when 20 or fewer remain.
                            If PWDSkipEnding < 0 Or PWDSkipEnding >= 45 Then
                                PWDSkipEnding = Math.Min(20, sResult.Length - iStartPwd)
                            End If
                            sResult = sResult.Remove(iStartPwd, PWDSkipEnding).Insert(iStartPwd, "XXXXX")
                            ' Searching resumes after the five mask characters. When the rest was
                            ' masked, nothing is left to search and the next pass leaves the loop.
                            lPWDsearch = iStartPwd + 5
                        Else
                            Exit Do
                        End If
                    Loop
                End If
            Next iCounter

        Catch ex As Exception
            sResult = "XXXXX"

        End Try

        AnonymizePWD = sResult

    End Function

End Module
