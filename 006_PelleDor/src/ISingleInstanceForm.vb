''' <summary>
''' Contract for a form exposing its window handle, a cancellable WndProc event, and HandleCommand
''' for argument arrays.
''' </summary>
Public Interface ISingleInstanceForm
    Delegate Sub _WndProc(ByVal m As System.Windows.Forms.Message, ByRef Cancel As Boolean)
    Event WndProc As _WndProc

    'Some Form properties
    ReadOnly Property Handle() As System.IntPtr

    Sub HandleCommand(ByVal cmdArgs() As String)

End Interface
