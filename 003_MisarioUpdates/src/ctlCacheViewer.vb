' A user control that lists the items of the global data cache and keeps a rolling log of cache
' events, with a detail pane for the selected item's data. The constructor subscribes to the
' cache's refreshed, accessed, added and removed events; because these may be raised off the UI
' thread, each list update checks InvokeRequired and re-posts itself with BeginInvoke. LoadControl
' fills the item list but defers itself until the window handle exists, and OnHandleCreated
' replays a deferred load. A single item is refreshed by backdating its expiration and looking it
' up again through the cache, while the button refreshes everything through Manager.
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions
Imports Misario

Public Class ctlCacheViewer
    Public Property Manager As UpdateManager

    Private Delegate Sub LogEventDelegate(ByVal sEvent As String, ByVal sItem As String)
    Private Delegate Sub UpdateCacheItemInListDelegate(ByVal itemID As enumCacheTable)
    Public Delegate Sub LoadControlDelegate()

    ''' <summary>
    ''' Guards loadPending, which LoadControl sets when no handle exists yet and OnHandleCreated
    ''' reads and clears.
    ''' </summary>
    Private ReadOnly loadLock As New Object
    Private loadPending As Boolean

    ''' <summary>
    ''' Subscribes only if the cache already exists when the control is built; if it is Nothing, no
    ''' events are ever logged by this instance.
    ''' </summary>
    Private Sub SetupControl()
        If Not Globals.DataCache Is Nothing Then
            AddHandler Globals.DataCache.ItemRefreshed, AddressOf DataCache_ItemRefreshed
            AddHandler Globals.DataCache.ItemAccessed, AddressOf DataCache_ItemAccessed
            AddHandler Globals.DataCache.ItemAdded, AddressOf DataCache_ItemAdded
            AddHandler Globals.DataCache.ItemRemoved, AddressOf DataCache_ItemRemoved
        End If
    End Sub


    Public Sub LoadControl()
        Try
            ' InvokeRequired reports False while no handle exists, and BeginInvoke needs one, so
            ' without a handle the load is deferred until the handle is created on the UI thread.
            SyncLock loadLock
                If Not IsHandleCreated Then
                    loadPending = True
                    Exit Sub
                End If
            End SyncLock

            ' Re-posts the whole call to the UI thread; the re-entered call passes the handle
            ' check again before filling the list.
            If lvCacheItems.InvokeRequired Then
                Dim a As New LoadControlDelegate(AddressOf LoadControl)
                lvCacheItems.BeginInvoke(a)
                Exit Sub
            End If

            Dim tables As enumCacheTable() = DirectCast([Enum].GetValues(GetType(enumCacheTable)), enumCacheTable())
            Dim sl As New SortedList

            ' The detail pane stays hidden until a selection with data reopens it.
            splitconMain.Panel2Collapsed = True

            lvCacheItems.Items.Clear()
            lvCacheItems.BeginUpdate()

            ' Keying a SortedList by enum name orders the rows alphabetically rather than by
            ' numeric value, so a member named B would show before one named C whatever their
            ' values.
            For Each ct As enumCacheTable In tables
                sl.Add(ct.ToString, ct)
            Next

            For Each id As enumCacheTable In sl.Values
                Dim item As CacheItem = Nothing

                ' A failed lookup, including a NullReferenceException when the cache is Nothing,
                ' leaves item as Nothing, so only entries the cache can return get a row.
                Try 'probably item hasn't been added yet
                    item = Globals.DataCache.Item(id)
                Catch
                End Try

                If Not item Is Nothing Then
                    AddItemToList(item)
                End If
            Next

            Misario.Windows.Forms.FormsHelpers.AutosizeListViewColumns(lvCacheItems)
            lvCacheItems.EndUpdate()

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a row of ID, next refresh attempt and expiration, keeping the CacheItem in Tag for
    ''' the selection and update handlers. An index of -1 appends; any other index inserts there.
    ''' After a handled exception it returns Nothing.
    ''' </summary>
    Private Function AddItemToList(ByVal item As CacheItem, Optional ByVal index As Integer = -1) As ListViewItem
        Try
            Dim li As New ListViewItem(item.ID.ToString)
            li.SubItems.Add(item.NextRefreshAttempt.ToShortDateString() & " " & item.NextRefreshAttempt.ToShortTimeString())
            li.SubItems.Add(item.Expiration.ToShortDateString() & " " & item.Expiration.ToShortTimeString())
            li.Tag = item
            If index > -1 Then
                lvCacheItems.Items.Insert(index, li)
            Else
                lvCacheItems.Items.Add(li)
            End If
            Return li
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Function

    Private Sub UpdateCacheItemInList(ByVal itemID As enumCacheTable)
        Try
            If Me.InvokeRequired Then
                Dim d As New UpdateCacheItemInListDelegate(AddressOf UpdateCacheItemInList)
                Me.BeginInvoke(d, itemID)
                Exit Sub
            End If

            ' Rows are matched by the ID of the CacheItem stored in their Tag.
            For Each li As ListViewItem In lvCacheItems.Items
                If TypeOf li.Tag Is CacheItem Then
                    Dim cItem As CacheItem = DirectCast(li.Tag, CacheItem)

                    If cItem.ID = itemID Then
                        cItem.Read()

                        'update view
                        Dim wasSelected As Boolean = li.Selected
                        Dim index As Integer = li.Index
                        ' The row is rebuilt at its old index rather than edited in place, so its
                        ' date columns are taken fresh from the item.
                        lvCacheItems.Items.Remove(li)

                        li = AddItemToList(cItem, index)

                        If wasSelected Then
                            li.Selected = True
                        End If

                        ' Leaving the loop right away is required, because the collection was
                        ' changed during the For Each and continuing would fail.
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub LogEvent(ByVal sEvent As String, ByVal sItem As String)
        Try
            If lvActivity.InvokeRequired Then
                Dim a As New LogEventDelegate(AddressOf LogEvent)
                lvActivity.BeginInvoke(a, sEvent, sItem)
                Exit Sub
            End If

            lvActivity.BeginUpdate()
            ' The timestamp uses 24-hour time with seconds so events within the same minute stay
            ' distinguishable.
            Dim li As New ListViewItem(DateNow.ToShortDateString & " " & DateNow.ToString("HH:mm:ss"))
            li.SubItems.Add(sItem)
            li.SubItems.Add(sEvent)
            ' Newest first; adding the 101st row makes the count 101, so RemoveAt(100) drops the
            ' oldest and the log stays at 100 rows.
            lvActivity.Items.Insert(0, li)
            If lvActivity.Items.Count > 100 Then lvActivity.Items.RemoveAt(100)
            Misario.Windows.Forms.FormsHelpers.AutosizeListViewColumns(lvActivity)
            lvActivity.EndUpdate()

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only a refresh changes the item list; the other events are just logged.
    ''' </summary>
    Private Sub DataCache_ItemRefreshed(ByVal sender As Object, ByVal e As Utility.Data.Cache.CacheBase(Of enumCacheTable, CacheDataWrapper, CacheItem, CacheDataFetchParams).CacheOperationEventArgs)
        UpdateCacheItemInList(e.itemID)
        LogEvent("Refreshed", e.itemID.ToString)
    End Sub

    Private Sub DataCache_ItemAccessed(ByVal sender As Object, ByVal e As Utility.Data.Cache.CacheBase(Of enumCacheTable, CacheDataWrapper, CacheItem, CacheDataFetchParams).CacheOperationEventArgs)
        LogEvent("Accessed", e.itemID.ToString)
    End Sub

    Private Sub DataCache_ItemAdded(ByVal sender As Object, ByVal e As Utility.Data.Cache.CacheBase(Of enumCacheTable, CacheDataWrapper, CacheItem, CacheDataFetchParams).CacheOperationEventArgs)
        LogEvent("Added", e.itemID.ToString)
    End Sub

    Private Sub DataCache_ItemRemoved(ByVal sender As Object, ByVal e As Utility.Data.Cache.CacheBase(Of enumCacheTable, CacheDataWrapper, CacheItem, CacheDataFetchParams).CacheOperationEventArgs)
        LogEvent("Removed", e.itemID.ToString)
    End Sub

    Private Sub DataCache_BeginRefreshCacheItem(ByVal sender As Object, ByVal e As Utility.Data.Cache.CacheBase(Of enumCacheTable, CacheDataWrapper, CacheItem, CacheDataFetchParams).CacheOperationEventArgs)
        LogEvent("BeginRefresh", e.itemID.ToString)
    End Sub

    Private Sub DataCache_EndRefreshCacheItem(ByVal sender As Object, ByVal e As Utility.Data.Cache.CacheBase(Of enumCacheTable, CacheDataWrapper, CacheItem, CacheDataFetchParams).CacheOperationEventArgs)
        LogEvent("EndRefresh", e.itemID.ToString)
    End Sub

    Private Sub lvCacheItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCacheItems.SelectedIndexChanged
        Dim o As Object = Nothing

        ' With zero or several rows selected, or an item without data, o stays Nothing, which
        ' collapses the pane and clears the browser.
        If lvCacheItems.SelectedItems.Count = 1 Then
            Dim ci As CacheItem = DirectCast(lvCacheItems.SelectedItems(0).Tag, CacheItem)
            If ci.HasData Then o = ci.Read()
        End If

        splitconMain.Panel2Collapsed = (o Is Nothing)

        CtlObjectBrowser1.ShowObject(o)
    End Sub

    Private Sub miRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miRefresh.Click
        If lvCacheItems.SelectedItems.Count = 1 Then
            Dim ci As CacheItem = DirectCast(lvCacheItems.SelectedItems(0).Tag, CacheItem)
            ' Setting the expiration one minute into the past marks the item expired before it is
            ' looked up again below.
            ci.Expiration = DateNow.AddMinutes(-1)

            If Not Globals.DataCache Is Nothing Then 'this'll kickstart a refresh
                ci = Globals.DataCache.Item(ci.ID)
            End If
        End If
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        ' Manager has to be set by the hosting code before this button can be used.
        Manager.ForceCacheRefresh()
    End Sub

    Private Sub ctxCache_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxCache.Opening
        ' Opening the menu only with exactly one row selected matches the single-selection check
        ' in miRefresh_Click.
        If lvCacheItems.SelectedItems.Count <> 1 Then
            e.Cancel = True
        End If
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As System.EventArgs)
        MyBase.OnHandleCreated(e)
        Dim runLoad As Boolean
        ' Reading and clearing the flag together under the lock makes a deferred load run once;
        ' LoadControl is called after the lock is released and now finds the handle present.
        SyncLock loadLock
            runLoad = loadPending
            loadPending = False
        End SyncLock
        If runLoad Then LoadControl()
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Each instance subscribes to the cache events exactly once, here.
        SetupControl()
    End Sub
End Class
