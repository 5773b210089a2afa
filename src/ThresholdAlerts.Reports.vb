' Keeps per-event counters in limitsByName and turns alerts and readings into text. ApplyCommand
' adds an alert's purchase, sold and returned values to those counters. RevertCommand subtracts
' the same values after an IsWithinLimits check, so reverting an applied entry that passes the
' check restores the counters. FormatReport and FormatFramedReport render one alert with the same
' body layout, and FormatReadings lists the three reading collections. AddRandomReadings and
' AddRandomAlerts fill the object with generated data through AddRateReading, AddMineReading,
' AddCarsReading and AddAlert.
Partial Public Class ThresholdAlerts

    Sub RevertCommand(ByVal entry As Alert)
        ' Validity is checked before any counter changes, so an invalid entry throws and leaves
        ' limitsByName untouched.
        If Not IsWithinLimits(entry) Then Throw New InvalidOperationException("Can't revert invalid command!")

        ' Each matching pair lowers its counter by its value: a "sold" counter at 10 with a pair
        ' ("sold", 3) ends at 7.
        For Each pair In entry.Limits
            ' Keys are matched case-insensitively, but limitsByName is indexed by the key as
            ' written, so limitsByName must already hold that exact key. Other event keys are
            ' ignored.
            Select Case pair.Key.ToLower
                Case "purchase", "sold", "returned"
                    limitsByName(pair.Key) -= pair.Value
            End Select
        Next pair
    End Sub

    ''' <summary>
    ''' This mirrors RevertCommand but does no validity check, so any entry is applied.
    ''' </summary>
    Sub ApplyCommand(ByVal entry As Alert)
        For Each pair In entry.Limits
            Select Case pair.Key.ToLower
                Case "purchase", "sold", "returned"
                    ' The same key rule as in RevertCommand applies: a key written "Purchase"
                    ' updates limitsByName("Purchase"), not limitsByName("purchase").
                    limitsByName(pair.Key) += pair.Value
            End Select
        Next pair
    End Sub

    ''' <summary>
    ''' Lists rateReadings, then mineReadings, then carsReadings. Only the sales section has a
    ''' header. Each line ends with vbLf plus a line break, which leaves a blank line between
    ''' entries.
    ''' </summary>
    Function FormatReadings() As String
        Dim builder As New Text.StringBuilder
        builder.AppendLine("-- SALES --")
        For Each item In rateReadings
            ' The dd-MM-yyyy format drops the time of day, so the hourly readings from
            ' AddRandomReadings that fall on one day all show the same date.
            builder.AppendFormat("{0:dd-MM-yyyy} - {1} x {2}" & vbLf, item.Time, item.Value, item.Label)
            builder.AppendLine()
        Next item
        For Each item In mineReadings
            builder.AppendFormat("{0:dd-MM-yyyy} -> bought {1} x {2}" & vbLf, item.Time, item.Value, item.Label)
            builder.AppendLine()
        Next item
        For Each item In carsReadings
            builder.AppendFormat("{0:dd-MM-yyyy} -> sold {1} x {2}" & vbLf, item.Time, item.Value, item.Label)
            builder.AppendLine()
        Next item
        Return builder.ToString
    End Function

    ''' <summary>
    ''' Same body as FormatReport, framed by banner lines and with a column header over the events
    ''' table.
    ''' </summary>
    Function FormatFramedReport(ByVal entry As Alert) As String
        Dim builder As New Text.StringBuilder

        builder.AppendLine("-------------------------")
        builder.AppendLine("-- REPORT --")
        builder.AppendFormat("{0:dd-MM-yyyy}" & vbLf, entry.Time)
        builder.AppendLine()
        builder.AppendFormat("Cover: {0}" & vbLf, entry.Level)

        builder.AppendLine()
        builder.AppendLine("-- chapters --")
        For Each chapter In entry.Messages
            builder.AppendFormat("* {0}" & vbLf, chapter)
            builder.AppendLine()
        Next chapter
        builder.AppendLine("-- events --")
        builder.AppendLine("        event      |  value  ")
        For Each pair In entry.Limits
            ' Keys are left-aligned and padded to 20 characters and values to 5, matching the
            ' column header above. A longer key is not cut off, so it pushes the bar to the right.
            builder.AppendFormat("{0,-20}|{1,-5}" & vbLf, pair.Key, pair.Value)
            builder.AppendLine()
        Next pair
        builder.AppendLine("----------------------------")
        builder.AppendLine("=====  R E P O R T  =====")

        Return builder.ToString
    End Function
    ''' <summary>
    ''' The loop runs index from 0 through count inclusive, so count = 3 adds 4 readings to each
    ''' list, stepping back one hour at a time from now.
    ''' </summary>
    Sub AddRandomReadings(ByVal count As Integer, Optional ByVal spikeChance As Double = 0.1)
        Dim generator As New Random
        Dim start As Date = Date.Now
        Dim index As Integer = 0

        While index <= count
            Dim moment As Date = start.AddHours(-index)

            ' The base value is in [3, 7), and a spike adds up to 10 more, so the value stays
            ' below 17.
            Dim first As Double = 3.0 + generator.NextDouble() * 4.0
            If generator.NextDouble() < spikeChance Then
                first += 10.0 * generator.NextDouble()
            End If

            Me.AddRateReading(moment, first)

            ' The base value is in [50, 80), and a spike adds up to 20, keeping it below 100.
            Dim second As Double = 50.0 + generator.NextDouble() * 30.0
            If generator.NextDouble() < spikeChance Then
                second += 20.0 * generator.NextDouble()
            End If

            Me.AddMineReading(moment, second)

            ' The base value is in [700, 900), and a spike adds up to 100, keeping it below 1000.
            Dim third As Double = 700.0 + generator.NextDouble() * 200.0
            If generator.NextDouble() < spikeChance Then
                third += 100.0 * generator.NextDouble()
            End If

            Me.AddCarsReading(moment, third)

            index += 1
        End While
    End Sub
    ''' <summary>
    ''' Unlike AddRandomReadings, the loop starts at 1, so exactly count alerts are added, and a
    ''' count of zero or less adds none.
    ''' </summary>
    Public Sub AddRandomAlerts(ByVal count As Integer)
        Dim generator As New Random
        Dim start As Date = Date.Now

        Dim index As Integer = 1
        While index <= count
            ' Next(1, 365) yields 1 to 364, so each alert falls between 1 and 364 days before now,
            ' never today.
            Dim day As Date = start.AddDays(-generator.Next(1, 365))
            ' Every alert gets the two fixed chapters. Two independent draws may add a third
            ' chapter (50% chance) and a fourth (30% chance).
            Dim chapters As New List(Of String) From {"Int the World of Photography", "One of the most proven experiences"}
            If generator.NextDouble() < 0.5 Then
                chapters.Add("said NASA to me")
            End If
            If generator.NextDouble() < 0.3 Then
                chapters.Add("when i received my award")
            End If

            Dim item As New ScheduledAlert With {
            .Time = day,
            .Chapters = chapters,
            .L = "Ge89Bg.Hs01Ax.We2g0.p0TGg`1",
            .h = 500 + generator.Next(1000)
            }

            Me.AddAlert(item)
            index += 1
        End While
    End Sub
    Public Function IsWithinLastFiveYears(ByVal moment As Date) As Boolean

        ' Future moments are rejected, even though they would pass the lower-bound test below.
        If moment > Date.Now Then Return False

        ' The bound is inclusive, so a moment exactly five years back still counts.
        Return moment >= Date.Now.AddYears(-5)

    End Function
    ''' <summary>
    ''' Writes the alert's Time, its Level labelled as "Cover", each of its Messages as a bullet,
    ''' then its Limits as padded key|value rows.
    ''' </summary>
    Function FormatReport(ByVal entry As Alert) As String
        Dim builder As New Text.StringBuilder
        builder.AppendFormat("{0:dd-MM-yyyy}" & vbLf, entry.Time)
        builder.AppendLine()
        builder.AppendFormat("Cover: {0}" & vbLf, entry.Level)
        builder.AppendLine()
        builder.AppendLine("-- chapters --")
        For Each chapter In entry.Messages
            builder.AppendFormat("* {0}" & vbLf, chapter)
            builder.AppendLine()
        Next chapter
        builder.AppendLine("-- events --")
        For Each pair In entry.Limits
            builder.AppendFormat("{0,-20}|{1,-5}" & vbLf, pair.Key, pair.Value)
            builder.AppendLine()
        Next pair

        Return builder.ToString
    End Function
End Class
