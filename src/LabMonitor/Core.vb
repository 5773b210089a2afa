Namespace Global.Core

    Public Class Measurement
        Public Property Time As Date
        Public Property Value As Double
        Public Property Unit As String
    End Class

    Public Class TrendLine
        Public Property Slope As Double
        Public Property Intercept As Double
    End Class

    Public Class AlertReport
        Public Property Time As Date
        Public Property MarkerAlert As Boolean
        Public Property FiltrationAlert As Boolean
        Public Property ViralLoadAlert As Boolean
        ''' <summary>
        ''' Messages starts as Nothing, so a caller must assign a list before adding to it.
        ''' </summary>
        Public Property Messages As List(Of String)
    End Class

    Public Class AlertEntry
    End Class

    ' The hidden strings of LabTrendAnalyzer, under readable names: the same stand-ins as in
    ' c5N3Fd.vb, returning placeholders made of the numeric arguments.
    Public Class Codec
        ''' <summary>
        ''' Passes all three arguments through unchanged and returns whatever the nested call gives,
        ''' with no checks of its own.
        ''' </summary>
        Public Shared Function Decode(first As Integer, second As Integer, last As Integer) As String
            Return c5N3Fd.g9ZWr3.Kn0i3C.a9ZNq1(first, second, last)
        End Function

        ''' <summary>
        ''' The key is a single Char, as in the Pt5s1R calls in MainWindow that pass ChrW(24) or a
        ''' character literal.
        ''' </summary>
        Public Shared Function DecodeWithKey(first As Integer, key As Char, last As Integer) As String
            Return c5N3Fd.g9ZWr3.Kn0i3C.Pt5s1R(first, key, last)
        End Function

        ''' <summary>
        ''' Every property defaults to zero until set, InterpolationCount included.
        ''' </summary>
        Public Class AlertSettings
            Public Property LimitValue As Double
            Public Property IntervalHours As Double
            Public Property RetentionHours As Double
            Public Property InterpolationCount As Integer
        End Class
    End Class

    Public Class Catalog
        ''' <summary>
        ''' The middle argument is forwarded as given, and MainWindow's calls to Gx29Rn pass Nothing
        ''' there.
        ''' </summary>
        Public Shared Function Read(first As Integer, unused As Object, last As Integer) As String
            Return c5N3Fd.t9P6My.Gx29Rn(first, unused, last)
        End Function

        Public Class Typed
            ''' <summary>
            ''' owner is a Type, which MainWindow supplies through GetType, as in
            ''' GetType(o5X8Jt.g6Z1Xj).
            ''' </summary>
            Public Shared Function Read(owner As Type, first As Integer, unused As Object, last As Integer) As String
                Return c5N3Fd.t9P6My.Wt2m8S.n2P9Yf(owner, first, unused, last)
            End Function
        End Class
    End Class

    Public Class Lookup
        ''' <summary>
        ''' Unlike the other readers, the first argument is a Long, matching MainWindow calls such
        ''' as t9PJr6(10L, ...).
        ''' </summary>
        Public Shared Function Resolve(first As Long, second As Integer, last As Integer) As String
            Return c5N3Fd.g9ZWr3.w8XEi6.t9PJr6(first, second, last)
        End Function
    End Class

End Namespace

' Types that only name a hidden string's owner in LabTrendAnalyzer.
Public Class Lab
    ''' <summary>
    ''' Has no members, so only its Type can be referenced.
    ''' </summary>
    Public Class ResultSheet
    End Class
End Class

Public Class Units
    Public Class UnitCatalog
    End Class
End Class
