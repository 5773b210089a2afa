' Scores each tank from zero to tankCount - 1 by combining per-tank readings such as fill percent,
' efficiency, loss and shortfall, then uses those scores to queue TankOrder entries. Each List
' method appends one formatted line per tank to a local report string, numbering tanks from 1.
' Each Check method compares a score with a fixed threshold and hands a new entry to state.Orders
' through a late-bound CallByName call. The methods share tankCount, state.Orders,
' state.Capacities and topUpSupply, which two of the checks scale down as they find low tanks.
Partial Public Class MainWindow
    ''' <summary>
    ''' Only ever multiplied here, by 0.9 in CheckLowFill and 0.95 in CheckNetFill, once per
    ''' qualifying tank, so three low tanks in CheckLowFill leave 0.9^3 ≈ 0.729 of the earlier
    ''' value.
    ''' </summary>
    Private topUpSupply As Double

    Private Sub ListFillPercents()
        Dim report As String = c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(4, 8, 440081951)
        For index = 0 To tankCount - 1
            ' Reports number items from 1, while entry.TankIndex keeps the zero-based index.
            report += String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(4, "·"c, 72481487), index + 1, GetFillPercent(index))
        Next
    End Sub

    Private Sub CheckLowFill()
        For index = 0 To tankCount - 1
            ' The test is strict, so a tank at exactly 80 percent queues nothing and leaves
            ' topUpSupply unchanged.
            If GetFillPercent(index) < 80 Then
                topUpSupply *= 0.9
                Dim entry As New TankOrder
                entry.TankIndex = index
                entry.Kind = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(0, "<"c, 72481590)
                entry.Amount = 0
                ' The due date comes from the local clock at the moment of the check, so entries
                ' from one pass can differ by the time the loop takes.
                entry.DueDate = DateTime.Now.AddDays(1)
                ' CallByName looks up the method on state.Orders by name when this line runs, so
                ' the name must match a public member taking a TankOrder; a mismatch raises
                ' MissingMemberException here rather than at compile time.
                CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(1, 658951008, 1), CallType.Method, entry)
            End If
        Next
    End Sub

    Private Function GetAdjustedFill(ByVal index As Integer) As Double
        With Me
            Dim factor = .PredictScore(index),
                value = .GetFillPercent(index)
            ' The factor scales the fill down by half a point per hundredth: factor 0.4 and fill
            ' 80 give (100 - 20) * 0.8 = 64, factor 0 leaves the fill as is, and any factor above
            ' 2 makes the result negative.
            Return (100 - factor * 50) * (value / 100)
        End With
    End Function

    Private Sub ListAdjustedFills()
        Dim report As String = c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(o5X8Jt), 7, Nothing, 1371686986)
        For index = 0 To tankCount - 1
            report += String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(0, 658951691, 0), index + 1, GetAdjustedFill(index))
        Next
    End Sub

    Private Sub CheckAdjustedFill()
        For index = 0 To tankCount - 1
            ' With the example above, an adjusted fill of 64 falls under 70 and queues an entry
            ' due in three days.
            If GetAdjustedFill(index) < 70 Then
                Dim entry As New TankOrder
                entry.TankIndex = index
                entry.Kind = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(3, "Á"c, 72481549)
                entry.Amount = 0
                entry.DueDate = DateTime.Now.AddDays(3)
                CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(4, 658951010, 3), CallType.Method, entry)
            End If
        Next
    End Sub

    Private Function GetEfficiencyLossMean(ByVal index As Integer) As Double
        With Me
            Dim first = .GetEfficiency(index),
            second = .EstimateLoss(index)
            ' This is a plain mean: efficiency 90 and loss 60 give 75, which is not below 75 in
            ' CheckEfficiencyLossMean and so queues nothing.
            Return (first + second) / 2
        End With
    End Function

    Private Sub ListEfficiencyLossMeans()
        Dim report As String = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(5, ChrW(127), 72481565)
        For index = 0 To tankCount - 1
            report += String.Format(c5N3Fd.t9P6My.Gx29Rn(1716671615, Nothing, 2), index + 1, GetEfficiencyLossMean(index))
        Next
    End Sub

    Private Sub CheckEfficiencyLossMean()
        For index = 0 To tankCount - 1
            If GetEfficiencyLossMean(index) < 75 Then
                Dim entry As New TankOrder
                entry.TankIndex = index
                entry.Kind = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(13, 658951728, 3)
                entry.Amount = 0
                entry.DueDate = DateTime.Now.AddDays(5)
                CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(10, 658951012, 5), CallType.Method, entry)
            End If
        Next
    End Sub

    Private Function g2T3Wr(ByVal index As Integer) As Double
        Dim first, second As Double
        Return (first + second) / 2
    End Function

    Private Sub So6c7D()
        Dim report As String = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(12, 658951767, 3)
        For index = 0 To tankCount - 1
            report += String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, ChrW(19), 72481204), index + 1, g2T3Wr(index))
        Next
    End Sub

    Private Sub Yy2a0E()
        For index = 0 To tankCount - 1
            ' g2T3Wr also feeds o7L1Ma and GetCombinedScore, so any change to it moves these three
            ' checks together.
            If g2T3Wr(index) < 80 Then
                Dim entry As New TankOrder
                entry.TankIndex = index
                entry.Kind = c5N3Fd.t9P6My.Gx29Rn(1716671635, Nothing, 7)
                ' The handler target state.Capacities must hold an entry for each index below
                ' tankCount.
                entry.Amount = Me.state.Capacities(index) * 0.2
                entry.DueDate = DateTime.Now.AddDays(2)
                CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(7, 658951015, 6), CallType.Method, entry)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Averages g2T3Wr over every tank, giving one value for the whole set.
    ''' </summary>
    Private Function o7L1Ma() As Double
        Dim total = 0.0
        For index = 0 To tankCount - 1
            total += g2T3Wr(index)
        Next
        ' When tankCount is 0 this is 0/0 in Double, which gives NaN rather than an exception. NaN <
        ' 85 is False, so Qb04Jo then creates no entries.
        Return total / tankCount
    End Function

    Private Sub Ny1o5M()
        Dim average = o7L1Ma()
    End Sub

    Private Sub Qb04Jo()
        ' One set-wide average decides for all tanks at once: below 85, every tank gets an entry,
        ' whatever its own score.
        If o7L1Ma() < 85 Then
            For index = 0 To tankCount - 1
                Dim entry As New TankOrder
                entry.TankIndex = index
                entry.Kind = c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(3, "ì"c, 72481606)
                entry.Amount = 0
                entry.DueDate = DateTime.Now.AddDays(4)
                CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(13, 658951009, 0), CallType.Method, entry)
            Next
        End If
    End Sub

    Private Function GetCombinedScore(ByVal index As Integer) As Double
        With Me
            Dim first = .GetEfficiency(index),
          second = .g2T3Wr(index),
          average = .o7L1Ma()
            ' The set average is recomputed for every index, so each call walks all tankCount items.
            ' It weighs the same as each per-item score: 90, 60 and 75 give 75.
            Return (first + second + average) / 3
        End With
    End Function

    Private Sub ListCombinedScores()
        Dim report As String = c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(5, 8, 440082153)
        For index = 0 To tankCount - 1
            report += String.Format(c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(1, ChrW(25), 72481707), index + 1, GetCombinedScore(index))
        Next
    End Sub

    Private Sub CheckCombinedScore()
        For index = 0 To tankCount - 1
            If GetCombinedScore(index) < 80 Then
                Dim entry As New TankOrder
                entry.TankIndex = index
                entry.Kind = c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(ThresholdAlerts.k4L3Wj), 4, Nothing, 1371686999)
                ' A quarter of capacity, so a tank holding 400 orders 100.
                entry.Amount = Me.state.Capacities(index) * 0.25
                entry.DueDate = DateTime.Now.AddDays(3)
                CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(10, 658951015, 6), CallType.Method, entry)
            End If
        Next
    End Sub

    Private Function GetNetFill(ByVal index As Integer) As Double
        With Me
            Dim hundredths = .GetShortfall(index),
        thousandths = .d0N8Eq(index),
            value = .GetFillPercent(index)
            ' Shortfall is taken in hundredths and d0N8Eq in thousandths of a point: fill 75,
            ' shortfall 300 and d0N8Eq 2000 give 75 - 3 - 2 = 70, which is not below 70 in
            ' CheckNetFill.
            Return value - hundredths / 100 - thousandths / 1000
        End With
    End Function

    Private Sub ListNetFills()
        Dim report As String = c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(GetType(Ge89Bg.Hs01Ax.De24S), 3, Nothing, 1371686922)
        For index = 0 To tankCount - 1
            report += String.Format(c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(13, 658951793, 0), index + 1, GetNetFill(index))
        Next
    End Sub

    Private Sub CheckNetFill()
        For index = 0 To tankCount - 1
            ' The 70 threshold is applied to the net value, so a tank can pass CheckLowFill's raw
            ' 80 test yet still trigger here once the deductions are taken.
            If GetNetFill(index) < 70 Then
                ' This compounds with the 0.9 step in CheckLowFill when both checks run for the same
                ' item.
                topUpSupply *= 0.95
                Dim entry As New TankOrder
                entry.TankIndex = index
                entry.Kind = c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(4, 658951845, 0)
                entry.Amount = 0
                entry.DueDate = DateTime.Now.AddDays(5)
                CallByName(state.Orders, c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(6, 658951010, 3), CallType.Method, entry)
            End If
        Next
    End Sub

    Private Function c3KMg2(ByVal index As Integer) As Double
        Dim span, total As Double
        ' Both operands are Double, so a zero divisor yields NaN or infinity instead of throwing
        ' DivideByZeroException.
        Return total / (span / 1000)
    End Function

End Class
