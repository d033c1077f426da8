' User control that lists update history, grouped by product. LoadControlAsync starts _LoadWorker,
' which fetches history from the manager, orders it newest release first, stores it in _History
' and calls RefreshHistory. RefreshHistory then rebuilds the ListView on the UI thread. The
' Manager property hooks the manager's download and install events so that either event triggers a
' reload. The context menu enables Install, Delete or Reinstall from the selected item's status,
' and installs run on _InstallWorker. Manager must be set before any load or menu action, since
' every worker path dereferences it.
#Region " Imports "

Imports Misario.Utility.Sound
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions
Imports Misario.Windows.Forms
Imports System.Collections.Generic

#End Region

Public Class ctlUpdateHistory

#Region " Private Members "

    Private _Manager As UpdateManager
    Private WithEvents _InstallWorker As New System.ComponentModel.BackgroundWorker
    Private WithEvents _LoadWorker As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Written on the load worker thread and read on the UI thread. Each load replaces the whole
    ''' list instead of changing it in place.
    ''' </summary>
    Private _History As List(Of UpdateHistoryItem)

#End Region

    ''' <summary>
    ''' Lets RefreshHistory post itself back to the UI thread.
    ''' </summary>
    Private Delegate Sub RefreshHistoryDelegate()

#Region " Private Methods "

    Private Sub SetupControl()

    End Sub
    ''' <summary>
    ''' BackgroundWorker.RunWorkerAsync throws if a load is still running, for example after two
    ''' quick refresh clicks. That exception is passed to ExceptionHandler instead of queuing a
    ''' second load.
    ''' </summary>
    Public Sub LoadControlAsync()
        Try
            _LoadWorker.RunWorkerAsync()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try
    End Sub


    Private Sub RefreshHistory()
        Try
            ' When called from the load worker, posts the same method to the UI thread and returns
            ' at once, so the rebuild happens later on that thread.
            If lvUpdates.InvokeRequired Then
                Dim del As New RefreshHistoryDelegate(AddressOf RefreshHistory)
                lvUpdates.BeginInvoke(del)
                Return
            End If
            ' The control can be disposed between the post and its execution.
            If Me.IsDisposed Then Return
            ' Without a handle the list is filled when the handle is created on the UI thread.
            If Not Me.IsHandleCreated Then Return

            ' Maps product name to group so each product gets exactly one group. Groups are
            ' created in first-seen order, which follows the newest-first order of _History.
            Dim groupList As New Dictionary(Of String, ListViewGroup)

            ' Repainting stays suspended until EndUpdate, after all rows and column sizes are set.
            lvUpdates.BeginUpdate()
            lvUpdates.Items.Clear()
            lvUpdates.Groups.Clear()


            For Each hist As UpdateHistoryItem In _History
                ' Cells are added in a fixed order on every row: installed flag, status, version,
                ' released, received, installed, install type, file name.
                Dim item As New ListViewItem(CStr(IIf(hist.Installed, "Yes", "No")))
                item.SubItems.Add(hist.StatusDescription)

                ' Len returns 0 for Nothing as well as for an empty string, so a missing version
                ' shows N/A.
                If Len(hist.Version) = 0 Then
                    item.SubItems.Add("N/A")
                Else
                    item.SubItems.Add(hist.Version)
                End If

                ' Dates that NullHandler treats as null show N/A. Other dates show as local short
                ' date followed by short time.
                If NullHandler.IsNullDate(hist.DateReleased) Then
                    item.SubItems.Add("N/A")
                Else
                    item.SubItems.Add(hist.DateReleased.ToShortDateString() & " " & hist.DateReleased.ToShortTimeString())
                End If


                If NullHandler.IsNullDate(hist.DateReceived) Then
                    item.SubItems.Add("N/A")
                Else
                    item.SubItems.Add(hist.DateReceived.ToShortDateString() & " " & hist.DateReceived.ToShortTimeString())
                End If

                If NullHandler.IsNullDate(hist.DateInstalled) Then
                    item.SubItems.Add("N/A")
                Else
                    item.SubItems.Add(hist.DateInstalled.ToShortDateString() & " " & hist.DateInstalled.ToShortTimeString())
                End If

                'install type
                If hist.Status = enumUpdateStatus.Installed OrElse hist.Status = enumUpdateStatus.Installed_and_Unreleased Then
                    ' The enum name is shown with underscores replaced by spaces, for example
                    ' Manual_Support becomes "Manual Support".
                    item.SubItems.Add(hist.InstallType.ToString.Replace("_", " "))
                Else
                    item.SubItems.Add("N/A")
                End If

                item.SubItems.Add(hist.FileName)


                ' The menu handlers read the history item back from the selected row's Tag.
                item.Tag = hist

                ' Image 0 means installed, 2 means either ready-to-install status, and 1 covers
                ' every other status, including Installed_and_Unreleased.
                Select Case hist.Status
                    Case enumUpdateStatus.Installed
                        item.ImageIndex = 0
                    Case enumUpdateStatus.Ready_To_Install, enumUpdateStatus.Ready_To_Install_By_Support
                        item.ImageIndex = 2
                    Case Else
                        item.ImageIndex = 1
                End Select

                Dim sProd As String = hist.Product
                ' Items with no product are grouped under "<Unknown>".
                If Len(sProd) = 0 Then sProd = "<Unknown>"
                Dim group As ListViewGroup
                If groupList.ContainsKey(sProd) Then
                    group = groupList.Item(sProd)
                Else
                    group = lvUpdates.Groups.Add(sProd, sProd)
                    groupList.Add(sProd, group)
                End If

                item.Group = group

                lvUpdates.Items.Add(item)
            Next

            FormsHelpers.AutosizeListViewColumns(lvUpdates)


            lvUpdates.EndUpdate()

            groupList.Clear()


        Catch ex As Exception
            ExceptionHandler.HandleException(ex)


        End Try

    End Sub

#End Region

#Region " Private Events "

    ''' <summary>
    ''' If a load has already finished, fills the list now. This covers a load whose refresh was
    ''' skipped because no handle existed yet, and any later recreation of the handle.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        If _History IsNot Nothing Then RefreshHistory()
    End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        LoadControlAsync()
    End Sub


#End Region

#Region " Public Events "

#End Region

#Region " Public Methods "

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()



        ' Add any initialization after the InitializeComponent() call.
        SetupControl()



    End Sub

    Public Property Manager() As UpdateManager
        Get
            Return _Manager
        End Get
        Set(ByVal value As Misario.Updates.UpdateManager)
            ' Detaches from the previous manager first, so a replaced manager no longer triggers
            ' reloads and assigning the same manager twice does not double its handlers. Assigning
            ' Nothing only detaches.
            If _Manager IsNot Nothing Then
                RemoveHandler _Manager.UpdateDownloaded, AddressOf _Manager_UpdateDownloaded
                RemoveHandler _Manager.UpdateInstalled, AddressOf _Manager_UpdateInstalled
            End If
            _Manager = value
            If _Manager IsNot Nothing Then
                AddHandler _Manager.UpdateDownloaded, AddressOf _Manager_UpdateDownloaded
                AddHandler _Manager.UpdateInstalled, AddressOf _Manager_UpdateInstalled
            End If
        End Set
    End Property

    ''' <summary>
    ''' These handlers run on whatever thread the manager raises the event on; they only start a
    ''' background load.
    ''' </summary>
    Private Sub _Manager_UpdateDownloaded(ByVal sender As Object, ByVal e As Misario.Updates.UpdateManager.UpdateManagerEventArgs)
        Me.LoadControlAsync()
    End Sub

    Private Sub _Manager_UpdateInstalled(ByVal sender As Object, ByVal e As Misario.Updates.UpdateManager.UpdateManagerInstallEventArgs)
        Me.LoadControlAsync()
    End Sub


#End Region

    Private Sub miInstallNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miInstallNow.Click
        Try
            ' Menu actions act only when exactly one row is selected.
            If lvUpdates.SelectedItems.Count <> 1 Then Return
            Dim sMessage As String = "Are you sure you want to install the selected update?"

            ' The MsgBoxStyle flags are combined by addition, then cast back to the enum.
            If MsgBox(sMessage, CType((MsgBoxStyle.Question + MsgBoxStyle.YesNo), MsgBoxStyle)) <> MsgBoxResult.Yes Then
                Return
            End If

            Dim hist As UpdateHistoryItem = CType(lvUpdates.SelectedItems(0).Tag, UpdateHistoryItem)
            ' The completion handler only reports errors; the list reloads when the manager raises
            ' UpdateInstalled.
            _InstallWorker.RunWorkerAsync(hist)
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)

        End Try

    End Sub


    Private Sub ctxHistory_Opening(ByVal sender As Object, _
   ByVal e As System.ComponentModel.CancelEventArgs) _
   Handles ctxHistory.Opening
        ' Install is cleared first so it stays disabled when the selection is not a single row.
        miInstallNow.Enabled = False
        If lvUpdates.SelectedItems.Count <> 1 Then Return
        Dim hist As UpdateHistoryItem = CType(lvUpdates.SelectedItems(0).Tag, UpdateHistoryItem)
        ' Install is enabled for either ready status, Delete for the installed variants and
        ' Not_Installed_and_Unreleased, and Reinstall only for Installed_and_Incomplete.
        miInstallNow.Enabled = hist.Status = enumUpdateStatus.Ready_To_Install OrElse hist.Status = enumUpdateStatus.Ready_To_Install_By_Support
        miDelete.Enabled = hist.Status = enumUpdateStatus.Installed Or hist.Status = enumUpdateStatus.Installed_and_Incomplete Or hist.Status = enumUpdateStatus.Installed_and_Unreleased OrElse hist.Status = enumUpdateStatus.Installed_and_Incomplete_and_Product_Missing OrElse hist.Status = enumUpdateStatus.Not_Installed_and_Unreleased
        miReinstall.Enabled = hist.Status = enumUpdateStatus.Installed_and_Incomplete

    End Sub

    Private Sub _InstallWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) _
    Handles _InstallWorker.DoWork
        ' Runs on a pool thread. Install Now and Reinstall both install with Manual_Support.
        Dim hist As UpdateHistoryItem = CType(e.Argument, UpdateHistoryItem)


        ' An exception here skips the sound and reaches RunWorkerCompleted as e.Error. The sound
        ' plays only after InstallUpdate returns, and its own failures are ignored.
        _Manager.InstallUpdate(hist, enumInstallType.Manual_Support)
        Try
            SoundHelpers.PlaySoundResource("eb.dat", True, GetType(UpdateManager))
        Catch
        End Try

    End Sub

    Private Sub _InstallWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles _InstallWorker.RunWorkerCompleted
        If e.Error IsNot Nothing Then ExceptionHandler.HandleException(e.Error)
    End Sub

    Private Sub miDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miDelete.Click
        If lvUpdates.SelectedItems.Count <> 1 Then Return
        Dim sMessage As String = "Are you sure you want to delete the selected history item?"

        If MsgBox(sMessage, CType((MsgBoxStyle.Question + MsgBoxStyle.YesNo), MsgBoxStyle)) <> MsgBoxResult.Yes Then
            Return
        End If
        Dim hist As UpdateHistoryItem = CType(lvUpdates.SelectedItems(0).Tag, UpdateHistoryItem)
        ' Runs on the UI thread, not on a worker. The list then shows the item's new state.
        _Manager.DeleteHistoryItem(hist)
        LoadControlAsync()

    End Sub

    Private Sub miReinstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miReinstall.Click
        Try
            If lvUpdates.SelectedItems.Count <> 1 Then Return
            Dim sMessage As String = "Are you sure you want to reinstall the selected update?"

            If MsgBox(sMessage, CType((MsgBoxStyle.Question + MsgBoxStyle.YesNo), MsgBoxStyle)) <> MsgBoxResult.Yes Then
                Return
            End If

            Dim hist As UpdateHistoryItem = CType(lvUpdates.SelectedItems(0).Tag, UpdateHistoryItem)
            ' Shares the worker with Install Now. If an install is still running, RunWorkerAsync
            ' throws and the Catch reports it.
            _InstallWorker.RunWorkerAsync(hist)

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)

        End Try

    End Sub

    Private Sub _LoadWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _LoadWorker.DoWork
        Try
            ' Runs on the background thread. Sorting ascending by release date and then reversing
            ' gives newest first, for example release times t1<t3<t2 end up as t3, t2, t1.
            Dim loadedHistory As List(Of UpdateHistoryItem) = _Manager.GetUpdateHistory
            loadedHistory.Sort(New ByDateHistoryComparer)
            loadedHistory.Reverse()
            ' The reference is assigned only after sorting, so RefreshHistory never sees a partly
            ' sorted list.
            _History = loadedHistory
            RefreshHistory()

        Catch ex As Exception
            ExceptionHandler.HandleException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Orders items ascending by DateReleased. List.Sort is not stable, so items with equal release
    ''' dates may come out in any order.
    ''' </summary>
    Private Class ByDateHistoryComparer
        Implements IComparer(Of UpdateHistoryItem)

        Public Function Compare(ByVal x As UpdateHistoryItem, ByVal y As UpdateHistoryItem) As Integer Implements System.Collections.Generic.IComparer(Of Updates.UpdateHistoryItem).Compare
            Return x.DateReleased.CompareTo(y.DateReleased)
        End Function
    End Class
End Class
