' Keeps three rolling series of timestamped lab measurements, checks each for alerts and estimates
' when a rising series will reach its limit. Each Add method validates a value, appends a
' Measurement and prunes that same list to a retention window measured back from the current
' clock, so what the analysis sees depends on when results were added. The alert checks compare
' the most recently added value with a fixed limit and with a three-standard-deviation band, and
' CreateReport gathers those flags with one message per raised alert. PredictThresholdTime fits a
' least-squares line through FitTrend and divides the remaining gap to the limit by its slope.
Imports o5Z9Bj
Imports Core
Imports Core.Literals

Namespace Global.LabMonitor
    Partial Public Class LabTrendAnalyzer
        ''' <summary>
        ''' Each series is kept in insertion order, not time order; only FitTrend callers sort by
        ''' time.
        ''' </summary>
        Private _markerResults As List(Of Measurement)
        Private _filtrationResults As List(Of Measurement)
        Private _viralLoadResults As List(Of Measurement)
        Private _alerts As List(Of AlertEntry)
        Private _filtrationLimit As Double
        Private _viralLoadLimit As Double
        Private _retestDays As Integer
        Private _minTrendRecords As Integer
        Private _daysByName As Dictionary(Of String, Integer)
        Private _lastCheck As Date?

        ''' <summary>
        ''' Holds the marker limit and the retention hours read by IsMarkerAlert,
        ''' PredictThresholdTime and RemoveOldResults.
        ''' </summary>
        Private _settings As New Codec.AlertSettings()

        Public Sub New()
            _markerResults = New List(Of Measurement)()
            _filtrationResults = New List(Of Measurement)()
            _viralLoadResults = New List(Of Measurement)()
            _alerts = New List(Of AlertEntry)()
            ' Marker alert threshold, compared against the latest marker value.
            _settings.LimitValue = 7.5
            'Minimalne stężenia do włączenia opcji
            _filtrationLimit = 85 'CKD-EPI
            _viralLoadLimit = 900 'bDNA
            'Interwał pobierania wyników
            _settings.IntervalHours = 24
            'Ilość dni po których trzeba ponownie pobrać HCV RNA
            _retestDays = 7
            ' RemoveOldResults drops results stamped more than 72 hours before the current time.
            _settings.RetentionHours = 72
            ' MarkerTrend returns Nothing until the marker series holds at least this many
            ' records.
            _minTrendRecords = 24
            'Liczba rekordów do interpolacji
            _settings.InterpolationCount = 3
            'Słownik nazw i dni
            _daysByName = New Dictionary(Of String, Integer)() From {
                {Catalog.Read(1716671262, Nothing, 0), 15},
                {Catalog.Typed.Read(GetType(Lab.ResultSheet), 7, Nothing, 1371688784), 25},
                {Codec.DecodeWithKey(4, "î"c, 72482143), 20}
            }
        End Sub

        Public Sub AddMarkerResult(time As Date, value As Double)
            ' Zero is rejected as well as negative values.
            If value <= 0 Then
                Throw New ArgumentException(Codec.Decode(13, 5, 440080625))
            End If
            Dim result As New Measurement() With {
                .Time = time,
                .Value = value,
                .Unit = Codec.Decode(18, 2, 440080578)
            }
            _markerResults.Add(result)
            ' Pruning runs after the add, so a result stamped outside the window is dropped at
            ' once: with 72-hour retention, a result from 80 hours ago never stays.
            RemoveOldResults(_markerResults)
        End Sub

        Public Sub AddFiltrationResult(time As Date, value As Double)
            ' The bounds are inclusive, so exactly -50 or 150 is accepted.
            If value < -50 OrElse value > 150 Then
                Throw New ArgumentException(Catalog.Typed.Read(GetType(Lab.ResultSheet), 3, Nothing, 1371688942))
            End If
            Dim result As New Measurement() With {
                .Time = time,
                .Value = value,
                .Unit = Catalog.Typed.Read(GetType(Units.UnitCatalog), 4, Nothing, 1371688857)
            }
            _filtrationResults.Add(result)
            RemoveOldResults(_filtrationResults)
        End Sub

        Public Sub AddViralLoadResult(time As Date, value As Double)
            ' Zero is a valid viral load; only negative values throw.
            If value < 0 Then
                Throw New ArgumentException(Codec.DecodeWithKey(5, "m"c, 72482217))
            End If
            Dim result As New Measurement() With {
                .Time = time,
                .Value = value,
                .Unit = Codec.DecodeWithKey(6, "F"c, 72482180)
            }
            _viralLoadResults.Add(result)
            RemoveOldResults(_viralLoadResults)
        End Sub

        Private Sub RemoveOldResults(results As List(Of Measurement))
            ' Only the list passed in is pruned, so the other series keep old entries until their
            ' own next add.
            Dim cutoff As Date = DateTime.Now.AddHours(-_settings.RetentionHours)
            results.RemoveAll(Function(m) m.Time < cutoff)
        End Sub

        ''' <summary>
        ''' Takes the last count items by list position, not by time; with fewer than count items it
        ''' averages them all. Example: 30 results and count 24 skip the first 6.
        ''' </summary>
        Public Function RecentAverage(results As List(Of Measurement), count As Integer) As Double
            If results.Count < count Then
                Return results.Average(Function(m) m.Value)
            End If
            Dim recent As IEnumerable(Of Measurement) = results.Skip(results.Count - count).Take(count)
            Return recent.Average(Function(m) m.Value)
        End Function

        ''' <summary>
        ''' Population deviation, dividing by n rather than n - 1. Example: values 2 and 4 give mean
        ''' 3, variance 1, deviation 1.
        ''' </summary>
        Public Function StandardDeviation(results As List(Of Measurement)) As Double
            If results.Count < 2 Then
                Return 0
            End If
            Dim mean As Double = results.Average(Function(m) m.Value)
            Dim variance As Double = results.Select(Function(m) (m.Value - mean) * (m.Value - mean)).Sum() / results.Count
            Return Math.Sqrt(variance)
        End Function

        Public Function FitTrend(results As List(Of Measurement)) As TrendLine
            Dim trend As TrendLine
            If results.Count < 2 Then
                trend = New TrendLine() With {
                    .Slope = 0,
                    .Intercept = 0
                }
                Return trend
            End If
            Dim xs As Double() = Nothing
            Dim ys As Double() = Nothing
            Dim count As Integer = 0
            Dim sumX As Double = 0
            Dim sumY As Double = 0
            Dim sumXX As Double = 0
            Dim sumXY As Double = 0
            Dim intercept As Double = 0
            Dim slope As Double = 0
            ' x is the hours since the first result's time, so the slope is the change per hour;
            ' with results ordered oldest first, x = 0 is the oldest. Example: values 1, 3, 5 an
            ' hour apart give sums 3, 9, 13, 5, so slope (39-27)/(15-9) = 2 and intercept (9-6)/3 = 1.
            xs = results.Select(Function(m) (m.Time - results(0).Time).TotalHours).ToArray()
            ys = results.Select(Function(m) m.Value).ToArray()
            count = xs.Length
            sumX = xs.Sum()
            sumY = ys.Sum()
            sumXY = xs.Zip(ys, Function(left, right) left * right).Sum()
            sumXX = xs.Select(Function(v) v * v).Sum()
            ' Results that all share one time make the denominator zero and the slope NaN.
            slope = (count * sumXY - sumX * sumY) / (count * sumXX - sumX * sumX)
            intercept = (sumY - slope * sumX) / count
            trend = New TrendLine() With {
                .Slope = slope,
                .Intercept = intercept
            }
            Return trend
        End Function

        Public Function MarkerTrend() As TrendLine
            If _markerResults.Count < _minTrendRecords Then
                Return Nothing
            End If
            ' Sorting by time makes the first element the oldest, which FitTrend uses as x = 0.
            Dim ordered As List(Of Measurement) = _markerResults.OrderBy(Function(m) m.Time).ToList()
            Return FitTrend(ordered)
        End Function

        Public Function IsMarkerAlert() As Boolean
            ' With fewer than 10 results no alert is raised, even above the fixed limit.
            If _markerResults.Count < 10 Then
                Return False
            End If
            ' Last is the most recently added result, which may not be the latest by time.
            Dim lastValue As Double = _markerResults.Last().Value
            Dim average As Double = RecentAverage(_markerResults, 24)
            Dim deviation As Double = StandardDeviation(_markerResults)
            ' The latest value counts toward its own mean and deviation. Example: nine 5s then 6
            ' give mean 5.1, deviation 0.3 and band 6.0, so 6 does not exceed it; any value above
            ' 7.5 alerts regardless.
            Return lastValue > _settings.LimitValue OrElse lastValue > average + 3 * deviation
        End Function

        ''' <summary>
        ''' Same rule as the marker check, against the filtration limit of 85.
        ''' </summary>
        Public Function IsFiltrationAlert() As Boolean
            If _filtrationResults.Count < 10 Then
                Return False
            End If
            Dim lastValue As Double = _filtrationResults.Last().Value
            Dim average As Double = RecentAverage(_filtrationResults, 24)
            Dim deviation As Double = StandardDeviation(_filtrationResults)
            Return lastValue > _filtrationLimit OrElse lastValue > average + 3 * deviation
        End Function

        ''' <summary>
        ''' Same rule as the marker check, against the viral load limit of 900.
        ''' </summary>
        Public Function IsViralLoadAlert() As Boolean
            If _viralLoadResults.Count < 10 Then
                Return False
            End If
            Dim lastValue As Double = _viralLoadResults.Last().Value
            Dim average As Double = RecentAverage(_viralLoadResults, 24)
            Dim deviation As Double = StandardDeviation(_viralLoadResults)
            Return lastValue > _viralLoadLimit OrElse lastValue > average + 3 * deviation
        End Function

        Public Function CreateReport() As AlertReport
            ' The three flags are computed once here and the messages below follow them in fixed
            ' order: marker, filtration, viral load.
            Dim report As New AlertReport() With {
                .Time = DateTime.Now,
                .MarkerAlert = IsMarkerAlert(),
                .FiltrationAlert = IsFiltrationAlert(),
                .ViralLoadAlert = IsViralLoadAlert(),
                .Messages = New List(Of String)()
            }
            If report.MarkerAlert Then
                report.Messages.Add(Lookup.Resolve(11L, 658950398, 4))
            End If
            If report.FiltrationAlert Then
                report.Messages.Add(Codec.DecodeWithKey(4, "¨"c, 72482188))
            End If
            If report.ViralLoadAlert Then
                report.Messages.Add(Catalog.Typed.Read(GetType(LabTrendAnalyzer), 3, Nothing, 1371688859))
            End If
            Return report
        End Function

        Public Function PredictThresholdTime(name As String) As Date?
            Dim trend As TrendLine = Nothing
            Dim lastValue As Double
            Dim limit As Double
            Dim hours As Double
            ' The lowercased name selects which series is fitted; an unmatched name returns
            ' Nothing before any fitting.
            Select Case name.ToLower()
                Case Codec.DecodeWithKey(5, "Ó"c, 72482203)
                    trend = MarkerTrend()
                Case Codec.Decode(27, 0, 440080573)
                    ' Unlike the marker path, these fits need only two results; with fewer,
                    ' FitTrend's zero slope leads to no prediction.
                    trend = FitTrend(_filtrationResults.OrderBy(Function(m) m.Time).ToList())
                Case Lookup.Resolve(0L, 658950414, 0)
                    trend = FitTrend(_viralLoadResults.OrderBy(Function(m) m.Time).ToList())
                Case Else
                    Return Nothing
            End Select

            ' A flat, falling or NaN trend, or too few marker records, yields no prediction.
            If trend Is Nothing OrElse Not trend.Slope > 0 Then
                Return Nothing
            End If
            lastValue = 0
            limit = 0
            ' The name is matched again to pick that series' most recently added value and its
            ' limit.
            Select Case name.ToLower()
                Case Codec.DecodeWithKey(1, "{"c, 72482207)
                    lastValue = _markerResults.Last().Value
                    limit = _settings.LimitValue
                Case Codec.Decode(30, 1, 440080572)
                    lastValue = _filtrationResults.Last().Value
                    limit = _filtrationLimit
                Case Lookup.Resolve(1L, 658950408, 6)
                    lastValue = _viralLoadResults.Last().Value
                    limit = _viralLoadLimit
            End Select
            ' Example: limit 7.5, last value 6.5 and slope 0.25 per hour give 4 hours. A last
            ' value already above the limit gives negative hours and a time in the past.
            hours = (limit - lastValue) / trend.Slope
            ' The estimate is anchored at the current clock, not at the time of the last result.
            Return DateTime.Now.AddHours(hours)
        End Function
    End Class
End Namespace
