' The class gathers report, check, scoring and maintenance routines around shared state: the
' exchanger object, foulingResistance, operatingHours, efficiencyHistory, lastMessage and the
' event and error logs. Setters reject bad input through RecordError. On success they store the
' value, call UpdateOverallCoefficient where the coefficient depends on it, and add a timestamped
' entry to eventLog. Checks either write lastMessage or call RecordError, and return a flag.
' Scoring functions weight the efficiency ratio, the fouling margin and a third factor into a
' percentage, and BuildFullReport joins several reports into one string.
Partial Public Class FoulingMonitor


#Region "Métodos y Funciones"
    Public Function BuildSummaryReport() As String

        Dim builder As New Text.StringBuilder
        ' Each line fills a format string from the c5N3Fd helpers with one current value, in this
        ' order: switch-off flag, lastMessage, efficiency, foulingResistance, GetRiskLevel and
        ' predicted limit date. This header line takes no argument.
        builder.AppendLine(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(SensorReader.Yq5x9.i9ECz), 1, Nothing, 1371687674))
        builder.AppendLine(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(ThresholdAlerts.c7XRb4), 1, Nothing, 1371687553), exchanger.IsSwitchedOff))
        builder.AppendLine(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(15L, 658950367, 2), lastMessage))
        builder.AppendLine(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716672184, Nothing, 8), exchanger.Efficiency))
        builder.AppendLine(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716672220, Nothing, 7), foulingResistance))
        builder.AppendLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(7, ChrW(&H15), 72481233), GetRiskLevel()))
        builder.AppendLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(13, 4, 440080420), exchanger.PredictedLimitDate))
        Return builder.ToString
    End Function
    Public Function CalculateHotPressureLoss() As Double


        ' The hot side uses the stored HotVelocity and tube geometry, with hotDensity taken from
        ' this class.
        Return CalculatePressureLoss(exchanger.HotMassFlow, hotDensity, exchanger.HotVelocity, exchanger.TubeLength, exchanger.TubeDiameter, exchanger.HotViscosity)
    End Function
    Public Function CalculateShellPressureLoss() As Double

        ' Velocity is mass flow over density times the free shell area, pi/4*(ShellDiameter^2 -
        ' TubeCount*TubeDiameter^2). For example, a shell of 1 with 100 tubes of 0.05 leaves about
        ' 0.589, so coldMassFlow 589 at coldDensity 1000 gives a velocity of about 1.0.
        Dim velocity = coldMassFlow / (coldDensity * (exchanger.ShellDiameter ^ 2 - exchanger.TubeCount * exchanger.TubeDiameter ^ 2) * Pi / 4)


        ' ShellDiameter goes where the hot side passes TubeLength, and shellHydraulicDiameter goes
        ' where it passes TubeDiameter.
        Return CalculatePressureLoss(coldMassFlow, coldDensity, velocity, exchanger.ShellDiameter, shellHydraulicDiameter, coldViscosity)
    End Function
    Public Sub SetOverallCoefficient(value As Double)

        ' Zero and negative values leave OverallCoefficient unchanged and add no event entry.
        If value <= 0 Then
            RecordError(c5N3Fd.t9P6My.Gx29Rn(1716672202, Nothing, 8))
        Else
            exchanger.OverallCoefficient = value
            eventLog.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(18, 2, 440081592), exchanger.OverallCoefficient, DateTime.Now))
        End If
    End Sub
    Public Function MeanEfficiencyChange() As Double


        ' Enumerable.Average throws on an empty list, so with fewer than two samples the function
        ' returns 0 before building the differences.
        If efficiencyHistory.Count < 2 Then Return 0.0

        Dim differences = New List(Of Double)()
        ' For a history of 0.80, 0.78, 0.75 the differences are -0.02 and -0.03, so the mean is
        ' -0.025. This is the same as (last - first)/(Count - 1).
        For index As Integer = 1 To efficiencyHistory.Count - 1
            differences.Add(efficiencyHistory(index) - efficiencyHistory(index - 1))
        Next
        Return differences.Average()
    End Function
    Public Sub CheckFoulingRate()

        Dim ratio = foulingResistance / operatingHours

        ' A ratio equal to the constant takes the else branch. As an example, foulingResistance
        ' 0.001 over 1000 hours gives 1e-6, which is above the constant.
        Dim aboveLimit As Boolean = ratio > 0.00000022831050228310502
        If aboveLimit Then
            lastMessage = c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(21, 4, 440081536)

        Else
            lastMessage = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(2, "="c, 72481339)
        End If


        ' The event entry is added whichever message was chosen.
        eventLog.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, "%"c, 72481303), DateTime.Now))
    End Sub
    Public Function k3Q1Zx() As Double

        ' logFactor rises with errorLog.Count and caps at 1 from 50 entries on. For example, 10
        ' errors give 0.2, which contributes (1-0.2)*0.2*100 = 16 points.
        Dim logFactor = Math.Min(1.0, errorLog.Count / 50.0)
        Dim stability = exchanger.Efficiency / exchanger.DesignEfficiency ' Factor de estabilidad
        Dim radiation = 1 - foulingResistance / FoulingResistanceLimit ' Factor de radiación
        ' The weights sum to 1, so design efficiency, zero fouling and an empty error log give
        ' 100. The terms are not clamped, so the score can leave the 0 to 100 range.
        Return (stability * 0.5 + radiation * 0.3 + (1 - logFactor) * 0.2) * 100.0
    End Function
    Public Sub SetFoulingResistance(value As Double)

        ' Values from 0 to FoulingResistanceLimit inclusive are accepted. A rejected value leaves
        ' foulingResistance unchanged and skips UpdateOverallCoefficient.
        If value < 0 Or value > FoulingResistanceLimit Then
            RecordError(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(27, 4, 440082279))
        Else
            foulingResistance = value
            UpdateOverallCoefficient()

            eventLog.Add(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(15L, 658951340, 5), foulingResistance, DateTime.Now))
        End If
    End Sub
    Public Function Ai13Wb() As Integer


        Dim factor = EvaluateFoulingDegree()
        ' CInt rounds half to even after clamping to 7..90. A fouling degree of 1 gives 30, 0.2
        ' gives 150 and clamps to 90, and 10 gives 3 and clamps to 7.
        Return CInt(Math.Max(7.0, Math.Min(90.0, 30 / factor)))
    End Function
    Public Sub RestoreCleanState()


        ' Efficiency and foulingResistance are set before UpdateOverallCoefficient runs, so it works
        ' with the restored values.
        exchanger.Efficiency = exchanger.DesignEfficiency
        ' The restored resistance is 0.0001, not zero, the same value ResetAll uses.
        foulingResistance = 0.0001
        UpdateOverallCoefficient()

        eventLog.Add(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(11L, 658951376, 0), DateTime.Now))
        lastMessage = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(3L, 658951408, 3)


    End Sub
    Public Function b0Y5Rz() As Double

        Dim stability = exchanger.Efficiency / exchanger.DesignEfficiency ' Factor de estabilidad
        Dim radiation = 1 - foulingResistance / FoulingResistanceLimit ' Factor de radiación
        ' The stress factor reaches 0 when exchanger.HotPressureLoss + exchanger.ColdPressureLoss
        ' totals 100000 and goes negative above that.
        Dim stress = 1 - (exchanger.HotPressureLoss + exchanger.ColdPressureLoss) / 100000.0 ' Factor de estrés

        ' The weights are the same as in k3Q1Zx, but the third term is stress. For example,
        ' stability 0.9, radiation 0.5 and stress 0.5 give (0.45+0.15+0.1)*100 = 70.
        Return (stability * 0.5 + radiation * 0.3 + stress * 0.2) * 100.0 ' Porcentaje
    End Function
    Public Function BuildEfficiencyHistoryReport() As String

        Dim builder As New Text.StringBuilder
        builder.AppendLine(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(2L, 658951497, 4))


        For index As Integer = 0 To efficiencyHistory.Count - 1
            ' Numbering starts at 1 through index + 1. An empty history yields only the header
            ' line.
            builder.AppendLine(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716672333, Nothing, 2), index + 1, efficiencyHistory(index)))
        Next

        Return builder.ToString
    End Function
    Public Function t7BTf0() As Double

        ' Duty 1000 over 8760 hours gives a nominal 876. The decay term scales z4DQt3 by
        ' operatingHours over 24*365, so 8760 hours adds one whole z4DQt3().
        Dim nominal = exchanger.Duty * operatingHours * 0.0001
        Dim decay = z4DQt3() * (operatingHours / (24 * 365))
        Return nominal + decay
    End Function
    Public Function CheckOperatingLimits() As Boolean

        ' Efficiency exactly equal to b passes.
        Dim efficiencyOk = exchanger.Efficiency >= b
        ' Strict comparison, so foulingResistance equal to FoulingResistanceLimit fails this check
        ' while EvaluateStatus does not flag it.
        Dim foulingOk = foulingResistance < FoulingResistanceLimit
        ' Each side's loss must be strictly below 100000.
        Dim pressureLossOk As Boolean = exchanger.HotPressureLoss < 100000 AndAlso exchanger.ColdPressureLoss < 100000


        ' Only a pass overwrites lastMessage here. A failure records a single error whichever of
        ' the three checks failed.
        If efficiencyOk AndAlso foulingOk AndAlso pressureLossOk Then
            lastMessage = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(15L, 658951570, 4)


            Return True
        Else
            RecordError(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(11L, 658951545, 8))

            Return False
        End If
    End Function
    Public Function CoefficientRatioToClean() As Double

        Dim radiative = 1 / exchanger.HotFilmCoefficient
        Dim convective = 1 / exchanger.ColdFilmCoefficient
        ' Combines both terms as
        ' HotFilmCoefficient*ColdFilmCoefficient/(HotFilmCoefficient+ColdFilmCoefficient). For 2 and
        ' 2 the result is 1.
        Dim combined = 1 / (radiative + convective)
        ' For film coefficients of 200 and 300 the combined value is 120, so an OverallCoefficient
        ' of 96 returns 0.8.
        Return exchanger.OverallCoefficient / combined
    End Function
    Public Sub LogEvent(message As String)

        eventLog.Add(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716670981, Nothing, 1), DateTime.Now, message))


        ' Mantener el log manejable
        If eventLog.Count > 100 Then
            ' Only one entry, the oldest at index 0, is dropped per call.
            eventLog.RemoveAt(0)
        End If
    End Sub
    Public Function MeanCentralEfficiencyChange() As Double

        If efficiencyHistory.Count < 3 Then Return 0.0

        Dim total = 0.0
        For index As Integer = 2 To efficiencyHistory.Count - 1
            ' Each term is a two-step difference halved. For 0.80, 0.78, 0.75, 0.71 the terms are
            ' -0.025 and -0.035, and their mean over Count - 2 = 2 terms is -0.03.
            total += (efficiencyHistory(index) - efficiencyHistory(index - 2)) / 2.0
        Next
        Return total / (efficiencyHistory.Count - 2)
    End Function

    Public Sub ScaleUpExchanger()

        ' shellHydraulicDiameter and exchanger.TubeDiameter are read only after
        ' TryRaiseCoefficientAndArea returns.
        TryRaiseCoefficientAndArea()
        ' The hydraulic diameter grows by 5% and the tube diameter by 2%. Tube count and length
        ' are passed through unchanged.
        SetShellHydraulicDiameter(shellHydraulicDiameter * 1.05)
        SetTubeGeometry(exchanger.TubeCount, exchanger.TubeDiameter * 1.02, exchanger.TubeLength)
        eventLog.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(5, 8, 440082419), DateTime.Now))
        lastMessage = c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(24, 6, 440082357)
    End Sub
    Public Function CoefficientLossPercent() As Double

        Dim radiative = 1 / exchanger.HotFilmCoefficient
        Dim convective = 1 / exchanger.ColdFilmCoefficient
        ' The result is positive when OverallCoefficient is below the combined film value and
        ' negative when it is above.
        Dim combined = 1 / (radiative + convective)
        ' With combined = 1 and OverallCoefficient = 0.8 this returns 20.
        Return (combined - exchanger.OverallCoefficient) / combined * 100.0
    End Function
    Public Function BuildFullReport() As String

        Dim builder As New Text.StringBuilder

        ' Sections follow a fixed order: header, status, event log, error log, temperature
        ' profile, summary and efficiency history.
        builder.AppendLine(c5N3Fd.t9P6My.Gx29Rn(1716672428, Nothing, 4))

        builder.AppendLine(BuildStatusReport())
        builder.AppendLine(GetEventLog())

        builder.AppendLine(GetErrorLog())
        builder.AppendLine(BuildTemperatureProfileReport())

        builder.AppendLine(BuildSummaryReport())
        builder.AppendLine(BuildEfficiencyHistoryReport())

        Return builder.ToString
    End Function
    Public Function o2NPc3() As Double

        Dim reactivityPart = exchanger.Efficiency / exchanger.DesignEfficiency * 40
        Dim radiationPart = (1 - foulingResistance / FoulingResistanceLimit) * 30 ' Contribución de la radiación
        Dim stabilityPart = k3Q1Zx() * 0.3 ' Contribución de la estabilidad
        ' At design efficiency, zero fouling and an empty error log the parts are 40 + 30 + 30 =
        ' 100.
        Return reactivityPart + radiationPart + stabilityPart
    End Function
    Public Sub ResetAll()


        foulingResistance = 0.0001
        exchanger.Efficiency = exchanger.DesignEfficiency
        operatingHours = 0.0
        errorLog.Clear()
        eventLog.Clear()
        efficiencyHistory.Clear()

        ' SeedEfficiencyHistory runs only after the history has been cleared.
        SeedEfficiencyHistory()

        lastMessage = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(7L, 658951618, 1)

        ' This entry is added after eventLog.Clear, so it becomes the first entry of the new log.
        eventLog.Add(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Pp1y6(Of ,)), 0, Nothing, 1371687154), DateTime.Now))
    End Sub
    Public Function EfficiencyChangePercent() As Double

        ' With no samples, the baseline is DesignEfficiency. For DesignEfficiency = 1 and Efficiency
        ' = 0.9 this gives -10.
        Dim previous = If(efficiencyHistory.Count > 0, efficiencyHistory.Last(), exchanger.DesignEfficiency)
        Dim current = exchanger.Efficiency
        ' The change is divided by DesignEfficiency, not by the previous sample.
        Return (current - previous) / exchanger.DesignEfficiency * 100.0
    End Function
    Public Sub EvaluateStatus()

        ' The remaining checks run only when IsSwitchedOff is true. After that, the first matching
        ' condition sets lastMessage and exits, with the efficiency test ahead of the fouling
        ' test.
        If Not exchanger.IsSwitchedOff Then

            lastMessage = c5N3Fd.t9P6My.Gx29Rn(1716671727, Nothing, 0)

            Exit Sub

        End If
        If exchanger.Efficiency < b Then

            lastMessage = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(3, "Ò"c, 72479783)

            Exit Sub

        End If
        If foulingResistance > FoulingResistanceLimit Then

            lastMessage = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(0L, 658951932, 7)

            Exit Sub

        End If


        lastMessage = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(3, "³"c, 72481831)
    End Sub
    Public Function Wi30Xd() As Double

        Dim count = 0.0
        For Each entry In eventLog
            ' An entry that holds both substrings is counted once. Or evaluates both Contains
            ' calls.
            If entry.Contains(c5N3Fd.t9P6My.Gx29Rn(1716671775, Nothing, 1)) Or
                entry.Contains(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, ChrW(&H9C), 72479804)) Then
                count += 1.0
            End If
        Next
        Return count
    End Function
    Public Function CheckEnergyBalance() As Boolean

        ' Verificación de balance de energía térmica
        Dim produced = CalculateDuty()
        Dim expected = exchanger.OverallCoefficient * heatTransferArea * exchanger.LogMeanTemperatureDifference * exchanger.CorrectionFactor
        ' The deviation is relative to expected. If expected is 1000, a produced value of 1050
        ' gives exactly 0.05 and passes, while 1060 fails.
        Dim deviation = Math.Abs(produced - expected) / expected

        Dim outOfBalance As Boolean = deviation > 0.05
        If outOfBalance Then
            RecordError(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(9L, 658951953, 3), deviation))

            Return False
        Else
            Return True
        End If
    End Function
    Public Function Rd2i0H() As Double

        ' The reference is 110% of DesignEfficiency, so Efficiency equal to DesignEfficiency gives
        ' about 90.9.
        Dim limit = exchanger.DesignEfficiency * 1.1
        Return exchanger.Efficiency / limit * 100.0
    End Function
    Public Sub LogError(message As String)

        ' Entries take the timestamp and then the message. The list is trimmed the same way as in
        ' LogEvent.
        errorLog.Add(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716670976, Nothing, 4), DateTime.Now, message))

        ' Mantener el log manejable
        If errorLog.Count > 100 Then
            errorLog.RemoveAt(0)
        End If
    End Sub
    Public Function Xg56Ee() As Double


        ' Each matched event entry from Wi30Xd subtracts one from operatingHours.
        Return operatingHours - Wi30Xd()
    End Function
    Public Sub UpdatePrognosis()


        ' The date is stored on exchanger before logging, so the event entry and
        ' BuildSummaryReport both show the new value.
        exchanger.PredictedLimitDate = PredictLimitDate()
        eventLog.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(6, 1, 440082102), exchanger.PredictedLimitDate))


    End Sub
#End Region
End Class
