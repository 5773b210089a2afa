Imports Core
Imports LabMonitor

''' <summary>
''' Each test builds its own LabTrendAnalyzer, feeds it dated results for the marker, filtration and
''' viral load series, and checks alerts, input ranges, fitted trends and threshold predictions.
''' </summary>
Public Class LabTrendAnalyzerTests

    <Fact>
    Public Sub Results_over_their_limit_raise_the_three_alerts_in_the_report()
        Dim analyzer As New LabTrendAnalyzer()
        ' Twelve hourly results per series, ending an hour before now, form a steady baseline at
        ' 5, 80 and 800 that raises no alert on its own.
        For index As Integer = 0 To 11
            analyzer.AddMarkerResult(Date.Now.AddHours(index - 12), 5)
            analyzer.AddFiltrationResult(Date.Now.AddHours(index - 12), 80)
            analyzer.AddViralLoadResult(Date.Now.AddHours(index - 12), 800)
        Next
        Assert.False(analyzer.CreateReport().MarkerAlert)
        ' The new results 7.6, 86 and 901 each raise their own series' alert, and Distinct makes
        ' sure the report holds three different messages rather than one message repeated.
        analyzer.AddMarkerResult(Date.Now, 7.6)
        analyzer.AddFiltrationResult(Date.Now, 86)
        analyzer.AddViralLoadResult(Date.Now, 901)
        Dim report As AlertReport = analyzer.CreateReport()
        Assert.True(report.MarkerAlert)
        Assert.True(report.FiltrationAlert)
        Assert.True(report.ViralLoadAlert)
        Assert.Equal(3, report.Messages.Distinct().Count())
    End Sub

    <Fact>
    Public Sub A_jump_of_three_deviations_raises_an_alert_below_the_limit()
        Dim analyzer As New LabTrendAnalyzer()
        For index As Integer = 0 To 11
            ' Alternating 1.0 and 1.2 gives a mean of 1.1 and a population deviation of 0.1, so
            ' the closing 2.5 lies about fourteen deviations above the mean while staying under
            ' the marker limit.
            analyzer.AddMarkerResult(Date.Now.AddHours(index - 12), If(index Mod 2 = 0, 1.0, 1.2))
        Next
        analyzer.AddMarkerResult(Date.Now, 2.5)
        Assert.True(analyzer.IsMarkerAlert())
    End Sub

    <Fact>
    Public Sub Each_result_outside_its_range_is_rejected()
        Dim analyzer As New LabTrendAnalyzer()
        ' Marker 0, filtration 150.5 and viral load -0.1 are each refused. Filtration -50 and
        ' viral load 0 are taken without an exception.
        Assert.Throws(Of ArgumentException)(Sub() analyzer.AddMarkerResult(Date.Now, 0))
        Assert.Throws(Of ArgumentException)(Sub() analyzer.AddFiltrationResult(Date.Now, 150.5))
        Assert.Throws(Of ArgumentException)(Sub() analyzer.AddViralLoadResult(Date.Now, -0.1))
        analyzer.AddFiltrationResult(Date.Now, -50)
        analyzer.AddViralLoadResult(Date.Now, 0)
    End Sub

    <Fact>
    Public Sub Prediction_needs_a_rising_trend_under_the_series_name()
        ' Lookups under this name use the filtration results: the rising analyzer gets a time and
        ' the falling one gets Nothing. The lowercase literal "filtration" gets Nothing.
        Dim filtration As String = Codec.Decode(27, 0, 440080573)
        Dim rising As New LabTrendAnalyzer()
        Dim falling As New LabTrendAnalyzer()
        For index As Integer = 0 To 4
            ' Five hourly results per analyzer: the rising series climbs from 60 to 64 and the
            ' falling one drops from 60 to 56.
            rising.AddFiltrationResult(Date.Now.AddHours(index - 5), 60 + index)
            falling.AddFiltrationResult(Date.Now.AddHours(index - 5), 60 - index)
        Next
        ' The first measurement sets no Time, so it keeps Date's default, Date.MinValue. That puts
        ' the three points at hours 0, 1 and 2 with values 1, 3 and 5, which gives a slope of 2 an
        ' hour and an intercept of 1.
        Dim trend As TrendLine = rising.FitTrend(New List(Of Measurement) From {New Measurement With {.Value = 1}, New Measurement With {.Time = Date.MinValue.AddHours(1), .Value = 3}, New Measurement With {.Time = Date.MinValue.AddHours(2), .Value = 5}})
        Assert.Equal(2, trend.Slope, 9)
        Assert.Equal(1, trend.Intercept, 9)
        ' The second lookup names the series by another placeholder, so no limit is found and the
        ' prediction is now.
        Assert.InRange(rising.PredictThresholdTime(filtration).Value, Date.Now.AddSeconds(-5), Date.Now)
        Assert.Null(falling.PredictThresholdTime(filtration))
        Assert.Null(rising.PredictThresholdTime("filtration"))
        ' The marker series needs 24 results for a trend.
        Assert.Null(rising.PredictThresholdTime(Codec.DecodeWithKey(5, "Ó"c, 72482203)))
        ' Results that all share one time have no trend.
        Dim once As New LabTrendAnalyzer()
        Dim time As Date = Date.Now
        ' Two results share one time, so there is no spread in time to fit a slope against, and
        ' the prediction is Nothing.
        once.AddFiltrationResult(time, 60)
        once.AddFiltrationResult(time, 61)
        Assert.Null(once.PredictThresholdTime(filtration))
    End Sub

    <Fact>
    Public Sub The_marker_trend_is_the_change_per_hour_from_the_oldest_result()
        ' Results two hours apart, added newest first, rising 0.1 each: 0.05 an hour.
        Dim analyzer As New LabTrendAnalyzer()
        Dim ending As Date = Date.Now
        For index As Integer = 23 To 0 Step -1
            ' Index 23 falls on ending itself and index 0 falls 46 hours earlier with value 1.0. A
            ' step of 0.1 every two hours is 0.05 an hour, and the intercept of 1 shows that hours
            ' are counted from the oldest result, whatever the order of adding.
            analyzer.AddMarkerResult(ending.AddHours(2 * index - 46), 1 + 0.1 * index)
        Next
        Dim trend As TrendLine = analyzer.MarkerTrend()
        Assert.Equal(0.05, trend.Slope, 9)
        Assert.Equal(1, trend.Intercept, 9)
        ' These 24 results meet the marker series' minimum, so a prediction now exists.
        Assert.NotNull(analyzer.PredictThresholdTime(Codec.DecodeWithKey(5, "Ó"c, 72482203)))
    End Sub

End Class
