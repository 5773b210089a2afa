<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MainWindow
    Inherits System.Windows.Forms.Form

    Private analysisButton As Button
    Private ordersButton As Button
    Private saveButton As Button

    Private Sub InitializeComponent()
        analysisButton = New Button()
        ordersButton = New Button()
        saveButton = New Button()
        SuspendLayout()
        CType(statusDisplay, TextBox).SetBounds(12, 12, 360, 300)
        CType(historyDisplay, TextBox).SetBounds(384, 12, 360, 300)
        analysisButton.SetBounds(12, 324, 120, 30)
        analysisButton.Text = "Analysis"
        AddHandler analysisButton.Click, AddressOf AnalysisButton_Click
        ordersButton.SetBounds(144, 324, 120, 30)
        ordersButton.Text = "Orders"
        AddHandler ordersButton.Click, AddressOf OrdersButton_Click
        saveButton.SetBounds(276, 324, 120, 30)
        saveButton.Text = "Save report"
        AddHandler saveButton.Click, AddressOf SaveButton_Click
        ClientSize = New Size(756, 366)
        Controls.AddRange(New Control() {CType(statusDisplay, Control), CType(historyDisplay, Control), analysisButton, ordersButton, saveButton})
        Text = "Tanks"
        ResumeLayout(False)
    End Sub

End Class
