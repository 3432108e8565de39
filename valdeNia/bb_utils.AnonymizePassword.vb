Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Security.Cryptography

Partial Module bb_utils

    ''' <summary>
    ''' Masks password values in a connection string so it can be shown or logged. Any failure
    ''' inside returns the input unchanged rather than throwing.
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
                            ' becomes "XXXXX". String.Replace swaps every occurrence of that text
                            ' in the whole string, not only this one.
                            If PWDSkipEnding > 2 And PWDSkipEnding < 45 Then ' must be at least 3 chars
                                sResult = sResult.Replace(sResult.Substring(iStartPwd, PWDSkipEnding), "XXXXX")
                                ' Searching resumes after the five mask characters.
                                lPWDsearch = iStartPwd + 5
                            Else
                                ' When there is no usable ";", a fixed 20 characters are masked.
                                ' If 20 or fewer remain, the string is cut after the key instead.
                                If sResult.Length - iStartPwd > 20 Then
                                    sResult = sResult.Replace(sResult.Substring(iStartPwd, 20), "XXXXX")
                                    lPWDsearch = iStartPwd + 5
                                Else
                                    sResult = sResult.Substring(0, iStartPwd) & "XXXXX"
                                    Exit Do
                                End If
                            End If
                        Else
                            Exit Do
                        End If
                    Loop
                End If
            Next iCounter

        Catch ex As Exception
            sResult = sOriginalString

        End Try

        AnonymizePWD = sResult

    End Function

End Module
