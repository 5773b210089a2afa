Imports System.Text

Partial Public Class Ws14C
    'Výměník pro kapalinové chlazení - sledování zanášení

    Private Const WaterHeatCapacity As Double = 4186 'měrná tepelná kapacita vody [J/kgK]
    Private Const Gravity As Double = 9.81 'tíhové zrychlení [m/s2]
    Private Const b As Double = 0.6
    Private Const FoulingResistanceLimit As Double = 0.002 'mezní tepelný odpor zanesení [m2.K/W]
    Private Const EfficiencyLimit As Double = 0.75 'mezní účinnost
    Private Const InletTemperatureLimit As Double = 500.0 'mezní hodnota vstupních teplot
    Private Const MinimumFlow As Double = 0.01 'minimální hodnota průtoku
    Private Const Pi As Double = 3.14159265358979

    'konfigurace systému
    Private HotOutlet As Double 'teplota teplé strany na výstupu
    Private ColdInlet As Double 'teplota studené strany na vstupu
    Private ColdMassFlow As Double 'hmotnostní průtok studené strany
    Private HeatTransferArea As Double 'teplosměnná plocha [m2]
    Private FoulingResistance As Double 'tepelný odpor zanesení [m2.K/W]
    Private OperatingMode As String 'stav systému

    Private ShellHydraulicDiameter As Double
    Private EfficiencyHistory As List(Of Double) 'historie účinnosti
    Private EventLog As List(Of String) 'záznam událostí

    'vlastnosti kapalin a průběžně kalkulované hodnoty
    Private HotHeatCapacity As Double 'měrná tepelná kapacita teplé strany
    Private HotDensity As Double 'hustota teplé strany
    Private ColdDensity As Double 'hustota studené strany
    Private ColdViscosity As Double 'viskozita studené strany
    Private HotConductivity As Double 'tepelná vodivost teplé strany
    Private ColdConductivity As Double 'tepelná vodivost studené strany
    Private HotReynolds As Double 'Reynoldsovo číslo teplé strany
    Private ColdReynolds As Double 'Reynoldsovo číslo studené strany
    Private HotNusselt As Double 'Nusseltovo číslo teplé strany
    Private ColdNusselt As Double 'Nusseltovo číslo studené strany
    Private Ik As Double
    Private OperatingHours As Double
    Private LastMessage As String 'poslední hlášení
    Private ErrorLog As List(Of String) 'záznam chyb
    Private Exchanger As New c5N3Fd.g9ZWr3.w8XEi6.ExchangerState()

    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////

    ''' <summary>
    ''' inicializace
    ''' </summary>
    Public Sub New()
        EfficiencyHistory = New List(Of Double)
        ' Exchanger.TemperatureProfile must exist before BuildTemperatureProfile clears and fills it.
        Exchanger.TemperatureProfile = New Dictionary(Of Integer, Double)
        EventLog = New List(Of String)
        ErrorLog = New List(Of String)
    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////

    ''' <summary>
    ''' Násada 'pozor, indexování všeobecně od nuly
    ''' </summary>
    Private Sub SeedEfficiencyHistory()

        Dim stepIndex As Integer = 0
        Do While stepIndex <= 9
            ' Seeds ten values Exchanger.DesignEfficiency, Exchanger.DesignEfficiency−0.01 … Exchanger.DesignEfficiency−0.09, reusing MinimumFlow as the step, so Exchanger.Efficiency ends at
            ' Exchanger.DesignEfficiency−0.09.
            EfficiencyHistory.Add(Exchanger.DesignEfficiency - stepIndex * MinimumFlow)
            stepIndex = stepIndex + 1
        Loop
        Exchanger.Efficiency = EfficiencyHistory.Last

    End Sub

    ''' <summary>
    ''' přepočet tepelných a hydraulických veličin
    ''' </summary>
    Private Sub RecalculateHeatTransfer()
        'Prandtlova čísla
        Exchanger.HotPrandtl = CalculatePrandtl(HotHeatCapacity, Exchanger.HotViscosity, HotConductivity)
        ' Cold Prandtl uses Exchanger.ColdHeatCapacity, which SetFluidProperties stores as the cold heat capacity.
        Exchanger.ColdPrandtl = CalculatePrandtl(Exchanger.ColdHeatCapacity, ColdViscosity, ColdConductivity)
        'rychlosti proudění
        Exchanger.HotVelocity = CalculateTubeVelocity(Exchanger.HotMassFlow, HotDensity, Exchanger.TubeCount, Exchanger.TubeDiameter)
        Exchanger.ColdVelocity = CalculateTubeVelocity(ColdMassFlow, ColdDensity, Exchanger.TubeCount, Exchanger.TubeDiameter)
        'Reynoldsova čísla
        HotReynolds = CalculateReynolds(HotDensity, Exchanger.HotVelocity, Exchanger.TubeDiameter, Exchanger.HotViscosity)
        ColdReynolds = CalculateReynolds(ColdDensity, Exchanger.ColdVelocity, Exchanger.TubeDiameter, ColdViscosity)
        'Nusseltova čísla
        HotNusselt = CalculateNusselt(HotReynolds, Exchanger.HotPrandtl)
        ColdNusselt = CalculateNusselt(ColdReynolds, Exchanger.ColdPrandtl)
        'součinitele přestupu tepla
        Exchanger.HotFilmCoefficient = CalculateFilmCoefficient(HotNusselt, HotConductivity, Exchanger.TubeDiameter)
        Exchanger.ColdFilmCoefficient = CalculateFilmCoefficient(ColdNusselt, ColdConductivity, Exchanger.TubeDiameter)
        'střední logaritmický teplotní rozdíl a opravný faktor
        Exchanger.LogMeanTemperatureDifference = CalculateLogMeanTemperatureDifference()
        Exchanger.CorrectionFactor = CalculateCorrectionFactor()
        'tepelný výkon
        Exchanger.Duty = CalculateDuty()
        UpdateOverallCoefficient() 'součinitel prostupu tepla [W/m2.K]
    End Sub

    ''' <summary>
    ''' Prandtlovo číslo
    ''' </summary>
    ''' <param name="heatCapacity">měrná tepelná kapacita</param>
    ''' <param name="viscosity">dynamická viskozita</param>
    ''' <param name="conductivity">tepelná vodivost</param>
    Private Function CalculatePrandtl(ByVal heatCapacity As Double, ByVal viscosity As Double, ByVal conductivity As Double) As Double
        Return heatCapacity * viscosity / conductivity
    End Function

    ''' <summary>
    ''' rychlost proudění v trubkách
    ''' </summary>
    ''' <param name="massFlow">hmotnostní průtok</param>
    ''' <param name="density">hustota</param>
    ''' <param name="tubeCount">počet trubek</param>
    ''' <param name="diameter">průměr trubky</param>
    Private Function CalculateTubeVelocity(ByVal massFlow As Double, ByVal density As Double, ByVal tubeCount As Integer, ByVal diameter As Double) As Double
        ' Velocity is volume flow over total tube cross-section; 1 kg/s, 1000 kg/m3, 10 tubes of
        ' 0.02 m gives about 0.318 m/s.
        Return massFlow / density / (tubeCount * (Pi * Math.Pow(diameter, 2)) / 4)
    End Function

    'Reynoldsovo číslo
    Private Function CalculateReynolds(ByVal density As Double, ByVal velocity As Double, ByVal diameter As Double, ByVal viscosity As Double) As Double
        Return density * velocity * diameter / viscosity
    End Function

    'Nusseltovo číslo
    Private Function CalculateNusselt(ByVal reynolds As Double, ByVal prandtl As Double) As Double
        Dim nusselt As Double
        ' Below Reynolds 2300 the laminar constant 3.66 applies; above, the Dittus–Boelter form
        ' with Prandtl exponent 0.4.
        If reynolds < 2300 Then
            nusselt = 3.66
        Else
            nusselt = 0.023 * Math.Pow(reynolds, 0.8) * Math.Pow(prandtl, 0.4)
        End If
        Return nusselt
    End Function

    'součinitel přestupu tepla
    Private Function CalculateFilmCoefficient(ByVal nusselt As Double, ByVal conductivity As Double, ByVal diameter As Double) As Double
        Return nusselt * conductivity / diameter
    End Function

    'střední logaritmický teplotní rozdíl
    Private Function CalculateLogMeanTemperatureDifference() As Double
        Dim result As Double
        Dim firstDifference As Double = Exchanger.HotInlet - Exchanger.ColdOutlet
        Dim secondDifference As Double = HotOutlet - ColdInlet
        ' When the two end differences agree within 0.0001 the log-mean formula becomes 0/0, so
        ' the first difference is used as is.
        If Math.Abs(firstDifference - secondDifference) < 0.0001 Then
            result = firstDifference
        Else
            ' With hot 80→60 °C and cold 20→30 °C: ends are 50 and 40, so (50−40)/ln(50/40) ≈ 44.8
            ' K.
            result = (firstDifference - secondDifference) / Math.Log(firstDifference / secondDifference)
        End If
        Return result
    End Function


    'opravný faktor teplotního rozdílu
    Private Function CalculateCorrectionFactor() As Double
        Dim result As Double
        ' In the same example, ratio = 20/10 = 2 and effectiveness = 10/60 ≈ 0.167; both need Exchanger.HotInlet,
        ' HotOutlet, ColdInlet and Exchanger.ColdOutlet set beforehand.
        Dim ratio As Double = (Exchanger.HotInlet - HotOutlet) / (Exchanger.ColdOutlet - ColdInlet)
        Dim effectiveness As Double = (Exchanger.ColdOutlet - ColdInlet) / (Exchanger.HotInlet - ColdInlet)
        Dim isUnitRatio As Boolean = Math.Abs(ratio - 1) < 0.0001
        If isUnitRatio Then
            ' At ratio 1 the form below is 0/0; its limit puts effectiveness/(1 − effectiveness) in
            ' place of ln((1 − effectiveness)/(1 − effectiveness·ratio))/(ratio − 1).
            result = Math.Sqrt(2) * effectiveness / (1 - effectiveness) / Math.Log((2 - effectiveness * (2 - Math.Sqrt(2))) / (2 - effectiveness * (2 + Math.Sqrt(2))))
        Else
            ' This is the usual correction factor for one shell pass with an even number of tube
            ' passes.
            Dim numerator As Double = Math.Sqrt(Math.Pow(ratio, 2) + 1) * Math.Log((1 - effectiveness) / (1 - effectiveness * ratio))
            Dim denominator As Double = (ratio - 1) * Math.Log((2 - effectiveness * (ratio + 1 - Math.Sqrt(Math.Pow(ratio, 2) + 1))) / (2 - effectiveness * (ratio + 1 + Math.Sqrt(Math.Pow(ratio, 2) + 1))))
            result = numerator / denominator
        End If
        Return result
    End Function

    'průměrný tepelný výkon obou stran
    Private Function CalculateDuty() As Double
        Dim hotSide As Double = Exchanger.HotMassFlow * HotHeatCapacity * (Exchanger.HotInlet - HotOutlet)
        Dim coldSide As Double = ColdMassFlow * Exchanger.ColdHeatCapacity * (Exchanger.ColdOutlet - ColdInlet)
        ' Duty is the mean of the hot and cold heat balances, so a mismatch between them is split
        ' evenly.
        Return (hotSide + coldSide) / 2
    End Function

    Private Sub UpdateOverallCoefficient()
        ' The film resistances and FoulingResistance are summed in series, so raising FoulingResistance always lowers Exchanger.OverallCoefficient.
        Dim totalResistance As Double = 1 / Exchanger.HotFilmCoefficient + 1 / Exchanger.ColdFilmCoefficient + FoulingResistance
        Exchanger.OverallCoefficient = 1 / totalResistance
    End Sub

    ''' <summary>
    ''' tlaková ztráta - diagnóza ucpání
    ''' </summary>
    ''' <param name="massFlow">hmotnostní průtok</param>
    ''' <param name="density">hustota</param>
    ''' <param name="velocity">rychlost proudění</param>
    ''' <param name="length">délka trubek</param>
    ''' <param name="diameter">průměr trubky</param>
    ''' <param name="viscosity">dynamická viskozita</param>
    Private Function CalculatePressureLoss(ByVal massFlow As Double, ByVal density As Double, ByVal velocity As Double, ByVal length As Double, ByVal diameter As Double, ByVal viscosity As Double) As Double
        Dim pressureLoss As Double
        Dim reynolds As Double = CalculateReynolds(density, velocity, diameter, viscosity)
        Dim frictionFactor As Double
        ' Laminar friction is 64/Re, otherwise Blasius; Re 10000 gives 0.0316.
        If reynolds < 2300 Then
            frictionFactor = 64 / reynolds
        Else
            frictionFactor = 0.316 * Math.Pow(reynolds, -0.25)
        End If
        ' Darcy–Weisbach loss in Pa from friction factor, length, density and velocity.
        pressureLoss = frictionFactor * length * density * Math.Pow(velocity, 2) / (2 * diameter)

        Return pressureLoss
    End Function

    Private Sub UpdatePressureLosses()
        Exchanger.HotPressureLoss = CalculatePressureLoss(Exchanger.HotMassFlow, HotDensity, Exchanger.HotVelocity, Exchanger.TubeLength, Exchanger.TubeDiameter, Exchanger.HotViscosity)
        Exchanger.ColdPressureLoss = CalculatePressureLoss(ColdMassFlow, ColdDensity, Exchanger.ColdVelocity, Exchanger.TubeLength, Exchanger.TubeDiameter, ColdViscosity)
    End Sub

    ''' <summary>
    ''' kvantifikuj účinnost
    ''' </summary>
    Public Function CalculateEfficiency() As Double
        ' Efficiency is the measured duty over the duty U·A·LMTD·F would predict.
        Exchanger.Efficiency = Exchanger.Duty / (Exchanger.OverallCoefficient * HeatTransferArea * Exchanger.LogMeanTemperatureDifference * Exchanger.CorrectionFactor)
        EfficiencyHistory.Add(Exchanger.Efficiency)

        ' History keeps at most the newest 100 values, dropping the oldest.
        If EfficiencyHistory.Count > 100 Then
            EfficiencyHistory.RemoveAt(0)
        End If

        Return Exchanger.Efficiency
    End Function

    ''' <summary>
    ''' vyhodnoť tepelný odpor zanesení a porovnej jej s mezní hodnotou
    ''' </summary>
    Public Function EvaluateFouling() As Boolean
        Dim cleanCoefficient As Double = 1 / (1 / Exchanger.HotFilmCoefficient + 1 / Exchanger.ColdFilmCoefficient)

        ' 1/Exchanger.OverallCoefficient already holds the FoulingResistance used in the last UpdateOverallCoefficient call, so this result tracks the FoulingResistance in
        ' force at that recalculation.
        FoulingResistance = 1 / Exchanger.OverallCoefficient - 1 / cleanCoefficient

        ' The limit is checked against the resistance the measured duty shows: Exchanger.Duty over
        ' HeatTransferArea·LMTD·F is the coefficient met, less the clean films' resistance.
        Return HeatTransferArea * Exchanger.LogMeanTemperatureDifference * Exchanger.CorrectionFactor / Exchanger.Duty - 1 / cleanCoefficient > FoulingResistanceLimit
    End Function

    ''' <summary>
    ''' Předpověď extrému.
    ''' </summary>
    Public Function PredictLimitDate() As DateTime
        Dim decline As Double = Exchanger.DesignEfficiency - Exchanger.Efficiency
        ' Days until efficiency reaches EfficiencyLimit (0.75) at the rate implied by decline spread over OperatingHours
        ' days; the date is always 7 to 90 days ahead. A rise counts as no decline.
        Dim days As Double = (Exchanger.Efficiency - EfficiencyLimit) / (Math.Max(0, decline) / OperatingHours)
        ' No decline over no hours (0/0) gives no rate, so the full 90 days apply.
        If Double.IsNaN(days) Then days = 90
        Exchanger.PredictedLimitDate = DateTime.Now.AddDays(Math.Max(7, Math.Min(90, days)))

        Return Exchanger.PredictedLimitDate
    End Function

    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////

    ''' <summary>
    ''' nastavení teplot
    ''' </summary>
    ''' <param name="hotInlet">teplá strana na vstupu</param>
    ''' <param name="hotOutlet">teplá strana na výstupu</param>
    ''' <param name="coldInlet">studená strana na vstupu</param>
    ''' <param name="coldOutlet">studená strana na výstupu</param>
    Public Sub SetTemperatures(ByVal hotInlet As Double, ByVal hotOutlet As Double, ByVal coldInlet As Double, ByVal coldOutlet As Double)
        'maximální hodnoty jsou omezeny
        If hotInlet > InletTemperatureLimit Or coldInlet > InletTemperatureLimit Then

            ' Only the two inlets are limited to InletTemperatureLimit; on rejection all four temperatures keep their
            ' previous values.
            RecordError("Mimo rozsah!")

        Else

            Exchanger.HotInlet = hotInlet
            Me.HotOutlet = hotOutlet
            Me.ColdInlet = coldInlet
            Exchanger.ColdOutlet = coldOutlet

            ' Must run before UpdatePressureLosses, which reads the velocities Exchanger.HotVelocity and Exchanger.ColdVelocity set here.
            RecalculateHeatTransfer() 'kalkulace výstupu.
            UpdatePressureLosses() 'tlakové ztráty.

            LastMessage = "Ok"

        End If

    End Sub

    ''' <summary>
    ''' zaznamenej chybu
    ''' </summary>
    ''' <param name="od"></param>
    Private Sub RecordError(ByVal od As String)
        ErrorLog.Add(String.Format("[{0}] od: {1}", DateTime.Now, od))
        ' Error log keeps the newest 50 entries.
        If ErrorLog.Count > 50 Then ErrorLog.RemoveAt(0)

        LastMessage = String.Format("[Error] od: {0}", od)
    End Sub

    ''' <summary>
    ''' vypni systém
    ''' </summary>
    Public Sub SwitchOff()
        ' Shutdown is refused unless IsReady holds; the error is logged and Exchanger.IsSwitchedOff stays unchanged.
        If Not IsReady() Then
            RecordError("Error_0: Kalkulátor nelze vypnout v tomto stavovém bodě.")
            Exit Sub
        End If

        Exchanger.IsSwitchedOff = True
        OperatingHours = 0

        LastMessage = "Systém Vypnut."

    End Sub

    ''' <summary>
    ''' zapni systém
    ''' </summary>
    Public Sub SwitchOn()
        Exchanger.IsSwitchedOff = False
        LastMessage = "Systém Zapnut."
        EventLog.Add(String.Format("[Exception] Systém Zapnut: {0}", DateTime.Now))
    End Sub

    ''' <summary>
    ''' je připraven k výpočtu
    ''' </summary>
    Private Function IsReady() As Boolean
        ' Both flows must be at least MinimumFlow, the hot side must cool, the cold side must warm, and area
        ' and Exchanger.OverallCoefficient must be positive.
        Return Exchanger.HotMassFlow >= MinimumFlow AndAlso ColdMassFlow >= MinimumFlow AndAlso Exchanger.HotInlet > HotOutlet AndAlso Exchanger.ColdOutlet > ColdInlet AndAlso HeatTransferArea > 0 AndAlso Exchanger.OverallCoefficient > 0

    End Function


    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////

    ''' <summary>
    ''' Nahrát vlastnosti kapalin.
    ''' </summary>
    ''' <param name="hotHeatCapacity">měrná tepelná kapacita teplé strany</param>
    ''' <param name="coldHeatCapacity">měrná tepelná kapacita studené strany</param>
    ''' <param name="hotDensity">hustota teplé strany</param>
    ''' <param name="coldDensity">hustota studené strany</param>
    ''' <param name="hotViscosity">viskozita teplé strany</param>
    ''' <param name="coldViscosity">viskozita studené strany</param>
    ''' <param name="hotConductivity">tepelná vodivost teplé strany</param>
    ''' <param name="coldConductivity">tepelná vodivost studené strany</param>
    Public Sub SetFluidProperties(ByVal hotHeatCapacity As Double, ByVal coldHeatCapacity As Double, ByVal hotDensity As Double, ByVal coldDensity As Double, ByVal hotViscosity As Double, ByVal coldViscosity As Double, ByVal hotConductivity As Double, ByVal coldConductivity As Double)
        Me.HotHeatCapacity = hotHeatCapacity
        Exchanger.ColdHeatCapacity = coldHeatCapacity

        Me.HotDensity = hotDensity
        Me.ColdDensity = coldDensity
        Exchanger.HotViscosity = hotViscosity
        Me.ColdViscosity = coldViscosity
        Me.HotConductivity = hotConductivity
        Me.ColdConductivity = coldConductivity
        RecalculateHeatTransfer() 'kalkulace výstupu.
    End Sub

    ''' <summary>
    ''' Vyhodnoť trend účinnosti lineární regresí
    ''' </summary>
    Public Function FitEfficiencyTrend() As Double
        If EfficiencyHistory.Count < 2 Then Return 0
        Dim sumX As Double = 0
        Dim sumY As Double = 0
        Dim sumXY As Double = 0
        Dim sumXX As Double = 0

        Dim count As Integer = EfficiencyHistory.Count
        For index As Integer = 0 To count - 1
            sumX += index
            sumY += EfficiencyHistory(index)
            sumXY += index * EfficiencyHistory(index)
            sumXX += index * index
        Next

        ' Least-squares slope per history entry; e.g. 0.90, 0.88, 0.86 gives −0.02. Fewer than two
        ' entries return 0 before this division.
        Exchanger.EfficiencyTrendSlope = (count * sumXY - sumX * sumY) / (count * sumXX - sumX * sumX)

        Return Exchanger.EfficiencyTrendSlope

    End Function

    ''' <summary>
    ''' sestav textovou zprávu o stavu
    ''' </summary>
    Public Function BuildStatusReport() As String
        Dim report As New StringBuilder

        report.AppendLine("_")
        report.AppendLine(String.Format("Interval:| {0} |", DateTime.Now))
        report.AppendLine(String.Format("Stav Systému:| {0} |", OperatingMode))

        report.AppendLine(String.Format("q1: {0}", Exchanger.Efficiency))
        report.AppendLine(String.Format("q1 Diff: {0}", FoulingResistance))

        report.AppendLine(String.Format("Účinnost (n):| {0} | Stupňů", Exchanger.Duty))
        report.AppendLine(String.Format("Zamáštění (pt3): {0}", Exchanger.LogMeanTemperatureDifference))

        report.AppendLine(String.Format("Poslední Diagnóza:| {0} |", Exchanger.PredictedLimitDate))

        report.AppendLine(String.Format("Prognóza Extrému:| {0} | Dní", OperatingHours))
        report.AppendLine(String.Format("exception:| {0} |", LastMessage))

        Return report.ToString()
    End Function

    ''' <summary>
    ''' doplň teplotní průběh obou stran
    ''' </summary>
    Public Sub BuildTemperatureProfile()
        ' Dictionary.Add throws on an existing key, so the profile must be cleared first.
        Exchanger.TemperatureProfile.Clear()
        Dim steps As Integer = 10 'počet kalkulací
        ' Ten steps give 11 points per side: keys 0–10 run hot inlet to outlet, keys 11–21 run
        ' cold inlet to outlet.
        Dim hotStep As Double = (Exchanger.HotInlet - HotOutlet) / steps
        Dim coldStep As Double = (Exchanger.ColdOutlet - ColdInlet) / steps

        For index As Integer = 0 To steps
            Exchanger.TemperatureProfile.Add(index, Exchanger.HotInlet - index * hotStep)
            Exchanger.TemperatureProfile.Add(index + steps + 1, ColdInlet + index * coldStep)
        Next


    End Sub

    ''' <summary>
    ''' vyhodnoť stupeň zanešení
    ''' </summary>
    Public Function EvaluateFoulingDegree() As Double
        Dim efficiencyLoss As Double = (Exchanger.DesignEfficiency - Exchanger.Efficiency) / Exchanger.DesignEfficiency
        Dim resistanceRatio As Double = FoulingResistance / FoulingResistanceLimit
        Dim elapsed As TimeSpan = DateTime.Now - Exchanger.LastCleaning
        Dim ageRatio As Double = elapsed.TotalDays / 90
        ' Weights 0.4/0.4/0.2 with age scaled to 90 days; loss 0.1, ratio 0.5 and 45 days give
        ' 0.34. The score has no upper cap.
        Return efficiencyLoss * 0.4 + resistanceRatio * 0.4 + ageRatio * 0.2
    End Function

    ''' <summary>
    ''' Nová násada
    ''' </summary>
    Public Sub RestartEfficiencyHistory()
        EfficiencyHistory.Clear()
        SeedEfficiencyHistory()
        EventLog.Add(String.Format("[Pauza] Mod: Praskméno (Nt4): {0}", DateTime.Now))
    End Sub

    ''' <summary>
    ''' nastavení vnitřní hodnoty
    ''' </summary>
    ''' <param name="value">nová hodnota</param>
    Public Sub SetShellHydraulicDiameter(ByVal value As Double)
        ' Value must lie in (0, Exchanger.ShellDiameter]; otherwise ShellHydraulicDiameter is left unchanged.
        If value <= 0 Or value > Exchanger.ShellDiameter Then RecordError(String.Format("Hodnota vnitřní teploty: {0}", value)) : Exit Sub 'hodnota musí být v povoleném rozsahu

        ShellHydraulicDiameter = value
        RecalculateHeatTransfer() 'kalkulace výstupu.

        EventLog.Add(String.Format("[End] Kontrola: {0}, Interval: {1}", ShellHydraulicDiameter, DateTime.Now))

    End Sub

    '//////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////

    Private Function CalculateShellFilmCoefficient() As Double
        ' Flow area is π/4 times (Exchanger.ShellDiameter² − Exchanger.TubeCount·Exchanger.TubeDiameter²), and ShellHydraulicDiameter is used as the diameter for Reynolds and
        ' Nusselt.
        Dim velocity As Double = ColdMassFlow / (ColdDensity * (Math.Pow(Exchanger.ShellDiameter, 2) - Exchanger.TubeCount * Math.Pow(Exchanger.TubeDiameter, 2)) * Pi / 4)
        Dim reynolds As Double = CalculateReynolds(ColdDensity, velocity, ShellHydraulicDiameter, ColdViscosity)
        Dim nusselt As Double = CalculateNusselt(reynolds, Exchanger.ColdPrandtl)
        Return nusselt * ColdConductivity / ShellHydraulicDiameter
    End Function

    ''' <summary>
    ''' nastavení geometrie trubek
    ''' </summary>
    ''' <param name="tubeCount">počet trubek</param>
    ''' <param name="diameter">průměr trubky</param>
    ''' <param name="length">délka trubek</param>
    Public Sub SetTubeGeometry(ByVal tubeCount As Integer, ByVal diameter As Double, ByVal length As Double)
        ' Any non-positive value rejects the whole call and keeps the old geometry.
        If tubeCount <= 0 Or diameter <= 0 Or length <= 0 Then
            RecordError("")
        Else
            Exchanger.TubeCount = tubeCount
            Exchanger.TubeDiameter = diameter
            Exchanger.TubeLength = length
            ' Area is n·π·d·l; 10 tubes of 0.02 m by 2 m give about 1.257 m2.
            HeatTransferArea = Exchanger.TubeCount * Pi * Exchanger.TubeDiameter * Exchanger.TubeLength

            RecalculateHeatTransfer() 'kalkulace výstupu.
            EventLog.Add(String.Format("", DateTime.Now))
        End If
    End Sub

End Class
