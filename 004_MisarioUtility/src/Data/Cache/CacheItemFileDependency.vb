' Watches one file on disk and raises a dependency notification when that file changes, extending
' CacheItemDependency. The constructor splits the full path into directory and file name and
' points a non-recursive FileSystemWatcher at the directory, using the name as the filter. Each
' watcher handler lets through only the event kinds set in DependentEvents and, except for Error,
' only the watched name. A match records the kind and restarts a one-shot 750 ms timer. When the
' timer elapses, OnFileChanged raises FileChanged with the last recorded kind and then calls
' Trigger.
Imports System.IO
Imports System.Timers

Namespace Data.Cache

    Public Class CacheItemFileDependency(Of T As {Structure})
        Inherits CacheItemDependency(Of T)


#Region " Class Attributes "

        ''' <summary>
        ''' This holds only the directory part, taken from Path.GetDirectoryName, so FilePath and
        ''' the event args report the folder while the name lives in _FileName.
        ''' </summary>
        Protected _FilePath As String = ""
        Protected _FileName As String = ""
        ''' <summary>
        ''' Every handler tests this value bit by bit with And, so several event kinds can be
        ''' combined.
        ''' </summary>
        Protected _DependentEvents As enumFileDependencyEvent = enumFileDependencyEvent.None
        Protected _LastEvent As enumFileDependencyEvent = enumFileDependencyEvent.None

        Protected WithEvents _Watcher As FileSystemWatcher
        ''' <summary>
        ''' Each matching watcher event restarts this timer; with AutoReset off it fires once, 750
        ''' ms after the last event in a burst.
        ''' </summary>
        Protected WithEvents _WatchTimer As New Timer(750)

#End Region


#Region " Events "

        Public Event FileChanged As CacheItemFileDependencyEventHandler

        Protected Overridable Sub OnFileChanged(ByVal eEvent As enumFileDependencyEvent)
            ' FileChangedEvent is the backing field that Visual Basic generates for the event;
            ' checking it skips building the args when there are no subscribers, but Trigger still
            ' runs either way.
            If Not IsNothing(FileChangedEvent) Then
                RaiseEvent FileChanged(Me, New CacheItemFileDependencyEventArgs(_ItemID, _FilePath, eEvent))
            End If
            Trigger()
        End Sub

#End Region


#Region " Properties "

        Public ReadOnly Property FilePath() As String
            Get
                Return _FilePath
            End Get
        End Property

        Public ReadOnly Property DependentEvents() As enumFileDependencyEvent
            Get
                Return _DependentEvents
            End Get
        End Property

#End Region


#Region " Functions "

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)

            ' The base class is disposed first, then the watcher and timer; any exception from
            ' that teardown is swallowed and the timer reference is cleared.
            MyBase.Dispose(disposing)

            Try
                _Watcher.Dispose()
                _WatchTimer.Stop()
                _WatchTimer.Dispose()
                _WatchTimer = Nothing
            Catch ex As Exception
            End Try

        End Sub

        Private Sub StartWatchTimer(ByVal e As enumFileDependencyEvent)
            ' Only the latest kind survives: for example, Changed followed by Deleted within 750
            ' ms gives a single notification that reports Deleted.
            _LastEvent = e
            ' Stopping and then starting resets the countdown to the full 750 ms.
            _WatchTimer.Stop()
            _WatchTimer.Start()
        End Sub

        Private Sub _Watcher_Changed(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles _Watcher.Changed
            ' Both names are compared in upper case, so the match ignores case.
            If (((_DependentEvents And enumFileDependencyEvent.Changed) = enumFileDependencyEvent.Changed) AndAlso (Path.GetFileName(e.FullPath).ToUpper() = _FileName.ToUpper())) Then
                StartWatchTimer(enumFileDependencyEvent.Changed)
            End If
        End Sub

        Private Sub _Watcher_Created(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles _Watcher.Created
            If (((_DependentEvents And enumFileDependencyEvent.Created) = enumFileDependencyEvent.Created) AndAlso (Path.GetFileName(e.FullPath).ToUpper() = _FileName.ToUpper())) Then
                StartWatchTimer(enumFileDependencyEvent.Created)
            End If
        End Sub

        Private Sub _Watcher_Deleted(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles _Watcher.Deleted
            If (((_DependentEvents And enumFileDependencyEvent.Deleted) = enumFileDependencyEvent.Deleted) AndAlso (Path.GetFileName(e.FullPath).ToUpper() = _FileName.ToUpper())) Then
                StartWatchTimer(enumFileDependencyEvent.Deleted)
            End If
        End Sub

        Private Sub _Watcher_Error(ByVal sender As Object, ByVal e As ErrorEventArgs) Handles _Watcher.Error
            ' Error events carry no file name, so only the flag is checked.
            If (((_DependentEvents And enumFileDependencyEvent.Error) = enumFileDependencyEvent.Error)) Then
                StartWatchTimer(enumFileDependencyEvent.Error)
            End If
        End Sub

        Private Sub _Watcher_Renamed(ByVal sender As Object, ByVal e As RenamedEventArgs) Handles _Watcher.Renamed
            ' A rename is matched on the old name, that is, when the watched file is renamed away.
            If (((_DependentEvents And enumFileDependencyEvent.Renamed) = enumFileDependencyEvent.Renamed) AndAlso (Path.GetFileName(e.OldFullPath).ToUpper() = _FileName.ToUpper())) Then
                StartWatchTimer(enumFileDependencyEvent.Renamed)
            End If
        End Sub

        Private Sub _WatchTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _WatchTimer.Elapsed
            ' This runs on a thread-pool thread of System.Timers.Timer, so FileChanged handlers
            ' and Trigger run off the thread that created the item.
            OnFileChanged(_LastEvent)
        End Sub

#End Region


#Region " Classes "

        ''' <summary>
        ''' Event data for FileChanged: FilePath carries the watched directory passed in from
        ''' _FilePath, and Event carries the kind recorded last.
        ''' </summary>
        Public Class CacheItemFileDependencyEventArgs
            Inherits CacheItemDependency(Of T).CacheItemDependencyEventArgs

            Protected _FilePath As String = ""
            Protected _Event As enumFileDependencyEvent

            Public ReadOnly Property FilePath() As String
                Get
                    Return _FilePath
                End Get
            End Property

            Public ReadOnly Property [Event]() As enumFileDependencyEvent
                Get
                    Return _Event
                End Get
            End Property

            Public Sub New(ByVal itemID As T, ByVal sFilePath As String, ByVal eFileEvent As enumFileDependencyEvent)
                MyBase.New(itemID)
                _FilePath = sFilePath
                _Event = eFileEvent
            End Sub
        End Class

        Public Delegate Sub CacheItemFileDependencyEventHandler(ByVal sender As Object, ByVal e As CacheItemFileDependencyEventArgs)

#End Region


        '============================================================================================================
        'Constructors
        '============================================================================================================
        Public Sub New(ByVal itemID As T, ByVal sFullFilePath As String, ByVal eDependentEvents As enumFileDependencyEvent)
            MyBase.New(itemID)
            _DependentEvents = eDependentEvents
            ' For example, Folder\Item.xml gives Folder here and Item.xml on the next line.
            _FilePath = Path.GetDirectoryName(sFullFilePath)
            _FileName = Path.GetFileName(sFullFilePath)

            _WatchTimer.AutoReset = False

            ' FileSystemWatcher needs the directory to exist when it is constructed; otherwise the
            ' constructor throws.
            _Watcher = New FileSystemWatcher(_FilePath)
            _Watcher.Filter = _FileName
            _Watcher.IncludeSubdirectories = False
            ' Changes to the name, size, write time and creation time wake the watcher; other
            ' attribute changes are ignored.
            _Watcher.NotifyFilter = (NotifyFilters.FileName Or NotifyFilters.Size Or NotifyFilters.LastWrite Or NotifyFilters.CreationTime)
            _Watcher.EnableRaisingEvents = True
        End Sub

    End Class

End Namespace
