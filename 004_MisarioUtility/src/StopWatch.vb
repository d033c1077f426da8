''' <summary>
''' Measures one interval. It starts when created; Start begins a new interval from zero and Stop
''' ends it. ElapsedTime reads the running or the stopped interval.
''' </summary>
Public Class StopWatch
    Public Enum enumElapsedTimePeriod
        Milliseconds
        Seconds
    End Enum

    Private _Watch As New System.Diagnostics.Stopwatch

    Public ReadOnly Property ElapsedTime(ByVal period As enumElapsedTimePeriod) As Double
        Get
            If period = enumElapsedTimePeriod.Seconds Then Return _Watch.Elapsed.TotalSeconds
            Return _Watch.Elapsed.TotalMilliseconds
        End Get
    End Property

    Public Sub Start()
        _Watch.Reset()
        _Watch.Start()
    End Sub

    Public Sub [Stop]()
        _Watch.Stop()
    End Sub

    Public Sub New()
        Start()
    End Sub
End Class
