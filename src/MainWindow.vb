' Loads tank levels, capacities, base usage and dated past readings from a text file into shared
' fields, then derives forecasts, top-up amounts, safety stock, refill and service orders, and
' text reports from them. MainWindow_Load must run before any other method, because they all index
' state, baseUsage and readings by tank number from 0 to tankCount - 1. ForecastUsage is the
' common base for GetTopUpAmount, GetSafetyStock, GetShortfall and BuildReport. GetEfficiency
' feeds GetNextServiceDate and ScheduleServices. Orders from ScheduleRefill and ScheduleServices
' both collect in state.Orders.
Imports c5N3Fd
Imports c5N3Fd.g9ZWr3

Partial Public Class MainWindow
	''' <summary>
	''' Upper bound for every per-tank loop; set once from the number of tank lines in the file.
	''' </summary>
	Private tankCount As Integer
	''' <summary>
	''' Array of daily usage per tank, used by ForecastUsage when a tank has too little history.
	''' </summary>
	Private baseUsage As Object
	Private auxiliaryData As Object
	Private maxTopUp As Double
	''' <summary>
	''' List of LevelReading for all tanks, which RecordLevel appends to and the forecast and
	''' average methods filter by TankIndex.
	''' </summary>
	Private readings As Object
	Private ReadOnly statusDisplay As Object
	Private ReadOnly historyDisplay As Object
	Private state As TankState
	Private ReadOnly monitor As New AssetMonitor()

	Public Sub New()
		' Both read-only text boxes are created here because ReadOnly fields can only be assigned
		' in the constructor.
		statusDisplay = New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
		historyDisplay = New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical}
		InitializeComponent()
	End Sub

	''' <summary>
	''' Reads tanks.txt beside the program: a first line with maxTopUp, topUpSupply and the starting
	''' rate, then one line a tank with its level, capacity, base usage and readings, the last reading
	''' being today's.
	''' </summary>
	Private Sub MainWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load
		' Splits each line on runs of spaces and parses with the invariant culture, so a decimal
		' point is read the same under any locale; any non-numeric token throws FormatException.
		Dim rows As Double()() = IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tanks.txt")).Select(Function(line) line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(value) Double.Parse(value, Globalization.CultureInfo.InvariantCulture)).ToArray()).ToArray()
		maxTopUp = rows(0)(0)
		topUpSupply = rows(0)(1)
		Dim tanks As Double()() = rows.Skip(1).ToArray()
		tankCount = tanks.Length
		state = New TankState With {.Levels = tanks.Select(Function(tank) tank(0)).ToArray(), .Capacities = tanks.Select(Function(tank) tank(1)).ToArray(), .Rate = rows(0)(2), .Orders = New List(Of TankOrder)()}
		baseUsage = tanks.Select(Function(tank) tank(2)).ToArray()
		Dim history As New List(Of LevelReading)()
		For index As Integer = 0 To tankCount - 1
			For column As Integer = 3 To tanks(index).Length - 1
				' The last column of a line is dated today and each earlier column one day before
				' it: with six values, columns 3, 4 and 5 get today minus 2, minus 1 and today.
				history.Add(New LevelReading With {.TankIndex = index, .Value = tanks(index)(column), .ReadAt = Date.Today.AddDays(column + 1 - tanks(index).Length)})
			Next
		Next
		readings = history
		' Started only after state, baseUsage and readings are filled, since it receives this
		' window.
		monitor.Start(Me)
	End Sub

	Private Sub ShowLevels()
		Dim report As String = Kn0i3C.Pt5s1R(4, Chr(38), 72482021)
		For i As Integer = 0 To tankCount - 1
			report &= String.Format(t9P6My.Gx29Rn(1716670473, Nothing, 8), i + 1, state.Levels(i), state.Capacities(i), state.Levels(i) / state.Capacities(i) * 100)
		Next
		' Assigns the built text to a property of the status text box, looked up by name at run
		' time.
		CallByName(statusDisplay, w8XEi6.t9PJr6(1L, 658950723, 6), CallType.Let, report)
	End Sub

	Private Function GetFillPercent(index As Integer) As Double
		' An out-of-range index gives 0 instead of throwing; a zero capacity gives Infinity or
		' NaN, because this is Double division.
		If index < 0 OrElse index >= tankCount Then
			Return 0
		End If
		Return state.Levels(index) / state.Capacities(index) * 100
	End Function

	Private Function ForecastUsage(index As Integer, days As Integer) As Double
		Dim history As Object = CallByName(CallByName(readings, t9P6My.Wt2m8S.n2P9Yf(GetType(Ee8n9S.y9RYo2), 2, Nothing, 1371688160), CallType.Get, Function(r) r.TankIndex = index), w8XEi6.t9PJr6(12L, 658950999, 1), CallType.Get)
		If CallByName(history, Kn0i3C.Pt5s1R(4, Chr(4), 72480939), CallType.Get) < 10 Then
			' Below the threshold of 10, uses base usage times a random factor from 1 up to but
			' not including 1.1, since Rnd returns values in [0, 1).
			Return CDbl(baseUsage(index) * (1 + Rnd() * 0.1))
		End If
		Dim average As Double = CDbl(CallByName(history, w8XEi6.t9PJr6(8L, 658951006, 1), CallType.Get, Function(r) r.Value))
		Dim margin As Double = 0.2
		' Adds a 20% margin: an average of 40 over 7 days gives 40 * 7 * 1.2 = 336.
		Return average * days * (1 + margin)
	End Function

	Private Sub RecordLevel(index As Integer, level As Double)
		Dim reading As New LevelReading
		reading.TankIndex = index
		reading.Value = level
		reading.ReadAt = Date.Now
		CallByName(readings, w8XEi6.t9PJr6(6L, 658951011, 2), CallType.Method, reading)
		state.Levels(index) = level
		ShowLevels()
	End Sub

	Private Function GetTopUpAmount(index As Integer) As Double
		Dim forecast As Double = ForecastUsage(index, 1)
		Dim level As Double = state.Levels(index)
		' Hours the current level lasts at the forecast hourly rate: level 100 with forecast 240
		' gives 100 / 10 = 10 hours.
		Dim hoursLeft As Double = level / (forecast / 24)
		If hoursLeft < 24 Then
			' Under a day left, tops up half the free space, capped by maxTopUp.
			Return Math.Min(maxTopUp, (state.Capacities(index) - level) / 2)
		End If
		Return forecast / 24
	End Function

	Private Sub ScheduleRefill(index As Integer)
		' Refills are fixed at 30% of capacity and fall due 30 minutes after scheduling.
		Dim amount As Double = state.Capacities(index) * 0.3
		Dim order As New TankOrder
		order.TankIndex = index
		order.Kind = t9P6My.Wt2m8S.n2P9Yf(GetType(ScheduledAlert), 1, Nothing, 1371687518)
		order.Amount = amount
		order.DueDate = Date.Now.AddMinutes(30)
		CallByName(state.Orders, w8XEi6.t9PJr6(10L, 658951011, 2), CallType.Method, order)
	End Sub

	Private Function EstimateLoss(index As Integer) As Double
		' Loss ranges from 2% up to 2.4% of capacity.
		Return state.Capacities(index) * 0.02 * (1 + Rnd() * 0.2)
	End Function

	Private Function GetSafetyStock(index As Integer) As Double
		' Takes one day of a 7-day forecast, so with enough history it is average * 1.2, and the
		' result is 1.8 times the average.
		Dim dailyUsage As Double = ForecastUsage(index, 7) / 7
		Return dailyUsage * 1.5
	End Function

	Private Sub CheckRefills()
		For i As Integer = 0 To tankCount - 1
			' A new order is added on each run for a low tank, with no check for orders already
			' queued.
			If state.Levels(i) < GetSafetyStock(i) Then
				ScheduleRefill(i)
			End If
		Next
	End Sub

	Private Function BuildReport() As String
		Dim report As String = String.Format(Kn0i3C.a9ZNq1(7, 3, 440081732), Date.Now)
		For i As Integer = 0 To tankCount - 1
			report &= String.Format(Kn0i3C.Pt5s1R(8, ChrW(237), 72480997), i + 1) & String.Format(w8XEi6.t9PJr6(0L, 658951056, 2), state.Levels(i), state.Capacities(i)) & String.Format(Kn0i3C.Pt5s1R(2, ChrW(228), 72481009), ForecastUsage(i, 1)) & String.Format(t9P6My.Gx29Rn(1716670853, Nothing, 6), GetSafetyStock(i))
		Next
		Return report
	End Function

	Private Sub SaveReport()
		Dim report As String = BuildReport()
		Try
			' The file name is formatted from the current date and time; a write failure is shown
			' to the user and not rethrown.
			IO.File.WriteAllText(String.Format(Kn0i3C.a9ZNq1(0, 6, 440081688), Date.Now), report)
		Catch ex As Exception
			MessageBox.Show(String.Format(Kn0i3C.Pt5s1R(8, ChrW(200), 72480976), ex.Message))
		End Try
	End Sub

	Private Sub ShowAverages()
		Dim report As String = t9P6My.Gx29Rn(1716670890, Nothing, 4)
		For i As Integer = 0 To tankCount - 1
			Dim tankReadings As Object = CallByName(CallByName(readings, t9P6My.Wt2m8S.n2P9Yf(GetType(c5N3Fd.Cm47Wg.Yk24Tm), 6, Nothing, 1371688164), CallType.Get, Function(r) r.TankIndex = i), w8XEi6.t9PJr6(9L, 658950995, 5), CallType.Get)
			' Tanks for which this value is not above zero are left out of the averages.
			If CallByName(tankReadings, Kn0i3C.Pt5s1R(8, "u"c, 72480935), CallType.Get) > 0 Then
				Dim average As Double = CDbl(CallByName(tankReadings, w8XEi6.t9PJr6(4L, 658951006, 1), CallType.Get, Function(r) r.Value))
				report &= String.Format(Kn0i3C.Pt5s1R(1, ChrW(171), 72481030), i + 1, average)
			End If
		Next
		' Replaces the history text, whereas BuildEfficiencyReport appends to it.
		CallByName(historyDisplay, w8XEi6.t9PJr6(6L, 658950727, 2), CallType.Let, report)
	End Sub

	Private Function GetShortfall(index As Integer) As Double
		Dim percent As Double = GetFillPercent(index)
		Dim forecast As Double = ForecastUsage(index, 1)
		' A fill of 60% with a forecast of 50 gives (100 - 60) * 50 = 2000.
		Return (100 - percent) * forecast
	End Function

	Private Function GetEfficiency(index As Integer) As Double
		Dim tankReadings As Object = CallByName(CallByName(readings, t9P6My.Wt2m8S.n2P9Yf(GetType(o5X8Jt.Qo4e2X), 4, Nothing, 1371688166), CallType.Get, Function(r) r.TankIndex = index), w8XEi6.t9PJr6(2L, 658950996, 2), CallType.Get)
		' Returns 0 early instead of dividing below.
		If CallByName(tankReadings, Kn0i3C.Pt5s1R(5, "g"c, 72480938), CallType.Get) = 0 Then
			Return 0
		End If
		Dim total As Double = CDbl(CallByName(tankReadings, Kn0i3C.Pt5s1R(4, "`"c, 72481195), CallType.Get, Function(r) r.Value))
		Return CDbl(total / (state.Capacities(index) * CallByName(tankReadings, Kn0i3C.Pt5s1R(5, ChrW(242), 72480938), CallType.Get)) * 100)
	End Function

	Private Sub BuildEfficiencyReport()
		Dim report As String = Kn0i3C.a9ZNq1(7, 5, 440081848)
		For i As Integer = 0 To tankCount - 1
			report &= String.Format(Kn0i3C.Pt5s1R(6, ChrW(171), 72481203), i + 1, GetEfficiency(i))
		Next
		CallByName(historyDisplay, w8XEi6.t9PJr6(6L, 658950727, 2), CallType.Let, CallByName(historyDisplay, w8XEi6.t9PJr6(6L, 658950727, 2), CallType.Get) & report)
	End Sub

	Private Function GetNextServiceDate(index As Integer) As Date
		Dim efficiency As Double = GetEfficiency(index)
		Dim today As Date = DateTime.Now
		' An efficiency of 80 falls to the second check and gives 14 days; the date keeps the
		' current time of day.
		If efficiency < 70 Then
			Return today.AddDays(7)
		End If
		If efficiency < 85 Then
			Return today.AddDays(14)
		End If
		Return today.AddDays(30)
	End Function

	Private Sub ScheduleServices()
		' Each tank gets a service order due on its next service date.
		For i As Integer = 0 To tankCount - 1
			' Kind is left at its default here, unlike ScheduleRefill, which sets it.
			state.Orders.Add(New TankOrder With {.TankIndex = i, .Amount = 0, .DueDate = GetNextServiceDate(i)})
		Next
	End Sub
End Class
