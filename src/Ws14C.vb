Imports System.Text

Partial Public Class Ws14C
    'Výměník pro kapalinové chlazení - sledování zanášení

    Private Const a As Double = 4186 'měrná tepelná kapacita vody [J/kgK]
    Private Const I As Double = 9.81 'tíhové zrychlení [m/s2]
    Private Const b As Double = 0.6
    Private Const P As Double = 0.002 'mezní tepelný odpor zanesení [m2.K/W]
    Private Const R As Double = 0.75 'mezní účinnost
    Private Const v As Double = 500.0 'mezní hodnota vstupních teplot
    Private Const O As Double = 0.01 'minimální hodnota průtoku
    Private Const m As Double = 3.14159265358979

    'konfigurace systému
    Private G As Double 'teplota teplé strany na výstupu
    Private W As Double 'teplota studené strany na vstupu
    Private N As Double 'hmotnostní průtok studené strany
    Private L As Double 'teplosměnná plocha [m2]
    Private j As Double 'tepelný odpor zanesení [m2.K/W]
    Private T As String 'stav systému

    Private H As Double
    Private ch As List(Of Double) 'historie účinnosti
    Private ci As List(Of String) 'záznam událostí

    'vlastnosti kapalin a průběžně kalkulované hodnoty
    Private Ia As Double 'měrná tepelná kapacita teplé strany
    Private Ib As Double 'hustota teplé strany
    Private IP As Double 'hustota studené strany
    Private Iv As Double 'viskozita studené strany
    Private IO As Double 'tepelná vodivost teplé strany
    Private Im As Double 'tepelná vodivost studené strany
    Private IW As Double 'Reynoldsovo číslo teplé strany
    Private [IF] As Double 'Reynoldsovo číslo studené strany
    Private [IS] As Double 'Nusseltovo číslo teplé strany
    Private [IN] As Double 'Nusseltovo číslo studené strany
    Private Ik As Double
    Private Ie As Double
    Private s As String 'poslední hlášení
    Private cj As List(Of String) 'záznam chyb
    Private x As New c5N3Fd.g9ZWr3.w8XEi6.ExchangerState()

    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////

    ''' <summary>
    ''' inicializace
    ''' </summary>
    Public Sub New()
        ch = New List(Of Double)
        ' x.TemperatureProfile must exist before Kn2e1F clears and fills it.
        x.TemperatureProfile = New Dictionary(Of Integer, Double)
        ci = New List(Of String)
        cj = New List(Of String)
    End Sub

    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////////////////////

    ''' <summary>
    ''' Násada 'pozor, indexování všeobecně od nuly
    ''' </summary>
    Private Sub Pt28W()

        Dim stepIndex As Integer = 0
        Do While stepIndex <= 9
            ' Seeds ten values x.DesignEfficiency, x.DesignEfficiency−0.01 … x.DesignEfficiency−0.09, reusing O as the step, so x.Efficiency ends at
            ' x.DesignEfficiency−0.09.
            ch.Add(x.DesignEfficiency - stepIndex * O)
            stepIndex = stepIndex + 1
        Loop
        x.Efficiency = ch.Last

    End Sub

    ''' <summary>
    ''' přepočet tepelných a hydraulických veličin
    ''' </summary>
    Private Sub Tj6m1C()
        'Prandtlova čísla
        x.HotPrandtl = Tw3c1E(Ia, x.HotViscosity, IO)
        ' Cold Prandtl uses x.ColdHeatCapacity, which Ny61Fr stores as the cold heat capacity.
        x.ColdPrandtl = Tw3c1E(x.ColdHeatCapacity, Iv, Im)
        'rychlosti proudění
        x.HotVelocity = Mq47Pb(x.HotMassFlow, Ib, x.TubeCount, x.TubeDiameter)
        x.ColdVelocity = Mq47Pb(N, IP, x.TubeCount, x.TubeDiameter)
        'Reynoldsova čísla
        IW = r5L8Xg(Ib, x.HotVelocity, x.TubeDiameter, x.HotViscosity)
        [IF] = r5L8Xg(IP, x.ColdVelocity, x.TubeDiameter, Iv)
        'Nusseltova čísla
        [IS] = c8P4Fk(IW, x.HotPrandtl)
        [IN] = c8P4Fk([IF], x.ColdPrandtl)
        'součinitele přestupu tepla
        x.HotFilmCoefficient = Qq9n4J([IS], IO, x.TubeDiameter)
        x.ColdFilmCoefficient = Qq9n4J([IN], Im, x.TubeDiameter)
        'střední logaritmický teplotní rozdíl a opravný faktor
        x.LogMeanTemperatureDifference = b2G1Qd()
        x.CorrectionFactor = q2FTr3()
        'tepelný výkon
        x.Duty = q5B8Af()
        Gs68Ak() 'součinitel prostupu tepla [W/m2.K]
    End Sub

    ''' <summary>
    ''' Prandtlovo číslo
    ''' </summary>
    ''' <param name="heatCapacity">měrná tepelná kapacita</param>
    ''' <param name="viscosity">dynamická viskozita</param>
    ''' <param name="conductivity">tepelná vodivost</param>
    Private Function Tw3c1E(ByVal heatCapacity As Double, ByVal viscosity As Double, ByVal conductivity As Double) As Double
        Return heatCapacity * viscosity / conductivity
    End Function

    ''' <summary>
    ''' rychlost proudění v trubkách
    ''' </summary>
    ''' <param name="massFlow">hmotnostní průtok</param>
    ''' <param name="density">hustota</param>
    ''' <param name="tubeCount">počet trubek</param>
    ''' <param name="diameter">průměr trubky</param>
    Private Function Mq47Pb(ByVal massFlow As Double, ByVal density As Double, ByVal tubeCount As Integer, ByVal diameter As Double) As Double
        ' Velocity is volume flow over total tube cross-section; 1 kg/s, 1000 kg/m3, 10 tubes of
        ' 0.02 m gives about 0.318 m/s.
        Return massFlow / density / (tubeCount * (m * Math.Pow(diameter, 2)) / 4)
    End Function

    'Reynoldsovo číslo
    Private Function r5L8Xg(ByVal density As Double, ByVal velocity As Double, ByVal diameter As Double, ByVal viscosity As Double) As Double
        Return density * velocity * diameter / viscosity
    End Function

    'Nusseltovo číslo
    Private Function c8P4Fk(ByVal reynolds As Double, ByVal prandtl As Double) As Double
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
    Private Function Qq9n4J(ByVal nusselt As Double, ByVal conductivity As Double, ByVal diameter As Double) As Double
        Return nusselt * conductivity / diameter
    End Function

    'střední logaritmický teplotní rozdíl
    Private Function b2G1Qd() As Double
        Dim result As Double
        Dim firstDifference As Double = x.HotInlet - x.ColdOutlet
        Dim secondDifference As Double = G - W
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
    Private Function q2FTr3() As Double
        Dim result As Double
        ' In the same example, ratio = 20/10 = 2 and effectiveness = 10/60 ≈ 0.167; both need x.HotInlet,
        ' G, W and x.ColdOutlet set beforehand.
        Dim ratio As Double = (x.HotInlet - G) / (x.ColdOutlet - W)
        Dim effectiveness As Double = (x.ColdOutlet - W) / (x.HotInlet - W)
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
    Private Function q5B8Af() As Double
        Dim hotSide As Double = x.HotMassFlow * Ia * (x.HotInlet - G)
        Dim coldSide As Double = N * x.ColdHeatCapacity * (x.ColdOutlet - W)
        ' Duty is the mean of the hot and cold heat balances, so a mismatch between them is split
        ' evenly.
        Return (hotSide + coldSide) / 2
    End Function

    Private Sub Gs68Ak()
        ' The film resistances and j are summed in series, so raising j always lowers x.OverallCoefficient.
        Dim totalResistance As Double = 1 / x.HotFilmCoefficient + 1 / x.ColdFilmCoefficient + j
        x.OverallCoefficient = 1 / totalResistance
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
    Private Function n5LPj6(ByVal massFlow As Double, ByVal density As Double, ByVal velocity As Double, ByVal length As Double, ByVal diameter As Double, ByVal viscosity As Double) As Double
        Dim pressureLoss As Double
        Dim reynolds As Double = r5L8Xg(density, velocity, diameter, viscosity)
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

    Private Sub Rb9s7S()
        x.HotPressureLoss = n5LPj6(x.HotMassFlow, Ib, x.HotVelocity, x.TubeLength, x.TubeDiameter, x.HotViscosity)
        x.ColdPressureLoss = n5LPj6(N, IP, x.ColdVelocity, x.TubeLength, x.TubeDiameter, Iv)
    End Sub

    ''' <summary>
    ''' kvantifikuj účinnost
    ''' </summary>
    Public Function Jx6c9N() As Double
        ' Efficiency is the measured duty over the duty U·A·LMTD·F would predict.
        x.Efficiency = x.Duty / (x.OverallCoefficient * L * x.LogMeanTemperatureDifference * x.CorrectionFactor)
        ch.Add(x.Efficiency)

        ' History keeps at most the newest 100 values, dropping the oldest.
        If ch.Count > 100 Then
            ch.RemoveAt(0)
        End If

        Return x.Efficiency
    End Function

    ''' <summary>
    ''' vyhodnoť tepelný odpor zanesení a porovnej jej s mezní hodnotou
    ''' </summary>
    Public Function z8WPw5() As Boolean
        Dim cleanCoefficient As Double = 1 / (1 / x.HotFilmCoefficient + 1 / x.ColdFilmCoefficient)

        ' 1/x.OverallCoefficient already holds the j used in the last Gs68Ak call, so this result tracks the j in
        ' force at that recalculation.
        j = 1 / x.OverallCoefficient - 1 / cleanCoefficient

        ' The limit is checked against the resistance the measured duty shows: x.Duty over
        ' L·LMTD·F is the coefficient met, less the clean films' resistance.
        Return L * x.LogMeanTemperatureDifference * x.CorrectionFactor / x.Duty - 1 / cleanCoefficient > P
    End Function

    ''' <summary>
    ''' Předpověď extrému.
    ''' </summary>
    Public Function Rz9s7T() As DateTime
        Dim decline As Double = x.DesignEfficiency - x.Efficiency
        ' Days until efficiency reaches R (0.75) at the rate implied by decline spread over Ie
        ' days; the date is always 7 to 90 days ahead. A rise counts as no decline.
        Dim days As Double = (x.Efficiency - R) / (Math.Max(0, decline) / Ie)
        ' No decline over no hours (0/0) gives no rate, so the full 90 days apply.
        If Double.IsNaN(days) Then days = 90
        x.PredictedLimitDate = DateTime.Now.AddDays(Math.Max(7, Math.Min(90, days)))

        Return x.PredictedLimitDate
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
    Public Sub Zf3a9J(ByVal hotInlet As Double, ByVal hotOutlet As Double, ByVal coldInlet As Double, ByVal coldOutlet As Double)
        'maximální hodnoty jsou omezeny
        If hotInlet > v Or coldInlet > v Then

            ' Only the two inlets are limited to v; on rejection all four temperatures keep their
            ' previous values.
            Aa1c4T("Mimo rozsah!")

        Else

            x.HotInlet = hotInlet
            G = hotOutlet
            W = coldInlet
            x.ColdOutlet = coldOutlet

            ' Must run before Rb9s7S, which reads the velocities x.HotVelocity and x.ColdVelocity set here.
            Tj6m1C() 'kalkulace výstupu.
            Rb9s7S() 'tlakové ztráty.

            s = "Ok"

        End If

    End Sub

    ''' <summary>
    ''' zaznamenej chybu
    ''' </summary>
    ''' <param name="od"></param>
    Private Sub Aa1c4T(ByVal od As String)
        cj.Add(String.Format("[{0}] od: {1}", DateTime.Now, od))
        ' Error log keeps the newest 50 entries.
        If cj.Count > 50 Then cj.RemoveAt(0)

        s = String.Format("[Error] od: {0}", od)
    End Sub

    ''' <summary>
    ''' vypni systém
    ''' </summary>
    Public Sub Dd02Mm()
        ' Shutdown is refused unless Zt12Yp holds; the error is logged and x.IsSwitchedOff stays unchanged.
        If Not Zt12Yp() Then
            Aa1c4T("Error_0: Kalkulátor nelze vypnout v tomto stavovém bodě.")
            Exit Sub
        End If

        x.IsSwitchedOff = True
        Ie = 0

        s = "Systém Vypnut."

    End Sub

    ''' <summary>
    ''' zapni systém
    ''' </summary>
    Public Sub p2ALy1()
        x.IsSwitchedOff = False
        s = "Systém Zapnut."
        ci.Add(String.Format("[Exception] Systém Zapnut: {0}", DateTime.Now))
    End Sub

    ''' <summary>
    ''' je připraven k výpočtu
    ''' </summary>
    Private Function Zt12Yp() As Boolean
        ' Both flows must be at least O, the hot side must cool, the cold side must warm, and area
        ' and x.OverallCoefficient must be positive.
        Return x.HotMassFlow >= O AndAlso N >= O AndAlso x.HotInlet > G AndAlso x.ColdOutlet > W AndAlso L > 0 AndAlso x.OverallCoefficient > 0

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
    Public Sub Ny61Fr(ByVal hotHeatCapacity As Double, ByVal coldHeatCapacity As Double, ByVal hotDensity As Double, ByVal coldDensity As Double, ByVal hotViscosity As Double, ByVal coldViscosity As Double, ByVal hotConductivity As Double, ByVal coldConductivity As Double)
        Ia = hotHeatCapacity
        x.ColdHeatCapacity = coldHeatCapacity

        Ib = hotDensity
        IP = coldDensity
        x.HotViscosity = hotViscosity
        Iv = coldViscosity
        IO = hotConductivity
        Im = coldConductivity
        Tj6m1C() 'kalkulace výstupu.
    End Sub

    ''' <summary>
    ''' Vyhodnoť trend účinnosti lineární regresí
    ''' </summary>
    Public Function Pw4d2A() As Double
        If ch.Count < 2 Then Return 0
        Dim sumX As Double = 0
        Dim sumY As Double = 0
        Dim sumXY As Double = 0
        Dim sumXX As Double = 0

        Dim count As Integer = ch.Count
        For index As Integer = 0 To count - 1
            sumX += index
            sumY += ch(index)
            sumXY += index * ch(index)
            sumXX += index * index
        Next

        ' Least-squares slope per history entry; e.g. 0.90, 0.88, 0.86 gives −0.02. Fewer than two
        ' entries return 0 before this division.
        x.EfficiencyTrendSlope = (count * sumXY - sumX * sumY) / (count * sumXX - sumX * sumX)

        Return x.EfficiencyTrendSlope

    End Function

    ''' <summary>
    ''' sestav textovou zprávu o stavu
    ''' </summary>
    Public Function z0LMk8() As String
        Dim report As New StringBuilder

        report.AppendLine("_")
        report.AppendLine(String.Format("Interval:| {0} |", DateTime.Now))
        report.AppendLine(String.Format("Stav Systému:| {0} |", T))

        report.AppendLine(String.Format("q1: {0}", x.Efficiency))
        report.AppendLine(String.Format("q1 Diff: {0}", j))

        report.AppendLine(String.Format("Účinnost (n):| {0} | Stupňů", x.Duty))
        report.AppendLine(String.Format("Zamáštění (pt3): {0}", x.LogMeanTemperatureDifference))

        report.AppendLine(String.Format("Poslední Diagnóza:| {0} |", x.PredictedLimitDate))

        report.AppendLine(String.Format("Prognóza Extrému:| {0} | Dní", Ie))
        report.AppendLine(String.Format("exception:| {0} |", s))

        Return report.ToString()
    End Function

    ''' <summary>
    ''' doplň teplotní průběh obou stran
    ''' </summary>
    Public Sub Kn2e1F()
        ' Dictionary.Add throws on an existing key, so the profile must be cleared first.
        x.TemperatureProfile.Clear()
        Dim steps As Integer = 10 'počet kalkulací
        ' Ten steps give 11 points per side: keys 0–10 run hot inlet to outlet, keys 11–21 run
        ' cold inlet to outlet.
        Dim hotStep As Double = (x.HotInlet - G) / steps
        Dim coldStep As Double = (x.ColdOutlet - W) / steps

        For index As Integer = 0 To steps
            x.TemperatureProfile.Add(index, x.HotInlet - index * hotStep)
            x.TemperatureProfile.Add(index + steps + 1, W + index * coldStep)
        Next


    End Sub

    ''' <summary>
    ''' vyhodnoť stupeň zanešení
    ''' </summary>
    Public Function r2D4Cd() As Double
        Dim efficiencyLoss As Double = (x.DesignEfficiency - x.Efficiency) / x.DesignEfficiency
        Dim resistanceRatio As Double = j / P
        Dim elapsed As TimeSpan = DateTime.Now - x.LastCleaning
        Dim ageRatio As Double = elapsed.TotalDays / 90
        ' Weights 0.4/0.4/0.2 with age scaled to 90 days; loss 0.1, ratio 0.5 and 45 days give
        ' 0.34. The score has no upper cap.
        Return efficiencyLoss * 0.4 + resistanceRatio * 0.4 + ageRatio * 0.2
    End Function

    ''' <summary>
    ''' Nová násada
    ''' </summary>
    Public Sub g1XRp2()
        ch.Clear()
        Pt28W()
        ci.Add(String.Format("[Pauza] Mod: Praskméno (Nt4): {0}", DateTime.Now))
    End Sub

    ''' <summary>
    ''' nastavení vnitřní hodnoty
    ''' </summary>
    ''' <param name="value">nová hodnota</param>
    Public Sub d6JCw8(ByVal value As Double)
        ' Value must lie in (0, x.ShellDiameter]; otherwise H is left unchanged.
        If value <= 0 Or value > x.ShellDiameter Then Aa1c4T(String.Format("Hodnota vnitřní teploty: {0}", value)) : Exit Sub 'hodnota musí být v povoleném rozsahu

        H = value
        Tj6m1C() 'kalkulace výstupu.

        ci.Add(String.Format("[End] Kontrola: {0}, Interval: {1}", H, DateTime.Now))

    End Sub

    '//////////////////////////////////////////////////////////////////////////
    '//////////////////////////////////////////////////////////////////////////

    Private Function Co16Nx() As Double
        ' Flow area is π/4 times (x.ShellDiameter² − x.TubeCount·x.TubeDiameter²), and H is used as the diameter for Reynolds and
        ' Nusselt.
        Dim velocity As Double = N / (IP * (Math.Pow(x.ShellDiameter, 2) - x.TubeCount * Math.Pow(x.TubeDiameter, 2)) * m / 4)
        Dim reynolds As Double = r5L8Xg(IP, velocity, H, Iv)
        Dim nusselt As Double = c8P4Fk(reynolds, x.ColdPrandtl)
        Return nusselt * Im / H
    End Function

    ''' <summary>
    ''' nastavení geometrie trubek
    ''' </summary>
    ''' <param name="tubeCount">počet trubek</param>
    ''' <param name="diameter">průměr trubky</param>
    ''' <param name="length">délka trubek</param>
    Public Sub To7i3A(ByVal tubeCount As Integer, ByVal diameter As Double, ByVal length As Double)
        ' Any non-positive value rejects the whole call and keeps the old geometry.
        If tubeCount <= 0 Or diameter <= 0 Or length <= 0 Then
            Aa1c4T("")
        Else
            x.TubeCount = tubeCount
            x.TubeDiameter = diameter
            x.TubeLength = length
            ' Area is n·π·d·l; 10 tubes of 0.02 m by 2 m give about 1.257 m2.
            L = x.TubeCount * m * x.TubeDiameter * x.TubeLength

            Tj6m1C() 'kalkulace výstupu.
            ci.Add(String.Format("", DateTime.Now))
        End If
    End Sub

End Class
