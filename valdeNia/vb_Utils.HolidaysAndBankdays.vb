' Decides whether a date is a weekend day or a public holiday for a two-letter country code, and
' uses that test to find bank days. IsHoliday can first reject Saturdays and Sundays. Otherwise it
' computes the date's day offset from the same year's Easter and checks that offset, plus fixed
' month/day rules and weekday-in-range rules, in one country branch. GetBankday calls IsHoliday
' with weekends always included and walks one calendar day at a time forward or backward from a
' start date until it has met the requested number of bank days. Neither function keeps state
' between calls, so they can be called in any order.
Option Compare Text
Option Strict Off
Option Explicit On


Imports System.Math
Imports System
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Attribute

Partial Module vb_Utils


    ''' <summary>
    ''' Returns True when bWeekendsAsWell is set and dDate is a Saturday or Sunday, or when dDate
    ''' matches a rule in the branch for sISOCountry. The ByRef parameters are only read here, never
    ''' assigned. An unrecognised code, or "XX", applies no holiday rules, so for those only the
    ''' weekend test can make the result True.
    ''' </summary>
    Function IsHoliday(ByRef dDate As Date, ByRef sISOCountry As String, ByRef bWeekendsAsWell As Boolean) As Boolean

        Dim iDOW As Short ' 1=mandag, 7=søndag
        Dim bReturnValue As Boolean = False
        Dim iYear As Short

        If bWeekendsAsWell Then
            ' With FirstDayOfWeek.Monday, Weekday numbers Monday as 1 through Sunday as 7, so
            ' values above 5 are exactly Saturday and Sunday. Option Strict Off lets the Integer
            ' result narrow into the Short.
            iDOW = Weekday(dDate, FirstDayOfWeek.Monday)
            If iDOW > 5 Then
                bReturnValue = True
                ' Jumping to CleanUp skips the Easter computation and every country rule, since a
                ' weekend day already counts as a non-bank day.
                GoTo CleanUp
            End If
        End If

        iYear = CShort(Microsoft.VisualBasic.Year(dDate))
        ' The case labels below treat the date returned here as offset 0 (Easter Sunday), so every
        ' movable feast is expressed as a day count from it.
        Dim dEaster As Date = CalculateEasterDay(iYear)
        ' Positive offsets lie after Easter and negative ones before it. For example, a date three
        ' days earlier gives -3 and one 39 days later gives 39. Both dates are in the same year,
        ' so the value stays within a few hundred days and fits in a Short.
        Dim iEasterDiff As Short = CShort(DateDiff(Microsoft.VisualBasic.DateInterval.Day, dEaster, dDate))

        ' UCase makes the country match case-insensitive, and Option Compare Text does the same
        ' for these string Case comparisons. A code with no matching Case leaves the result False.
        Select Case UCase(sISOCountry)
            ' Movable days are matched by Easter offset first; only when no offset matches are the
            ' fixed month/day tests reached. A date matching both would already be True, so this
            ' order never changes the result.
            Case "NO"  ' NOREG
                '------------------------------------------------
                ' Faste helligdager - helger som kan variere fra år til år
                Select Case iEasterDiff
                    Case -3, -2, 0, 1, 39 ' skjærtorsdag, langfredag, 1. påskedag, 2. påskedag, kristi himmelfartsdag
                        bReturnValue = True
                    Case 49, 50 ' 1. pinsedag og 2. pinsedag
                        bReturnValue = True
                    Case Else
                        ' VB's And evaluates both Month and Day. With Boolean operands it gives
                        ' the same result as AndAlso, just without short-circuiting.
                        If Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 1 Then '1. nyttårsdag
                            bReturnValue = True
                        ElseIf Month(dDate) = 5 And Microsoft.VisualBasic.Day(dDate) = 1 Then '1. Arbeidernes dag
                            bReturnValue = True
                        ElseIf Month(dDate) = 5 And Microsoft.VisualBasic.Day(dDate) = 17 Then '2. Grunnlovsdag
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 25 Then '1. Juledag
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 26 Then '2. Juledag
                            bReturnValue = True
                        End If
                End Select
            ' Same structure as the Norwegian branch, with offset 26 added to the Easter set and
            ' the constitution day on the fifth of month 6 instead of the two fixed days in month
            ' 5.
            Case "DK"   ' DANMARK
                ' Faste helligdager - helger som kan variere fra år til år
                Select Case iEasterDiff
                    Case -3, -2, 0, 1, 26 ' skjærtorsdag, langfredag, 1. påskedag, 2. påskedag, 4. Bededag
                        bReturnValue = True
                    Case 39, 49, 50 ' 1. pinsedag og 2. pinsedag og kr.himmelfartsdag
                        bReturnValue = True
                    Case Else
                        If Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 1 Then '1. nyttårsdag
                            bReturnValue = True
                        ElseIf Month(dDate) = 6 And Microsoft.VisualBasic.Day(dDate) = 5 Then '2. Grunnlovsdag
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 25 Then '1. Juledag
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 26 Then '2. Juledag
                            bReturnValue = True
                        End If
                End Select
            Case "GB" 'Kontrollert mot csn.ac.uk 041204
                ' After Easter offsets -2, 0 and 1, the other rules are split by month. Several of
                ' them decide substitute days from the weekday of the original holiday, found by
                ' stepping back a fixed number of days.
                Select Case iEasterDiff
                    Case -2 ' Good friday
                        bReturnValue = True
                    Case 0 ' Easter sunday
                        bReturnValue = True
                    Case 1 ' Easter monday
                        bReturnValue = True
                    Case Else
                        Select Case Month(dDate)
                            Case 1
                                Select Case Microsoft.VisualBasic.Day(dDate)
                                    Case 1 ' New Year's Day
                                        bReturnValue = True
                                    Case 2  ' New Year´s Day (substituted)
                                        ' Day after New Year's if it falls on Saturday on Sunday
                                        ' Moved to the next Monday
                                        If Weekday(DateTime.FromOADate(dDate.ToOADate - 1), FirstDayOfWeek.Monday) > 5 Then
                                            bReturnValue = True
                                        End If
                                    Case 3 ' New Year's substituted)
                                        ' if it falls on a Sunday
                                        'Moved to Monday the 3rd, unless the 2nd falls on Saturday
                                        If Weekday(DateTime.FromOADate(dDate.ToOADate - 2), FirstDayOfWeek.Monday) = 6 Then
                                            bReturnValue = True
                                        End If
                                End Select
                            Case 5
                                ' May Day
                                ' First Monday in May
                                If Microsoft.VisualBasic.Day(dDate) < 8 Then
                                    If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                        bReturnValue = True
                                    End If
                                ElseIf Microsoft.VisualBasic.Day(dDate) > 24 Then
                                    If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                        bReturnValue = True
                                    End If
                                End If
                            Case 8
                                ' Summer Bank holiday
                                ' Last Monday in August
                                If Microsoft.VisualBasic.Day(dDate) > 24 Then
                                    If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                        bReturnValue = True
                                    End If
                                End If
                            Case 12
                                Select Case Microsoft.VisualBasic.Day(dDate)
                                    Case 25 ' Christmas Day
                                        bReturnValue = True
                                    Case 26 ' Boxing Day
                                        bReturnValue = True
                                    Case 27  ' Christmas (substituted)
                                        ' Moved to next Monday or Tuesday if 25 falls at weekend
                                        ' Moved from Christmas day if it falls on a Saturday.
                                        If Weekday(DateTime.FromOADate(dDate.ToOADate - 2), FirstDayOfWeek.Monday) > 4 Then
                                            bReturnValue = True
                                        End If
                                    Case 28  ' Boxing Day (substituted)
                                        ' Moved to next Monday or Tuesday if 26 falls at weekend
                                        ' Moved from Boxing Day if 26 falls on Saturday or Sunday.
                                        If Weekday(DateTime.FromOADate(dDate.ToOADate - 3), FirstDayOfWeek.Monday) = 5 Or Weekday(DateTime.FromOADate(dDate.ToOADate - 3), FirstDayOfWeek.Monday) = 6 Then
                                            bReturnValue = True
                                        End If
                                End Select
                        End Select
                End Select

            Case "US" ' USA
                ' Only Easter Sunday is Easter-linked here. Every other offset falls through to
                ' the fixed dates, and then to the weekday-in-range rules when no fixed date
                ' matched.
                Select Case iEasterDiff
                    Case 0
                        ' Easter Sunday - no bankday in USA
                        bReturnValue = True
                        ' Leaves at once, so no other US rule is checked for that date.
                        GoTo CleanUp
                End Select

                If Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 1 Then '1. nyttårsdag
                    bReturnValue = True
                ElseIf Month(dDate) = 7 And Microsoft.VisualBasic.Day(dDate) = 4 Then
                    bReturnValue = True
                ElseIf Month(dDate) = 11 And Microsoft.VisualBasic.Day(dDate) = 11 Then
                    bReturnValue = True
                ElseIf Month(dDate) = 11 And Microsoft.VisualBasic.Day(dDate) = 12 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                    bReturnValue = True
                ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 25 Then  ' X-mas
                    bReturnValue = True
                Else
                    Select Case Month(dDate)
                        Case 1 ' Martin Luther King day - Third Monday in January
                            ' Days 15 to 21 are the month's third seven-day block, which holds
                            ' exactly one of each weekday. A Monday there is therefore the third
                            ' Monday.
                            If Microsoft.VisualBasic.Day(dDate) > 14 And Microsoft.VisualBasic.Day(dDate) < 22 Then
                                If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                    bReturnValue = True
                                End If
                            End If
                        Case 2 'President day - Third Monday in February
                            ' The same third-Monday window as month 1. Month 2 always has at least
                            ' 21 days, so the window always exists.
                            If Microsoft.VisualBasic.Day(dDate) > 14 And Microsoft.VisualBasic.Day(dDate) < 22 Then
                                If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                    bReturnValue = True
                                End If
                            End If
                        Case 5 ' Memorial Day - Last Monday in May
                            If Microsoft.VisualBasic.Day(dDate) > 24 Then
                                If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                    bReturnValue = True
                                End If
                            End If
                        Case 9 ' Labor Day - First Monday in September
                            If Microsoft.VisualBasic.Day(dDate) < 8 Then
                                If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                    bReturnValue = True
                                End If
                            End If
                        Case 10
                            ' Days 8 to 14 are the second seven-day block, so this matches exactly
                            ' the second Monday of month 10.
                            If Microsoft.VisualBasic.Day(dDate) > 7 And Microsoft.VisualBasic.Day(dDate) < 15 Then
                                If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                    bReturnValue = True
                                End If
                            End If
                        Case 11 ' Thanks giving
                            ' Weekday 4 is Thursday in the Monday-first numbering, and days 22 to
                            ' 28 hold exactly the fourth Thursday of the month.
                            If Microsoft.VisualBasic.Day(dDate) > 21 And Microsoft.VisualBasic.Day(dDate) < 29 Then
                                If Weekday(dDate, FirstDayOfWeek.Monday) = 4 Then
                                    bReturnValue = True
                                End If
                            End If

                    End Select


                End If
            Case "CA" ' kontrollert mot www.qp.gov.bc.ca/info/holidays.htm 021203
                ' Easter offsets -2, 0 and 1 come first, then fixed days. The Monday-in-range
                ' rules are reached only when no fixed day matched.
                Select Case iEasterDiff
                    Case 0
                        ' Easter Sunday
                        bReturnValue = True
                    Case -2 'Good Friday
                        bReturnValue = True
                    Case 1 'Easter Monday
                        bReturnValue = True
                    Case Else
                        If Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 1 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 7 And Microsoft.VisualBasic.Day(dDate) = 1 Then ' Birthday of Canada
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Microsoft.VisualBasic.Day(dDate) = 11 Then ' Remembrance day
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 25 Then ' X-mas
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 26 Then '2. Juledag
                            bReturnValue = True
                        Else
                            Select Case Month(dDate)
                                Case 9 ' Labor Day - First Monday in September
                                    If Microsoft.VisualBasic.Day(dDate) < 8 Then
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            bReturnValue = True
                                        End If
                                    End If
                                Case 5   ' Victoria Day - Monday from 18 to 24 May
                                    ' Days 18 to 24 span seven days, so exactly one Monday in
                                    ' month 5 matches each year.
                                    If Microsoft.VisualBasic.Day(dDate) > 17 And Microsoft.VisualBasic.Day(dDate) < 25 Then
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            bReturnValue = True
                                        End If
                                    End If
                                Case 10 ' Thanksgiving - Second Monday in October
                                    If Microsoft.VisualBasic.Day(dDate) > 7 And Microsoft.VisualBasic.Day(dDate) < 15 Then
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            bReturnValue = True
                                        End If
                                    End If
                            End Select
                        End If
                End Select
            Case "FI" ' kontrollert mot finlex.fi/www.hs.fi 28.mai 2003
                ' Three Easter offsets plus four fixed days. This branch has no weekday-based or
                ' substitution rule.
                Select Case iEasterDiff
                    Case -2
                        ' Good Friday (-2), Easter Sunday (0), Easter Monday (1)
                        bReturnValue = True
                    Case 0
                        ' Good Friday (-2), Easter Sunday (0), Easter Monday (1)
                        bReturnValue = True
                    Case 1
                        ' Good Friday (-2), Easter Sunday (0), Easter Monday (1)
                        bReturnValue = True
                    Case Else
                        If Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 1 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 5 And Microsoft.VisualBasic.Day(dDate) = 1 Then ' Labour day
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 25 Then '1. Juledag
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 26 Then '2. Juledag
                            bReturnValue = True
                        End If
                End Select
            Case "DE" ' kontrollert mot www.auswaertiges-amt.de 031110
                ' Adds offsets 39 and 50 to the usual three Easter offsets, but not 49, and has
                ' one extra fixed day in month 10.
                Select Case iEasterDiff
                    Case -2
                        ' Good Friday (-2), Easter Sunday (0), Easter Monday (1)
                        bReturnValue = True
                    Case 0
                        ' Good Friday (-2), Easter Sunday (0), Easter Monday (1)
                        bReturnValue = True
                    Case 1
                        ' Good Friday (-2), Easter Sunday (0), Easter Monday (1)
                        bReturnValue = True
                    Case 39, 50 ' Christi Himmelfahrt (39), Pfingstmontag (50)
                        bReturnValue = True
                    Case Else
                        If Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 1 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 5 And Microsoft.VisualBasic.Day(dDate) = 1 Then ' Labour day
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Microsoft.VisualBasic.Day(dDate) = 3 Then 'Tag der Deutschen Einheit
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 25 Then '1. Juledag
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 26 Then '2. Juledag
                            bReturnValue = True
                        End If
                End Select
            Case "SG"
                ' Only Good Friday is Easter-linked. Everything else is one ElseIf chain where the
                ' first matching test wins, and the year-specific tables come before the yearly
                ' fixed days.
                Select Case iEasterDiff
                    Case -2 ' Good Friday
                        bReturnValue = True
                    Case Else

                        'Chinese New Year

                        If Month(dDate) = 1 And (Microsoft.VisualBasic.Day(dDate) = 23 Or Microsoft.VisualBasic.Day(dDate) = 24) And Microsoft.VisualBasic.Year(dDate) = 2012 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Microsoft.VisualBasic.Day(dDate) = 10 Or Microsoft.VisualBasic.Day(dDate) = 11) And Microsoft.VisualBasic.Year(dDate) = 2013 Then ' New Year
                            bReturnValue = True
                        ElseIf (Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 31 Or Month(dDate) = 2 And Microsoft.VisualBasic.Day(dDate) = 1) And Microsoft.VisualBasic.Year(dDate) = 2014 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Microsoft.VisualBasic.Day(dDate) = 19 Or Microsoft.VisualBasic.Day(dDate) = 20) And Microsoft.VisualBasic.Year(dDate) = 2015 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Microsoft.VisualBasic.Day(dDate) = 9 Or Microsoft.VisualBasic.Day(dDate) = 10) And Microsoft.VisualBasic.Year(dDate) = 2016 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And (Microsoft.VisualBasic.Day(dDate) = 28 Or Microsoft.VisualBasic.Day(dDate) = 29) And Microsoft.VisualBasic.Year(dDate) = 2017 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Microsoft.VisualBasic.Day(dDate) = 16 Or Microsoft.VisualBasic.Day(dDate) = 17) And Microsoft.VisualBasic.Year(dDate) = 2018 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Microsoft.VisualBasic.Day(dDate) = 5 Or Microsoft.VisualBasic.Day(dDate) = 6) And Microsoft.VisualBasic.Year(dDate) = 2019 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And (Microsoft.VisualBasic.Day(dDate) = 25 Or Microsoft.VisualBasic.Day(dDate) = 26) And Microsoft.VisualBasic.Year(dDate) = 2020 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Microsoft.VisualBasic.Day(dDate) = 12 Or Microsoft.VisualBasic.Day(dDate) = 13) And Microsoft.VisualBasic.Year(dDate) = 2021 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Microsoft.VisualBasic.Day(dDate) = 1 Or Microsoft.VisualBasic.Day(dDate) = 2) And Microsoft.VisualBasic.Year(dDate) = 2022 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And (Microsoft.VisualBasic.Day(dDate) = 22 Or Microsoft.VisualBasic.Day(dDate) = 23) And Microsoft.VisualBasic.Year(dDate) = 2023 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Microsoft.VisualBasic.Day(dDate) = 10 Or Microsoft.VisualBasic.Day(dDate) = 11) And Microsoft.VisualBasic.Year(dDate) = 2024 Then ' New Year
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And (Microsoft.VisualBasic.Day(dDate) = 29 Or Microsoft.VisualBasic.Day(dDate) = 30) And Microsoft.VisualBasic.Year(dDate) = 2025 Then ' New Year
                            bReturnValue = True

                        ElseIf Month(dDate) = 10 And Microsoft.VisualBasic.Day(dDate) = 26 And Microsoft.VisualBasic.Year(dDate) = 2011 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Microsoft.VisualBasic.Day(dDate) = 13 And Microsoft.VisualBasic.Year(dDate) = 2012 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Microsoft.VisualBasic.Day(dDate) = 3 And Microsoft.VisualBasic.Year(dDate) = 2013 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Microsoft.VisualBasic.Day(dDate) = 23 And Microsoft.VisualBasic.Year(dDate) = 2014 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Microsoft.VisualBasic.Day(dDate) = 11 And Microsoft.VisualBasic.Year(dDate) = 2015 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Microsoft.VisualBasic.Day(dDate) = 30 And Microsoft.VisualBasic.Year(dDate) = 2016 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Microsoft.VisualBasic.Day(dDate) = 19 And Microsoft.VisualBasic.Year(dDate) = 2017 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Microsoft.VisualBasic.Day(dDate) = 7 And Microsoft.VisualBasic.Year(dDate) = 2018 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Microsoft.VisualBasic.Day(dDate) = 27 And Microsoft.VisualBasic.Year(dDate) = 2019 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Microsoft.VisualBasic.Day(dDate) = 14 And Microsoft.VisualBasic.Year(dDate) = 2020 Then
                            bReturnValue = True

                            'New Year's Day
                        ElseIf Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 1 Then
                            bReturnValue = True
                            'New Year's Day (Substitution Day)
                        ElseIf Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 2 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                            bReturnValue = True
                            'Labour Day
                        ElseIf Month(dDate) = 5 And Microsoft.VisualBasic.Day(dDate) = 1 Then
                            bReturnValue = True
                            'Labour Day (Substitution Day)
                        ElseIf Month(dDate) = 5 And Microsoft.VisualBasic.Day(dDate) = 2 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                            bReturnValue = True
                            'Singapore National Day
                        ElseIf Month(dDate) = 8 And Microsoft.VisualBasic.Day(dDate) = 9 Then
                            bReturnValue = True
                            'Singapore National Day (Substitution Day)
                        ElseIf Month(dDate) = 8 And Microsoft.VisualBasic.Day(dDate) = 10 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                            bReturnValue = True
                            'Christmas Day
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 25 Then
                            bReturnValue = True
                            'Christmas Day (Substitution Day)
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 26 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 27 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                            bReturnValue = True

                        End If

                End Select
            Case "AU"
                ' Offsets -2, 0 and 1 plus fixed days. Unlike GB and SG, this branch has no
                ' substitution or weekday-in-range rules.
                Select Case iEasterDiff
                    Case 0
                        ' Easter Sunday
                        bReturnValue = True
                    Case -2, 1
                        bReturnValue = True
                    Case Else
                        'New Year's Day
                        If Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 1 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 6 Then
                            bReturnValue = True
                            'Australia Day	Jan 26
                        ElseIf Month(dDate) = 1 And Microsoft.VisualBasic.Day(dDate) = 26 Then
                            bReturnValue = True
                            'ANZAC Day	Apr 25
                        ElseIf Month(dDate) = 4 And Microsoft.VisualBasic.Day(dDate) = 25 Then
                            bReturnValue = True
                            'Christmas Day	Dec 25
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 25 Then
                            bReturnValue = True
                            'Boxing Day	Dec 26
                        ElseIf Month(dDate) = 12 And Microsoft.VisualBasic.Day(dDate) = 26 Then
                            bReturnValue = True

                        End If
                End Select
            ' Matches but sets nothing, so it behaves like an unknown code and only the weekend
            ' test can return True.
            Case "XX"
        End Select

' Both the weekend shortcut and the US Easter-Sunday shortcut jump here. This single assignment to
' the function name is where every path delivers its result.
CleanUp:
        IsHoliday = bReturnValue

    End Function

    ''' <summary>
    ''' dDate is ByVal, and the ByRef arguments are only read. With iDaysDifference 0 it returns
    ''' dDate if that is a bank day, or else the first later bank day. Otherwise it steps away from
    ''' dDate one calendar day at a time, counts the days IsHoliday reports as bank days, and
    ''' returns the day on which that count reaches the absolute value of iDaysDifference. In that
    ''' mode dDate itself is never counted.
    ''' </summary>
    Public Function GetBankday(ByVal dDate As Date, ByRef sISOCountry As String, ByRef iDaysDifference As Short) As Date
        Dim bFound As Boolean
        Dim lCounter As Short
        Dim lCounter2 As Short

        bFound = False
        lCounter = 0
        lCounter2 = 0
        If iDaysDifference = 0 Then
            ' Check for bankday if the DueDate is a holiday
            ' Find the first following bankday
            lCounter2 = -1
            Do
                lCounter2 = lCounter2 + 1
                ' Adding whole numbers to the OLE Automation date value moves the date by whole
                ' days and keeps any time of day.
                If Not IsHoliday(DateTime.FromOADate(dDate.ToOADate + lCounter2), sISOCountry, True) Then
                    GetBankday = DateTime.FromOADate(dDate.ToOADate + lCounter2)
                    Exit Do
                End If
            Loop
        Else
            ' Check to see if enough bankdays in plus
            Do While Not bFound
                ' lCounter2 is the calendar distance from dDate and lCounter is the number of bank
                ' days met so far. The loop ends only when one of the equality checks below
                ' assigns the result.
                lCounter2 = lCounter2 + 1
                If iDaysDifference < 0 Then
                    ' A negative request walks backwards in time, testing the day lCounter2 days
                    ' before dDate.
                    If Not IsHoliday(DateTime.FromOADate(dDate.ToOADate - lCounter2), sISOCountry, True) Then
                        lCounter = lCounter + 1
                    End If
                    ' Multiplying by -1 turns the negative request into a positive count. For
                    ' example, with dDate a Monday, -1 and no holidays: Sunday (distance 1) and
                    ' Saturday (2) are skipped, and Friday (3) raises lCounter to 1, so Friday is
                    ' returned.
                    If lCounter = (iDaysDifference * -1) Then
                        GetBankday = DateTime.FromOADate(dDate.ToOADate - lCounter2)
                        bFound = True
                    End If
                Else
                    If Not IsHoliday(DateTime.FromOADate(dDate.ToOADate + lCounter2), sISOCountry, True) Then
                        lCounter = lCounter + 1
                    End If
                    ' For example, with dDate a Friday, 2 and no holidays: Saturday (1) and Sunday
                    ' (2) add nothing, Monday (3) makes lCounter 1, and Tuesday (4) makes it 2 and
                    ' is returned. lCounter starts at 0 and reaches the target only on a pass that
                    ' incremented it, so the returned day is always a bank day.
                    If lCounter = (iDaysDifference) Then
                        GetBankday = DateTime.FromOADate(dDate.ToOADate + lCounter2)
                        bFound = True
                    End If
                End If
            Loop
        End If

    End Function

End Module
