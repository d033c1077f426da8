' Ties a value-type item ID to a notification: calling Trigger raises Triggered with event args
' carrying that ID. The ID is fixed at construction, and Dispose only marks the instance disposed.
Namespace Data.Cache
Public MustInherit Class CacheItemDependency(Of T As Structure)
    Implements IDisposable
    Protected _ItemID As T

    Public Delegate Sub CacheItemDependencyEventHandler(ByVal sender As Object, ByVal e As CacheItemDependencyEventArgs)

    Public Event Triggered As CacheItemDependencyEventHandler

    ''' <summary>
    ''' Does not derive from EventArgs; it only holds the ID copied in its constructor.
    ''' </summary>
    Public Class CacheItemDependencyEventArgs
        Protected _ItemID As T
        ReadOnly Property ItemID() As T
            Get
                Return _ItemID
            End Get
        End Property
        Public Sub New(ByVal itemID As T)
            _ItemID = itemID
        End Sub
    End Class
    ReadOnly Property ItemID() As T
        Get
            Return _ItemID
        End Get
    End Property

    Protected Overridable Sub OnTriggered()
        ' Skips building the args object when no handler is subscribed.
        If Not IsNothing(TriggeredEvent) Then
            RaiseEvent Triggered(Me, New CacheItemDependencyEventArgs(_ItemID))
        End If
    End Sub

    Public Sub Trigger()
        OnTriggered()
    End Sub

    Public Sub New(ByVal itemID As T)
        _ItemID = itemID
    End Sub

#Region "IDisposable Support"
    Protected disposedValue As Boolean = False        ' 偵測是否餘冗的呼叫

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The check has no body, so this only sets the flag; the disposing argument is not used.
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "

    Public Sub Dispose() Implements IDisposable.Dispose
        ' 請勿變更此程式碼。請將清除程式碼放在上方的 Dispose (ByVal disposing As Boolean) 中。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region
End Class
End Namespace
