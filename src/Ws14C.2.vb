Partial Public Class Ws14C



    Public Function CalculateEffectiveness() As Double 'calculated

        Dim hotCapacityRate As Double
        Dim coldCapacityRate As Double
        Dim minCapacityRate As Double
        Dim maximumDuty As Double

        ' The same min-of-two-limits formula appears in CalculateNtu and CalculateMaximumDuty, so a change here must
        ' be made in all three.
        hotCapacityRate = Exchanger.HotMassFlow * HotHeatCapacity
        coldCapacityRate = ColdMassFlow * Exchanger.ColdHeatCapacity
        'minCapacityRate is the minimum between hotCapacityRate and coldCapacityRate
        minCapacityRate = Math.Min(hotCapacityRate, coldCapacityRate)
        maximumDuty = minCapacityRate * (Exchanger.HotInlet - ColdInlet)
        ' Only a zero divisor is caught. It is zero when Exchanger.HotInlet equals ColdInlet or either flow limit is
        ' zero, for example after StopFlows, and the maximum duty is then 0 instead of infinity.
        If maximumDuty <> 0 Then
            Return Exchanger.Duty / maximumDuty
        End If
        Return 0
    End Function
    
    Public Sub RecordCleaning()

        ' FoulingResistance must be set before the next line, because it is added to the reciprocal sum.
        FoulingResistance = 0.0001
        Exchanger.LastCleaning = Date.Now
        ' This is a reciprocal sum, so the result stays below 1/FoulingResistance. For example, Exchanger.HotFilmCoefficient = 2, Exchanger.ColdFilmCoefficient = 2
        ' and FoulingResistance = 0.0001 give 1/(0.5 + 0.5 + 0.0001) = 0.9999.
        Exchanger.OverallCoefficient = 1 / (1 / Exchanger.HotFilmCoefficient + 1 / Exchanger.ColdFilmCoefficient + FoulingResistance)
        Exchanger.Efficiency = Exchanger.DesignEfficiency
        EventLog.Add(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(9L, 658950514, 0), DateTime.Now))
        PredictLimitDate()

    End Sub
    Public Sub AddOperatingHours(ByVal amount As Double)

        ' A negative amount is rejected before it is added, so OperatingHours never decreases through this
        ' method.
        If amount < 0 Then
            RecordError(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(8, 1, 440081231))
            Return
        End If
        OperatingHours += amount
        ' LastMessage is only replaced once the total passes 8760, and it is not reset here when the total
        ' is lower.
        If OperatingHours > 8760 Then
            LastMessage = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(6L, 658950573, 7)
        End If

    End Sub
    Public Function GetEventLog() As String

        Dim sb As New System.Text.StringBuilder

        sb.AppendLine(c5N3Fd.t9P6My.Gx29Rn(1716671306, Nothing, 7))
        sb.AppendLine(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716671346, Nothing, 1), EventLog.Count))
        For Each entry As String In EventLog
            sb.AppendLine(entry)
        Next
        Return sb.ToString
    End Function
    Public Function CalculateNtu() As Double

        Dim hotCapacityRate As Double
        Dim coldCapacityRate As Double
        Dim minCapacityRate As Double

        hotCapacityRate = Exchanger.HotMassFlow * HotHeatCapacity
        coldCapacityRate = ColdMassFlow * Exchanger.ColdHeatCapacity
        'minCapacityRate is the minimum between hotCapacityRate and coldCapacityRate
        minCapacityRate = Math.Min(hotCapacityRate, coldCapacityRate)
        Return Exchanger.OverallCoefficient * HeatTransferArea / minCapacityRate
    End Function
    Public Sub SetOperatingMode(ByVal mode As String)

        If String.IsNullOrEmpty(mode) Then
            RecordError(c5N3Fd.t9P6My.Gx29Rn(1716671329, Nothing, 7))
            Return
        End If

        OperatingMode = mode

        EventLog.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(6, "«"c, 72482332), OperatingMode, DateTime.Now))


    End Sub
    Public Function HasTemperatureCross() As Boolean

        Return (HotOutlet < Exchanger.ColdOutlet)

    End Function
    Public Sub SetShellDiameter(ByVal shellDiameter As Double)

        If shellDiameter <= 0 Or shellDiameter < Exchanger.TubeDiameter * Exchanger.TubeCount Then
            RecordError(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(3, "ù"c, 72482381))
            Return
        Else

            Exchanger.ShellDiameter = shellDiameter
            RecalculateHeatTransfer()
            EventLog.Add(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(5L, 658950735, 3), Exchanger.ShellDiameter, DateTime.Now))

        End If

    End Sub
    Public Function OperatingModeFactor() As Double

        ' OperatingMode must already be set by SetOperatingMode, since ToLower on Nothing throws. The match ignores case
        ' and the first match wins, so the order of these checks matters.
        If OperatingMode.ToLower.Contains(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Kt8q4A.w1W4Qp), 6, Nothing, 1371688094)) Then Return 1
        If OperatingMode.ToLower.Contains(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(c5N3Fd.Cm47Wg.i3N9Hz), 0, Nothing, 1371688267)) Then Return 0.8

        Return 0.9

    End Function
    Public Function BuildDiagnosisReport() As String

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(t5J8Bw), 6, Nothing, 1371688282))
        sb.AppendLine(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(c5N3Fd.Cm47Wg.Yk24Tm), 0, Nothing, 1371688299), Exchanger.Efficiency, b))
        sb.AppendLine(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716670617, Nothing, 7), FoulingResistance, FoulingResistanceLimit))
        sb.AppendLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(3, 7, 440081309), Exchanger.HotPressureLoss))
        sb.AppendLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(28, 6, 440081021), Exchanger.ColdPressureLoss))
        sb.AppendLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(14, 7, 440080988), HasTemperatureCross))
        sb.AppendLine(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(6L, 658950360, 5), LastMessage))

        Return sb.ToString
    End Function
    Public Function DaysUntilFoulingLimit() As Integer

        'assume sand depth is just enough for c/c or sludge piping
        'aging is influenced by mole over soil section related to week
        Dim foulingRate As Double = FoulingResistance / OperatingHours 'm3/m3 = m
        ' For FoulingResistance = 0.0001 and OperatingHours = 10, 0.002 / 0.00001 / 24 = 8.33.
        Dim days As Double = FoulingResistanceLimit / foulingRate / 24

        ' The result is clamped to 7..90 and CInt rounds, so 8.33 gives 8. When OperatingHours is 0,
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
        LastMessage = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, "|"c, 72482567)

    End Sub
    Public Function CalculateRequiredArea() As Double

        Return Exchanger.Duty / (Exchanger.OverallCoefficient * Exchanger.LogMeanTemperatureDifference * Exchanger.CorrectionFactor)
    End Function
    Public Sub TryRaiseCoefficientAndArea()

        Dim savedCoefficient As Double = Exchanger.OverallCoefficient
        Dim savedArea As Double = HeatTransferArea

        ' The originals are saved first so they can be restored if the depth check below fails.
        Exchanger.OverallCoefficient *= 1.1
        HeatTransferArea *= 1.05

        CalculateEfficiency()

        If Exchanger.Efficiency > Exchanger.DesignEfficiency * 1.2 Then
            'depth control
            Exchanger.OverallCoefficient = savedCoefficient
            HeatTransferArea = savedArea
            RecordError(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, "i"c, 72482663))
        Else
            EventLog.Add(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(f5TNo2), 6, Nothing, 1371688238), DateTime.Now))
        End If

    End Sub
    Public Sub SetWaterProperties(ByVal temperature As Double)

        ' Density falls by 0.017 per degree from 998 at 20 degrees, so 30 degrees gives 997.83.
        HotDensity = 998 - 0.017 * (temperature - 20) 'kg/m3
        ColdDensity = 998 - 0.017 * (temperature - 20) 'kg/m3
        ' At 30 degrees this gives 0.001 * exp(-0.2) = 0.000819.
        Exchanger.HotViscosity = 0.001 * Math.Exp(-0.02 * (temperature - 20)) 'Pa*s 
        ColdViscosity = 0.001 * Math.Exp(-0.02 * (temperature - 20)) 'Pa*s 
        HotConductivity = b + 0.001 * (temperature - 20)
        ColdConductivity = b + 0.001 * (temperature - 20)
        ' RecalculateHeatTransfer runs last so it sees the updated temperature values.
        RecalculateHeatTransfer()

    End Sub
    Public Function BuildTemperatureProfileReport() As String

        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(13L, 658950898, 1))

        For Each point As KeyValuePair(Of Integer, Double) In Exchanger.TemperatureProfile
            sb.AppendLine(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, "5"c, 72482688), point.Key, point.Value))
        Next

        Return sb.ToString
    End Function
    Public Function z4DQt3() As Double

        Dim sandDepth As Double = 1000
        ' With FoulingResistance = 0.0001 this is 0.0001 / 0.002 * 500 = 25.
        Dim compactionDepth As Double = FoulingResistance / FoulingResistanceLimit * InletTemperatureLimit  'm3/m3 X year
        ' For Exchanger.DesignEfficiency = 0.05 and Exchanger.Efficiency = 0.04 this gives 60. Exchanger.DesignEfficiency can only be set within (0, 1] through
        ' SetDesignEfficiency.
        Dim ageing As Double = (Exchanger.DesignEfficiency - Exchanger.Efficiency) / Exchanger.DesignEfficiency * 300

        Return sandDepth + compactionDepth + ageing

    End Function
    Public Sub SetMassFlows(ByVal hotMassFlow As Double, ByVal coldMassFlow As Double)

        ' The limit value 0.01 itself is accepted.
        If hotMassFlow < MinimumFlow Or coldMassFlow < MinimumFlow Then
            RecordError(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, "ª"c, 72482715)) ' Very low mass flows (<0.01 kg/s) are not accepted
            Return
        End If

        Exchanger.HotMassFlow = hotMassFlow
        Me.ColdMassFlow = coldMassFlow
        RecalculateHeatTransfer()
        UpdatePressureLosses()
        EventLog.Add(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716670713, Nothing, 2), DateTime.Now))

    End Sub
    Public Function CalculateMaximumDuty() As Double

        Dim hotCapacityRate As Double
        Dim coldCapacityRate As Double
        Dim minCapacityRate As Double

        hotCapacityRate = Exchanger.HotMassFlow * HotHeatCapacity
        coldCapacityRate = ColdMassFlow * Exchanger.ColdHeatCapacity
        minCapacityRate = Math.Min(hotCapacityRate, coldCapacityRate)
        Return minCapacityRate * (Exchanger.HotInlet - ColdInlet)

    End Function
    Public Sub StopFlows()

        SwitchOn()
        ' Zeroing both inputs makes both flow limits 0, so CalculateEffectiveness and CalculateMaximumDuty return 0.
        Exchanger.HotMassFlow = 0
        ColdMassFlow = 0
        LastMessage = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(7L, 658950983, 3)
        EventLog.Add(String.Format(c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(t5J8Bw), 4, Nothing, 1371688368), DateTime.Now))

    End Sub
    Public Function EfficiencyDeviationPercent() As Double

        ' For example, Exchanger.Efficiency = 0.045 and Exchanger.DesignEfficiency = 0.05 give 10.
        Return (Math.Abs(Exchanger.Efficiency - Exchanger.DesignEfficiency) / Exchanger.DesignEfficiency * 100)

    End Function
    Public Sub SetDesignEfficiency(ByVal designEfficiency As Double)

        If designEfficiency <= 0 Or designEfficiency > 1 Then
            RecordError(c5N3Fd.t9P6My.Gx29Rn(1716670720, Nothing, 6)) ' Feasible values (0 - 1] for the design efficiency
            Return
        End If

        Exchanger.DesignEfficiency = designEfficiency
        EventLog.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(1, 2, 440081775), Exchanger.DesignEfficiency, DateTime.Now))

    End Sub
    Public Function FoulingResistancePerArea() As Double

        Return FoulingResistance / HeatTransferArea

    End Function
    Public Function GetErrorLog() As String

        Dim sb As New System.Text.StringBuilder

        sb.AppendLine(c5N3Fd.t9P6My.Gx29Rn(1716670758, Nothing, 4))
        sb.AppendLine(String.Format(c5N3Fd.t9P6My.Gx29Rn(1716670802, Nothing, 5), ErrorLog.Count))
        For Each entry As String In ErrorLog
            sb.AppendLine(entry)
        Next
        Return sb.ToString
    End Function
    Public Function CalculateExpectedDuty() As Double

        Return Exchanger.OverallCoefficient * HeatTransferArea * Exchanger.LogMeanTemperatureDifference * Exchanger.CorrectionFactor 'kg/h

    End Function
    Public Function CheckReadiness() As Boolean

        If Not IsReady() Then
            RecordError(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(0L, 658951019, 4))
            Return False
        End If

        ' The checks run in order, and only the first failure is logged.
        If FoulingResistance > 0.0016 Then
            RecordError(c5N3Fd.t9P6My.Gx29Rn(1716670832, Nothing, 5))
            Return False
        End If

        If Exchanger.Efficiency < b Then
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

        ' HeatTransferArea keeps its old value on rejection, and FoulingResistancePerArea divides by HeatTransferArea.
        If area <= 0 Then
            RecordError(c5N3Fd.t9P6My.Gx29Rn(1716672147, Nothing, 6)) ' Area cannot be equal to or less than zero
            Return
        End If

        HeatTransferArea = area
        RecalculateHeatTransfer()
        EventLog.Add(String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(5, "ñ"c, 72481254), HeatTransferArea, DateTime.Now))

    End Sub
    Public Sub UpdateTubeVelocities()

        ' HotDensity and ColdDensity come from SetWaterProperties, so that must run first for the temperature to count.
        Exchanger.HotVelocity = CalculateTubeVelocity(Exchanger.HotMassFlow, HotDensity, Exchanger.TubeCount, Exchanger.TubeDiameter)
        Exchanger.ColdVelocity = CalculateTubeVelocity(ColdMassFlow, ColdDensity, Exchanger.TubeCount, Exchanger.TubeDiameter)
        EventLog.Add(String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(5L, 658951153, 2), DateTime.Now))

    End Sub

End Class
