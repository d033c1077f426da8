' A user control that lists the tasks held by ScheduledTaskEngine, showing each task's scheduled
' time, the time left until it runs, and its status, with rows tinted when the task is near its
' scheduled time. A repeating 15-second timer calls RefreshControl, which moves the call onto the
' UI thread and rebuilds the list only while the detail panel is collapsed. LoadControl rebuilds
' the list from scratch and collapses that panel. Selecting exactly one row expands the panel and
' shows the task in the object browser. Context menu items execute or cancel the selected task
' when it is idle, then reload the list.
Imports Misario.Windows.Forms
Imports Misario.Utility.ScheduledTasks
Imports System.Timers

Public Class ctlScheduler

#Region " Variables "
    Private _Manager As UpdateManager
    ''' <summary>
    ''' The interval is 15000 ms, so the timer fires every 15 seconds. Because SetupControl turns on
    ''' AutoReset, it keeps firing rather than firing once.
    ''' </summary>
    Private WithEvents _RefreshTimer As New Timers.Timer(15000)
#End Region


#Region " Properties "
    Public Property Manager() As Misario.Updates.UpdateManager
        Get
            Return _Manager
        End Get
        Set(ByVal value As Misario.Updates.UpdateManager)
            _Manager = value
        End Set
    End Property
#End Region

#Region " Methods "
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetupControl()
    End Sub
    Private Sub SetupControl()
        _RefreshTimer.AutoReset = True
        ' The timer starts in the constructor, so ticks begin before Manager is assigned and
        ' before the control is shown.
        _RefreshTimer.Start()


    End Sub
    Public Delegate Sub RefreshControlDelegate()
    ''' <summary>
    ''' When called from a non-UI thread, this re-posts itself through BeginInvoke and returns at
    ''' once. On the UI thread it reloads only when Panel2 is collapsed, so an open task detail view
    ''' is not wiped by the periodic refresh.
    ''' </summary>
    Public Sub RefreshControl()
        Try
            If splitconMain.InvokeRequired Then
                Dim ADel As New RefreshControlDelegate(AddressOf RefreshControl)
                splitconMain.BeginInvoke(ADel)
            Else
                If splitconMain.Panel2Collapsed Then
                    Me.LoadControl()
                End If
            End If
        Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    Public Delegate Sub LoadControlDelegate()
    Public Sub LoadControl()
        Try
            ' Creating the handle first lets InvokeRequired and BeginInvoke work when the control
            ' has not been shown yet.
            If Not IsHandleCreated Then
                CreateHandle()
            End If
            If lvTasks.InvokeRequired Then
                Dim ADel As New LoadControlDelegate(AddressOf LoadControl)
                lvTasks.BeginInvoke(ADel)
            Else
                ' Clearing the items drops any selection, so the detail panel is collapsed to
                ' match. This also re-enables the timer-driven reload in RefreshControl.
                splitconMain.Panel2Collapsed = True
                lvTasks.Items.Clear()
                ' BeginUpdate and EndUpdate suppress repainting while the rows are added one by
                ' one.
                lvTasks.BeginUpdate()

                Dim Tasks As List(Of IScheduledTask) = ScheduledTaskEngine.GetTasksByName("*")
                For Each T As IScheduledTask In Tasks
                    AddItemToList(T)
                Next

                FormsHelpers.AutosizeListViewColumns(lvTasks)

                lvTasks.EndUpdate()
            End If

        Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Splits the seconds into days, hours, minutes and seconds, and leaves out any unit that is
    ''' zero. For example, 90061 gives "1d, 1h, 1m, 1s" and 3600 gives "1h". Seconds always appear
    ''' when nothing else does, so 0 gives "0s". With negative input, \ and Mod keep the sign, so
    ''' every part is zero or negative. For example, -90 gives minutes -1 and seconds -30, and the
    ''' result is just "-30s".
    ''' </summary>
    Public Shared Function GetTimeString(ByVal timeInSeconds As Long) As String
        Try

            Dim days As Long = timeInSeconds \ (3600 * 24)
            timeInSeconds = timeInSeconds Mod (3600 * 24)
            Dim hours As Long = timeInSeconds \ (3600)
            timeInSeconds = timeInSeconds Mod (3600)
            Dim minutes As Long = timeInSeconds \ 60
            timeInSeconds = timeInSeconds Mod (60)
            Dim seconds As Long = timeInSeconds


            Dim ReturnVal As String = ""
            If days > 0 Then
                ReturnVal &= days.ToString & "d"
            End If
            If hours > 0 Then
                If Len(ReturnVal) > 0 Then
                    ReturnVal &= ", "
                End If
                ReturnVal &= hours.ToString & "h"
            End If
            If minutes > 0 Then
                If Len(ReturnVal) > 0 Then
                    ReturnVal &= ", "
                End If
                ReturnVal &= minutes.ToString & "m"
            End If
            If seconds > 0 OrElse Len(ReturnVal) = 0 Then
                If Len(ReturnVal) > 0 Then
                    ReturnVal &= ", "
                End If
                ReturnVal &= seconds.ToString & "s"
            End If

            Return ReturnVal
        Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Function
    ''' <summary>
    ''' DateDiff counts the seconds from dt1 to dt2, which is positive when dt2 is later.
    ''' </summary>
    Public Shared Function GetTimeDiffString(ByVal dt1 As Date, ByVal dt2 As Date) As String
        Try
            Return GetTimeString(DateDiff(DateInterval.Second, dt1, dt2))
        Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Function
    Private Function AddItemToList(ByVal task As IScheduledTask, Optional ByVal index As Integer = -1) As ListViewItem
        Try
            Dim Item As New ListViewItem(task.Name)
            Item.SubItems.Add(task.ScheduleDate.ToShortDateString & " " & task.ScheduleDate.ToShortTimeString)
            ' A task that is already past due yields a negative difference, which GetTimeString
            ' renders as described there.
            Item.SubItems.Add(GetTimeDiffString(Misario.Utility.Data.DataHelpers.DateNow, task.ScheduleDate))
            Item.SubItems.Add(task.Status.ToString)


            ' Math.Abs treats upcoming and just-passed tasks alike. A task due in 3 minutes, or 3
            ' minutes ago, turns green. At 7 minutes either way it turns yellow. Beyond 10 minutes
            ' the row keeps the default color.
            Dim mins As Integer = Math.Abs(DateDiff(DateInterval.Minute, Misario.Utility.Data.DataHelpers.DateNow, task.ScheduleDate))
            If mins <= 5 Then
                Item.BackColor = Color.FromArgb(128, 255, 128)
            ElseIf mins <= 10 Then
                Item.BackColor = Color.FromArgb(255, 255, 128)
            End If

            ' The task is stored in Tag so the selection handler and the menu handlers can recover
            ' it from the row.
            Item.Tag = task

            ' The default index of -1 appends the row at the end; any other index inserts the row
            ' at that position.
            If index > -1 Then
                lvTasks.Items.Insert(index, Item)
            Else
                lvTasks.Items.Add(Item)
            End If

            Return Item
        Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Function

#End Region

#Region " Event Handlers "

    Private Sub ScheduledTaskEngine_TaskAdded(ByVal sender As Object, ByVal e As System.EventArgs)
        LoadControl()
    End Sub

    Private Sub ScheduledTaskEngine_TaskRemoved(ByVal sender As Object, ByVal e As System.EventArgs)
        LoadControl()
    End Sub

    Private Sub ScheduledTaskEngine_TaskStatusChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        LoadControl()
    End Sub

    ''' <summary>
    ''' The panel opens only when exactly one row is selected. With zero or several rows selected,
    ''' it collapses and ShowObject receives Nothing.
    ''' </summary>
    Private Sub lvTasks_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvTasks.SelectedIndexChanged
        Dim Task As IScheduledTask = Nothing
        If lvTasks.SelectedItems.Count = 1 Then
            Task = lvTasks.SelectedItems(0).Tag
        End If
        splitconMain.Panel2Collapsed = Task Is Nothing
        CtlObjectBrowser1.ShowObject(Task)
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        LoadControl()
    End Sub

    Private Sub miExecute_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miExecute.Click
        Try
            Dim Task As IScheduledTask = Nothing
            If lvTasks.SelectedItems.Count = 1 Then
                Task = lvTasks.SelectedItems(0).Tag
                ' Acts only on idle tasks, which matches the rule that enables the menu item in
                ' ctxTasks_Opening.
                If Task.Status = Misario.Utility.ScheduledTasks.TaskStatus.Idle Then
                    Task.Execute()
                    LoadControl()
                End If
            End If
        Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub miCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCancel.Click
        Try
            Dim Task As IScheduledTask = Nothing
            If lvTasks.SelectedItems.Count = 1 Then
                Task = lvTasks.SelectedItems(0).Tag
                ' Cancel applies under the same rule as Execute: exactly one selected task whose
                ' status is Idle.
                If Task.Status = Misario.Utility.ScheduledTasks.TaskStatus.Idle Then
                    Task.Cancel()
                    LoadControl()
                End If
            End If
        Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    Private Sub ctxTasks_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ctxTasks.Opening
        Try
            miExecute.Enabled = False
            miCancel.Enabled = False
            ' AndAlso skips the Tag cast when there is not exactly one selection. Both items stay
            ' disabled unless that task is idle.
            If lvTasks.SelectedItems.Count = 1 AndAlso DirectCast(lvTasks.SelectedItems(0).Tag, IScheduledTask).Status = Misario.Utility.ScheduledTasks.TaskStatus.Idle Then
                miExecute.Enabled = True
                miCancel.Enabled = True
            End If
        Catch ex As Exception
            Misario.Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Because no SynchronizingObject is set, Elapsed is raised off the UI thread, and
    ''' RefreshControl does the marshalling.
    ''' </summary>
    Private Sub _RefreshTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _RefreshTimer.Elapsed
        RefreshControl()
    End Sub
#End Region


End Class
