Namespace Exceptions

    ''' <summary>
    ''' One handled exception with the time, machine and user it happened on.
    ''' </summary>
    Public Class ExceptionInfo
        Private _Exception As Exception
        Private _AdditionalInfo As String
        Private _Time As Date = Now
        Private _MachineName As String = Environment.MachineName
        Private _UserName As String = Environment.UserName

        Public ReadOnly Property Exception() As Exception
            Get
                Return _Exception
            End Get
        End Property

        Public ReadOnly Property AdditionalInfo() As String
            Get
                Return _AdditionalInfo
            End Get
        End Property

        Public ReadOnly Property Time() As Date
            Get
                Return _Time
            End Get
        End Property

        Public ReadOnly Property MachineName() As String
            Get
                Return _MachineName
            End Get
        End Property

        Public ReadOnly Property UserName() As String
            Get
                Return _UserName
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim s As String = _Exception.ToString
            If Len(_AdditionalInfo) > 0 Then s &= ControlChars.NewLine & _AdditionalInfo
            Return s
        End Function

        Public Sub New(ByVal ex As Exception, Optional ByVal sAddlInfo As String = "")
            _Exception = ex
            _AdditionalInfo = sAddlInfo
        End Sub
    End Class

End Namespace
