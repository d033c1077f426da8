Imports Misario.Utility.Graphics.IconFactory
Public Class frmDebugLog

#Region " Delegate Declarations "
    Private Delegate Sub LogEventDelegate(ByVal sEventMsg As String)
#End Region

#Region " Private Methods "

    Private Sub SetupForm()
        Try
            Me.Icon = GetIconFromResource("alert1", Utility.Graphics.MultiIcon.enumIconSizes.Small, GetType(ctlCustomerInfo))

            'Be sure that the window handle is created, as we use
            'meathods like BeginInvoke which requires a handle.
            If Me.IsHandleCreated = False Then
                Me.CreateHandle()
            End If
        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

#Region " Public Methods "

    Public Sub LogEvent(ByVal sEventMsg As String)
        Try
            ' Nothing or empty messages are dropped.
            If Len(sEventMsg) > 0 Then
                If Me.InvokeRequired Then
                    Dim d As New LogEventDelegate(AddressOf LogEvent)
                    ' BeginInvoke does not block the caller; posted messages are appended in
                    ' order.
                    Me.BeginInvoke(d, New Object() {sEventMsg})
                Else
                    ' The time is taken when the UI thread handles the message, not when LogEvent
                    ' was called.
                    Dim dtWhen As DateTime = Utility.Data.DataHelpers.DateNow()
                    Dim lvItem As New ListViewItem(dtWhen.ToShortDateString & " " & dtWhen.ToShortTimeString)
                    lvItem.SubItems.Add(sEventMsg)
                    lvLog.Items.Add(lvItem)
                    lvItem.EnsureVisible()
                End If
            End If

        Catch ex As Exception
            Utility.Exceptions.ExceptionHandler.HandleException(ex)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The UI thread's context, taken when the first log window is made (on the UI thread, by the
    ''' start-up's first debug event). A window made later from another thread would have no
    ''' message loop, so Globals.DebugEvent opens it through this context.
    ''' </summary>
    Friend Shared UIContext As Threading.SynchronizationContext
    Friend Shared UIThread As Threading.Thread

    Public Sub New()
        InitializeComponent()

        SetupForm()
        If UIContext Is Nothing Then
            UIContext = If(Threading.SynchronizationContext.Current, New WindowsFormsSynchronizationContext())
            UIThread = Threading.Thread.CurrentThread
        End If
    End Sub

End Class
