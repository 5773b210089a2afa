''' <summary>
''' Plain data holders for selections, alerts and similar records. Each class forwards some of its
''' properties to one private backing object, so reading or writing them goes through that object.
''' Its other properties are auto-implemented and kept on the instance itself.
''' </summary>
Public Class Selection
    Private flags As DataModels.ModelTypes.SelectionState

    Public Property r As DateTime

    ''' <summary>
    ''' Selected, Applied and Names are stored in flags.
    ''' </summary>
    Public Property Selected As Boolean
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

    Public Property Applied As Boolean
        Get
            Return flags.Applied
        End Get
        Set
            flags.Applied = Value
        End Set
    End Property

    Public Property Names As List(Of String)
        Get
            Return flags.Names
        End Get
        Set
            flags.Names = Value
        End Set
    End Property
End Class

Public Class Alert
    ''' <summary>
    ''' Backs Time, Messages, Tags and a; Level and Limits are stored on this object instead.
    ''' </summary>
    Private details As c5N3Fd.g9ZWr3.w8XEi6.AlertDetails

    Public Property Time As DateTime
        Get
            Return details.Time
        End Get
        Set
            details.Time = Value
        End Set
    End Property

    Public Property Level As Integer

    Public Property Messages As List(Of String)
        Get
            Return details.Messages
        End Get
        Set
            details.Messages = Value
        End Set
    End Property

    Public Property Limits As Dictionary(Of String, Integer)

    Public Property Tags As List(Of String)
        Get
            Return details.Tags
        End Get
        Set
            details.Tags = Value
        End Set
    End Property

    ''' <summary>
    ''' Nullable, and read from and written to the backing object's i member.
    ''' </summary>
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
    ''' <summary>
    ''' Backs only h, through its own G member; the G and L properties below are separate
    ''' auto-properties.
    ''' </summary>
    Private entries As c5N3Fd.g9ZWr3.Kn0i3C.Ha2q6Z

    Public Property G As DateTime

    Public Property L As Integer

    Public Property h As List(Of String)
        Get
            Return entries.G
        End Get
        Set
            entries.G = Value
        End Set
    End Property
End Class
