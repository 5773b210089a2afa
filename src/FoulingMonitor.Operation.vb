Partial Public Class FoulingMonitor



    Public Function CalculateEffectiveness() As Double 'calculated

        Dim hotCapacityRate As Double
        Dim coldCapacityRate As Double
        Dim minCapacityRate As Double
        Dim maximumDuty As Double

        ' The same min-of-two-limits formula appears in CalculateNtu and CalculateMaximumDuty, so a
        ' change here must be made in all three.
        hotCapacityRate = exchanger.HotMassFlow * hotHeatCapacity
        coldCapacityRate = coldMassFlow * exchanger.ColdHeatCapacity
        'minCapacityRate is the minimum between hotCapacityRate and coldCapacityRate
        minCapacityRate = Math.Min(hotCapacityRate, coldCapacityRate)
        maximumDuty = minCapacityRate * (exchanger.HotInlet - coldInlet)
        ' Only a zero divisor is caught. It is zero when exchanger.HotInlet equals coldInlet or
        ' either flow limit is zero, for example after StopFlows, and the maximum duty is then 0
        ' instead of infinity.
        If maximumDuty <> 0 Then
            Return exchanger.Duty / maximumDuty
        End If
        Return 0
    End Function
    
    Public Sub RecordCleaning()

        ' foulingResistance must be set before the next line, because it is added to the reciprocal
        ' sum.
        foulingResistance = 0.0001
        exchanger.LastCleaning = Date.Now
        ' This is a reciprocal sum, so the result stays below 1/foulingResistance. For example,
        ' exchanger.HotFilmCoefficient = 2, exchanger.ColdFilmCoefficient = 2 and foulingResistance
        ' = 0.0001 give 1/(0.5 + 0.5 + 0.0001) = 0.9999.
        exchanger.OverallCoefficient = 1 / (1 / exchanger.HotFilmCoefficient + 1 / exchanger.ColdFilmCoefficient + foulingResistance)
        exchanger.Efficiency = exchanger.DesignEfficiency
        eventLog.Add(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(9L, 658950514, 0), DateTime.Now))
        PredictLimitDate()

    End Sub
    Public Sub AddOperatingHours(ByVal amount As Double)

        ' A negative amount is rejected before it is added, so operatingHours never decreases
        ' through this method.
        If amount < 0 Then
            RecordError(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(8, 1, 440081231))
            Return
        End If
        operatingHours += amount
        ' lastMessage is only replaced once the total passes 8760, and it is not reset here when the
        ' total is lower.
        If operatingHours > 8760 Then
            lastMessage = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(6L, 658950573, 7)
        End If

    End Sub
    Public Function GetEventLog() As String

        Dim sb As New System.Text.StringBuilder

        sb.AppendLine(c5N3Fd.t9P6My.Gx29Rn(1716671306, Nothing, 7))
        sb.AppendLine(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716671346, Nothing, 1), eventLog.Count))
        For Each entry As String In eventLog
            sb.AppendLine(entry)
        Next
        Return sb.ToString
    End Function
    Public Function CalculateNtu() As Double

        Dim hotCapacityRate As Double
        Dim coldCapacityRate As Double
        Dim minCapacityRate As Double

        hotCapacityRate = exchanger.HotMassFlow * hotHeatCapacity
        coldCapacityRate = coldMassFlow * exchanger.ColdHeatCapacity
        'minCapacityRate is the minimum between hotCapacityRate and coldCapacityRate
        minCapacityRate = Math.Min(hotCapacityRate, coldCapacityRate)
        Return exchanger.OverallCoefficient * heatTransferArea / minCapacityRate
    End Function
    Public Sub SetOperatingMode(ByVal mode As String)

        If String.IsNullOrEmpty(mode) Then
            RecordError(c5N3Fd.t9P6My.Gx29Rn(1716671329, Nothing, 7))
            Return
        End If

        operatingMode = mode

        eventLog.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(6, "«"c, 72482332), operatingMode, DateTime.Now))


    End Sub
    Public Function HasTemperatureCross() As Boolean

        Return (hotOutlet < exchanger.ColdOutlet)

    End Function
    Public Sub SetShellDiameter(ByVal shellDiameter As Double)

        If shellDiameter <= 0 Or shellDiameter < exchanger.TubeDiameter * exchanger.TubeCount Then
            RecordError(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(3, "ù"c, 72482381))
            Return
        Else

            exchanger.ShellDiameter = shellDiameter
            RecalculateHeatTransfer()
            eventLog.Add(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(5L, 658950735, 3), exchanger.ShellDiameter, DateTime.Now))

        End If

    End Sub
    Public Function OperatingModeFactor() As Double

        ' operatingMode must already be set by SetOperatingMode, since ToLower on Nothing throws.
        ' The match ignores case and the first match wins, so the order of these checks matters.
        If operatingMode.ToLower.Contains(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(ThresholdAlerts.w1W4Qp), 6, Nothing, 1371688094)) Then Return 1
        If operatingMode.ToLower.Contains(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(c5N3Fd.Cm47Wg.i3N9Hz), 0, Nothing, 1371688267)) Then Return 0.8

        Return 0.9

    End Function
    Public Function BuildDiagnosisReport() As String

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(t5J8Bw), 6, Nothing, 1371688282))
        sb.AppendLine(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(c5N3Fd.Cm47Wg.Yk24Tm), 0, Nothing, 1371688299), exchanger.Efficiency, b))
        sb.AppendLine(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716670617, Nothing, 7), foulingResistance, FoulingResistanceLimit))
        sb.AppendLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(3, 7, 440081309), exchanger.HotPressureLoss))
        sb.AppendLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(28, 6, 440081021), exchanger.ColdPressureLoss))
        sb.AppendLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(14, 7, 440080988), HasTemperatureCross))
        sb.AppendLine(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(6L, 658950360, 5), lastMessage))

        Return sb.ToString
    End Function
    Public Function DaysUntilFoulingLimit() As Integer

        'assume sand depth is just enough for c/c or sludge piping
        'aging is influenced by mole over soil section related to week
        Dim foulingRate As Double = foulingResistance / operatingHours 'm3/m3 = m
        ' For foulingResistance = 0.0001 and operatingHours = 10, 0.002 / 0.00001 / 24 = 8.33.
        Dim days As Double = FoulingResistanceLimit / foulingRate / 24

        ' The result is clamped to 7..90 and CInt rounds, so 8.33 gives 8. When operatingHours is 0,
        ' foulingRate is infinite, days becomes 0 and the result is 7.
        Return CInt(Math.Max(7, Math.Min(90, days)))

    End Function
    Public Sub RecalculateAll()

        RecalculateHeatTransfer()
        UpdatePressureLosses()
        CalculateEfficiency()
        EvaluateFouling()
        PredictLimitDate()
        BuildTemperatureProfile()
        lastMessage = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, "|"c, 72482567)

    End Sub
    Public Function CalculateRequiredArea() As Double

        Return exchanger.Duty / (exchanger.OverallCoefficient * exchanger.LogMeanTemperatureDifference * exchanger.CorrectionFactor)
    End Function
    Public Sub TryRaiseCoefficientAndArea()

        Dim savedCoefficient As Double = exchanger.OverallCoefficient
        Dim savedArea As Double = heatTransferArea

        ' The originals are saved first so they can be restored if the depth check below fails.
        exchanger.OverallCoefficient *= 1.1
        heatTransferArea *= 1.05

        CalculateEfficiency()

        If exchanger.Efficiency > exchanger.DesignEfficiency * 1.2 Then
            'depth control
            exchanger.OverallCoefficient = savedCoefficient
            heatTransferArea = savedArea
            RecordError(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, "i"c, 72482663))
        Else
            eventLog.Add(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(ScheduledAlert), 6, Nothing, 1371688238), DateTime.Now))
        End If

    End Sub
    Public Sub SetWaterProperties(ByVal temperature As Double)

        ' Density falls by 0.017 per degree from 998 at 20 degrees, so 30 degrees gives 997.83.
        hotDensity = 998 - 0.017 * (temperature - 20) 'kg/m3
        coldDensity = 998 - 0.017 * (temperature - 20) 'kg/m3
        ' At 30 degrees this gives 0.001 * exp(-0.2) = 0.000819.
        exchanger.HotViscosity = 0.001 * Math.Exp(-0.02 * (temperature - 20)) 'Pa*s 
        coldViscosity = 0.001 * Math.Exp(-0.02 * (temperature - 20)) 'Pa*s 
        hotConductivity = b + 0.001 * (temperature - 20)
        coldConductivity = b + 0.001 * (temperature - 20)
        ' RecalculateHeatTransfer runs last so it sees the updated temperature values.
        RecalculateHeatTransfer()

    End Sub
    Public Function BuildTemperatureProfileReport() As String

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(13L, 658950898, 1))

        For Each point As KeyValuePair(Of Integer, Double) In exchanger.TemperatureProfile
            sb.AppendLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, "5"c, 72482688), point.Key, point.Value))
        Next

        Return sb.ToString
    End Function
    Public Function z4DQt3() As Double

        Dim sandDepth As Double = 1000
        ' With foulingResistance = 0.0001 this is 0.0001 / 0.002 * 500 = 25.
        Dim compactionDepth As Double = foulingResistance / FoulingResistanceLimit * InletTemperatureLimit  'm3/m3 X year
        ' For exchanger.DesignEfficiency = 0.05 and exchanger.Efficiency = 0.04 this gives 60.
        ' exchanger.DesignEfficiency can only be set within (0, 1] through SetDesignEfficiency.
        Dim ageing As Double = (exchanger.DesignEfficiency - exchanger.Efficiency) / exchanger.DesignEfficiency * 300

        Return sandDepth + compactionDepth + ageing

    End Function
    Public Sub SetMassFlows(ByVal hotMassFlow As Double, ByVal coldMassFlow As Double)

        ' The limit value 0.01 itself is accepted.
        If hotMassFlow < MinimumFlow Or coldMassFlow < MinimumFlow Then
            RecordError(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, "ª"c, 72482715)) ' Very low mass flows (<0.01 kg/s) are not accepted
            Return
        End If

        exchanger.HotMassFlow = hotMassFlow
        Me.coldMassFlow = coldMassFlow
        RecalculateHeatTransfer()
        UpdatePressureLosses()
        eventLog.Add(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716670713, Nothing, 2), DateTime.Now))

    End Sub
    Public Function CalculateMaximumDuty() As Double

        Dim hotCapacityRate As Double
        Dim coldCapacityRate As Double
        Dim minCapacityRate As Double

        hotCapacityRate = exchanger.HotMassFlow * hotHeatCapacity
        coldCapacityRate = coldMassFlow * exchanger.ColdHeatCapacity
        minCapacityRate = Math.Min(hotCapacityRate, coldCapacityRate)
        Return minCapacityRate * (exchanger.HotInlet - coldInlet)

    End Function
    Public Sub StopFlows()

        SwitchOn()
        ' Zeroing both inputs makes both flow limits 0, so CalculateEffectiveness and
        ' CalculateMaximumDuty return 0.
        exchanger.HotMassFlow = 0
        coldMassFlow = 0
        lastMessage = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(7L, 658950983, 3)
        eventLog.Add(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(t5J8Bw), 4, Nothing, 1371688368), DateTime.Now))

    End Sub
    Public Function EfficiencyDeviationPercent() As Double

        ' For example, exchanger.Efficiency = 0.045 and exchanger.DesignEfficiency = 0.05 give 10.
        Return (Math.Abs(exchanger.Efficiency - exchanger.DesignEfficiency) / exchanger.DesignEfficiency * 100)

    End Function
    Public Sub SetDesignEfficiency(ByVal designEfficiency As Double)

        If designEfficiency <= 0 Or designEfficiency > 1 Then
            RecordError(c5N3Fd.t9P6My.Gx29Rn(1716670720, Nothing, 6)) ' Feasible values (0 - 1] for the design efficiency
            Return
        End If

        exchanger.DesignEfficiency = designEfficiency
        eventLog.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(1, 2, 440081775), exchanger.DesignEfficiency, DateTime.Now))

    End Sub
    Public Function FoulingResistancePerArea() As Double

        Return foulingResistance / heatTransferArea

    End Function
    Public Function GetErrorLog() As String

        Dim sb As New System.Text.StringBuilder

        sb.AppendLine(c5N3Fd.t9P6My.Gx29Rn(1716670758, Nothing, 4))
        sb.AppendLine(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716670802, Nothing, 5), errorLog.Count))
        For Each entry As String In errorLog
            sb.AppendLine(entry)
        Next
        Return sb.ToString
    End Function
    Public Function CalculateExpectedDuty() As Double

        Return exchanger.OverallCoefficient * heatTransferArea * exchanger.LogMeanTemperatureDifference * exchanger.CorrectionFactor 'kg/h

    End Function
    Public Function CheckReadiness() As Boolean

        If Not IsReady() Then
            RecordError(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(0L, 658951019, 4))
            Return False
        End If

        ' The checks run in order, and only the first failure is logged.
        If foulingResistance > 0.0016 Then
            RecordError(c5N3Fd.t9P6My.Gx29Rn(1716670832, Nothing, 5))
            Return False
        End If

        If exchanger.Efficiency < b Then
            RecordError(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(3, "^"c, 72480901))
            Return False
        End If

        Return True
    End Function
    Public Function GetRiskLevel() As Integer

        Dim foulingDegree As Double = EvaluateFoulingDegree()

        ' Exactly 0.8, 0.5 or 0.3 falls to the next class, and 0.3 or less returns 4.
        If foulingDegree > 0.8 Then
            Return 1

        ElseIf foulingDegree > 0.5 Then
            Return 2

        ElseIf foulingDegree > 0.3 Then
            Return 3

        End If

        Return 4

    End Function
    Public Sub SetHeatTransferArea(ByVal area As Double)

        ' heatTransferArea keeps its old value on rejection, and FoulingResistancePerArea divides by
        ' heatTransferArea.
        If area <= 0 Then
            RecordError(c5N3Fd.t9P6My.Gx29Rn(1716672147, Nothing, 6)) ' Area cannot be equal to or less than zero
            Return
        End If

        heatTransferArea = area
        RecalculateHeatTransfer()
        eventLog.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(5, "ñ"c, 72481254), heatTransferArea, DateTime.Now))

    End Sub
    Public Sub UpdateTubeVelocities()

        ' hotDensity and coldDensity come from SetWaterProperties, so that must run first for the
        ' temperature to count.
        exchanger.HotVelocity = CalculateTubeVelocity(exchanger.HotMassFlow, hotDensity, exchanger.TubeCount, exchanger.TubeDiameter)
        exchanger.ColdVelocity = CalculateTubeVelocity(coldMassFlow, coldDensity, exchanger.TubeCount, exchanger.TubeDiameter)
        eventLog.Add(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(5L, 658951153, 2), DateTime.Now))

    End Sub

End Class
