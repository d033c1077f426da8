' Lists remote task history entries in a list view and, when a single entry with a result is
' selected, shows that result in a side panel. A timer started from the constructor fires every 15
' seconds on a thread-pool thread. RefreshControl and LoadControl re-post themselves onto the UI
' thread with BeginInvoke before touching controls. Timed refreshes are skipped while the side
' panel is open, and a loading flag stops overlapping loads.
Imports System.Threading
Imports Misario.Windows.Forms
Imports System.Timers

Public Class ctlRemoteTasks

    Public Delegate Sub LoadControlDelegate()
    Public Delegate Sub RefreshControlDelegate()

    Public Property Manager As UpdateManager

    ''' <summary>
    ''' The interval is in milliseconds, so 15000 means a refresh every 15 seconds, repeating
    ''' because AutoReset is set.
    ''' </summary>
    Private WithEvents _RefreshTimer As New Timers.Timer(15000)
    Private _IsLoading As Boolean = False

#Region "'Setup'"
    Private Sub SetupControl()
        _RefreshTimer.AutoReset = True
        _RefreshTimer.Start()

    End Sub
#End Region
#Region "'Public Methods'"
   
    Public Sub LoadControl()
        ' A load that is already running makes this call return at once, so timer and button
        ' clicks cannot stack loads.
        If _IsLoading = True Then
            Exit Sub
        End If

        If IsDisposed = True Then
            Exit Sub
        End If

        Try
            ' A handle must exist before InvokeRequired and BeginInvoke can work, for example when
            ' the timer fires before the control is shown.
            If IsHandleCreated = False Then
                CreateHandle()
            End If

            ' Called from another thread, the method queues itself on the UI thread and returns;
            ' the queued call runs all the checks again.
            If lvTasks.InvokeRequired = True Then
                Dim MyDelegate As New LoadControlDelegate(AddressOf LoadControl)
                lvTasks.BeginInvoke(MyDelegate)
                Exit Sub
            End If

            _IsLoading = True

            ' Clearing the items also drops the selection, so the result panel is collapsed to
            ' match.
            splitconMain.Panel2Collapsed = True 'collapse the side panel
            lvTasks.Items.Clear()
            lvTasks.BeginUpdate()
            Try

                'add tasks
                Dim MyList As New RemoteTaskHistory
                MyList.Load()

                For Each item In MyList
                    AddItemToList(item)
                Next

                FormsHelpers.AutosizeListViewColumns(lvTasks)
            Finally
                lvTasks.EndUpdate()
            End Try
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try

        _IsLoading = False
    End Sub

    ''' <summary>
    ''' Columns are file name, description, date and time, type and has-result. Tag keeps the task
    ''' for the selection handler. An index of -1 appends; failure returns Nothing.
    ''' </summary>
    Private Function AddItemToList(ByVal task As RemoteTaskHistoryItem, Optional ByVal index As Integer = -1) As ListViewItem
        Try
            Dim Item As ListViewItem = New ListViewItem(task.TaskFileName)
            Item.SubItems.Add(task.TaskDescription)
            Item.SubItems.Add(task.Date.ToShortDateString & " " & task.Date.ToShortTimeString)
            Item.SubItems.Add(task.Type.ToString)
            Item.SubItems.Add(task.HasResult.ToString)
            Item.Tag = task

            If index > -1 Then
                lvTasks.Items.Insert(index, Item)
            Else
                lvTasks.Items.Add(Item)
            End If

            Return Item
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
        Return Nothing
    End Function

    Public Sub RefreshControl()
        Try
            If splitconMain.InvokeRequired = True Then
                Dim MyDelegate As New RefreshControlDelegate(AddressOf RefreshControl)
                splitconMain.BeginInvoke(MyDelegate)
                Exit Sub
            End If

            ' An open panel means a result is on screen, so the reload waits for the next tick.
            If splitconMain.Panel2Collapsed = False Then
                'don't remove items while the user is looking at a result
            Else
                LoadControl()
            End If
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

#Region "'Events'"

    Private Sub lvTasks_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvTasks.SelectedIndexChanged
        'update main list
        Dim Task As RemoteTaskHistoryItem = Nothing

        ' Zero or several selected rows leave Task as Nothing, which collapses the panel.
        If lvTasks.SelectedItems.Count = 1 Then
            Task = DirectCast(lvTasks.SelectedItems(0).Tag, RemoteTaskHistoryItem)
        End If

        If Task Is Nothing = True OrElse Task.HasResult = False Then
            splitconMain.Panel2Collapsed = True
            CtlObjectBrowser1.ShowObject(Nothing)

        Else
            splitconMain.Panel2Collapsed = False
            CtlObjectBrowser1.ShowObject(Task.Result.Result)

        End If
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRefresh.Click
        LoadControl()
    End Sub

    ''' <summary>
    ''' This runs on a thread-pool thread, which is why RefreshControl marshals itself.
    ''' </summary>
    Private Sub _RefreshTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _RefreshTimer.Elapsed
        RefreshControl()
    End Sub

#End Region

#Region "'New'"
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        SetupControl()
    End Sub
#End Region
End Class
