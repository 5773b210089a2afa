' Nested value structures that pair a tank index with either an order or a timed level reading.
Imports c5N3Fd.a0Q6Xc
Imports c5N3Fd.t9P6My.db3SPi

Partial Public Class MainWindow

    ''' <summary>
    ''' Being a structure, each assignment copies all its fields.
    ''' </summary>
    Friend Structure TankOrder

        Public TankIndex As Integer

        Public Kind As String

        Public Amount As Double

        Public DueDate As DateTime

    End Structure

    Friend Structure LevelReading

        Public TankIndex As Integer

        Public Value As Double

        Public ReadAt As DateTime

    End Structure

End Class
