Public Class c5HRq8
    Private flags As DataModels.ModelTypes.SelectionState

    Public Property r As DateTime

    ''' <summary>
    ''' G, u and L are stored in flags under different member names: G maps to flags.Selected, u
    ''' to flags.Applied, L to flags.Names.
    ''' </summary>
    Public Property G As Boolean
        Get
            Return flags.Selected
        End Get
        Set
            flags.Selected = Value
        End Set
    End Property

    ''' <summary>
    ''' X is held on this object, not in flags.
    ''' </summary>
    Public Property X As Boolean

    Public Property u As Boolean
        Get
            Return flags.Applied
        End Get
        Set
            flags.Applied = Value
        End Set
    End Property

    Public Property L As List(Of String)
        Get
            Return flags.Names
        End Get
        Set
            flags.Names = Value
        End Set
    End Property
End Class

Public Class Ji0j4S
    Private details As c5N3Fd.g9ZWr3.w8XEi6.m0H6Jk

    ''' <summary>
    ''' r is stored as details.G; the G property below is a separate value.
    ''' </summary>
    Public Property r As DateTime
        Get
            Return details.G
        End Get
        Set
            details.G = Value
        End Set
    End Property

    Public Property G As Integer

    ''' <summary>
    ''' Getters return the stored list itself, so edits through it change details.
    ''' </summary>
    Public Property L As List(Of String)
        Get
            Return details.X
        End Get
        Set
            details.X = Value
        End Set
    End Property

    Public Property h As Dictionary(Of String, Integer)

    Public Property Tags As List(Of String)
        Get
            Return details.u
        End Get
        Set
            details.u = Value
        End Set
    End Property

    Public Property a As DateTime?
        Get
            Return details.i
        End Get
        Set
            details.i = Value
        End Set
    End Property
End Class

Public Class t5J8Bw
    Private entries As c5N3Fd.g9ZWr3.Kn0i3C.Ha2q6Z

    Public Property G As DateTime

    Public Property L As Integer

    ''' <summary>
    ''' h is kept in entries.G, apart from the G timestamp above.
    ''' </summary>
    Public Property h As List(Of String)
        Get
            Return entries.G
        End Get
        Set
            entries.G = Value
        End Set
    End Property
End Class

Public Delegate Function x8C2W(Of T, TResult)(item As T) As TResult
