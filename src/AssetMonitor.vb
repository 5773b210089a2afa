''' <summary>
''' Simulates a small fleet of plant assets with randomly seeded readings and, on a two-second
''' Windows Forms timer, ages each one, scores its risk and health, raises or clears alert levels
''' and refreshes a failure forecast. Start must run once after the constructor: it builds the five
''' assets and their per-key entries, starts the timer and seeds each corrosion-rate history. Every
''' tick takes a lock on the assets dictionary and runs the update, alert, forecast and console
''' steps in that order, so each step reads values the previous step has just written. Asset records
''' are structures, so every change is made on a copy and written back under the same key. The
''' remaining public methods query that state or offer drawing, logging, statistics and DataTable
''' conversion helpers that work on the values passed to them.
''' </summary>
Public Class AssetMonitor
    ''' <summary>
    ''' Keyed by asset id, and also the lock object for Timer_Tick and UpdateAssetsParallel.
    ''' AssetInfo is a structure, so assets(key) yields a copy, and a change is lost unless the copy
    ''' is stored back with assets(key) = asset.
    ''' </summary>
    Private assets As New Dictionary(Of String, AssetInfo)()
    ''' <summary>
    ''' Per-key thresholds. InitThresholds seeds one entry per asset with defaultThreshold, and only
    ''' SetThreshold changes them afterwards; SetThreshold also accepts keys that are not assets.
    ''' </summary>
    Private thresholds As New Dictionary(Of String, Double)()
    ''' <summary>
    ''' Set once when Start finishes its setup and again at the end of every tick, inside the lock.
    ''' </summary>
    Private lastUpdate As DateTime
    Private forecasts As New Dictionary(Of String, Forecast)()
    ''' <summary>
    ''' Fallback threshold: InitThresholds copies it to every asset, and GetThreshold returns it for
    ''' a key with no entry.
    ''' </summary>
    Private defaultThreshold As Double = 0.1
    ''' <summary>
    ''' UpdateAsset trims each history against this bound, and FillHistory uses it for the seed
    ''' count.
    ''' </summary>
    Private historySize As Integer = 30
    ''' <summary>
    ''' One generator shared by CreateAsset, FillHistory, UpdateAsset and CalculateCorrosionRate.
    ''' After Start, every use of it happens under the assets lock.
    ''' </summary>
    Private randomGenerator As New Random()
    ''' <summary>
    ''' Alert state per asset. SetAlertState sets it from the alert level on every tick, and
    ''' GetState reads it.
    ''' </summary>
    Private states As New Dictionary(Of String, AssetState)()
    Private thresholdValues As New Dictionary(Of String, Double)()
    Private baselineValues As New Dictionary(Of String, Double)()
    Private lastServiceDates As New Dictionary(Of String, DateTime)()
    Private nextServiceDates As New Dictionary(Of String, DateTime)()
    Private temperatureValues As New Dictionary(Of String, Double)()
    Private pressureValues As New Dictionary(Of String, Double)()
    Private statusTexts As New Dictionary(Of String, String)()
    Private maintenanceFlags As New Dictionary(Of String, Boolean)()
    Private vibrationValues As New Dictionary(Of String, Double)()
    Private loadValues As New Dictionary(Of String, Double)()
    Private cycleCounts As New Dictionary(Of String, Integer)()
    Private errorCounts As New Dictionary(Of String, Integer)()
    Private lastAlarmDates As New Dictionary(Of String, DateTime)()
    Private maintenanceHistory As New Dictionary(Of String, List(Of MaintenanceRecord))()
    Private lastInspectionDates As New Dictionary(Of String, DateTime)()
    Private efficiencyValues As New Dictionary(Of String, Double)()
    Private powerValues As New Dictionary(Of String, Double)()
    Private alarmFlags As New Dictionary(Of String, Boolean)()
    Private currentValues As New Dictionary(Of String, Double)()
    Private priorityLevels As New Dictionary(Of String, Integer)()
    Private criticalFlags As New Dictionary(Of String, Boolean)()
    Private voltageValues As New Dictionary(Of String, Double)()
    Private humidityValues As New Dictionary(Of String, Double)()
    Private speedValues As New Dictionary(Of String, Double)()
    Private wearValues As New Dictionary(Of String, Double)()
    Private noiseValues As New Dictionary(Of String, Double)()
    Private flowValues As New Dictionary(Of String, Double)()
    Private levelValues As New Dictionary(Of String, Double)()
    Private torqueValues As New Dictionary(Of String, Double)()
    Private frequencyValues As New Dictionary(Of String, Double)()
    Private costValues As New Dictionary(Of String, Double)()
    Private smoothedValues As New Dictionary(Of String, Double)()
    Private forecastValues As New Dictionary(Of String, Double)()
    Private lastUpdateDates As New Dictionary(Of String, DateTime)()
    Private restartCounts As New Dictionary(Of String, Integer)()
    Private installationDates As New Dictionary(Of String, DateTime)()
    Private ratingValues As New Dictionary(Of String, Integer)()
    Private onlineFlags As New Dictionary(Of String, Boolean)()
    Private locationTexts As New Dictionary(Of String, String)()
    ''' <summary>
    ''' Holds the owner, the timer and its interval, the per-key corrosion-rate histories, the set
    ''' of alerted keys and the weak-reference cache, alongside the other collections the
    ''' constructor creates.
    ''' </summary>
    Private store As New c5N3Fd.g9ZWr3.Kn0i3C.AssetMonitorState()

    Public Enum AssetKind
        Pipe
        Valve
        Pump
        Tank
        Boiler
        Compressor
        Motor
        Heater
        Turbine
        Sensor
    End Enum

    ''' <summary>
    ''' Declared without explicit values, so Normal is 0, Watch 1, Warning 2, Critical 3 and Offline
    ''' 4. The alert code produces only the first four.
    ''' </summary>
    Public Enum AssetState
        Normal
        Watch
        Warning
        Critical
        Offline
    End Enum

    ''' <summary>
    ''' A mutable structure, so assigning it, passing it ByVal or reading it from the dictionary
    ''' copies every field. Nothing yields the default record, with zero numbers, Nothing strings,
    ''' DateTime.MinValue dates and an empty Color. A new public field is picked up by ToDictionary,
    ''' ToDataTable, FromDataTable and CompareAssets with no further change, since they read the
    ''' fields by reflection.
    ''' </summary>
    Public Structure AssetInfo
        Public Id As String
        Public Category As String
        Public Capacity As Double
        Public Quantity As Double
        Public Model As String
        Public InstalledOn As DateTime
        Public WarrantyEnd As DateTime
        Public Load As Double
        Public Temperature As Double
        Public Location As String
        Public InService As Boolean
        Public LastMaintenance As DateTime
        Public Thickness As Double
        Public MinThickness As Double
        Public Criticality As Integer
        Public ServiceCount As Integer
        Public Efficiency As Double
        Public LastCheck As DateTime
        Public CycleCount As Integer
        Public Health As Double
        Public RemainingLife As TimeSpan
        Public Flow As Double
        Public RatedFlow As Double
        Public OperatingHours As Integer
        Public FaultInjected As Boolean
        Public Vibration As Double
        Public Priority As Integer
        Public Active As Boolean
        Public Offset As Double
        Public Humidity As Double
        Public LoadPercent As Double
        Public Noise As Double
        Public Speed As Double
        Public Pressure As Double
        Public Salinity As Double
        Public Moisture As Double
        Public PH As Double
        Public Conductivity As Double
        Public FlowRate As Double
        Public Chlorides As Double
        Public Oxygen As Double
        Public Sulfates As Double
        Public Velocity As Double
        Public Bacteria As Integer
        Public CorrosionRate As Double
        Public Stress As Double
        Public StressGrowth As Double
        Public BuiltOn As DateTime
        Public SerialNumber As Integer
        Public NextInspection As DateTime
        Public Risk As Double
        Public Recommendation As String
        Public RiskClass As Integer
        Public StatusColor As System.Drawing.Color
        Public AlarmActive As Boolean
        Public AlarmLevel As Integer
        Public AlarmText As String
        Public AlarmTime As DateTime
    End Structure

    ''' <summary>
    ''' UpdateForecast builds this snapshot each tick from the asset's Risk, RemainingLife and
    ''' Recommendation. Until the first tick, each entry is the default value, with FailureDate at
    ''' DateTime.MinValue.
    ''' </summary>
    Public Structure Forecast
        Public AssetId As String
        Public FailureDate As DateTime
        Public Risk As Double
        Public RemainingLife As TimeSpan
        Public Recommendation As String
    End Structure

    Public Structure MaintenanceRecord
        Public [Date] As DateTime
        Public Description As String
        Public Cost As Decimal
        Public Technician As String
    End Structure

    ''' <summary>
    ''' Creates the store's collections, so Histories, AlertedKeys and AssetCache exist before
    ''' Start, the tick methods and the cache methods use them.
    ''' </summary>
    Public Sub New()
        store.Histories = New Dictionary(Of String, List(Of Double))()
        store.TimerInterval = 2000
        store.AlertedKeys = New HashSet(Of String)()
        store.v = New Dictionary(Of String, String)()
        store.O = New Dictionary(Of String, String)()
        store.m = New Dictionary(Of String, DateTime)()
        store.X = New Dictionary(Of String, Double)()
        store.G = New Dictionary(Of String, Integer)()
        store.W = New Dictionary(Of String, DateTime)()
        store.F = New Dictionary(Of String, Double)()
        store.S = New Dictionary(Of String, TimeSpan)()
        store.N = New Dictionary(Of String, Integer)()
        store.L = New Dictionary(Of String, Double)()
        store.k = New Dictionary(Of String, Double)()
        store.j = New Dictionary(Of String, Double)()
        store.D = New Dictionary(Of String, Double)()
        store.Q = New Dictionary(Of String, Double)()
        store.t = New Dictionary(Of String, Integer)()
        store.H = New Dictionary(Of String, Double)()
        store.u = New Dictionary(Of String, Double)()
        store.e = New Dictionary(Of String, String)()
        store.Y = New Dictionary(Of String, System.Drawing.Color)()
        store.c = New Dictionary(Of String, Integer)()
        store.Z = New Dictionary(Of String, DateTime)()
        store.AssetCache = New Dictionary(Of String, WeakReference)()
    End Sub

    ''' <summary>
    ''' Call this only once: a second call would Add the same keys again and throw
    ''' ArgumentException. The order matters because InitThresholds and FillHistory walk
    ''' assets.Keys, and FillHistory needs the lists that CreateAssets adds. The Windows Forms timer
    ''' raises Tick through the message loop, so when Start runs on the UI thread the first tick
    ''' cannot run until Start returns and the histories are filled.
    ''' </summary>
    Public Sub Start(ByVal owner As Object)
        store.Owner = owner
        CreateAssets()
        InitThresholds()
        StartTimer()
        lastUpdate = DateTime.Now
        FillHistory()
    End Sub

    ''' <summary>
    ''' Registers each of the five ids in every per-key collection at once, so later code can index
    ''' assets, Histories, forecasts and states by any asset key without checking. Each key also
    ''' goes into AlertedKeys, so IsAlerted is True for every asset until the first tick's
    ''' CheckAlerts clears those at risk 0.3 or less.
    ''' </summary>
    Private Sub CreateAssets()
        For Each key As String In New String() {c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(MainWindow.Mo06Gz), 2, Nothing, 1371688723), c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(18, 2, 440080768), c5N3Fd.t9P6My.Gx29Rn(1716671248, Nothing, 4), c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(7L, 658950506, 5), c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(2, "S"c, 72482310)}
            ' Add throws ArgumentException if two of the ids are equal.
            assets.Add(key, CreateAsset(key))
            ' The history starts empty, and FillHistory seeds it after the timer has been started.
            store.Histories.Add(key, New List(Of Double)())
            ' Nothing stores the default Forecast, which UpdateForecast fills on the first tick.
            forecasts.Add(key, Nothing)
            states.Add(key, AssetState.Normal)
            store.AlertedKeys.Add(key)
        Next key
    End Sub

    ''' <summary>
    ''' Builds a record with random readings. Random.Next(min, max) excludes max, so Capacity runs
    ''' from 50 to 1199 and Criticality from 1 to 5. The Health, Risk, RemainingLife and
    ''' CorrosionRate set here are replaced by UpdateAsset on the first tick.
    ''' </summary>
    Private Function CreateAsset(ByVal id As String) As AssetInfo
        Dim asset As New AssetInfo
        asset.Id = id
        asset.Category = If(randomGenerator.Next(2) = 0, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(13L, 658950627, 1), c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(12L, 658950559, 7))
        asset.Capacity = randomGenerator.Next(50, 1200)
        asset.Quantity = randomGenerator.Next(1, 100)
        asset.Model = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(6, "o"c, 72482313) & randomGenerator.Next(1, 10)
        asset.InstalledOn = DateTime.Now.AddDays(-randomGenerator.Next(1, 365))
        asset.WarrantyEnd = DateTime.Now.AddDays(randomGenerator.Next(30, 700))
        asset.Load = randomGenerator.Next(500, 2000)
        asset.Temperature = randomGenerator.Next(20, 300)
        ' The first draw picks the first location one time in three; otherwise a second, even draw
        ' splits the rest, so each of the three locations has a one-in-three chance.
        asset.Location = If(randomGenerator.Next(3) = 0, c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(5, 3, 440080955), If(randomGenerator.Next(2) = 0, c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(26, 7, 440080965), c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(29, 1, 440081315)))
        asset.InService = (randomGenerator.Next(2) = 0)
        asset.LastMaintenance = DateTime.Now.AddDays(-randomGenerator.Next(1, 90))
        ' Thickness falls between 2 and 12 against a MinThickness of 2.5, so about one asset in
        ' twenty (0.5 of the 10-unit range) starts below the minimum. Such an asset gets the
        ' thickness penalties and zero remaining life from the first tick.
        asset.Thickness = randomGenerator.NextDouble() * 10 + 2
        asset.MinThickness = 2.5
        asset.Criticality = randomGenerator.Next(1, 6)
        asset.Health = randomGenerator.NextDouble()
        asset.RemainingLife = TimeSpan.FromDays(randomGenerator.Next(30, 3000))
        asset.Flow = randomGenerator.NextDouble() * 200
        asset.RatedFlow = 250
        ' CalculateRisk adds 0.15 above 80000 hours, so roughly one asset in five starts with that
        ' term (19999 of the 99000 possible values).
        asset.OperatingHours = randomGenerator.Next(1000, 100000)
        asset.FaultInjected = False
        asset.Vibration = randomGenerator.NextDouble() * 10
        asset.Priority = randomGenerator.Next(1, 6)
        asset.Active = True
        asset.Offset = -1.5
        asset.Humidity = randomGenerator.NextDouble() * 100
        asset.LoadPercent = randomGenerator.NextDouble() * 100
        asset.Noise = randomGenerator.NextDouble() * 50
        asset.Speed = randomGenerator.Next(500, 2000)
        asset.Pressure = 14.7
        asset.Salinity = randomGenerator.NextDouble() * 5
        asset.Moisture = randomGenerator.NextDouble()
        ' pH spans 0 to 14. Below 4 or above 10 it adds risk and lowers health, and below 5 it
        ' raises the corrosion rate.
        asset.PH = randomGenerator.NextDouble() * 14
        asset.Conductivity = randomGenerator.NextDouble() * 10000
        asset.FlowRate = randomGenerator.NextDouble() * 5000
        asset.Chlorides = randomGenerator.NextDouble() * 100
        asset.Oxygen = randomGenerator.NextDouble() * 5
        asset.Sulfates = randomGenerator.NextDouble() * 50
        asset.Velocity = randomGenerator.NextDouble() * 3.5
        asset.Bacteria = randomGenerator.Next(0, 1000)
        asset.CorrosionRate = randomGenerator.NextDouble() * 0.2
        asset.Stress = randomGenerator.NextDouble() * 1
        asset.StressGrowth = randomGenerator.NextDouble() * 0.01
        asset.BuiltOn = DateTime.Now.AddDays(-randomGenerator.Next(1, 3650))
        asset.SerialNumber = randomGenerator.Next(1000, 100000)
        asset.NextInspection = DateTime.Now.AddDays(randomGenerator.Next(1, 3650))
        asset.Risk = randomGenerator.NextDouble()
        asset.Recommendation = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, ChrW(&H89), 72482016)
        asset.RiskClass = randomGenerator.Next(1, 6)
        asset.StatusColor = System.Drawing.Color.Green
        asset.AlarmActive = False
        asset.AlarmLevel = 0
        asset.AlarmText = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(4, "´"c, 72482021)
        asset.AlarmTime = DateTime.MinValue
        Return asset
    End Function

    ''' <summary>
    ''' Gives every current asset the default threshold. It must follow CreateAssets, so that
    ''' assets.Keys is already filled.
    ''' </summary>
    Private Sub InitThresholds()
        For Each key As String In assets.Keys
            thresholds(key) = defaultThreshold
        Next key
    End Sub

    Private Sub StartTimer()
        ' A Windows Forms timer raises Tick on the thread that runs the message loop, so two ticks
        ' never run at the same time.
        store.Timer = New System.Windows.Forms.Timer()
        ' store.TimerInterval is set to 2000 in the constructor, so ticks are two seconds apart.
        ' The constructor must therefore run before StartTimer.
        store.Timer.Interval = store.TimerInterval
        AddHandler store.Timer.Tick, AddressOf Timer_Tick
        store.Timer.Start()
    End Sub

    ''' <summary>
    ''' Seeds each history with small random rates from 0 up to 0.2, so the prediction methods have
    ''' points before the first tick. The loop runs from 0 to count inclusive, so each list starts
    ''' with historySize + 1 values: 31 with the default size.
    ''' </summary>
    Private Sub FillHistory()
        For Each key As String In assets.Keys
            Dim count As Integer = historySize
            For index As Integer = 0 To count
                store.Histories(key).Add(randomGenerator.NextDouble() * 0.2)
            Next index
        Next key
    End Sub

    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' UpdateAssetsParallel takes the same lock, so no worker writes assets, the histories or
        ' randomGenerator while a tick runs.
        SyncLock assets
            ' Order matters. UpdateAssets recomputes Risk and RemainingLife, CheckAlerts then
            ' reads the new Risk, and UpdateForecasts copies the new RemainingLife. Moving a step
            ' earlier would make it use the previous tick's values.
            UpdateAssets()
            CheckAlerts()
            UpdateForecasts()
            RefreshOwner()
            PrintStatus()
            lastUpdate = DateTime.Now
        End SyncLock
    End Sub

    Private Sub UpdateAssets()
        ' Walks a copy of the keys, because UpdateAsset stores each changed record back into
        ' assets during the loop.
        For Each key As String In assets.Keys.ToList()
            UpdateAsset(key)
        Next key
    End Sub

    ''' <summary>
    ''' Ages one asset by one tick. Thickness drops by 0 to 0.005 (0.0025 on average), Vibration
    ''' moves by up to ±0.25, and Stress grows by its fixed StressGrowth. With a margin of 1.0 above
    ''' MinThickness, reaching the minimum takes 400 ticks on average, about 13 minutes at two
    ''' seconds a tick.
    ''' </summary>
    Private Sub UpdateAsset(ByVal key As String)
        Dim asset As AssetInfo = assets(key)
        asset.Thickness -= randomGenerator.NextDouble() * 0.005
        asset.Vibration += (randomGenerator.NextDouble() - 0.5) * 0.5
        ' Stress starts below 1 and grows by at most 0.01 a tick, so its above-2 risk term needs
        ' at least 100 ticks to appear.
        asset.Stress += asset.StressGrowth
        ' Risk, Health and RemainingLife read the fields already changed above, so these lines
        ' must come after those three updates.
        asset.Risk = CalculateRisk(asset)
        asset.Health = CalculateHealth(asset)
        ' CalculateRemainingLife and the next line each call CalculateCorrosionRate, which draws a
        ' new random base on every call. The stored CorrosionRate is therefore a separate draw
        ' from the rate behind RemainingLife.
        asset.RemainingLife = CalculateRemainingLife(asset)
        asset.CorrosionRate = CalculateCorrosionRate(asset)
        ' Only vibration drives this alarm. The Else branch clears any alarm set since the last
        ' tick, including one from SimulateFault, unless vibration is still above 8. When the
        ' alarm is cleared, AlarmTime keeps the time of the last alarm.
        If asset.Vibration > 8 Then
            asset.AlarmActive = True
            asset.AlarmLevel = 3
            asset.AlarmText = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(15L, 658950856, 5)
            asset.AlarmTime = DateTime.Now
        Else
            asset.AlarmActive = False
            asset.AlarmLevel = 0
            asset.AlarmText = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, ChrW(&H85), 72482017)
        End If
        ' Writes the modified copy back; without this line every change above would be lost,
        ' because asset is a copy.
        assets(key) = asset
        ' The history holds corrosion rates, oldest first, and the prediction and trend methods
        ' read it as a time series.
        store.Histories(key).Add(asset.CorrosionRate)
        ' Removes at most one oldest entry per added entry. Once FillHistory has seeded 31 values,
        ' the list therefore stays at 31 rather than falling to historySize.
        If store.Histories(key).Count > historySize Then
            store.Histories(key).RemoveAt(0)
        End If
    End Sub

    ''' <summary>
    ''' Adds a fixed weight for each condition that holds and caps the sum at 1. For example,
    ''' thickness below the minimum plus vibration above 5 gives 0.3 + 0.1 = 0.4, which is a Watch
    ''' alert. All ten conditions together sum to 1.05, and the cap brings that to 1.
    ''' </summary>
    Private Function CalculateRisk(ByVal asset As AssetInfo) As Double
        Dim risk As Double = 0
        If asset.Thickness < asset.MinThickness Then
            risk += 0.3
        End If
        If asset.Stress > 2 Then
            risk += 0.2
        End If
        If asset.OperatingHours > 80000 Then
            risk += 0.15
        End If
        If asset.Vibration > 5 Then
            risk += 0.1
        End If
        ' The maintenance term counts only for assets in service whose LastMaintenance is more
        ' than 60 days back. CreateAsset sets that date 1 to 89 days back, so the term can apply
        ' from the start.
        If asset.InService AndAlso (DateTime.Now - asset.LastMaintenance).TotalDays > 60 Then
            risk += 0.05
        End If
        If asset.PH < 4 OrElse asset.PH > 10 Then
            risk += 0.05
        End If
        If asset.Sulfates > 20 Then
            risk += 0.05
        End If
        If asset.Oxygen > 3 Then
            risk += 0.05
        End If
        If asset.Chlorides > 50 Then
            risk += 0.05
        End If
        If asset.Bacteria > 500 Then
            risk += 0.05
        End If
        Return System.Math.Min(risk, 1)
    End Function

    ''' <summary>
    ''' Uses the same ten conditions and weights as CalculateRisk but subtracts them from 1. Health
    ''' is therefore 1 minus Risk for the same record, including when all conditions hold (risk
    ''' capped at 1, health raised to 0). Keep the two lists of conditions in step when changing
    ''' either one.
    ''' </summary>
    Private Function CalculateHealth(ByVal asset As AssetInfo) As Double
        Dim health As Double = 1
        If asset.Thickness < asset.MinThickness Then
            health -= 0.3
        End If
        If asset.Stress > 2 Then
            health -= 0.2
        End If
        If asset.OperatingHours > 80000 Then
            health -= 0.15
        End If
        If asset.Vibration > 5 Then
            health -= 0.1
        End If
        If asset.InService AndAlso (DateTime.Now - asset.LastMaintenance).TotalDays > 60 Then
            health -= 0.05
        End If
        If asset.PH < 4 OrElse asset.PH > 10 Then
            health -= 0.05
        End If
        If asset.Sulfates > 20 Then
            health -= 0.05
        End If
        If asset.Oxygen > 3 Then
            health -= 0.05
        End If
        If asset.Chlorides > 50 Then
            health -= 0.05
        End If
        If asset.Bacteria > 500 Then
            health -= 0.05
        End If
        Return System.Math.Max(health, 0)
    End Function

    ''' <summary>
    ''' Divides the thickness margin by the corrosion rate per year and converts years to days at
    ''' 365 per year. For example, Thickness 5 and MinThickness 2.5 with a rate of 0.05 give 2.5 /
    ''' 0.05 = 50 years, or 18250 days. A margin of 0 or less means the minimum has been reached, so
    ''' the life is zero.
    ''' </summary>
    Private Function CalculateRemainingLife(ByVal asset As AssetInfo) As TimeSpan
        Dim margin As Double = asset.Thickness - asset.MinThickness
        If margin <= 0 Then
            Return TimeSpan.Zero
        End If
        Dim rate As Double = CalculateCorrosionRate(asset)
        ' NextDouble can return exactly 0, so the rate can be 0 only on that draw with no extra
        ' terms. A rate just above 0 is caught further down.
        If rate <= 0 Then
            Return TimeSpan.MaxValue
        End If
        Dim years As Double = margin / rate
        ' A life beyond TimeSpan's range is reported as MaxValue, the same as a zero rate.
        If years * 365 >= TimeSpan.MaxValue.TotalDays Then
            Return TimeSpan.MaxValue
        End If
        Return TimeSpan.FromDays(years * 365)
    End Function

    ''' <summary>
    ''' Gives a rate per year: a random base from 0 up to 0.05, plus fixed terms for salinity,
    ''' moisture, low pH, sulfates, chlorides and bacteria. With every term present, the result lies
    ''' from 0.13 up to just under 0.18. Each call uses a draw from randomGenerator, so it must run
    ''' under the same lock as the generator's other users.
    ''' </summary>
    Private Function CalculateCorrosionRate(ByVal asset As AssetInfo) As Double
        Dim rate As Double = randomGenerator.NextDouble() * 0.05
        If asset.Salinity > 2 Then
            rate += 0.05
        End If
        If asset.Moisture > 0.7 Then
            rate += 0.02
        End If
        If asset.PH < 5 Then
            rate += 0.03
        End If
        If asset.Sulfates > 10 Then
            rate += 0.01
        End If
        If asset.Chlorides > 30 Then
            rate += 0.01
        End If
        If asset.Bacteria > 200 Then
            rate += 0.01
        End If
        Return rate
    End Function

    ''' <summary>
    ''' Maps each asset's current Risk to an alert level: above 0.7 is 3, above 0.5 is 2, above 0.3
    ''' is 1, and anything else clears the alert. The thresholds are strict, so a risk of exactly
    ''' 0.3 clears the alert and 0.45 gives level 1 (Watch, yellow). The check runs every tick, so a
    ''' raised alert is logged again on each tick while the risk stays high.
    ''' </summary>
    Private Sub CheckAlerts()
        ' RaiseAlert and ClearAlert assign assets(key), so the keys are walked from a copy.
        For Each key As String In assets.Keys.ToList()
            Dim asset As AssetInfo = assets(key)
            If asset.Risk > 0.7 Then
                RaiseAlert(key, 3, c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Ge89Bg.Hs01Ax.m2L3P), 5, Nothing, 1371688421))
            ElseIf asset.Risk > 0.5 Then
                RaiseAlert(key, 2, c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, "Q"c, 72482800))
            ElseIf asset.Risk > 0.3 Then
                RaiseAlert(key, 1, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(14L, 658950933, 5))
            Else
                ClearAlert(key)
            End If
        Next key
    End Sub

    ''' <summary>
    ''' Marks the key as alerted, sets its state and colour from the level, and writes the message
    ''' to the console. The set holds each key once, so repeating the call on later ticks leaves it
    ''' unchanged.
    ''' </summary>
    Private Sub RaiseAlert(ByVal key As String, ByVal level As Integer, ByVal message As String)
        If Not store.AlertedKeys.Contains(key) Then
            store.AlertedKeys.Add(key)
        End If
        SetAlertState(key, level)
        LogAlert(key, message)
    End Sub

    ''' <summary>
    ''' Removes the key from the alerted set and resets its state to Normal and its colour to green.
    ''' </summary>
    Private Sub ClearAlert(ByVal key As String)
        If store.AlertedKeys.Contains(key) Then
            store.AlertedKeys.Remove(key)
        End If
        SetAlertState(key, 0)
    End Sub

    Private Sub SetAlertState(ByVal key As String, ByVal level As Integer)
        ' AssetState's order (Normal, Watch, Warning, Critical) is the alert level's order.
        states(key) = CType(level, AssetState)
        ' The colour lives in the structure, so the record is read, changed and stored back.
        Dim asset As AssetInfo = assets(key)
        asset.StatusColor = GetLevelColor(level)
        assets(key) = asset
    End Sub

    ''' <summary>
    ''' Levels 1, 2 and 3 map to yellow, orange and red. Level 0 and any other value fall to green,
    ''' which matches the Normal state.
    ''' </summary>
    Private Function GetLevelColor(ByVal level As Integer) As System.Drawing.Color
        Dim color As System.Drawing.Color
        Select Case level
            Case 1
                color = System.Drawing.Color.Yellow
            Case 2
                color = System.Drawing.Color.Orange
            Case 3
                color = System.Drawing.Color.Red
            Case Else
                color = System.Drawing.Color.Green
        End Select
        Return color
    End Function

    ''' <summary>
    ''' Writes to the console only; the file loggers are WriteAlarmLog and WriteLog.
    ''' </summary>
    Private Sub LogAlert(ByVal key As String, ByVal message As String)
        Console.WriteLine(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(MainWindow), 6, Nothing, 1371688335), key, message))
    End Sub

    ''' <summary>
    ''' Only forecasts is written here, so the keys of assets can be walked directly.
    ''' </summary>
    Private Sub UpdateForecasts()
        For Each key As String In assets.Keys
            UpdateForecast(key)
        Next key
    End Sub

    ''' <summary>
    ''' Copies Risk, RemainingLife and Recommendation from the record UpdateAsset has just stored,
    ''' and derives FailureDate from them. A zero remaining life gives a failure date of now.
    ''' </summary>
    Private Sub UpdateForecast(ByVal key As String)
        Dim asset As AssetInfo = assets(key)
        Dim item As Forecast = forecasts(key)
        item.AssetId = key
        item.Risk = asset.Risk
        item.RemainingLife = asset.RemainingLife
        ' The failure date is the current time plus the remaining life computed on this tick, so
        ' it moves every time the update runs. A life that reaches past DateTime's range gives
        ' MaxValue.
        Dim now As DateTime = DateTime.Now
        item.FailureDate = If(asset.RemainingLife >= DateTime.MaxValue - now, DateTime.MaxValue, now.Add(asset.RemainingLife))
        item.Recommendation = asset.Recommendation
        forecasts(key) = item
    End Sub

    Private Sub RefreshOwner()
        If store.Owner IsNot Nothing Then
            Dim state As New Object()
        End If
    End Sub

    ''' <summary>
    ''' Prints one line per asset each tick, passing the id, Health, Thickness and Risk as format
    ''' arguments in that order.
    ''' </summary>
    Private Sub PrintStatus()
        For Each key As String In assets.Keys
            Dim asset As AssetInfo = assets(key)
            Console.WriteLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(19, 2, 440080913), key, asset.Health, asset.Thickness, asset.Risk))
        Next key
    End Sub

    ''' <summary>
    ''' Returns copies of the records in dictionary order; changing them does not change the
    ''' monitor.
    ''' </summary>
    Public Function GetAssets() As List(Of AssetInfo)
        Return assets.Values.ToList()
    End Function

    ''' <summary>
    ''' An unknown key yields the default AssetInfo, with Id Nothing and every number zero, rather
    ''' than an exception. Callers such as PredictThickness then compute from those zeros.
    ''' </summary>
    Public Function GetAsset(ByVal key As String) As AssetInfo
        Return If(assets.ContainsKey(key), assets(key), Nothing)
    End Function

    ''' <summary>
    ''' Unknown keys report Normal, the same as a known asset with no alert.
    ''' </summary>
    Public Function GetState(ByVal key As String) As AssetState
        Return If(states.ContainsKey(key), states(key), AssetState.Normal)
    End Function

    ''' <summary>
    ''' An unknown key, or a known key before the first tick, gives a default Forecast with
    ''' FailureDate at DateTime.MinValue.
    ''' </summary>
    Public Function GetForecast(ByVal key As String) As Forecast
        Return If(forecasts.ContainsKey(key), forecasts(key), Nothing)
    End Function

    ''' <summary>
    ''' For a known key this returns the stored list itself, so a caller that adds or removes items
    ''' changes the history that later ticks use. An unknown key gets a new empty list on each call.
    ''' </summary>
    Public Function GetHistory(ByVal key As String) As List(Of Double)
        Return If(store.Histories.ContainsKey(key), store.Histories(key), New List(Of Double)())
    End Function

    ''' <summary>
    ''' Falls back to defaultThreshold for keys with no entry.
    ''' </summary>
    Public Function GetThreshold(ByVal key As String) As Double
        Return If(thresholds.ContainsKey(key), thresholds(key), defaultThreshold)
    End Function

    ''' <summary>
    ''' Adds the key if it is missing or replaces its value; the key need not belong to an asset.
    ''' </summary>
    Public Sub SetThreshold(ByVal key As String, ByVal value As Double)
        If thresholds.ContainsKey(key) Then
            thresholds(key) = value
        Else
            thresholds.Add(key, value)
        End If
    End Sub

    ''' <summary>
    ''' Before the first tick every asset is in the set, because CreateAssets adds each key.
    ''' </summary>
    Public Function IsAlerted(ByVal key As String) As Boolean
        Return store.AlertedKeys.Contains(key)
    End Function

    ''' <summary>
    ''' Unknown keys give 0, the same value CreateAsset leaves in ServiceCount.
    ''' </summary>
    Public Function GetServiceCount(ByVal key As String) As Integer
        Return If(assets.ContainsKey(key), assets(key).ServiceCount, 0)
    End Function

    Public Function GetRecommendation(ByVal key As String) As String
        Return If(assets.ContainsKey(key), assets(key).Recommendation, c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, ChrW(&H15), 72482016))
    End Function

    ''' <summary>
    ''' Green is both CreateAsset's starting colour and the fallback for unknown keys.
    ''' </summary>
    Public Function GetStatusColor(ByVal key As String) As System.Drawing.Color
        Return If(assets.ContainsKey(key), assets(key).StatusColor, System.Drawing.Color.Green)
    End Function

    Public Function GetCriticalAssets() As List(Of String)
        Dim result As New List(Of String)()
        For Each key As String In assets.Keys
            ' Critical is the top alert level of CheckAlerts, a risk above 0.7.
            If assets(key).Risk > 0.7 Then result.Add(key)
        Next key
        Return result
    End Function

    ''' <summary>
    ''' Smooths the corrosion-rate history exponentially, with s(0) = h(0) and s(i) = alpha·h(i) +
    ''' (1 − alpha)·s(i − 1), then divides the thickness margin by the mean of all smoothed values
    ''' to get years. For example, alpha 0.5 on [0.1, 0.2] gives [0.1, 0.15]. A margin of 1.5 with a
    ''' mean rate of 0.05 gives 30 years, or 10950 days from now. Alpha 1 uses the raw rates, and
    ''' alpha 0 repeats the first one.
    ''' </summary>
    Public Function PredictFailureDateSmoothed(ByVal key As String, ByVal alpha As Double) As DateTime
        Dim history As List(Of Double) = GetHistory(key)
        ' At least five points are needed. An unknown key gets an empty list from GetHistory and
        ' so returns MaxValue here, before GetAsset is reached.
        If history Is Nothing OrElse history.Count < 5 Then
            Return DateTime.MaxValue
        End If
        Dim smoothed As Double() = New Double(history.Count - 1) {}
        smoothed(0) = history(0)
        For index As Integer = 1 To history.Count - 1
            smoothed(index) = alpha * history(index) + (1 - alpha) * smoothed(index - 1)
        Next index
        Dim averageRate As Double = smoothed.Average()
        Dim asset As AssetInfo = GetAsset(key)
        Dim margin As Double = asset.Thickness - asset.MinThickness
        ' A margin of zero or less means the minimum thickness is already reached, so the date is
        ' now.
        If margin <= 0 Then
            Return DateTime.Now
        End If
        ' If every smoothed value is 0, this is positive infinity, which the range check below
        ' turns into MaxValue.
        Dim years As Double = margin / averageRate
        ' A date past DateTime's range is reported as MaxValue, the same as too short a history.
        Dim now As DateTime = DateTime.Now
        If years * 365 >= (DateTime.MaxValue - now).TotalDays Then
            Return DateTime.MaxValue
        End If
        Return now.AddDays(years * 365)
    End Function

    ''' <summary>
    ''' Fits a least-squares line to the history, with the index as x and the stored value as y,
    ''' then divides the thickness margin by the slope and uses the quotient as days. For example,
    ''' [0.1, 0.2, 0.3] gives n = 3, Σx = 3, Σy = 0.6, Σxy = 0.8, Σx² = 5 and slope (2.4 − 1.8) /
    ''' (15 − 9) = 0.1, so a margin of 1.5 yields 15 days.
    ''' </summary>
    Public Function PredictFailureDate(ByVal key As String) As DateTime
        Dim points As List(Of Tuple(Of Integer, Double)) = GetHistory(key).Select(Function(value, index) New Tuple(Of Integer, Double)(index, value)).ToList()
        ' With at least two distinct indices the denominator n·Σx² − (Σx)² is positive; this check
        ' asks for three points.
        If points.Count < 3 Then
            Return DateTime.MaxValue
        End If
        Dim count As Integer = points.Count
        Dim sumX As Integer = points.Sum(Function(point) point.Item1)
        Dim sumY As Double = points.Sum(Function(point) point.Item2)
        Dim sumXY As Double = points.Sum(Function(point) point.Item1 * point.Item2)
        Dim sumXX As Integer = points.Sum(Function(point) point.Item1 * point.Item1)
        ' In Visual Basic, sumX ^ 2 is a Double, so the denominator is computed in floating point
        ' while the index sums stay Integer.
        Dim slope As Double = (count * sumXY - sumX * sumY) / (count * sumXX - sumX ^ 2)
        Dim intercept As Double = (sumY - slope * sumX) / count
        Dim asset As AssetInfo = GetAsset(key)
        Dim current As Double = asset.Thickness
        Dim minimum As Double = asset.MinThickness
        ' A flat or falling slope never reaches the minimum, so MaxValue is returned. A rising
        ' slope with a margin already at or below zero gives zero or negative days, which means a
        ' date at or before now.
        If slope <= 0 Then
            Return DateTime.MaxValue
        End If
        Dim days As Double = (current - minimum) / slope
        ' A date past DateTime's range is reported as MaxValue, the same as a flat slope.
        Dim now As DateTime = DateTime.Now
        If days >= (DateTime.MaxValue - now).TotalDays Then
            Return DateTime.MaxValue
        End If
        Return now.AddDays(days)
    End Function

    ''' <summary>
    ''' Fills the bounds dark grey, overlays a bar whose width is value times the full width in the
    ''' colour GetHealthColor picks, then draws the outline. On a 200-pixel bar, value 0.5 fills 100
    ''' pixels. The value is expected to lie from 0 to 1, the range Health is kept in.
    ''' </summary>
    Public Sub DrawHealthBar(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal value As Double)
        Using backBrush As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(30, 30, 30)), fillBrush = New System.Drawing.SolidBrush(GetHealthColor(value))
            Using borderPen = New System.Drawing.Pen(System.Drawing.Color.WhiteSmoke)
                g.FillRectangle(backBrush, bounds)
                Dim width As Integer = CInt(bounds.Width * value)
                g.FillRectangle(fillBrush, New System.Drawing.Rectangle(bounds.Location, New System.Drawing.Size(width, bounds.Height)))
                g.DrawRectangle(borderPen, bounds)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The bands are: 0.8 and up is lime green, 0.5 up to 0.8 is gold, and anything lower,
    ''' including negatives, is red. So 0.79 is gold.
    ''' </summary>
    Public Function GetHealthColor(ByVal value As Double) As System.Drawing.Color
        Dim color As System.Drawing.Color
        If value >= 0.8 Then
            color = System.Drawing.Color.LimeGreen
        ElseIf value >= 0.5 Then
            color = System.Drawing.Color.Gold
        Else
            color = System.Drawing.Color.Red
        End If
        Return color
    End Function

    ''' <summary>
    ''' Sizes a box to the measured text plus 5 pixels of padding on each side, and places it so its
    ''' bottom edge sits padding pixels below location. For text measuring 60 × 13, the box is 70 ×
    ''' 23, with its top 18 pixels above location.Y. The background has alpha 200, so whatever lies
    ''' beneath shows through faintly.
    ''' </summary>
    Public Sub DrawTooltip(ByVal g As Graphics, ByVal location As Point, ByVal text As String)
        Dim textSize As System.Drawing.SizeF = g.MeasureString(text, System.Drawing.SystemFonts.DefaultFont)
        Dim padding As Integer = 5
        Dim box As New System.Drawing.Rectangle(location.X, location.Y - CInt(textSize.Height) - padding, CInt(textSize.Width) + padding * 2, CInt(textSize.Height) + padding * 2)
        Using backBrush As New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(200, 30, 30, 30)), textBrush = New System.Drawing.SolidBrush(System.Drawing.Color.LightYellow)
            Using borderPen As New System.Drawing.Pen(System.Drawing.Color.DarkOrange)
                g.FillRectangle(backBrush, box)
                g.DrawRectangle(borderPen, box)
                g.DrawString(text, System.Drawing.SystemFonts.DefaultFont, textBrush, box.X + padding, box.Y + padding)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Plays three half-second tones rising from 800 to 1200 Hz. Console.Beep blocks, so the call
    ''' takes about 1.5 seconds on the calling thread.
    ''' </summary>
    Public Sub PlayAlarm(ByVal key As String)
        Console.Beep(800, 500)
        Console.Beep(1000, 500)
        Console.Beep(1200, 500)
    End Sub

    ''' <summary>
    ''' Appends one line to a log file; the True argument to WriteAllText appends rather than
    ''' overwrites. The format arguments are the time, then the message, then the key.
    ''' </summary>
    Public Sub WriteAlarmLog(ByVal key As String, ByVal message As String)
        Dim line As String = String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(2, ChrW(&H1D), 72480866), DateTime.Now, message, key)
        My.Computer.FileSystem.WriteAllText(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(g6B2Gj), 3, Nothing, 1371688363), line & c5N3Fd.t9P6My.Gx29Rn(1716670751, Nothing, 2), True)
    End Sub

    ''' <summary>
    ''' Writes a prefixed line to the console; CheckOverdue uses it for its notice.
    ''' </summary>
    Public Sub WriteHeader(ByVal text As String)
        Console.WriteLine(c5N3Fd.t9P6My.Gx29Rn(1716670744, Nothing, 8) & text)
    End Sub

    ''' <summary>
    ''' A trailing moving average: each output is the mean of up to window values ending at that
    ''' index, so the first window − 1 outputs average fewer values. For [2, 4, 6, 8] with window 3,
    ''' the result is [2, 3, 4, 6]. window must be at least 1, because with 0 or less the range is
    ''' empty and Average throws InvalidOperationException. An empty input gives an empty list.
    ''' </summary>
    Public Function MovingAverage(ByVal values As List(Of Double), ByVal window As Integer) As List(Of Double)
        Dim result As New List(Of Double)()
        Dim last As Integer = values.Count - 1
        For index As Integer = 0 To last
            Dim start As Integer = Math.Max(0, index - window + 1)
            Dim count As Integer = Math.Min(window, index + 1)
            Dim average As Double = values.GetRange(start, count).Average()
            result.Add(average)
        Next index
        Return result
    End Function

    ''' <summary>
    ''' Over every pair of positions, counts later values above earlier ones minus those below (the
    ''' Mann–Kendall S statistic), applies a continuity correction, and compares the z-score with
    ''' 1.96. Ties add nothing, and the variance has no tie correction. Five strictly rising values
    ''' give S = 10, variance 16.67 and z = 9 / 4.08 = 2.2, which is a trend; four give z = 5 / 2.94
    ''' = 1.7, which is not. With fewer than two values, S is 0 and the result is False.
    ''' </summary>
    Public Function HasTrend(ByVal values As List(Of Double)) As Boolean
        Dim count As Integer = values.Count
        Dim score As Integer = 0
        For first As Integer = 0 To count - 2
            For second As Integer = first + 1 To count - 1
                If values(second) > values(first) Then
                    score += 1
                ElseIf values(second) < values(first) Then
                    score -= 1
                End If
            Next second
        Next first
        Dim variance As Double = CDbl(count * (count - 1) * (2 * count + 5)) / 18
        Dim z As Double = If(score > 0, CDbl(score - 1) / System.Math.Sqrt(variance), If(score < 0, CDbl(score + 1) / System.Math.Sqrt(variance), 0))
        Return System.Math.Abs(z) > 1.96
    End Function

    ''' <summary>
    ''' Flags values that lie more than 1.5 interquartile ranges outside the quartiles. The
    ''' quartiles are the sorted copy's elements at Count × 0.25 and Count × 0.75, converted with
    ''' CInt, which rounds halves to even; for ten values these are the elements at 2 and 8. At
    ''' least three values are needed, because with one or two the upper index reaches Count and the
    ''' lookup throws. The returned indices refer to the original, unsorted list.
    ''' </summary>
    Public Function FindOutliers(ByVal values As List(Of Double)) As List(Of Integer)
        Dim sorted As List(Of Double) = values.OrderBy(Function(value) value).ToList()
        Dim lowerIndex As Integer = CInt(sorted.Count * 0.25)
        Dim upperIndex As Integer = CInt(sorted.Count * 0.75)
        Dim q1 As Double = sorted(lowerIndex)
        Dim q3 As Double = sorted(upperIndex)
        Dim iqr As Double = q3 - q1
        Dim lowerBound As Double = q1 - 1.5 * iqr
        Dim upperBound As Double = q3 + 1.5 * iqr
        Dim result As New List(Of Integer)()
        Dim last As Integer = values.Count - 1
        For index As Integer = 0 To last
            If values(index) < lowerBound OrElse values(index) > upperBound Then
                result.Add(index)
            End If
        Next index
        Return result
    End Function

    ''' <summary>
    ''' Every exception from Dispose is caught, so the remaining items are still disposed. A Nothing
    ''' item throws NullReferenceException inside the Try and is skipped the same way.
    ''' </summary>
    Public Sub DisposeAll(ByVal items As IEnumerable(Of System.IDisposable))
        For Each item As IDisposable In items
            Try
                item.Dispose()
            Catch ex As Exception
            End Try
        Next item
    End Sub

    ''' <summary>
    ''' Assigning a structure copies all its fields, so the result is independent of the argument;
    ''' the String fields share their immutable values.
    ''' </summary>
    Public Function CloneAsset(ByVal asset As AssetInfo) As AssetInfo
        Dim copy As AssetInfo = asset
        Return copy
    End Function

    ''' <summary>
    ''' Reads each public field by reflection into a name-to-value map. Value-type fields are boxed,
    ''' so the map holds copies taken at call time.
    ''' </summary>
    Public Function ToDictionary(ByVal asset As AssetInfo) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)()
        Dim properties As System.Reflection.FieldInfo() = GetType(AssetInfo).GetFields()
        For index As Integer = 0 To properties.Length - 1
            Dim prop As System.Reflection.FieldInfo = properties(index)
            result(prop.Name) = prop.GetValue(asset)
        Next index
        Return result
    End Function

    ''' <summary>
    ''' Scores nine aspects from 0 to 1, sums them using weights that add up to 1.0, and clamps the
    ''' total to 0..1. Each score falls linearly to zero at its limit: a Temperature of 125 against
    ''' 250 scores 0.5, and 45 days since maintenance against 90 scores 0.5. A pH of 7 scores 1 and
    ''' a pH of 4 or 10 scores 0.5; beyond that range the score is 0. Thickness scores Thickness /
    ''' (1.5 × MinThickness), capped at 1, so 3 against 2.5 scores 0.8.
    ''' </summary>
    Public Function CalculateHealthIndex(ByVal asset As AssetInfo) As Double
        Dim weights As New Dictionary(Of String, Double) From {
            {c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(11, 2, 440081050), 0.25},
            {c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(7, "5"c, 72480861), 0.15},
            {c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(8L, 658950397, 7), 0.1},
            {c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(o5X8Jt), 2, Nothing, 1371688379), 0.08},
            {c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, "-"c, 72482184), 0.07},
            {c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(c5N3Fd.Cm47Wg.Xk07Wa), 6, Nothing, 1371688862), 0.1},
            {c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(7, "¡"c, 72480944), 0.08},
            {c5N3Fd.t9P6My.Gx29Rn(1716670840, Nothing, 3), 0.12},
            {c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(MainWindow.Wb26Ac), 6, Nothing, 1371687534), 0.05}
        }
        Dim scores As New Dictionary(Of String, Double)()
        scores.Add(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(22, 6, 440081054), System.Math.Min(1, asset.Thickness / (asset.MinThickness * 1.5)))
        scores.Add(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(7, "B"c, 72480861), If(asset.Stress > 3, 0, 1 - asset.Stress / 3))
        scores.Add(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(11L, 658950397, 7), If(asset.Vibration > 10, 0, 1 - asset.Vibration / 10))
        scores.Add(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(MainWindow.LevelReading), 4, Nothing, 1371688381), If(asset.PH < 4 OrElse asset.PH > 10, 0, 1 - System.Math.Abs(7 - asset.PH) / 6))
        scores.Add(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(2, "¯"c, 72482186), If(asset.Temperature > 250, 0, 1 - asset.Temperature / 250))
        scores.Add(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(c5N3Fd.Cm47Wg.Rc15Lb), 2, Nothing, 1371688858), If(asset.Load > 2000, 0, 1 - asset.Load / 2000))
        scores.Add(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, """"c, 72480951), If((DateTime.Now - asset.LastMaintenance).TotalDays > 90, 0, 1 - (DateTime.Now - asset.LastMaintenance).TotalDays / 90))
        scores.Add(c5N3Fd.t9P6My.Gx29Rn(1716670847, Nothing, 4), If(asset.CorrosionRate > 0.2, 0, 1 - asset.CorrosionRate / 0.2))
        scores.Add(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(MainWindow.TankOrder), 3, Nothing, 1371687531), If(asset.Bacteria > 1000, 0, 1 - asset.Bacteria / 1000))
        Dim total As Double = 0
        ' Each weight key must also be a key of scores, or the lookup throws KeyNotFoundException;
        ' a score without a weight is ignored.
        For Each key As String In weights.Keys
            total += scores(key) * weights(key)
        Next key
        Return System.Math.Max(0, System.Math.Min(1, total))
    End Function

    ''' <summary>
    ''' Passes each asset's Model to filter and keeps the records it accepts, in dictionary order;
    ''' filter must not be Nothing.
    ''' </summary>
    Public Function FilterByModel(ByVal filter As System.Func(Of String, Boolean)) As List(Of AssetInfo)
        Dim result As New List(Of AssetInfo)()
        For Each key As String In assets.Keys
            Dim asset As AssetInfo = GetAsset(key)
            If Not filter.Invoke(asset.Model) Then
                Continue For
            End If
            result.Add(asset)
        Next key
        Return result
    End Function

    ''' <summary>
    ''' Projects each record into a fresh eight-entry map. NextInspection becomes a short date
    ''' string in the current culture. The alarm entry is formatted with AlarmLevel when AlarmActive
    ''' is set, and is a fixed text otherwise.
    ''' </summary>
    Public Function ToSummaries(ByVal items As IEnumerable(Of AssetInfo)) As List(Of Dictionary(Of String, Object))
        Return items.Select(Function(asset)
                                Dim summary As New Dictionary(Of String, Object)()
                                summary.Add(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(3, 7, 440080719), asset.Id)
                                summary.Add(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Ee8n9S.Lx2q7J), 1, Nothing, 1371688656), asset.Model)
                                summary.Add(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(2, "Ã"c, 72481812), asset.Category)
                                summary.Add(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(14L, 658950153, 5), asset.Capacity)
                                summary.Add(c5N3Fd.t9P6My.Gx29Rn(1716671049, Nothing, 4), asset.Health)
                                summary.Add(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(22, 4, 440080647), asset.NextInspection.ToShortDateString())
                                summary.Add(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(4L, 658950165, 2), asset.Recommendation)
                                summary.Add(c5N3Fd.t9P6My.Gx29Rn(1716671101, Nothing, 4), If(asset.AlarmActive, String.Format(c5N3Fd.t9P6My.Gx29Rn(1716671206, Nothing, 8), asset.AlarmLevel), c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(3, 1, 440080798)))
                                Return summary
                            End Function).ToList()
    End Function

    ''' <summary>
    ''' Creates a bucket the first time a category is seen, so only categories present among the
    ''' assets appear. CreateAsset picks one of two category values at random.
    ''' </summary>
    Public Function GroupByCategory() As Dictionary(Of String, List(Of AssetInfo))
        Dim result As New Dictionary(Of String, List(Of AssetInfo))()
        For Each key As String In assets.Keys
            Dim asset As AssetInfo = GetAsset(key)
            If Not result.ContainsKey(asset.Category) Then
                result.Item(asset.Category) = New List(Of AssetInfo)()
            End If
            result.Item(asset.Category).Add(asset)
        Next key
        Return result
    End Function

    ''' <summary>
    ''' Static gives each monitor instance one generator that lasts across calls, separate from
    ''' randomGenerator. The noise is uniform from −amplitude up to amplitude, so value 10 with
    ''' amplitude 2 returns a result from 8 up to 12.
    ''' </summary>
    Public Function AddNoise(ByVal value As Double, ByVal amplitude As Double) As Double
        Static noiseRandom As New Random()
        Dim noise As Double = (noiseRandom.NextDouble() - 0.5) * 2 * amplitude
        Return value + noise
    End Function

    ''' <summary>
    ''' Applies the named fault by overwriting one reading, matching on the lower-cased name; an
    ''' unmatched name sets an alarm and its text directly. Every path sets alarm level 3 and the
    ''' current time. On the next tick UpdateAsset resets the alarm fields unless vibration is above
    ''' 8, so a vibration of 12 keeps its alarm for at least 16 ticks (4 / 0.25). The other faults'
    ''' alarm fields last only until that tick, unless vibration already exceeds 8. fault must not
    ''' be Nothing, because ToLower is called on it.
    ''' </summary>
    Public Sub SimulateFault(ByVal key As String, ByVal fault As String)
        ' An unknown key has no history or forecast, so storing an asset under it would break the
        ' next tick.
        If Not assets.ContainsKey(key) Then
            Return
        End If
        Dim asset As AssetInfo = GetAsset(key)
        Select Case fault.ToLower()
            Case c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(6, "³"c, 72482200)
                asset.Vibration = 12
            Case c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Ee8n9S.Lx2q7J), 5, Nothing, 1371687544)
                asset.Stress = 3.5
            Case c5N3Fd.t9P6My.Gx29Rn(1716670924, Nothing, 2)
                ' FaultInjected changes no reading, and ResetAlarms clears it again.
                asset.FaultInjected = True
            Case c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(0L, 658950411, 5)
                asset.Load = 2200
            Case c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(25, 7, 440080570)
                asset.Temperature = 320
            Case Else
                asset.AlarmActive = True
                asset.AlarmText = c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(29, 4, 440081912)
        End Select
        asset.AlarmLevel = 3
        asset.AlarmTime = DateTime.Now
        assets(key) = asset
    End Sub

    ''' <summary>
    ''' Clears the alarm fields and the fault flag on every asset. States and StatusColor are left
    ''' for the next CheckAlerts to reset.
    ''' </summary>
    Public Sub ResetAlarms()
        For Each key As String In assets.Keys.ToList()
            Dim asset As AssetInfo = GetAsset(key)
            asset.AlarmActive = False
            asset.AlarmLevel = 0
            asset.AlarmText = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(3, "Í"c, 72482018)
            asset.AlarmTime = DateTime.MinValue
            asset.FaultInjected = False
            assets(key) = asset
        Next key
    End Sub

    ''' <summary>
    ''' Builds one column per public field of AssetInfo, typed by the field for value types and as
    ''' String for the rest, which in AssetInfo are all strings. It then fills one row per record. A
    ''' Nothing string is stored as DBNull.Value, which FromDataTable skips when it reads the table
    ''' back.
    ''' </summary>
    Public Function ToDataTable(ByVal items As IEnumerable(Of AssetInfo)) As DataTable
        Dim table As DataTable
        table = New DataTable(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(4, "¬"c, 72481079))
        Dim properties As System.Reflection.FieldInfo() = GetType(AssetInfo).GetFields()
        For index As Integer = 0 To properties.Length - 1
            Dim prop As System.Reflection.FieldInfo = properties(index)
            table.Columns.Add(prop.Name, If(prop.FieldType.IsValueType, prop.FieldType, GetType(String)))
        Next index
        For Each asset As AssetInfo In items
            Dim row As DataRow = table.NewRow()
            Dim rowProperties As System.Reflection.FieldInfo() = GetType(AssetInfo).GetFields()
            For index As Integer = 0 To rowProperties.Length - 1
                Dim prop As System.Reflection.FieldInfo = rowProperties(index)
                Dim value As Object = prop.GetValue(asset)
                row(prop.Name) = If(value, DBNull.Value)
            Next index
            table.Rows.Add(row)
        Next asset
        Return table
    End Function

    ''' <summary>
    ''' Rebuilds records from a table by matching column names to AssetInfo fields. Columns with no
    ''' matching field, and DBNull cells, are skipped, leaving those fields at their defaults.
    ''' Convert.ChangeType brings each cell to the field's type, so a string column can fill a
    ''' numeric field when its text parses.
    ''' </summary>
    Public Function FromDataTable(ByVal table As DataTable) As List(Of AssetInfo)
        Dim result As New List(Of AssetInfo)()
        For Each row As DataRow In table.Rows
            ' Boxed once per row and held as ValueType, which VB passes on without copying the box,
            ' so every SetValue writes to the same copy.
            Dim asset As ValueType = New AssetInfo()
            For Each column As DataColumn In table.Columns
                Dim prop As System.Reflection.FieldInfo = GetType(AssetInfo).GetField(column.ColumnName)
                If prop IsNot Nothing AndAlso row(column) IsNot DBNull.Value Then
                    prop.SetValue(asset, Convert.ChangeType(row(column), prop.FieldType))
                End If
            Next column
            result.Add(asset)
        Next row
        Return result
    End Function

    ''' <summary>
    ''' Runs UpdateAsset for a copy of the keys on pool threads, one at a time under the assets lock
    ''' and in no fixed order, so each history still grows by one entry per asset. It does not run
    ''' the alert, forecast or print steps of a tick.
    ''' </summary>
    Public Sub UpdateAssetsParallel()
        ' Random, Dictionary and List are not thread-safe, so each UpdateAsset runs under the lock.
        Parallel.ForEach(assets.Keys.ToList(), Sub(key)
                                                   SyncLock assets
                                                       UpdateAsset(key)
                                                   End SyncLock
                                               End Sub)
    End Sub

    ''' <summary>
    ''' Scans the history for the value closest to target. On equal distance the earlier value wins,
    ''' because the comparison is strict. An unknown key or an empty history gives 0.
    ''' </summary>
    Public Function FindNearestValue(ByVal key As String, ByVal target As Double) As Double
        Dim history As List(Of Double) = GetHistory(key)
        If history Is Nothing OrElse history.Count = 0 Then
            Return 0
        End If
        Dim nearest As Double = history(0)
        Dim last As Integer = history.Count - 1
        For index As Integer = 1 To last
            If System.Math.Abs(history(index) - target) < System.Math.Abs(nearest - target) Then
                nearest = history(index)
            End If
        Next index
        Return nearest
    End Function

    ''' <summary>
    ''' Appends a time-stamped line with source and message to the log file; SafeExecute and
    ''' HandleException report through it.
    ''' </summary>
    Public Sub WriteLog(ByVal source As String, ByVal message As String)
        Dim line As String = String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(13, 5, 440081884), DateTime.Now, source, message)
        My.Computer.FileSystem.WriteAllText(c5N3Fd.t9P6My.Gx29Rn(1716670913, Nothing, 6), line & c5N3Fd.t9P6My.Gx29Rn(1716670751, Nothing, 2), True)
    End Sub

    ''' <summary>
    ''' Returns the last count lines in file order: the first reversal, the Take and the second
    ''' reversal keep the tail, and Reverse buffers every line in memory first. A count above the
    ''' number of lines returns all lines, and zero or less returns none. A missing file gives an
    ''' empty list.
    ''' </summary>
    Public Function ReadLastLogLines(ByVal count As Integer) As List(Of String)
        If Not System.IO.File.Exists(c5N3Fd.t9P6My.Gx29Rn(1716670915, Nothing, 4)) Then
            Return New List(Of String)()
        End If
        Dim lines As List(Of String) = System.IO.File.ReadLines(c5N3Fd.t9P6My.Gx29Rn(1716670913, Nothing, 6)).Reverse().Take(count).Reverse().ToList()
        Return lines
    End Function

    ''' <summary>
    ''' True when any word occurs in text under String.Contains, which is ordinal and
    ''' case-sensitive. An empty word list gives False.
    ''' </summary>
    Public Function ContainsAny(ByVal text As String, ByVal words As IEnumerable(Of String)) As Boolean
        Return words.Any(Function(word) text.Contains(word))
    End Function

    ''' <summary>
    ''' Prints a notice only when days exceeds 30; exactly 30 prints nothing.
    ''' </summary>
    Public Sub CheckOverdue(ByVal key As String, ByVal days As Integer)
        If days > 30 Then
            WriteHeader(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(4, "¨"c, 72481128), key))
        End If
    End Sub

    ''' <summary>
    ''' Runs four independent checks and collects a message per failing field; an empty dictionary
    ''' means the record passes. The default record from an unknown key fails the Capacity, Quantity
    ''' and MinThickness checks but not the thickness check, since 0 is not below 0.
    ''' </summary>
    Public Function Validate(ByVal asset As AssetInfo) As Dictionary(Of String, String)
        Dim errors As New Dictionary(Of String, String)()
        If asset.Capacity <= 0 Then
            errors.Item(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(8L, 658950159, 3)) = c5N3Fd.t9P6My.Gx29Rn(1716672012, Nothing, 5)
        End If
        If asset.Quantity <= 0 Then
            errors.Item(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(0, 7, 440080660)) = c5N3Fd.t9P6My.Gx29Rn(1716672014, Nothing, 7)
        End If
        If asset.MinThickness <= 0 Then
            errors.Item(c5N3Fd.t9P6My.Gx29Rn(1716672052, Nothing, 0)) = c5N3Fd.t9P6My.Gx29Rn(1716672105, Nothing, 0)
        End If
        If asset.Thickness < asset.MinThickness Then
            errors.Item(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(15, 1, 440081049)) = c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(30, 1, 440082251)
        End If
        Return errors
    End Function

    ''' <summary>
    ''' Lists only the assets with at least one failure, so an empty result means every asset
    ''' passed.
    ''' </summary>
    Public Function ValidateAll() As Dictionary(Of String, Dictionary(Of String, String))
        Dim result As New Dictionary(Of String, Dictionary(Of String, String))()
        For Each key As String In assets.Keys
            Dim asset As AssetInfo = GetAsset(key)
            Dim errors = Validate(asset)
            If errors.Count > 0 Then
                result.Add(key, errors)
            End If
        Next key
        Return result
    End Function

    ''' <summary>
    ''' Damps the history's mean by a factor of 0.98 per step: a mean of 0.1 with 10 steps gives 0.1
    ''' × 0.817 ≈ 0.082. Zero steps return the mean unchanged, and negative steps increase it. Fewer
    ''' than three points, including an unknown key, give 0.
    ''' </summary>
    Public Function ForecastAverage(ByVal key As String, ByVal steps As Integer) As Double
        Dim history As List(Of Double) = GetHistory(key)
        If history Is Nothing OrElse history.Count < 3 Then
            Return 0
        End If
        Dim average As Double = history.Average()
        Dim factor As Double = 0.98
        Return average * System.Math.Pow(factor, steps)
    End Function

    ''' <summary>
    ''' Treats CorrosionRate as thickness lost per year and spreads it evenly over 365 days:
    ''' Thickness 5 with a rate of 0.073 gives 4.927 after 365 days. The result is not limited at
    ''' MinThickness or zero, and an unknown key gives 0 from the default record.
    ''' </summary>
    Public Function PredictThickness(ByVal key As String, ByVal days As Integer) As Double
        Dim asset As AssetInfo = GetAsset(key)
        Dim dailyRate As Double = asset.CorrosionRate / 365
        Return asset.Thickness - dailyRate * days
    End Function

    Public Sub FlashControl(ByVal control As System.Windows.Forms.Control, ByVal times As Integer, ByVal delay As Integer)
        ' Read once before the loop and restored after every red phase, so the control ends with
        ' the colour it had on entry.
        Dim originalColor As System.Drawing.Color = control.BackColor
        ' Each pass sleeps for twice the delay, so the whole call takes times × 2 × delay
        ' milliseconds on the caller's thread. Sleeping holds up the message loop, so each colour
        ' is painted at once with Refresh.
        For index As Integer = 1 To times
            control.BackColor = System.Drawing.Color.Red
            control.Refresh()
            System.Threading.Thread.Sleep(delay)
            control.BackColor = originalColor
            control.Refresh()
            System.Threading.Thread.Sleep(delay)
        Next index
    End Sub

    ''' <summary>
    ''' Moves the bar to target in 20 equal steps, sleeping duration \ 20 milliseconds between them;
    ''' integer division means 1000 gives 50 ms and anything under 20 gives 0. From 0 to 50, each
    ''' step adds 2.5, and CInt rounds halves to even (2, 5, 8, 10, and so on), with the last step
    ''' landing exactly on target. target must lie within the bar's Minimum and Maximum, or setting
    ''' Value throws ArgumentOutOfRangeException. The whole call blocks the calling thread.
    ''' </summary>
    Public Sub AnimateProgress(ByVal bar As System.Windows.Forms.ProgressBar, ByVal target As Integer, ByVal duration As Integer)
        Dim start As Integer = bar.Value
        Dim steps As Integer = 20
        Dim delay As Integer = duration \ steps
        Dim increment As Double = CDbl(target - start) / steps
        Dim last As Integer = steps
        For stepIndex As Integer = 1 To last
            bar.Value = CInt(start + increment * stepIndex)
            System.Threading.Thread.Sleep(delay)
        Next stepIndex
    End Sub

    ''' <summary>
    ''' Uses the same bands as GetHealthColor, 0.8 and 0.5, but plain Green rather than LimeGreen
    ''' for the top band, and also sets a band text.
    ''' </summary>
    Public Sub SetHealthLabel(ByVal label As Label, ByVal value As Double)
        If value >= 0.8 Then
            label.ForeColor = System.Drawing.Color.Green
            label.Text = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(1L, 658951483, 6)
        ElseIf value >= 0.5 Then
            label.ForeColor = System.Drawing.Color.Gold
            label.Text = c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(12, 2, 440082228)
        Else
            label.ForeColor = System.Drawing.Color.Red
            label.Text = c5N3Fd.t9P6My.Gx29Rn(1716672339, Nothing, 1)
        End If
    End Sub

    ''' <summary>
    ''' The record is boxed into a new object that only the weak reference holds, so any collection
    ''' can reclaim it, after which GetCachedAsset returns the default record.
    ''' </summary>
    Public Sub CacheAsset(ByVal key As String, ByVal asset As AssetInfo)
        store.AssetCache(key) = New WeakReference(asset)
    End Sub

    ''' <summary>
    ''' Target is copied to a local and tested again, because the object can be collected between
    ''' the IsAlive check and the read. Unknown or collected entries give the default AssetInfo.
    ''' </summary>
    Public Function GetCachedAsset(ByVal key As String) As AssetInfo
        If store.AssetCache.ContainsKey(key) AndAlso store.AssetCache(key).IsAlive Then
            Dim target As Object = store.AssetCache(key).Target
            Return If(target IsNot Nothing, CType(target, AssetInfo), Nothing)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Collects the dead keys into a list first, because a Dictionary cannot be changed while it is
    ''' being enumerated.
    ''' </summary>
    Public Sub CleanCache()
        Dim deadKeys As List(Of String) = store.AssetCache.Where(Function(entry) Not entry.Value.IsAlive).Select(Function(entry) entry.Key).ToList()
        For Each key As String In deadKeys
            store.AssetCache.Remove(key)
        Next key
    End Sub

    ''' <summary>
    ''' Returns the action's result. On any exception it logs the message and stack trace under
    ''' source and returns fallback; the exception is not rethrown.
    ''' </summary>
    Public Function SafeExecute(Of T)(ByVal action As System.Func(Of T), ByVal fallback As T, ByVal source As String) As T
        Dim result As T
        Try
            result = action.Invoke()
        Catch ex As Exception
            WriteLog(source, String.Format(c5N3Fd.t9P6My.Gx29Rn(1716672374, Nothing, 7), ex.Message, ex.StackTrace))
            result = fallback
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Logs every exception. It returns True for InvalidOperationException and IOException,
    ''' including subclasses such as ObjectDisposedException and FileNotFoundException, since TypeOf
    ''' Is matches derived types, and False for all others.
    ''' </summary>
    Public Function HandleException(ByVal ex As Exception, ByVal source As String) As Boolean
        If TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is System.IO.IOException Then
            WriteLog(source, String.Format(c5N3Fd.t9P6My.Gx29Rn(1716672407, Nothing, 4), ex.Message))
            Return True
        End If
        WriteLog(source, String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(4, 0, 440082196), ex.Message))
        Return False
    End Function

    ''' <summary>
    ''' Compares every public field with Object.Equals on the boxed values, and maps each differing
    ''' field name to a two-element array holding the first and second values. Identical records
    ''' give an empty dictionary, and two Nothing strings count as equal.
    ''' </summary>
    Public Function CompareAssets(ByVal first As AssetInfo, ByVal second As AssetInfo) As Dictionary(Of String, Object)
        Dim differences As New Dictionary(Of String, Object)()
        Dim properties As System.Reflection.FieldInfo() = GetType(AssetInfo).GetFields()
        For index As Integer = 0 To properties.Length - 1
            Dim prop As System.Reflection.FieldInfo = properties(index)
            Dim firstValue As Object = prop.GetValue(first)
            Dim secondValue As Object = prop.GetValue(second)
            If Not Object.Equals(firstValue, secondValue) Then differences(prop.Name) = New Object() {firstValue, secondValue}
        Next index
        Return differences
    End Function

    ''' <summary>
    ''' Checks that the last count history values never decrease; equal neighbours still count as
    ''' rising, so [0.1, 0.12, 0.12] is True for count 3. A history shorter than count gives False,
    ''' while a count of 1 or less gives True because no pair is compared.
    ''' </summary>
    Public Function IsRising(ByVal key As String, ByVal count As Integer) As Boolean
        Dim history As List(Of Double) = GetHistory(key)
        If history.Count < count Then
            Return False
        End If
        Dim recent As List(Of Double) = history.Skip(history.Count - count).Take(count).ToList()
        For index As Integer = 1 To recent.Count - 1
            If recent(index) < recent(index - 1) Then
                Return False
            End If
        Next index
        Return True
    End Function

End Class
