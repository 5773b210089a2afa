' Nested in ThresholdAlerts are a Q-learning update and a model selector; the file also holds data
' holders for readings, scheduled alerts and trends. UpdateQValue applies a temporal-difference
' step to one state-action entry of qTable. ModelSelector keeps the last ten inputs and asks each
' model in turn whether it applies, returning the first applying model's prediction.
Partial Public Class ThresholdAlerts
    Partial Public Class QLearner

        ''' <summary>
        ''' Unseen states start with every action in qTable.Keys at 0.0.
        ''' </summary>
        Private Sub UpdateQValue(state As String, action As String, reward As Double, nextState As String)
            If Not qTable.Values.ContainsKey(state) Then
                qTable.Values(state) = qTable.Keys.ToDictionary(Function(o) o, Function(o) 0.0)
            End If

            Dim current = qTable.Values(state)(action)
            ' A nextState that is unseen or has no actions counts as 0.
            Dim bestNext = If(qTable.Values.ContainsKey(nextState), qTable.Values(nextState).Values.DefaultIfEmpty(0).Max(), 0)
            ' Learning rate 0.1 and discount 0.9; with current 0, reward 1 and bestNext 2 the
            ' entry becomes 0 + 0.1 × (1 + 1.8 − 0) = 0.28.
            qTable.Values(state)(action) = current + 0.1 * (reward + 0.9 * bestNext - current)
        End Sub
    End Class

    Public Class ModelSelector
        Private history As New c5N3Fd.g9ZWr3.Kn0i3C.InputHistory
        Private models As New List(Of Object)
        Public Sub New()
            history.Inputs = New Queue(Of Object)
        End Sub

        Public Function Predict(input As Object) As Object
            history.Inputs.Enqueue(input)
            ' Caps the window at ten; the eleventh input pushes out the oldest.
            If history.Inputs.Count > 10 Then history.Inputs.Dequeue()

            For Each model As Object In models
                Dim window As List(Of Object) = history.Inputs.ToList()
                ' Calls are late-bound on Object; the HkR2N result goes through CBool, and the
                ' first model that answers true supplies the prediction.
                Dim result As Object = model.HkR2N(window)
                If CBool(result) Then
                    result = model.Predict(window)
                    Return result
                End If
            Next

            ' Reached when models is empty or no model accepts the window.
            Return Nothing
        End Function
    End Class
End Class

Public Class Reading
    ''' <summary>
    ''' Backs Value and Label; Time stays on this object.
    ''' </summary>
    Private values As New c5N3Fd.g9ZWr3.w8XEi6.ReadingValues

    Public Property Time As DateTime

    Public Property Value As Double
        Get
            Return values.Value
        End Get
        Set
            values.Value = Value
        End Set
    End Property

    Public Property Label As String
        Get
            Return values.Label
        End Get
        Set
            values.Label = Value
        End Set
    End Property
End Class

Public Class ScheduledAlert
    Private details As c5N3Fd.g9ZWr3.ScheduledAlertDetails

    Public Property Time As DateTime

    Public Property Chapters As List(Of String)
        Get
            Return details.Chapters
        End Get
        Set
            details.Chapters = Value
        End Set
    End Property

    Public Property L As String

    Public Property h As Decimal
End Class

Public Class Trend
    Private values As New c5N3Fd.g9ZWr3.w8XEi6.TrendValues

    Public Property Slope As Double
        Get
            Return values.Slope
        End Get
        Set
            values.Slope = Value
        End Set
    End Property

    Public Property Intercept As Double
End Class
