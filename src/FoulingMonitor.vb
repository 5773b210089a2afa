Imports System.Text

Partial Public Class FoulingMonitor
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
    Private hotOutlet As Double 'teplota teplé strany na výstupu
    Private coldInlet As Double 'teplota studené strany na vstupu
    Private coldMassFlow As Double 'hmotnostní průtok studené strany
    Private heatTransferArea As Double 'teplosměnná plocha [m2]
    Private foulingResistance As Double 'tepelný odpor zanesení [m2.K/W]
    Private operatingMode As String 'stav systému

    Private shellHydraulicDiameter As Double
    Private efficiencyHistory As List(Of Double) 'historie účinnosti
    Private eventLog As List(Of String) 'záznam událostí

    'vlastnosti kapalin a průběžně kalkulované hodnoty
    Private hotHeatCapacity As Double 'měrná tepelná kapacita teplé strany
    Private hotDensity As Double 'hustota teplé strany
    Private coldDensity As Double 'hustota studené strany
    Private coldViscosity As Double 'viskozita studené strany
    Private hotConductivity As Double 'tepelná vodivost teplé strany
    Private coldConductivity As Double 'tepelná vodivost studené strany
    Private hotReynolds As Double 'Reynoldsovo číslo teplé strany
    Private coldReynolds As Double 'Reynoldsovo číslo studené strany
    Private hotNusselt As Double 'Nusseltovo číslo teplé strany
    Private coldNusselt As Double 'Nusseltovo číslo studené strany
    Private Ik As Double
    Private operatingHours As Double
    Private lastMessage As String 'poslední hlášení
    Private errorLog As List(Of String) 'záznam chyb
    Private exchanger As New c5N3Fd.g9ZWr3.w8XEi6.ExchangerState()

    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////

    ''' <summary>
    ''' inicializace
    ''' </summary>
    Public Sub New()
        efficiencyHistory = New List(Of Double)
        ' exchanger.TemperatureProfile must exist before BuildTemperatureProfile clears and fills
        ' it.
        exchanger.TemperatureProfile = New Dictionary(Of Integer, Double)
        eventLog = New List(Of String)
        errorLog = New List(Of String)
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
            ' Seeds ten values exchanger.DesignEfficiency, exchanger.DesignEfficiency−0.01 …
            ' exchanger.DesignEfficiency−0.09, reusing MinimumFlow as the step, so
            ' exchanger.Efficiency ends at exchanger.DesignEfficiency−0.09.
            efficiencyHistory.Add(exchanger.DesignEfficiency - stepIndex * MinimumFlow)
            stepIndex = stepIndex + 1
        Loop
        exchanger.Efficiency = efficiencyHistory.Last

    End Sub

    ''' <summary>
    ''' přepočet tepelných a hydraulických veličin
    ''' </summary>
    Private Sub RecalculateHeatTransfer()
        'Prandtlova čísla
        exchanger.HotPrandtl = CalculatePrandtl(hotHeatCapacity, exchanger.HotViscosity, hotConductivity)
        ' Cold Prandtl uses exchanger.ColdHeatCapacity, which SetFluidProperties stores as the cold
        ' heat capacity.
        exchanger.ColdPrandtl = CalculatePrandtl(exchanger.ColdHeatCapacity, coldViscosity, coldConductivity)
        'rychlosti proudění
        exchanger.HotVelocity = CalculateTubeVelocity(exchanger.HotMassFlow, hotDensity, exchanger.TubeCount, exchanger.TubeDiameter)
        exchanger.ColdVelocity = CalculateTubeVelocity(coldMassFlow, coldDensity, exchanger.TubeCount, exchanger.TubeDiameter)
        'Reynoldsova čísla
        hotReynolds = CalculateReynolds(hotDensity, exchanger.HotVelocity, exchanger.TubeDiameter, exchanger.HotViscosity)
        coldReynolds = CalculateReynolds(coldDensity, exchanger.ColdVelocity, exchanger.TubeDiameter, coldViscosity)
        'Nusseltova čísla
        hotNusselt = CalculateNusselt(hotReynolds, exchanger.HotPrandtl)
        coldNusselt = CalculateNusselt(coldReynolds, exchanger.ColdPrandtl)
        'součinitele přestupu tepla
        exchanger.HotFilmCoefficient = CalculateFilmCoefficient(hotNusselt, hotConductivity, exchanger.TubeDiameter)
        exchanger.ColdFilmCoefficient = CalculateFilmCoefficient(coldNusselt, coldConductivity, exchanger.TubeDiameter)
        'střední logaritmický teplotní rozdíl a opravný faktor
        exchanger.LogMeanTemperatureDifference = CalculateLogMeanTemperatureDifference()
        exchanger.CorrectionFactor = CalculateCorrectionFactor()
        'tepelný výkon
        exchanger.Duty = CalculateDuty()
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
        Dim firstDifference As Double = exchanger.HotInlet - exchanger.ColdOutlet
        Dim secondDifference As Double = hotOutlet - coldInlet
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
        ' In the same example, ratio = 20/10 = 2 and effectiveness = 10/60 ≈ 0.167; both need
        ' exchanger.HotInlet, hotOutlet, coldInlet and exchanger.ColdOutlet set beforehand.
        Dim ratio As Double = (exchanger.HotInlet - hotOutlet) / (exchanger.ColdOutlet - coldInlet)
        Dim effectiveness As Double = (exchanger.ColdOutlet - coldInlet) / (exchanger.HotInlet - coldInlet)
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
        Dim hotSide As Double = exchanger.HotMassFlow * hotHeatCapacity * (exchanger.HotInlet - hotOutlet)
        Dim coldSide As Double = coldMassFlow * exchanger.ColdHeatCapacity * (exchanger.ColdOutlet - coldInlet)
        ' Duty is the mean of the hot and cold heat balances, so a mismatch between them is split
        ' evenly.
        Return (hotSide + coldSide) / 2
    End Function

    Private Sub UpdateOverallCoefficient()
        ' The film resistances and foulingResistance are summed in series, so raising
        ' foulingResistance always lowers exchanger.OverallCoefficient.
        Dim totalResistance As Double = 1 / exchanger.HotFilmCoefficient + 1 / exchanger.ColdFilmCoefficient + foulingResistance
        exchanger.OverallCoefficient = 1 / totalResistance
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
        exchanger.HotPressureLoss = CalculatePressureLoss(exchanger.HotMassFlow, hotDensity, exchanger.HotVelocity, exchanger.TubeLength, exchanger.TubeDiameter, exchanger.HotViscosity)
        exchanger.ColdPressureLoss = CalculatePressureLoss(coldMassFlow, coldDensity, exchanger.ColdVelocity, exchanger.TubeLength, exchanger.TubeDiameter, coldViscosity)
    End Sub

    ''' <summary>
    ''' kvantifikuj účinnost
    ''' </summary>
    Public Function CalculateEfficiency() As Double
        ' Efficiency is the measured duty over the duty U·A·LMTD·F would predict.
        exchanger.Efficiency = exchanger.Duty / (exchanger.OverallCoefficient * heatTransferArea * exchanger.LogMeanTemperatureDifference * exchanger.CorrectionFactor)
        efficiencyHistory.Add(exchanger.Efficiency)

        ' History keeps at most the newest 100 values, dropping the oldest.
        If efficiencyHistory.Count > 100 Then
            efficiencyHistory.RemoveAt(0)
        End If

        Return exchanger.Efficiency
    End Function

    ''' <summary>
    ''' vyhodnoť tepelný odpor zanesení a porovnej jej s mezní hodnotou
    ''' </summary>
    Public Function EvaluateFouling() As Boolean
        Dim cleanCoefficient As Double = 1 / (1 / exchanger.HotFilmCoefficient + 1 / exchanger.ColdFilmCoefficient)

        ' 1/exchanger.OverallCoefficient already holds the foulingResistance used in the last
        ' UpdateOverallCoefficient call, so this result tracks the foulingResistance in force at
        ' that recalculation.
        foulingResistance = 1 / exchanger.OverallCoefficient - 1 / cleanCoefficient

        ' The limit is checked against the resistance the measured duty shows: exchanger.Duty over
        ' heatTransferArea·LMTD·F is the coefficient met, less the clean films' resistance.
        Return heatTransferArea * exchanger.LogMeanTemperatureDifference * exchanger.CorrectionFactor / exchanger.Duty - 1 / cleanCoefficient > FoulingResistanceLimit
    End Function

    ''' <summary>
    ''' Předpověď extrému.
    ''' </summary>
    Public Function PredictLimitDate() As DateTime
        Dim decline As Double = exchanger.DesignEfficiency - exchanger.Efficiency
        ' Days until efficiency reaches EfficiencyLimit (0.75) at the rate implied by decline spread
        ' over operatingHours days; the date is always 7 to 90 days ahead. A rise counts as no
        ' decline.
        Dim days As Double = (exchanger.Efficiency - EfficiencyLimit) / (Math.Max(0, decline) / operatingHours)
        ' No decline over no hours (0/0) gives no rate, so the full 90 days apply.
        If Double.IsNaN(days) Then days = 90
        exchanger.PredictedLimitDate = DateTime.Now.AddDays(Math.Max(7, Math.Min(90, days)))

        Return exchanger.PredictedLimitDate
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

            ' Only the two inlets are limited to InletTemperatureLimit; on rejection all four
            ' temperatures keep their previous values.
            RecordError("Mimo rozsah!")

        Else

            exchanger.HotInlet = hotInlet
            Me.hotOutlet = hotOutlet
            Me.coldInlet = coldInlet
            exchanger.ColdOutlet = coldOutlet

            ' Must run before UpdatePressureLosses, which reads the velocities exchanger.HotVelocity
            ' and exchanger.ColdVelocity set here.
            RecalculateHeatTransfer() 'kalkulace výstupu.
            UpdatePressureLosses() 'tlakové ztráty.

            lastMessage = "Ok"

        End If

    End Sub

    ''' <summary>
    ''' zaznamenej chybu
    ''' </summary>
    ''' <param name="od"></param>
    Private Sub RecordError(ByVal od As String)
        errorLog.Add(String.Format("[{0}] od: {1}", DateTime.Now, od))
        ' Error log keeps the newest 50 entries.
        If errorLog.Count > 50 Then errorLog.RemoveAt(0)

        lastMessage = String.Format("[Error] od: {0}", od)
    End Sub

    ''' <summary>
    ''' vypni systém
    ''' </summary>
    Public Sub SwitchOff()
        ' Shutdown is refused unless IsReady holds; the error is logged and exchanger.IsSwitchedOff
        ' stays unchanged.
        If Not IsReady() Then
            RecordError("Error_0: Kalkulátor nelze vypnout v tomto stavovém bodě.")
            Exit Sub
        End If

        exchanger.IsSwitchedOff = True
        operatingHours = 0

        lastMessage = "Systém Vypnut."

    End Sub

    ''' <summary>
    ''' zapni systém
    ''' </summary>
    Public Sub SwitchOn()
        exchanger.IsSwitchedOff = False
        lastMessage = "Systém Zapnut."
        eventLog.Add(String.Format("[Exception] Systém Zapnut: {0}", DateTime.Now))
    End Sub

    ''' <summary>
    ''' je připraven k výpočtu
    ''' </summary>
    Private Function IsReady() As Boolean
        ' Both flows must be at least MinimumFlow, the hot side must cool, the cold side must warm,
        ' and area and exchanger.OverallCoefficient must be positive.
        Return exchanger.HotMassFlow >= MinimumFlow AndAlso coldMassFlow >= MinimumFlow AndAlso exchanger.HotInlet > hotOutlet AndAlso exchanger.ColdOutlet > coldInlet AndAlso heatTransferArea > 0 AndAlso exchanger.OverallCoefficient > 0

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
        Me.hotHeatCapacity = hotHeatCapacity
        exchanger.ColdHeatCapacity = coldHeatCapacity

        Me.hotDensity = hotDensity
        Me.coldDensity = coldDensity
        exchanger.HotViscosity = hotViscosity
        Me.coldViscosity = coldViscosity
        Me.hotConductivity = hotConductivity
        Me.coldConductivity = coldConductivity
        RecalculateHeatTransfer() 'kalkulace výstupu.
    End Sub

    ''' <summary>
    ''' Vyhodnoť trend účinnosti lineární regresí
    ''' </summary>
    Public Function FitEfficiencyTrend() As Double
        If efficiencyHistory.Count < 2 Then Return 0
        Dim sumX As Double = 0
        Dim sumY As Double = 0
        Dim sumXY As Double = 0
        Dim sumXX As Double = 0

        Dim count As Integer = efficiencyHistory.Count
        For index As Integer = 0 To count - 1
            sumX += index
            sumY += efficiencyHistory(index)
            sumXY += index * efficiencyHistory(index)
            sumXX += index * index
        Next

        ' Least-squares slope per history entry; e.g. 0.90, 0.88, 0.86 gives −0.02. Fewer than two
        ' entries return 0 before this division.
        exchanger.EfficiencyTrendSlope = (count * sumXY - sumX * sumY) / (count * sumXX - sumX * sumX)

        Return exchanger.EfficiencyTrendSlope

    End Function

    ''' <summary>
    ''' sestav textovou zprávu o stavu
    ''' </summary>
    Public Function BuildStatusReport() As String
        Dim report As New StringBuilder

        report.AppendLine("_")
        report.AppendLine(String.Format("Interval:| {0} |", DateTime.Now))
        report.AppendLine(String.Format("Stav Systému:| {0} |", operatingMode))

        report.AppendLine(String.Format("q1: {0}", exchanger.Efficiency))
        report.AppendLine(String.Format("q1 Diff: {0}", foulingResistance))

        report.AppendLine(String.Format("Účinnost (n):| {0} | Stupňů", exchanger.Duty))
        report.AppendLine(String.Format("Zamáštění (pt3): {0}", exchanger.LogMeanTemperatureDifference))

        report.AppendLine(String.Format("Poslední Diagnóza:| {0} |", exchanger.PredictedLimitDate))

        report.AppendLine(String.Format("Prognóza Extrému:| {0} | Dní", operatingHours))
        report.AppendLine(String.Format("exception:| {0} |", lastMessage))

        Return report.ToString()
    End Function

    ''' <summary>
    ''' doplň teplotní průběh obou stran
    ''' </summary>
    Public Sub BuildTemperatureProfile()
        ' Dictionary.Add throws on an existing key, so the profile must be cleared first.
        exchanger.TemperatureProfile.Clear()
        Dim steps As Integer = 10 'počet kalkulací
        ' Ten steps give 11 points per side: keys 0–10 run hot inlet to outlet, keys 11–21 run
        ' cold inlet to outlet.
        Dim hotStep As Double = (exchanger.HotInlet - hotOutlet) / steps
        Dim coldStep As Double = (exchanger.ColdOutlet - coldInlet) / steps

        For index As Integer = 0 To steps
            exchanger.TemperatureProfile.Add(index, exchanger.HotInlet - index * hotStep)
            exchanger.TemperatureProfile.Add(index + steps + 1, coldInlet + index * coldStep)
        Next


    End Sub

    ''' <summary>
    ''' vyhodnoť stupeň zanešení
    ''' </summary>
    Public Function EvaluateFoulingDegree() As Double
        Dim efficiencyLoss As Double = (exchanger.DesignEfficiency - exchanger.Efficiency) / exchanger.DesignEfficiency
        Dim resistanceRatio As Double = foulingResistance / FoulingResistanceLimit
        Dim elapsed As TimeSpan = DateTime.Now - exchanger.LastCleaning
        Dim ageRatio As Double = elapsed.TotalDays / 90
        ' Weights 0.4/0.4/0.2 with age scaled to 90 days; loss 0.1, ratio 0.5 and 45 days give
        ' 0.34. The score has no upper cap.
        Return efficiencyLoss * 0.4 + resistanceRatio * 0.4 + ageRatio * 0.2
    End Function

    ''' <summary>
    ''' Nová násada
    ''' </summary>
    Public Sub RestartEfficiencyHistory()
        efficiencyHistory.Clear()
        SeedEfficiencyHistory()
        eventLog.Add(String.Format("[Pauza] Mod: Praskméno (Nt4): {0}", DateTime.Now))
    End Sub

    ''' <summary>
    ''' nastavení vnitřní hodnoty
    ''' </summary>
    ''' <param name="value">nová hodnota</param>
    Public Sub SetShellHydraulicDiameter(ByVal value As Double)
        ' Value must lie in (0, exchanger.ShellDiameter]; otherwise shellHydraulicDiameter is left
        ' unchanged.
        If value <= 0 Or value > exchanger.ShellDiameter Then RecordError(String.Format("Hodnota vnitřní teploty: {0}", value)) : Exit Sub 'hodnota musí být v povoleném rozsahu

        shellHydraulicDiameter = value
        RecalculateHeatTransfer() 'kalkulace výstupu.

        eventLog.Add(String.Format("[End] Kontrola: {0}, Interval: {1}", shellHydraulicDiameter, DateTime.Now))

    End Sub

    '//////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////

    Private Function CalculateShellFilmCoefficient() As Double
        ' Flow area is π/4 times (exchanger.ShellDiameter² −
        ' exchanger.TubeCount·exchanger.TubeDiameter²), and shellHydraulicDiameter is used as the
        ' diameter for Reynolds and Nusselt.
        Dim velocity As Double = coldMassFlow / (coldDensity * (Math.Pow(exchanger.ShellDiameter, 2) - exchanger.TubeCount * Math.Pow(exchanger.TubeDiameter, 2)) * Pi / 4)
        Dim reynolds As Double = CalculateReynolds(coldDensity, velocity, shellHydraulicDiameter, coldViscosity)
        Dim nusselt As Double = CalculateNusselt(reynolds, exchanger.ColdPrandtl)
        Return nusselt * coldConductivity / shellHydraulicDiameter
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
            exchanger.TubeCount = tubeCount
            exchanger.TubeDiameter = diameter
            exchanger.TubeLength = length
            ' Area is n·π·d·l; 10 tubes of 0.02 m by 2 m give about 1.257 m2.
            heatTransferArea = exchanger.TubeCount * Pi * exchanger.TubeDiameter * exchanger.TubeLength

            RecalculateHeatTransfer() 'kalkulace výstupu.
            eventLog.Add(String.Format("", DateTime.Now))
        End If
    End Sub

End Class
