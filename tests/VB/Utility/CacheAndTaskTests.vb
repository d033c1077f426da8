Imports System.Threading
Imports Misario.Utility.Data.Cache
Imports Misario.Utility.ScheduledTasks

Public Class CacheAndTaskTests

    Public Class TextData
        Implements IDisposable
        Public Text As String
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class TextItem
        Inherits CacheItem(Of Integer, TextData)
        Private _Data As TextData
        Public Overrides ReadOnly Property NeedsRefresh As Boolean
            Get
                Return False
            End Get
        End Property
        Protected Overrides Function OnReadData() As TextData
            Return _Data
        End Function
        Protected Overrides Sub OnWriteData(data As TextData)
            _Data = data
        End Sub
    End Class

    Public Class TextCache
        Inherits CacheBase(Of Integer, TextData, TextItem, DataFetchParams)
        Public Fetches As Integer
        Protected Overrides Function OnGetDataFromNonCache(itemID As Integer, params As DataFetchParams) As TextData
            Return Nothing
        End Function
        Protected Overrides Function OnGetDataFromCache(itemID As Integer, params As DataFetchParams) As TextData
            Return _Items(itemID).Read
        End Function
        Protected Overrides Function OnRefreshCacheItem(item As TextItem) As Boolean
            Fetches += 1
            item.Write(New TextData With {.Text = "fetch " & Fetches})
            item.Expiration = Date.Now.AddHours(1)
            Return True
        End Function
        Protected Overrides Sub SetEnabled()
        End Sub
    End Class

    <Fact>
    Public Sub CacheRefetchesOnlyOnceAnItemHasExpired()
        Using c As New TextCache
            Assert.Equal("fetch 1", c.GetCacheData(7, DataFetchParams.Empty).Text)
            Assert.Equal("fetch 1", c.GetCacheData(7, DataFetchParams.Empty).Text)
            Assert.Equal(2, c(7).TotalReads)
            c(7).Expire()
            Assert.False(c(7).IsExpired)
            Assert.Equal("fetch 2", c.GetCacheData(7, DataFetchParams.Empty).Text)
            c(7).Expiration = Date.Now.AddSeconds(-1)
            Assert.Equal("fetch 3", c.GetCacheData(7, DataFetchParams.Empty).Text)
        End Using
    End Sub

    Public Class StampTask
        Inherits ScheduledTask
        Public Ran As Date
        Public Done As New ManualResetEvent(False)
        Public Sub New(sName As String, dt As Date)
            MyBase.New(sName, dt)
        End Sub
        Protected Overrides Sub OnExecute()
            Ran = Date.Now
            Done.Set()
        End Sub
    End Class

    <Fact>
    Public Sub EngineRunsEachTaskAtItsTime()
        Dim later As New StampTask("UtilityTest later", Date.Now.AddMilliseconds(4000))
        Dim sooner As New StampTask("UtilityTest sooner", Date.Now.AddMilliseconds(300))
        ScheduledTaskEngine.Add(later)
        ScheduledTaskEngine.Add(sooner)
        Assert.Equal(2, ScheduledTaskEngine.GetTasksByName("UtilityTest*").Count)
        Assert.True(sooner.Done.WaitOne(5000))
        Assert.False(later.Done.WaitOne(0))
        Assert.True(later.Done.WaitOne(10000))
        Assert.True(sooner.Ran >= sooner.ScheduleDate)
        Assert.True(later.Ran >= later.ScheduleDate)
        Assert.True(SpinWait.SpinUntil(Function() later.Status = TaskStatus.Completed, 5000))
        Assert.Empty(ScheduledTaskEngine.GetTasksByName("UtilityTest*"))
    End Sub
End Class
