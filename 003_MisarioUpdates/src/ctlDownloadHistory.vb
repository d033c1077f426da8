' Shows the update download history in a list view, newest first. LoadControlAsync starts a
' background worker that loads every download type, sorts the entries by date and reverses them.
' It stores the result in _History and calls RefreshHistory, which re-posts itself to the UI
' thread to rebuild the rows. The same reload runs on a refresh click or when the assigned Manager
' raises UpdateDownloaded. OnHandleCreated fills the list if the history arrived before the
' control had a window handle.
Imports Misario.Utility.Data
Imports Misario.Utility.Exceptions
Imports Misario.Updates.Settings
Imports Misario.Windows.Forms

Public Class ctlDownloadHistory

    Private Delegate Sub RefreshHistoryDelegate()
    ''' <summary>
    ''' Calling RunWorkerAsync while a load is still running throws, and LoadControlAsync catches
    ''' that and passes it to the exception handler.
    ''' </summary>
    Private WithEvents _LoadWorker As New System.ComponentModel.BackgroundWorker
    Private _Manager As UpdateManager
    ''' <summary>
    ''' Written on the worker thread and read on the UI thread inside RefreshHistory.
    ''' </summary>
    Private _History As DownloadHistory


    Private Sub SetupControl()

      End Sub


  Private Sub RefreshHistory()


    Try
      If lvDownloads.InvokeRequired Then
        Dim callback As New RefreshHistoryDelegate(AddressOf RefreshHistory)
        ' BeginInvoke queues the call and returns at once, and the queued call then passes the
        ' InvokeRequired check and fills the list.
        lvDownloads.BeginInvoke(callback)

        Exit Sub
      End If

      'check to see if control has been disposed
      If Me.IsDisposed Then Exit Sub
      ' Without a handle the list is filled when the handle is created on the UI thread.
      If Not Me.IsHandleCreated Then Exit Sub

      lvDownloads.BeginUpdate()
      lvDownloads.Items.Clear()

      For Each item As DownloadHistoryItem In _History
        Dim newItem As New ListViewItem
        If NullHandler.IsNullDate(item.Date) Then
          newItem.Text = "N/A"
        Else
          newItem.Text = item.Date.ToShortDateString & " " & item.Date.ToShortTimeString
        End If

        newItem.SubItems.Add(item.UpdateName)


        If item.FileSize > 0 Then
          ' Bytes become megabytes with one decimal, e.g. 3,145,728 bytes gives 3145728/1024/1024
          ' = 3 and shows "3.0MB".
          newItem.SubItems.Add((item.FileSize / 1024 / 1024).ToString("0.0") & "MB")
        Else
          newItem.SubItems.Add("N/A")
        End If

        ' An enum member named like A_B is shown as "A B".
        newItem.SubItems.Add(item.Type.ToString.Replace("_", " "))

        newItem.SubItems.Add(item.ComputerName)

        ' Tag keeps the source history item with its row.
        newItem.Tag = item
        lvDownloads.Items.Add(newItem)
      Next

      FormsHelpers.AutosizeListViewColumns(lvDownloads)
      lvDownloads.EndUpdate()
    Catch ex As Exception
      ExceptionHandler.HandleException(ex)
    End Try
  End Sub

    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnRefresh.Click
        LoadControlAsync()
    End Sub

    Public Sub New()
        InitializeComponent()
        SetupControl()
    End Sub

    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        MyBase.OnHandleCreated(e)
        ' Covers a load that finished while the control had no handle, because RefreshHistory
        ' returned early in that case.
        If _History IsNot Nothing Then RefreshHistory()
    End Sub

    Public Property Manager() As UpdateManager
        Get
            Return _Manager
        End Get
        Set(ByVal value As UpdateManager)
            ' Unhooking the previous manager stops a replaced manager from still triggering
            ' reloads.
            If _Manager IsNot Nothing Then
                RemoveHandler _Manager.UpdateDownloaded, AddressOf _Manager_UpdateDownloaded
            End If

            _Manager = value

            If _Manager IsNot Nothing Then
                AddHandler _Manager.UpdateDownloaded, AddressOf _Manager_UpdateDownloaded
            End If
        End Set
    End Property

    Private Sub _Manager_UpdateDownloaded(ByVal sender As Object, ByVal e As UpdateManager.UpdateManagerEventArgs)
        LoadControlAsync()
    End Sub

    Public Sub LoadControlAsync()


        Try
            _LoadWorker.RunWorkerAsync()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    Private Sub _LoadWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles _LoadWorker.DoWork
        Try
            Dim loadedHistory As New DownloadHistory
            loadedHistory.Load(enumDownloadType.Any)

            loadedHistory.Sort(New ByDateHistoryComparer)
            ' The comparer sorts oldest first, so reversing puts the most recent download at the
            ' top.
            loadedHistory.Reverse()
            _History = loadedHistory

            RefreshHistory()
        Catch ex As Exception
            ExceptionHandler.HandleException(ex)
        End Try

    End Sub

    Private Class ByDateHistoryComparer
        Implements IComparer(Of DownloadHistoryItem)

        Public Function Compare(ByVal x As DownloadHistoryItem, ByVal y As DownloadHistoryItem) As Integer Implements System.Collections.Generic.IComparer(Of DownloadHistoryItem).Compare
            Return x.Date.CompareTo(y.Date)
        End Function
    End Class
End Class
