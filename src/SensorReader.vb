' Reads comma-separated sensor lines from a serial port into a shared model and derives values
' that callers read through the getters. StartReading opens the port on a background worker and
' passes each received line to zhuangyuan, which stores the raw fields before computing the
' derived ones. The class also averages timestamped data files and smooths a sample series with
' sliding-window polynomial fits. It also scores the current reading with a nested isolation
' forest, where a score above 0.5 is reported as severe convection.
Imports System.IO
Imports System.ComponentModel
Imports System.IO.Ports

Public Class SensorReader
    Dim temperature As Double
    Dim soilWaterContent As Double
    Dim f As Double
    Dim timer As Threading.Timer

    ''' <summary>
    ''' Holds the Port and the Values dictionary; buqifeigao replaces Values, so entries from an
    ''' earlier run don't carry over.
    ''' </summary>
    Dim model As New c5N3Fd.g9ZWr3.Kn0i3C.SensorState

    ''' <summary>
    ''' Runs before the port opens, so no received line can be stored in a dictionary that is about
    ''' to be replaced.
    ''' </summary>
    Private Sub buqifeigao()
        model.Values = New Dictionary(Of String, Double)()
        temperature = 0.0
        soilWaterContent = 0.0
        f = 0.0
    End Sub

    Private Sub dakaichuankou()
        ' Uses COM3 at 9600 baud, 8 data bits, no parity and one stop bit; Open throws if the port
        ' is absent or busy, which ends the work before any handler is attached.
        model.Port = New System.IO.Ports.SerialPort("COM3", 9600, Parity.None, 8, StopBits.One)
        model.Port.Open()
    End Sub

    Private Sub zhuangyuan(items As String)
        Dim datas = items.Split(","c)

        model.Values("蒸发量") = Convert.ToDouble(datas(0))
        model.Values("植被覆盖率") = Convert.ToDouble(datas(1))
        temperature = Convert.ToDouble(datas(2))
        ' The fields must be stored first because the derived values read temperature and the
        ' cover just written.
        zhibaofugai()
        jisuantiaoji()
    End Sub

    Private Sub zhibaofugai()
        ' Water weight as a percentage of total weight; for example, 20 water and 80 soil give 20
        ' / 100 * 100 = 20.
        soilWaterContent = (model.Values("土壤含水重") / (model.Values("土壤重") + model.Values("土壤含水重"))) * 100
    End Sub

    Private Sub jisuantiaoji()
        ' Temperature scaled by cover taken as a percentage. For example, temperature = 30 and
        ' cover = 40 give 30 * 0.4 = 12.
        f = temperature * (model.Values("植被覆盖率") / 100)
    End Sub

    Public Function GetTemperature() As Double
        Return temperature
    End Function

    Public Function GetSoilWaterContent() As Double
        Return soilWaterContent
    End Function

    Public Function getf() As Double
        Return f
    End Function

    ''' <summary>
    ''' The Nothing checks let an instance that never started reading be finalized without error.
    ''' </summary>
    Protected Overrides Sub Finalize()
        If model.Port IsNot Nothing Then
            If model.Port.IsOpen = True Then
                model.Port.Close()
            End If
        End If

        If timer IsNot Nothing Then
            timer.Dispose()
        End If

        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' Each call appends one line, stamped with the current time, to log.txt in the working
    ''' directory. The caller resumes before the write completes.
    ''' </summary>
    Public Async Sub AppendLog(text As String)
        Await Task.Run(
            Sub()
                Using writer As New StreamWriter("log.txt", True)
                    writer.WriteLine(String.Format("{0} {1}", DateTime.Now, text))
                End Using
            End Sub)
    End Sub

    ''' <summary>
    ''' Each line is split at its last colon, so "12:30:1.5,2.0,3.1" gives the time "12:30" and the
    ''' values 1.5, 2.0, 3.1. Because records is a lazy query, each Average parses every line again.
    ''' An empty file makes Average throw InvalidOperationException, and unparsable text throws
    ''' FormatException.
    ''' </summary>
    Public Function duqushuju(filename As String) As Dictionary(Of String, Double)
        Dim result = New Dictionary(Of String, Double)

        '' 读取文件中所有的行，每行都是一条数据，每行的数据用，隔开
        Dim datas = File.ReadAllLines(filename)
        ' 以key-value（key为时间，value是采样的数据 ）方式进行操作
        Dim records = From line In datas
                      Let parts = {line.Remove(line.LastIndexOf(":"c)), line.Substring(line.LastIndexOf(":"c) + 1)}
                      Let time = DateTime.Parse(parts(0).Trim())
                      Let values = parts(1).Split(","c).Select(Function(data) Convert.ToDouble(data.Trim()))
                      Select time, values

        '' 蒸发量
        result("ZHENGFALIANG") =
            records.Average(
                Function(x)
                    ' ElementAtOrDefault yields 0 for a missing column, so a row such as
                    ' "12:30:1.5" adds 0 to the second and third averages.
                    Return x.values.ElementAtOrDefault(0)
                End Function
            )

        ' 植被覆盖率
        result("ZHIBAOFUGAILV") =
            records.Average(
                Function(x)
                    Return x.values.ElementAtOrDefault(1)
                End Function
            )

        '' 天气气温
        result("TIANQITEMPTURATURE") =
            records.Average(
                Function(x)
                    Return x.values.ElementAtOrDefault(2)
                End Function
            )

        Return result
    End Function

    Public Sub StartReading()
        Dim worker As New System.ComponentModel.BackgroundWorker()
        worker.WorkerReportsProgress = True
        ' The work sets up the model, opens the port and hands each received line to zhuangyuan.
        AddHandler worker.DoWork, Sub()
                                      buqifeigao()
                                      dakaichuankou()
                                      ' The handler can only be attached after dakaichuankou,
                                      ' because Port is Nothing until then. DataReceived is raised
                                      ' on a SerialPort thread, and ReadLine blocks until a
                                      ' newline arrives. DoWork returns straight after
                                      ' subscribing, and reading then continues through this
                                      ' event.
                                      AddHandler model.Port.DataReceived, Sub() zhuangyuan(model.Port.ReadLine())
                                  End Sub
        worker.RunWorkerAsync()
    End Sub

    Public Sub chuliyichang()
        ' 假设我们想要的输入memory为10，feature的length为50，learning_rate为0.1
        Dim memory As Int32 = 10
        Dim length As Int32 = 50
        Dim rate As Double = 0.1

        ' Builds a list of ten empty dictionaries from memory = 10.
        Dim x As Object = jiayuan(memory)
        Dim justforlook As New Object()
    End Sub

    ''' <summary>
    ''' Each iteration adds a separate empty dictionary; a length of 0 or less returns an empty
    ''' list.
    ''' </summary>
    Private Function jiayuan(length As Int32) As List(Of Dictionary(Of String, Double))
        Dim result As New List(Of Dictionary(Of String, Double))()

        For range As Int32 = 1 To length
            Dim item = New Dictionary(Of String, Double)
            result.Add(item)
        Next

        Return result
    End Function

    '' 强对流天气，高的会出现冰雹或者龙卷风
    Public Sub CheckSevereConvection()
        ' A new forest is trained on the five fixed rows on each call, so results vary between
        ' calls with the random splits.
        Dim forest = New IsolationForest()
        forest.Fit(getData())
        Dim score = forest.Score(caiyang())
        Dim isSevere = score > 0.5

        If isSevere Then
            Console.WriteLine("我们认为此时必定出现了强对流天气")
        Else
            Console.WriteLine("")
        End If
    End Sub

    ''' <summary>
    ''' Five rows whose second column is always the first plus 1.
    ''' </summary>
    Private Function getData() As List(Of Double())
        Dim data = New List(Of Double())
        data.Add(New Double() {1.0, 2.0})
        data.Add(New Double() {1.1, 2.1})
        data.Add(New Double() {1.2, 2.2})
        data.Add(New Double() {1.3, 2.3})
        data.Add(New Double() {1.4, 2.4})

        Return data
    End Function

    '' 传感器采集到数据
    Private Function caiyang() As Double()
        ' The values must keep the same order as the two columns in the training rows.
        ' soilWaterContent is computed by zhibaofugai.
        Return {soilWaterContent, model.Values("蒸发量")}
    End Function

    ''' <summary>
    ''' Nine fixed two-column rows in the same shape that getData returns.
    ''' </summary>
    Private Function dakaizhuangZHUN() As List(Of Double())
        Dim result = New List(Of Double())
        result.Add(New Double() {1.0, 2.0})
        result.Add(New Double() {1.5, 1.8})
        result.Add(New Double() {5.0, 8.0})
        result.Add(New Double() {8.0, 8.0})
        result.Add(New Double() {1.0, 0.6})
        result.Add(New Double() {9.0, 11.0})
        result.Add(New Double() {8.0, 2.0})
        result.Add(New Double() {10.0, 2.0})
        result.Add(New Double() {9.0, 3.0})

        Return result
    End Function

    Public Sub wavemoving()
        Dim data As List(Of Double) = GetSampleSeries()
        ' A window of 5 (two points on each side) fitted with a degree-2 polynomial.
        Dim newData As List(Of Double) = jihuajiangsheng(data, 5, 2)
        For Each item As Double In newData
            Console.WriteLine(String.Format("{0:0.000} ", item))
        Next
    End Sub

    Private Function GetSampleSeries() As List(Of Double)
        Dim datas = New List(Of Double)() From {
           1.0, 1.2, 1.1, 1.5, 1.3, 1.4, 1.6, 1.5, 1.7, 1.8
       }

        Return datas
    End Function

    ''' <summary>
    ''' Near the ends the window is clipped: at i = 0 it covers indices 0..2. A degree-2 fit through
    ''' those three points passes through each of them exactly, so the output there equals the
    ''' input, 1.000. Each window needs at least p + 1 points.
    ''' </summary>
    Private Function jihuajiangsheng(source As List(Of Double), filter As Int32, p As Int32) As List(Of Double)
        Dim halfWnd As Int32 = filter \ 2
        Dim result = New List(Of Double)()

        For i As Int32 = 0 To source.Count - 1
            Dim left = Math.Max(0, i - halfWnd), right = Math.Min(source.Count - 1, i + halfWnd)
            Dim subList = source.GetRange(left, right - left + 1)
            ' Least-squares polynomial of degree p through the window, evaluated at i below.
            Dim weight = MathNet.Numerics.Fit.Polynomial(Enumerable.Range(left, subList.Count).Select(Function(x) CDbl(x)).ToArray(), subList.ToArray(), p)
            Dim sum As Double = 0.0

            For j = 0 To weight.Count - 1
                ' The coefficients come lowest degree first, so weight(j) multiplies i^j. The fit
                ' used absolute indices as x, so the polynomial is evaluated at i itself.
                sum += weight(j) * Math.Pow(i, j)
            Next

            result.Add(sum)
        Next

        Return result
    End Function

    Public Class ModelException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class IsolationForest
        ''' <summary>
        ''' The trees are held as Object, so Build and PathLength are bound late and are resolved at
        ''' run time.
        ''' </summary>
        Private trees As New List(Of Object)
        Private treeCount As Integer = 100
        Private sampleSize As Integer = 256

        Public Sub Fit(data As List(Of Double()))
            ' Fit lowers sampleSize for good, and Score later uses it; fitting five rows leaves it
            ' at 5.
            sampleSize = Math.Min(sampleSize, data.Count)
            For index As Integer = 1 To treeCount
                Dim sample As List(Of Double()) = Subsample(data, sampleSize)
                Dim tree As Object = New IsolationTree()
                tree.Build(sample, 0)
                trees.Add(tree)
            Next
        End Sub

        Private Function Subsample(data As List(Of Double()), size As Integer) As List(Of Double())
            Dim rnd = New Random()
            ' Sorting by random keys shuffles the rows. When size equals the row count, every tree
            ' gets all the rows and the trees differ only in their random splits.
            Dim result = data.OrderBy(Function(row) rnd.Next()).Take(size).ToList()
            Return result
        End Function

        Public Function Score(point As Double()) As Double
            Dim paths = trees.Select(Function(tree) tree.PathLength(point, 0)).ToList()
            Dim averagePath As Object = paths.Average(Function(path) CDbl(path))
            ' The expected path length for sampleSize points, with the harmonic number taken as ln
            ' plus Euler's constant. For 5 points this is 2 * (ln 4 + 0.5772) - 2 * 4 / 5 ≈ 2.327.
            Dim normalizer As Double = 2 * (Math.Log(sampleSize - 1) + 0.5772156649) - 2 * (sampleSize - 1) / sampleSize
            ' The score is 0.5 exactly when the average path equals the normalizer, which is why
            ' 0.5 is the cut-off in CheckSevereConvection.
            Return Math.Pow(2, -averagePath / normalizer)
        End Function

        ''' <summary>
        ''' Splits its rows on a random column at a random value until one row or equal values
        ''' remain; a point's path length is the depth of the leaf it reaches.
        ''' </summary>
        Private Class IsolationTree
            Private Shared ReadOnly rnd As New Random()
            Private column As Integer
            Private split As Double
            Private left, right As IsolationTree

            Public Sub Build(data As List(Of Double()), depth As Integer)
                ' Returning here leaves left as Nothing, which PathLength treats as a leaf.
                If data.Count <= 1 Then Return
                column = rnd.Next(data(0).Length)
                Dim low As Double = data.Min(Function(row) row(column))
                Dim high As Double = data.Max(Function(row) row(column))
                If low = high Then Return
                ' The split lies in [low, high), and rows equal to it go to the right child.
                split = low + rnd.NextDouble() * (high - low)
                left = New IsolationTree()
                left.Build(data.Where(Function(row) row(column) < split).ToList(), depth + 1)
                right = New IsolationTree()
                right.Build(data.Where(Function(row) row(column) >= split).ToList(), depth + 1)
            End Sub

            Public Function PathLength(point As Double(), depth As Integer) As Double
                ' The path length is the number of edges walked from the root; no extra term is
                ' added for rows left unsplit in a leaf.
                If left Is Nothing Then Return depth
                Return If(point(column) < split, left, right).PathLength(point, depth + 1)
            End Function
        End Class
    End Class

End Class
