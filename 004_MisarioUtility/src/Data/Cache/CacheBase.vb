' Keeps an in-memory dictionary of cache items keyed by a value-type ID, creating and refreshing
' entries on demand and raising events around each step. Callers read through GetCacheData, which
' goes through the Item indexer so the entry exists and is current, then asks the derived class
' for the data. When the cache is disabled, the derived class's non-cache path is used instead.
' Derived classes supply the fetch, refresh and SetEnabled logic, while the base keeps read and
' refresh timestamps and the last accessed and refreshed IDs.
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions

Namespace Data.Cache
Public MustInherit Class CacheBase(Of T As Structure, D As IDisposable, C As {CacheItem(Of T, D), New}, P As DataFetchParams)
    Implements IDisposable

#Region "Events"
    Public Event ItemAdded As EventHandler(Of CacheOperationEventArgs)
    ''' <summary>
    ''' Each raiser checks the event's hidden backing field first, so no EventArgs object is built
    ''' when nobody is subscribed.
    ''' </summary>
    Protected Overridable Sub OnItemAdded(ByVal itemID As T)
        If Not IsNothing(ItemAddedEvent) Then
            RaiseEvent ItemAdded(Me, New CacheOperationEventArgs(itemID))
        End If
    End Sub
    Public Event ItemRemoved As EventHandler(Of CacheOperationEventArgs)
    Protected Overridable Sub OnItemRemoved(ByVal itemID As T)
        If Not IsNothing(ItemRemovedEvent) Then
            RaiseEvent ItemRemoved(Me, New CacheOperationEventArgs(itemID))
        End If
    End Sub
    Public Event ItemAccessed As EventHandler(Of CacheOperationEventArgs)
    Protected Overridable Sub OnItemAccessed(ByVal itemID As T)
        ' The last accessed ID is recorded even when no handler is attached.
        _LastItemAccessed = itemID
        If Not IsNothing(ItemAccessedEvent) Then
            RaiseEvent ItemAccessed(Me, New CacheOperationEventArgs(itemID))
        End If
    End Sub
    Public Event ItemRefreshed As EventHandler(Of CacheOperationEventArgs)
    Protected Overridable Sub OnItemRefreshed(ByVal itemID As T)
        _LastItemRefreshed = itemID
        If Not IsNothing(ItemRefreshedEvent) Then
            RaiseEvent ItemRefreshed(Me, New CacheOperationEventArgs(itemID))
        End If
    End Sub

    Public Event CacheEnabled As EventHandler(Of CacheManagerEventArgs)
    Protected Overridable Sub OnCacheEnabled()
        If Not IsNothing(CacheEnabledEvent) Then
            RaiseEvent CacheEnabled(Me, New CacheManagerEventArgs)
        End If
    End Sub
    Public Event CacheDisabled As EventHandler(Of CacheManagerEventArgs)
    Protected Overridable Sub OnCacheDisabled()
        If Not IsNothing(CacheDisabledEvent) Then
            RaiseEvent CacheDisabled(Me, New CacheManagerEventArgs)
        End If
    End Sub

    Public Event BeginRefreshCacheItem As EventHandler(Of CacheOperationEventArgs)
    Public Event EndRefreshCacheItem As EventHandler(Of CacheOperationEventArgs)

    Protected Overridable Sub OnBeginRefreshCacheItem(itemID As T)
        If Not IsNothing(BeginRefreshCacheItemEvent) Then
            RaiseEvent BeginRefreshCacheItem(Me, New CacheOperationEventArgs(itemID))
        End If
    End Sub
    Protected Overridable Sub OnEndRefreshCacheItem(itemID As T)
        If Not IsNothing(EndRefreshCacheItemEvent) Then
            RaiseEvent EndRefreshCacheItem(Me, New CacheOperationEventArgs(itemID))
        End If
    End Sub

#End Region

#Region "Members"
    ''' <summary>
    ''' Created in the constructor; entries are added only by RefreshCacheItem and dropped only by
    ''' ClearCache.
    ''' </summary>
    Protected _Items As Dictionary(Of T, C)

    ''' <summary>
    ''' Both start at Date.MinValue; GetCacheData copies the first LastRead into _FirstRead while
    ''' NullHandler.IsNullDate reports it as unset.
    ''' </summary>
    Protected _LastRead As DateTime = Date.MinValue
    Protected _FirstRead As DateTime = Date.MinValue

    Protected _LastRefresh As DateTime = Date.MinValue

    Protected _LastItemRefreshed As T
    Protected _LastItemAccessed As T

    ''' <summary>
    ''' Starts True before the constructor calls SetEnabled.
    ''' </summary>
    Protected _Enabled As Boolean = True

#End Region

#Region "Properties"

    Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change acts: disabling empties the cache before CacheDisabled is raised,
            ' while enabling only raises CacheEnabled and leaves refilling to later reads.
            If value <> _Enabled Then
                _Enabled = value
                If _Enabled Then
                    OnCacheEnabled()
                Else
                    ClearCache()
                    OnCacheDisabled()
                End If
            End If
        End Set
    End Property

    Default Public Overridable ReadOnly Property Item(ByVal itemID As T) As C
        Get
            Dim r As C = Nothing
            If _Items.ContainsKey(itemID) Then
                r = _Items(itemID)
            End If
            ' A missing, empty, expired or refresh-flagged entry is refreshed first, and
            ' RefreshCacheItem adds any missing key so the lookup below finds it; an entry with
            ' data that is neither expired nor flagged is returned with no refresh events.
            If r Is Nothing OrElse Not r.HasData OrElse r.IsExpired OrElse r.NeedsRefresh Then
                RefreshCacheItem(itemID)
            End If
            Return _Items(itemID)
        End Get
    End Property

    Public ReadOnly Property LastItemAccessed() As T
        Get
            Return _LastItemAccessed
        End Get
    End Property
    Public ReadOnly Property LastItemRefreshed() As T
        Get
            Return _LastItemRefreshed
        End Get
    End Property

    Public ReadOnly Property FirstRead() As DateTime
        Get
            Return _FirstRead
        End Get
    End Property

    Public ReadOnly Property LastRead() As DateTime
        Get
            Return _LastRead
        End Get
    End Property

    Public ReadOnly Property LastRefresh() As DateTime
        Get
            Return _LastRefresh
        End Get
    End Property
    Public ReadOnly Property TotalReads() As Long
        Get
            ' New Long starts at 0, so a null or empty dictionary yields 0.
            Dim r As New Long

            If Not IsNothing(_Items) Then
                For Each i As C In _Items.Values
                    r += i.TotalReads
                Next
            End If

            Return r
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Carries the cache item it was raised for so a handler can inspect it.
    ''' </summary>
    Public Class CacheItemExpiredException
        Inherits Exception
        Public ReadOnly Property Item() As C
        Public Sub New(ByVal item As C)
            Me.Item = item
        End Sub
    End Class

#Region "EventArgs classes"

    Public Class CacheManagerEventArgs
        Inherits EventArgs

    End Class


    Public Class CacheOperationEventArgs
        Inherits EventArgs

#Region "Constructors"
        Public Sub New(ByVal itemID As T)
            _itemID = itemID
        End Sub
#End Region

#Region "Properties"
        Private _itemID As T
        Public ReadOnly Property itemID() As T
            Get
                Return _itemID
            End Get
        End Property

#End Region

    End Class
#End Region

#Region "Public Methods"

    Public Function GetCacheData(ByVal ID As T, ByVal params As P) As D
        Dim r As D
        ' Item(ID) runs first so the entry is present and current before OnGetDataFromCache is
        ' asked for the data.
        If Enabled Then
            Dim item As C = Me.Item(ID)
            r = OnGetDataFromCache(ID, params)
            ' Read statistics and ItemAccessed change only when the derived class returns data; a
            ' Nothing result leaves them untouched.
            If Not r Is Nothing Then
                _LastRead = item.LastRead
                If NullHandler.IsNullDate(_FirstRead) Then _FirstRead = _LastRead
                OnItemAccessed(ID)
            End If
        Else
            ' With the cache off, data comes straight from the derived class and no timestamps or
            ' access events change.
            r = OnGetDataFromNonCache(ID, params)
        End If
        Return r
    End Function

    Protected Overridable Function OnCreateCacheItem(ByVal itemID As T) As C

        ' The New constraint on C lets the default build an empty item and stamp it with the ID;
        ' override to construct items differently.
        Dim value As New C
        value.SetID(itemID)
        Return value
    End Function

    Protected MustOverride Function OnGetDataFromNonCache(ByVal itemID As T, ByVal params As P) As D

    Protected MustOverride Function OnGetDataFromCache(ByVal itemID As T, ByVal params As P) As D

    Public Sub RefreshCacheItem(ByVal itemID As T)
        OnBeginRefreshCacheItem(itemID)
        Dim cacheItem As C
        ' A first-time key gets a new item added and ItemAdded raised before the derived refresh
        ' runs, so the key stays in the dictionary even if that refresh throws.
        If Not _Items.ContainsKey(itemID) Then
            cacheItem = Me.OnCreateCacheItem(itemID)
            _Items.Add(itemID, cacheItem)
            OnItemAdded(itemID)
        Else
            cacheItem = _Items(itemID)
        End If
        ' The Boolean from OnRefreshCacheItem decides whether _LastRefresh and LastItemRefreshed
        ' move; a False result still raises EndRefreshCacheItem, but an exception thrown here
        ' skips that event.
        If OnRefreshCacheItem(cacheItem) Then
            _LastRefresh = cacheItem.LastWrite
            OnItemRefreshed(itemID)
        End If
        OnEndRefreshCacheItem(itemID)
    End Sub

    Public Sub RemoveCacheItem(ByVal itemID As T)
        If Not IsNothing(_Items) Then
            If _Items.ContainsKey(itemID) Then
                Dim item As C = _Items(itemID)
                ' The item's data is cleared and ItemRemoved raised, yet the key stays in _Items,
                ' so a later Item access finds the entry and refreshes it when its checks call for
                ' it.
                If Not item Is Nothing Then item.ClearData()
                OnItemRemoved(itemID)
            End If
        End If
    End Sub
    Public Sub ClearCache()
        On Error GoTo e0

        If Not IsNothing(_Items) Then
            ' RemoveCacheItem does not add or remove keys, so enumerating Values while calling it
            ' is allowed; the dictionary is emptied only after every item has been cleared.
            For Each item As C In _Items.Values
                RemoveCacheItem(item.ID)
            Next
            _Items.Clear()
        End If

done:

        Exit Sub
e0:
        ' Retry re-runs the failing statement, Ignore continues with the next one, and any other
        ' answer falls out of the Select and leaves the method.
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

#End Region

#Region "Constructors / Destructors"
    Shared Sub New()
        On Error GoTo e0

done:

        Exit Sub
e0:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub
    Protected Sub New()
        On Error GoTo e0
        ' The dictionary must exist before SetEnabled runs; that call happens inside the base
        ' constructor, before a derived class's own field initializers have run.
        _Items = New Dictionary(Of T, C)

        SetEnabled()

done:

        Exit Sub
e0:
        Select Case HandleError(Err, True, False, MsgBoxResult.Abort, "")
            Case MsgBoxResult.Retry
                Resume
            Case MsgBoxResult.Ignore
                Resume Next
        End Select
    End Sub

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated Dispose calls clear the cache only once; the disposing argument
        ' is not consulted.
        If Not Me.disposedValue Then
            ClearCache()
            Me.disposedValue = True
        End If
    End Sub

#End Region

#Region "IDisposable Support"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)

    End Sub

#End Region

    ''' <summary>
    ''' Returns whether the item was actually refreshed; RefreshCacheItem uses this to decide
    ''' whether to update refresh tracking.
    ''' </summary>
    Protected MustOverride Function OnRefreshCacheItem(ByVal item As C) As Boolean
    Protected MustOverride Sub SetEnabled()
End Class
End Namespace
