Namespace COM

    ''' <summary>
    ''' Names the ProgId of the COM class that implements the marked interface.
    ''' </summary>
    <AttributeUsage(AttributeTargets.Interface)> _
    Public Class ComProgIdAttribute
        Inherits Attribute
        Private _ProgId As String

        Public ReadOnly Property ProgId() As String
            Get
                Return _ProgId
            End Get
        End Property

        Public Sub New(ByVal progId As String)
            _ProgId = progId
        End Sub
    End Class

End Namespace
