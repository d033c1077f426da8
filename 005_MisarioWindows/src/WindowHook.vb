' Subclasses an existing control's window so that chosen window messages can be inspected, and
' optionally swallowed, before the control's own window procedure sees them. The constructor
' attaches to the control's handle, after which callers register message ids and subscribe to
' PreFilterMessage. WndProc raises the event only for registered ids and forwards every message to
' the original procedure unless a handler marks it Handled. Dispose clears the filters and
' releases the handle, which detaches the hook from the window.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports Misario.Utility.Win32

Public Class WindowHook
    Inherits System.Windows.Forms.NativeWindow
    Implements System.IDisposable

#Region " vars "

    ''' <summary>
    ''' Stays IntPtr.Zero when no control was given or attaching failed; Dispose checks it before
    ''' releasing.
    ''' </summary>
    Private _Handle As IntPtr
    ''' <summary>
    ''' Message ids are stored as Integer so WndProc can test m.Msg directly; AddMessageFilter keeps
    ''' the list free of duplicates.
    ''' </summary>
    Private _MessageFilters As List(Of Integer) = New List(Of Integer)
    Private Shadows disposedValue As Boolean = False

#End Region

#Region " Events "

    ''' <summary>
    ''' PreFilterMessageEventArgs
    ''' </summary>
    Public Class PreFilterMessageEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' _Message
        ''' </summary>
        Private _Message As System.Windows.Forms.Message = New System.Windows.Forms.Message
        ''' <summary>
        ''' _Handled
        ''' </summary>
        Private _Handled As Boolean = False
        ''' <summary>
        ''' Message
        ''' </summary>
        Public ReadOnly Property Message() As System.Windows.Forms.Message
            Get
                ' Message is a structure, so handlers get a copy they can read, but changes to it
                ' never reach WndProc.
                Return _Message
            End Get
        End Property
        ''' <summary>
        ''' Handled
        ''' </summary>
        Public Property Handled() As Boolean
            Get
                Return _Handled
            End Get
            Set(ByVal Value As Boolean)
                ' Setting this to True keeps the message from reaching the control's original
                ' window procedure.
                _Handled = Value
            End Set
        End Property
        Public Sub New(ByVal msg As System.Windows.Forms.Message)
            MyBase.New()
            _Message = msg
        End Sub
    End Class
    ''' <summary>
    ''' PreFilterMessageEventHandler
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Public Delegate Sub PreFilterMessageEventHandler(ByVal sender As Object, ByVal e As PreFilterMessageEventArgs)
    Public Event PreFilterMessage As PreFilterMessageEventHandler
    Protected Overridable Sub OnPreFilterMessage(ByVal e As PreFilterMessageEventArgs)
        ' PreFilterMessageEvent is the event's backing delegate and is Nothing while no handler is
        ' subscribed.
        If Not IsNothing(PreFilterMessageEvent) Then RaiseEvent PreFilterMessage(Me, e)
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Clear Message Filters
    ''' </summary>
    Public Sub ClearMessageFilters()
        Me._MessageFilters.Clear()
    End Sub
    ''' <summary>
    ''' Add Message Filter
    ''' </summary>
    ''' <param name="msg"></param>
    Public Sub AddMessageFilter(ByVal msg As WindowMessages)
        ' Skipping duplicates means one RemoveMessageFilter call, which removes a single entry,
        ' fully unregisters the id.
        If Not Me._MessageFilters.Contains(msg) Then
            Me._MessageFilters.Add(msg)
        End If
    End Sub
    ''' <summary>
    ''' Add Message Filters
    ''' </summary>
    ''' <param name="msgs"></param>
    Public Sub AddMessageFilters(ByVal msgs As WindowMessages())
        For Each _Msg As WindowMessages In msgs
            AddMessageFilter(_Msg)
        Next _Msg
    End Sub
    ''' <summary>
    ''' Remove Message Filter
    ''' </summary>
    ''' <param name="msg"></param>
    Public Sub RemoveMessageFilter(ByVal msg As WindowMessages)
        If Me._MessageFilters.Contains(msg) Then
            Me._MessageFilters.Remove(msg)
        End If
    End Sub

#End Region

#Region " Protected Methods "
    ''' <summary>
    ''' WindowProcedure 
    ''' </summary>
    ''' <param name="m"></param>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim _Handled As Boolean = False
        Dim _PreFilterMessagesEventArgs As PreFilterMessageEventArgs = New PreFilterMessageEventArgs(m)
        Try
            ' Unregistered ids raise no event and go straight to the base procedure through
            ' Finally.
            If Me._MessageFilters.Contains(m.Msg) Then
                OnPreFilterMessage(_PreFilterMessagesEventArgs)
                ' Read only after every handler returns; if a handler throws, this line is
                ' skipped, _Handled stays False, the empty Catch drops the exception, and the
                ' message is still forwarded.
                _Handled = _PreFilterMessagesEventArgs.Handled
            End If
        Catch
        Finally
            ' For example, a registered message whose handler leaves Handled False still reaches
            ' the control here.
            If _Handled = False Then MyBase.WndProc(m)
        End Try
    End Sub
#End Region

#Region " Constructor "
    Public Sub New(ByVal ctl As Control)
        ' Any failure leaves _Handle at zero, and the hook receives no messages.
        Try
            If Not ctl Is Nothing Then
                ' Reading ctl.Handle creates the window if it does not exist yet; AssignHandle
                ' then routes that window's messages through WndProc.
                AssignHandle(ctl.Handle)
                _Handle = Me.Handle
            End If
        Catch
        End Try
    End Sub
#End Region

#Region " Disposable "
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Cleanup runs only on the first call; later calls just set the flag again.
        If Not Me.disposedValue Then
            ClearMessageFilters()

            ' RELEASE UNMANAGED ONLY RESOURCES

            If Not _Handle.Equals(IntPtr.Zero) Then ReleaseHandle()

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

End Class
