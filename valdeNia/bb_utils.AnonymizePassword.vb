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
        ' Currently, it will replace everything between "PWD=" and ";"
        ' (There must be more than 2 chars between them (if not, may be more than one PWD-string in (?))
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
                    PWDSkipEnding = -1 ' find the first occurance that is > 2 chars.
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
                            If PWDSkipEnding > 2 And PWDSkipEnding < 45 Then ' must be at least 3 chars
                                sResult = sResult.Remove(iStartPwd, PWDSkipEnding).Insert(iStartPwd, "XXXXX")
                                ' Searching resumes after the five mask characters.
                                lPWDsearch = iStartPwd + 5
                            Else
                                ' A short value is masked up to its ";". Otherwise a fixed 20
                                ' characters are masked, or the rest when 20 or fewer remain.
                                If sResult.Length - iStartPwd > 20 Then
                                    sResult = sResult.Remove(iStartPwd, If(PWDSkipEnding > -1 AndAlso PWDSkipEnding < 3, PWDSkipEnding, 20)).Insert(iStartPwd, "XXXXX")
                                    lPWDsearch = iStartPwd + 5
                                Else
                                    sResult = sResult.Remove(iStartPwd, If(PWDSkipEnding > -1, PWDSkipEnding, sResult.Length - iStartPwd)).Insert(iStartPwd, "XXXXX")
                                    If PWDSkipEnding = -1 Then Exit Do
                                    lPWDsearch = iStartPwd + 5
                                End If
                            End If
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
