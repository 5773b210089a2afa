' Handles three buttons on the main window: analysis, orders and save. The analysis click runs a
' fixed chain of report and update steps, and some of them change state.Levels and state.Rate, so
' later steps see those changes. The orders click runs checks that add TankOrder objects to
' state.Orders through a method called by name at run time. The other methods here score items,
' forecast, price and mix value triples, and all of them read the shared state and tankCount.
Imports System.Math

Partial Public Class MainWindow
    ''' <summary>
    ''' Starts from a fixed header string and appends one formatted line per item with its 1-based
    ''' number and its c3KMg2 value.
    ''' </summary>
    Private Sub r9X0Fs()
        Dim report As String = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(2, "ü"c, 72481687)
        For i As Integer = 0 To tankCount - 1
            report = report & String.Format(c5N3Fd.t9P6My.Gx29Rn(1716671699, Nothing, 5), i + 1, c3KMg2(i))
        Next
    End Sub
    ''' <summary>
    ''' Every item whose c3KMg2 value is below 50 gets an order for 30% of its capacity, due in two
    ''' days. For example, a capacity of 1000 gives an amount of 300.
    ''' </summary>
    Private Sub p9ECc6()
        For i As Integer = 0 To tankCount - 1
            If c3KMg2(i) < 50 Then
                Dim order As New TankOrder()
                order.TankIndex = i
                order.Kind = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(11, 658951859, 8)
                order.Amount = state.Capacities(i) * 0.3
                order.DueDate = DateTime.Now.AddDays(2)
                ' CallByName looks up the named method on state.Orders at run time and passes the
                ' order as its only argument.
                CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(7, 658951011, 2), CallType.Method, order)
            End If
        Next
    End Sub
    Private Function GetMeanScore() As Double
        Dim total As Double = 0
        For i As Integer = 0 To tankCount - 1
            ' The three per-item values are summed together before the mean is taken.
            total += c3KMg2(i) + GetNetFill(i) + GetCombinedScore(i)
        Next
        ' Each item contributes three scores, so dividing by tankCount * 3 gives the mean of all of
        ' them. For example, tankCount = 2 with a total of 240 gives 40. With tankCount = 0 this is
        ' 0 / 0, which gives NaN.
        Return total / (tankCount * 3.0)
    End Function
    Private Sub ComputeMeanScore()
        Dim average = GetMeanScore()
    End Sub
    ''' <summary>
    ''' Uses one overall mean, so when it is below 80, every item gets an order for 20% of its
    ''' capacity, whatever its own scores are. With tankCount = 0 the mean is NaN, NaN &lt; 80 is
    ''' False, and nothing is added.
    ''' </summary>
    Private Sub CheckMeanScore()
        If GetMeanScore() < 80 Then
            For i As Integer = 0 To tankCount - 1
                Dim order As New TankOrder()
                order.TankIndex = i
                order.Kind = c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Rz3y2D), 0, Nothing, 1371686956)
                order.Amount = state.Capacities(i) * 0.2
                order.DueDate = DateTime.Now.AddDays(3)
                CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(2, 658951014, 7), CallType.Method, order)
            Next
        End If
    End Sub
    ''' <summary>
    ''' The order matters. ApplyLevelDrift, CompoundRate and RaiseLevelsBySpread change state, so
    ''' every step after them works on the changed levels and rate.
    ''' </summary>
    Private Sub AnalysisButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ShowLevels()
        ShowAverages()
        BuildEfficiencyReport()
        ApplyLevelDrift()
        CompoundRate()
        RaiseLevelsBySpread()
        FindOverloaded()
        Redistribute()
        ListForecasts()
        ListScores()
        ClassifyScores()
        RankByRisk()
        ListFillPercents()
        ListAdjustedFills()
        ListEfficiencyLossMeans()
        So6c7D()
        Ny1o5M()
        ListCombinedScores()
        ListNetFills()
        r9X0Fs()
        ComputeMeanScore()
    End Sub
    ''' <summary>
    ''' Several checks can add orders for the same item, such as p9ECc6, CheckFillPercents and
    ''' CheckMeanScore, so one click may queue more than one order per item.
    ''' </summary>
    Private Sub OrdersButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        CheckRefills()
        CheckFillPercents()
        ScheduleRebalance()
        BalanceLoads()
        ScheduleServices()
        CheckLowFill()
        CheckAdjustedFill()
        CheckEfficiencyLossMean()
        Yy2a0E()
        Qb04Jo()
        CheckCombinedScore()
        CheckNetFill()
        p9ECc6()
        CheckMeanScore()
    End Sub
    ''' <summary>
    ''' The message appears only after SaveReport returns. An exception thrown there skips it.
    ''' </summary>
    Private Sub SaveButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        SaveReport()
        MessageBox.Show(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Ee8n9S.Kq8z6S), 2, Nothing, 1371686968))
    End Sub
    ''' <summary>
    ''' Needs at least three values. Returns a capped headroom ratio divided by a cost, with 0.001
    ''' keeping the divisor above zero. For example, values 10, _, 20 with capacity 100 and level 60
    ''' give a ratio of 20/40 = 0.5 and a cost of 2, so the result is about 0.25.
    ''' </summary>
    Private Function z0NHw3(ByVal values() As Double, ByVal index As Integer) As Double
        Dim first As Double, second As Double, third As Double
        first = values(0) : second = values(1) : third = values(2)
        Dim cost As Double = first * 0.1 + third * 0.05, ratio As Double = Min(1, third / (state.Capacities(index) - state.Levels(index)))
        Return ratio / (cost + 0.001)
    End Function
    ''' <summary>
    ''' Each of the three entries comes from either parent with equal odds and is then shifted by a
    ''' random amount from -0.05 up to, but not including, 0.05.
    ''' </summary>
    Private Function Crossover(ByVal parentA() As Double, ByVal parentB() As Double) As Double()
        Dim child(2) As Double
        For k As Integer = 0 To 2
            child(k) = If(Rnd() > 0.5, parentA(k), parentB(k)) + (Rnd() * 0.1 - 0.05)
        Next : Return child
    End Function
    Private Sub ApplyLevelDrift()
        Dim log As New List(Of String)
        For i As Integer = 0 To tankCount - 1
            ' For example, level 500 with capacity 1000 has a threshold of 1. A drift of 0.8 is
            ' therefore dropped, and a drift of 4 is stored.
            Dim oldLevel As Double = state.Levels(i), newLevel As Double = state.Levels(i) * (1 + (Rnd() * 0.02 - 0.01))
            ' Drift is at most 1% of the old level. It is stored only when it exceeds 0.1% of
            ' state.Capacities(i).
            If Abs(oldLevel - newLevel) > state.Capacities(i) * 0.001 Then
                log.Add(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(FoulingMonitor.Rb1o5L), 3, Nothing, 1371687130), i + 1, oldLevel, newLevel))
                state.Levels(i) = newLevel
            End If
        Next
    End Sub
    ''' <summary>
    ''' Takes 5% of the mean forecast for days 1 through 7, adds Zn39Cr and rounds to two decimals.
    ''' For example, a mean of 200 on a half-full item gives 10 + 750 = 760.
    ''' </summary>
    Private Function d0N8Eq(ByVal item As Integer) As Double
        Dim values(6) As Double
        For i As Integer = 0 To 6
            values(i) = ForecastUsage(item, i + 1)
        Next
        Dim forecast As Double = values.Average() * 0.05 : forecast += Zn39Cr(item) : Return System.Math.Round(forecast, 2)
    End Function
    ''' <summary>
    ''' baseShare is fixed at 0, so the result runs from 500 when empty to 1000 when full.
    ''' </summary>
    Private Function Zn39Cr(ByVal item As Integer) As Double
        Dim baseShare As Double = 0, fillRatio As Double = state.Levels(item) / state.Capacities(item)
        Return 500 * (1 + baseShare + fillRatio)
    End Function
    Private Sub CompoundRate()
        Dim log As New List(Of String)
        For i As Integer = 0 To tankCount - 1
            ' For example, a rate of 0.2 with efficiency 10 becomes 0.22. A next efficiency of 50
            ' gives 0.33, which is capped to 0.3.
            Dim rate As Double = state.Rate * (1 + GetEfficiency(i) / 100)
            ' The rate compounds across items in loop order and is capped at 0.3 after each step.
            ' Each step raises it by GetEfficiency's average fill percent of itself.
            state.Rate = Math.Min(0.3, rate)
            log.Add(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(0, 658951898, 0), i + 1, state.Rate))
        Next
    End Sub
    ''' <summary>
    ''' Every item under 90 percent full gets a zero-amount fill order through AddFillOrder.
    ''' </summary>
    Private Sub CheckFillPercents()
        Dim log As New List(Of String)
        For i As Integer = 0 To tankCount - 1
            Dim score As Double = GetFillPercent(i)
            If score < 90 Then
                log.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(4, "Ï"c, 72481775), i + 1, score))
                AddFillOrder(i)
            End If
        Next
    End Sub
    Private Sub AddFillOrder(ByVal item As Integer)
        CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(1, 658951008, 1), CallType.Method, New TankOrder() With {.TankIndex = item, .Kind = c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(30, 4, 440082119), .Amount = 0, .DueDate = DateTime.Now.AddDays(2)})
    End Sub
    ''' <summary>
    ''' The fee is 2% of the price. Prices below the one-day forecast also add 10% of the gap. For
    ''' example, price 100 against 150 gives 2 + 5 = 7.
    ''' </summary>
    Private Function GetFeeAndDiscount(ByVal price As Double, ByVal item As Integer) As Double
        Dim reference As Double = ForecastUsage(item, 1), fee As Double = price * 0.02, discount As Double
        discount = If(price < reference, (reference - price) * 0.1, 0)
        Return fee + discount
    End Function
    Private Sub RaiseLevelsBySpread()
        ' Each spread is divided by item i's own capacity, so spread(i, j) and spread(j, i) differ
        ' when capacities differ. The diagonal stays 0.
        Dim spread As Double(,) = New Double(tankCount - 1, tankCount - 1) {}
        For i As Integer = 0 To tankCount - 1
            For j As Integer = 0 To tankCount - 1
                If i <> j Then spread(i, j) = System.Math.Abs(state.Levels(i) - state.Levels(j)) / state.Capacities(i)
            Next : Next
        ' The new levels go into a separate array that replaces state.Levels only after every item
        ' is done.
        Dim levels(tankCount - 1) As Double
        For i As Integer = 0 To tankCount - 1
            levels(i) = state.Levels(i)
        Next
        ' For example, levels 200 and 600 with capacities 1000 and 800 give spreads of 0.4 and
        ' 0.5. The levels become 200.04 and 600.05.
        For i As Integer = 0 To tankCount - 1
            For j As Integer = 0 To tankCount - 1
                ' Spreads are never negative, so this step can only raise levels. The clamp below
                ' bounds each level to 0 through state.Capacities(i).
                levels(i) += spread(i, j) * 0.1
            Next
            levels(i) = Math.Min(state.Capacities(i), Math.Max(0, levels(i)))
        Next : state.Levels = levels
    End Sub
End Class
