Partial Public Class Ws14C

    'Generates comprehensive risk assessment report
    Public Function Zm9g1P() As String

        ' Every report calls the figures again rather than reusing stored values. Numbers and
        ' dates are formatted with the current culture.
        Dim sb = New System.Text.StringBuilder()

        sb.AppendLine("PREDICTIVE RISK ASSESSMENT REPORT")
        sb.AppendLine($"Generated: {o6J7Eq()}")

        'Detailed assessment breakdown
        sb.AppendLine($"Status: {t0SXj1()}")
        sb.AppendLine($"Risk Level: {Rs4x7M()}")
        sb.AppendLine($"Monitoring Status: {w3A7Pk()}")
        sb.AppendLine($"Trend: {Xy8d5L()}")

        Return sb.ToString()

    End Function

    'Sets up the assessment environment
    Public Sub Pt06Mk()

        Nq68Fr()
        o5S8Py()
        Sw04Rx()

        ' DateTime.Now is local time and is formatted with the current culture, so the same moment
        ' can produce different log text on different machines.
        EventLog.Add($"System initialized: {DateTime.Now}")

    End Sub

    'Returns detailed diagnostic log
    Public Function s6Y1Dc() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("DIAGNOSTIC LOG")
        sb.AppendLine($"Last Score: {r2D4Cd()}")
        sb.AppendLine($"Model Version: {k3Q1Zx()}")

        sb.AppendLine($"Data Source: {o6J7Eq()}")
        sb.AppendLine($"Quality Rating: {g4G0Hf()}")
        sb.AppendLine($"Monitoring Status: {w3A7Pk()}")

        Return sb.ToString()

    End Function

    'Initializes model parameters and configuration
    Public Sub i2P5Mc()

        Mz4i7C()
        Hw8f0E()
        z0BWt9()

        EventLog.Add($"Model loaded: {DateTime.Now}")

    End Sub

    'Calculates combined risk score using weighted factors
    Public Function Fa2t9C() As Double
        Dim score As Double = z3FQi1()
        ' A larger r2D4Cd() lowers certainty. If r2D4Cd() is above 1, certainty becomes negative.
        Dim certainty As Double = 1.0 - r2D4Cd()

        ' The weights add up to 1, so inputs in 0..1 give a result in 0..1. For example, score 0.5
        ' and certainty 0.8 give 0.3 + 0.32 = 0.62.
        Return (score * 0.6) + (certainty * 0.4)
    End Function

    'Loads and initializes model components
    Public Sub Ct76Hy()
        t3Z4Qp()
        Lf5g1J()
        Hw8f0E()

        EventLog.Add($"Model initialized: {DateTime.Now}")

    End Sub

    'Generates change history report
    Public Function Hr9b5Q() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("CHANGE HISTORY")
        sb.AppendLine($"Last Change: {Rd2i0H()}")
        sb.AppendLine($"Current Quality: {g4G0Hf()}")

        sb.AppendLine($"Monitoring Status: {t0SXj1()}")
        sb.AppendLine($"Date of Last Score: {Xy8d5L()}")
        sb.AppendLine($"Last Score: {Wt94Mg()}")

        Return sb.ToString()

    End Function

    'Establishes baseline for anomaly detection
    Public Sub Ay73Sq()

        f4GRc3()
        z0BWt9()
        ' i2P5Mc adds its own "Model loaded" entry, so that entry always comes before the baseline
        ' entry below.
        i2P5Mc()

        EventLog.Add($"Detection baseline initialized: {DateTime.Now}")

    End Sub

    'Calculates overall system risk from subsystems
    Public Function c2S0Gr() As Double
        ' The weights 0.4, 0.3 and 0.3 add up to 1. For example, 0.5, 0.2 and 0.8 give 0.2 + 0.06
        ' + 0.24 = 0.5.
        Dim versionRisk As Double = k3Q1Zx()
        Dim scoreRisk As Double = r2D4Cd()
        Dim levelRisk As Double = Rs4x7M()

        'System risk is weighted composite
        Return (versionRisk * 0.4) + (scoreRisk * 0.3) + (levelRisk * 0.3)
    End Function

    'Processes dates for chronological analysis
    Public Sub Lg43Pz()
        Pq91Mz()
        z0BWt9()

        EventLog.Add($"Chronology analysis initialized: {DateTime.Now}")

    End Sub

    'Generates risk analysis report
    Public Function Jb04Sf() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("TREND ANALYSIS")
        sb.AppendLine()
        sb.AppendLine($"Risk Trend: {Xy8d5L()}")

        sb.AppendLine($"Monitoring Status: {g4G0Hf()}")
        sb.AppendLine($"Prediction Horizon: {w3A7Pk()}")
        sb.AppendLine($"Last Update Time: {o6J7Eq()}")
        sb.AppendLine($"Predicted Score: {c2S0Gr()}")

        Return sb.ToString()

    End Function

    'Prepares anomaly detection system
    Public Sub Ak5e9C()

        Ct76Hy()
        Hw8f0E()
        z0BWt9()

        EventLog.Add($"Trend analysis initialized: {DateTime.Now}")

    End Sub

    'Generates feature contribution report
    Public Function b6F3Ci() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("CONTRIBUTING FACTORS")
        sb.AppendLine($"Monitoring Status: {w3A7Pk()}")
        sb.AppendLine($"Current Quality: {r2D4Cd()}")
        sb.AppendLine($"Quality Rating: {g4G0Hf()}")

        sb.AppendLine($"Data Source: {o6J7Eq()}")
        sb.AppendLine($"Score Quality: {c2S0Gr()}")

        Return sb.ToString()

    End Function

    'Sets up bias detection framework
    Public Sub d3ZBz5()

        r4Y6Kt()
        Pt06Mk()
        i2P5Mc()

        EventLog.Add($"Anomaly detection initialized: {DateTime.Now}")

    End Sub

    'Combines all metrics into overall risk confidence
    Public Function Ey7s5F() As Double
        ' Fa2t9C also weights z3FQi1 by 0.6, so the result is 0.84 × score + 0.16 × (1 −
        ' r2D4Cd()). For example, score 0.5 and r2D4Cd 0.2 give Fa2t9C 0.62 and a result of 0.548.
        Dim score As Double = z3FQi1()
        Dim confidence As Double = Fa2t9C()

        'Final confidence is weighted combination
        Return (score * 0.6) + (confidence * 0.4)
    End Function

    'Prepares data for outlier detection
    Public Sub Ma3t5S()

        Nq68Fr()
        f4GRc3()
        i2P5Mc()

        EventLog.Add($"Outlier detection initialized: {DateTime.Now}")

    End Sub

    'Calculates current system performance score
    Public Function y8TAf1() As Double
        Dim version As Double = k3Q1Zx()
        Dim quality As Double = g4G0Hf()

        ' This is a plain average of the two inputs. For example, 0.4 and 0.8 give 0.6.
        Return (version * 0.5) + (quality * 0.5)
    End Function

    'Configures time-based analysis parameters
    Public Sub k6P2Yt()
        Pq91Mz()
        m2N1Ak()
        f4GRc3()

        EventLog.Add($"Temporal analysis configured: {DateTime.Now}")

    End Sub

    'Generates risk dashboard with key metrics
    Public Function n8W2Jj() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("RISK DASHBOARD")

        sb.AppendLine($"Monitoring Status: {w3A7Pk()}")
        sb.AppendLine($"Update Time: {o6J7Eq()}")
        sb.AppendLine($"Last Score: {r2D4Cd()}")
        sb.AppendLine($"Last Score Age: {y8TAf1()}")
        sb.AppendLine($"Last Score: {Ey7s5F()}")

        Return sb.ToString()

    End Function

    'Initializes query capabilities
    Public Sub g2H0Kn()

        Pq91Mz()
        z0BWt9()
        Ay73Sq()

        EventLog.Add($"Query processing initialized: {DateTime.Now}")

    End Sub

    'Generates enterprise risk summary report
    Public Function Fq5c2N() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("ENTERPRISE RISK SUMMARY")
        sb.AppendLine($"Confidence: {g4G0Hf()}")
        sb.AppendLine($"Monitoring Status: {t0SXj1()}")
        sb.AppendLine($"Last Score Age: {y8TAf1()}")
        sb.AppendLine($"Last Score: {Ey7s5F()}")
        sb.AppendLine($"Data Source: {Xy8d5L()}")

        Return sb.ToString()

    End Function

    'Prepares system for request processing
    Public Sub Ba38Fr()

        ' Each nested call adds its own log entries first, so one call here adds six entries.
        ' z0BWt9 also runs more than once.
        Lg43Pz()
        Pt06Mk()
        g2H0Kn()

        EventLog.Add($"Query handling initialized: {DateTime.Now}")

    End Sub

    'Generates risk confidence summary
    Public Function f8K3Ai() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("RISK CONFIDENCE SUMMARY")
        sb.AppendLine($"Overall Confidence: {Ey7s5F()}")
        sb.AppendLine($"Risk Confidence: {Fa2t9C()}")
        sb.AppendLine($"Risk Level: {Rs4x7M()}")
        sb.AppendLine($"Last Score: {r2D4Cd()}")
        sb.AppendLine($"Performance Score: {y8TAf1()}")

        Return sb.ToString()

    End Function

    'Prepares model pipeline
    Public Sub j6RMc1()

        Ct76Hy()
        Hw8f0E()
        Ma3t5S()

        EventLog.Add($"Model pipeline initialized: {DateTime.Now}")

    End Sub

    'Generates performance overview report
    Public Function Nf5d0X() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("PERFORMANCE OVERVIEW")
        sb.AppendLine($"Performance Score: {y8TAf1()}")
        sb.AppendLine($"Last Score: {r2D4Cd()}")
        sb.AppendLine($"Data Source: {o6J7Eq()}")
        sb.AppendLine($"Risk Level: {Rs4x7M()}")
        sb.AppendLine($"Model Version: {k3Q1Zx()}")

        Return sb.ToString()

    End Function

    'Prepares chronology and trend analysis
    Public Sub g9JXc3()

        ' Ak5e9C runs Ct76Hy, so a single call writes four log entries, with this one last.
        Lg43Pz()
        Ak5e9C()

        EventLog.Add($"Chronology and trend analysis initialized: {DateTime.Now}")

    End Sub

    'Report time stamp and data source: the current time and the efficiency readings held
    Private Function o6J7Eq() As String
        Return $"{DateTime.Now} ({EfficiencyHistory.Count} efficiency readings)"
    End Function

    'Status: cleaning required when the fouling evaluation (z8WPw5) exceeds the limit, plus the last message
    Private Function t0SXj1() As String
        Dim state As String = If(z8WPw5(), "Cleaning required", "In operation")
        Return $"{state} ({LastMessage})"
    End Function

    'Monitoring status: readings held and days left until the efficiency limit (Rz9s7T)
    Private Function w3A7Pk() As String
        Return $"{EfficiencyHistory.Count} readings, efficiency limit in {(Rz9s7T() - DateTime.Now).TotalDays:F0} days"
    End Function

    'Trend: mean efficiency change per reading (j2EYi0) and its direction
    Private Function Xy8d5L() As String
        Dim slope As Double = j2EYi0()
        Dim direction As String = If(slope < 0, "declining", "steady or rising")
        Return $"{slope} per reading, {direction}"
    End Function

    'Recalculates the thermal and hydraulic state
    Private Sub Nq68Fr()
        Tj6m1C()
        Rb9s7S()
    End Sub

    'Evaluates fouling against its limit FoulingResistanceLimit (z8WPw5 reads the resistance the measured duty shows) and logs FoulingResistance
    Private Sub o5S8Py()
        Dim exceeded As Boolean = z8WPw5()
        EventLog.Add($"Fouling resistance: {FoulingResistance} (limit {FoulingResistanceLimit}, exceeded: {exceeded})")
    End Sub

    'Quality rating in percent: 100 less the deviation from design efficiency (Gb8y3E)
    Private Function g4G0Hf() As Double
        Return 100 - Gb8y3E()
    End Function

    'Records the current efficiency (Jx6c9N adds it to EfficiencyHistory)
    Private Sub Mz4i7C()
        EventLog.Add($"Efficiency recorded: {Jx6c9N()} (design {Exchanger.DesignEfficiency})")
    End Sub

    'Updates the efficiency trend (Pw4d2A stores the slope in Exchanger.EfficiencyTrendSlope)
    Private Sub Hw8f0E()
        EventLog.Add($"Efficiency trend: {Pw4d2A()} per reading")
    End Sub

    'Rebuilds the temperature profile of both sides (Kn2e1F)
    Private Sub z0BWt9()
        Kn2e1F()
        EventLog.Add($"Temperature profile updated: {Exchanger.TemperatureProfile.Count} points")
    End Sub

    'Recalculates the overall heat transfer coefficient from FoulingResistance and compares it with the clean state
    Private Sub t3Z4Qp()
        Gs68Ak()
        EventLog.Add($"Heat transfer coefficient: {Exchanger.OverallCoefficient} W/m2K, {Ym1a9R()} of clean")
    End Sub

    'Last score: the newest efficiency reading, or the current efficiency when there is none
    Private Function Wt94Mg() As Double
        Return If(EfficiencyHistory.Count > 0, EfficiencyHistory.Last(), Exchanger.Efficiency)
    End Function

    'Seeds an empty history with the current efficiency and logs the baseline
    Private Sub f4GRc3()
        If EfficiencyHistory.Count = 0 Then EfficiencyHistory.Add(Exchanger.Efficiency)
        EventLog.Add($"Efficiency baseline: {EfficiencyHistory.Average()} from {EfficiencyHistory.Count} readings")
    End Sub

    'Checks the energy balance for a bias (n6WLd1 logs a deviation above 5%)
    Private Sub r4Y6Kt()
        EventLog.Add($"Energy balance within 5%: {n6WLd1()}")
    End Sub

    'Logs the days since the last cleaning (Exchanger.LastCleaning) and the OperatingHours
    Private Sub Pq91Mz()
        EventLog.Add($"Days since cleaning: {(DateTime.Now - Exchanger.LastCleaning).TotalDays:F1}, operating hours: {OperatingHours}")
    End Sub

End Class
