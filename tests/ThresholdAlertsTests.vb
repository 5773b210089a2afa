Imports System.Reflection

''' <summary>
''' Drives ThresholdAlerts through its readings, schedule, due checks, limit validation, report
''' formats and numeric helpers, mostly through the public API and partly by reflection.
''' </summary>
Public Class ThresholdAlertsTests

    ' Readings an hour apart up to now, rising from `start` by `stepSize` each hour.
    Private Shared Function WithRisingRates(count As Integer, start As Double, stepSize As Double) As ThresholdAlerts
        Dim alerts As New ThresholdAlerts()
        For index As Integer = 0 To count - 1
            ' Index 0 falls count - 1 hours before now and the last index falls at now, so the
            ' latest reading is start + stepSize * (count - 1).
            alerts.AddRateReading(Date.Now.AddHours(index - count + 1), start + stepSize * index)
        Next
        Return alerts
    End Function

    <Fact>
    Public Sub Schedule_is_urgent_when_rates_trend_crosses_threshold_soon()
        ' 30 readings rising from 5 by 0.05 an hour reach 7.5 within days: level 3 in 12 hours.
        Dim alert As Alert = WithRisingRates(30, 5, 0.05).ScheduleAlert()
        ' The latest reading is 6.45, and at 0.05 an hour the trend reaches 7.5 about 21 hours
        ' later, close enough for level 3 and an alert 12 hours from now.
        Assert.Equal(3, alert.Level)
        Assert.InRange(alert.Time, Date.Now.AddHours(11.9), Date.Now.AddHours(12.1))
        ' The message, the tag and the Limits key are compared character for character, control
        ' characters included.
        Assert.Equal(vbLf & "Rates", Assert.Single(alert.Messages))
        Assert.Equal("/lr" & vbLf, Assert.Single(alert.Tags))
        Assert.Equal(3, alert.Limits(vbTab & vbCr))

        ' A slow rise is weeks away: level 1, three days before the estimate, and not listed.
        Dim slow As Alert = WithRisingRates(30, 5, 0.002).ScheduleAlert()
        ' At 0.002 an hour the latest 5.058 is 2.442 short of 7.5, about 1221 hours or 51 days
        ' away, so the level stays 1 and no message is listed.
        Assert.Equal(1, slow.Level)
        Assert.Empty(slow.Messages)

        ' Fewer readings than a trend needs keep the default: level 1 in a week.
        Dim none As Alert = WithRisingRates(10, 5, 0.05).ScheduleAlert()
        Assert.Equal(1, none.Level)
        ' The upper bound is exactly seven days because the alert's time is computed before this
        ' Date.Now.
        Assert.InRange(none.Time, Date.Now.AddDays(6.9), Date.Now.AddDays(7))
    End Sub

    <Fact>
    Public Sub Steady_series_leave_the_schedule_to_the_rates_estimate()
        ' Readings an hour and a few ticks apart, as a clock read at each reading gives them: a
        ' steady mine or cars series must have no trend, whatever the ticks.
        For ticks As Integer = 1 To 12
            Dim ending As Date = Date.Now
            Dim rates As New ThresholdAlerts()
            Dim all As New ThresholdAlerts()
            For index As Integer = 0 To 29
                ' Each reading is shifted by index * ticks * 37 ticks, so the hourly gaps differ a
                ' little for every value of ticks. The flat mine and cars series must still leave
                ' level and time to the rates trend, within a minute.
                Dim time As Date = ending.AddHours(index - 29).AddTicks(index * ticks * 37)
                rates.AddRateReading(time, 5 + 0.002 * index)
                all.AddRateReading(time, 5 + 0.002 * index)
                all.AddMineReading(time, 60)
                all.AddCarsReading(time, 800)
            Next
            Dim expected As Alert = rates.ScheduleAlert()
            Dim actual As Alert = all.ScheduleAlert()
            Assert.Equal(expected.Level, actual.Level)
            Assert.Equal(expected.Time, actual.Time, TimeSpan.FromMinutes(1))
        Next
    End Sub

    <Fact>
    Public Sub Due_checks_report_each_series_once_per_interval()
        Dim alerts As New ThresholdAlerts()
        alerts.AddRandomReadings(30, 0)
        Dim lines As List(Of String) = alerts.GetDueReports()
        ' The lines come in the order rates, mine, cars. The mine-only case below shows each one
        ' starts with the series name, its latest value, its threshold and its label.
        Assert.Equal(3, lines.Count)
        Assert.StartsWith("rates:", lines(0))
        Assert.Contains(":7.5:Rate:", lines(0))
        Assert.Contains(":85:Mine:", lines(1))
        Assert.Contains(":900:Cars:", lines(2))
        ' Each was just queried, so none is due again within 24 hours.
        Assert.Empty(alerts.GetDueReports())
        Assert.False(alerts.IsQueryDue("trucks"))

        ' A series without readings is not reported.
        Dim mineOnly As New ThresholdAlerts()
        mineOnly.AddMineReading(Date.Now, 60)
        Assert.StartsWith("mine:60:85:Mine:", Assert.Single(mineOnly.GetDueReports()))
    End Sub

    <Fact>
    Public Sub Readings_outside_their_range_are_rejected_and_old_ones_dropped()
        Dim alerts As New ThresholdAlerts()
        Assert.Throws(Of ArgumentException)(Sub() alerts.AddRateReading(Date.Now, 0))
        Assert.Throws(Of ArgumentException)(Sub() alerts.AddMineReading(Date.Now, 151))
        Assert.Throws(Of ArgumentException)(Sub() alerts.AddCarsReading(Date.Now, -1))
        alerts.AddMineReading(Date.Now.AddHours(-73), 60)
        ' The 73-hour-old reading is gone, so "bought" appears once and only the -50 reading is
        ' listed.
        alerts.AddMineReading(Date.Now, -50)
        Dim report As String = alerts.FormatReadings()
        Assert.Single(report.Split({"bought"}, StringSplitOptions.None).Skip(1))
        Assert.Contains("bought -50 x Mine", report)
    End Sub

    <Fact>
    Public Sub Validation_checks_limits_and_guards_the_revert()
        Dim alerts As New ThresholdAlerts()
        Dim withinLimit As New Alert With {.Limits = New Dictionary(Of String, Integer) From {{"rates", 15}, {"minalrt", 3}}}
        Dim overLimit As New Alert With {.Limits = New Dictionary(Of String, Integer) From {{"mine", 26}}}
        Dim unknownName As New Alert With {.Limits = New Dictionary(Of String, Integer) From {{"Cars", 1}}}
        Dim overLevel As New Alert With {.Limits = New Dictionary(Of String, Integer) From {{"minalrt", 4}}}
        ' Rates 15 together with minalrt 3 passes. Mine 26 is over its limit, minalrt 4 is over
        ' its level, and "Cars" is refused because names match by case.
        Assert.True(alerts.IsWithinLimits(withinLimit))
        Assert.False(alerts.IsWithinLimits(overLimit))
        Assert.False(alerts.IsWithinLimits(unknownName))
        Assert.False(alerts.IsWithinLimits(overLevel))
        ' RevertCommand refuses an alert that fails validation and accepts one that passes.
        ' ApplyCommand throws KeyNotFoundException for the unknown key "sold".
        Assert.Throws(Of InvalidOperationException)(Sub() alerts.RevertCommand(overLimit))
        alerts.RevertCommand(withinLimit)
        Assert.Throws(Of KeyNotFoundException)(Sub() alerts.ApplyCommand(New Alert With {.Limits = New Dictionary(Of String, Integer) From {{"sold", 1}}}))
    End Sub

    <Fact>
    Public Sub Reports_show_cover_chapters_and_events()
        Dim alert As Alert = WithRisingRates(30, 5, 0.05).ScheduleAlert()
        Dim plain As String = New ThresholdAlerts().FormatReport(alert)
        Dim framed As String = New ThresholdAlerts().FormatFramedReport(alert)
        ' The plain report shows the level as the cover, each message after "* ", and each limit
        ' as its key padded with 18 spaces before "|3".
        Assert.Contains("Cover: 3", plain)
        Assert.Contains("* " & vbLf & "Rates", plain)
        Assert.Contains(vbTab & vbCr & New String(" "c, 18) & "|3", plain)
        Assert.Contains("        event      |  value  ", framed)
        Assert.Contains("=====  R E P O R T  =====", framed)
    End Sub

    <Fact>
    Public Sub Generated_items_must_lie_in_the_past()
        Dim alerts As New ThresholdAlerts()
        alerts.AddRandomAlerts(5)
        ' AddRandomAlerts(5) must run without throwing, while an alert dated a day ahead is
        ' refused. The five-year window is checked one minute on each side of its edge.
        Assert.Throws(Of ArgumentException)(Sub() alerts.AddAlert(New ScheduledAlert With {.Time = Date.Now.AddDays(1)}))
        Assert.True(alerts.IsWithinLastFiveYears(Date.Now.AddYears(-5).AddMinutes(1)))
        Assert.False(alerts.IsWithinLastFiveYears(Date.Now.AddYears(-5).AddMinutes(-1)))
    End Sub

    <Fact>
    Public Sub Fourier_transform_finds_the_frequency_of_a_sine()
        ' Eight whole cycles over 1024 samples put all the energy in bin 8. The 512 kept bins are
        ' half the length, and an unscaled transform of a unit sine gives N/2 = 512 there, with
        ' every other bin below 1e-6.
        Dim samples As Double() = Enumerable.Range(0, 1024).Select(Function(index) Math.Sin(2 * Math.PI * 8 * index / 1024)).ToArray()
        Dim transform As MethodInfo = GetType(ThresholdAlerts).GetMethod("ComputeSpectrum", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim magnitudes As Double() = transform.Invoke(New ThresholdAlerts(), {samples})
        Assert.Equal(512, magnitudes.Length)
        Assert.Equal(512, magnitudes(8), 6)
        Assert.True(magnitudes.Where(Function(value, index) index <> 8).All(Function(value) value < 0.000001))
    End Sub

    <Fact>
    Public Sub Numeric_routines_return_what_they_computed()
        Dim alerts As New ThresholdAlerts()
        ' Gaps of 1, 2 and 3 hours: mean 2, population deviation sqrt(2/3).
        Dim start As Date = Date.Now
        ' Gaps of 1, 2 and 3 hours give a mean of 2 and squared deviations of 1, 0 and 1, so the
        ' population variance is 2/3.
        Dim gaps = alerts.GapMeanAndDeviation({start, start.AddHours(1), start.AddHours(3), start.AddHours(6)}.ToList())
        Assert.Equal(2.0, gaps.Item1, 9)
        Assert.Equal(Math.Sqrt(2 / 3), gaps.Item2, 9)

        Dim levels = alerts.HaarDecompose({4, 2, 6, 6}, 2)
        ' Level one pairs 4,2 into 6/√2 and 6,6 into 12/√2. Level two pairs those into 18/√2/√2 =
        ' 9.
        Assert.Equal(12 / Math.Sqrt(2), levels("a1")(1), 9)
        Assert.Equal(9, Assert.Single(levels("a2")), 9)

        ' The best window is the mask of the highest score among rotated random windows.
        Dim mask As Boolean() = alerts.SelectBestWindow(Function(candidate) candidate.Length, 4)
        Assert.Equal(4, mask.Length)

        Dim roll As New ThresholdAlerts.cRoll(3)
        ' A part-filled window averages the values it holds.
        Assert.Equal({4.0, 5.0, 6.0, 8.0}, {4.0, 6.0, 8.0, 10.0}.Select(Function(value)
                                                                      ' The window holds three values: 4, then (4+6)/2 =
                                                                      ' 5, then (4+6+8)/3 = 6, then 4 is dropped, giving
                                                                      ' (6+8+10)/3 = 8.
                                                                      roll.Enqueue(value)
                                                                      Return roll.GetAverage(3)
                                                                  End Function).ToArray())

        Dim items = alerts.CreateItemList(3)
        ' The private Items list is read by reflection and must hold the three requested entries.
        Assert.Equal(3, CType(items.GetType().GetField("Items", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(items), List(Of Object)).Count)
    End Sub

    <Fact>
    Public Sub Forecast_gives_one_value_per_step()
        ' A steady series of 2 has one difference, 2 - 0.6 * 2: step 1 uses it, later steps use 0.
        Dim forecast As MethodInfo = GetType(ThresholdAlerts).GetMethod("ForecastSteps", BindingFlags.NonPublic Or BindingFlags.Instance)
        ' The series {2, 2} has one difference, 0.8, so the first step is 0.6 * 2 - 0.3 * 0.8 =
        ' 0.96. The test then checks only that step three is 0.6 times step two.
        Dim values As List(Of Double) = forecast.Invoke(New ThresholdAlerts(), {New Double() {2, 2}, 1, 1, 1, 3})
        Assert.Equal(3, values.Count)
        Assert.Equal(0.6 * 2 - 0.3 * 0.8, values(0), 9)
        Assert.Equal(0.6 * values(1), values(2), 9)
    End Sub

    <Fact>
    Public Sub Estimates_count_from_the_latest_reading()
        ' 30 hourly readings, added newest first, each 1.2% of the way to the threshold above the
        ' one before: the latest is 55 hours short of it (level 3), the oldest 83 hours (level 2).
        Dim adders As New List(Of Action(Of ThresholdAlerts, Date, Double)) From {
            Sub(alerts, time, part) alerts.AddRateReading(time, 5 + 2.5 * part),
            Sub(alerts, time, part) alerts.AddMineReading(time, 60 + 25 * part),
            Sub(alerts, time, part) alerts.AddCarsReading(time, 800 + 100 * part)}
        For Each add In adders
            Dim alerts As New ThresholdAlerts()
            For index As Integer = 0 To 29
                ' Part runs from 0 for the oldest reading to 0.348 for the latest. With 0.652 of
                ' the way left at 0.012 an hour, about 55 hours remain for each of rates 5→7.5,
                ' mine 60→85 and cars 800→900.
                add(alerts, Date.Now.AddHours(-index), 0.012 * (29 - index))
            Next
            Assert.Equal(3, alerts.ScheduleAlert().Level)
        Next
    End Sub

    Public Class MatchingSeries
        ''' <summary>
        ''' Cx0r6T returns True for any SeriesType.
        ''' </summary>
        Public Function Cx0r6T(kind As ThresholdAlerts.SeriesType) As Boolean
            Return True
        End Function
    End Class

    <Fact>
    Public Sub Series_collection_returns_the_matching_series()
        Dim collection As New ThresholdAlerts.SeriesCollection()
        Dim kind As New ThresholdAlerts.SeriesType()
        Assert.Null(collection.GetSeries(kind))
        Dim series As New MatchingSeries()
        ' The object goes straight into the private listSeries, typed List(Of Object). An empty
        ' collection gives Nothing for the kind, and after the insert this object is returned
        ' itself.
        CType(GetType(ThresholdAlerts.SeriesCollection).GetField("listSeries", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(collection), List(Of Object)).Add(series)
        Assert.Same(series, collection.GetSeries(kind))
    End Sub

End Class
