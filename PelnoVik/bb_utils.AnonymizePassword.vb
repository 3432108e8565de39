Imports System.IO.Compression
Imports System.Text.Encoding
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Imports System.Reflection
Imports System.Deployment.Application
Partial Module bb_utils

    ''' <summary>
    ''' Masks only values that follow one of the four key spellings below, each beginning with ";".
    ''' </summary>
    Public Function AnonymizePWD(ByVal sOriginalString As Object) As String
        Dim sReturnString As String
        Dim sTestString As String
        Dim iFirst As Integer = -1
        Dim iTemp As Integer = -1
        Dim iStartSearch As Integer = -1

        ' XNET 28.11.2012 Hide possible passwords out of the logfile
        ' All references to PWD i connectionstrings etc. must be hidden;
        ' Replace the character following PWD= until ";" or;
        ' max 20 characters, with XXXX
        Try
            If EmptyString(sOriginalString) Then
                sReturnString = ""
            Else
                sReturnString = CStr(sOriginalString)
                For nCounter = 1 To 4
                    Select Case nCounter
                        Case 1
                            sTestString = ";PWD="
                        Case 2
                            sTestString = "; PWD="
                        Case 3
                            sTestString = ";PWD ="
                        Case 4
                            sTestString = "; PWD ="
                    End Select
                    If sReturnString.Contains(sTestString) Then
                        ' OK, we have something to anonymize
                        iFirst = -1
                        iTemp = -1
                        iStartSearch = 0
                        Do
                            ' IndexOf runs on the tail from iStartSearch, so its result is
                            ' relative and is shifted back by iStartSearch next.
                            iFirst = sReturnString.Substring(iStartSearch).IndexOf(sTestString)
                            If iFirst > -1 Then
                                ' OK, we have a pwd accorsing to the test string, find end
                                iFirst = iFirst + sTestString.Length + iStartSearch
                                ' find end of password, ;
                                iTemp = -1
                                iTemp = sReturnString.Substring(iFirst).IndexOf(";")
                                ' Values of up to 44 characters are masked up to the ";", e.g.
                                ' "a;PWD=secret;b" becomes "a;PWD=XXXXX;b".
                                If iTemp < 0 Or iTemp >= 45 Then
                                    ' Not found, or too long (45 characters or more): anonymize
                                    ' the first 20 characters, or the rest when 20 or fewer remain
                                    iTemp = Math.Min(20, sReturnString.Length - iFirst)
                                End If
                                ' Only the value at iFirst is replaced.
                                sReturnString = sReturnString.Remove(iFirst, iTemp).Insert(iFirst, "XXXXX")
                                ' Resumes after the five-character placeholder so the search
                                ' moves past it (when the rest was masked, the next pass finds
                                ' nothing and leaves the loop).
                                iStartSearch = iFirst + 5
                            Else
                                ' exit the do loop, no more !
                                Exit Do
                            End If
                        Loop
                    End If
                Next
            End If
        Catch ex As System.Exception
            ' Any exception returns only the mask text.
            sReturnString = "XXXXX"
        End Try

        Return sReturnString

    End Function

End Module
