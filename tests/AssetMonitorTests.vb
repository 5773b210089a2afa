Imports System.IO

' Windows Forms under Mono runs one thread's messages at a time, so the tests run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests drive AssetMonitor through its public methods, and reach the private fields
''' randomGenerator and assets and the method Timer_Tick by reflection.
''' </summary>
Public Class AssetMonitorTests

    ' Starts a monitor and, when asked, pumps messages until its timer has ticked.
    Private Shared Function Started(tick As Boolean) As AssetMonitor
        Dim monitor As New AssetMonitor()
        monitor.Start(Nothing)
        Dim deadline As Date = Date.Now.AddSeconds(10)
        ' A forecast's AssetId stays Nothing until a tick fills it, so it serves as the tick
        ' signal. The ten-second deadline ends the wait even if no tick comes.
        Do While tick AndAlso monitor.GetForecast(monitor.GetAssets()(0).Id).AssetId Is Nothing AndAlso Date.Now < deadline
            ' Pumping lets queued messages, including timer ticks, run on this test thread.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return monitor
    End Function

    <Fact>
    Public Sub Ticks_update_risk_health_forecasts_and_alerts()
        Dim monitor As AssetMonitor = Started(True)
        Assert.Equal(5, monitor.GetAssets().Count)
        For Each asset As AssetMonitor.AssetInfo In monitor.GetAssets()
            Dim forecast As AssetMonitor.Forecast = monitor.GetForecast(asset.Id)
            Assert.Equal(asset.Id, forecast.AssetId)
            Assert.Equal(asset.Risk, forecast.Risk)
            ' Health subtracts what risk adds, so the two sum to 1 until risk is capped.
            Assert.Equal(1.0, asset.Risk + asset.Health, 9)
            ' Both bounds are strict, so a risk of exactly 0.3 raises no alert and exactly 0.7 is
            ' not critical.
            Assert.Equal(asset.Risk > 0.3, monitor.IsAlerted(asset.Id))
            Assert.Equal(asset.Risk > 0.7, monitor.GetCriticalAssets().Contains(asset.Id))
            ' The alert level of the risk band is the state, and GetLevelColor's colour goes with it.
            Dim level As Integer = If(asset.Risk > 0.7, 3, If(asset.Risk > 0.5, 2, If(asset.Risk > 0.3, 1, 0)))
            Assert.Equal(CType(level, AssetMonitor.AssetState), monitor.GetState(asset.Id))
            ' Colours are indexed by level. For example, risk 0.6 gives level 2 and so Orange.
            Assert.Equal({Color.Green, Color.Yellow, Color.Orange, Color.Red}(level), monitor.GetStatusColor(asset.Id))
            ' After a tick, the newest history entry is the asset's current corrosion rate.
            Assert.Equal(asset.CorrosionRate, monitor.GetHistory(asset.Id).Last())
        Next
    End Sub

    <Fact>
    Public Sub Fault_raises_the_alarm_until_reset()
        Dim monitor As AssetMonitor = Started(False)
        Dim key As String = monitor.GetAssets()(0).Id
        ' Fault names are placeholders of the hidden strings: this one is the vibration fault.
        monitor.SimulateFault(key, c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(6, "³"c, 72482200))
        ' The recognised fault sets vibration to 12 and the top alarm level of 3.
        Assert.Equal(12, monitor.GetAsset(key).Vibration)
        Assert.Equal(3, monitor.GetAsset(key).AlarmLevel)
        ' After a fault name the monitor does not recognise, the alarm raised by the earlier fault
        ' is still active.
        monitor.SimulateFault(key, "unknown")
        Assert.True(monitor.GetAsset(key).AlarmActive)
        ' A key that names no asset adds none, since the next tick could not update it.
        monitor.SimulateFault("no such asset", "unknown")
        Assert.Equal(5, monitor.GetAssets().Count)
        monitor.ResetAlarms()
        Assert.False(monitor.GetAsset(key).AlarmActive)
        Assert.Equal(0, monitor.GetAsset(key).AlarmLevel)
    End Sub

    <Fact>
    Public Sub Predictions_extrapolate_the_history()
        Dim monitor As AssetMonitor = Started(False)
        ' An asset above its minimum thickness has a positive margin, so the expected date lies in
        ' the future.
        Dim asset As AssetMonitor.AssetInfo = monitor.GetAssets().First(Function(item) item.Thickness > item.MinThickness)
        Dim history As List(Of Double) = monitor.GetHistory(asset.Id)
        Dim smoothed As Double = history(0)
        Dim rates As New List(Of Double) From {smoothed}
        For Each value As Double In history.Skip(1)
            ' This mirrors smoothing with factor 0.5. For example, a history of 0.1 then 0.3 gives
            ' smoothed rates 0.1 and 0.2, with an average of 0.15.
            smoothed = 0.5 * value + 0.5 * smoothed
            rates.Add(smoothed)
        Next
        Dim years As Double = (asset.Thickness - asset.MinThickness) / rates.Average()
        ' The window is one day wide because the monitor reads the clock on its own, a moment
        ' before the bound is built.
        Assert.InRange(monitor.PredictFailureDateSmoothed(asset.Id, 0.5), Date.Now.AddDays(years * 365 - 1), Date.Now.AddDays(years * 365))
        ' The lines below rely on GetHistory handing back the monitor's own list, so clearing and
        ' refilling it changes what the predictions read.
        history.Clear()
        history.AddRange({0.1, 0.2, 0.3})
        ' For the rising history 0.1, 0.2, 0.3, the plain prediction is expected at the margin
        ' divided by 0.1, counted in days.
        Assert.InRange(monitor.PredictFailureDate(asset.Id), Date.Now.AddDays((asset.Thickness - asset.MinThickness) / 0.1 - 1), Date.Now.AddDays((asset.Thickness - asset.MinThickness) / 0.1))
        Assert.Equal(DateTime.MaxValue, monitor.PredictFailureDateSmoothed(asset.Id, 0.5))
        ' Rates too small for the calendar give MaxValue too.
        history.Clear()
        history.AddRange({0.000000001, 0.000000002, 0.000000003, 0.000000004, 0.000000005})
        Assert.Equal(DateTime.MaxValue, monitor.PredictFailureDate(asset.Id))
        Assert.Equal(DateTime.MaxValue, monitor.PredictFailureDateSmoothed(asset.Id, 0.5))
    End Sub

    <Fact>
    Public Sub Analysis_helpers_follow_their_rules()
        Dim monitor As New AssetMonitor()
        ' Windows at the start are partial. For example, 1, then (1+2)/2 = 1.5, then (1+2+3)/3 =
        ' 2, then (2+3+4)/3 = 3.
        Assert.Equal(New Double() {1, 1.5, 2, 3}, monitor.MovingAverage(New List(Of Double) From {1, 2, 3, 4}, 3).ToArray())
        Assert.True(monitor.HasTrend(Enumerable.Range(1, 10).Select(Function(value) CDbl(value)).ToList()))
        ' A series that goes up and down with no steady direction shows no trend.
        Assert.False(monitor.HasTrend(New List(Of Double) From {1, 3, 2, 1, 3, 2}))
        Assert.Equal(7, Assert.Single(monitor.FindOutliers(New List(Of Double) From {1, 2, 3, 4, 5, 6, 7, 100})))
        Dim running As AssetMonitor = Started(False)
        Dim key As String = running.GetAssets()(0).Id
        running.GetHistory(key).AddRange({0.1, 0.1, 0.2})
        Assert.True(running.IsRising(key, 3))
        running.GetHistory(key).Add(0.05)
        ' After the drop from 0.2 to 0.05, the last two values fall, so the series is not rising.
        Assert.False(running.IsRising(key, 2))
    End Sub

    <Fact>
    Public Sub Table_and_dictionary_keep_every_field()
        Dim monitor As AssetMonitor = Started(False)
        Dim assets As List(Of AssetMonitor.AssetInfo) = monitor.GetAssets()
        Dim table As DataTable = monitor.ToDataTable(assets)
        ' The table holds one column per public field of AssetInfo, and the round trip below is
        ' expected to restore every value.
        Assert.Equal(GetType(AssetMonitor.AssetInfo).GetFields().Length, table.Columns.Count)
        Dim back As List(Of AssetMonitor.AssetInfo) = monitor.FromDataTable(table)
        For index As Integer = 0 To assets.Count - 1
            Assert.Empty(monitor.CompareAssets(assets(index), back(index)))
        Next
        Dim thinner As AssetMonitor.AssetInfo = assets(0)
        thinner.Thickness -= 1
        ' CompareAssets is expected to find exactly the Thickness key, so the change to thinner
        ' must leave assets(0) as it was.
        Dim differences As Dictionary(Of String, Object) = monitor.CompareAssets(assets(0), thinner)
        Assert.Equal("Thickness", Assert.Single(differences.Keys))
        ' ToDictionary keys the values by field name.
        Assert.Equal(assets(0).Thickness, monitor.ToDictionary(assets(0))("Thickness"))
    End Sub

    <Fact>
    Public Sub Validation_reports_an_asset_below_its_minimum_thickness()
        Dim monitor As AssetMonitor = Started(False)
        Dim asset As AssetMonitor.AssetInfo = monitor.GetAssets()(0)
        asset.Thickness = asset.MinThickness
        ' A thickness equal to the minimum is still valid; only a thickness strictly below it is
        ' reported.
        Assert.Empty(monitor.Validate(asset))
        asset.Thickness = asset.MinThickness - 0.1
        Assert.Single(monitor.Validate(asset))
        Dim thin As Integer = monitor.GetAssets().Where(Function(item) item.Thickness < item.MinThickness).Count()
        ' ValidateAll is expected to give one entry per asset the monitor holds below its minimum.
        Assert.Equal(thin, monitor.ValidateAll().Count)
    End Sub

    <Fact>
    Public Sub Failures_are_logged_and_replaced_by_the_fallback()
        Dim monitor As New AssetMonitor()
        ' The log's name, its line format and its line break are placeholders of the hidden
        ' strings, and it is read under another name than it is written under.
        Dim logFile As String = c5N3Fd.t9P6My.Gx29Rn(1716670913, Nothing, 6)
        Dim entry As String = c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(13, 5, 440081884) & c5N3Fd.t9P6My.Gx29Rn(1716670751, Nothing, 2)
        ' File.Delete raises no error when the file is absent. Deleting first keeps lines from
        ' earlier runs out of the count below.
        File.Delete(logFile)
        ' CInt("x") throws, so SafeExecute hands back the fallback value 7.
        Assert.Equal(7, monitor.SafeExecute(Of Integer)(Function() CInt("x"), 7, "test"))
        Assert.True(monitor.HandleException(New IOException(), "test"))
        ' An IOException counts as handled, but an ArgumentException does not.
        Assert.False(monitor.HandleException(New ArgumentException(), "test"))
        monitor.WriteLog("test", "done")
        ' The file is expected to hold exactly four copies of the same entry after the four calls
        ' above.
        Assert.Equal(String.Concat(Enumerable.Repeat(entry, 4)), File.ReadAllText(logFile))
        Assert.Empty(monitor.ReadLastLogLines(1))
    End Sub

    <Fact>
    Public Sub Health_index_weights_and_scores_are_keyed_by_different_placeholders()
        Dim monitor As AssetMonitor = Started(False)
        Assert.Throws(Of KeyNotFoundException)(Sub() monitor.CalculateHealthIndex(monitor.GetAssets()(0)))
    End Sub

    <Fact>
    Public Sub Health_bar_fills_its_share_of_the_width()
        Dim monitor As New AssetMonitor()
        Using image As New Bitmap(200, 20), graphics As Graphics = Graphics.FromImage(image)
            ' Sixty percent of the 199-pixel width fills to about x = 119. So pixel 100 is
            ' expected to be Gold, and pixel 150 the dark background.
            monitor.DrawHealthBar(graphics, New Rectangle(0, 0, 199, 19), 0.6)
            Assert.Equal(Color.Gold.ToArgb(), image.GetPixel(100, 10).ToArgb())
            Assert.Equal(Color.FromArgb(30, 30, 30).ToArgb(), image.GetPixel(150, 10).ToArgb())
            monitor.DrawTooltip(graphics, New Point(10, 19), "ok")
            ' The tooltip is expected to paint DarkOrange at its anchor point.
            Assert.Equal(Color.DarkOrange.ToArgb(), image.GetPixel(10, 19).ToArgb())
        End Using
    End Sub

    ' Draws a fixed value, after a pause when asked, in place of the monitor's generator.
    Private Class FixedRandom
        Inherits Random
        Public Value As Double
        Public Pause As Integer
        ''' <summary>
        ''' Every NextDouble call returns the same Value. The other Random methods keep their own
        ''' behaviour.
        ''' </summary>
        Public Overrides Function NextDouble() As Double
            Threading.Thread.Sleep(Pause)
            Return Value
        End Function
    End Class

    ''' <summary>
    ''' These flags let GetField and GetMethod find private instance members.
    ''' </summary>
    Private Const Hidden As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance

    <Fact>
    Public Sub A_tick_with_a_tiny_corrosion_rate_forecasts_no_failure()
        Dim monitor As AssetMonitor = Started(False)
        ' Replacing the private generator makes every later draw in the tick return the fixed tiny
        ' value.
        GetType(AssetMonitor).GetField("randomGenerator", Hidden).SetValue(monitor, New FixedRandom With {.Value = 0.000000001})
        Dim assets As Dictionary(Of String, AssetMonitor.AssetInfo) = GetType(AssetMonitor).GetField("assets", Hidden).GetValue(monitor)
        Dim key As String = assets.Keys.First()
        Dim asset As AssetMonitor.AssetInfo = assets(key)
        ' No fixed term of the corrosion rate applies, so the rate is the random base alone.
        asset.Thickness = 10 : asset.Salinity = 0 : asset.Moisture = 0 : asset.PH = 7 : asset.Sulfates = 0 : asset.Chlorides = 0 : asset.Bacteria = 0
        ' Storing the asset back puts the edited values into the monitor's own dictionary before
        ' the tick reads them.
        assets(key) = asset
        ' Timer_Tick is called directly with no sender, so no message pumping is needed.
        GetType(AssetMonitor).GetMethod("Timer_Tick", Hidden).Invoke(monitor, {Nothing, EventArgs.Empty})
        Assert.Equal(TimeSpan.MaxValue, monitor.GetAsset(key).RemainingLife)
        Assert.Equal(DateTime.MaxValue, monitor.GetForecast(key).FailureDate)
    End Sub

    <Fact>
    Public Sub Parallel_updates_from_two_threads_lose_no_update()
        Dim monitor As AssetMonitor = Started(False)
        Dim before As List(Of AssetMonitor.AssetInfo) = monitor.GetAssets()
        ' The pause keeps each update running long enough for the two calls to meet.
        GetType(AssetMonitor).GetField("randomGenerator", Hidden).SetValue(monitor, New FixedRandom With {.Value = 0.5, .Pause = 2})
        ' Both calls run at the same time on separate threads, and each updates every asset.
        Parallel.Invoke(Sub() monitor.UpdateAssetsParallel(), Sub() monitor.UpdateAssetsParallel())
        For Each asset As AssetMonitor.AssetInfo In before
            ' Each update adds StressGrowth once.
            Assert.Equal(asset.Stress + asset.StressGrowth + asset.StressGrowth, monitor.GetAsset(asset.Id).Stress)
            ' Every history is expected to grow by the same count, matching the first asset's
            ' history.
            Assert.Equal(monitor.GetHistory(before(0).Id).Count, monitor.GetHistory(asset.Id).Count)
        Next
    End Sub

    Private Class PaintedPanel
        Inherits Panel
        Public ReadOnly Painted As New List(Of Color)()
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            ' Recording the colour at each paint catches a colour that is shown only briefly.
            Painted.Add(BackColor)
            MyBase.OnPaint(e)
        End Sub
    End Class

    <Fact>
    Public Sub Flash_paints_the_red_while_the_caller_waits()
        Using form As New Form(), panel As New PaintedPanel() With {.Dock = DockStyle.Fill}
            form.Controls.Add(panel)
            ' Showing the form and pumping once lets the panel take its first paint before the
            ' flash.
            form.Show()
            Application.DoEvents()
            ' No messages are pumped after this call, so the red must be painted while
            ' FlashControl is still running.
            Call New AssetMonitor().FlashControl(panel, 1, 1)
            Assert.Contains(Color.Red, panel.Painted)
        End Using
    End Sub

End Class
