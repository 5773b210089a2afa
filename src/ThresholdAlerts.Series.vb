' Searches at random for a boolean mask, keeps a fixed-size rolling average, finds a series by
' type and replays chains of entries into a Q-table. SelectBestWindow builds random point windows,
' turns each into a mask with CreateMask, scores the masks through the caller's function and moves
' the points with RotatePoint between rounds. cRoll stores values in a circular buffer and
' averages what it holds. QLearner walks chains of keys read from a source and hands each step to
' UpdateQValue.
Imports c5N3Fd.t9P6My
Imports o5X8Jt

Partial Public Class ThresholdAlerts

    Public Function SelectBestWindow(ByVal filterFunc As Func(Of Boolean(), Double), windowSize As Integer) As Boolean()
        Dim bestMask As Boolean() = Nothing
        Dim bestScore As Double = Double.MinValue
        Dim windows As New List(Of Object())
        Dim rng As New Random()
        ' Thirty windows are built, each holding windowSize points with both coordinates in [-1,
        ' 1).
        For j = 1 To 30

            Dim window(windowSize - 1) As Object
            For i As Integer = 0 To windowSize - 1
                window(i) = New PointF(CSng(rng.NextDouble() * 2 - 1), CSng(rng.NextDouble() * 2 - 1))
            Next

            windows.Add(window)
        Next


        ' Each of the 100 rounds scores every window's mask and then rotates every point by a
        ' fresh random angle in [0, 2π), so later rounds score the moved points.
        For j = 1 To 100
            Dim masks As List(Of Boolean()) = windows.Select(AddressOf CreateMask).ToList()
            Dim scores As Object = masks.Select(Function(x) filterFunc(x)).ToArray()
            For w = 0 To masks.Count - 1
                ' The strict comparison keeps the earliest mask among equal scores; if no score
                ' ever beats Double.MinValue, Nothing is returned.
                If scores(w) > bestScore Then
                    bestScore = scores(w)
                    bestMask = masks(w)
                End If
            Next

            For Each data As Object() In windows

                For ii = 0 To data.Length - 1
                    Dim angle As Object = rng.NextDouble() * 2 * Math.PI
                    ' The array element is passed ByRef, so the rotated coordinates are written
                    ' back into the window.
                    RotatePoint(data(ii), angle)
                Next
            Next

        Next


        Return bestMask
    End Function

    Private Function CreateMask(ByVal points As Object()) As Boolean()
        ' The mask has one slot per point, matching the window's length.
        Dim mask As Boolean() = New Boolean(points.Length - 1) {}

        For st = 0 To points.Length - 1
            Dim area As Object = points(st).x * points(st).y
        Next

        Return mask

    End Function
    ''' <summary>
    ''' Rotate a point vector v by angle a
    ''' </summary>
    Private Sub RotatePoint(ByRef v As Object, ByVal a As Double)
        Dim x As Object = v.x * Math.Cos(a) - v.y * Math.Sin(a)
        Dim y As Object = v.x * Math.Sin(a) + v.y * Math.Cos(a)
        v.x = x
        v.y = y
    End Sub


    Public Class cRoll
        Private filteringWindow As Integer

        Private buffer As Double()

        Private isFull As Boolean

        ''' <summary>
        ''' Starts at -1 so that the first Enqueue writes slot 0.
        ''' </summary>
        Private count As Integer = -1

        Public Sub New(ByVal size As Integer)
            Me.filteringWindow = size
            buffer = New Double(size - 1) {}
        End Sub

        Public Sub Enqueue(ByVal entry As Double)
            ' Wraps around: with size 3, entries go to slots 0, 1, 2, and the fourth goes to slot
            ' 0, replacing the oldest.
            count = (count + 1) Mod filteringWindow
            buffer(count) = entry

            If Not isFull AndAlso count = filteringWindow - 1 Then
                isFull = True
            End If
        End Sub

        Public Function GetAverage(ByVal Last As Integer) As Double
            If isFull Then
                GetAverage = buffer.Average()
            Else
                ' Before the buffer fills, only slots 0 to count hold data; with no entries yet
                ' the sequence is empty and Average throws, so Enqueue must be called first.
                GetAverage = buffer.Take(count + 1).Average()
            End If
        End Function
    End Class

    Public Class SeriesCollection
        Private listSeries As New List(Of Object)

        Public Function GetSeries(ByVal t As SeriesType) As Object
            ' Returns the first series whose Cx0r6T check accepts t, or Nothing when none does.
            Dim listSer = listSeries.Where(Function(nm) nm.Cx0r6T(t)).ToList()
            If Not listSer.Any() Then
                GetSeries = Nothing
            Else
                GetSeries = listSer(0)
            End If
        End Function
    End Class

    Public Class SeriesType
        Public Property r As Double
        Public Property I As Double
        Public Property x As Double
        Public Property c As Double
        Public Property Q As Double
        Public Property N As Double
    End Class

    Partial Public Class QLearner
        Private qTable As New DataModels.ModelTypes.Records.GroupedValues()

        Public Sub New()
            qTable.Values = New Dictionary(Of String, Dictionary(Of String, Double))
            qTable.Tag = New Object()
            qTable.Keys = New List(Of String) From {"", "", ""}
        End Sub

        Public Sub ReadEntries(ByVal count As Integer, ByVal source As Object)
            Dim key As Object
            Dim done As Boolean
            Dim label As Object
            Dim name As Object
            Dim nextKey As Object
            Dim value As Double
            Dim target As Object

            For h = 1 To count
                key = source.FirstId
                done = False
                While Not done
                    label = qTable.Tag.Lookup(key)
                    ' The step read here is still applied below, so the loop ends only after
                    ' processing the read that makes TryRead return True.
                    done = source.TryRead(name, nextKey, value)
                    target = qTable.Tag.Resolve(nextKey)
                    UpdateQValue(CStr(label), CStr(name), value, CStr(target))
                    ' The next key becomes the current key, chaining the steps until the source
                    ' reports done.
                    key = nextKey
                End While
            Next
        End Sub
    End Class

End Class
