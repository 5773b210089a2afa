Imports System.Math

Partial Public Class Kt8q4A

#Region "\ Fields /"

    Private I As List(Of Qa70Pj)
    Private a As List(Of Qa70Pj)
    Private b As List(Of Qa70Pj)
    Private L As List(Of f5TNo2)

    Private d As Double
    Private x As Double
    Private cp As Integer
    Private c As Integer
    Private r As Dictionary(Of String, Integer)

    Private cq? As DateTime

    Private P As c5N3Fd.g9ZWr3.Kn0i3C.Ex30Ln

#End Region

#Region "\ Methods /"

    Public Function Mb50We() As Ji0j4S
        Dim alert As Ji0j4S = New Ji0j4S() With {
            .r = DateTime.Now.AddDays(7),
            .G = 1,
            .L = New List(Of String),
            .h = New Dictionary(Of String, Integer),
            .g = New List(Of String)
        }

        Dim ratesEstimate? As DateTime = Me.c2YQf6("rates")
        Dim mineEstimate? As DateTime = Me.b0S4Le()
        Dim carsEstimate? As DateTime = Me.n0WLx8()

        ' Categories without an estimate are dropped. If none remain, the default alert (level 1,
        ' one week from now) is returned unchanged.
        Dim estimates = New List(Of DateTime?) From {
            ratesEstimate, mineEstimate, carsEstimate
        }.Where(Function(e As DateTime?) e.HasValue).[Select](Function(e As DateTime?) e.Value)

        If Not estimates.Any() Then
            Return alert
        End If

        Dim earliest As DateTime = estimates.Min()
        Dim daysLeft As Double = (earliest - DateTime.Now).TotalDays

        ' Urgency tiers: under 3 days means a reminder in 12 hours at level 3; under 7 days, one
        ' day before the earliest estimate at level 2; otherwise three days before at level 1. For
        ' example, an estimate 10 days out gives a reminder in 7 days.
        If daysLeft < 3.0 Then

            ' Less than 3 days remain
            alert.r = DateTime.Now.AddHours(12)
            alert.G = 3

        ElseIf daysLeft < 7.0 Then

            ' Less than 7 days remain
            alert.r = earliest.AddDays(-1)
            alert.G = 2

        Else

            ' 7 days or more remain
            alert.r = earliest.AddDays(-3)
            alert.G = 1

        End If

        ' Only categories expected within cp days are listed, each with its matching command.
        If ratesEstimate.HasValue AndAlso (ratesEstimate.Value - DateTime.Now).TotalDays < Me.cp Then

            alert.L.Add(CStr(vbLf) & "Rates")
            alert.g.Add(String.Concat("/lr", CStr(vbLf)))

        End If

        If mineEstimate.HasValue AndAlso (mineEstimate.Value - DateTime.Now).TotalDays < Me.cp Then

            alert.L.Add(CStr(vbTab) & "Mine")
            alert.g.Add(String.Concat("/lm", CStr(vbTab)))

        End If

        If carsEstimate.HasValue AndAlso (carsEstimate.Value - DateTime.Now).TotalDays < Me.cp Then

            alert.L.Add(CStr(vbFormFeed) + "Cars")
            alert.g.Add(String.Concat("/lp", CStr(vbFormFeed)))

        End If

        ' The level is held between 1 and P.n. For example, level 3 with P.n = 2 stores 2.
        alert.h(CStr(vbTab) & CStr(vbCr)) = Math.Min(Math.Max(alert.G, 1), Me.P.n)

        Return alert

    End Function

    Private Function b0S4Le() As DateTime?

        ' Fewer than c samples give no estimate.
        If Not Me.I.Count >= Me.c Then

            Return Nothing

        End If

        Dim ordered = From sample In Me.I
                      Order By sample.G Descending
                      Select sample

        Dim trend As f4THg3 = Cm02Da(ordered.ToList())

        ' A missing, flat or falling trend never reaches the threshold, so there is no estimate
        ' and no division by zero.
        If trend Is Nothing OrElse trend.r <= 0 Then

            Return Nothing

        End If

        Dim lastValue As Double = ordered.Last().G
        ' Hours until the threshold at the trend's rate. For example, threshold 100, last value 80
        ' and rate 4 give 5 hours.
        Dim hoursLeft As Double = (Me.d - lastValue) / trend.r

        Return DateTime.Now.AddHours(hoursLeft)

    End Function

    Private Function n0WLx8() As DateTime?

        If Not Me.b.Count >= Me.c Then

            Return Nothing

        End If

        Dim ordered = From sample In Me.b
                      Order By sample.G Descending
                      Select sample

        Dim trend As f4THg3 = Cm02Da(ordered.ToList())

        If trend Is Nothing OrElse trend.r <= 0 Then

            Return Nothing

        End If

        Dim lastValue As Double = ordered.Last().G
        Dim hoursLeft As Double = (Me.x - lastValue) / trend.r

        Return DateTime.Now.AddHours(hoursLeft)

    End Function

    Public Function Rx4o8Y(
        ByVal e As String
    ) As Boolean

        Dim lastQuery As DateTime? = Nothing
        Dim configured As Boolean = False
        Dim key As String = e.ToLower()

        Select Case key

            Case "rates"

                lastQuery = Me.P.f
                configured = Me.t6H2Gf()

            Case "mine"

                lastQuery = Me.P.M
                configured = Me.e2W4An()

            Case "cars"

                lastQuery = Me.cq
                configured = Me.By61Mj()

            Case Else
                ' Unknown names are never due.
                Return False

        End Select

        ' Not Configured
        If Not configured Then

            Return False

        End If

        ' Query Time is Not Set Yet
        If Not lastQuery.HasValue Then

            ' A category never queried is due at once.
            Return True

        End If

        ' Get Differences
        Dim elapsed As TimeSpan = DateTime.Now - lastQuery.Value

        ' Time Elapsed
        Return elapsed.TotalHours >= Me.P.G

    End Function

    Public Function m1F8Qb(
        ByVal e As String
    ) As String

        If Not Me.Rx4o8Y(e) Then

            Return String.Empty

        End If

        Dim lastValue As Double = 0.0
        Dim threshold As Double = 0.0
        Dim label As String = String.Empty
        Dim key As String = e.ToLower()

        If key = "rates" Then

            lastValue = Me.a.Last().G
            threshold = Me.P.h
            label = "Rate"
            ' Stamping the query time restarts the P.G-hour wait in Rx4o8Y, so each category is
            ' reported at most once per interval.
            Me.P.f = New DateTime?(DateTime.Now)

        ElseIf key = "mine" Then

            lastValue = Me.I.Last().G
            threshold = Me.d
            label = "Mine"
            Me.P.M = New DateTime?(DateTime.Now)

        ElseIf key = "cars" Then

            lastValue = Me.b.Last().G
            threshold = Me.x
            label = "Cars"
            Me.cq = New DateTime?(DateTime.Now)

        Else
            Return String.Empty

        End If

        Return String.Format(
            "{0}:{1}:{2}:{3}:{4}",
            e,
            lastValue,
            threshold,
            label,
            DateTime.Now.ToString("HH:mm:ss")
        )

    End Function

    Public Function k7Z0Ls() As List(Of String)

        Dim lines As New List(Of String)

        ' Lines follow the order rates, mine, cars, and categories that are not due are skipped.
        For Each category In New String() {"rates", "mine", "cars"}

            Dim line As String = Me.m1F8Qb(CStr(category))

            If Not String.IsNullOrEmpty(line) Then

                lines.Add(line)

            End If

        Next category

        Return lines

    End Function

    Public Sub k5SKf8(
        ByVal e As f5TNo2
    )

        If e Is Nothing Then
            Throw New ArgumentNullException("alert")
        ElseIf e.r > DateTime.Now Then
            Throw New ArgumentException("Scheduled Time Must be a Future Date")
        End If

        Me.L.Add(e)

    End Sub

    Public Function Ys60Hx(
        ByVal e As Ji0j4S
    ) As Boolean

        ' An alert with no limits passes.
        If e.h Is Nothing OrElse Not e.h.Any() Then
            Return True
        End If

        For Each entry In e.h

            Dim entryKey As String = entry.Key.ToLower()

            ' minalrt must not exceed P.n. Category entries need a recorded limit in r at least as
            ' large as the requested value.
            If entryKey = "minalrt" Then

                If Not entry.Value <= Me.P.n Then

                    Return False

                End If

            ElseIf entryKey = "rates" OrElse entryKey = "mine" OrElse
                entryKey = "cars" Then

                If Not Me.r.ContainsKey(entry.Key) OrElse Me.r(entry.Key) < entry.Value Then

                    Return False

                End If

            End If

        Next entry
        Return True

    End Function

#End Region

End Class
