' Decides whether a date is a non-working day for a country, and moves a date forward or backward
' by a number of bank days. IsHoliday can first treat Saturday and Sunday as closed. It then
' measures the date's offset in days from the Easter date that CalculateEasterDay gives for that
' year. For each supported two-letter code it matches either that offset or fixed and
' weekday-based calendar days. GetBankday calls IsHoliday with weekends included, stepping one
' calendar day at a time until enough open days are counted; Option Strict Off lets Integer and
' Long results narrow silently into the Short locals.
Option Strict Off
Option Explicit On

Partial Module vb_Utils

    ''' <summary>
    ''' VB's Day, here by name: the program's project import of System.Windows.Forms makes a plain
    ''' Day its enum Day.
    ''' </summary>
    Public Function Day(ByVal DateValue As Date) As Integer
        ' Qualifying with DateAndTime makes the call reach the Visual Basic runtime Day; an
        ' unqualified Day here would resolve to this same function and recurse without end.
        Return DateAndTime.Day(DateValue)
    End Function

    ''' <summary>
    ''' Returns True when dDate is closed for sISOCountry, which is compared case-insensitively
    ''' through UCase. bWeekendsAsWell decides whether Saturdays and Sundays count as closed before
    ''' any country rule is tried. Codes that match no country branch, including XX, return False
    ''' for every weekday, so the result then depends on the weekend flag alone.
    ''' </summary>
    Public Function IsHoliday(ByRef dDate As Date, ByRef sISOCountry As String, ByRef bWeekendsAsWell As Boolean) As Boolean
        Dim iWeekDay As Short
        Dim iYear As Short
        Dim dEaster As Date
        Dim iDaysDifference As Short
        Dim bReturnValue As Boolean

        bReturnValue = False
        If bWeekendsAsWell Then
            ' With Monday as the first day, Weekday gives 1 for Monday through 7 for Sunday, so
            ' values above 5 are Saturday and Sunday, and those return at once without consulting
            ' any country table.
            iWeekDay = Weekday(dDate, FirstDayOfWeek.Monday)
            ' Saturday & Sunday
            If iWeekDay > 5 Then
                bReturnValue = True
                Return bReturnValue
            End If
        End If

        ' Easter is the base for many holidays for some countries

        iYear = Year(dDate)
        ' Year is narrowed into Short and handed to CalculateEasterDay; the date it returns
        ' anchors every offset below, and the Case labels treat it as Easter Sunday.
        dEaster = CalculateEasterDay(iYear)
        ' Negative before Easter, zero on it and positive after, e.g. -2 for the Friday two days
        ' earlier and 50 for the Monday seven weeks and one day later. Because every movable feast
        ' is keyed on this one number, each country's Case labels are offsets rather than dates.
        iDaysDifference = DateDiff(DateInterval.Day, dEaster, dDate, FirstDayOfWeek.System, FirstWeekOfYear.System)

        ' Select country
        Select Case UCase(sISOCountry)

            'Norway
            Case "NO"
                ' Movable days are matched first, and only when the offset matches none of them
                ' does Case Else test fixed month and day pairs.
                Select Case iDaysDifference
                    Case -3 ' Maundy Thursday
                        ' Not really a bank holiday, but we don't want to make
                        ' payments on this day, as the SWIFT system is not
                        ' available Good Friday. Hence: BankHoliday
                        bReturnValue = True
                    Case -2 ' Good Friday
                        bReturnValue = True
                    Case 0 'Easter Sunday
                        bReturnValue = True
                    Case 1 'Easter Monday
                        bReturnValue = True
                    Case 39 ' Ascension Day
                        bReturnValue = True
                    Case 49 ' Whitsunday
                        bReturnValue = True
                    Case 50 ' Whit Monday
                        bReturnValue = True
                    Case Else
                        ' Rest of the year;
                        If Month(dDate) = 1 And Day(dDate) = 1 Then  ' New Years Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 5 And Day(dDate) = 1 Then  ' May 1
                            bReturnValue = True
                        ElseIf Month(dDate) = 5 And Day(dDate) = 17 Then  ' May 17 
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 25 Then  '  /'default' first christmas/
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 26 Then  '  /default second christmas/
                            bReturnValue = True
                        End If
                End Select

                'Denmark (Not Sweden, Norway, Finland)
            Case "DK"
                ' Denmark shares Norway's Easter offsets, adds offset 26, and has its own fixed
                ' days in Case Else.
                Select Case iDaysDifference
                    Case -3 ' Maundy Thursday
                        ' Not really a bank holiday, but we don't want to make
                        ' payments on this day, as the SWIFT system is not
                        ' available Good Friday. Hence: BankHoliday
                        bReturnValue = True
                    Case -2 ' Good Friday
                        bReturnValue = True
                    Case 0 'Easter Sunday
                        bReturnValue = True
                    Case 1 'Easter Monday
                        bReturnValue = True
                    ' 26 days after Easter Sunday is always a Friday (three weeks plus five days),
                    ' and only the DK table closes it.
                    Case 26
                        bReturnValue = True
                    Case 39 ' Ascension Day
                        bReturnValue = True
                    Case 49 ' Whitsunday
                        bReturnValue = True
                    Case 50 ' Whit Monday
                        bReturnValue = True
                    Case Else
                        ' Rest of the year;
                        If Month(dDate) = 1 And Day(dDate) = 1 Then  ' New Years Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 6 And Day(dDate) = 5 Then  ' Constitution Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 25 Then  '  /'default' first christmas/
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 26 Then  '  /default second christmas/
                            bReturnValue = True
                        End If
                End Select

                ' UK
                ' =====
            Case "GB"
                ' Only the three Easter offsets move with Easter here; every other closed day
                ' comes from month, day and weekday, including replacement weekdays when a fixed
                ' day lands on a weekend.
                Select Case iDaysDifference
                    Case Is = -2 ' Good Friday
                        bReturnValue = True
                    Case Is = 0 ' Easter Sunday
                        bReturnValue = True
                    Case Is = 1 ' Easter Monday
                        bReturnValue = True
                    Case Else
                        ' Rest of the year;
                        ' Note that one date can give more than one holiday !!!!!!!
                        Select Case Month(dDate)
                            Case 1
                                Select Case Day(dDate)
                                    Case 1
                                        bReturnValue = True
                                    Case 2
                                        ' Subtracting one OLE day gives 1 January; if that was
                                        ' Saturday or Sunday, 2 January is closed, e.g. 1 January
                                        ' on a Sunday (7) makes Monday 2 January the replacement
                                        ' day.
                                        If Weekday(Date.FromOADate(dDate.ToOADate - 1), FirstDayOfWeek.Monday) > 5 Then
                                            bReturnValue = True
                                        End If
                                    Case 3
                                        ' 3 January is closed only when 1 January was a Saturday
                                        ' (6), which makes 3 January the Monday that stands in for
                                        ' it.
                                        If Weekday(Date.FromOADate(dDate.ToOADate - 2), FirstDayOfWeek.Monday) = 6 Then
                                            bReturnValue = True
                                        End If
                                End Select

                            Case 5
                                ' Days 1 to 7 hold exactly one Monday, the first Monday in May;
                                ' because May has 31 days, days 25 to 31 also hold exactly one
                                ' Monday, the last one.
                                If Day(dDate) < 8 Then
                                    If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                        ' May first Monday         
                                        bReturnValue = True
                                    End If
                                ElseIf Day(dDate) > 24 Then
                                    If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                        'Last Monday in May  
                                        bReturnValue = True
                                    End If
                                End If
                            Case 8
                                ' August also has 31 days, so the single Monday in days 25 to 31
                                ' is the month's last Monday.
                                If Day(dDate) > 24 Then
                                    If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                        ' Last Monday in August             
                                        bReturnValue = True
                                    End If
                                End If
                            Case 12
                                Select Case Day(dDate)
                                    Case 25
                                        bReturnValue = True
                                    Case 26
                                        bReturnValue = True
                                    Case 27
                                        'Saturday on or after the 26th
                                        If Weekday(Date.FromOADate(dDate.ToOADate - 2), FirstDayOfWeek.Monday) > 4 Then
                                            bReturnValue = True
                                        End If
                                    Case 28
                                        ' Looks back three days to 25 December. Friday (5) makes
                                        ' the 28th a Monday and Saturday (6) makes it a Tuesday,
                                        ' giving the second replacement day when the 25th and 26th
                                        ' both miss working days.
                                        If Weekday(Date.FromOADate(dDate.ToOADate - 3), FirstDayOfWeek.Monday) = 5 Or Weekday(Date.FromOADate(dDate.ToOADate - 3), FirstDayOfWeek.Monday) = 6 Then
                                            bReturnValue = True
                                        End If
                                End Select
                        End Select
                End Select

                'US
            Case "US"
                ' Easter Sunday is the only movable day here; the fixed dates are tested first, so
                ' the inner Select on month runs only when none of them matched.
                Select Case iDaysDifference
                    Case 0
                        bReturnValue = True ' Easter Sunday
                    Case Else
                        If Month(dDate) = 1 And Day(dDate) = 1 Then ' New Years Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 7 And Day(dDate) = 4 Then ' Independence day
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Day(dDate) = 11 Then ' Veterans Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Day(dDate) = 12 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then ' Veterans Day, day after
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 25 Then ' Xmas
                            bReturnValue = True
                        Else
                            ' Rest of the year;
                            Select Case Month(dDate)
                                Case 1
                                    ' Martin Luther King Day - third Monday in January
                                    If Day(dDate) > 14 And Day(dDate) < 22 Then
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            bReturnValue = True
                                        End If
                                    End If
                                Case 2
                                    ' Presidents Day - third monday in February
                                    If Day(dDate) > 14 And Day(dDate) < 22 Then
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            bReturnValue = True
                                        End If
                                    End If
                                Case 5
                                    ' Memorial Day - last Monday in May
                                    If Day(dDate) > 24 Then
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            bReturnValue = True
                                        End If
                                    End If
                                Case 9
                                    ' Labor Day - first Monday in September
                                    If Day(dDate) < 8 Then
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            bReturnValue = True
                                        End If
                                    End If
                                Case 10
                                    ' Columbus Day, 2nd Monday in October; 
                                    If Day(dDate) > 7 And Day(dDate) < 15 Then
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            bReturnValue = True
                                        End If
                                    End If
                                Case 11
                                    ' Thanksgiving - fourth Thursday in November 
                                    If Day(dDate) > 21 And Day(dDate) < 29 Then
                                        ' Weekday 4 with Monday as day 1 is Thursday, and days 22
                                        ' to 28 hold exactly the fourth one; e.g. a month starting
                                        ' on a Thursday has Thursdays on the 1st, 8th, 15th and
                                        ' 22nd.
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 4 Then
                                            bReturnValue = True
                                        End If
                                    End If
                            End Select
                        End If
                End Select

                'Canada
            Case "CA"
                ' Canada uses the same three Easter offsets as GB, but here no replacement day is
                ' given when a fixed date falls on a weekend.
                Select Case iDaysDifference
                    Case -2 ' Good Friday
                        bReturnValue = True
                    Case 0 ' Easter Sunday
                        bReturnValue = True
                    Case 1 ' Easter Monday
                        bReturnValue = True
                    Case Else
                        If Month(dDate) = 1 And Day(dDate) = 1 Then ' New Years Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 7 And Day(dDate) = 1 Then ' Canada Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Day(dDate) = 11 Then ' Remembrance Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 25 Then ' Xmas
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 26 Then ' Boxing day
                            bReturnValue = True
                        Else
                            ' Rest of the year;
                            Select Case Month(dDate)
                                ' 1st Monday in September - Labor Day
                                Case 9
                                    If Day(dDate) < 8 Then
                                        ' Labor Day
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            bReturnValue = True
                                        End If
                                    End If
                                Case 5
                                    ' Days 18 to 24 hold exactly one Monday, the Monday on or
                                    ' before 24 May; e.g. if the 24th is a Sunday, Monday the 18th
                                    ' is picked.
                                    If Day(dDate) > 17 And Day(dDate) < 25 Then
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            ' Victoria day - the Monday on or preceding May 24; 
                                            bReturnValue = True
                                        End If
                                    End If
                                ' 2nd Monday in October - Thanksgiving
                                Case 10
                                    If Day(dDate) > 7 And Day(dDate) < 15 Then
                                        If Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                                            ' Thanksgiving
                                            bReturnValue = True
                                        End If
                                    End If
                            End Select
                        End If
                End Select

                'Finland
            Case "FI"
                ' Finland has no offsets beyond Good Friday, Easter Sunday and Easter Monday, so
                ' these and four fixed dates are its only closed weekdays.
                Select Case iDaysDifference
                    Case -2 ' Good Friday
                        bReturnValue = True
                    Case 0 'Easter Sunday
                        bReturnValue = True
                    Case 1 'Easter Monday
                        bReturnValue = True
                    Case Else
                        ' Rest of the year;
                        If Month(dDate) = 1 And Day(dDate) = 1 Then ' New Years Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 5 And Day(dDate) = 1 Then ' May 1
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 25 Then  '  /'default' first christmas/
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 26 Then  '  /default second christmas/
                            bReturnValue = True
                        End If
                End Select

                'Germany
            Case "DE"
                ' Offset 49 is left out here; it always falls on a Sunday, so it is closed only
                ' through the weekend rule.
                Select Case iDaysDifference
                    Case -2 ' Good Friday
                        bReturnValue = True
                    Case 0 'Easter Sunday
                        bReturnValue = True
                    Case 1 'Easter Monday
                        bReturnValue = True
                    Case 39 ' Ascension Day
                        bReturnValue = True
                    Case 50 ' Whit Monday
                        bReturnValue = True
                    Case Else
                        ' Rest of the year;
                        If Month(dDate) = 1 And Day(dDate) = 1 Then  ' New Years Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 5 And Day(dDate) = 1 Then  ' May 1
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Day(dDate) = 3 Then  ' German Unity Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 25 Then  '  /'default' first christmas/
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 26 Then  '  /default second christmas/
                            bReturnValue = True
                        End If
                End Select

                'Singapore
            Case "SG"
                ' Besides Good Friday, Singapore combines branches bound to a single year with
                ' fixed yearly dates whose following Monday is also closed when the holiday falls
                ' on a Sunday. A date in a year not listed matches none of the year-bound
                ' branches.
                Select Case iDaysDifference
                    Case -2 ' Good Friday
                        bReturnValue = True
                    Case Else
                        'Have many more, but will stop with CNY Eve and 1. day of CNY
                        'added Chinese New Year Eve; Added 1. day of Chinese New Year (Special Holiday by Govt., see press-release by MAS 28 dec 2011)
                        'Updated from CNY2013 to at least 2023
                        If Month(dDate) = 1 And (Day(dDate) = 23 Or Day(dDate) = 24) And Year(dDate) = 2012 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Day(dDate) = 10 Or Day(dDate) = 11) And Year(dDate) = 2013 Then
                            bReturnValue = True
                        ElseIf (Month(dDate) = 1 And Day(dDate) = 31 Or Month(dDate) = 2 And Day(dDate) = 1) And Year(dDate) = 2014 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Day(dDate) = 19 Or Day(dDate) = 20) And Year(dDate) = 2015 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Day(dDate) = 9 Or Day(dDate) = 10) And Year(dDate) = 2016 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And (Day(dDate) = 28 Or Day(dDate) = 29) And Year(dDate) = 2017 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Day(dDate) = 16 Or Day(dDate) = 17) And Year(dDate) = 2018 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Day(dDate) = 5 Or Day(dDate) = 6) And Year(dDate) = 2019 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And (Day(dDate) = 25 Or Day(dDate) = 26) And Year(dDate) = 2020 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Day(dDate) = 12 Or Day(dDate) = 13) And Year(dDate) = 2021 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Day(dDate) = 1 Or Day(dDate) = 2) And Year(dDate) = 2022 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And (Day(dDate) = 22 Or Day(dDate) = 23) And Year(dDate) = 2023 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 2 And (Day(dDate) = 10 Or Day(dDate) = 11) And Year(dDate) = 2024 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And (Day(dDate) = 29 Or Day(dDate) = 30) And Year(dDate) = 2025 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Day(dDate) = 26 And Year(dDate) = 2011 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Day(dDate) = 13 And Year(dDate) = 2012 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Day(dDate) = 3 And Year(dDate) = 2013 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Day(dDate) = 23 And Year(dDate) = 2014 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Day(dDate) = 11 And Year(dDate) = 2015 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Day(dDate) = 30 And Year(dDate) = 2016 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Day(dDate) = 19 And Year(dDate) = 2017 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Day(dDate) = 7 And Year(dDate) = 2018 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 10 And Day(dDate) = 27 And Year(dDate) = 2019 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 11 And Day(dDate) = 14 And Year(dDate) = 2020 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And Day(dDate) = 1 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And Day(dDate) = 2 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 5 And Day(dDate) = 1 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 5 And Day(dDate) = 2 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                            bReturnValue = True
                            ' National day
                        ElseIf Month(dDate) = 8 And Day(dDate) = 9 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 8 And Day(dDate) = 10 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                            bReturnValue = True
                            'Christmas Day
                        ElseIf Month(dDate) = 12 And Day(dDate) = 25 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 26 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 27 And Weekday(dDate, FirstDayOfWeek.Monday) = 1 Then
                            bReturnValue = True
                        End If
                End Select

                'Australia
            Case "AU"
                ' Good Friday (-2) and Easter Monday (1) share one Case, and 6 January is closed
                ' in every year, not only the one named in the comment.
                Select Case iDaysDifference
                    Case 0 'Easter Sunday
                        bReturnValue = True
                    Case -2, 1
                        bReturnValue = True
                    Case Else
                        ' Rest of the year;
                        If Month(dDate) = 1 And Day(dDate) = 1 Then  ' New Years Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And Day(dDate) = 6 Then  ' Bank holiday; 2012=Friday 6 January
                            bReturnValue = True
                        ElseIf Month(dDate) = 1 And Day(dDate) = 26 Then  ' Australia day
                            bReturnValue = True
                        ElseIf Month(dDate) = 4 And Day(dDate) = 25 Then  '  ANZAC Day
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 25 Then  '  /'default' first christmas/
                            bReturnValue = True
                        ElseIf Month(dDate) = 12 And Day(dDate) = 26 Then  '  /default second christmas/
                            bReturnValue = True
                        End If
                End Select

                'XX - used if no country code is found
            Case "XX"


                ' No other countries than Australia, Canada, Denmark, Finland, Germany,
                ' Norway, Singapore, UK and US
            Case Else

        End Select

        ' Country rules only ever set the flag to True, so False means no weekend test and no
        ' branch matched.
        Return bReturnValue

    End Function
    ''' <summary>
    ''' Moves from dDate by iDaysDifference bank days, where a bank day is any day IsHoliday rejects
    ''' as neither weekend nor holiday for sISOCountry. The start date is never counted when
    ''' iDaysDifference is nonzero. With zero, the start date itself is returned if open, otherwise
    ''' the next open day. The result is assigned to the function name, and the time of day carries
    ''' over because whole days are added to the OLE date.
    ''' </summary>
    Public Function GetBankday(ByVal dDate As Date, ByRef sISOCountry As String, ByRef iDaysDifference As Short) As Date
        Dim dTempDate As Date
        Dim bOKDate As Boolean
        Dim iCounter, iReturnCounter As Short

        bOKDate = False
        iReturnCounter = 0
        iCounter = 0
        ' Zero means roll forward: iCounter starts at -1 so the first pass tests dDate itself at
        ' offset 0, then dDate+1, and so on.
        If iDaysDifference = 0 Then
            iCounter = -1
            Do
                iCounter = iCounter + 1
                ' The OLE automation date is a day count held as a Double, so adding iCounter
                ' shifts by whole calendar days.
                dTempDate = Date.FromOADate(dDate.ToOADate + iCounter)
                ' Weekends are passed as closed, so a Saturday or Sunday is never returned.
                If Not IsHoliday(dTempDate, sISOCountry, True) Then
                    GetBankday = Date.FromOADate(dDate.ToOADate + iCounter)
                    Exit Do
                End If
            Loop
        Else
            ' Each pass moves one calendar day further out and counts it only if open, ending when
            ' the count equals the absolute value of iDaysDifference. With no holidays, from a
            ' Friday with 2, Saturday and Sunday are skipped, Monday makes 1 and Tuesday 2, so
            ' dDate+4 is returned. From a Monday with -1, the preceding Friday is returned.
            Do Until bOKDate = True
                iCounter = iCounter + 1
                If iDaysDifference < 0 Then
                    dTempDate = Date.FromOADate(dDate.ToOADate - iCounter)
                    If Not IsHoliday(dTempDate, sISOCountry, True) Then
                        iReturnCounter = iReturnCounter + 1
                    End If
                    ' Negating iDaysDifference lets the positive count be compared with the
                    ' requested backward distance.
                    If iReturnCounter = iDaysDifference * -1 Then
                        GetBankday = Date.FromOADate(dDate.ToOADate - iCounter)
                        bOKDate = True
                    End If
                Else
                    dTempDate = Date.FromOADate(dDate.ToOADate + iCounter)
                    If Not IsHoliday(dTempDate, sISOCountry, True) Then
                        iReturnCounter = iReturnCounter + 1
                    End If
                    If iReturnCounter = iDaysDifference Then
                        GetBankday = Date.FromOADate(dDate.ToOADate + iCounter)
                        bOKDate = True
                    End If
                End If
            Loop
        End If

    End Function
End Module
