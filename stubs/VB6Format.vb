' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.Support.Format (the VB6 compatibility
' library, not on this machine): VB6's Format function, which is not .NET's Strings.Format. VB6
' reads date tokens without regard to case ("YYYYMMDD" = "yyyymmdd"), "h"/"hh" is the 24-hour
' hour unless an AM/PM token is present, "m"/"mm" is the minute right after an hour or right before
' seconds and the month elsewhere, "n" is the minute, "y" alone the day of the year, and a string
' that holds a number or a date is formatted as one. Numbers are formatted with .NET's custom
' numeric formats, which read "0", "#", ",", ".", "%", "E+" and sections as VB6 does. Separators,
' names and named formats come from the current culture, as VB6's came from the Windows locale.
Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Text

Namespace Microsoft.VisualBasic.Compatibility.VB6

    Partial Public Module Support

        Private Enum StyleKind
            Literal
            Numeric
            DateTime
            Text
        End Enum

        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "", Optional ByVal DayOfWeek As FirstDayOfWeek = FirstDayOfWeek.Sunday, Optional ByVal WeekOfYear As FirstWeekOfYear = FirstWeekOfYear.Jan1) As String
            ' A DBNull gives an empty string here before the style is read, so the fourth section
            ' that VB6 kept for Null is never used.
            If Expression Is Nothing OrElse TypeOf Expression Is DBNull Then Return ""
            If Style Is Nothing Then Style = ""

            Dim sNamed As String = Nothing
            If TryNamedFormat(Expression, Style, sNamed) Then Return sNamed

            If Style.Length = 0 Then Return GeneralFormat(Expression)

            Dim eKind As StyleKind = KindOf(Style)

            If TypeOf Expression Is Date Then
                Dim d As Date = CDate(Expression)
                Select Case eKind
                    Case StyleKind.Numeric
                        Return FormatNumber(d.ToOADate(), Style)
                    Case StyleKind.Text
                        Return FormatText(GeneralFormat(d), Style)
                    Case Else
                        Return FormatDate(d, Style, DayOfWeek, WeekOfYear)
                End Select
            End If

            If TypeOf Expression Is String OrElse TypeOf Expression Is Char Then
                Dim s As String = CStr(Expression)
                Select Case eKind
                    Case StyleKind.Text
                        Return FormatText(s, Style)
                    Case StyleKind.Numeric
                        If Information.IsNumeric(s) Then Return FormatNumber(CDbl(s), Style)
                        If Information.IsDate(s) Then Return FormatNumber(CDate(s).ToOADate(), Style)
                        Return s
                    Case StyleKind.DateTime
                        If Information.IsDate(s) Then Return FormatDate(CDate(s), Style, DayOfWeek, WeekOfYear)
                        If Information.IsNumeric(s) Then
                            Dim n As Double = CDbl(s)
                            If n > -657435.0 AndAlso n < 2958466.0 Then Return FormatDate(Date.FromOADate(n), Style, DayOfWeek, WeekOfYear)
                        End If
                        Return s
                    Case Else
                        If Information.IsNumeric(s) Then Return FormatNumber(CDbl(s), Style)
                        Return FormatText(s, Style)
                End Select
            End If

            ' Numbers (a Boolean is the VB6 number -1 or 0).
            Dim oNumber As Object = Expression
            If TypeOf oNumber Is Boolean Then oNumber = If(CBool(oNumber), -1S, 0S)
            Select Case eKind
                Case StyleKind.DateTime
                    Return FormatDate(Date.FromOADate(CDbl(oNumber)), Style, DayOfWeek, WeekOfYear)
                Case StyleKind.Text
                    Return FormatText(GeneralFormat(oNumber), Style)
                Case Else
                    Return FormatNumber(oNumber, Style)
            End Select
        End Function

        ' Format without a style: numbers as Str without its leading blank (with the culture's
        ' decimal sign), dates as "General Date".
        Private Function GeneralFormat(ByVal o As Object) As String
            If TypeOf o Is Date Then Return GeneralDate(CDate(o))
            If TypeOf o Is Boolean Then Return If(CBool(o), "True", "False")
            ' The round-trip form keeps up to 17 significant digits, so 0.1 + 0.2 comes out as
            ' "0.30000000000000004". VB6 showed a Double with at most 15 significant digits, which
            ' gives "0.3".
            If TypeOf o Is Double Then Return CDbl(o).ToString("R", CultureInfo.CurrentCulture)
            If TypeOf o Is Single Then Return CSng(o).ToString("R", CultureInfo.CurrentCulture)
            Dim f As IFormattable = TryCast(o, IFormattable)
            If f IsNot Nothing Then Return f.ToString(Nothing, CultureInfo.CurrentCulture)
            Return o.ToString()
        End Function

        Private Function GeneralDate(ByVal d As Date) As String
            Dim dfi As DateTimeFormatInfo = CultureInfo.CurrentCulture.DateTimeFormat
            If d.TimeOfDay.Ticks = 0 Then Return d.ToString(dfi.ShortDatePattern, CultureInfo.CurrentCulture)
            If d.Date = New Date(1899, 12, 30) Then Return d.ToString(dfi.LongTimePattern, CultureInfo.CurrentCulture)
            Return d.ToString(dfi.ShortDatePattern & " " & dfi.LongTimePattern, CultureInfo.CurrentCulture)
        End Function

        Private Function TryNamedFormat(ByVal Expression As Object, ByVal Style As String, ByRef sResult As String) As Boolean
            Dim sName As String = Style.Trim().ToLowerInvariant()
            Dim ci As CultureInfo = CultureInfo.CurrentCulture
            Select Case sName
                Case "general date", "long date", "medium date", "short date", "long time", "medium time", "short time"
                    Dim d As Date
                    If TypeOf Expression Is Date Then
                        d = CDate(Expression)
                    ElseIf TypeOf Expression Is String AndAlso Information.IsDate(Expression) Then
                        d = CDate(Expression)
                    ElseIf Information.IsNumeric(Expression) Then
                        d = Date.FromOADate(CDbl(Expression))
                    Else
                        sResult = CStr(Expression)
                        Return True
                    End If
                    Select Case sName
                        Case "general date" : sResult = GeneralDate(d)
                        Case "long date" : sResult = d.ToString(ci.DateTimeFormat.LongDatePattern, ci)
                        ' A fixed day-month-year pattern is used for every culture, and only the
                        ' month abbreviation comes from the culture. VB6 took the medium date form
                        ' from the language version of the host.
                        Case "medium date" : sResult = d.ToString("dd-MMM-yy", ci)
                        Case "short date" : sResult = d.ToString(ci.DateTimeFormat.ShortDatePattern, ci)
                        Case "long time" : sResult = d.ToString(ci.DateTimeFormat.LongTimePattern, ci)
                        Case "medium time" : sResult = d.ToString("hh:mm tt", ci)
                        Case "short time" : sResult = d.ToString("HH:mm", ci)
                    End Select
                    Return True
                Case "general number", "currency", "fixed", "standard", "percent", "scientific", "yes/no", "true/false", "on/off"
                    Dim n As Double
                    If TypeOf Expression Is Date Then
                        n = CDate(Expression).ToOADate()
                    ElseIf TypeOf Expression Is Boolean Then
                        n = If(CBool(Expression), -1, 0)
                    ElseIf Information.IsNumeric(Expression) Then
                        n = CDbl(Expression)
                    Else
                        sResult = CStr(Expression)
                        Return True
                    End If
                    Select Case sName
                        ' "General Number" uses the same round-trip digits as the unstyled case,
                        ' so it can also show more digits than VB6 did.
                        Case "general number" : sResult = n.ToString("R", ci)
                        Case "currency" : sResult = n.ToString("C", ci)
                        Case "fixed" : sResult = n.ToString("0.00", ci)
                        Case "standard" : sResult = n.ToString("#,##0.00", ci)
                        Case "percent" : sResult = n.ToString("0.00%", ci)
                        Case "scientific" : sResult = n.ToString("0.00E+00", ci)
                        Case "yes/no" : sResult = If(n <> 0, "Yes", "No")
                        Case "true/false" : sResult = If(n <> 0, "True", "False")
                        Case "on/off" : sResult = If(n <> 0, "On", "Off")
                    End Select
                    Return True
            End Select
            Return False
        End Function

        ' What a style formats: numbers (digit placeholders), dates (date or time tokens), strings
        ' (@ and & placeholders) or nothing but literals.
        Private Function KindOf(ByVal Style As String) As StyleKind
            Dim bDate As Boolean = False
            Dim bNumeric As Boolean = False
            Dim i As Integer = 0
            Do While i < Style.Length
                Dim c As Char = Style(i)
                If c = """"c Then
                    Dim j As Integer = Style.IndexOf(""""c, i + 1)
                    i = If(j < 0, Style.Length, j + 1)
                    Continue Do
                End If
                If c = "\"c Then
                    i += 2
                    Continue Do
                End If
                Select Case Char.ToLowerInvariant(c)
                    Case "@"c, "&"c
                        Return StyleKind.Text
                    Case "0"c, "#"c
                        bNumeric = True
                    Case "d"c, "m"c, "y"c, "h"c, "n"c, "s"c, "w"c, "q"c, "c"c
                        bDate = True
                    Case "t"c
                        If String.Compare(Style, i, "ttttt", 0, 5, StringComparison.OrdinalIgnoreCase) = 0 Then bDate = True
                    Case "a"c
                        If StartsWithAmPm(Style, i) > 0 Then bDate = True
                End Select
                i += 1
            Loop
            If bNumeric Then Return StyleKind.Numeric
            If bDate Then Return StyleKind.DateTime
            Return StyleKind.Literal
        End Function

        ' Length of an AM/PM token at position i ("AM/PM", "A/P", "AMPM", any case), or 0.
        Private Function StartsWithAmPm(ByVal s As String, ByVal i As Integer) As Integer
            For Each sToken As String In New String() {"am/pm", "ampm", "a/p"}
                If i + sToken.Length <= s.Length AndAlso String.Compare(s, i, sToken, 0, sToken.Length, StringComparison.OrdinalIgnoreCase) = 0 Then Return sToken.Length
            Next
            Return 0
        End Function

        Private Function FormatNumber(ByVal oNumber As Object, ByVal Style As String) As String
            ' VB6 had a fourth section for Null; .NET takes up to three.
            Dim aSections As List(Of String) = SplitSections(Style)
            Dim sStyle As String = Style
            If aSections.Count > 3 Then sStyle = String.Join(";", aSections.GetRange(0, 3).ToArray())
            Dim ci As CultureInfo = CultureInfo.CurrentCulture
            Select Case Type.GetTypeCode(oNumber.GetType())
                Case TypeCode.Decimal
                    Return CDec(oNumber).ToString(sStyle, ci)
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64
                    Return CLng(oNumber).ToString(sStyle, ci)
                Case TypeCode.Single
                    Return CSng(oNumber).ToString(sStyle, ci)
                Case Else
                    Return CDbl(oNumber).ToString(sStyle, ci)
            End Select
        End Function

        ' The ";"-separated sections of a style (quotes and "\" escapes kept whole).
        Private Function SplitSections(ByVal Style As String) As List(Of String)
            Dim a As New List(Of String)
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            Do While i < Style.Length
                Dim c As Char = Style(i)
                If c = """"c Then
                    Dim j As Integer = Style.IndexOf(""""c, i + 1)
                    If j < 0 Then j = Style.Length - 1
                    sb.Append(Style, i, j - i + 1)
                    i = j + 1
                ElseIf c = "\"c AndAlso i + 1 < Style.Length Then
                    sb.Append(Style, i, 2)
                    i += 2
                ElseIf c = ";"c Then
                    a.Add(sb.ToString())
                    sb.Length = 0
                    i += 1
                Else
                    sb.Append(c)
                    i += 1
                End If
            Loop
            a.Add(sb.ToString())
            Return a
        End Function

        Private Enum DateToken
            Literal
            GeneralDate     ' c
            Day             ' d
            Day2            ' dd
            DayAbbrev       ' ddd
            DayName         ' dddd
            ShortDate       ' ddddd
            LongDate        ' dddddd
            Weekday         ' w
            WeekOfYear      ' ww
            Month           ' m (or minute)
            Month2          ' mm (or minute)
            MonthAbbrev     ' mmm
            MonthName       ' mmmm
            Quarter         ' q
            DayOfYear       ' y
            Year2           ' yy
            Year4           ' yyyy
            Hour            ' h
            Hour2           ' hh
            Minute          ' n
            Minute2         ' nn
            Second          ' s
            Second2         ' ss
            LongTime        ' ttttt
            AmPm            ' AM/PM, am/pm, A/P, a/p, AMPM
            DateSeparator   ' /
            TimeSeparator   ' :
        End Enum

        Private Structure DatePart
            Public Kind As DateToken
            Public Text As String
        End Structure

        Private Function RunLength(ByVal s As String, ByVal i As Integer, ByVal c As Char) As Integer
            Dim n As Integer = 0
            Do While i + n < s.Length AndAlso Char.ToLowerInvariant(s(i + n)) = c
                n += 1
            Loop
            Return n
        End Function

        Private Function ParseDateStyle(ByVal Style As String) As List(Of DatePart)
            Dim a As New List(Of DatePart)
            Dim i As Integer = 0
            Do While i < Style.Length
                Dim c As Char = Style(i)
                Dim lc As Char = Char.ToLowerInvariant(c)
                Dim n As Integer
                Dim p As New DatePart With {.Kind = DateToken.Literal, .Text = ""}
                Select Case lc
                    Case """"c
                        Dim j As Integer = Style.IndexOf(""""c, i + 1)
                        If j < 0 Then j = Style.Length
                        p.Text = Style.Substring(i + 1, j - i - 1)
                        i = j + 1
                    Case "\"c
                        If i + 1 < Style.Length Then p.Text = Style(i + 1).ToString()
                        i += 2
                    Case "c"c
                        p.Kind = DateToken.GeneralDate : i += 1
                    Case "d"c
                        n = Math.Min(RunLength(Style, i, "d"c), 6)
                        p.Kind = New DateToken() {DateToken.Day, DateToken.Day2, DateToken.DayAbbrev, DateToken.DayName, DateToken.ShortDate, DateToken.LongDate}(n - 1)
                        i += n
                    Case "w"c
                        n = Math.Min(RunLength(Style, i, "w"c), 2)
                        p.Kind = If(n = 2, DateToken.WeekOfYear, DateToken.Weekday)
                        i += n
                    Case "m"c
                        n = Math.Min(RunLength(Style, i, "m"c), 4)
                        p.Kind = New DateToken() {DateToken.Month, DateToken.Month2, DateToken.MonthAbbrev, DateToken.MonthName}(n - 1)
                        i += n
                    Case "q"c
                        p.Kind = DateToken.Quarter : i += 1
                    Case "y"c
                        n = RunLength(Style, i, "y"c)
                        If n >= 4 Then
                            p.Kind = DateToken.Year4 : i += 4
                        ElseIf n >= 2 Then
                            p.Kind = DateToken.Year2 : i += 2
                        Else
                            p.Kind = DateToken.DayOfYear : i += 1
                        End If
                    Case "h"c
                        n = Math.Min(RunLength(Style, i, "h"c), 2)
                        p.Kind = If(n = 2, DateToken.Hour2, DateToken.Hour)
                        i += n
                    Case "n"c
                        n = Math.Min(RunLength(Style, i, "n"c), 2)
                        p.Kind = If(n = 2, DateToken.Minute2, DateToken.Minute)
                        i += n
                    Case "s"c
                        n = Math.Min(RunLength(Style, i, "s"c), 2)
                        p.Kind = If(n = 2, DateToken.Second2, DateToken.Second)
                        i += n
                    Case "t"c
                        If RunLength(Style, i, "t"c) >= 5 Then
                            p.Kind = DateToken.LongTime : i += 5
                        Else
                            p.Text = c.ToString() : i += 1
                        End If
                    Case "a"c
                        n = StartsWithAmPm(Style, i)
                        If n > 0 Then
                            p.Kind = DateToken.AmPm
                            p.Text = Style.Substring(i, n)
                            i += n
                        Else
                            p.Text = c.ToString() : i += 1
                        End If
                    Case "/"c
                        p.Kind = DateToken.DateSeparator : i += 1
                    Case ":"c
                        p.Kind = DateToken.TimeSeparator : i += 1
                    Case Else
                        p.Text = c.ToString() : i += 1
                End Select
                a.Add(p)
            Loop

            ' "m" and "mm" are the minute right after an hour token or right before a seconds token.
            For k As Integer = 0 To a.Count - 1
                If a(k).Kind = DateToken.Month OrElse a(k).Kind = DateToken.Month2 Then
                    Dim bMinute As Boolean = False
                    Dim kPrev As Integer = PreviousToken(a, k)
                    If kPrev >= 0 AndAlso (a(kPrev).Kind = DateToken.Hour OrElse a(kPrev).Kind = DateToken.Hour2) Then bMinute = True
                    Dim kNext As Integer = NextToken(a, k)
                    If kNext >= 0 AndAlso (a(kNext).Kind = DateToken.Second OrElse a(kNext).Kind = DateToken.Second2) Then bMinute = True
                    If bMinute Then
                        Dim p As DatePart = a(k)
                        p.Kind = If(p.Kind = DateToken.Month, DateToken.Minute, DateToken.Minute2)
                        a(k) = p
                    End If
                End If
            Next
            Return a
        End Function

        Private Function IsSeparatorToken(ByVal k As DateToken) As Boolean
            Return k = DateToken.Literal OrElse k = DateToken.DateSeparator OrElse k = DateToken.TimeSeparator
        End Function

        Private Function PreviousToken(ByVal a As List(Of DatePart), ByVal k As Integer) As Integer
            For j As Integer = k - 1 To 0 Step -1
                If Not IsSeparatorToken(a(j).Kind) Then Return j
            Next
            Return -1
        End Function

        Private Function NextToken(ByVal a As List(Of DatePart), ByVal k As Integer) As Integer
            For j As Integer = k + 1 To a.Count - 1
                If Not IsSeparatorToken(a(j).Kind) Then Return j
            Next
            Return -1
        End Function

        Private Function FormatDate(ByVal d As Date, ByVal Style As String, ByVal DayOfWeek As FirstDayOfWeek, ByVal WeekOfYear As FirstWeekOfYear) As String
            Dim ci As CultureInfo = CultureInfo.CurrentCulture
            Dim dfi As DateTimeFormatInfo = ci.DateTimeFormat
            ' Only the first section counts for a date.
            Dim sStyle As String = SplitSections(Style)(0)
            Dim a As List(Of DatePart) = ParseDateStyle(sStyle)
            Dim b12Hour As Boolean = False
            For Each p As DatePart In a
                If p.Kind = DateToken.AmPm Then b12Hour = True
            Next
            Dim nHour As Integer = d.Hour
            If b12Hour Then
                nHour = d.Hour Mod 12
                If nHour = 0 Then nHour = 12
            End If
            Dim sb As New StringBuilder()
            For Each p As DatePart In a
                Select Case p.Kind
                    Case DateToken.Literal : sb.Append(p.Text)
                    Case DateToken.GeneralDate : sb.Append(GeneralDate(d))
                    Case DateToken.Day : sb.Append(d.Day.ToString(ci))
                    Case DateToken.Day2 : sb.Append(d.Day.ToString("00", ci))
                    Case DateToken.DayAbbrev : sb.Append(dfi.GetAbbreviatedDayName(d.DayOfWeek))
                    Case DateToken.DayName : sb.Append(dfi.GetDayName(d.DayOfWeek))
                    Case DateToken.ShortDate : sb.Append(d.ToString(dfi.ShortDatePattern, ci))
                    Case DateToken.LongDate : sb.Append(d.ToString(dfi.LongDatePattern, ci))
                    Case DateToken.Weekday : sb.Append(DateAndTime.Weekday(d, DayOfWeek).ToString(ci))
                    Case DateToken.WeekOfYear : sb.Append(DateAndTime.DatePart(DateInterval.WeekOfYear, d, DayOfWeek, WeekOfYear).ToString(ci))
                    Case DateToken.Month : sb.Append(d.Month.ToString(ci))
                    Case DateToken.Month2 : sb.Append(d.Month.ToString("00", ci))
                    Case DateToken.MonthAbbrev : sb.Append(dfi.GetAbbreviatedMonthName(d.Month))
                    Case DateToken.MonthName : sb.Append(dfi.GetMonthName(d.Month))
                    Case DateToken.Quarter : sb.Append(((d.Month - 1) \ 3 + 1).ToString(ci))
                    Case DateToken.DayOfYear : sb.Append(d.DayOfYear.ToString(ci))
                    Case DateToken.Year2 : sb.Append((d.Year Mod 100).ToString("00", ci))
                    Case DateToken.Year4 : sb.Append(d.Year.ToString("0000", ci))
                    Case DateToken.Hour : sb.Append(nHour.ToString(ci))
                    Case DateToken.Hour2 : sb.Append(nHour.ToString("00", ci))
                    Case DateToken.Minute : sb.Append(d.Minute.ToString(ci))
                    Case DateToken.Minute2 : sb.Append(d.Minute.ToString("00", ci))
                    Case DateToken.Second : sb.Append(d.Second.ToString(ci))
                    Case DateToken.Second2 : sb.Append(d.Second.ToString("00", ci))
                    Case DateToken.LongTime : sb.Append(d.ToString(dfi.LongTimePattern, ci))
                    Case DateToken.DateSeparator : sb.Append(dfi.DateSeparator)
                    Case DateToken.TimeSeparator : sb.Append(dfi.TimeSeparator)
                    Case DateToken.AmPm
                        Dim bAm As Boolean = d.Hour < 12
                        Dim sToken As String = p.Text
                        If sToken.Length = 4 AndAlso sToken.IndexOf("/"c) < 0 Then
                            ' AMPM: the culture's designators.
                            sb.Append(If(bAm, dfi.AMDesignator, dfi.PMDesignator))
                        Else
                            Dim nSlash As Integer = sToken.IndexOf("/"c)
                            sb.Append(If(bAm, sToken.Substring(0, nSlash), sToken.Substring(nSlash + 1)))
                        End If
                End Select
            Next
            Return sb.ToString()
        End Function

        ' String styles: "@" a character or a blank, "&" a character or nothing, "<" lower case,
        ' ">" upper case, "!" fill the placeholders from the left (else from the right).
        Private Function FormatText(ByVal s As String, ByVal Style As String) As String
            Dim sStyle As String = SplitSections(Style)(0)
            If sStyle.IndexOf("<"c) >= 0 Then s = s.ToLower(CultureInfo.CurrentCulture)
            If sStyle.IndexOf(">"c) >= 0 Then s = s.ToUpper(CultureInfo.CurrentCulture)
            Dim bLeftToRight As Boolean = sStyle.IndexOf("!"c) >= 0

            ' Placeholder positions in the style.
            Dim nPlaceholders As Integer = 0
            For Each c As Char In sStyle
                If c = "@"c OrElse c = "&"c Then nPlaceholders += 1
            Next
            If nPlaceholders = 0 Then
                Return StripTextStyle(sStyle) & s
            End If

            ' Characters for each placeholder, in order; the surplus goes to the first (right-to-left)
            ' or the last (left-to-right) placeholder.
            Dim aFill(nPlaceholders - 1) As String
            If bLeftToRight Then
                For k As Integer = 0 To nPlaceholders - 1
                    aFill(k) = If(k < s.Length, s(k).ToString(), Nothing)
                Next
                If s.Length > nPlaceholders Then aFill(nPlaceholders - 1) &= s.Substring(nPlaceholders)
            Else
                Dim nOffset As Integer = nPlaceholders - s.Length
                For k As Integer = 0 To nPlaceholders - 1
                    Dim nChar As Integer = k - nOffset
                    aFill(k) = If(nChar >= 0 AndAlso nChar < s.Length, s(nChar).ToString(), Nothing)
                Next
                If s.Length > nPlaceholders Then aFill(0) = s.Substring(0, s.Length - nPlaceholders + 1)
            End If

            Dim sb As New StringBuilder()
            Dim nIndex As Integer = 0
            Dim i As Integer = 0
            Do While i < sStyle.Length
                Dim c As Char = sStyle(i)
                Select Case c
                    Case "@"c
                        sb.Append(If(aFill(nIndex), " "))
                        nIndex += 1
                    Case "&"c
                        sb.Append(If(aFill(nIndex), ""))
                        nIndex += 1
                    Case "<"c, ">"c, "!"c
                    Case """"c
                        Dim j As Integer = sStyle.IndexOf(""""c, i + 1)
                        If j < 0 Then j = sStyle.Length
                        sb.Append(sStyle, i + 1, j - i - 1)
                        i = j
                    Case "\"c
                        If i + 1 < sStyle.Length Then sb.Append(sStyle(i + 1))
                        i += 1
                    Case Else
                        sb.Append(c)
                End Select
                i += 1
            Loop
            Return sb.ToString()
        End Function

        Private Function StripTextStyle(ByVal sStyle As String) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            Do While i < sStyle.Length
                Dim c As Char = sStyle(i)
                Select Case c
                    Case "<"c, ">"c, "!"c
                    Case """"c
                        Dim j As Integer = sStyle.IndexOf(""""c, i + 1)
                        If j < 0 Then j = sStyle.Length
                        sb.Append(sStyle, i + 1, j - i - 1)
                        i = j
                    Case "\"c
                        If i + 1 < sStyle.Length Then sb.Append(sStyle(i + 1))
                        i += 1
                    Case Else
                        sb.Append(c)
                End Select
                i += 1
            Loop
            Return sb.ToString()
        End Function

    End Module

End Namespace
