Imports c5N3Fd.a0Q6Xc
Imports c5N3Fd.t9P6My.db3SPi

Partial Public Class r6A0Xc

    ''' <summary>
    ''' Value type, so assigning or passing it copies every field.
    ''' </summary>
    Friend Structure Pn23Hy

        Public G As Integer

        Public L As String

        Public h As Double

        Public a As DateTime

    End Structure

    Friend Structure n2GFk3

        Public L As Integer

        Public a As Double

        Public d As DateTime

    End Structure

End Class
