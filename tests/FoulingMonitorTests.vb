Public Class FoulingMonitorTests

    ' Water on both sides, hot 80->60 C, cold 20->30 C, 10 tubes of 0.02 m by 3.5 m, 1 kg/s each.
    Private Shared Function Configured(Optional hours As Double = 1000) As FoulingMonitor
        Dim w As New FoulingMonitor()
        w.SetTemperatures(80, 60, 20, 30)
        w.SetFluidProperties(4186, 4186, 998, 998, 0.001, 0.001, 0.6, 0.6)
        w.SetTubeGeometry(10, 0.02, 3.5)
        w.SetMassFlows(1, 1)
        w.SetDesignEfficiency(0.9)
        w.AddOperatingHours(hours)
        w.RecordCleaning()
        w.RecalculateAll()
        Return w
    End Function

    Private Shared Function LineCount(text As String) As Integer
        Return text.Split(ChrW(10)).Length
    End Function

    <Fact>
    Public Sub Recalculation_gives_efficiency_fouling_prognosis_and_reports()
        Dim w = Configured()
        ' Duty is the mean of hot 1*4186*20 W and cold 1*4186*10 W.
        Dim efficiency = w.CalculateEfficiency()
        Assert.Equal(62790 / w.CalculateExpectedDuty(), efficiency, 9)
        Assert.InRange(efficiency, 0.75, 0.9)
        Assert.False(w.EvaluateFouling())
        Assert.InRange((w.PredictLimitDate() - DateTime.Now).TotalDays, 6.9, 90.1)
        Assert.Contains("| 62790 |", w.BuildStatusReport())
        Dim report = w.BuildRiskAssessmentReport()
        Assert.Contains("Status: In operation", report)
        Assert.Contains($"Risk Level: {w.GetRiskLevel()}", report)
    End Sub

    <Fact>
    Public Sub Prognosis_is_later_for_a_slower_decline_above_the_limit()
        ' After 10 hours the baseline efficiency lies 0.02 above the current one for the slow unit
        ' and 0.04 above it for the fast one.
        Dim slow = Configured(10), fast = Configured(10)
        Dim efficiency = slow.CalculateEfficiency()
        fast.CalculateEfficiency()
        slow.SetDesignEfficiency(efficiency + 0.02)
        fast.SetDesignEfficiency(efficiency + 0.04)
        Dim slowDays = (slow.PredictLimitDate() - DateTime.Now).TotalDays, fastDays = (fast.PredictLimitDate() - DateTime.Now).TotalDays
        Assert.InRange(fastDays, 6.9, 90.1)
        Assert.InRange(slowDays, fastDays + 1, 90.1)
    End Sub

    <Fact>
    Public Sub Prognosis_without_a_decline_is_the_full_horizon()
        ' Cleaning before any operating hours are logged gives 0/0 days, which used to throw.
        Configured(0)
        Dim w = Configured()
        w.SetDesignEfficiency(0.8)
        Assert.InRange((w.PredictLimitDate() - DateTime.Now).TotalDays, 89.9, 90.1)
    End Sub

    <Fact>
    Public Sub Equal_temperature_changes_and_a_low_duty_are_read_from_the_readings()
        Dim w = Configured()
        ' Both sides change by 15 K: the correction factor's ratio is 1 and the duty stays 62790 W.
        w.SetTemperatures(80, 65, 20, 35)
        Assert.InRange(w.CalculateEfficiency(), 0.75, 0.9)
        ' A quarter of that duty shows a fouling resistance above its limit.
        w.SetTemperatures(80, 75, 20, 22.5)
        Assert.True(w.EvaluateFouling())
    End Sub

    <Fact>
    Public Sub Set_up_routines_log_and_risk_reports_carry_computed_numbers()
        Dim w = Configured()
        Dim logged = LineCount(w.GetEventLog())
        w.InitializeQueryHandling()
        w.InitializeAnomalyDetection()
        Dim log = w.GetEventLog()
        Assert.True(LineCount(log) >= logged + 20)
        Assert.Contains("Fouling resistance: ", log)
        Assert.Contains("Efficiency recorded: ", log)
        Assert.Contains("Energy balance within 5%: False", log)
        Assert.Contains($"Last Score Age: {w.CalculatePerformanceScore()}", w.BuildRiskDashboard())
        Assert.Contains($"Confidence: {100 - w.EfficiencyDeviationPercent()}", w.BuildEnterpriseRiskSummary())
    End Sub

    <Fact>
    Public Sub Optimisation_and_sequences_act_on_the_state()
        Dim w = Configured()
        Dim errors = LineCount(w.GetErrorLog())
        Dim sensitivities = w.CalculateEfficiencySensitivities()
        Assert.Equal(3, sensitivities.Count)
        Assert.DoesNotContain(0.0, sensitivities.Values)
        ' Every readiness check after the four start-up steps passes, so no error is logged.
        w.RunStartUpSequence()
        Assert.Contains("Start-up: duty", w.GetEventLog())
        Assert.Equal(errors, LineCount(w.GetErrorLog()))
        Assert.All(w.Forecast(10).Values, Sub(value) Assert.True(value > 0))
        Assert.InRange(w.f7HNp5(), 50, 100)
        ' The shutdown sequence ends by stopping both flows.
        Assert.True(w.CalculateMaximumDuty() > 0)
        w.RunShutdownSequence()
        Assert.Equal(0, w.CalculateMaximumDuty())
    End Sub

    <Fact>
    Public Sub Mode_set_by_SetOperatingMode_selects_its_adjustment()
        Dim w = Configured()
        Dim limit = w.CalculateMaximumDuty()
        w.SetOperatingMode(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(2, "5"c, 72478878))
        w.ApplyOperatingMode()
        Assert.Equal(limit * 1.05, w.CalculateMaximumDuty(), 6)
    End Sub

    <Fact>
    Public Sub Rejected_input_keeps_the_state_and_logs_an_error()
        Dim w = Configured()
        Dim capacity = w.CalculateExpectedDuty()
        Dim errors = LineCount(w.GetErrorLog())
        w.SetTemperatures(600, 60, 20, 30)
        Assert.Contains("Mimo rozsah!", w.BuildStatusReport())
        w.SetTubeGeometry(0, 0.02, 3.5)
        Assert.Equal(capacity, w.CalculateExpectedDuty())
        Assert.Equal(errors + 2, LineCount(w.GetErrorLog()))
    End Sub

End Class
