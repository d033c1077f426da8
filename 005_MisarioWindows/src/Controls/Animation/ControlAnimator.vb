' Animates a form's child controls by wrapping each in a mover of type T and stepping all movers
' together on a timer. Construction wraps the parent in its own T and builds movers for the chosen
' controls, recursing into nested controls and tab pages. Start arms a one-shot
' System.Timers.Timer. Each Elapsed runs a frame on the UI thread through Move and re-arms the
' timer only while _Running is set, and _RunLock keeps Stop and that re-arm from interleaving.
' Stop clears the flag and puts the parent and every mover back to its recorded layout.
Imports System.Timers
Imports System.Threading
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

Namespace Controls.Animation
Public Class ControlAnimator(Of T As {New, IControlMover})
    Implements IControlAnimator


#Region " Fields "
    Private _Parent As IControlMover

    Private _Movers As New List(Of T)
    ''' <summary>
    ''' Interval in milliseconds: 1000 / 30 gives about 33.3 ms, roughly 30 frames a second.
    ''' </summary>
    Private WithEvents _Timer As New System.Timers.Timer(1000 / 30)
    ''' <summary>
    ''' Seeded from GUID bytes rather than the clock, so animators created at the same moment draw
    ''' different sequences.
    ''' </summary>
    Private _Rand As New Random(BitConverter.ToInt32(Guid.NewGuid().ToByteArray, 0))
    Private _Running As Boolean
    Private ReadOnly _RunLock As New Object
#End Region


#Region " Properties "
    Public ReadOnly Property Control As Control Implements IControlAnimator.Control
        Get
            Return _Parent.Control
        End Get
    End Property


    Public Property FramesPerSecond As Integer Implements IControlAnimator.FramesPerSecond
        Get
            ' Converts the interval back to a rate: 33.3 ms reads as 30, and setting 40 stores 25
            ' ms, which reads back as 40.
            Return CType((1000 / _Timer.Interval), Integer)
        End Get
        Set(value As Integer)
            _Timer.Interval = (1000 / value)
        End Set
    End Property
#End Region


#Region " Methods "
    ''' <summary>
    ''' Adds a mover for ctl and then, depth first, for every descendant; the pages of a TabControl
    ''' are also walked explicitly.
    ''' </summary>
    Private Sub CreateMover(ByVal ctl As Control)
        Try
            Dim _Mover As New T
            _Mover.SetControl(ctl)
            _Movers.Add(_Mover)
            Me.CreateMovers(ctl.Controls)

            If TypeOf ctl Is TabControl Then
                For Each tp As TabPage In CType(ctl, TabControl).TabPages
                    Me.CreateMover(tp)
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CreateMovers(ctls As Control.ControlCollection)
        Try

            For Each ctl As Control In ctls
                Me.CreateMover(ctl)

            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CreateMovers(ctls As List(Of Control))
        Try

            For Each ctl As Control In ctls
                Me.CreateMover(ctl)
            Next
        Catch ex As Exception

        End Try
    End Sub

    Public Sub Start() Implements IControlAnimator.Start
        Try
            _Timer.Stop()
            ' One-shot mode: the Elapsed handler re-arms the timer itself, so a slow frame cannot
            ' overlap the next one.
            _Timer.AutoReset = False
            SyncLock _RunLock
                _Running = True
                _Timer.Start()
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    Private Delegate Sub StopDelegate()

    Public Sub [Stop]() Implements IControlAnimator.Stop
        Try
            ' Stop can be reached from the timer thread, so it reruns itself on the UI thread,
            ' because the restores below change control layout.
            If _Parent.Control IsNot Nothing AndAlso _Parent.Control.InvokeRequired Then
                Dim sd As New StopDelegate(AddressOf [Stop])
                _Parent.Control.Invoke(sd)
                Exit Sub
            End If

            ' Clearing _Running under the lock means a pending Elapsed handler sees it before
            ' re-arming, so no frame restarts the timer after Stop.
            SyncLock _RunLock
                _Running = False
                _Timer.Stop()
            End SyncLock

            _Parent.Control.SuspendLayout()
            _Parent.Restore()
            For Each mover As T In _Movers

                mover.Restore()
            Next
            _Parent.Control.ResumeLayout()
        Catch ex As Exception
        End Try
    End Sub

    Private Delegate Sub MoveDelegate()

    Private Sub Move()
        Try
            If _Parent.Control Is Nothing Then
                Exit Sub
            End If

            ' Elapsed fires on a thread-pool thread. Invoke runs the frame synchronously on the UI
            ' thread, so the handler waits for it to finish before re-arming.
            If _Parent.Control.InvokeRequired Then
                Dim md As New MoveDelegate(AddressOf Move)
                _Parent.Control.Invoke(md)
                Exit Sub
            End If

            If Not _Running Then
                Exit Sub
            End If

            ' Suspending layout lets every mover reposition before a single layout pass runs.
            _Parent.Control.SuspendLayout()
            For Each i As T In _Movers
                i.Move()
            Next
            _Parent.Control.ResumeLayout()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub _Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles _Timer.Elapsed
        _Timer.Stop()
        Me.Move()
        Thread.Sleep(0)
        SyncLock _RunLock
            If _Running Then
                _Timer.Start()
            End If
        End SyncLock
    End Sub

    Public Sub New(parent As Control)
        Me._Parent = New T
        Me._Parent.SetControl(parent)
        Me.CreateMovers(parent.Controls)
    End Sub

    Public Sub New(parent As Control, controls As List(Of Control))
        Me._Parent = New T
        Me._Parent.SetControl(parent)
        Me.CreateMovers(controls)
    End Sub

    ''' <summary>
    ''' Takes the given movers as they are and does not walk the parent's children.
    ''' </summary>
    Public Sub New(parent As Control, movers As List(Of T))
        MyBase.New()
        Me._Parent = New T
        Me._Parent.SetControl(parent)
        For Each mover As T In movers
            Me._Movers.Add(mover)
        Next
    End Sub
#End Region

End Class
End Namespace
