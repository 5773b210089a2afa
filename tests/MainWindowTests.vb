Imports System.Reflection

''' <summary>
''' Opens a real MainWindow and reads its private fields and methods through reflection, because the
''' state under test is not public.
''' </summary>
Public Class MainWindowTests

    Private Shared Function Field(window As MainWindow, name As String) As Object
        ' GetField gives Nothing for an unknown name, so a misspelt field fails here with a
        ' NullReferenceException rather than a clear assertion.
        Return GetType(MainWindow).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(window)
    End Function

    <Fact>
    Public Sub Window_opens_with_the_shipped_tanks_and_runs_its_buttons_up_to_a_hidden_name()
        Using window As New MainWindow()
            window.Show()
            ' Only controls placed directly on the form are counted: two read-only multiline text
            ' boxes and three buttons.
            Dim displays = window.Controls.OfType(Of TextBox)().ToList()
            Assert.Equal(2, displays.Count)
            Assert.All(displays, Sub(display) Assert.True(display.ReadOnly AndAlso display.Multiline))
            Dim buttons = window.Controls.OfType(Of Button)().ToList()
            Assert.Equal(3, buttons.Count)

            ' tanks.txt: maxTopUp 300 and topUpSupply 120, then four tanks of 11 readings each.
            Assert.Equal(4, Field(window, "tankCount"))
            Assert.Equal(120.0, Field(window, "topUpSupply"))
            ' Four tanks of eleven readings each give the 44 stored readings.
            Assert.Equal(44, Field(window, "readings").Count)
            Dim fill As MethodInfo = GetType(MainWindow).GetMethod("GetFillPercent", BindingFlags.NonPublic Or BindingFlags.Instance)
            Assert.Equal(22.5, fill.Invoke(window, {1}))
            Assert.Equal(5, Field(window, "monitor").GetAssets().Count)

            For Each button As Button In buttons
                ' Each button's click is expected to end in a MissingMemberException.
                Assert.Throws(Of MissingMemberException)(Sub() button.PerformClick())
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Level_drift_updates_the_shipped_tanks()
        Using window As New MainWindow()
            window.Show()
            Dim state As Object = Field(window, "state")
            ' The Levels array is fetched by reference, so the drift's in-place changes show up in
            ' it, while Clone keeps the earlier values for comparison.
            Dim levels As Double() = state.GetType().GetField("Levels", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(state)
            Dim before As Double() = levels.Clone()
            ' Rnd(-1) followed by Randomize(1) fixes the Visual Basic random sequence, so the
            ' drift is the same on every run.
            Rnd(-1) : Randomize(1)
            GetType(MainWindow).GetMethod("ApplyLevelDrift", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(window, Nothing)
            Assert.NotEqual(before, levels)
        End Using
    End Sub

End Class
