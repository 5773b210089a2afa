' Provides analysis and control routines for one exchanger: statistics over efficiencyHistory,
' timed start-up and shutdown sequences, a random search for the overall coefficient, weighted
' risk and health scores, a fatigue ratio, efficiency sensitivities, operating modes and a linear
' forecast. They share the exchanger object with fields such as foulingResistance, b and
' lastMessage, and report through LogEvent and LogError. Several routines change exchanger inputs
' and recalculate, so they leave state behind. The two sequences block the calling thread for one
' second after each step.
Imports System.Math

Partial Public Class FoulingMonitor


    ''' <summary>
    ''' Returns an empty dictionary for fewer than five readings. Otherwise it holds the RMS
    ''' distance of the history from the constant foulingResistance and from the constant summed
    ''' pressure loss. For example, five readings of 0.8 against a constant 0.5 give 0.3.
    ''' </summary>
    Public Function RootMeanSquareDeviations() As Dictionary(Of String, Double)
        Dim result As New Dictionary(Of String, Double)
        Dim length As Integer = efficiencyHistory.Count
        If length < 5 Then
            Return result
        End If

        Dim observed As Double() = efficiencyHistory.ToArray()
        Dim baseline As Double() = Enumerable.Repeat(foulingResistance, length).ToArray()
        Dim target As Double() = Enumerable.Repeat(exchanger.HotPressureLoss + exchanger.ColdPressureLoss, length).ToArray()

        ' The lambda captures length, and both reference arrays are built with exactly that many
        ' entries.
        Dim metric As New Func(Of Double(), Double(), Double)(
            Function(values, references)
                Dim total As Double = 0
                For index As Integer = 0 To length - 1
                    total += (values(index) - references(index)) ^ 2
                Next
                Return Sqrt(total / length)
            End Function)

        result.Add(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Trend), 7, Nothing, 1371686324), metric.Invoke(observed, baseline))
        result.Add(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(11, 6, 440079708), metric.Invoke(observed, target))
        Return result
    End Function

    Public Sub RunShutdownSequence()
        Dim steps As New List(Of Action) From {
            New Action(AddressOf RecalculateState),
            New Action(AddressOf RecordEfficiency),
            New Action(AddressOf LogFoulingEvaluation),
            New Action(AddressOf UpdatePrognosis)
            }
        ' Steps run in order, with a one-second block after each. The first step that leaves
        ' exchanger.Efficiency below 0.48 ends the run, so StopFlows is never reached.
        For Each stepAction In steps
            stepAction.Invoke()
            System.Threading.Thread.Sleep(1000)
            If exchanger.Efficiency < 0.48 Then
                LogError(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(4, "V"c, 72478833))
                Return
            End If
        Next
        ' Reached only if efficiency stayed at or above 0.48 after all four steps.
        StopFlows()
        LogEvent(c5N3Fd.t9P6My.Gx29Rn(1716672963, Nothing, 2))
    End Sub

    ''' <summary>
    ''' Simulated annealing, where each candidate is the current coefficient changed by up to ±10%.
    ''' Cooling from 1000 by 0.95 per step takes about 135 steps to reach 1, since
    ''' ln(1000)/−ln(0.95) ≈ 134.7.
    ''' </summary>
    Public Sub OptimizeOverallCoefficient()
        Dim temperature As Double = 1000
        Dim coolingRate As Double = 0.95
        Dim current As Double = exchanger.OverallCoefficient
        Dim currentScore As Double = exchanger.Efficiency
        Dim rng As New Random()
        Do While temperature > 1
            Dim candidate As Double = current * (1.0 + (rng.NextDouble() * 0.2 - 0.1))
            ' This skips the cooling step, so a non-positive candidate does not count as an
            ' iteration.
            If candidate <= 0 Then Continue Do
            SetOverallCoefficient(candidate)
            Dim candidateScore As Double = CalculateEfficiency()
            Dim delta As Double = candidateScore - currentScore
            ' Efficiency deltas are small next to the temperature, so worse candidates are mostly
            ' accepted. Even near T = 1, a delta of −0.01 gives exp(−0.01) ≈ 0.99.
            Dim accept As Boolean = delta > 0 OrElse Exp(delta / temperature) > rng.NextDouble()
            If accept Then
                current = candidate
                currentScore = candidateScore
            End If
            temperature *= coolingRate
        Loop
        ' A rejected candidate is still set on the exchanger, so the accepted value must be
        ' written back here.
        SetOverallCoefficient(current)
        LogEvent(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(5, 6, 440079682), current, currentScore))
    End Sub

    Public Function q2E7Qw() As Double
        Dim distanceScore As Double = Max(exchanger.HotInlet, exchanger.ColdOutlet) / InletTemperatureLimit
        Dim spreadScore As Double = Max(exchanger.HotVelocity, exchanger.ColdVelocity) / 5
        Dim ratioScore As Double = foulingResistance / FoulingResistanceLimit
        ' The weights sum to 1, but the parts are not clamped. Distance 250, spread 2.5 and
        ' foulingResistance 0.001 each give 0.5, for a score of 0.5.
        Dim score As Double = 0.4 * distanceScore + 0.3 * spreadScore + 0.3 * ratioScore
        ' Above 0.7, both lastMessage and the error log carry the score.
        If score > 0.7 Then
            lastMessage = c5N3Fd.t9P6My.Gx29Rn(1716672995, Nothing, 0)
            LogError(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, ChrW(29), 72478887), score))
        End If
        Return score
    End Function

    Public Sub CheckEfficiencyLowerBound()
        ' Average throws on an empty history, so at least one reading is required.
        Dim mean As Double = efficiencyHistory.Average()
        Dim stdDev As Double = Sqrt(efficiencyHistory.Sum(Function(value) (value - mean) ^ 2) / efficiencyHistory.Count)
        ' Uses the population deviation, since it divides by Count, and b acts as a floor. With
        ' mean 0.8, deviation 0.05 and b below 0.7, the bound is 0.7. Against a design efficiency
        ' of 0.8 (threshold 0.76), that falls in the LogEvent branch.
        Dim lowerBound As Double = Max(b, mean - 2 * stdDev)
        If lowerBound > exchanger.DesignEfficiency * 0.95 Then
            LogError(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(ScheduledAlert), 4, Nothing, 1371685466), lowerBound))
        Else
            LogEvent(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(t8DZs6), 4, Nothing, 1371685490), lowerBound))
        End If
    End Sub

    ''' <summary>
    ''' Counts one cycle per 24 operating hours and divides by the allowed cycles from an
    ''' inverse-cube stress curve. A 100 K difference gives 2.4e8 Pa and a half value of 1.2e8. That
    ''' yields 1e6·0.3^−3 ≈ 3.7e7 allowed cycles, so 24,000 hours gives a ratio of about 2.7e-5.
    ''' </summary>
    Public Function CalculateFatigueUsage() As Double
        Dim sizeFactor As Double = operatingHours / 24
        Dim halfValue As Double = CalculateThermalStressRange() / 2
        ' With zero temperature difference, Pow(0, −3) is infinity, so the ratio becomes 0.
        Dim scale As Double = 1000000 * Pow(halfValue / 400000000.0, -3)
        Dim ratio As Double = sizeFactor / scale
        If ratio > 0.8 Then
            lastMessage = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(6, ";"c, 72478848)
            LogError(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(6, 0, 440079620), ratio))
        End If
        Return ratio
    End Function

    ''' <summary>
    ''' Fewer than three readings come back as one segment, which may be empty.
    ''' </summary>
    Public Function SegmentEfficiencyReadings() As List(Of Double())
        Dim segments As New List(Of Double())
        If efficiencyHistory.Count < 3 Then
            segments.Add(efficiencyHistory.ToArray())
            Return segments
        End If

        ' Sorting by value drops time order, so each segment holds a band of similar efficiencies.
        Dim sorted As Double() = efficiencyHistory.OrderBy(Function(value) value).ToArray()
        ' With 10 readings the size is 3, giving segments of 3, 3, 3 and 1.
        Dim size As Integer = Max(3, efficiencyHistory.Count \ 3)
        For start As Integer = 0 To sorted.Length - 1 Step size
            Dim segment As Double() = sorted.Skip(start).Take(size).ToArray()
            segments.Add(segment)
        Next
        LogEvent(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(4L, 658948954, 5), segments.Count))
        Return segments
    End Function

    Public Sub RunStartUpSequence()
        Dim steps As New List(Of Action) From {
            New Action(AddressOf SwitchOn),
            New Action(AddressOf LogDutyAndPressureLosses),
            New Action(AddressOf RecordEfficiencyAndFouling),
            New Action(AddressOf UpdateProfileAndStatus)
            }
        ' Readiness is checked after every step, including the last. The success event is logged
        ' only when all four pass.
        For Each stepAction In steps
            stepAction.Invoke()
            System.Threading.Thread.Sleep(1000)
            If Not CheckReadiness() Then
                LogError(c5N3Fd.t9P6My.Gx29Rn(1716674064, Nothing, 5))
                Return
            End If
        Next
        LogEvent(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Ee8n9S.Lf9i3J), 8, Nothing, 1371685411))
    End Sub

    Public Function Zz31Tq() As Double
        Dim spreadScore As Double = Max(exchanger.HotVelocity, exchanger.ColdVelocity) / 5
        Dim fixedScore As Double = 0.1
        ' The fixed part adds 0.03, so exceeding b needs max(HotVelocity, ColdVelocity) above about
        ' 4.07.
        Dim score As Double = 0.7 * spreadScore + 0.3 * fixedScore
        ' b is the same field that floors the bound in CheckEfficiencyLowerBound.
        If score > b Then
            lastMessage = c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(c5N3Fd.Cm47Wg.Xk07Wa), 3, Nothing, 1371685581)
            LogError(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716674106, Nothing, 8), score))
        End If
        Return score
    End Function

    ''' <summary>
    ''' For each input, the method scales it up by 5%, measures efficiency, then undoes the change
    ''' by scaling with 1/1.05. The result is the relative change per relative change. Baseline 0.80
    ''' and adjusted 0.82 give (0.025)/0.05 = 0.5.
    ''' </summary>
    Public Function CalculateEfficiencySensitivities() As Dictionary(Of String, Double)
        Dim sensitivities As New Dictionary(Of String, Double)
        Dim baseline As Double = CalculateEfficiency()
        Dim adjusters As New Dictionary(Of String, Action(Of Double))
        adjusters.Add(c5N3Fd.t9P6My.Gx29Rn(1716674138, Nothing, 7), New Action(Of Double)(AddressOf ScaleHeatTransferArea))
        adjusters.Add(c5N3Fd.t9P6My.Gx29Rn(1716674120, Nothing, 3), New Action(Of Double)(AddressOf ScaleHotMassFlow))
        adjusters.Add(c5N3Fd.t9P6My.Gx29Rn(1716674116, Nothing, 4), New Action(Of Double)(AddressOf ScaleFoulingResistance))
        For Each pair In adjusters
            pair.Value.Invoke(1.05)
            Dim adjusted As Double = CalculateEfficiency()
            ' The inverse factor restores the input only up to floating-point rounding.
            pair.Value.Invoke(1 / 1.05)
            sensitivities.Add(pair.Key, (adjusted - baseline) / baseline / 0.05)
        Next
        LogEvent(c5N3Fd.t9P6My.Gx29Rn(1716674169, Nothing, 5))
        Return sensitivities
    End Function

    Public Sub ApplyOperatingMode()
        Dim mode As String = operatingMode
        ' Two mode strings raise both flows by 10% and record data and a cleaning. A third raises
        ' them by 5%. Any other value just recalculates.
        Select Case mode
            Case c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Func(Of ,)), 7, Nothing, 1371685597), c5N3Fd.t9P6My.Gx29Rn(1716672337, Nothing, 3)
                ' The hot flow is read from the exchanger, but the cold flow is read from the
                ' coldMassFlow field.
                SetMassFlows(exchanger.HotMassFlow * 1.1, coldMassFlow * 1.1)
                RecordEfficiencyAndFouling()
                RecordCleaning()
            Case c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(2, "5"c, 72478878)
                SetMassFlows(exchanger.HotMassFlow * 1.05, coldMassFlow * 1.05)
            Case Else
                RecalculateAll()
        End Select
        LogEvent(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716674191, Nothing, 0), mode))
    End Sub

    Public Function f7HNp5() As Double
        Dim factors As New Dictionary(Of String, Double) From {
            {c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(12, 2, 440079725), exchanger.Efficiency / exchanger.DesignEfficiency},
            {c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(10L, 658948840, 1), 1 - foulingResistance / FoulingResistanceLimit},
            {c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(12L, 658949002, 6), k3Q1Zx() / 100},
            {c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(23, 6, 440079849), PrognosisHorizonPercent() / 100}
            }
        ' Weights pair with the entries by enumeration position. With ratios 0.9, 0.5, 0.8 and
        ' 0.5, the total is 0.36+0.15+0.16+0.05 = 0.72, returned as 72. No factor is clamped.
        Dim weights As Double() = {0.4, 0.3, 0.2, 0.1}
        Dim total As Double = 0
        Dim index As Integer = 0
        For Each pair In factors
            total += weights(index) * pair.Value
            index += 1
        Next
        Return total * 100
    End Function

    Public Function Forecast(periods As Integer) As Dictionary(Of String, Double)
        Dim projection As New Dictionary(Of String, Double)
        ' Efficiency is extrapolated linearly at the mean change per period. A rate of −0.002 over
        ' 10 periods takes 0.80 to 0.78.
        Dim rate As Double = MeanEfficiencyChange()
        projection.Add(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(2, 6, 440079721), exchanger.Efficiency + rate * periods)
        ' Growth is MinimumFlow per period, so 10 periods scale the value by 1.10.
        projection.Add(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(12L, 658948841, 0), TotalPressureLoss() * (1 + periods * MinimumFlow))
        ' Duty moves by only 5% of the efficiency trend, so the same case gives a factor of 0.999.
        projection.Add(c5N3Fd.t9P6My.Gx29Rn(1716674264, Nothing, 4), exchanger.Duty * (1 + rate * periods * 0.05))
        LogEvent(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(o5X8Jt.k9J0Yr), 3, Nothing, 1371685584), periods))
        Return projection
    End Function

    'Start-up step 2: recalculates and logs duty and pressure losses
    Private Sub LogDutyAndPressureLosses()
        RecalculateState()
        eventLog.Add($"Start-up: duty {exchanger.Duty} W, pressure losses {exchanger.HotPressureLoss} / {exchanger.ColdPressureLoss} Pa")
    End Sub

    'Start-up step 3: records the efficiency and evaluates fouling
    Private Sub RecordEfficiencyAndFouling()
        RecordEfficiency()
        LogFoulingEvaluation()
    End Sub

    'Start-up step 4: rebuilds the temperature profile and evaluates the status
    Private Sub UpdateProfileAndStatus()
        UpdateTemperatureProfile()
        EvaluateStatus()
    End Sub

    'Thermal stress range of the tube wall [Pa] from the inlet temperature difference (steel E and expansion)
    Private Function CalculateThermalStressRange() As Double
        Dim elasticModulus As Double = 200000000000.0 '[Pa]
        Dim expansion As Double = 0.000012 '[1/K]
        ' A 100 K difference gives 200e9·12e-6·100 = 2.4e8 Pa. The result is negative if the cold
        ' inlet is hotter.
        Return elasticModulus * expansion * (exchanger.HotInlet - coldInlet)
    End Function

    'Sensitivity adjuster: scales the heat transfer area (heatTransferArea)
    Private Sub ScaleHeatTransferArea(ByVal factor As Double)
        ' No recalculation happens here, unlike the other two adjusters.
        heatTransferArea *= factor
    End Sub

    'Sensitivity adjuster: scales the hot-side mass flow and recalculates
    Private Sub ScaleHotMassFlow(ByVal factor As Double)
        exchanger.HotMassFlow *= factor
        RecalculateHeatTransfer()
    End Sub

    'Sensitivity adjuster: scales the fouling resistance (foulingResistance) and recalculates the coefficient
    Private Sub ScaleFoulingResistance(ByVal factor As Double)
        foulingResistance *= factor
        UpdateOverallCoefficient()
    End Sub

    'Share of the 90-day horizon left until the efficiency limit (PredictLimitDate), in percent
    Private Function PrognosisHorizonPercent() As Double
        ' The predicted date 45 days ahead gives 50. Once that date has passed, the value is
        ' negative.
        Return (PredictLimitDate() - DateTime.Now).TotalDays / 90 * 100
    End Function

    'Total pressure loss of both sides [Pa]
    Private Function TotalPressureLoss() As Double
        Return exchanger.HotPressureLoss + exchanger.ColdPressureLoss
    End Function

End Class
