' Rebalances liquid across a set of tanks held in shared state and scores each tank. Forecast
' smooths a tank's recorded readings and feeds ScheduleRebalance, ListForecasts and ComputeScore,
' which in turn drives ListScores, ClassifyScores and RankByRisk. Redistribute changes
' state.Levels in place, while ScheduleRebalance and BalanceLoads add TankOrder entries to
' state.Orders instead. Every loop runs over indices 0 to tankCount - 1, so state.Levels and
' state.Capacities need at least tankCount entries, and a zero capacity gives infinite or NaN
' ratios.
Imports System.Reflection

Partial Public Class MainWindow

	''' <summary>
	''' Multiplies each cell of a fixed 24 by 10 block by (1 - decay); a decay of 0.1 leaves each
	''' weight at 90% of its value.
	''' </summary>
	Private Sub ScaleWeights(ByRef weights As Double(,), decay As Double)
		For row = 0 To 23 Step 1
			For col = 0 To 9 Step 1
				weights(row, col) *= 1 - decay
			Next
		Next
	End Sub
	''' <summary>
	''' The result depends only on the constant weights and inputs: hidden sums 0.33, 0.32 and 0.25
	''' become about 0.582, 0.579 and 0.562 after the sigmoid, and the weighted output of about
	''' 0.577 becomes about 0.640.
	''' </summary>
	Private Function PredictScore(index As Integer) As Double
		Dim weights As Double(,) = {{0.4, 0.3, 0.2}, {0.3, 0.5, 0.1}, {0.2, 0.1, 0.6}}
		Dim inputs As Double() = {0.5, 0.3, 0.2}
		Dim hidden = New Double(2) {}
		For col = 0 To 2 Step 1
			For row = 0 To 2 Step 1
				hidden(col) += inputs(row) * weights(row, col)
			Next
		Next
		For col = 0 To 2 Step 1
			hidden(col) = 1 / (1 + Math.Exp(-hidden(col)))
		Next
		Dim score As Double = 0
		For k = 0 To 2 Step 1
			score += hidden(k) * inputs(k)
		Next
		score = 1 / (1 + Math.Exp(-score))
		Return score
	End Function
	Private Sub FindOverloaded()
		Dim warnings As New List(Of String)()
		Dim lastIndex As Integer = tankCount - 1
		For index = 0 To lastIndex Step 1
			' The unit is flagged when it gets under half of the top-up supply while its one-step
			' forecast uses over 70% of capacity. For example, share 0.4 and usage 0.8 are
			' reported as 40 and 80.
			Dim share As Double = GetTopUpAmount(index) / topUpSupply
			Dim usage As Double = ForecastUsage(index, 1) / state.Capacities(index)
			If share < 0.5 AndAlso usage > 0.7 Then
				warnings.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(3, 4, 440078638), index + 1, share * 100, usage * 100))
			End If
		Next
	End Sub
	Private Sub Redistribute()
		' All transfers are computed from the levels as they stand before any are applied, so the
		' order in which pairs are visited doesn't affect the amounts.
		Dim transfers(tankCount - 1, tankCount - 1) As Double
		Dim lastSource As Integer = tankCount - 1
		For source = 0 To lastSource Step 1
			Dim lastTarget As Integer = tankCount - 1
			For target = 0 To lastTarget Step 1
				' Each pair's amount is 10% of a static Math method, resolved by name at run time,
				' applied to the source level and the target's free room.
				If source <> target Then transfers(source, target) = GetType(Math).InvokeMember(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(o5X8Jt.g6Z1Xj), 7, Nothing, 1371687364), BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, New Object() {state.Levels(source), state.Capacities(target) - state.Levels(target)}) * 0.1
			Next
		Next
		Dim lastRow As Integer = tankCount - 1
		For row = 0 To lastRow Step 1
			Dim total As Double = 0
			Dim lastCol As Integer = tankCount - 1
			For col = 0 To lastCol Step 1
				total += transfers(row, col)
				' Targets are credited while the source row is applied, so rows processed later
				' start from levels already changed by earlier rows.
				state.Levels(col) += transfers(row, col)
			Next
			state.Levels(row) -= total
			' After the source is debited, the level is passed with 0 to a static Math method
			' resolved by name, and the result is stored back.
			state.Levels(row) = GetType(Math).InvokeMember(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(10L, 658951503, 8), BindingFlags.InvokeMethod Or BindingFlags.Public Or BindingFlags.Static, Nothing, Nothing, New Object() {0, state.Levels(row)})
		Next
	End Sub
	Private Function Forecast(index As Integer) As Double
		Dim history As Double() = CType(CallByName(readings, c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(c5N3Fd.Cm47Wg), 3, Nothing, 1371688161), CallType.Method, New Func(Of Object, Object)(Function(r) r.TankIndex = index)), Double())
		' Fewer than five readings fall back to the single-step usage forecast.
		If history.Length < 5 Then
			Return ForecastUsage(index, 1)
		End If
		Dim smoothed(history.Length - 1) As Double
		For pos = 0 To history.Length - 1 Step 1
			Dim sum As Double = 0
			Dim count As Integer = 0
			' Each point is the mean of up to five readings centred on it, clipped at the ends.
			' The last point averages only the final three, so 10, 20, 30, 40, 50 gives 40.
			Dim lower As Integer = Math.Max(0, pos - 2)
			Dim upper As Integer = Math.Min(history.Length - 1, pos + 2)
			For k = lower To upper Step 1
				sum += history(k)
				count += 1
			Next
			smoothed(pos) = sum / count
		Next
		Return smoothed.Last()
	End Function
	Private Sub ListForecasts()
		Dim lines As New List(Of String)()
		Dim lastIndex As Integer = tankCount - 1
		For index = 0 To lastIndex Step 1
			lines.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, ChrW(24), 72479893), index + 1, Forecast(index)))
		Next
	End Sub
	Private Sub ScheduleRebalance()
		Dim weights As New Dictionary(Of Integer, Double)()
		Dim lastIndex As Integer = tankCount - 1
		For index = 0 To lastIndex Step 1
			Dim ratio As Double = Forecast(index) / state.Capacities(index)
			Dim efficiency As Double = GetEfficiency(index) / 100
			' A weight grows with the forecast fill ratio and shrinks as efficiency rises.
			weights(index) = ratio / efficiency
		Next
		Dim total As Double = weights.Values.Sum()
		Dim lastTarget As Integer = tankCount - 1
		For target = 0 To lastTarget Step 1
			' Capacity is split by each tank's share of the total weight: with weights 1 and 3, a
			' tank of capacity 100 and weight 3 is aimed at 75.
			Dim desired As Double = state.Capacities(target) * (weights(target) / total)
			CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(12L, 658951017, 8), CallType.Method, New TankOrder With {.TankIndex = target, .Kind = c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(FoulingMonitor.n4TDf0), 8, Nothing, 1371687377), .Amount = desired - state.Levels(target), .DueDate = Date.Now.AddHours(3)})
		Next
	End Sub
	Private Function ComputeScore(index As Integer) As Double
		Dim score As Double
		Dim penalty As Double = 5.09
		Dim accuracy As Double = 1 - Math.Abs(Forecast(index) - ForecastUsage(index, 1)) / state.Capacities(index)
		Dim efficiency As Double = GetEfficiency(index) / 100
		' Accuracy counts for 50 points and efficiency for 30, minus a fixed 0.509; accuracy 1
		' with efficiency 0.8 gives 73.491.
		score = ((accuracy * 0.5 + efficiency * 0.3 - penalty / 1000) * 100)
		Return score
	End Function
	Private Sub ListScores()
		Dim lines As New List(Of String)()
		Dim lastIndex As Integer = tankCount - 1
		For index = 0 To lastIndex Step 1
			lines.Add(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(7L, 658952086, 1), index + 1, ComputeScore(index)))
		Next
	End Sub
	Private Sub ClassifyScores()
		Dim lines As New List(Of String)()
		Dim lastIndex As Integer = tankCount - 1
		For index = 0 To lastIndex Step 1
			Dim score As Double = ComputeScore(index)
			Dim level As String
			' Bands are above 80, above 60 and everything else.
			If score > 80 Then
				level = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(14L, 658952163, 1)
			ElseIf score > 60 Then
				level = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(4L, 658952148, 2)
			Else
				level = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(6L, 658952113, 0)
			End If
			lines.Add(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716673039, Nothing, 1), index + 1, level, score))
		Next
	End Sub
	Private Sub BalanceLoads()
		Dim ratios As Double() = New Double(tankCount - 1) {}
		Dim lastIndex As Integer = tankCount - 1
		For index = 0 To lastIndex Step 1
			ratios(index) = state.Levels(index) / state.Capacities(index)
		Next
		Dim mean As Double = ratios.Average()
		Dim lastTarget As Integer = tankCount - 1
		For target = 0 To lastTarget Step 1
			' With capacities of 100 and levels 30 and 70, the mean ratio is 0.5, so the first
			' tank's delta is +20 and the second's is -20.
			Dim delta As Double = state.Capacities(target) * (mean - ratios(target))
			' Orders are only placed when the gap exceeds 5% of that tank's capacity, which avoids
			' small corrections.
			Dim needed As Boolean = Math.Abs(delta) > state.Capacities(target) * 0.05
			If needed Then
				CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(6L, 658951014, 7), CallType.Method, New TankOrder With {.TankIndex = target, .Kind = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, "£"c, 72480043), .Amount = delta, .DueDate = Date.Now.AddHours(1)})
			End If
		Next
	End Sub
	Private Sub RankByRisk()
		' The reversed comparer sorts highest priority first. It never reports two keys equal,
		' so units with the same priority are all kept, in unit order.
		Dim ranking As New SortedList(Of Double, String)(Comparer(Of Double).Create(Function(x, y) If(y.CompareTo(x) = 0, -1, y.CompareTo(x))))
		Dim lastIndex As Integer = tankCount - 1
		For index = 0 To lastIndex Step 1
			Dim predicted As Double = PredictScore(index)
			Dim baseWeight As Double = 1
			Dim risk As Double = (100 - ComputeScore(index)) / 100
			' Lower scores raise the risk term, so a score of 40 multiplies the prediction by 1.6.
			Dim priority As Double = predicted * (baseWeight + risk)
			ranking.Add(priority, String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(3L, 658948165, 2), index + 1, priority * 100))
		Next
	End Sub
End Class
