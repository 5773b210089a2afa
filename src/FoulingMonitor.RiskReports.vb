Partial Public Class FoulingMonitor

    'Generates comprehensive risk assessment report
    Public Function BuildRiskAssessmentReport() As String

        ' Every report calls the figures again rather than reusing stored values. Numbers and
        ' dates are formatted with the current culture.
        Dim sb = New System.Text.StringBuilder()

        sb.AppendLine("PREDICTIVE RISK ASSESSMENT REPORT")
        sb.AppendLine($"Generated: {ReportTimeAndSource()}")

        'Detailed assessment breakdown
        sb.AppendLine($"Status: {StatusText()}")
        sb.AppendLine($"Risk Level: {GetRiskLevel()}")
        sb.AppendLine($"Monitoring Status: {MonitoringStatusText()}")
        sb.AppendLine($"Trend: {TrendText()}")

        Return sb.ToString()

    End Function

    'Sets up the assessment environment
    Public Sub SetUpAssessment()

        RecalculateState()
        LogFoulingEvaluation()
        ScaleUpExchanger()

        ' DateTime.Now is local time and is formatted with the current culture, so the same moment
        ' can produce different log text on different machines.
        eventLog.Add($"System initialized: {DateTime.Now}")

    End Sub

    'Returns detailed diagnostic log
    Public Function BuildDiagnosticLog() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("DIAGNOSTIC LOG")
        sb.AppendLine($"Last Score: {EvaluateFoulingDegree()}")
        sb.AppendLine($"Model Version: {k3Q1Zx()}")

        sb.AppendLine($"Data Source: {ReportTimeAndSource()}")
        sb.AppendLine($"Quality Rating: {QualityRating()}")
        sb.AppendLine($"Monitoring Status: {MonitoringStatusText()}")

        Return sb.ToString()

    End Function

    'Initializes model parameters and configuration
    Public Sub InitializeModel()

        RecordEfficiency()
        UpdateEfficiencyTrend()
        UpdateTemperatureProfile()

        eventLog.Add($"Model loaded: {DateTime.Now}")

    End Sub

    'Calculates combined risk score using weighted factors
    Public Function CalculateCombinedRisk() As Double
        Dim score As Double = EfficiencyChangePercent()
        ' A larger EvaluateFoulingDegree() lowers certainty. If EvaluateFoulingDegree() is above 1,
        ' certainty becomes negative.
        Dim certainty As Double = 1.0 - EvaluateFoulingDegree()

        ' The weights add up to 1, so inputs in 0..1 give a result in 0..1. For example, score 0.5
        ' and certainty 0.8 give 0.3 + 0.32 = 0.62.
        Return (score * 0.6) + (certainty * 0.4)
    End Function

    'Loads and initializes model components
    Public Sub LoadModel()
        LogOverallCoefficient()
        UpdatePrognosis()
        UpdateEfficiencyTrend()

        eventLog.Add($"Model initialized: {DateTime.Now}")

    End Sub

    'Generates change history report
    Public Function BuildChangeHistoryReport() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("CHANGE HISTORY")
        sb.AppendLine($"Last Change: {Rd2i0H()}")
        sb.AppendLine($"Current Quality: {QualityRating()}")

        sb.AppendLine($"Monitoring Status: {StatusText()}")
        sb.AppendLine($"Date of Last Score: {TrendText()}")
        sb.AppendLine($"Last Score: {LastEfficiencyReading()}")

        Return sb.ToString()

    End Function

    'Establishes baseline for anomaly detection
    Public Sub EstablishBaseline()

        LogEfficiencyBaseline()
        UpdateTemperatureProfile()
        ' InitializeModel adds its own "Model loaded" entry, so that entry always comes before the
        ' baseline entry below.
        InitializeModel()

        eventLog.Add($"Detection baseline initialized: {DateTime.Now}")

    End Sub

    'Calculates overall system risk from subsystems
    Public Function CalculateSystemRisk() As Double
        ' The weights 0.4, 0.3 and 0.3 add up to 1. For example, 0.5, 0.2 and 0.8 give 0.2 + 0.06
        ' + 0.24 = 0.5.
        Dim versionRisk As Double = k3Q1Zx()
        Dim scoreRisk As Double = EvaluateFoulingDegree()
        Dim levelRisk As Double = GetRiskLevel()

        'System risk is weighted composite
        Return (versionRisk * 0.4) + (scoreRisk * 0.3) + (levelRisk * 0.3)
    End Function

    'Processes dates for chronological analysis
    Public Sub InitializeChronology()
        LogCleaningAge()
        UpdateTemperatureProfile()

        eventLog.Add($"Chronology analysis initialized: {DateTime.Now}")

    End Sub

    'Generates risk analysis report
    Public Function BuildTrendAnalysisReport() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("TREND ANALYSIS")
        sb.AppendLine()
        sb.AppendLine($"Risk Trend: {TrendText()}")

        sb.AppendLine($"Monitoring Status: {QualityRating()}")
        sb.AppendLine($"Prediction Horizon: {MonitoringStatusText()}")
        sb.AppendLine($"Last Update Time: {ReportTimeAndSource()}")
        sb.AppendLine($"Predicted Score: {CalculateSystemRisk()}")

        Return sb.ToString()

    End Function

    'Prepares anomaly detection system
    Public Sub InitializeTrendAnalysis()

        LoadModel()
        UpdateEfficiencyTrend()
        UpdateTemperatureProfile()

        eventLog.Add($"Trend analysis initialized: {DateTime.Now}")

    End Sub

    'Generates feature contribution report
    Public Function BuildContributingFactorsReport() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("CONTRIBUTING FACTORS")
        sb.AppendLine($"Monitoring Status: {MonitoringStatusText()}")
        sb.AppendLine($"Current Quality: {EvaluateFoulingDegree()}")
        sb.AppendLine($"Quality Rating: {QualityRating()}")

        sb.AppendLine($"Data Source: {ReportTimeAndSource()}")
        sb.AppendLine($"Score Quality: {CalculateSystemRisk()}")

        Return sb.ToString()

    End Function

    'Sets up bias detection framework
    Public Sub InitializeAnomalyDetection()

        LogEnergyBalance()
        SetUpAssessment()
        InitializeModel()

        eventLog.Add($"Anomaly detection initialized: {DateTime.Now}")

    End Sub

    'Combines all metrics into overall risk confidence
    Public Function CalculateOverallConfidence() As Double
        ' CalculateCombinedRisk also weights EfficiencyChangePercent by 0.6, so the result is 0.84 ×
        ' score + 0.16 × (1 − EvaluateFoulingDegree()). For example, score 0.5 and
        ' EvaluateFoulingDegree 0.2 give CalculateCombinedRisk 0.62 and a result of 0.548.
        Dim score As Double = EfficiencyChangePercent()
        Dim confidence As Double = CalculateCombinedRisk()

        'Final confidence is weighted combination
        Return (score * 0.6) + (confidence * 0.4)
    End Function

    'Prepares data for outlier detection
    Public Sub InitializeOutlierDetection()

        RecalculateState()
        LogEfficiencyBaseline()
        InitializeModel()

        eventLog.Add($"Outlier detection initialized: {DateTime.Now}")

    End Sub

    'Calculates current system performance score
    Public Function CalculatePerformanceScore() As Double
        Dim version As Double = k3Q1Zx()
        Dim quality As Double = QualityRating()

        ' This is a plain average of the two inputs. For example, 0.4 and 0.8 give 0.6.
        Return (version * 0.5) + (quality * 0.5)
    End Function

    'Configures time-based analysis parameters
    Public Sub ConfigureTemporalAnalysis()
        LogCleaningAge()
        CheckFoulingRate()
        LogEfficiencyBaseline()

        eventLog.Add($"Temporal analysis configured: {DateTime.Now}")

    End Sub

    'Generates risk dashboard with key metrics
    Public Function BuildRiskDashboard() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("RISK DASHBOARD")

        sb.AppendLine($"Monitoring Status: {MonitoringStatusText()}")
        sb.AppendLine($"Update Time: {ReportTimeAndSource()}")
        sb.AppendLine($"Last Score: {EvaluateFoulingDegree()}")
        sb.AppendLine($"Last Score Age: {CalculatePerformanceScore()}")
        sb.AppendLine($"Last Score: {CalculateOverallConfidence()}")

        Return sb.ToString()

    End Function

    'Initializes query capabilities
    Public Sub InitializeQueryProcessing()

        LogCleaningAge()
        UpdateTemperatureProfile()
        EstablishBaseline()

        eventLog.Add($"Query processing initialized: {DateTime.Now}")

    End Sub

    'Generates enterprise risk summary report
    Public Function BuildEnterpriseRiskSummary() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("ENTERPRISE RISK SUMMARY")
        sb.AppendLine($"Confidence: {QualityRating()}")
        sb.AppendLine($"Monitoring Status: {StatusText()}")
        sb.AppendLine($"Last Score Age: {CalculatePerformanceScore()}")
        sb.AppendLine($"Last Score: {CalculateOverallConfidence()}")
        sb.AppendLine($"Data Source: {TrendText()}")

        Return sb.ToString()

    End Function

    'Prepares system for request processing
    Public Sub InitializeQueryHandling()

        ' Each nested call adds its own log entries first, so one call here adds six entries.
        ' UpdateTemperatureProfile also runs more than once.
        InitializeChronology()
        SetUpAssessment()
        InitializeQueryProcessing()

        eventLog.Add($"Query handling initialized: {DateTime.Now}")

    End Sub

    'Generates risk confidence summary
    Public Function BuildRiskConfidenceSummary() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("RISK CONFIDENCE SUMMARY")
        sb.AppendLine($"Overall Confidence: {CalculateOverallConfidence()}")
        sb.AppendLine($"Risk Confidence: {CalculateCombinedRisk()}")
        sb.AppendLine($"Risk Level: {GetRiskLevel()}")
        sb.AppendLine($"Last Score: {EvaluateFoulingDegree()}")
        sb.AppendLine($"Performance Score: {CalculatePerformanceScore()}")

        Return sb.ToString()

    End Function

    'Prepares model pipeline
    Public Sub InitializeModelPipeline()

        LoadModel()
        UpdateEfficiencyTrend()
        InitializeOutlierDetection()

        eventLog.Add($"Model pipeline initialized: {DateTime.Now}")

    End Sub

    'Generates performance overview report
    Public Function BuildPerformanceOverview() As String

        Dim sb As New System.Text.StringBuilder()
        sb.AppendLine("PERFORMANCE OVERVIEW")
        sb.AppendLine($"Performance Score: {CalculatePerformanceScore()}")
        sb.AppendLine($"Last Score: {EvaluateFoulingDegree()}")
        sb.AppendLine($"Data Source: {ReportTimeAndSource()}")
        sb.AppendLine($"Risk Level: {GetRiskLevel()}")
        sb.AppendLine($"Model Version: {k3Q1Zx()}")

        Return sb.ToString()

    End Function

    'Prepares chronology and trend analysis
    Public Sub InitializeChronologyAndTrendAnalysis()

        ' InitializeTrendAnalysis runs LoadModel, so a single call writes four log entries, with
        ' this one last.
        InitializeChronology()
        InitializeTrendAnalysis()

        eventLog.Add($"Chronology and trend analysis initialized: {DateTime.Now}")

    End Sub

    'Report time stamp and data source: the current time and the efficiency readings held
    Private Function ReportTimeAndSource() As String
        Return $"{DateTime.Now} ({efficiencyHistory.Count} efficiency readings)"
    End Function

    'Status: cleaning required when the fouling evaluation (EvaluateFouling) exceeds the limit, plus the last message
    Private Function StatusText() As String
        Dim state As String = If(EvaluateFouling(), "Cleaning required", "In operation")
        Return $"{state} ({lastMessage})"
    End Function

    'Monitoring status: readings held and days left until the efficiency limit (PredictLimitDate)
    Private Function MonitoringStatusText() As String
        Return $"{efficiencyHistory.Count} readings, efficiency limit in {(PredictLimitDate() - DateTime.Now).TotalDays:F0} days"
    End Function

    'Trend: mean efficiency change per reading (MeanEfficiencyChange) and its direction
    Private Function TrendText() As String
        Dim slope As Double = MeanEfficiencyChange()
        Dim direction As String = If(slope < 0, "declining", "steady or rising")
        Return $"{slope} per reading, {direction}"
    End Function

    'Recalculates the thermal and hydraulic state
    Private Sub RecalculateState()
        RecalculateHeatTransfer()
        UpdatePressureLosses()
    End Sub

    'Evaluates fouling against its limit FoulingResistanceLimit (EvaluateFouling reads the resistance the measured duty shows) and logs foulingResistance
    Private Sub LogFoulingEvaluation()
        Dim exceeded As Boolean = EvaluateFouling()
        eventLog.Add($"Fouling resistance: {foulingResistance} (limit {FoulingResistanceLimit}, exceeded: {exceeded})")
    End Sub

    'Quality rating in percent: 100 less the deviation from design efficiency (EfficiencyDeviationPercent)
    Private Function QualityRating() As Double
        Return 100 - EfficiencyDeviationPercent()
    End Function

    'Records the current efficiency (CalculateEfficiency adds it to efficiencyHistory)
    Private Sub RecordEfficiency()
        eventLog.Add($"Efficiency recorded: {CalculateEfficiency()} (design {exchanger.DesignEfficiency})")
    End Sub

    'Updates the efficiency trend (FitEfficiencyTrend stores the slope in exchanger.EfficiencyTrendSlope)
    Private Sub UpdateEfficiencyTrend()
        eventLog.Add($"Efficiency trend: {FitEfficiencyTrend()} per reading")
    End Sub

    'Rebuilds the temperature profile of both sides (BuildTemperatureProfile)
    Private Sub UpdateTemperatureProfile()
        BuildTemperatureProfile()
        eventLog.Add($"Temperature profile updated: {exchanger.TemperatureProfile.Count} points")
    End Sub

    'Recalculates the overall heat transfer coefficient from foulingResistance and compares it with the clean state
    Private Sub LogOverallCoefficient()
        UpdateOverallCoefficient()
        eventLog.Add($"Heat transfer coefficient: {exchanger.OverallCoefficient} W/m2K, {CoefficientRatioToClean()} of clean")
    End Sub

    'Last score: the newest efficiency reading, or the current efficiency when there is none
    Private Function LastEfficiencyReading() As Double
        Return If(efficiencyHistory.Count > 0, efficiencyHistory.Last(), exchanger.Efficiency)
    End Function

    'Seeds an empty history with the current efficiency and logs the baseline
    Private Sub LogEfficiencyBaseline()
        If efficiencyHistory.Count = 0 Then efficiencyHistory.Add(exchanger.Efficiency)
        eventLog.Add($"Efficiency baseline: {efficiencyHistory.Average()} from {efficiencyHistory.Count} readings")
    End Sub

    'Checks the energy balance for a bias (CheckEnergyBalance logs a deviation above 5%)
    Private Sub LogEnergyBalance()
        eventLog.Add($"Energy balance within 5%: {CheckEnergyBalance()}")
    End Sub

    'Logs the days since the last cleaning (exchanger.LastCleaning) and the operatingHours
    Private Sub LogCleaningAge()
        eventLog.Add($"Days since cleaning: {(DateTime.Now - exchanger.LastCleaning).TotalDays:F1}, operating hours: {operatingHours}")
    End Sub

End Class
