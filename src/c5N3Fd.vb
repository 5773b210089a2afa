' Stand-in for the project's hidden strings. The data that decodes them is not in the repository,
' so each decoding call returns a placeholder made only of its numeric arguments (a Char by its
' code), for example #9.658950514.0. Nothing is decoded here.
Namespace Global.c5N3Fd

    ''' <summary>
    ''' Each number is written in decimal after a leading "#", separated by dots. For example,
    ''' Make(1, 2) gives "#1.2", and a call with no numbers gives "#" alone.
    ''' </summary>
    Friend NotInheritable Class Placeholder
        Friend Shared Function Make(ParamArray numbers() As Long) As String
            Return "#" & String.Join(".", numbers)
        End Function
    End Class

    Public Class Cm47Wg
        Public Class Yk24Tm
        End Class
        Public Class Xk07Wa
        End Class
        Public Class i3N9Hz
        End Class
        Public Class Rc15Lb
        End Class
    End Class

    Public Class t9P6My
        ''' <summary>
        ''' The middle argument is ignored, so calls that differ only in it return the same string.
        ''' The result depends on first and last alone.
        ''' </summary>
        Public Shared Function Gx29Rn(first As Integer, unused As Object, last As Integer) As String
            Return Placeholder.Make(first, last)
        End Function

        Public Class Wt2m8S
            ''' <summary>
            ''' Only first and last reach the result; owner and the middle argument are ignored. For
            ''' the same two numbers this matches Gx29Rn.
            ''' </summary>
            Public Shared Function n2P9Yf(owner As Type, first As Integer, unused As Object, last As Integer) As String
                Return Placeholder.Make(first, last)
            End Function
        End Class
    End Class

    Public Class g9ZWr3

        ''' <summary>
        ''' As a structure, a fresh value holds Nothing in Chapters until a list is assigned.
        ''' </summary>
        Public Structure ScheduledAlertDetails
            Public Chapters As List(Of String)
        End Structure

        ''' <summary>
        ''' The tank state of MainWindow: level and capacity per tank, a rate, and the orders.
        ''' </summary>
        Friend Class TankState
            ''' <summary>
            ''' One declaration gives both names the Double() type. Nothing here ties the two arrays
            ''' to the same length.
            ''' </summary>
            Friend Levels, Capacities As Double()
            Friend Rate As Double
            Friend Orders As List(Of Global.o5Z9Bj.MainWindow.TankOrder)
        End Class

        Public Class w8XEi6
            ''' <summary>
            ''' The first argument is a Long, so values beyond the Integer range are written in
            ''' full.
            ''' </summary>
            Public Shared Function t9PJr6(first As Long, second As Integer, last As Integer) As String
                Return Placeholder.Make(first, second, last)
            End Function

            Public Structure AlertDetails
                Public Time As Date
                Public Messages, Tags As List(Of String)
                Public i As Date?
            End Structure

            ''' <summary>
            ''' Every member is a plain field with no computation, so values derived from others,
            ''' such as Duty or OverallCoefficient, are kept consistent only by whoever writes them.
            ''' </summary>
            Public Class ExchangerState
                Public TemperatureProfile As Dictionary(Of Integer, Double)
                Public TubeCount As Integer
                Public PredictedLimitDate, LastCleaning As Date
                Public IsSwitchedOff As Boolean
                Public DesignEfficiency, Efficiency, HotPrandtl, ColdPrandtl, ColdHeatCapacity, HotVelocity, HotMassFlow, TubeDiameter, ColdVelocity, HotViscosity, HotFilmCoefficient, ColdFilmCoefficient, LogMeanTemperatureDifference, CorrectionFactor, Duty, OverallCoefficient, HotInlet, ColdOutlet, HotPressureLoss, ColdPressureLoss, TubeLength, ShellDiameter, EfficiencyTrendSlope As Double
            End Class

            Public Class ReadingValues
                Public Value As Double
                Public Label As String
            End Class

            Public Class TrendValues
                Public Slope As Double
            End Class
        End Class

        Public Class Kn0i3C
            ''' <summary>
            ''' Same output format as t9PJr6, but all three arguments are Integers.
            ''' </summary>
            Public Shared Function a9ZNq1(first As Integer, second As Integer, last As Integer) As String
                Return Placeholder.Make(first, second, last)
            End Function

            Public Shared Function Pt5s1R(first As Integer, key As Char, last As Integer) As String
                ' The Char enters as its UTF-16 code through AscW. For example, Pt5s1R(1, "A"c, 2)
                ' gives "#1.65.2".
                Return Placeholder.Make(first, AscW(key), last)
            End Function

            Public Structure Ha2q6Z
                Public G As List(Of String)
            End Structure

            ''' <summary>
            ''' None of the collections is created here, so each holds Nothing until its owner
            ''' assigns one.
            ''' </summary>
            Public Class AssetMonitorState
                Public Histories As Dictionary(Of String, List(Of Double))
                Public TimerInterval As Integer
                Public AlertedKeys As HashSet(Of String)
                Public v, O, e As Dictionary(Of String, String)
                Public m, W, Z As Dictionary(Of String, DateTime)
                Public X, F, L, k, j, D, Q, H, u As Dictionary(Of String, Double)
                Public G, N, t, c As Dictionary(Of String, Integer)
                Public S As Dictionary(Of String, TimeSpan)
                Public Y As Dictionary(Of String, System.Drawing.Color)
                ''' <summary>
                ''' A WeakReference does not keep its target alive, so a cached entry's Target can
                ''' turn into Nothing once the object is collected.
                ''' </summary>
                Public AssetCache As Dictionary(Of String, WeakReference)
                Public Owner As Object
                Public Timer As System.Windows.Forms.Timer
            End Class

            ''' <summary>
            ''' ThresholdAlerts clamps alert levels to MaxAlertLevel and stamps the rate and mine
            ''' query times here. The cars query time lives in ThresholdAlerts itself, not in this
            ''' class.
            ''' </summary>
            Public Class AlertSettings
                Public MaxAlertLevel As Integer
                ''' <summary>
                ''' Nothing means the category was never queried, and IsQueryDue treats that as due
                ''' at once.
                ''' </summary>
                Public RateLastQuery, MineLastQuery As Date?
                ''' <summary>
                ''' QueryIntervalHours is compared with elapsed TotalHours. RateThreshold is the
                ''' value the rates trend is extrapolated towards.
                ''' </summary>
                Public QueryIntervalHours, RateThreshold As Double
            End Class

            Public Class SensorState
                Public Values As Dictionary(Of String, Double)
                Public Port As IO.Ports.SerialPort
            End Class

            Public Class InputHistory
                Public Inputs As Queue(Of Object)
            End Class
        End Class
    End Class

End Namespace

' Types that only name a hidden string's owner in the calls above.
Partial Public Class ThresholdAlerts
    Public Class w1W4Qp
    End Class
    Public Class c7XRb4
    End Class
    Public Class k4L3Wj
    End Class
End Class

Partial Public Class SensorReader
    Public Class Yq5x9
        Public Class i9ECz
        End Class
    End Class
End Class

Partial Public Class FoulingMonitor
    Public Class Rb1o5L
    End Class
    Public Class n4TDf0
    End Class
End Class

Partial Public Class MainWindow
    Public Class Mo06Gz
    End Class
    Public Class Wb26Ac
    End Class
End Class

''' <summary>
''' The class has no members, so neither type parameter is used inside it.
''' </summary>
Public Class Pp1y6(Of T1, T2)
End Class

Public Class t8DZs6
End Class

Public Class Rz3y2D
End Class

Public Class g6B2Gj
End Class

Namespace Ee8n9S
    Public Class Lf9i3J
    End Class
    Public Class y9RYo2
    End Class
    Public Class Kq8z6S
    End Class
    Public Class Lx2q7J
    End Class
End Namespace

Public Class o5X8Jt
    Public Class k9J0Yr
    End Class
    Public Class Qo4e2X
    End Class
    Public Class g6Z1Xj
    End Class
End Class

Namespace Ge89Bg.Hs01Ax
    Public Class De24S
    End Class
    Public Class m2L3P
    End Class
End Namespace
