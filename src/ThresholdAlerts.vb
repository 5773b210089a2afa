' Tracks three time-stamped series (rates, mine, cars), fits a least-squares trend to each, and
' turns the projected threshold-crossing times into an alert. Readings enter through the
' Add*Reading methods, which validate the value and then share AddReading, which keeps only the
' last 72 hours. ScheduleAlert asks the three estimators for crossing times and takes the alert's
' time, level, messages and tags from them. IsQueryDue, GetDueReport and GetDueReports report the
' last value of each series at most once per QueryIntervalHours, and GetDueReport stamps the query
' time that IsQueryDue checks. IsWithinLimits checks an alert's Limits against settings and
' limitsByName.
Imports System.Math

Partial Public Class ThresholdAlerts

#Region "\ Fields /"

    ''' <summary>
    ''' Each series list is kept in insertion order, not time order; the estimators sort the
    ''' readings by Time before fitting.
    ''' </summary>
    Private mineReadings As List(Of Reading)
    Private rateReadings As List(Of Reading)
    Private carsReadings As List(Of Reading)
    Private alerts As List(Of ScheduledAlert)

    ''' <summary>
    ''' Crossing targets for the mine and cars trends; the rate target is held in
    ''' settings.RateThreshold instead.
    ''' </summary>
    Private mineThreshold As Double
    Private carsThreshold As Double
    ''' <summary>
    ''' ScheduleAlert lists a category only when that category's own estimate is fewer than this
    ''' many days away.
    ''' </summary>
    Private listingDays As Integer
    ''' <summary>
    ''' A series needs at least this many readings before any estimate is made; fewer readings yield
    ''' Nothing from every estimator.
    ''' </summary>
    Private minTrendSamples As Integer
    ''' <summary>
    ''' Upper bounds that IsWithinLimits compares category entries against.
    ''' </summary>
    Private limitsByName As Dictionary(Of String, Integer)

    ''' <summary>
    ''' Last report time for cars, held on the instance while rates and mine keep theirs in
    ''' settings; Nothing means cars have not been reported yet.
    ''' </summary>
    Private carsLastQuery? As DateTime

    Private settings As c5N3Fd.g9ZWr3.Kn0i3C.AlertSettings

#End Region

#Region "\ Methods /"

    Public Sub New()
        Me.mineReadings = New List(Of Reading)()
        Me.rateReadings = New List(Of Reading)()
        Me.carsReadings = New List(Of Reading)()
        Me.alerts = New List(Of ScheduledAlert)()
        Me.settings = New c5N3Fd.g9ZWr3.Kn0i3C.AlertSettings()
        Me.settings.RateThreshold = 7.5
        ' Thresholds of mine and cars
        Me.mineThreshold = 85
        Me.carsThreshold = 900
        ' Hours between queries
        Me.settings.QueryIntervalHours = 24
        ' Days within which an estimate is listed
        Me.listingDays = 7
        ' Highest alert level
        Me.settings.MaxAlertLevel = 3
        ' Samples needed for a trend
        Me.minTrendSamples = 24
        ' Limits by name
        Me.limitsByName = New Dictionary(Of String, Integer)() From {
            {"rates", 15},
            {"mine", 25},
            {"cars", 20}
        }
    End Sub

    ''' <summary>
    ''' Adds a rates reading. Zero or less is rejected.
    ''' </summary>
    Public Sub AddRateReading(ByVal time As DateTime, ByVal value As Double)
        ' Zero itself is rejected, so 0.0 throws while 0.001 is stored.
        If value <= 0 Then
            Throw New ArgumentException("Rate must be above zero")
        End If
        Me.AddReading(Me.rateReadings, time, value, "Rate")
    End Sub

    ''' <summary>
    ''' Adds a mine reading, which must lie between -50 and 150 inclusive.
    ''' </summary>
    Public Sub AddMineReading(ByVal time As DateTime, ByVal value As Double)
        ' Both bounds are accepted, so -50 and 150 are stored.
        If value < -50 OrElse value > 150 Then
            Throw New ArgumentException("Mine value out of range")
        End If
        Me.AddReading(Me.mineReadings, time, value, "Mine")
    End Sub

    ''' <summary>
    ''' Adds a cars reading. Negative values are rejected.
    ''' </summary>
    Public Sub AddCarsReading(ByVal time As DateTime, ByVal value As Double)
        If value < 0 Then
            Throw New ArgumentException("Cars must not be negative")
        End If
        Me.AddReading(Me.carsReadings, time, value, "Cars")
    End Sub

    ''' <summary>
    ''' Readings older than 72 hours, counted from now, are dropped.
    ''' </summary>
    Private Sub AddReading(ByVal samples As List(Of Reading), ByVal time As DateTime, ByVal value As Double, ByVal label As String)
        ' The cutoff comes from the clock, not from the new reading, so a reading stamped more
        ' than 72 hours ago is added and at once removed again.
        samples.Add(New Reading() With {.Time = time, .Value = value, .Label = label})
        Dim cutoff As DateTime = DateTime.Now.AddHours(-72)
        samples.RemoveAll(Function(sample) sample.Time < cutoff)
    End Sub

    ''' <summary>
    ''' Least-squares line through (hours since the first sample, value), so Slope is the change per
    ''' hour. Values are measured from the first sample's value, so a steady series sums to exactly
    ''' 0 and has no slope. Fewer than two samples give no trend.
    ''' </summary>
    Private Function FitTrend(ByVal samples As List(Of Reading)) As Trend
        If samples.Count < 2 Then
            Return Nothing
        End If
        Dim start As DateTime = samples(0).Time
        Dim first As Double = samples(0).Value
        ' Worked: readings at 0 h, 1 h and 2 h with values 10, 12 and 14 give xs 0,1,2 and ys
        ' 0,2,4; n=3, sumX=3, sumY=6, sumXY=10, sumXX=5, so slope=(30-18)/(15-9)=2 per hour and
        ' intercept=10+(6-2*3)/3=10.
        Dim xs As Double() = samples.Select(Function(sample) (sample.Time - start).TotalHours).ToArray()
        Dim ys As Double() = samples.Select(Function(sample) sample.Value - first).ToArray()
        Dim count As Integer = xs.Length
        Dim sumX As Double = xs.Sum()
        Dim sumY As Double = ys.Sum()
        Dim sumXY As Double = xs.Zip(ys, Function(left, right) left * right).Sum()
        Dim sumXX As Double = xs.Sum(Function(value) value * value)
        Dim slope As Double = (count * sumXY - sumX * sumY) / (count * sumXX - sumX * sumX)
        Return New Trend() With {.Slope = slope, .Intercept = first + (sumY - slope * sumX) / count}
    End Function

    Private Function EstimateThresholdTime(ByVal name As String) As DateTime?

        ' Only rates are estimated here; mine and cars have EstimateMineThresholdTime and
        ' EstimateCarsThresholdTime.
        If name.ToLower() <> "rates" OrElse Not Me.rateReadings.Count >= Me.minTrendSamples Then

            Return Nothing

        End If

        ' The query is deferred, so ToList and Last each sort again; Last gives the reading with
        ' the latest Time.
        Dim ordered = From sample In Me.rateReadings
                      Order By sample.Time
                      Select sample

        Dim trend As Trend = FitTrend(ordered.ToList())

        ' A flat or falling trend has no positive slope to divide by, so no crossing time is
        ' estimated.
        If trend Is Nothing OrElse trend.Slope <= 0 Then

            Return Nothing

        End If

        ' Hours to go are the gap to the threshold divided by the hourly slope: a last value of
        ' 6.5, threshold 7.5 and slope 0.25 give 4 hours from now. A last value already above the
        ' threshold gives a negative offset, i.e. a time in the past.
        Return DateTime.Now.AddHours((Me.settings.RateThreshold - ordered.Last().Value) / trend.Slope)

    End Function

    ''' <summary>
    ''' A series is configured to be reported once it holds readings.
    ''' </summary>
    Private Function HasRateReadings() As Boolean
        ' IsQueryDue uses these as its configured test, which also keeps GetDueReport's Last()
        ' calls off empty lists.
        Return Me.rateReadings.Count > 0
    End Function

    Private Function HasMineReadings() As Boolean
        Return Me.mineReadings.Count > 0
    End Function

    Private Function HasCarsReadings() As Boolean
        Return Me.carsReadings.Count > 0
    End Function

    ''' <summary>
    ''' Mean and population standard deviation of the values.
    ''' </summary>
    Private Sub MeanAndDeviation(ByVal values As List(Of Double), ByRef mean As Double, ByRef deviation As Double)
        ' Average throws on an empty list, so at least one value must be passed.
        Dim average As Double = values.Average()
        mean = average
        deviation = Math.Sqrt(values.Sum(Function(value) (value - average) * (value - average)) / values.Count)
    End Sub

    ''' <summary>
    ''' When no series yields an estimate, the result is a level-1 alert a week out with empty
    ''' lists.
    ''' </summary>
    Public Function ScheduleAlert() As Alert
        Dim alert As Alert = New Alert() With {
            .Time = DateTime.Now.AddDays(7),
            .Level = 1,
            .Messages = New List(Of String),
            .Limits = New Dictionary(Of String, Integer),
            .Tags = New List(Of String)
        }

        Dim ratesEstimate? As DateTime = Me.EstimateThresholdTime("rates")
        Dim mineEstimate? As DateTime = Me.EstimateMineThresholdTime()
        Dim carsEstimate? As DateTime = Me.EstimateCarsThresholdTime()

        Dim estimates = New List(Of DateTime?) From {
            ratesEstimate, mineEstimate, carsEstimate
        }.Where(Function(e As DateTime?) e.HasValue).[Select](Function(e As DateTime?) e.Value)

        If Not estimates.Any() Then
            Return alert
        End If

        ' Worked: an earliest estimate 2 days away gives level 3 in 12 hours; 5 days away gives
        ' level 2 at 4 days from now; 10 days away gives level 1 at 7 days from now. Estimates in
        ' the past give a negative daysLeft and fall into level 3.
        Dim earliest As DateTime = estimates.Min()
        Dim daysLeft As Double = (earliest - DateTime.Now).TotalDays

        If daysLeft < 3.0 Then

            ' Less than 3 days remain
            alert.Time = DateTime.Now.AddHours(12)
            alert.Level = 3

        ElseIf daysLeft < 7.0 Then

            ' Less than 7 days remain
            alert.Time = earliest.AddDays(-1)
            alert.Level = 2

        Else

            ' 7 days or more remain
            alert.Time = earliest.AddDays(-3)
            alert.Level = 1

        End If

        ' Only categories expected within listingDays days are listed, each with its matching
        ' command.
        If ratesEstimate.HasValue AndAlso (ratesEstimate.Value - DateTime.Now).TotalDays < Me.listingDays Then

            ' Listing uses each series' own estimate, not the earliest one, so a series 10 days
            ' out is left out even when another is 2 days out.
            alert.Messages.Add(vbLf & "Rates")
            alert.Tags.Add(String.Concat("/lr", vbLf))

        End If

        If mineEstimate.HasValue AndAlso (mineEstimate.Value - DateTime.Now).TotalDays < Me.listingDays Then

            alert.Messages.Add(vbTab & "Mine")
            alert.Tags.Add(String.Concat("/lm", vbTab))

        End If

        If carsEstimate.HasValue AndAlso (carsEstimate.Value - DateTime.Now).TotalDays < Me.listingDays Then

            alert.Messages.Add(vbFormFeed + "Cars")
            alert.Tags.Add(String.Concat("/lp", vbFormFeed))

        End If

        ' The level is held between 1 and settings.MaxAlertLevel. For example, level 3 with a
        ' MaxAlertLevel of 2 stores 2.
        alert.Limits(vbTab & vbCr) = Math.Min(Math.Max(alert.Level, 1), Me.settings.MaxAlertLevel)

        ' The clamped level is stored in Limits under the tab-carriage-return key, while Level
        ' itself keeps the unclamped value.
        Return alert

    End Function

    ''' <summary>
    ''' Same steps as the rate estimate, aimed at mineThreshold; e.g. a last value of 80 and a slope
    ''' of 0.5 per hour reach 85 in 10 hours.
    ''' </summary>
    Private Function EstimateMineThresholdTime() As DateTime?

        ' Fewer than minTrendSamples samples give no estimate.
        If Not Me.mineReadings.Count >= Me.minTrendSamples Then

            Return Nothing

        End If

        Dim ordered = From sample In Me.mineReadings
                      Order By sample.Time
                      Select sample

        Dim trend As Trend = FitTrend(ordered.ToList())

        If trend Is Nothing OrElse trend.Slope <= 0 Then

            Return Nothing

        End If

        Dim lastValue As Double = ordered.Last().Value
        Dim hoursLeft As Double = (Me.mineThreshold - lastValue) / trend.Slope

        Return DateTime.Now.AddHours(hoursLeft)

    End Function

    ''' <summary>
    ''' Same steps as the mine estimate, aimed at carsThreshold; e.g. a last value of 850 and a
    ''' slope of 5 per hour reach 900 in 10 hours.
    ''' </summary>
    Private Function EstimateCarsThresholdTime() As DateTime?

        If Not Me.carsReadings.Count >= Me.minTrendSamples Then

            Return Nothing

        End If

        Dim ordered = From sample In Me.carsReadings
                      Order By sample.Time
                      Select sample

        Dim trend As Trend = FitTrend(ordered.ToList())

        If trend Is Nothing OrElse trend.Slope <= 0 Then

            Return Nothing

        End If

        Dim lastValue As Double = ordered.Last().Value
        Dim hoursLeft As Double = (Me.carsThreshold - lastValue) / trend.Slope

        Return DateTime.Now.AddHours(hoursLeft)

    End Function

    ''' <summary>
    ''' Worked: with QueryIntervalHours 24, a last query 23 hours ago is not due, and one 24 hours
    ''' ago is.
    ''' </summary>
    Public Function IsQueryDue(
        ByVal name As String
    ) As Boolean

        Dim lastQuery As DateTime? = Nothing
        Dim configured As Boolean = False
        ' Lowering makes "Rates" and "RATES" select the same series; unknown names are never due.
        Dim key As String = name.ToLower()

        Select Case key

            Case "rates"

                lastQuery = Me.settings.RateLastQuery
                configured = Me.HasRateReadings()

            Case "mine"

                lastQuery = Me.settings.MineLastQuery
                configured = Me.HasMineReadings()

            Case "cars"

                lastQuery = Me.carsLastQuery
                configured = Me.HasCarsReadings()

            Case Else
                Return False

        End Select

        ' Not Configured
        If Not configured Then

            Return False

        End If

        ' Query Time is Not Set Yet
        If Not lastQuery.HasValue Then

            ' A series that holds readings but has never been reported is due at once.
            Return True

        End If

        ' Get Differences
        Dim elapsed As TimeSpan = DateTime.Now - lastQuery.Value

        ' Time Elapsed
        Return elapsed.TotalHours >= Me.settings.QueryIntervalHours

    End Function

    Public Function GetDueReport(
        ByVal name As String
    ) As String

        ' Only a due series is reported, and reporting stamps its query time, so a second call
        ' straight after returns an empty string.
        If Not Me.IsQueryDue(name) Then

            Return String.Empty

        End If

        Dim lastValue As Double = 0.0
        Dim threshold As Double = 0.0
        Dim label As String = String.Empty
        Dim key As String = name.ToLower()

        If key = "rates" Then

            ' Last() is the most recently added reading, which need not be the one with the latest
            ' Time.
            lastValue = Me.rateReadings.Last().Value
            threshold = Me.settings.RateThreshold
            label = "Rate"
            ' Stamping the query time restarts the QueryIntervalHours wait in IsQueryDue, so each
            ' category is reported at most once per interval.
            Me.settings.RateLastQuery = New DateTime?(DateTime.Now)

        ElseIf key = "mine" Then

            lastValue = Me.mineReadings.Last().Value
            threshold = Me.mineThreshold
            label = "Mine"
            Me.settings.MineLastQuery = New DateTime?(DateTime.Now)

        ElseIf key = "cars" Then

            lastValue = Me.carsReadings.Last().Value
            threshold = Me.carsThreshold
            label = "Cars"
            Me.carsLastQuery = New DateTime?(DateTime.Now)

        Else
            Return String.Empty

        End If

        ' Fields are joined by colons in this order: name as passed, value, threshold, label,
        ' clock time; the numbers use the current culture's formatting, and the time itself
        ' contains colons.
        Return String.Format(
            "{0}:{1}:{2}:{3}:{4}",
            name,
            lastValue,
            threshold,
            label,
            DateTime.Now.ToString("HH:mm:ss")
        )

    End Function

    Public Function GetDueReports() As List(Of String)

        Dim lines As New List(Of String)

        ' The order is fixed as rates, mine, cars; each report stamps its time, so a second call
        ' straight after returns an empty list.
        For Each category In New String() {"rates", "mine", "cars"}

            Dim line As String = Me.GetDueReport(category)

            If Not String.IsNullOrEmpty(line) Then

                lines.Add(line)

            End If

        Next category

        Return lines

    End Function

    Public Sub AddAlert(
        ByVal alert As ScheduledAlert
    )

        ' Only alerts whose Time is now or earlier are stored.
        If alert Is Nothing Then
            Throw New ArgumentNullException("alert")
        ElseIf alert.Time > DateTime.Now Then
            Throw New ArgumentException("Scheduled Time Must not be a Future Date")
        End If

        Me.alerts.Add(alert)

    End Sub

    Public Function IsWithinLimits(
        ByVal command As Alert
    ) As Boolean

        ' Missing or empty Limits pass.
        If command.Limits Is Nothing OrElse Not command.Limits.Any() Then
            Return True
        End If

        ' Returns False on the first failing entry; keys other than minalrt and the three
        ' categories are ignored, including the key ScheduleAlert writes.
        For Each entry In command.Limits

            Dim entryKey As String = entry.Key.ToLower()

            ' minalrt must not exceed settings.MaxAlertLevel. Category entries need a recorded
            ' limit in limitsByName at least as large as the requested value.
            If entryKey = "minalrt" Then

                If Not entry.Value <= Me.settings.MaxAlertLevel Then

                    Return False

                End If

            ElseIf entryKey = "rates" OrElse entryKey = "mine" OrElse
                entryKey = "cars" Then

                ' Worked: a rates entry of 15 passes against the stored 15, while 16 fails.
                If Not Me.limitsByName.ContainsKey(entry.Key) OrElse Me.limitsByName(entry.Key) < entry.Value Then

                    Return False

                End If

            End If

        Next entry
        Return True

    End Function

#End Region

End Class
