' Stand-in for the Jet/ACE OLE DB engine (the program's own Access database): turns the Access
' SQL that the parts send into SQLite's dialect. Only what the parts' SQL uses: DELETE * FROM,
' & and + joins of text, #date# literals, True/False, TOP n, ? parameters, ORDER BY in a UNION's
' parts, and the Jet functions Len, Mid, Left, Right, UCase, LCase, Val, Str, Nz and CStr.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text

Namespace JetStandIn

    Public Module JetSql

        ' One token of the statement: its text and what it is.
        Private Class Tok
            Public Text As String
            Public Kind As Char ' w word, s string, n number, d #date#, b [name], p punctuation, _ space
            Public Sub New(ByVal sText As String, ByVal cKind As Char)
                Text = sText
                Kind = cKind
            End Sub
        End Class

        ''' <summary>
        ''' Returns the statement in SQLite's dialect. Placeholders (? or @name) become @p1, @p2...
        ''' in the order they stand, so that parameters bind by position as in OLE DB.
        ''' </summary>
        Public Function Translate(ByVal sSQL As String) As String
            Dim t As List(Of Tok) = Tokenize(sSQL)
            Dim nParam As Integer = 0
            Dim i As Integer

            ' DELETE * FROM
            For i = 0 To t.Count - 1
                If IsWord(t(i), "DELETE") Then
                    Dim j As Integer = NextSolid(t, i)
                    If j > 0 AndAlso t(j).Text = "*" Then t(j).Text = "" : t(j).Kind = "_"c
                End If
            Next

            For i = 0 To t.Count - 1
                Select Case t(i).Kind
                    Case "d"c
                        t(i).Text = "'" & JetDate(t(i).Text.Trim("#"c)) & "'"
                        t(i).Kind = "s"c
                    Case "w"c
                        If IsWord(t(i), "TRUE") AndAlso Not AfterDot(t, i) Then
                            t(i).Text = "-1" : t(i).Kind = "n"c
                            ' A Yes/No column holds any number but 0 as True: X = True is X <> 0.
                            Dim p As Integer = PrevSolid(t, i)
                            If p > 0 AndAlso (t(p).Text = "=" OrElse t(p).Text = "<>") AndAlso Not Assignment(t, p) Then
                                t(p).Text = If(t(p).Text = "=", "<>", "=")
                                t(i).Text = "0"
                            End If
                        ElseIf IsWord(t(i), "FALSE") AndAlso Not AfterDot(t, i) Then
                            t(i).Text = "0" : t(i).Kind = "n"c
                        End If
                    Case "p"c
                        If t(i).Text = "&" Then
                            t(i).Text = "||"
                        ElseIf t(i).Text = "+" AndAlso (Near(t, i, -1) = "s"c OrElse Near(t, i, 1) = "s"c) Then
                            t(i).Text = "||"
                        ElseIf t(i).Text = "?" OrElse (t(i).Text.StartsWith("@") AndAlso Not t(i).Text.StartsWith("@@")) Then
                            nParam += 1
                            t(i).Text = "@p" & nParam.ToString
                        End If
                End Select
            Next

            Functions(t)
            Top(t)
            UnionOrder(t)

            Dim sb As New StringBuilder
            For Each x As Tok In t
                sb.Append(x.Text)
            Next
            Return sb.ToString
        End Function

        ' The Jet functions the statements use, in SQLite's words; Left, Right and Str take
        ' their arguments apart.
        Private Sub Functions(ByVal t As List(Of Tok))
            ' From the end, so that a function inside another is done first.
            For i As Integer = t.Count - 1 To 0 Step -1
                If t(i).Kind <> "w"c OrElse AfterDot(t, i) Then Continue For
                Dim j As Integer = NextSolid(t, i)
                If j < 0 OrElse t(j).Text <> "(" Then Continue For
                Select Case t(i).Text.ToUpperInvariant
                    Case "LEN" : t(i).Text = "length"
                    Case "MID" : t(i).Text = "substr"
                    Case "UCASE" : t(i).Text = "upper"
                    Case "LCASE" : t(i).Text = "lower"
                    Case "NZ" : t(i).Text = "ifnull"
                    Case "VAL"
                        t(i).Text = "CAST"
                        t(Close(t, j) - 1).Text &= " AS REAL"
                    Case "CSTR"
                        t(i).Text = "CAST"
                        t(Close(t, j) - 1).Text &= " AS TEXT"
                    Case "LEFT", "RIGHT"
                        ' Left(x, n) -> substr(x, 1, n); Right(x, n) -> substr(x, -(n))
                        Dim k As Integer = Comma(t, j)
                        If k < 0 Then Continue For
                        If t(i).Text.ToUpperInvariant = "LEFT" Then
                            t(k).Text = ", 1,"
                        Else
                            t(k).Text = ", -("
                            t(Close(t, j) - 1).Text &= ")"
                        End If
                        t(i).Text = "substr"
                    Case "STR"
                        ' Str puts a space before a number that is not negative.
                        t(i).Text = "CASE WHEN (" & Join(t, j + 1, Close(t, j) - 1) & ") >= 0 THEN ' ' ELSE '' END || "
                End Select
            Next
        End Sub

        ' SELECT TOP n ... -> SELECT ... LIMIT n, at the end of the (sub)query.
        Private Sub Top(ByVal t As List(Of Tok))
            Dim i As Integer
            For i = 0 To t.Count - 1
                If Not IsWord(t(i), "TOP") Then Continue For
                Dim p As Integer = PrevSolid(t, i)
                If p < 0 OrElse Not (IsWord(t(p), "SELECT") OrElse IsWord(t(p), "DISTINCT")) Then Continue For
                Dim n As Integer = NextSolid(t, i)
                If n < 0 OrElse t(n).Kind <> "n"c Then Continue For
                Dim sLimit As String = " LIMIT " & t(n).Text
                t(i).Text = "" : t(n).Text = ""
                ' The query ends where its parenthesis closes, or at the end.
                Dim iDepth As Integer = 0
                Dim k As Integer
                For k = n + 1 To t.Count - 1
                    If t(k).Text = "(" Then iDepth += 1
                    If t(k).Text = ")" Then
                        iDepth -= 1
                        If iDepth < 0 Then Exit For
                    End If
                    If t(k).Text = ";" AndAlso iDepth = 0 Then Exit For
                Next
                If k >= t.Count Then
                    t.Add(New Tok(sLimit, "_"c))
                Else
                    t.Insert(k, New Tok(sLimit, "_"c))
                End If
            Next
        End Sub

        ' In a UNION, Jet sorts the whole by the last part's ORDER BY; SQLite allows no other.
        Private Sub UnionOrder(ByVal t As List(Of Tok))
            Dim iDepth As Integer = 0
            Dim iOrder As Integer = -1
            For i As Integer = 0 To t.Count - 1
                If t(i).Text = "(" Then iDepth += 1
                If t(i).Text = ")" Then iDepth -= 1
                If iDepth <> 0 Then Continue For
                If IsWord(t(i), "ORDER") Then iOrder = i
                If IsWord(t(i), "UNION") AndAlso iOrder >= 0 Then
                    For k As Integer = iOrder To i - 1
                        t(k).Text = "" : t(k).Kind = "_"c
                    Next
                    t(i).Text = " UNION"
                    iOrder = -1
                End If
            Next
        End Sub

        ' A Jet date literal (month/day/year, or year-month-day) as SQLite's text.
        Private Function JetDate(ByVal s As String) As String
            Dim d As DateTime
            Dim formats() As String = {"M/d/yyyy", "M/d/yyyy H:m:s", "M/d/yyyy h:m:s tt", "yyyy-M-d", "yyyy-M-d H:m:s", "M-d-yyyy", "yyyy/M/d", "M/d/yy", "d.M.yyyy"}
            If Not DateTime.TryParseExact(s.Trim, formats, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                d = DateTime.Parse(s, CultureInfo.InvariantCulture)
            End If
            If d.TimeOfDay = TimeSpan.Zero Then Return d.ToString("yyyy-MM-dd 00:00:00", CultureInfo.InvariantCulture)
            Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        Private Function Tokenize(ByVal s As String) As List(Of Tok)
            Dim t As New List(Of Tok)
            Dim i As Integer = 0
            While i < s.Length
                Dim c As Char = s(i)
                Dim j As Integer = i + 1
                Dim k As Char
                If c = "'"c OrElse c = """"c Then
                    ' A string; a doubled quote stands for one. "..." strings become '...'.
                    While j < s.Length
                        If s(j) = c Then
                            If j + 1 < s.Length AndAlso s(j + 1) = c Then
                                j += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        j += 1
                    End While
                    j = Math.Min(j + 1, s.Length)
                    Dim sText As String = s.Substring(i, j - i)
                    If c = """"c Then sText = "'" & sText.Substring(1, sText.Length - 2).Replace("""""", """").Replace("'", "''") & "'"
                    t.Add(New Tok(sText, "s"c))
                    i = j
                    Continue While
                ElseIf c = "["c Then
                    j = s.IndexOf("]"c, i)
                    j = If(j < 0, s.Length, j + 1)
                    k = "b"c
                ElseIf c = "#"c AndAlso s.IndexOf("#"c, i + 1) > i + 1 AndAlso IsDateText(s.Substring(i + 1, s.IndexOf("#"c, i + 1) - i - 1)) Then
                    j = s.IndexOf("#"c, i + 1) + 1
                    k = "d"c
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
                        j += 1
                    End While
                    k = "w"c
                ElseIf Char.IsDigit(c) Then
                    While j < s.Length AndAlso (Char.IsDigit(s(j)) OrElse s(j) = "."c)
                        j += 1
                    End While
                    k = "n"c
                ElseIf Char.IsWhiteSpace(c) Then
                    While j < s.Length AndAlso Char.IsWhiteSpace(s(j))
                        j += 1
                    End While
                    k = "_"c
                ElseIf c = "@"c Then
                    While j < s.Length AndAlso (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c OrElse s(j) = "@"c)
                        j += 1
                    End While
                    k = "p"c
                Else
                    ' <>, <= and >= are one token.
                    If (c = "<"c OrElse c = ">"c) AndAlso j < s.Length AndAlso (s(j) = ">"c OrElse s(j) = "="c) AndAlso s(j) <> c Then j += 1
                    k = "p"c
                End If
                t.Add(New Tok(s.Substring(i, j - i), k))
                i = j
            End While
            Return t
        End Function

        ' Whether the = at p sets a column (SET a = ..., b = ...) rather than compares.
        Private Function Assignment(ByVal t As List(Of Tok), ByVal p As Integer) As Boolean
            Dim j As Integer = PrevSolid(t, p)
            While j > 0 AndAlso (t(j).Kind = "w"c OrElse t(j).Kind = "b"c OrElse t(j).Text = ".")
                Dim k As Integer = PrevSolid(t, j)
                If k < 0 OrElse Not (t(k).Text = "." OrElse (t(j).Text = "." AndAlso (t(k).Kind = "w"c OrElse t(k).Kind = "b"c))) Then Exit While
                j = k
            End While
            Dim q As Integer = PrevSolid(t, j)
            Return q >= 0 AndAlso (IsWord(t(q), "SET") OrElse t(q).Text = ",")
        End Function

        Private Function IsDateText(ByVal s As String) As Boolean
            If s.Length < 6 OrElse s.Length > 22 Then Return False
            For Each c As Char In s
                If Not (Char.IsDigit(c) OrElse "/-.: APMapm".IndexOf(c) >= 0) Then Return False
            Next
            Return True
        End Function

        Private Function IsWord(ByVal x As Tok, ByVal sWord As String) As Boolean
            Return x.Kind = "w"c AndAlso String.Equals(x.Text, sWord, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function AfterDot(ByVal t As List(Of Tok), ByVal i As Integer) As Boolean
            Return i > 0 AndAlso t(i - 1).Text = "."
        End Function

        Private Function NextSolid(ByVal t As List(Of Tok), ByVal i As Integer) As Integer
            For j As Integer = i + 1 To t.Count - 1
                If t(j).Kind <> "_"c Then Return j
            Next
            Return -1
        End Function

        Private Function PrevSolid(ByVal t As List(Of Tok), ByVal i As Integer) As Integer
            For j As Integer = i - 1 To 0 Step -1
                If t(j).Kind <> "_"c Then Return j
            Next
            Return -1
        End Function

        ' The kind of the nearest token before (-1) or after (1) i, spaces aside.
        Private Function Near(ByVal t As List(Of Tok), ByVal i As Integer, ByVal iStep As Integer) As Char
            Dim j As Integer = If(iStep < 0, PrevSolid(t, i), NextSolid(t, i))
            If j < 0 Then Return "_"c
            ' A function that gives text counts as text: Str(...), Right(...), ...
            If iStep > 0 AndAlso t(j).Kind = "w"c Then
                Select Case t(j).Text.ToUpperInvariant
                    Case "STR", "LEFT", "RIGHT", "MID", "TRIM", "UCASE", "LCASE", "CSTR" : Return "s"c
                End Select
            End If
            If iStep < 0 AndAlso t(j).Text = ")" Then
                Dim o As Integer = Open(t, j)
                Dim w As Integer = PrevSolid(t, o)
                If w >= 0 AndAlso t(w).Kind = "w"c Then
                    Select Case t(w).Text.ToUpperInvariant
                        Case "STR", "LEFT", "RIGHT", "MID", "TRIM", "UCASE", "LCASE", "CSTR" : Return "s"c
                    End Select
                End If
            End If
            Return t(j).Kind
        End Function

        ' The index of the parenthesis that closes the one at j.
        Private Function Close(ByVal t As List(Of Tok), ByVal j As Integer) As Integer
            Dim iDepth As Integer = 0
            For k As Integer = j To t.Count - 1
                If t(k).Text = "(" Then iDepth += 1
                If t(k).Text = ")" Then
                    iDepth -= 1
                    If iDepth = 0 Then Return k
                End If
            Next
            Return t.Count - 1
        End Function

        ' The index of the parenthesis that opens the one closing at j.
        Private Function Open(ByVal t As List(Of Tok), ByVal j As Integer) As Integer
            Dim iDepth As Integer = 0
            For k As Integer = j To 0 Step -1
                If t(k).Text = ")" Then iDepth += 1
                If t(k).Text = "(" Then
                    iDepth -= 1
                    If iDepth = 0 Then Return k
                End If
            Next
            Return 0
        End Function

        ' The first comma at the top level of the parentheses opened at j.
        Private Function Comma(ByVal t As List(Of Tok), ByVal j As Integer) As Integer
            Dim iDepth As Integer = 0
            For k As Integer = j To t.Count - 1
                If t(k).Text = "(" Then iDepth += 1
                If t(k).Text = ")" Then iDepth -= 1
                If iDepth = 1 AndAlso t(k).Text = "," Then Return k
                If iDepth = 0 Then Exit For
            Next
            Return -1
        End Function

        Private Function Join(ByVal t As List(Of Tok), ByVal iFrom As Integer, ByVal iTo As Integer) As String
            Dim sb As New StringBuilder
            For k As Integer = iFrom To iTo
                sb.Append(t(k).Text)
            Next
            Return sb.ToString
        End Function

    End Module

End Namespace
