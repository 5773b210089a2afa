Imports System.IO
Imports System.Reflection

Public Class SensorReaderTests

    Private Shared Function CaptureConsole(action As Action) As String
        Dim original As TextWriter = Console.Out
        Dim writer As New StringWriter()
        Console.SetOut(writer)
        Try
            action()
        Finally
            Console.SetOut(original)
        End Try
        Return writer.ToString()
    End Function

    <Fact>
    Public Sub File_averages_take_each_column_and_count_a_missing_one_as_zero()
        Dim path As String = IO.Path.GetTempFileName()
        File.WriteAllLines(path, {"2026-12-01: 2, 40, 20", "2026-12-02: 4, 60, 30", "2026-12-03: 6, 80"})
        Dim averages As Dictionary(Of String, Double) = New SensorReader().duqushuju(path)
        Assert.Equal(4, averages("ZHENGFALIANG"), 9)
        Assert.Equal(60, averages("ZHIBAOFUGAILV"), 9)
        Assert.Equal(50 / 3, averages("TIANQITEMPTURATURE"), 9)
        ' A clock time's own colons stay in the timestamp; the values follow the last one.
        File.WriteAllLines(path, {"2026-12-01 08:30:15: 2, 40, 20", "2026-12-01 09:45: 4, 60, 30"})
        averages = New SensorReader().duqushuju(path)
        Assert.Equal(3, averages("ZHENGFALIANG"), 9)
        Assert.Equal(50, averages("ZHIBAOFUGAILV"), 9)
        Assert.Equal(25, averages("TIANQITEMPTURATURE"), 9)
    End Sub

    <Fact>
    Public Sub Log_appends_a_timestamped_line()
        Dim name As String = Guid.NewGuid().ToString()
        Dim log As New FileInfo("log.txt")
        Dim before As Long = If(log.Exists, log.Length, 0)
        Call New SensorReader().AppendLog(name)
        Dim deadline As Date = Date.Now.AddSeconds(10)
        ' Only the length is polled: a read that holds the file open makes the append fail.
        Do Until log.Exists AndAlso log.Length > before OrElse Date.Now > deadline
            Threading.Thread.Sleep(50)
            log.Refresh()
        Loop
        Assert.EndsWith(" " & name, File.ReadAllLines("log.txt").Last())
    End Sub

    <Fact>
    Public Sub Smoothing_fits_a_quadratic_in_each_window()
        Dim lines As String() = CaptureConsole(Sub() Call New SensorReader().wavemoving()).Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(10, lines.Length)
        ' A degree-2 fit through the three points 1.0, 1.2, 1.1 passes through them.
        Assert.Equal("1.000", lines(0).Trim())
        Assert.Equal("1.800", lines(9).Trim())
    End Sub

    <Fact>
    Public Sub Storm_check_scores_training_rows_low_and_far_samples_high()
        Dim sensor As New SensorReader()
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        GetType(SensorReader).GetMethod("buqifeigao", flags).Invoke(sensor, Nothing)
        ' A received line stores evaporation and cover, then fails on the soil weights that no line
        ' carries.
        Dim failure = Assert.Throws(Of TargetInvocationException)(Sub() GetType(SensorReader).GetMethod("zhuangyuan", flags).Invoke(sensor, {"1.2,40,30"}))
        Assert.IsType(Of KeyNotFoundException)(failure.InnerException)
        ' Rows on a line like CheckSevereConvection's five: the forest scores a row among them
        ' below the 0.5 cut-off and a sample far away above it. Eight rows keep both scores clear
        ' of chance.
        Dim rows As List(Of Double()) = Enumerable.Range(0, 8).Select(Function(row) New Double() {1 + row / 10, 2 + row / 10}).ToList()
        Dim forest As New SensorReader.IsolationForest()
        forest.Fit(rows)
        Assert.InRange(forest.Score(rows(3)), 0, 0.5)
        Assert.InRange(forest.Score({40, 30}), 0.5, 1)
    End Sub

End Class
